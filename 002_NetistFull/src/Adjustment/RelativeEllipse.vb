' Pairs two station ids with an Ellipse. Station objects are not stored: FromStation and ToStation
' look them up by id in whatever Data instance the caller passes, so one instance can be read
' against different data sets.
Namespace Adjustment
    Public Class RelativeEllipse

        Private _connector As Integer()
        Private _relativeEllipse As Ellipse

        Public Sub New(ByVal fromStation As Integer, ByVal toStation As Integer, ByVal ellipse As Ellipse)
            _connector = New Integer() {fromStation, toStation}
            _relativeEllipse = ellipse
        End Sub

        ''' <summary>
        ''' Default property, so rel(data) returns the from-station; the id must be a key of
        ''' data.Stations.
        ''' </summary>
        Default Public ReadOnly Property FromStation(ByVal data As Data) As Station
            Get
                Return data.Stations(_connector(0))
            End Get
        End Property

        Public ReadOnly Property FromStationId As Integer
            Get
                Return _connector(0)
            End Get
        End Property

        Public ReadOnly Property ToStation(ByVal data As Data) As Station
            Get
                Return data.Stations(_connector(1))
            End Get
        End Property

        Public ReadOnly Property ToStationId As Integer
            Get
                Return _connector(1)
            End Get
        End Property

        ''' <summary>
        ''' Returns the ellipse given to the constructor, unchanged.
        ''' </summary>
        Public ReadOnly Property ia As Ellipse
            Get
                Return _relativeEllipse
            End Get
        End Property
    End Class
End Namespace
