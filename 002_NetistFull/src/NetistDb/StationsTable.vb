' Defines the STATIONS table: its typed columns, its StationRow rows, the grid layout that edits
' it and the SQLite adapter that loads and saves it. Rows come out of NewRow as StationRow.
' BindToDgv reads the options from the owning NetistDataSet to decide which coordinate and height
' columns to show. BuildDatabaseAdapter maps each column to a parameter shared by the insert,
' update and delete commands, all bound to one transaction.
Imports System.Data.SQLite
Imports System.Linq
Imports System.Windows.Forms
Imports System.Text

Namespace NetistDb
Public Class StationsTable
    Inherits DataTable
    Implements INetistTable

#Region " Columns "
    ''' <summary>
    ''' Column fields are created once in the constructor and exposed read-only, so callers use
    ''' these objects instead of looking columns up by name.
    ''' </summary>
    Private _colId As DataColumn
    Private _colName As DataColumn
    Private _colKnown As DataColumn
    Private _colCoord1 As DataColumn
    Private _colCoord2 As DataColumn
    Private _colCoord3 As DataColumn
    Private _colGeoidN As DataColumn
    Private _colDeflecXi As DataColumn
    Private _colDeflecEta As DataColumn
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

    Public ReadOnly Property ColumnCoordinate3 As DataColumn
        Get
            Return Me._colCoord3
        End Get
    End Property

    Public ReadOnly Property ColumnGeoidHeight As DataColumn
        Get
            Return Me._colGeoidN
        End Get
    End Property

    Public ReadOnly Property ColumnDeflectionXi As DataColumn
        Get
            Return Me._colDeflecXi
        End Get
    End Property

    Public ReadOnly Property ColumnDeflectionEta As DataColumn
        Get
            Return Me._colDeflecEta
        End Get
    End Property
