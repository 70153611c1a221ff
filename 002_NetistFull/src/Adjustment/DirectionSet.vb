' Holds one nuisance orientation unknown, identified by an observing station key and a set number
' that are fixed at construction. Value is written later by direction observations as computed
' azimuth minus observed direction, in gons.
Namespace Adjustment

    Public Class DirectionSet

        Private _atId As Integer
        Private _setNum As Integer
        Private _value As Double

        Public Sub New(ByVal atStationId As Integer, ByVal setNum As Integer)
            _atId = atStationId
            _setNum = setNum
        End Sub

        Public ReadOnly Property AtStationKey() As Integer
            Get
                Return _atId
            End Get
        End Property
        Public ReadOnly Property SetNumber() As Integer
            Get
                Return _setNum
            End Get
        End Property
        ''' <summary>
        ''' Stays 0 until a direction of this set computes it.
        ''' </summary>
        Public Property Value() As Double
            Get
                Return _value
            End Get
            Set(ByVal value As Double)
                _value = value
            End Set
        End Property
    End Class

End Namespace
