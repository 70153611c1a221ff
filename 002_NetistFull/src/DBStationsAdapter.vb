' Writes station values back to the STATIONS table and counts its rows. The two update methods are
' generic: the caller passes a collection plus selectors that pull the database ID and the values
' from each item, and each method writes all rows inside one transaction. UpdateCoordinates then
' has the project's database editor refresh the network view on the same connection.
Imports System.Data.SQLite

Public Class DbStationsAdapter
    Private connString As String
    Private prj As GeoProject

    Public Sub New(ByVal connString As String, ByVal prj As GeoProject)
        Me.connString = connString
        Me.prj = prj
    End Sub

    Public Sub UpdateCoordinates(Of T)(ByVal stations As ICollection(Of T), ByVal idSelector As Func(Of T, Integer), ByVal coordsSelector As Func(Of T, Double()))
        Using conn As New SQLiteConnection(Me.connString)
            conn.Open()
            Using transact As SQLiteTransaction = conn.BeginTransaction
                Using sqlCmd As New SQLiteCommand(conn)
                    sqlCmd.CommandText = "UPDATE STATIONS SET COORD1=@c1,COORD2=@c2,COORD3=@c3 WHERE ID=@id;"
                    sqlCmd.Parameters.Add(New SQLiteParameter("@id", DbType.Int32))
                    sqlCmd.Parameters.Add(New SQLiteParameter("@c1", DbType.Double))
                    sqlCmd.Parameters.Add(New SQLiteParameter("@c2", DbType.Double))
                    sqlCmd.Parameters.Add(New SQLiteParameter("@c3", DbType.Double))

                    For i As Integer = 0 To stations.Count - 1
                        Dim staz As T = stations(i)
                        Dim id As Integer = idSelector(staz)
                        Dim coords() As Double = coordsSelector(staz)
                        'update current coordinate state
                        sqlCmd.Parameters(0).Value = id
                        sqlCmd.Parameters(1).Value = coords(0)
                        sqlCmd.Parameters(2).Value = coords(1)
                        sqlCmd.Parameters(3).Value = coords(2)
                        sqlCmd.ExecuteNonQuery()
                    Next
                End Using
                transact.Commit()
            End Using
            'Update in-program values
            Me.prj.DataBaseEditor.UpdateNetworkView(conn, True, False, True)
            conn.Close()
        End Using
    End Sub

    Public Sub UpdateGeoidHeight(Of T)(ByVal stations As ICollection(Of T), ByVal idSelector As Func(Of T, Integer), ByVal geoidSelector As Func(Of T, Double))
        Using conn As New SQLiteConnection(Me.connString)
            conn.Open()
            Using transact As SQLiteTransaction = conn.BeginTransaction
                Using sqlCmd As New SQLiteCommand(conn)
                    sqlCmd.CommandText = "UPDATE STATIONS SET GEOID_N=@g WHERE ID=@id;"
                    sqlCmd.Parameters.Add(New SQLiteParameter("@id", DbType.Int32))
                    sqlCmd.Parameters.Add(New SQLiteParameter("@g", DbType.Double))

                    For i As Integer = 0 To stations.Count - 1
                        Dim staz As T = stations(i)
                        sqlCmd.Parameters(0).Value = idSelector(staz)
                        sqlCmd.Parameters(1).Value = geoidSelector(staz)
                        sqlCmd.ExecuteNonQuery()
                    Next
                End Using
                transact.Commit()
            End Using
            conn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Returns 0 if the scalar cannot be parsed as an integer.
    ''' </summary>
    Public Function GetNumberOfStations() As Integer
        Dim result As Integer = 0
        Using conn As New SQLiteConnection(Me.connString)
            Using cmd As New SQLiteCommand(conn)
                cmd.CommandText = "SELECT count(*) FROM STATIONS;"
                conn.Open()
                Integer.TryParse(cmd.ExecuteScalar.ToString, result)
                conn.Close()
            End Using
        End Using
        Return result
    End Function
End Class
