' Keeps a project's SQLite database as a working copy (.nwd) beside a saved file (.ndb), copying
' saved to working on construction and working to saved on request, and moving the working copy
' when the project directory changes. Every operation opens its own connection from the shared
' connection string, which always names the working copy. LoadDataBase and UpdateDatabase fill and
' persist a whole NetistDataSet, while LoadDataBaseTable and UpdateDataBaseTable do the same for
' one table. After station or observation writes, the project's NetView station points and
' observation lines are rebuilt from the STATIONS and NETVIEW_OBS queries.
Option Strict Off

Imports System.Data.SQLite
Imports System.Text
Imports System.IO


Public Class NetistDatabaseEditor

#Region "Members"

    ''' <summary>
    ''' Points at the working copy, never the saved file; rewritten when the project directory
    ''' changes so that later connections follow the moved file.
    ''' </summary>
    Private connString As String

    ''' <summary>
    ''' This project which created this database editor
    ''' </summary>
    Private project As GeoProject
#End Region
    ''' <summary>
    ''' Database Editor constructor. 
    ''' Opens the saved database of the given project, or creates a new one
    ''' </summary>
    Sub New(project As GeoProject)
        Me.project = project
        ' foreign keys=TRUE makes SQLite enforce foreign key constraints on each connection, which
        ' is why UpdateDatabase orders its deletes and inserts between tables.
        connString = String.Format("Data Source = {0};foreign keys=TRUE;", GetTemporaryWorkingDatabaseFilePath())
        ' When a saved .ndb exists the working copy is overwritten from it, replacing any leftover
        ' .nwd; otherwise the schema is built from scratch in the working file.
        If File.Exists(GetSavedDatabaseFilePath()) Then


            CreateWorkingFileFromSavedDatabaseFile()
        Else
            CreateNewDataBase()
        End If
        AddHandler project.CurrentDirectoryChanging, AddressOf GeoProject_ProjectDirectoryChanging
    End Sub

#Region "Database structure"

    Sub CreateNewDataBase()

        Using conn As New SQLiteConnection(Me.connString)
            conn.Open()

            Using transaction = conn.BeginTransaction
                Using cmd As New SQLiteCommand(conn)
                    cmd.Transaction = transaction
                    ' The embedded script runs as a single ExecuteNonQuery, so all its statements
                    ' fall inside the one transaction committed below.
                    Dim stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("NetistFull.SQLTableCreator.txt")
                    Using sw As New StreamReader(stream)
                        Dim content As String = sw.ReadToEnd

                        cmd.CommandText = content
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                transaction.Commit()
            End Using
            conn.Close()
        End Using
    End Sub

#End Region

#Region "File save"

    ''' <summary>
    ''' Temporary database file path
    ''' </summary>
    Private Function GetTemporaryWorkingDatabaseFilePath() As String
        ' Derived by appending the extension to the project path, e.g. "net.geo" gives
        ' "net.geo.nwd".
        Return String.Format("{0}.nwd", project.ProjectFilePath)
    End Function
    ''' <summary>
    ''' Database file path
    ''' </summary>
    Private Function GetSavedDatabaseFilePath() As String
        ' Same rule as the working path, e.g. "net.geo" gives "net.geo.ndb".
        Return String.Format("{0}.ndb", project.ProjectFilePath)
    End Function

    ''' <summary>
    ''' On project directory changed, the working database must change location
    ''' </summary>
    Private Sub GeoProject_ProjectDirectoryChanging(newPath As String)
        ' Relies on ProjectFilePath still holding the old location when the event is raised, since
        ' the source path is computed from it.
        Dim oldDataBaseFilePath As String = GetTemporaryWorkingDatabaseFilePath()
        Dim newDataBaseFilePath As String = $"{newPath}.nwd"
        ' An existing file at the destination is removed first because File.Move throws when the
        ' target exists.
        If File.Exists(newDataBaseFilePath) Then
            File.Delete(newDataBaseFilePath)
        End If
        File.Move(oldDataBaseFilePath, newDataBaseFilePath)
        ' Adapter objects already obtained from the properties below were built with the previous
        ' string and are not updated.
        connString = $"Data Source = {newDataBaseFilePath};foreign keys=TRUE;"
    End Sub

    Public Sub SaveNdbFileInCurrentDirectory()
        Dim oldfile As String = GetTemporaryWorkingDatabaseFilePath()
        Dim newFile As String = GetSavedDatabaseFilePath()
        ' The only path from working copy to saved file; overwrites the saved file each time.
        File.Copy(oldfile, newFile, True)
    End Sub
    Private Sub CreateWorkingFileFromSavedDatabaseFile()
        File.Copy(GetSavedDatabaseFilePath, GetTemporaryWorkingDatabaseFilePath, True)
    End Sub
    ''' <summary>
    ''' Only the working copy is removed; the saved .ndb is left untouched.
    ''' </summary>
    Public Sub CleanTemporaryWorkingFile()
        Dim workingFilePath = GetTemporaryWorkingDatabaseFilePath()
        If File.Exists(workingFilePath) Then
            File.Delete(workingFilePath)
        End If
    End Sub
#End Region

#Region "Basic Table Updaters"

    Public Sub LoadDataBaseTable(t As NetistDb.INetistTable)

        Using conn As New SQLiteConnection(connString)
            conn.Open()
            ' The False flag and Nothing transaction give a read adapter; Fill adds the rows into
            ' the table, so the INetistTable must also be a DataTable.
            Using adapter = t.BuildDatabaseAdapter(conn, Nothing, False)
                adapter.Fill(CType(t, DataTable))
            End Using
            conn.Close()
        End Using
    End Sub

    Public Sub UpdateDataBaseTable(t As NetistDb.INetistTable)

        Using conn As New SQLiteConnection(connString)
            conn.Open()

            Using transaction = conn.BeginTransaction
                Try
                    Using adapter = t.BuildDatabaseAdapter(conn, transaction, True)
                        adapter.Update(CType(t, DataTable))
                    End Using

                    transaction.Commit()
                    ' The project is marked changed only after a successful commit; on an
                    ' SQLiteException the user sees a message and the transaction is rolled back.
                    Me.project.HasChanges = True
                Catch ex As SQLiteException
                    MsgBox("Cannot Update database..", MsgBoxStyle.Critical, "SQLite Error")
                    transaction.Rollback()
                End Try
            End Using
            ' Runs whether the update committed or rolled back; for stations it reloads station
            ' points, clears observation ellipses and redraws the default view.
            If TypeOf t Is NetistDb.StationsTable Then
                UpdateNetworkView(conn, True, False, True)
            End If

            conn.Close()
        End Using
    End Sub

#End Region

#Region "Dataset load and update"

    ''' <summary>
    ''' Load a dataset from database
    ''' </summary>
    Public Function LoadDataBase() As NetistDb.NetistDataSet
        ' Each table in the new dataset gets its own read adapter and is filled over the same open
        ' connection.
        Dim ds As NetistDb.NetistDataSet = New NetistDb.NetistDataSet(Me.project.ProjectOptions)
        Using conn As New SQLiteConnection(connString)
            conn.Open()
            For Each t As DataTable In ds.Tables
                Using adapter = CType(t, NetistDb.INetistTable).BuildDatabaseAdapter(conn, Nothing, False)
                    adapter.Fill(t)
                End Using
            Next
            conn.Close()
        End Using
        Return ds
    End Function
    ''' <summary>
    ''' Update all the dataset changes to the database
    ''' </summary>
    Public Sub UpdateDatabase(ds As NetistDb.NetistDataSet)
        Dim stationChanged As Boolean
        Dim obschanged As Boolean
        Dim obsPointAdd As Boolean
        Using conn As New SQLiteConnection(connString)
            conn.Open()

            Using Transaction = conn.BeginTransaction
                Dim adapters As New Dictionary(Of NetistDb.INetistTable, SQLiteDataAdapter)
                For Each t As NetistDb.INetistTable In ds.Tables
                    ' Only tables with at least one added, modified or deleted row get an adapter;
                    ' with none, nothing is committed below and HasChanges is left alone.
                    If CType(t, DataTable).AsEnumerable.Any(Function(r) Not (r.RowState = DataRowState.Unchanged)) Then
                        Dim tableAdapter = t.BuildDatabaseAdapter(conn, Transaction, True)
                        ' Rows keep their pending state until the whole transaction commits.
                        tableAdapter.AcceptChangesDuringUpdate = False
                        adapters.Add(t, tableAdapter)
                    End If
                Next
                ' Captured before any Update, while these rows still report the Added state, so
                ' the rollback path can restore them.
                Dim added = ds.Tables.Cast(Of DataTable).SelectMany(Function(t) t.Select(String.Empty, String.Empty, DataViewRowState.Added)).ToList()

                Try

                    ' Four phases run in order: deletes in non-station tables, station inserts and
                    ' edits, inserts and edits in other tables, then station deletes. Rows that
                    ' refer to stations are thus removed before the stations they refer to, and
                    ' new stations exist before rows pointing at them are inserted, as the
                    ' enforced foreign keys require.
                    For Each t As DataTable In adapters.Keys
                        If Not t Is ds.Stations Then
                            adapters(t).Update(t.Select(String.Empty, String.Empty, DataViewRowState.Deleted))
                            ' Set for any changed non-station table, even one whose changes were
                            ' only inserts or edits.
                            obschanged = True
                        End If
                    Next

                    If adapters.ContainsKey(ds.Stations) Then
                        adapters(ds.Stations).Update(ds.Stations.Select(String.Empty, String.Empty, DataViewRowState.Added Or DataViewRowState.ModifiedCurrent))
                        stationChanged = True

                    End If
                    For Each t As DataTable In adapters.Keys
                        If Not t Is ds.Stations Then
                            adapters(t).Update(t.Select(String.Empty, String.Empty, DataViewRowState.Added Or DataViewRowState.ModifiedCurrent))

                        End If
                    Next
                    If adapters.ContainsKey(ds.Stations) Then
                        adapters(ds.Stations).Update(ds.Stations.Select(String.Empty, String.Empty, DataViewRowState.Deleted))
                    End If

                    ' Commit and AcceptChanges happen only after all four phases succeed;
                    ' AcceptChanges then drops deleted rows and marks the rest unchanged.
                    If adapters.Count > 0 Then
                        Transaction.Commit()
                        ds.AcceptChanges()
                        Me.project.HasChanges = True
                    End If

                Catch ex As SQLiteException
                    MsgBox("Cannot Update database..", MsgBoxStyle.Critical, "SQLite Error")

                    Transaction.Rollback()
                    ' An insert accepts its row to take the new ID, so rows added before the
                    ' failure are marked added again.
                    For Each r In added
                        r.AcceptChanges()
                        r.SetAdded()
                    Next

                Finally
                    ' Adapters are disposed on both success and failure, and the dictionary
                    ' emptied.
                    For Each a In adapters.Values
                        a.Dispose()

                    Next
                    adapters.Clear()
                End Try
            End Using

            ' Runs after the transaction closes, even after a rollback; stationChanged doubles as
            ' the redraw flag, so the view is redrawn only when stations were written.
            UpdateNetworkView(conn, stationChanged, obschanged, stationChanged)

            conn.Close()

        End Using

    End Sub

#End Region

#Region "CoordinatesConversion"

    ''' <summary>
    ''' Direction 0 reads Coordinate1 to 3 as projected and writes latitude and longitude in
    ''' degrees; any other value reads geodetic degrees and writes northing and easting rounded to
    ''' four decimals, e.g. 4512345.678912 becomes 4512345.6789. Coordinate3 is never rewritten.
    ''' Coordinate1 holds the north value and Coordinate2 the east value, matching how the network
    ''' view reads COORD1 and COORD2.
    ''' </summary>
    Public Sub CoordinatesConversion(projection As ProjectionFormulas.ProjectionFormula, direction As Integer)

        Dim stationTable As New NetistDb.StationsTable
        LoadDataBaseTable(stationTable)

        If direction = 0 Then

            For Each row As NetistDb.StationRow In stationTable.Rows
                Dim result = New Coordinates.ProjectedCoord(row.Coordinate1, row.Coordinate2, row.Coordinate3).Convert(projection)
                row.Coordinate1 = result.Latitude(Coordinates.GeodeticCoord.Unit.Degrees)
                row.Coordinate2 = result.Longitude(Coordinates.GeodeticCoord.Unit.Degrees)
            Next
        Else
            For Each row As NetistDb.StationRow In stationTable.Rows
                Dim result = New Coordinates.GeodeticCoord(row.Coordinate1, row.Coordinate2, row.Coordinate3, Coordinates.GeodeticCoord.Unit.Degrees).Convert(projection)
                row.Coordinate1 = Math.Round(result.Northing, 4)
                row.Coordinate2 = Math.Round(result.Easting, 4)
            Next
        End If
        ' Writing a StationsTable also refreshes the station points and redraws the view.
        UpdateDataBaseTable(stationTable)
    End Sub
