' Keeps an SQLite file named after the project file plus ".ndb" in step with an in-memory data
' set. The constructor builds a connection string with foreign keys enabled and, if the file is
' missing, creates the schema from an embedded SQL script. A change of project directory copies
' the file and retargets the connection string. LoadDataBase fills each table through the adapter
' that table builds, and UpdateDatabase writes all changes in one transaction, ordered around the
' Stations table so foreign keys hold.
Imports System.Data.SQLite
Imports NetistFull.NetistDb



Public Class DodosDbEditor

    Public Sub New(ByVal project As DodosProject)
        Dim path = project.ProjectFilePath + ".ndb"
        connString = String.Format("Data Source = {0};foreign keys=TRUE;", path)

        Me.project = project
        ' connString is already set here because CreateNewDatabase opens it, and opening creates
        ' the empty file that the template then fills; an existing file is used as is.
        If Not IO.File.Exists(path) Then
            CreateNewDatabase()
        End If
    End Sub

    Private connString As String
    Private WithEvents project As DodosProject
    Private Sub ProjectCurrentDirectoryChanging(ByVal NewDirectory As String) Handles project.CurrentDirectoryChanging
        Dim ProjectDbFileName = project.ProjectFilePath + ".ndb"
        Dim AnotherDbFileName = NewDirectory + ".ndb"
        ' The copy overwrites any file at the new path and leaves the old file in place.
        IO.File.Copy(ProjectDbFileName, AnotherDbFileName, True)
        connString = String.Format("Data Source = {0};foreign keys=TRUE;", AnotherDbFileName)
    End Sub

    Public Sub CreateNewDatabase()
        Using conn As New SQLiteConnection(connString)
            conn.Open()
            Using trans = conn.BeginTransaction
                Using cmd = New SQLiteCommand(conn)
                    cmd.Transaction = trans
                    ' If this resource name does not match an embedded resource, the stream is
                    ' Nothing and the reader constructor throws before anything is committed.
                    Dim s = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("NetistFull.DodosSqlTemplate.txt")
                    Using reader = New IO.StreamReader(s)
                        Dim sql = reader.ReadToEnd()
                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                trans.Commit()
            End Using
            conn.Close()
        End Using
    End Sub

    Public Sub LoadDataBase(ByVal ds As DodosDataSet)
        Using conn As New SQLiteConnection(connString)
            conn.Open()
            For Each dt As DataTable In ds.Tables
                Using ad = (CType(dt, INetistTable).BuildDatabaseAdapter(conn, Nothing, False))
                    ad.Fill(dt)
                End Using
            Next
            conn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' With no pending changes, no connection is opened.
    ''' </summary>
    Public Sub UpdateDatabase(ByVal ds As DodosDataSet)
        If ds.HasChanges Then
            Using conn As New SQLiteConnection(connString)
                conn.Open()
                Using transaction = conn.BeginTransaction
                    Dim Adapters As New Dictionary(Of INetistTable, SQLiteDataAdapter)
                    For Each t As INetistTable In ds.Tables
                        Dim ad = t.BuildDatabaseAdapter(conn, transaction, True)
                        ' Rows keep their changed state after each pass, so later passes can still
                        ' select them by state, and the catch block can still find the rows it
                        ' restores.
                        ad.AcceptChangesDuringUpdate = False
                        Adapters.Add(
                            t,
                            ad
                        )
                    Next
                    ' Taken before any Update runs, because inserts change the state of these
                    ' rows.
                    Dim added = ds.Tables.Cast(Of DataTable).SelectMany(Function(dt) dt.Select(String.Empty, String.Empty, DataViewRowState.Added)).ToList()
                    Try
                        For Each dt As DataTable In Adapters.Keys
                            If Not dt Is ds.Stations Then
                                Adapters(dt).Update(dt.Select(String.Empty, String.Empty, DataViewRowState.Deleted)) 'Delete
                            End If
                        Next
                        ' Station inserts and edits go first, so that a new row elsewhere that
                        ' points at a new station finds its parent when foreign keys are checked.
                        Adapters(ds.Stations).Update(ds.Stations.Select(String.Empty, String.Empty, DataViewRowState.Added Or DataViewRowState.ModifiedCurrent)) 'update added first
                        For Each dt As DataTable In Adapters.Keys 'update all modified before stations deleted (constraint)
                            If Not dt Is ds.Stations Then
                                Adapters(dt).Update(dt.Select(String.Empty, String.Empty, DataViewRowState.Added Or DataViewRowState.ModifiedCurrent)) 'update
                            End If
                        Next
                        ' Stations are deleted last, after child rows have been deleted or
                        ' repointed in the earlier passes.
                        Adapters(ds.Stations).Update(ds.Stations.Select(String.Empty, String.Empty, DataViewRowState.Deleted)) 'delete stations
                        transaction.Commit()
                        ' Accepted only after the commit succeeds, so a failure leaves the data
                        ' set still holding its pending changes.
                        ds.AcceptChanges()
                    Catch ex As SQLiteException
                        MsgBox("Cannot Update database..", MsgBoxStyle.Critical, "SQLite Error")
                        transaction.Rollback()
                        ' An insert accepts its row to take the new ID, so rows added before the
                        ' failure are marked added again.
                        For Each r In added
                            r.AcceptChanges()
                            r.SetAdded()
                        Next
                    Finally
                        ' Runs on both success and failure, so no adapter outlives the connection.
                        For Each adpt In Adapters
                            adpt.Value.Dispose()
                        Next
                        Adapters.Clear()
                    End Try
                End Using
                conn.Close()
            End Using
        End If
    End Sub


End Class
