' Keeps levelling observations in memory and maps them to the SQLite table OBS_LEV.
' LevellingSetTable adds VALUE and SD columns to those of ObservationSetTable and sets the
' adapter's SQL for OBS_LEV. It supplies @VALUE and @SD to bind those columns and appends two grid
' columns for them after the base ones. LevellingSetRow is the typed row the table creates,
' reading and writing the two columns as LevellingValue and LevellingSd.
Imports System.Text
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.Common
Imports System.Data.SQLite


Namespace NetistDb

''' <summary>
''' Table of levelling sets
''' </summary>

Public Class LevellingSetTable : Inherits ObservationSetTable

#Region "Fields"

    Dim _sdType As Integer

    ''' <summary>
    ''' Built once in the constructor and exposed through the Column properties, which
    ''' LevellingSetRow uses to reach its fields by column object.
    ''' </summary>
    Private _colValue As DataColumn
    Private _colSd As DataColumn

#End Region

#Region "Properties"

    Public ReadOnly Property ColumnLevellingValue As DataColumn
        Get
            Return _colValue
        End Get
    End Property

    Public ReadOnly Property ColumnLevellingSd As DataColumn
        Get
            Return _colSd
        End Get
    End Property

    ''' <summary>
    ''' Rows.Item throws IndexOutOfRangeException outside 0 to Rows.Count - 1, and still counts rows
    ''' deleted by Remove until changes are accepted.
    ''' </summary>
    Default Public ReadOnly Property LevellingSet(ByVal index As Integer) As LevellingSetRow
        Get
            Return CType(Rows.Item(index), LevellingSetRow)
        End Get
    End Property

#End Region

    Protected Overrides Function GetRowType() As System.Type
        Return GetType(LevellingSetRow)
    End Function

    ''' <summary>
    ''' NewRow and Fill both create rows through this hook, so every row of the table is a
    ''' LevellingSetRow and the casts in this file hold.
    ''' </summary>
    Protected Overrides Function NewRowFromBuilder(builder As System.Data.DataRowBuilder) As System.Data.DataRow
        Return New LevellingSetRow(builder)
    End Function

    Public Sub Add(ByVal row As LevellingSetRow)
        Rows.Add(CType(row, DataRow))
    End Sub

    Public Sub Remove(ByVal row As LevellingSetRow)
        ' Delete marks the row as deleted, so a later adapter Update sends a DELETE for
        ' this row.
        row.Delete()
    End Sub

    ''' <summary>
    ''' The new row is detached with VALUE 0 and SD 0.01 already filled from the column defaults; it
    ''' joins the table through Add.
    ''' </summary>
    Public Function GetNewLevellingSet() As LevellingSetRow
        Return CType(NewRow(), LevellingSetRow)
    End Function

    Public Sub New()

        TableName = "OBS_LEV"

        'Define columns
        _colValue = New DataColumn("VALUE", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        _colSd = New DataColumn("SD", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0.01}

        Columns.AddRange({_colValue, _colSd})

    End Sub

    Public Overrides Function BuildDatabaseAdapter(connection As SQLiteConnection, ts As SQLiteTransaction,
                                                   Optional CreateAllCommands As Boolean = True) As SQLiteDataAdapter

        Dim da As SQLiteDataAdapter = MyBase.BuildDatabaseAdapter(connection, ts, CreateAllCommands)

        Dim builder As New StringBuilder
        'SELECT
        builder.Append("SELECT ID,AT,TARGET,VALUE,SD,SELEC FROM OBS_LEV;")
        da.SelectCommand.CommandText = builder.ToString

        ' With the flag False only the SELECT text is replaced, and the adapter is returned for
        ' reading.
        If CreateAllCommands = False Then Return da

        'insert
        builder.Clear()
        builder.AppendLine("INSERT INTO OBS_LEV(AT,TARGET,VALUE,SD,SELEC) VALUES (@AT,@TARGET,@VALUE,@SD,@SELEC);")
        ' Returns the new rowid as ID so the adapter can write it back into the row, which later
        ' UPDATE and DELETE statements locate by @OLD_ID.
        builder.Append("SELECT LAST_INSERT_ROWID() AS ID;")
        da.InsertCommand.CommandText = builder.ToString

        da.DeleteCommand.CommandText = "DELETE FROM OBS_LEV WHERE ID = @OLD_ID;"

        da.UpdateCommand.CommandText = "UPDATE OBS_LEV SET AT=@AT,TARGET=@TARGET,VALUE=@VALUE,SD=@SD,SELEC=@SELEC WHERE ID=@OLD_ID;"

        Return da

    End Function

    ''' <summary>
    ''' Each name must match a placeholder in the SQL above, and the third argument is the DataTable
    ''' column the adapter takes the value from.
    ''' </summary>
    Protected Overrides Function GetSqliteParameters() As List(Of System.Data.SQLite.SQLiteParameter)

        Dim parameters As List(Of SQLiteParameter) = MyBase.GetSqliteParameters()

        parameters.Add(New SQLiteParameter("@VALUE", DbType.Double, "VALUE"))
        parameters.Add(New SQLiteParameter("@SD", DbType.Double, "SD"))

        Return parameters

    End Function

    ''' <summary>
    ''' The two added grid columns bind by DataPropertyName to the VALUE and SD column names and
    ''' appear after the columns the base call adds.
    ''' </summary>
    Public Overrides Sub BindToDgv(dgv As DataGridView, bs As BindingSource)

        MyBase.BindToDgv(dgv, bs)

        Dim col As DataGridViewTextBoxColumn

        col = New DataGridViewTextBoxColumn
        col.DataPropertyName = _colValue.ColumnName
        col.HeaderText = "Height Difference"

        dgv.Columns.Add(col)

        col = New DataGridViewTextBoxColumn
        col.DataPropertyName = _colSd.ColumnName
        col.HeaderText = "Length"

        dgv.Columns.Add(col)

    End Sub

End Class

''' <summary>
''' Table row of levelling sets
''' </summary>

Public Class LevellingSetRow : Inherits ObservationSetRow

#Region "Fields"
    Dim _levTable As LevellingSetTable
#End Region

    Protected Friend Sub New(ByVal builder As DataRowBuilder)

        MyBase.New(builder)

        _levTable = CType(Me.Table, LevellingSetTable)

    End Sub

#Region "Properties"
    Public Property LevellingValue As Double
        Get
            Return Field(Of Double)(_levTable.ColumnLevellingValue)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_levTable.ColumnLevellingValue, value)
        End Set
    End Property

    Public Property LevellingSd As Double
        Get
            Return Field(Of Double)(_levTable.ColumnLevellingSd)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_levTable.ColumnLevellingSd, value)
        End Set
    End Property

#End Region

End Class

End Namespace