#End Region

#Region "NetworkView"

    Public Sub LoadNetworkView()

        Using conn As New SQLiteConnection(connString)
            conn.Open()

            UpdateNetworkView(conn, True, True, True)

            conn.Close()
        End Using
    End Sub
    ''' <summary>
    ''' Stations and observations are reloaded independently; when only stations reload, every
    ''' existing line's RelativeEllipse is cleared. DrawDefaultView only runs when extends is True,
    ''' so it always receives True.
    ''' </summary>
    Public Sub UpdateNetworkView(cn As SQLiteConnection, updateStations As Boolean, updateObs As Boolean, extends As Boolean)
        If updateStations Then
            GetNetworkViewStations(cn, project.NetView.StationPoints)
        End If
        If updateObs Then
            GetNetworkViewObservations(cn, project.NetView.ObservationLines)
        End If
        If updateStations And Not updateObs Then
            For Each line As ConnectionLine In project.NetView.ObservationLines.Values
                line.RelativeEllipse = Nothing
            Next
        End If
        If extends Then
            project.NetView.DrawDefaultView(extends, Me.project.ProjectOptions.UsedCoordinateType)
        End If
    End Sub


    Private Sub GetNetworkViewStations(conn As SQLiteConnection, stations As Dictionary(Of Integer, StationView))
        ' Rebuilt from scratch, keyed by station ID; KNOWN counts as known only when it equals 1,
        ' and the coordinates are narrowed to Single for drawing.
        stations.Clear()
        Dim cmd As New SQLiteCommand("SELECT ID,NAME,KNOWN,COORD1,COORD2 FROM STATIONS;", conn)
        Using cmd
            Using reader = cmd.ExecuteReader
                Dim id As Integer
                Dim name As String
                Dim east As Single
                Dim north As Single
                Dim known As Boolean
                Dim s As StationView
                While reader.Read
                    id = CInt(reader("ID"))
                    name = CStr(reader("NAME"))
                    east = CSng(reader("COORD2"))
                    north = CSng(reader("COORD1"))
                    known = CInt(reader("KNOWN")) = 1
                    s = New StationView(name, known, east, north)
                    stations.Add(id, s)
                End While
            End Using
        End Using
    End Sub

    Private Sub GetNetworkViewObservations(conn As SQLiteConnection, obs As ConnectionLineCollection)
        Dim observationQuery As String = "SELECT AT,TARGET,TYPE FROM NETVIEW_OBS;"
        ' Cleared first so the collection holds exactly the rows of NETVIEW_OBS.
        obs.Clear()
        Using cmd As New SQLiteCommand(observationQuery, conn)
            Using reader = cmd.ExecuteReader
                Dim at As Integer
                Dim target As Integer
                Dim type As Integer
                Dim obsLine As ConnectionLine
                Dim obsType As ConnectionLine.ObservationColour
                While reader.Read
                    at = CInt(reader("AT"))
                    target = CInt(reader("TARGET"))
                    type = CInt(reader("TYPE"))
                    ' Types below 3 get colour value 0, type 3 is drawn as a GPS vector, and
                    ' anything above 3 (levelling) in the levelling colour.
                    If type < 3 Then
                        obsType = 0
                    ElseIf type = 3 Then
                        obsType = ConnectionLine.ObservationColour.Gps
                    Else
                        obsType = ConnectionLine.ObservationColour.Levelling
                    End If
                    obsLine = New ConnectionLine(at, target, obsType)

                    ' Each row adds one line keyed by its AT and TARGET station IDs.
                    obs.Add(at, target, obsType)
                End While
            End Using
        End Using
    End Sub

#End Region

#Region "DataAdapters"
    ''' <summary>
    ''' Each access returns a new adapter built with the current connection string and project; none
    ''' is cached.
    ''' </summary>
    Public ReadOnly Property AdjustmentReader As AdjustmentDataAdapter
        Get
            Return New AdjustmentDataAdapter(Me.project, Me.connString)
        End Get
    End Property
    Public ReadOnly Property ApproximatesReader As ApproximateStationsDataAdapter
        Get
            Return New ApproximateStationsDataAdapter(Me.project, Me.connString)
        End Get
    End Property
    Public ReadOnly Property StationAdapter As DbStationsAdapter
        Get
            Return New DbStationsAdapter(Me.connString, Me.project)
        End Get
    End Property

#End Region

End Class
