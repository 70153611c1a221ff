Namespace NetistDb
''' <summary>
''' Row of StationsTable.
''' </summary>
Public Class StationRow
    Inherits DataRow

    ''' <summary>
    ''' The owning table, cast once in the constructor; every property reads and writes through the
    ''' DataColumn objects it exposes rather than looking columns up by name.
    ''' </summary>
    Private _stTable As StationsTable

    ''' <summary>
    ''' Rows are made through a DataRowBuilder, so they come from the table's NewRow; the CType
    ''' throws InvalidCastException when that table is not a StationsTable.
    ''' </summary>
    Protected Friend Sub New(ByVal builder As DataRowBuilder)
        MyBase.New(builder)
        _stTable = CType(Me.Table, StationsTable)
    End Sub

    ''' <summary>
    ''' Negative for a station not yet written to the database.
    ''' </summary>
    Public ReadOnly Property StationId As Integer
        Get
            ' Read-only here, so callers never set the ID; Field(Of Integer) throws if the cell
            ' holds DBNull.
            Return Field(Of Integer)(_stTable.ColumnId)
        End Get
    End Property

    Public Property Name As String
        Get
            Return Field(Of String)(_stTable.ColumnName)
        End Get
        Set(ByVal value As String)
            ' SetField stores Nothing as DBNull.
            SetField(Of String)(_stTable.ColumnName, value)
        End Set
    End Property

    ''' <summary>
    ''' KNOWN 1 is a reference station, 0 a new one.
    ''' </summary>
    Public Property Known As Boolean
        Get
            ' Any stored value other than 1 reads as False, for example a KNOWN of 2 from the
            ' database; the setter writes only 1 or 0, so values set here read back unchanged.
            Return Field(Of Integer)(_stTable.ColumnKnown) = 1
        End Get
        Set(ByVal value As Boolean)
            SetField(Of Integer)(_stTable.ColumnKnown, If(value, 1, 0))
        End Set
    End Property

    Public Property Coordinate1 As Double
        Get
            ' This and the coordinate, geoid and deflection properties below pass values through
            ' unconverted, with no unit or range check.
            Return Field(Of Double)(_stTable.ColumnCoordinate1)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_stTable.ColumnCoordinate1, value)
        End Set
    End Property

    Public Property Coordinate2 As Double
        Get
            Return Field(Of Double)(_stTable.ColumnCoordinate2)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_stTable.ColumnCoordinate2, value)
        End Set
    End Property

    Public Property Coordinate3 As Double
        Get
            Return Field(Of Double)(_stTable.ColumnCoordinate3)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_stTable.ColumnCoordinate3, value)
        End Set
    End Property

    Public Property GeoidHeight As Double
        Get
            Return Field(Of Double)(_stTable.ColumnGeoidHeight)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_stTable.ColumnGeoidHeight, value)
        End Set
    End Property

    Public Property DeflectionXi As Double
        Get
            Return Field(Of Double)(_stTable.ColumnDeflectionXi)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_stTable.ColumnDeflectionXi, value)
        End Set
    End Property

    Public Property DeflectionEta As Double
        Get
            Return Field(Of Double)(_stTable.ColumnDeflectionEta)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_stTable.ColumnDeflectionEta, value)
        End Set
    End Property

End Class
End Namespace
