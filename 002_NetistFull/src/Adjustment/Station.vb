' Holds one network station: its place in the normal equations, its coordinates, geoid height,
' state, standard deviations and error ellipse. After a solution, AdjustMyCoordinates adds this
' station's block of corrections to its coordinates. StoreDataNoiseSd and then StoreDatumNoiseSd
' fill the deviation array in two halves, and the ellipse methods read 2×2 blocks of nqs.Nxx.
' Every index into the equations is the block size (3 for Geodetic3D, 2 otherwise) times
' NormalEquationIndex. Deviations are stored multiplied by 100 and divided back by 100 when read
' through the default property.
Imports MatLibO

Namespace Adjustment
    Public Class Station
        'Contains information on a single station - coordinates, adjusted sd and ellipse -           


        'fields
#Region "Fields"
        ''' <summary>
        ''' Marks where this station's unknowns start, at block size times this value; 4 in a 3D
        ''' network gives unknowns 12, 13 and 14.
        ''' </summary>
        Dim _nQindex As Integer
        Dim _name As String

        Dim _state As State

        ''' <summary>
        ''' Holds three values from the geodetic constructor and two (northing, easting) from the
        ''' planar one. Coordinates hands out this array itself, so writes from outside land here.
        ''' </summary>
        Dim _coords() As Double 'latitude, longitude, height
        Dim _geoid As Double 'Geoid height
        ''' <summary>
        ''' Stays Nothing until FillAprioriSd or StoreDataNoiseSd assigns it. It then holds 2, 3, 4
        ''' or 6 values, depending on the dimension and on whether StoreDatumNoiseSd has appended
        ''' its half.
        ''' </summary>
        Dim _adjSd() As Double
        Dim _ellipse As Ellipse


#End Region

        'constructors
#Region "Constructors"
        Public Sub New(nqIndex As Integer, name As String, lat As Double, lon As Double, height As Double)
            _nQindex = nqIndex
            _name = name
            _coords = {lat, lon, height}
        End Sub
        Public Sub New(nqIndex As Integer, name As String, Northing As Double, Easting As Double)
            _nQindex = nqIndex
            _name = name
            _coords = {Northing, Easting}
        End Sub
#End Region


        'methods
#Region "Methods"
        Public Sub AdjustMyCoordinates(adjustedCorrections As MatLibO.Vector,
                                       data As Data,
                                       dimensions As Dimension)
            'transform the angular corrections into linear
            Select Case dimensions
                Case Dimension.Geodetic3D
                    Dim block As Integer = 3
                    'Setting the scale factors (m -> geodetic units)
                    Dim dM As Matrix = GeodeticFunctions.DifferentialMatrixLocal2Geodetic(_coords(0), _coords(2), data.Ellipsoid)
                    ' Only the (0,0) and (1,1) entries of the differential matrix are used,
                    ' scaling the first two corrections into coordinate changes. Every correction
                    ' is divided by 100 before it is added.
                    Dim KM_LxLy As Double = dM.Element(0, 0)
                    Dim KM_LxLz As Double = dM.Element(1, 1)

                    Dim ind As Integer = block * _nQindex
                    _coords(0) += adjustedCorrections.Element(ind) * KM_LxLy / 100.0
                    _coords(1) += adjustedCorrections.Element(ind + 1) * KM_LxLz / 100.0
                    ' Takes the height correction with no scale factor.
                    _coords(2) += adjustedCorrections.Element(ind + 2) / 100.0

                ' This case also reads _coords(2), so the station must have been built with three
                ' coordinates.
                Case Dimension.Geodetic2D
                    Dim block As Integer = 2
                    'Setting the scale factors (m -> geodetic units)
                    Dim dM As Matrix = GeodeticFunctions.DifferentialMatrixLocal2Geodetic(_coords(0), _coords(2), data.Ellipsoid)
                    Dim KM_LxLy As Double = dM.Element(0, 0)
                    Dim KM_LxLz As Double = dM.Element(1, 1)

                    Dim ind As Integer = block * _nQindex

                    _coords(0) += adjustedCorrections.Element(ind) * KM_LxLy / 100.0
                    _coords(1) += adjustedCorrections.Element(ind + 1) * KM_LxLz / 100.0

                ' Adds planar corrections directly, with only the division by 100.
                Case Dimension.Projected2D
                    Dim ind As Integer = 2 * _nQindex

                    _coords(0) += adjustedCorrections.Element(ind) / 100.0
                    _coords(1) += adjustedCorrections.Element(ind + 1) / 100.0

            End Select
        End Sub
        Public Sub FillAprioriSd(sdEast As Double, sdNorth As Double, sdUp As Double)
            ' Stores north first and east second, the reverse of the argument order, so the array
            ' follows the coordinate order; each value is multiplied by 100.
            _adjSd = {sdNorth * 100, sdEast * 100, sdUp * 100}
            _state = State.ControlWithAprioriSd
        End Sub
        Public Sub StoreDataNoiseSd(nqs As NormalEquations,
                                    dimension As Dimension,
                                    scaler As Double)
            ' Takes the square root of each diagonal cofactor times the scaler. The array is
            ' replaced, so earlier values, a priori ones included, are lost; any other dimension
            ' leaves it untouched.
            If dimension = Dimension.Geodetic3D Then
                ReDim _adjSd(2)
                Dim ind As Integer = 3 * _nQindex
                _adjSd(0) = Math.Sqrt(nqs.Nxx.Element(ind, ind) * scaler)
                _adjSd(1) = Math.Sqrt(nqs.Nxx.Element(ind + 1, ind + 1) * scaler)
                _adjSd(2) = Math.Sqrt(nqs.Nxx.Element(ind + 2, ind + 2) * scaler)
            ElseIf dimension = Dimension.Geodetic2D Or dimension = Dimension.Projected2D Then
                ReDim _adjSd(1)
                Dim ind As Integer = 2 * _nQindex
                _adjSd(0) = Math.Sqrt(nqs.Nxx.Element(ind, ind) * scaler)
                _adjSd(1) = Math.Sqrt(nqs.Nxx.Element(ind + 1, ind + 1) * scaler)
            End If
        End Sub
        Public Sub StoreDatumNoiseSd(sd As Double())
            'Stores the datum noise
            Dim length As Integer = _adjSd.Length
            ' Doubles the array and copies sd into the new upper half, so sd needs at least as
            ' many entries as the array had; 2 values become 4, with slots 2 and 3 taken from
            ' sd(0) and sd(1). A second call doubles it again, and an unset array raises
            ' NullReferenceException.
            ReDim Preserve _adjSd(2 * length - 1)
            For i As Integer = 0 To length - 1
                _adjSd(length + i) = sd(i)
            Next
        End Sub
        Public Function AbsoluteEllipse(nqs As NormalEquations,
                                        dimension As Dimension,
                                        scaler As Double) As Ellipse
            Dim ind As Integer
            If dimension = Dimension.Geodetic3D Then
                ind = 3 * _nQindex
            ElseIf dimension = Dimension.Geodetic2D Or dimension = Dimension.Projected2D Then
                ind = 2 * _nQindex
            Else
                Return Nothing
            End If

            ' Uses the first two unknowns of the block, with their variances and the covariance
            ' below the diagonal. The result is also kept for the Ellipse property.
            _ellipse = New Ellipse(nqs.Nxx.Element(ind, ind),
                                   nqs.Nxx.Element(ind + 1, ind + 1),
                                   nqs.Nxx.Element(ind + 1, ind), scaler)
            Return _ellipse
        End Function
        Public Overloads Function RelativeEllipse(st2 As Station, nqs As NormalEquations,
                                                  dimension As Dimension, scaler As Double) As Ellipse
            Dim ind1, ind2 As Integer
            If dimension = Dimension.Geodetic3D Then
                ind1 = 3 * _nQindex
                ind2 = 3 * st2._nQindex
            ElseIf dimension = Dimension.Geodetic2D Or dimension = Dimension.Projected2D Then
                ind1 = 2 * _nQindex
                ind2 = 2 * st2._nQindex
            Else
                Return Nothing
            End If

            With nqs.Nxx
                ' Each axis takes the variance of a difference of two points, q11 + q22 − 2·q12,
                ' and Nxy combines the four cross terms the same way. Unlike AbsoluteEllipse, the
                ' result is not stored.
                Dim Nxx As Double = .Element(ind1, ind1) + .Element(ind2, ind2) - 2 * .Element(ind1, ind2)
                Dim Nyy As Double = .Element(ind1 + 1, ind1 + 1) + .Element(ind2 + 1, ind2 + 1) - 2 * .Element(ind1 + 1, ind2 + 1)
                Dim Nxy As Double = .Element(ind1 + 1, ind1) + .Element(ind2 + 1, ind2) - .Element(ind1 + 1, ind2) - .Element(ind1, ind2 + 1)

                Return New Ellipse(Nxx, Nyy, Nxy, scaler)
            End With
        End Function

#End Region

        'properties
#Region "Properties"
        ''' <summary>
        ''' Changing this moves every later read of corrections, deviations and ellipses to another
        ''' block.
        ''' </summary>
        Public Property NormalEquationIndex As Integer
            Get
                Return _nQindex
            End Get
            Set(value As Integer)
                _nQindex = value
            End Set
        End Property
        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property
        ''' <summary>
        ''' Returns the stored array, not a copy, so TryIntersect in COGO writes coordinates
        ''' straight into the station through it.
        ''' </summary>
        Public ReadOnly Property Coordinates As Double()
            Get
                Return _coords
            End Get
        End Property
        Public ReadOnly Property StandardDeviations As Double()
            Get
                Return _adjSd
            End Get
        End Property
        'type = 0 for total, 1 for noise, 2 for datum noise
        Default Public ReadOnly Property StandardDeviation(ByVal i As Byte, noise As Byte) As Double
            Get
                ' Every value is divided back by 100. noise 1 reads the upper half written by
                ' StoreDatumNoiseSd, at i+3 for six values or i+2 for four, and returns 0 for any
                ' other length, such as after FillAprioriSd alone. noise above 1 reads the lower
                ' half. noise 0 is the square root of lower² − upper², clamped at zero, so stored
                ' 5 and 3 give sqrt(0.0025 − 0.0009) = 0.04.
                If noise = 0 Then
                    'datum noise + simulation noise
                    Return Math.Sqrt(Math.Max(Math.Pow(StandardDeviation(i, 2), 2) - Math.Pow(StandardDeviation(i, 1), 2), 0))
                ElseIf noise = 1 Then
                    'simulation noise
                    If _adjSd.Length = 6 Then
                        Return _adjSd(i + 3) / 100.0
                    ElseIf _adjSd.Length = 4 Then
                        Return _adjSd(i + 2) / 100.0
                    Else
                        Return 0
                    End If
                Else
                    'datum noise
                    Return _adjSd(i) / 100.0
                End If
            End Get
        End Property
        Public ReadOnly Property Ellipse As Ellipse
            Get
                Return _ellipse
            End Get
        End Property
        Public Property GeoidHeight As Double
            Get
                Return _geoid
            End Get
            Set(value As Double)
                _geoid = value
            End Set
        End Property
        Public Property StationState As State
            Get
                Return _state
            End Get
            Set(value As State)
                _state = value
            End Set
        End Property
#End Region

        'enums
        Public Enum State
            NewStation
            Control
            ControlWithAprioriSd
        End Enum
    End Class




End Namespace
