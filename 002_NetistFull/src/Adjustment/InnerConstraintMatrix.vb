' Builds the inner constraint rows for one station, so that a network's translations, rotations
' and scale can be fixed in the normal equations. Each constructor takes the station's coordinates
' as reduced by InnerConstraints.ReduceStationCoordinates, so the network center must already be
' set. It writes a full table of rows: unit translations, small-angle rotation rows and a scale
' row equal to the reduced coordinates. It then keeps only the rows whose flags are set on
' InnerConstraints. The properties expose those kept rows as translation, rotation and scale
' parts, or stacked as one matrix. The shared Contruct builds the same rows straight from a
' reduced coordinate vector of length 2 or 3.
Imports MatLibO

Namespace Adjustment
''' <summary>
'''   An inner constraint matrix 
''' </summary>
''' <remarks></remarks>
Public Class InnerConstraintMatrix
    Private _transMat As Double()()
    Private _rotMat As Double()()
    Private _scaleMat As Double()
    ''' <summary>
    '''   Inner constraint matrix (Rotations with the small angle approximation)
    ''' </summary>
    ''' <param name="ic">Inner constraint object</param>
    ''' <param name="s">The station being thrown</param>
    ''' <param name="ellipsoid">The network refefence ellipsoid</param>
    ''' <remarks></remarks>
    Sub New(ic As InnerConstraints, s As Station, ellipsoid As Ellipsoid)
        ' Three values are read, so this constructor suits only the geodetic 3D case, where the
        ' reduction yields geocentric X, Y, Z minus the network center.
        Dim redCoords() As Double = ic.ReduceStationCoordinates(s)
        Dim x As Double = redCoords(0)
        Dim y As Double = redCoords(1)
        Dim z As Double = redCoords(2)
        ' Rows 3 to 5 hold the coordinates crossed with each axis, and row 6 holds the coordinates
        ' themselves. For reduced (2, 3, 5), row 3 is {0, 5, -3}, row 4 is {-5, 0, 2}, row 5 is
        ' {3, -2, 0} and row 6 is {2, 3, 5}.
        Dim NcartToLoc As New Matrix( _
                                  New Double()() {New Double() {1, 0, 0}, _
                                   New Double() {0, 1, 0}, _
                                   New Double() {0, 0, 1}, _
                                   New Double() {0, z, -y}, _
                                   New Double() {-z, 0, x}, _
                                   New Double() {y, -x, 0}, _
                                   New Double() {x, y, z}})

        'Local Differential
        NcartToLoc *= GeodeticFunctions.DifferentialMatrixLocal2Cartesian(s.Coordinates(0), s.Coordinates(1), ellipsoid)
        ' Rows are kept in north, east, up order, and only for flags that are on. With North and
        ' Up set, the list holds Data(0) and then Data(2).
        Dim t As New List(Of double())
        If ic.TranslationNorth Then
            t.Add(NcartToLoc.Data(0))
        End If
        If ic.TranslationEast Then
            t.Add(NcartToLoc.Data(1))
        End If
        If ic.TranslationUp Then
            t.Add(NcartToLoc.Data(2))
        End If
        ' When no translation flag is on, this is an empty array, which FullMatrix adds without
        ' effect.
        _transMat = t.ToArray()
        Dim r As New List(Of double())
        If ic.RotationNorth Then
            r.Add(NcartToLoc.Data(3))
        End If
        If ic.RotationEast Then
            r.Add(NcartToLoc.Data(4))
        End If
        If ic.RotationUp Then
            r.Add(NcartToLoc.Data(5))
        End If
        ' Like the translation part, this can be empty. _scaleMat is assigned only when Scale is
        ' on.
        _rotMat = r.ToArray()
        If ic.Scale Then
            _scaleMat = NcartToLoc.Data(6)
        End If
    End Sub
    ''' <summary>
    '''  Inner Constraint Matrix, for a Projected 2D
    ''' </summary>
    ''' <param name="ic">The inner constraints</param>
    ''' <param name="s">The station</param>
    ''' <remarks></remarks>
    Sub New(ic As InnerConstraints, s As Station)
        ' A projected station reduces to easting and northing only, so there is no third
        ' coordinate.
        Dim redCoords As New Vector(ic.ReduceStationCoordinates(s), Vector.Type.Column)
        Dim x As Double = redCoords.Element(0)
        Dim y As Double = redCoords.Element(1)
        ' Row 2 is the rotation about the up axis and row 3 is the scale row. For reduced (4, 1),
        ' these are {1, -4} and {4, 1}.
        Dim NcartToLoc As New Matrix( _
                                  New Double()() {New Double() {1, 0}, _
                                   New Double() {0, 1}, _
                                   New Double() {y, -x}, _
                                   New Double() {x, y}})
        Dim t As New List(Of double())
        If ic.TranslationNorth Then
            t.Add(NcartToLoc.Data(0))
        End If
        If ic.TranslationEast Then
            t.Add(NcartToLoc.Data(1))
        End If
        ' TranslationUp, RotationNorth and RotationEast are never read in this constructor, so
        ' only the two plane translations, the up rotation and scale can be applied.
        _transMat = t.ToArray()
        ' _rotMat is empty and _scaleMat stays Nothing when their flag is off.
        If ic.RotationUp Then
            _rotMat = {NcartToLoc.Data(2)}
        Else
            _rotMat = New Double()() {}
        End If
        If ic.Scale Then
            _scaleMat = NcartToLoc.Data(3)
        End If
    End Sub
    ''' <summary>
    '''  Inner Constraint Matrix given a rotation matrix 
    ''' </summary>
    ''' <param name="ic">The inner constraints</param>
    ''' <param name="s">The station</param>
    ''' <param name="Rot">The rotation matrix</param>
    ''' <remarks>This Constructor will be used to get the rotation matrix from small angles and is used only in small adjustments</remarks>
    Sub New(ic As InnerConstraints, s As Station, Rot As Matrix)
        ' The reduced coordinates are turned by Rot before the rows are built. Unlike the first
        ' constructor, the rows are not multiplied by the local differential matrix afterwards.
        Dim redCoords As Vector = Rot * New Vector(ic.ReduceStationCoordinates(s), Vector.Type.Column)
        Dim x As Double = redCoords.Element(0)
        Dim y As Double = redCoords.Element(1)
        Dim z As Double = redCoords.Element(2)
        Dim NcartToLoc As New Matrix( _
                            New Double()() {New Double() {1, 0, 0}, _
                             New Double() {0, 1, 0}, _
                             New Double() {0, 0, 1}, _
                             New Double() {0, z, -y}, _
                             New Double() {-z, 0, x}, _
                             New Double() {y, -x, 0}, _
                             New Double() {x, y, z}})
        Dim t As New List(Of Double())
        If ic.TranslationNorth Then
            t.Add(NcartToLoc.Data(0))
        End If
        If ic.TranslationEast Then
            t.Add(NcartToLoc.Data(1))
        End If
        If ic.TranslationUp Then
            t.Add(NcartToLoc.Data(2))
        End If
        _transMat = t.ToArray()
        ' ToArray has already copied the translation rows into a new array, so clearing t here
        ' leaves _transMat intact while the list is reused for rotations.
        t.Clear()
        If ic.RotationNorth Then
            t.Add(NcartToLoc.Data(3))
        End If
        If ic.RotationEast Then
            t.Add(NcartToLoc.Data(4))
        End If
        If ic.RotationUp Then
            t.Add(NcartToLoc.Data(5))
        End If
        _rotMat = t.ToArray()
        If ic.Scale Then
            _scaleMat = NcartToLoc.Data(6)
        End If
    End Sub
    ''' <summary>
    '''   Construct the inner constraint matrix without rotations
    ''' </summary>
    ''' <param name="ic">The inner constraints object</param>
    ''' <param name="coords">The reduced coordinates of a station</param>
    ''' <returns>Returns the inner constraint matrix</returns>
    ''' <remarks>This function is geared to when it's called just to get the translations and scale from an inner constraint matrix</remarks>
    Public Shared Function Contruct(ic As InnerConstraints, coords As Vector) As Matrix
        Dim t As New List(Of Double())
        ' The dimension is taken only from the vector length. A length of 3 gives up to seven
        ' rows, and a length of 2 gives up to four.
        If coords.Length = 3 Then
            Dim x As Double = coords.Element(0)
            Dim y As Double = coords.Element(1)
            Dim z As Double = coords.Element(2)
            If ic.TranslationNorth Then
                t.Add({1, 0, 0})
            End If
            If ic.TranslationEast Then
                t.Add({0, 1, 0})
            End If
            If ic.TranslationUp Then
                t.Add({0, 0, 1})
            End If
            If ic.RotationNorth Then
                t.Add({0, z, -y})
            End If
            If ic.RotationEast Then
                t.Add({-z, 0, x})
            End If
            If ic.RotationUp Then
                t.Add({y, -x, 0})
            End If
            If ic.Scale Then
                t.Add({x, y, z})
            End If
        ElseIf coords.Length = 2 Then
            Dim x As Double = coords.Element(0)
            Dim y As Double = coords.Element(1)
            If ic.TranslationNorth Then
                t.Add({1, 0})
            End If
            If ic.TranslationEast Then
                t.Add({0, 1})
            End If
            ' In 2D only RotationUp adds a rotation row, matching the projected constructor.
            If ic.RotationUp Then
                t.Add({y, -x})
            End If
            If ic.Scale Then
                t.Add({x, y})
            End If
        Else
            ' Any vector that is not 2 or 3 long stops here, before a matrix is built.
            Throw New ArgumentException("Other dimensions not yet written")
        End If
        ' The rows appear in the same order as the flags above: translations, then rotations, then
        ' scale.
        Return New Matrix(t.ToArray())
    End Function
    Public ReadOnly Property TranslationSubMatrix As Matrix
        Get
            ' Each read builds a new Matrix from the stored rows.
            Return New Matrix(_transMat)
        End Get
    End Property
    Public ReadOnly Property RotationSubMatrix As Matrix
        Get
            Return New Matrix(_rotMat)
        End Get
    End Property
    Public ReadOnly Property ScaleMatrix As Vector
        Get
            ' The scale row is exposed as a row vector, so callers transpose it to get a column.
            Return New Vector(_scaleMat, Vector.Type.Row)
        End Get
    End Property
    Public ReadOnly Property FullMatrix As Matrix
        Get
            ' The rows are stacked as translations, rotations, then scale, which is the same order
            ' that Contruct uses.
            Dim full As New List(Of Double())
            full.AddRange(_transMat)
            full.AddRange(_rotMat)
            If _scaleMat IsNot Nothing Then
                full.Add(_scaleMat)
            End If
            ' If every flag is off, no rows are left, so the property throws rather than building
            ' a matrix with no rows.
            If full.Count > 0 Then
                Return New Matrix(full.ToArray())
            End If
            Throw New Exception("No Constraints")
        End Get
    End Property
End Class
End Namespace
