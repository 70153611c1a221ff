Imports System.Data.SQLite

Namespace NetistDb

''' <summary>
''' Base of the observation set tables: the ID, the AT and TARGET station IDs and the SELEC flag.
''' The DataSet links AT and TARGET to the station table; the subclasses add their columns and
''' set the SQL text of the commands built here.
''' </summary>
Public Class ObservationSetTable
    Inherits DataTable
    Implements INetistTable

#Region "Fields"

    Private _colId As DataColumn
    Private _colAt As DataColumn
    Private _colTarget As DataColumn
    Private _colSelected As DataColumn

#End Region

#Region "Properties"

    Public ReadOnly Property ColumnAt As DataColumn
        Get
            Return _colAt
        End Get
    End Property

    Public ReadOnly Property ColumnTarget As DataColumn
        Get
            Return _colTarget
        End Get
    End Property

    ''' <summary>
    ''' SELEC is 1 for an observation that takes part in the computations and 0 for a disabled one.
    ''' </summary>
    Public ReadOnly Property ColumnSelected As DataColumn
        Get
            Return _colSelected
        End Get
    End Property

    Public ReadOnly Property NetistDataSet As NetistDataSet
        Get
            Return CType(Me.DataSet, NetistDataSet)
        End Get
    End Property

#End Region

    Public Sub New()

        ' New rows get IDs counting down from 0, replaced by the database ID when inserted.
        _colId = New DataColumn("ID", GetType(Integer)) With {.AutoIncrement = True, .AutoIncrementStep = -1}
        _colAt = New DataColumn("AT", GetType(Integer)) With {.AllowDBNull = False}
        _colTarget = New DataColumn("TARGET", GetType(Integer)) With {.AllowDBNull = False}
        ' An integer, not a Boolean, so the filter "SELEC=1" works; no importer sets it.
        _colSelected = New DataColumn("SELEC", GetType(Integer)) With {.AllowDBNull = False, .DefaultValue = 1}

        Columns.AddRange({_colId, _colAt, _colTarget, _colSelected})
        PrimaryKey = {_colId}

    End Sub

    ''' <summary>
    ''' Builds the commands on the connection and transaction, each with its own list of
    ''' GetSqliteParameters; the subclasses set their CommandText. The insert writes the returned
    ''' ID into the row.
    ''' </summary>
    Public Overridable Function BuildDatabaseAdapter(connection As SQLiteConnection, ts As SQLiteTransaction,
                                                     Optional CreateAllCommands As Boolean = True) As SQLiteDataAdapter Implements INetistTable.BuildDatabaseAdapter

        Dim da As New SQLiteDataAdapter With {.SelectCommand = New SQLiteCommand(connection) With {.Transaction = ts}}

        If Not CreateAllCommands Then Return da

        da.InsertCommand = New SQLiteCommand(connection) With {.Transaction = ts, .UpdatedRowSource = UpdateRowSource.FirstReturnedRecord}
        da.UpdateCommand = New SQLiteCommand(connection) With {.Transaction = ts}
        da.DeleteCommand = New SQLiteCommand(connection) With {.Transaction = ts}
        For Each cmd In {da.InsertCommand, da.UpdateCommand, da.DeleteCommand}
            cmd.Parameters.AddRange(GetSqliteParameters().ToArray)
        Next

        Return da

    End Function

    ''' <summary>
    ''' The parameters of AT, TARGET and SELEC, and @OLD_ID, the loaded ID that UPDATE and DELETE
    ''' match.
    ''' </summary>
    Protected Overridable Function GetSqliteParameters() As List(Of SQLiteParameter)

        Return New List(Of SQLiteParameter) From {
            New SQLiteParameter("@AT", DbType.Int64, "AT"),
            New SQLiteParameter("@TARGET", DbType.Int64, "TARGET"),
            New SQLiteParameter("@SELEC", DbType.Int64, "SELEC"),
            New SQLiteParameter("@OLD_ID", DbType.Int64, "ID", DataRowVersion.Original)}

    End Function

    ''' <summary>
    ''' Clears the grid and adds the At and Target station columns; the subclasses add theirs.
    ''' </summary>
    Public Overridable Sub BindToDgv(dgv As DataGridView, bs As BindingSource) Implements INetistTable.BindToDgv

        dgv.Columns.Clear()
        ' The AT relation, added first by the DataSet, leads to the station table.
        Dim stations As DataRelation = ParentRelations(0)
        For Each col In {_colAt, _colTarget}
            dgv.Columns.Add(New DataGridViewComboBoxColumn With {.DataPropertyName = col.ColumnName,
                                                               .DataSource = stations.ParentTable.DefaultView,
                                                               .ValueMember = stations.ParentColumns(0).ColumnName,
                                                               .DisplayMember = "NAME",
                                                               .HeaderText = If(col Is _colAt, "At Station", "Target Station")})
        Next
        ' bs must already have the DataSet as its DataSource.
        bs.DataMember = TableName

    End Sub

End Class

''' <summary>
''' Row of an observation set table.
''' </summary>
Public Class ObservationSetRow
    Inherits DataRow

    Private _obsTable As ObservationSetTable

    Protected Friend Sub New(ByVal builder As DataRowBuilder)
        MyBase.New(builder)
        _obsTable = CType(Me.Table, ObservationSetTable)
    End Sub

    Public Property AtStationId As Integer
        Get
            Return Field(Of Integer)(_obsTable.ColumnAt)
        End Get
        Set(ByVal value As Integer)
            SetField(Of Integer)(_obsTable.ColumnAt, value)
        End Set
    End Property

    Public Property TargetStationId As Integer
        Get
            Return Field(Of Integer)(_obsTable.ColumnTarget)
        End Get
        Set(ByVal value As Integer)
            SetField(Of Integer)(_obsTable.ColumnTarget, value)
        End Set
    End Property

    ''' <summary>
    ''' The station row of AT, through the first parent relation the DataSet adds.
    ''' </summary>
    Public ReadOnly Property AtStation As DataRow
        Get
            Return GetParentRow(_obsTable.ParentRelations(0))
        End Get
    End Property

    ''' <summary>
    ''' The station row of TARGET, through the second parent relation the DataSet adds.
    ''' </summary>
    Public ReadOnly Property TargetStation As DataRow
        Get
            Return GetParentRow(_obsTable.ParentRelations(1))
        End Get
    End Property

    Public Property IsSelected As Boolean
        Get
            Return Field(Of Integer)(_obsTable.ColumnSelected) <> 0
        End Get
        Set(ByVal value As Boolean)
            SetField(Of Integer)(_obsTable.ColumnSelected, If(value, 1, 0))
        End Set
    End Property

    Public Function IsNullAtStation() As Boolean
        Return IsNull(_obsTable.ColumnAt)
    End Function

    Public Function IsNullTargetStation() As Boolean
        Return IsNull(_obsTable.ColumnTarget)
    End Function

End Class

End Namespace
