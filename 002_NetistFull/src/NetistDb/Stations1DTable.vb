Imports System.Data.SQLite

Namespace NetistDb
''' <summary>
''' Station table of a levelling project (DodosDataSet), SQLite table STATIONS of its database.
''' </summary>
Public Class Stations1DTable
    Inherits DataTable
    Implements INetistTable

#Region " Columns "
    ''' <summary>
    ''' Created in the constructor; the Column properties hand them to Station1DRow, and BindToDgv
    ''' compares against _colId by reference.
    ''' </summary>
    Private _colId As DataColumn
    Private _colName As DataColumn
    Private _colKnown As DataColumn
    Private _colCoord1 As DataColumn
    Private _colCoord2 As DataColumn
    Private _colHeight As DataColumn
    Private _colHeightSd As DataColumn
    Private _colGeoidN As DataColumn
#End Region

#Region " Column Properties "
    Public ReadOnly Property ColumnId As DataColumn
        Get
            Return Me._colId
        End Get
    End Property

    Public ReadOnly Property ColumnName As DataColumn
        Get
            Return Me._colName
        End Get
    End Property

    Public ReadOnly Property ColumnKnown As DataColumn
        Get
            Return Me._colKnown
        End Get
    End Property

    Public ReadOnly Property ColumnCoordinate1 As DataColumn
        Get
            Return Me._colCoord1
        End Get
    End Property

    Public ReadOnly Property ColumnCoordinate2 As DataColumn
        Get
            Return Me._colCoord2
        End Get
    End Property

    Public ReadOnly Property ColumnHeight As DataColumn
        Get
            Return Me._colHeight
        End Get
    End Property

    Public ReadOnly Property ColumnHeightSd As DataColumn
        Get
            Return Me._colHeightSd
        End Get
    End Property

    Public ReadOnly Property ColumnGeoidN As DataColumn
        Get
            Return Me._colGeoidN
        End Get
    End Property
#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()

        ' Callers find the table as Tables("Stations").
        Me.TableName = "Stations"

        ' New rows get IDs counting down from 0, replaced by the database ID when inserted.
        Me._colId = New DataColumn("ID", GetType(Integer)) With {.AutoIncrement = True, .AutoIncrementStep = -1}
        ' NAME must be present and unique within the table, compared under the table's
        ' CaseSensitive setting; a duplicate or missing name makes Add, or a later edit, throw.
        Me._colName = New DataColumn("NAME", GetType(String)) With {.Unique = True, .AllowDBNull = False}
        ' A new row is a new, non-reference station with zero coordinates and height until these
        ' are set.
        Me._colKnown = New DataColumn("KNOWN", GetType(Integer)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me._colCoord1 = New DataColumn("COORD1", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me._colCoord2 = New DataColumn("COORD2", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me._colHeight = New DataColumn("HEIGHT", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        ' No default: a known station without a height sd is held fixed.
        Me._colHeightSd = New DataColumn("HEIGHT_SD", GetType(Double))
        ' The DataSet's DN expression reads this column through both station relations.
        Me._colGeoidN = New DataColumn("GEOID_N", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me.Columns.AddRange({Me._colId, Me._colName, Me._colKnown, Me._colCoord1, Me._colCoord2, Me._colHeight, Me._colHeightSd, Me._colGeoidN})

        ' The key is the ID alone, holding both the temporary IDs of unsaved rows and the database
        ' IDs of loaded rows, so Rows.Find works on either.
        Me.PrimaryKey = {Me._colId}
    End Sub
#End Region

#Region " Add new Station row "

    ''' <summary>
    ''' With NewRowFromBuilder this makes NewRow return Station1DRow, which GetNewStation1D casts
    ''' to.
    ''' </summary>
    Protected Overrides Function GetRowType() As System.Type
        Return GetType(Station1DRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(builder As System.Data.DataRowBuilder) As System.Data.DataRow
        Return New Station1DRow(builder)
    End Function

    Public Sub Add(ByVal station As Station1DRow)
        ' Rows.Add checks the NAME and key constraints here, throwing on a duplicate or missing
        ' name.
        Me.Rows.Add(station)
    End Sub

    ''' <summary>
    ''' The returned row is detached and holds the column defaults; NAME has no default, so set it
    ''' before Add.
    ''' </summary>
    Public Function GetNewStation1D() As Station1DRow
        Return CType(Me.NewRow(), Station1DRow)
    End Function
#End Region

#Region " Binding to Data Grid "

    Public Sub BindToDgv(ByVal dgv As DataGridView, ByVal bs As BindingSource) Implements INetistTable.BindToDgv
        dgv.Columns.Clear()
        For Each col As DataColumn In Me.Columns
            ' The ID column gets no grid column, so neither temporary nor database IDs are shown
            ' or edited in the grid; the column stays in the bound data.
            If col IsNot Me._colId Then
                dgv.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = col.ColumnName, .HeaderText = col.ColumnName})
            End If
        Next
        ' Only DataMember is set, so bs.DataSource must already be the DataSet holding this table
        ' as Stations.
        bs.DataMember = Me.TableName
    End Sub
#End Region

#Region " Build and Update Database adapter command "
    ''' <summary>
    ''' With CreateAllCommands False, only the SELECT is built, which is enough for filling.
    ''' </summary>
    Public Function BuildDatabaseAdapter(ByVal connection As SQLiteConnection, ByVal ts As SQLiteTransaction, Optional ByVal CreateAllCommands As Boolean = True) As SQLiteDataAdapter Implements INetistTable.BuildDatabaseAdapter
        Dim adapter As New SQLiteDataAdapter
        ' Columns come back by name, matching the DataTable columns, so Fill sets each cell
        ' including the database ID.
        adapter.SelectCommand = New SQLiteCommand("SELECT ID,NAME,KNOWN,COORD1,COORD2,HEIGHT,HEIGHT_SD,GEOID_N FROM STATIONS;", connection)

        ' Without the other commands, adapter.Update cannot write added, changed or deleted rows.
        If Not CreateAllCommands Then Return adapter

        ' One parameter set serves all three commands; each parameter reads its named source
        ' column of the row being written when the adapter runs the command.
        Dim sqlParams As New List(Of SQLiteParameter)
        sqlParams.Add(New SQLiteParameter("@name", DbType.String, "NAME"))
        sqlParams.Add(New SQLiteParameter("@known", DbType.Int64, "KNOWN"))
        sqlParams.Add(New SQLiteParameter("@c1", DbType.Double, "COORD1"))
        sqlParams.Add(New SQLiteParameter("@c2", DbType.Double, "COORD2"))
        sqlParams.Add(New SQLiteParameter("@h", DbType.Double, "HEIGHT"))
        sqlParams.Add(New SQLiteParameter("@hSd", DbType.Double, "HEIGHT_SD"))
        sqlParams.Add(New SQLiteParameter("@n", DbType.Double, "GEOID_N"))
        ' @oldId reads the row's Original ID, the one the database holds; DELETE needs it because
        ' a deleted row has no Current version.
        sqlParams.Add(New SQLiteParameter("@oldId", DbType.Int64, "ID", DataRowVersion.Original))

        ' FirstReturnedRecord writes the returned LAST_INSERT_ROWID into the row's ID.
        Dim sqlCmd As New SQLiteCommand("INSERT INTO STATIONS(NAME,KNOWN,COORD1,COORD2,HEIGHT,HEIGHT_SD,GEOID_N) VALUES (@name,@known,@c1,@c2,@h,@hSd,@n);SELECT LAST_INSERT_ROWID() AS ID;", connection) With {.Transaction = ts, .UpdatedRowSource = UpdateRowSource.FirstReturnedRecord}
        sqlCmd.Parameters.AddRange(sqlParams.ToArray)
        ' On Update, a new row with temporary ID -1 is inserted, the SELECT returns, say, 42, and
        ' the row's ID becomes 42, so later updates and deletes of it match the database row.
        adapter.InsertCommand = sqlCmd

        ' Only @oldId is used; a row added and deleted before saving is Detached and never reaches
        ' this command.
        sqlCmd = New SQLiteCommand("DELETE FROM STATIONS WHERE ID = @oldId;", connection) With {.Transaction = ts}
        sqlCmd.Parameters.AddRange(sqlParams.ToArray)
        adapter.DeleteCommand = sqlCmd

        ' Every column but ID is written; ID is never changed in the database, only matched.
        sqlCmd = New SQLiteCommand("UPDATE STATIONS SET NAME=@name,KNOWN=@known,COORD1=@c1,COORD2=@c2,HEIGHT=@h,HEIGHT_SD=@hSd,GEOID_N=@n WHERE ID=@oldId;", connection) With {.Transaction = ts}
        sqlCmd.Parameters.AddRange(sqlParams.ToArray)
        adapter.UpdateCommand = sqlCmd

        Return adapter
    End Function
