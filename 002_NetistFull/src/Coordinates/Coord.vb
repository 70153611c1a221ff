Namespace Coordinates
    ''' <summary>
    ''' Base abstract class for a three-dimensional coordinate classes.
    ''' </summary>
    Public MustInherit Class Coord

        ''' <summary>
        ''' Meaning depends on the subclass: latitude/longitude/height, northing/easting/height, or
        ''' X/Y/Z. Angles are always held in radians.
        ''' </summary>
        Protected coord1, coord2, coord3 As Double

    End Class

    ''' <summary>
    ''' Class representing geodetic latitude-longitude-height coordinates.
    ''' </summary>
    Public Class GeodeticCoord : Inherits Coord

        ''' <summary>
        ''' Creates coordinates from given Lat-Lon-Height triplet.
        ''' </summary>
        ''' <param name="lat">Latitude component of coordinates in radians or decimal degrees depending on the given unit.</param>
        ''' <param name="lon">Longitude component of coordinates in radians or decimal degrees depending on the given unit.</param>
        ''' <param name="height">Height component of coordinates in meters.</param>
        ''' <param name="unit">Unit to interpret the first two arguments with.</param>
        Public Sub New(ByVal lat As Double, ByVal lon As Double, ByVal height As Double, ByVal unit As Unit)
            ' Any unit other than Degrees, including Rad, leaves the values as radians. Lat and
            ' lon are passed ByVal, so scaling them here does not change the caller's variables.
            If unit = Unit.Degrees Then
                ' This constant is pi/180. For example, 45 degrees becomes about 0.785398 rad.
                lat *= 0.017453292519943295
                lon *= 0.017453292519943295
            End If
            coord1 = lat
            coord2 = lon
            coord3 = height
        End Sub

        ''' <summary>
        ''' Projects coordinates on one plane using the given projection.
        ''' </summary>
        ''' <param name="projection">Projection to convert geodetic coordinates</param>
        ''' <returns>Coordinates on one plane</returns>
        Public Function Convert(ByVal projection As ProjectionFormulas.ProjectionFormula) As ProjectedCoord
            ' The projection receives radians. Index 0 of the result is used as northing and index
            ' 1 as easting.
            Dim PCoord As Double() = projection.DirectFunction(coord1, coord2)
            ' Height is not projected; it is carried over unchanged.
            Return New ProjectedCoord(PCoord(0), PCoord(1), coord3)
        End Function

        ''' <summary>
        ''' Converts to geocentric coordinates.
        ''' </summary>
        ''' <param name="ellipsoid">Ellipsoid to calculate geocentric coordinates</param>
        ''' <returns>Geocentric coordinates</returns>
        Public Function Convert(ByVal ellipsoid As Ellipsoid) As GeocentricCoord
            ' Latitude and longitude are passed in radians along with the height in meters.
            Dim geocent As Double() = GeodeticFunctions.GeodeticToGeocentric(coord1, coord2, coord3, ellipsoid)
            Return New GeocentricCoord(geocent(0), geocent(1), geocent(2))
        End Function

        ''' <summary>
        ''' Gets or Sets the latitude in given unit.
        ''' </summary>
        ''' <value>Value in degrees or radians depending on unit</value>
        Default Public Property Latitude(ByVal unit As Unit) As Double
            Get
                ' Declared Default, so coord(Unit.Degrees) reads this property. Any unit other
                ' than Degrees returns the stored radians.
                If unit = Unit.Degrees Then
                    ' Dividing by pi/180 mirrors the setter's multiplication. For example,
                    ' 0.785398 rad reads back as about 45 degrees.
                    Return coord1 / 0.017453292519943295
                Else
                    Return coord1
                End If
            End Get
            Set(ByVal value As Double)
                ' Setter uses the same unit rule as the constructor, so the stored value is always
                ' in radians.
                If unit = Unit.Degrees Then
                    value *= 0.017453292519943295
                End If
                coord1 = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the longitude in given unit.
        ''' </summary>
        ''' <value>Value in degrees or radians depending on unit</value>
        Public Property Longitude(ByVal unit As Unit) As Double
            Get
                If unit = Unit.Degrees Then
                    Return coord2 / 0.017453292519943295
                Else
                    Return coord2
                End If
            End Get
            Set(ByVal value As Double)
                If unit = Unit.Degrees Then
                    value *= 0.017453292519943295
                End If
                coord2 = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the height component of coordinates in meters.
        ''' </summary>
        ''' <value>Height in meters.</value>
        Public Property EllipsoidHeight() As Double
            Get
                Return coord3
            End Get
            Set(ByVal value As Double)
                coord3 = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the latitude in degrees-minutes-seconds format.
        ''' </summary>
        ''' <param name="secDigits">Number of digits after the decimal point.</param>
        Public ReadOnly Property LatitudeDMS(Optional ByVal secDigits As Integer = 4) As String
            Get
                ' Deg2Dms receives decimal degrees, not radians.
                Return Degree.Deg2Dms(Latitude(Unit.Degrees), secDigits)
            End Get
        End Property

        ''' <summary>
        ''' Returns the longitude in degrees-minutes-seconds format.
        ''' </summary>
        ''' <param name="secDigits">Number of digits after the decimal point.</param>
        Public ReadOnly Property LongitudeDMS(Optional ByVal secDigits As Integer = 4) As String
            Get
                Return Degree.Deg2Dms(Longitude(Unit.Degrees), secDigits)
            End Get
        End Property

        ''' <summary>
        ''' The unit to interpret coordinate components with.
        ''' </summary>
        Public Enum Unit
            ''' <summary>
            ''' Rad is the first member, so it is the enum's default value.
            ''' </summary>
            Rad
            Degrees
        End Enum

    End Class

    ''' <summary>
    ''' Class representing the coordinates on one plane.
    ''' </summary>
    Public Class ProjectedCoord : Inherits Coord

        ''' <summary>
        ''' Creates a new point in a projected coordinate system with the given coordinates.
        ''' </summary>
        ''' <param name="northing">Value in meters to the north along the central meridian.</param>
        ''' <param name="easting">Value in meters to the east, perpendicular to the northing.</param>
        ''' <param name="height">Height component</param>
        Public Sub New(ByVal northing As Double, ByVal easting As Double, ByVal height As Double)
            coord1 = northing
            coord2 = easting
            coord3 = height
        End Sub

        ''' <summary>
        ''' Converts back to latitude-longitude coordinates.
        ''' </summary>
        ''' <param name="projection">Projection, which were used to get projected coordinates</param>
        ''' <returns>Geodetic coordinates</returns>
        Public Function Convert(ByVal projection As ProjectionFormulas.ProjectionFormula) As GeodeticCoord
            ' The results of ReverseFunction are taken as latitude and longitude in radians, which
            ' is why Unit.Rad is passed below.
            Dim geod As Double() = projection.ReverseFunction(coord1, coord2)
            ' Height is carried over unchanged from the projected point.
            Return New GeodeticCoord(geod(0), geod(1), coord3, GeodeticCoord.Unit.Rad)
        End Function

        ''' <summary>
        ''' Converts directly to Geocentric coordinates
        ''' </summary>
        ''' <param name="ellipsoid">Ellipsoid</param>
        ''' <param name="projection">Projection, which were used to get projected coordinates</param>
        ''' <returns>Geocentric coordinates</returns>
        Public Function Convert(ByVal ellipsoid As Ellipsoid, ByVal projection As ProjectionFormulas.ProjectionFormula) As GeocentricCoord
            ' Works through a geodetic intermediate: projected → geodetic → geocentric. Height
            ' passes through the first step unchanged.
            Return Me.Convert(projection).Convert(ellipsoid)
        End Function

        ''' <summary>
        ''' Gets or Sets northing, which is a value in meters to the north along the central meridian.
        ''' </summary>
        Public Property Northing() As Double
            Get
                Return coord1
            End Get
            Set(ByVal value As Double)
                coord1 = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets easting, which is a value in meters to the east, perpendicular to the northing.
        ''' </summary>
        Public Property Easting() As Double
            Get
                Return coord2
            End Get
            Set(ByVal value As Double)
                coord2 = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the height component of coordinates.
        ''' </summary>
        Public Property EllipsoidHeight() As Double
            Get
                Return coord3
            End Get
            Set(ByVal value As Double)
                coord3 = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Class representing the Geocentric Cartesian coordinates.
    ''' </summary>
    ''' <remarks>Wikipedia: Geocentric coordinates are a Cartesian frame of reference for locating objects (in our case, points on the Earth) in space.
    ''' It comprises three numbers: X, Y and Z giving the direct distance in meters from a point to the center of the Earth.
    ''' </remarks>
    Public Class GeocentricCoord : Inherits Coord

        ''' <summary>
        ''' Creates new geocentric coordinates from given triplet.
        ''' </summary>
        ''' <param name="X">X component in meters.</param>
        ''' <param name="Y">Y component in meters.</param>
        ''' <param name="Z">Z component in meters.</param>
        Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
            coord1 = X
            coord2 = Y
            coord3 = Z
        End Sub

        ''' <summary>
        ''' Coverts geocentric coordinates to geodetic coordinates.
        ''' </summary>
        ''' <param name="ellipsoid">Ellipsoid to convert geocentric coordinates</param>
        ''' <returns>Geodetic coordinates</returns>
        Public Function Convert(ByVal ellipsoid As Ellipsoid) As GeodeticCoord
            ' Index 0 is latitude and index 1 is longitude, both in radians. Index 2 is the height
            ' in meters.
            Dim geod As Double() = GeodeticFunctions.GeocentricToGeodetic(coord1, coord2, coord3, ellipsoid)
            Return New GeodeticCoord(geod(0), geod(1), geod(2), GeodeticCoord.Unit.Rad)
        End Function

        ''' <summary>
        ''' Directly converts to geodetic coordinates on one plane.
        ''' </summary>
        ''' <param name="ellipsoid">Ellipsoid</param>
        ''' <param name="projection">Projection to convert geodetic coordinates.</param>
        ''' <returns>2-dimensional projected coordinates.</returns>
        Public Function Convert(ByVal ellipsoid As Ellipsoid, ByVal projection As ProjectionFormulas.ProjectionFormula) As ProjectedCoord
            ' Works through a geodetic intermediate: geocentric → geodetic → projected. The
            ' ellipsoid is used only in the first step.
            Return Me.Convert(ellipsoid).Convert(projection)
        End Function

        ''' <summary>
        ''' Gets or Sets the X component of geocentric coordinates.
        ''' </summary>
        Public Property X() As Double
            Get
                Return coord1
            End Get
            Set(ByVal value As Double)
                coord1 = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the Y component of geocentric coordinates.
        ''' </summary>
        Public Property Y() As Double
            Get
                Return coord2
            End Get
            Set(ByVal value As Double)
                coord2 = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the Z component of geocentric coordinates.
        ''' </summary>
        Public Property Z() As Double
            Get
                Return coord3
            End Get
            Set(ByVal value As Double)
                coord3 = value
            End Set
        End Property

    End Class
End Namespace
