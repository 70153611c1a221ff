Imports System.Data.SQLite

Namespace NetistDb
''' <summary>
''' A priori standard deviations (m) of stations, table ST_VARIANCE, keyed by the station ID.
''' SD1 is north, SD2 east and SD3 up, as the input grid shows them.
''' </summary>
Public Class StationVarianceTable
    Inherits DataTable
    Implements INetistTable

    ''' <summary>
    ''' Created once in the constructor and handed out by the Column properties, which
    ''' StationVarianceRow uses to reach its cells.
    ''' </summary>
    Private _colId As DataColumn
    Private _colSdNorth As DataColumn
    Private _colSdEast As DataColumn
    Private _colSdUp As DataColumn

    Public ReadOnly Property ColumnId As DataColumn
        Get
            Return _colId
        End Get
    End Property

    Public ReadOnly Property ColumnSdNorth As DataColumn
        Get
            Return _colSdNorth
        End Get
    End Property

    Public ReadOnly Property ColumnSdEast As DataColumn
        Get
            Return _colSdEast
        End Get
    End Property

    Public ReadOnly Property ColumnSdUp As DataColumn
        Get
            Return _colSdUp
        End Get
    End Property

    Public Sub New()
        ' BindToDgv uses this name as the BindingSource DataMember, and the adapter's SQL names
        ' the same table literally.
        TableName = "ST_VARIANCE"

        ' One row a station; the DataSet's foreign key carries a new station's database ID into it.
        _colId = New DataColumn("ST_ID", GetType(Integer)) With {.AllowDBNull = False}
        ' Each standard deviation defaults to 0.01 m, so a new row left unset gets 0.01 m north,
        ' east and up; AllowDBNull False makes a null assignment throw.
        _colSdNorth = New DataColumn("SD1", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0.01R}
        _colSdEast = New DataColumn("SD2", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0.01R}
        _colSdUp = New DataColumn("SD3", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0.01R}
        Columns.AddRange({_colId, _colSdNorth, _colSdEast, _colSdUp})
        ' Keyed on ST_ID alone: a second row for the same station throws ConstraintException on
        ' Add, and Rows.Find takes a station ID.
        PrimaryKey = {_colId}
    End Sub

    ''' <summary>
    ''' This override and NewRowFromBuilder make NewRow build StationVarianceRow objects; without
    ''' them the CType in GetNewStationVarianceData would throw.
    ''' </summary>
    Protected Overrides Function GetRowType() As System.Type
        Return GetType(StationVarianceRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
        Return New StationVarianceRow(builder)
    End Function

    Public Sub Add(ByVal row As StationVarianceRow)
        Rows.Add(row)
    End Sub

    ''' <summary>
    ''' The row is detached until passed to Add; ST_ID has no default and forbids null, so it must
    ''' be set first or Add throws NoNullAllowedException.
    ''' </summary>
    Public Function GetNewStationVarianceData() As StationVarianceRow
        Return CType(NewRow(), StationVarianceRow)
    End Function

    Public Sub BindToDgv(dgv As DataGridView, bs As BindingSource) Implements INetistTable.BindToDgv
        ' Clearing first drops grid columns left from a table bound earlier; unlike
        ' Stations1DTable, every column including ST_ID gets a grid column.
        dgv.Columns.Clear()
        For Each col As DataColumn In Columns
            dgv.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = col.ColumnName, .HeaderText = col.ColumnName})
        Next
        ' Only DataMember is set, so bs.DataSource must already be the DataSet that holds this
        ' table under TableName.
        bs.DataMember = TableName
    End Sub

    ''' <summary>
    ''' With CreateAllCommands False, only the SELECT is built. ST_ID is written as given.
    ''' </summary>
    Public Function BuildDatabaseAdapter(connection As SQLiteConnection, ts As SQLiteTransaction, Optional CreateAllCommands As Boolean = True) As SQLiteDataAdapter Implements INetistTable.BuildDatabaseAdapter
        Dim adapter As New SQLiteDataAdapter
        adapter.SelectCommand = New SQLiteCommand("SELECT ST_ID,SD1,SD2,SD3 FROM ST_VARIANCE;", connection)

        ' Such an adapter has no insert, update or delete command, so it serves Fill only.
        If Not CreateAllCommands Then Return adapter

        ' ST_ID is written by INSERT and can be changed by UPDATE; @oldId finds the row by its key
        ' as loaded, so a station ID changed from 5 to 7 runs SET ST_ID=7 ... WHERE ST_ID=5.
        Dim sql() As String = {"INSERT INTO ST_VARIANCE(ST_ID,SD1,SD2,SD3) VALUES (@id,@sd1,@sd2,@sd3);",
                               "UPDATE ST_VARIANCE SET ST_ID=@id,SD1=@sd1,SD2=@sd2,SD3=@sd3 WHERE ST_ID=@oldId;",
                               "DELETE FROM ST_VARIANCE WHERE ST_ID=@oldId;"}
        Dim cmds(2) As SQLiteCommand
        For i = 0 To 2
            ' The three write commands join ts, so they commit or roll back with it; the SELECT is
            ' built without it.
            cmds(i) = New SQLiteCommand(sql(i), connection) With {.Transaction = ts}
            cmds(i).Parameters.AddRange({New SQLiteParameter("@id", DbType.Int64, "ST_ID"),
                                         New SQLiteParameter("@sd1", DbType.Double, "SD1"),
                                         New SQLiteParameter("@sd2", DbType.Double, "SD2"),
                                         New SQLiteParameter("@sd3", DbType.Double, "SD3"),
                                         New SQLiteParameter("@oldId", DbType.Int64, "ST_ID", DataRowVersion.Original)})
        Next
        adapter.InsertCommand = cmds(0)
        adapter.UpdateCommand = cmds(1)
        adapter.DeleteCommand = cmds(2)

        Return adapter
    End Function

End Class

''' <summary>
''' Row of StationVarianceTable.
''' </summary>
Public Class StationVarianceRow
    Inherits DataRow

    Private _varTable As StationVarianceTable

    Protected Friend Sub New(ByVal builder As DataRowBuilder)
        MyBase.New(builder)
        ' The CType throws InvalidCastException if the row's table is not a StationVarianceTable.
        _varTable = CType(Me.Table, StationVarianceTable)
    End Sub

    ''' <summary>
    ''' The StationId of the station.
    ''' </summary>
    Public Property VarianceId As Integer
        Get
            ' Field(Of Integer) throws while ST_ID is still DBNull, as on a fresh row from
            ' GetNewStationVarianceData.
            Return Field(Of Integer)(_varTable.ColumnId)
        End Get
        Set(ByVal value As Integer)
            ' Changing this on a row in the table changes its primary key; a value already used by
            ' another row throws ConstraintException.
            SetField(Of Integer)(_varTable.ColumnId, value)
        End Set
    End Property

    Public Property SdNorth As Double
        Get
            ' No check here: zero or negative values are stored as given.
            Return Field(Of Double)(_varTable.ColumnSdNorth)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_varTable.ColumnSdNorth, value)
        End Set
    End Property

    Public Property SdEast As Double
        Get
            Return Field(Of Double)(_varTable.ColumnSdEast)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_varTable.ColumnSdEast, value)
        End Set
    End Property

    Public Property SdUp As Double
        Get
            Return Field(Of Double)(_varTable.ColumnSdUp)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_varTable.ColumnSdUp, value)
        End Set
    End Property

End Class
End Namespace
