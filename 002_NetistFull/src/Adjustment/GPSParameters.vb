' Keeps the transformation unknowns of the GPS lines: three local rotations, a scale, the standard
' deviations of all four, and a network centre used in radians by Math.Sin and Math.Cos. The
' centre is either passed in or averaged from the first two coordinates of the stations. Only the
' constructors write the centre, so the three GetMatrixR methods give the same skew-symmetric
' matrices every time they are called. Rotations, scale and their deviations are filled in later
' through the properties.
Imports MatLibO

Namespace Adjustment

    Public Class GPSParameters
        'contains info on parameters of each GPS line

        'fields
#Region "Fields"
        ''' <summary>
        ''' Indexed 0..2 through the default LocalRotation property, so any other index raises
        ''' IndexOutOfRangeException.
        ''' </summary>
        Dim _e(2) As Double
        Dim _ds As Double

        ''' <summary>
        ''' Both constructors give it four slots: 0..2 for the rotation deviations and 3 for the
        ''' scale deviation.
        ''' </summary>
        Dim _adjSd() As Double

        Dim _fo, _lo As Double 'Φο, λο the latitude and longitude of the centroid of the network
#End Region

        'constructor
#Region "Constructor"
        'constructor when the reference network should be defined
        Public Sub New(latCenter As Double, longCenter As Double)
            _fo = latCenter
            _lo = longCenter
            ReDim _adjSd(3)
        End Sub
        ''' <summary>
        ''' Averages the first two coordinates of every station, so two stations at latitudes 0.6
        ''' and 0.8 give _fo = 0.7. An empty dictionary divides 0 by 0 and leaves the centre as NaN.
        ''' </summary>
        Public Sub New(stations As Dictionary(Of Integer, Station))
            _fo = 0
            _lo = 0
            For Each st In stations.Values
                _fo += st.Coordinates(0)
                _lo += st.Coordinates(1)
            Next
            _fo /= stations.Count
            _lo /= stations.Count
            ReDim _adjSd(3)
        End Sub
#End Region

        'methods
#Region "Methods"
        ''' <summary>
        ''' Sets indices 0..2 of each row with m(j,i) = −m(i,j) and a zero diagonal, using both the
        ''' latitude and the longitude.
        ''' </summary>
        Public Function GetMatrixRNorth() As Matrix
            Dim m As New Matrix(2, 2)
            Dim Cx As Double = Math.Cos(_fo)
            Dim Cy As Double = Math.Cos(_lo)
            Dim Sx As Double = Math.Sin(_fo)
            Dim Sy As Double = Math.Sin(_lo)
            m.Element(0, 0) = 0
            m.Element(0, 1) = Cx
            m.Element(0, 2) = Sx * Sy
            m.Element(1, 0) = -Cx
            m.Element(1, 1) = 0
            m.Element(1, 2) = -Sx * Cy
            m.Element(2, 0) = -Sx * Sy
            m.Element(2, 1) = Sx * Cy
            m.Element(2, 2) = 0
            Return m
        End Function
        ''' <summary>
        ''' Depends only on the longitude and sets just the pairs that link the third axis to the
        ''' first two. For example, _lo = 0 gives m(0,2) = −1 and m(2,0) = 1, with m(1,2) and m(2,1)
        ''' at zero. Entries it does not set keep whatever the new Matrix holds.
        ''' </summary>
        Public Function GetMatrixREast() As Matrix
            Dim m As New Matrix(2, 2)
            Dim Cy As Double = Math.Cos(_lo)
            Dim Sy As Double = Math.Sin(_lo)
            m.Element(0, 2) = -Cy
            m.Element(1, 2) = -Sy
            m.Element(2, 0) = Cy
            m.Element(2, 1) = Sy
            Return m
        End Function
        ''' <summary>
        ''' Uses the same skew-symmetric pattern, with the sine of the latitude on the (0,1) pair
        ''' and cos(latitude) times sin or cos(longitude) on the other two pairs.
        ''' </summary>
        Public Function GetMatrixRUp() As Matrix
            Dim m As New Matrix(2, 2)
            Dim Cx As Double = Math.Cos(_fo)
            Dim Cy As Double = Math.Cos(_lo)
            Dim Sx As Double = Math.Sin(_fo)
            Dim Sy As Double = Math.Sin(_lo)
            m.Element(0, 1) = Sx
            m.Element(0, 2) = -Cx * Sy
            m.Element(1, 0) = -Sx
            m.Element(1, 2) = Cx * Cy
            m.Element(2, 0) = Cx * Sy
            m.Element(2, 1) = -Cx * Cy
            Return m
        End Function
#End Region

        'properties
#Region "Properties"
        ''' <summary>
        ''' Stores the local rotation (0:e, 1:n, 2:u) in radians
        ''' </summary>
        ''' <param name="axis">(0:x, 1:y, 2:z) (0:e, 1:n, 2:u) </param>
        ''' <value> in radians</value>
        ''' <returns>in radians</returns>
        Default Public Property LocalRotation(axis As Integer) As Double
            Get
                Return _e(axis)
            End Get
            Set(value As Double)
                _e(axis) = value
            End Set
        End Property
        Public Property LocalScale As Double
            Get
                Return _ds
            End Get
            Set(value As Double)
                _ds = value
            End Set
        End Property
        ''' <summary>
        ''' Only an axis above 2 gets ArgumentException; a negative axis reaches the array and
        ''' raises IndexOutOfRangeException.
        ''' </summary>
        Public Property StandardDevRotation(axis As Integer) As Double
            Get
                If axis > 2 Then
                    Throw New ArgumentException
                Else
                    Return _adjSd(axis)
                End If
            End Get
            Set(value As Double)
                If axis > 2 Then
                    Throw New ArgumentException
                Else
                    _adjSd(axis) = value
                End If
            End Set
        End Property
        Public Property StandardDevScale As Double
            Get
                Return _adjSd(3)
            End Get
            Set(value As Double)
                _adjSd(3) = value
            End Set
        End Property

        Public ReadOnly Property CenterOfNetwork As Double()
            Get
                ' Builds a new array on each call, so changing it never moves the stored centre.
                Return {_fo, _lo}
            End Get
        End Property
#End Region

    End Class
End Namespace