#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()

        Me.TableName = "STATIONS"

        ' IDs assigned in memory count down from the seed (0, -1, -2 ...) rather than up toward
        ' the positive IDs SQLite normally assigns. On insert, the real ID from LAST_INSERT_ROWID
        ' replaces the temporary one.
        Me._colId = New DataColumn("ID", GetType(Integer)) With {.AutoIncrement = True, .AutoIncrementStep = -1}
        ' Names must be unique and present, so adding a second station with the same name throws.
        Me._colName = New DataColumn("NAME", GetType(String)) With {.Unique = True, .AllowDBNull = False}
        ' KNOWN is 0 for a new station and 1 for a reference station, matching the grid combo and
        ' the KNOWN = 1 test used when stations are loaded for adjustment.
        Me._colKnown = New DataColumn("KNOWN", GetType(Integer)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me._colCoord1 = New DataColumn("COORD1", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me._colCoord2 = New DataColumn("COORD2", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me._colCoord3 = New DataColumn("COORD3", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me.Columns.AddRange({Me._colId, Me._colName, Me._colKnown, Me._colCoord1, Me._colCoord2, Me._colCoord3})

        ' Geoid height and both deflections default to 0, so a station without them still
        ' satisfies the non-null rule.
        Me._colGeoidN = New DataColumn("GEOID_N", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me._colDeflecXi = New DataColumn("DEFLEC_XI", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me._colDeflecEta = New DataColumn("DEFLEC_ETA", GetType(Double)) With {.AllowDBNull = False, .DefaultValue = 0}
        Me.Columns.AddRange({Me._colGeoidN, Me._colDeflecXi, Me._colDeflecEta})

        ' The primary key lets Rows.Find look up a station by ID, and it is the parent column of
        ' the foreign keys in the data sets.
        Me.PrimaryKey = {Me._colId}
    End Sub
#End Region

#Region " Add new Station row "

    ''' <summary>
    ''' Together with NewRowFromBuilder, this makes both new and loaded rows StationRow instances,
    ''' which the casts in GetNewStation and the indexer rely on.
    ''' </summary>
    Protected Overrides Function GetRowType() As System.Type
        Return GetType(StationRow)
    End Function

    ''' <summary>
    ''' Allows the creation of a new StationRow.
    ''' </summary>
    ''' <returns>StationRow</returns>
    Protected Overrides Function NewRowFromBuilder(builder As System.Data.DataRowBuilder) As System.Data.DataRow
        Return New StationRow(builder)
    End Function

    ''' <summary>
    ''' The row must come from GetNewStation on this same table.
    ''' </summary>
    Public Sub Add(ByVal station As StationRow)
        Me.Rows.Add(station)
    End Sub

    ''' <summary>
    ''' Delete only marks a loaded row as Deleted, so the adapter's DELETE runs on the next update;
    ''' a row that was added but not yet saved is removed at once.
    ''' </summary>
    Public Sub Remove(ByVal station As StationRow)
        station.Delete()
    End Sub

    Public Function GetNewStation() As StationRow
        Return CType(Me.NewRow(), StationRow)
    End Function

    ''' <summary>
    ''' The index is the position in Rows, not the station ID.
    ''' </summary>
    Default Public ReadOnly Property Station(ByVal index As Integer) As StationRow
        Get
            Return CType(Me.Rows(index), StationRow)
        End Get
    End Property
#End Region

#Region " Dataset's property "

    ''' <summary>
    ''' Returns Nothing when the table is not in a DataSet, and the CType throws if the DataSet is
    ''' of another type.
    ''' </summary>
    Public ReadOnly Property NetistDataSet As NetistDataSet
        Get
            Dim ds As DataSet = Me.DataSet
            If ds Is Nothing Then Return Nothing
            Return CType(ds, NetistDataSet)
        End Get
    End Property

#End Region

#Region " Binding to Data Grid "

    ''' <summary>
    ''' The table must be in a NetistDataSet whose options are set, because the options decide the
    ''' columns. The grid is rebuilt from scratch on each call, and columns bind to the row by
    ''' column name through DataPropertyName.
    ''' </summary>
    Public Sub BindToDgv(ByVal dgv As DataGridView, ByVal bs As BindingSource) Implements INetistTable.BindToDgv
        dgv.Columns.Clear()
        Dim textCol As DataGridViewTextBoxColumn
        Dim comboCol As DataGridViewComboBoxColumn
        'Il cambio del tipo della stazione sarà gestito attraverso un dgv combo colum doppia Known=New e Known=Reference
        'Con questo accorgimento non c'è bisogno di gestirne la modifica a livello dell'MV.
        textCol = New DataGridViewTextBoxColumn With {.DataPropertyName = Me._colName.ColumnName, .HeaderText = "Station Name"}
        dgv.Columns.Add(textCol)

        ' KNOWN is edited through a combo backed by a small lookup table mapping 0 to New and 1 to
        ' Reference, so the grid writes the integer straight into the row.
        Dim dtTemp As New DataTable("TEMP_KNOWN_TYPES")
        dtTemp.Columns.Add(New DataColumn("TYPE_ID", GetType(Integer)))
        dtTemp.Columns.Add(New DataColumn("TYPE_STRING", GetType(String)))
        dtTemp.Rows.Add({0, "New"})
        dtTemp.Rows.Add({1, "Reference"})
        comboCol = New DataGridViewComboBoxColumn With {.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox,
                                                        .DataSource = dtTemp,
                                                        .DataPropertyName = Me._colKnown.ColumnName,
                                                        .ValueType = GetType(Integer),
                                                        .ValueMember = "TYPE_ID",
                                                        .DisplayMember = "TYPE_STRING",
                                                        .HeaderText = "Type"
                                                       }
        dgv.Columns.Add(comboCol)

        Dim opts As NetistOptions = Me.NetistDataSet.NetistOptions
        ' For projected coordinates, Easting (COORD2) is shown before Northing (COORD1); otherwise
        ' the order is Latitude (COORD1), then Longitude (COORD2).
        If opts.UsedCoordinateType = NetistOptions.CoordinateType.Projected Then
            textCol = New DataGridViewTextBoxColumn With {.DataPropertyName = Me._colCoord2.ColumnName}
            textCol.HeaderText = "Easting"
            dgv.Columns.Add(textCol)
            textCol = New DataGridViewTextBoxColumn With {.DataPropertyName = Me._colCoord1.ColumnName}
            textCol.HeaderText = "Northing"
            dgv.Columns.Add(textCol)
        Else
            textCol = New DataGridViewTextBoxColumn With {.DataPropertyName = Me._colCoord1.ColumnName}
            textCol.HeaderText = "Latitude"
            dgv.Columns.Add(textCol)
            textCol = New DataGridViewTextBoxColumn With {.DataPropertyName = Me._colCoord2.ColumnName}
            textCol.HeaderText = "Longitude"
            dgv.Columns.Add(textCol)
        End If

        Dim heightDesc As String
        ' Height, geoid height and deflection columns appear only for geodetic and local 3D
        ' projects, and the height label follows the height mode.
        If opts.NetistProjectType = NetistOptions.ProjectType.Geodetic Or opts.NetistProjectType = NetistOptions.ProjectType.Local3d Then
            If opts.HeightMode = NetistOptions.HeightType.Ellipsoidal Then
                heightDesc = "Ellipsoidal Height"
            Else
                heightDesc = "Orthometric Height"
            End If
            textCol = New DataGridViewTextBoxColumn With {.DataPropertyName = Me._colCoord3.ColumnName, .HeaderText = heightDesc}
            dgv.Columns.Add(textCol)

            'Sections dedicated to Geoid and Deflections
            textCol = New DataGridViewTextBoxColumn
            textCol.HeaderText = "Geoid Height"
            textCol.DataPropertyName = Me._colGeoidN.ColumnName
            dgv.Columns.Add(textCol)
            textCol = New DataGridViewTextBoxColumn
            textCol.HeaderText = "Deflection N-S"
            textCol.DataPropertyName = Me._colDeflecXi.ColumnName
            dgv.Columns.Add(textCol)
            textCol = New DataGridViewTextBoxColumn
            textCol.HeaderText = "Deflection W-E"
            textCol.DataPropertyName = Me._colDeflecEta.ColumnName
            dgv.Columns.Add(textCol)
        End If

        ' Points the BindingSource at this table by name, which resolves against the owning
        ' DataSet set as its DataSource.
        bs.DataMember = Me.TableName
    End Sub
#End Region

#Region " Build and Update Database adapter command "
    ''' <summary>
    ''' With CreateAllCommands False the adapter can only read, and the select command is never
    ''' given the transaction. Each parameter is tied to a source column, so the adapter fills it
    ''' from every row it saves.
    ''' </summary>
    Public Function BuildDatabaseAdapter(ByVal connection As SQLiteConnection, ByVal ts As SQLiteTransaction, Optional ByVal CreateAllCommands As Boolean = True) As SQLiteDataAdapter Implements INetistTable.BuildDatabaseAdapter
        Dim adapter As New SQLiteDataAdapter
        Dim sb As New StringBuilder
        sb.AppendLine("SELECT ID,NAME,KNOWN,COORD1,COORD2,COORD3,GEOID_N,DEFLEC_XI,DEFLEC_ETA FROM STATIONS;")
        adapter.SelectCommand = New SQLiteCommand(sb.ToString, connection)

        If Not CreateAllCommands Then Return adapter

        Dim sqlParams As New List(Of SQLiteParameter)
        sqlParams.Add(New SQLiteParameter("@name", DbType.String, "NAME"))
        sqlParams.Add(New SQLiteParameter("@known", DbType.Int64, "KNOWN"))
        sqlParams.Add(New SQLiteParameter("@c1", DbType.Double, "COORD1"))
        sqlParams.Add(New SQLiteParameter("@c2", DbType.Double, "COORD2"))
        sqlParams.Add(New SQLiteParameter("@c3", DbType.Double, "COORD3"))
        sqlParams.Add(New SQLiteParameter("@n", DbType.Double, "GEOID_N"))
        sqlParams.Add(New SQLiteParameter("@defXi", DbType.Double, "DEFLEC_XI"))
        sqlParams.Add(New SQLiteParameter("@defEta", DbType.Double, "DEFLEC_ETA"))
        ' The Original row version makes the WHERE clause target the ID the row had when loaded,
        ' even if the in-memory ID has since changed.
        sqlParams.Add(New SQLiteParameter("@oldId", DbType.Int64, "ID", DataRowVersion.Original))
        ' The UPDATE below spells it @oldID, and this provider matches parameter names by case.
        sqlParams.Add(New SQLiteParameter("@oldID", DbType.Int64, "ID", DataRowVersion.Original))

        sb.Clear()
        sb.AppendLine("INSERT INTO STATIONS(NAME,KNOWN,COORD1,COORD2,COORD3,GEOID_N,DEFLEC_XI,DEFLEC_ETA) VALUES (@name,@known,@c1,@c2,@c3,@n,@defXi,@defEta);")
        sb.AppendLine("SELECT LAST_INSERT_ROWID() AS ID;")
        ' FirstReturnedRecord copies the ID returned by the SELECT after the insert back into the
        ' row, replacing the negative temporary ID.
        Dim sqlCmd As New SQLiteCommand(sb.ToString, connection) With {.Transaction = ts, .UpdatedRowSource = UpdateRowSource.FirstReturnedRecord}
        sqlCmd.Parameters.AddRange(sqlParams.ToArray)
        adapter.InsertCommand = sqlCmd

        ' Deletes the row by the ID it had when loaded.
        sqlCmd = New SQLiteCommand("DELETE FROM STATIONS WHERE ID = @oldId;", connection) With {.Transaction = ts}
        sqlCmd.Parameters.AddRange(sqlParams.ToArray)
        adapter.DeleteCommand = sqlCmd

        sb.Clear()
        sb.AppendLine("UPDATE STATIONS SET NAME=@name,KNOWN=@known,COORD1=@c1,COORD2=@c2,COORD3=@c3,GEOID_N=@n,DEFLEC_XI=@defXi,DEFLEC_ETA=@defEta WHERE ID=@oldID;")
        sqlCmd = New SQLiteCommand(sb.ToString, connection) With {.Transaction = ts}
        sqlCmd.Parameters.AddRange(sqlParams.ToArray)
        adapter.UpdateCommand = sqlCmd

        Return adapter
    End Function
#End Region

End Class
End Namespace
