' Keeps azimuth observations in memory and moves them to and from the SQLite table OBS_AZIM.
' AzimuthSetTable adds VALUE and SD columns to those of ObservationSetTable. It overrides the row
' hooks so its rows are AzimuthSetRow objects, whose properties read and write those two columns.
' BuildDatabaseAdapter replaces the SQL text of the adapter the base class builds, and
' GetSqliteParameters appends @VALUE and @SD so those statements can bind the new columns.
' BindToDgv adds matching grid columns after the base ones.
Imports System.Text
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.Common
Imports System.Data.SQLite


Namespace NetistDb

''' <summary>
''' Table of azimuth sets
''' </summary>

Public Class AzimuthSetTable : Inherits ObservationSetTable

#Region "Fields"

    ''' <summary>
    ''' Built once in the constructor and exposed through the Column properties, so rows address
    ''' their fields by column object rather than by name.
    ''' </summary>
    Private _colValue As DataColumn
    Private _colSd As DataColumn

#End Region

#Region "Properties"

    Public ReadOnly Property ColumnAzimuthValue As DataColumn
        Get
            Return _colValue
        End Get
    End Property

    Public ReadOnly Property ColumnAzimuthSd As DataColumn
        Get
            Return _colSd
        End Get
    End Property

    Default Public ReadOnly Property AzimuthSet(ByVal index As Integer) As AzimuthSetRow
        Get
            Return CType(Rows.Item(index), AzimuthSetRow)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' DataTable calls these two hooks whenever it creates a row, through NewRow or Fill, which is
    ''' why the casts to AzimuthSetRow in this file succeed.
    ''' </summary>
    Protected Overrides Function GetRowType() As System.Type
        Return GetType(AzimuthSetRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(builder As System.Data.DataRowBuilder) As System.Data.DataRow
        Return New AzimuthSetRow(builder)
    End Function

    Public Sub Add(ByVal row As AzimuthSetRow)
        Rows.Add(CType(row, DataRow))
    End Sub

    ''' <summary>
    ''' Delete marks a loaded row as Deleted, so a later adapter Update sends a DELETE for this
    ''' row.
    ''' </summary>
    Public Sub Remove(ByVal row As AzimuthSetRow)
        ' A row still in the Added state is removed from Rows at once instead, since it was never
        ' saved.
        row.Delete()
    End Sub

    Public Function GetNewAzimuthSet() As AzimuthSetRow
        Return CType(NewRow(), AzimuthSetRow)
    End Function

    Public Sub New()

        TableName = "OBS_AZIM"

        'Define columns
        _colValue = New DataColumn("VALUE", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        ' New rows get VALUE 0 and SD 0.001 from these defaults, so both columns satisfy their
        ' non-null rule before the user types anything.
        _colSd = New DataColumn("SD", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0.001R}

        Columns.AddRange({_colValue, _colSd})

    End Sub

    Public Overrides Function BuildDatabaseAdapter(connection As SQLiteConnection, ts As SQLiteTransaction,
                                                   Optional CreateAllCommands As Boolean = True) As SQLiteDataAdapter

        Dim da As SQLiteDataAdapter = MyBase.BuildDatabaseAdapter(connection, ts, CreateAllCommands)

        Dim builder As New StringBuilder
        'SELECT
        builder.Append("SELECT ID,AT,TARGET,VALUE,SD,SELEC FROM OBS_AZIM;")
        da.SelectCommand.CommandText = builder.ToString

        ' With the flag False only the SELECT text is replaced, and the adapter is returned for
        ' reading.
        If CreateAllCommands = False Then Return da

        'insert
        builder.Clear()
        builder.AppendLine("INSERT INTO OBS_AZIM(AT,TARGET,VALUE,SD,SELEC) VALUES (@AT,@TARGET,@VALUE,@SD,@SELEC);")
        ' Returns the new rowid as a column named ID so the adapter can write it back into the
        ' row, letting later UPDATE and DELETE statements find that row through @OLD_ID.
        builder.Append("SELECT LAST_INSERT_ROWID() AS ID;")
        da.InsertCommand.CommandText = builder.ToString

        da.DeleteCommand.CommandText = "DELETE FROM OBS_AZIM WHERE ID = @OLD_ID;"

        da.UpdateCommand.CommandText = "UPDATE OBS_AZIM SET AT=@AT,TARGET=@TARGET,VALUE=@VALUE,SD=@SD,SELEC=@SELEC WHERE ID=@OLD_ID;"

        Return da

    End Function

    ''' <summary>
    ''' Each name must match a placeholder in the SQL above, and the third argument is the DataTable
    ''' column whose value the adapter sends.
    ''' </summary>
    Protected Overrides Function GetSqliteParameters() As List(Of System.Data.SQLite.SQLiteParameter)

        Dim parameters As List(Of SQLiteParameter) = MyBase.GetSqliteParameters()

        parameters.Add(New SQLiteParameter("@VALUE", DbType.Double, "VALUE"))
        parameters.Add(New SQLiteParameter("@SD", DbType.Double, "SD"))

        Return parameters

    End Function

    Public Overrides Sub BindToDgv(dgv As DataGridView, bs As BindingSource)

        MyBase.BindToDgv(dgv, bs)

        Dim col As DataGridViewTextBoxColumn

        col = New DataGridViewTextBoxColumn
        col.DataPropertyName = _colValue.ColumnName
        col.HeaderText = "Azimuth Value"

        dgv.Columns.Add(col)

        col = New DataGridViewTextBoxColumn
        col.DataPropertyName = _colSd.ColumnName
        col.HeaderText = "StDev"

        dgv.Columns.Add(col)

    End Sub

End Class

''' <summary>
''' Table row of azimuth sets
''' </summary>

Public Class AzimuthSetRow : Inherits ObservationSetRow

#Region "Fields"
    Dim _azSetTable As AzimuthSetTable
#End Region

    Protected Friend Sub New(ByVal builder As DataRowBuilder)

        MyBase.New(builder)

        _azSetTable = CType(Me.Table, AzimuthSetTable)

    End Sub

#Region "Properties"
    Public Property AzimuthValue As Double
        Get
            Return Field(Of Double)(_azSetTable.ColumnAzimuthValue)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_azSetTable.ColumnAzimuthValue, value)
        End Set
    End Property

    Public Property AzimuthSd As Double
        Get
            Return Field(Of Double)(_azSetTable.ColumnAzimuthSd)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_azSetTable.ColumnAzimuthSd, value)
        End Set
    End Property

#End Region

End Class

End Namespace