#End Region

End Class

''' <summary>
''' Row of Stations1DTable.
''' </summary>
Public Class Station1DRow
    Inherits DataRow

    Private _stTable As Stations1DTable

    Protected Friend Sub New(ByVal builder As DataRowBuilder)
        MyBase.New(builder)
        ' Throws InvalidCastException if the row's table is not a Stations1DTable.
        _stTable = CType(Me.Table, Stations1DTable)
    End Sub

    Public ReadOnly Property StationId As Integer
        Get
            ' Read-only; after the insert command runs it holds the database ID instead of the
            ' temporary one, and Field(Of Integer) throws on DBNull.
            Return Field(Of Integer)(_stTable.ColumnId)
        End Get
    End Property

    Public Property Name As String
        Get
            Return Field(Of String)(_stTable.ColumnName)
        End Get
        Set(ByVal value As String)
            SetField(Of String)(_stTable.ColumnName, value)
        End Set
    End Property

    ''' <summary>
    ''' KNOWN 1 is a reference station, 0 a new one.
    ''' </summary>
    Public Property Known As Boolean
        Get
            ' Any stored value other than 1 reads as False; the setter writes only 1 or 0.
            Return Field(Of Integer)(_stTable.ColumnKnown) = 1
        End Get
        Set(ByVal value As Boolean)
            SetField(Of Integer)(_stTable.ColumnKnown, If(value, 1, 0))
        End Set
    End Property

    Public Property Height As Double
        Get
            Return Field(Of Double)(_stTable.ColumnHeight)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_stTable.ColumnHeight, value)
        End Set
    End Property

    ''' <summary>
    ''' Nothing when the station has no height standard deviation.
    ''' </summary>
    Public Property HeightSd As Double?
        Get
            ' Field(Of Double?) turns DBNull into Nothing instead of throwing, and SetField stores
            ' Nothing back as DBNull.
            Return Field(Of Double?)(_stTable.ColumnHeightSd)
        End Get
        Set(ByVal value As Double?)
            SetField(Of Double?)(_stTable.ColumnHeightSd, value)
        End Set
    End Property

    Public Property Coordinate1 As Double
        Get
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

    Public Property GeoidHeight As Double
        Get
            ' Backed by the GEOID_N column, which defaults to 0 for a new station.
            Return Field(Of Double)(_stTable.ColumnGeoidN)
        End Get
        Set(ByVal value As Double)
            SetField(Of Double)(_stTable.ColumnGeoidN, value)
        End Set
    End Property

End Class
End Namespace
