' Loads stations from the SQLite STATIONS table into an Adjustment.Data as the starting point of
' an adjustment, and fills its observations by group. GetStationApproxCoordinates keys stations by
' their database ID. For geodetic projects it also sets data.ProjectionFormula, which it then uses
' to turn control coordinates into plane coordinates. Each Fill method opens its own connection
' and hands one shared command to the base-class readers, one group of observation kinds per
' method.
Imports System.Data.SQLite

Public Class ApproximateStationsDataAdapter
    Inherits AdjustmentDataAdapter

    Public Sub New(ByVal project As GeoProject, ByVal connString As String)
        MyBase.New(project, connString)
    End Sub

#Region " Approximate "
    ''' <summary>
    ''' Known stations (KNOWN = 1) become control stations with their stored coordinates, and all
    ''' others become new stations at 0, 0, 0. Each gets a running index idStation (0, 1, 2 … in
    ''' reader order), while the collection key is the database ID. The two differ whenever IDs have
    ''' gaps: IDs 3, 7 and 9 get indices 0, 1 and 2.
    ''' </summary>
    Public Sub GetStationApproxCoordinates(ByVal data As Adjustment.Data)
        'Coordinates are in degree but we need radians
        'Station table

        Using conn As New SQLiteConnection(Me.connString)
            conn.Open()
            Using sqlCMD As New SQLiteCommand(conn)
                sqlCMD.CommandText = "SELECT ID,NAME,KNOWN,COORD1,COORD2,COORD3 FROM STATIONS;"
                Dim station As Adjustment.Station
                With data.Stations
                    Dim idStation As Integer = 0
                    Using dr As SQLiteDataReader = sqlCMD.ExecuteReader
                        Do While dr.Read
                            If CInt(dr("KNOWN")) = 1 Then
                                station = New Adjustment.Station(idStation, CStr(dr("NAME")), CDbl(dr("COORD1")), CDbl(dr("COORD2")), CDbl(dr("COORD3")))
                                station.StationState = Adjustment.Station.State.Control
                            Else
                                station = New Adjustment.Station(idStation, CStr(dr("NAME")), 0, 0, 0)
                                station.StationState = Adjustment.Station.State.NewStation
                            End If
                            .Add(CInt(dr("ID")), station)
                            idStation += 1
                        Loop
                    End Using
                End With

                ' The stereographic centre is the mean latitude and longitude of the control
                ' stations. With no control stations, AVG yields NULL and the centre falls back to
                ' 0, 0.
                If prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
                    'If there are control points I can Get the centroid (and I'll use it as projection center)
                    sqlCMD.CommandText = "SELECT AVG(COORD1) AS LAT_CENTER,AVG(COORD2) AS LON_CENTER FROM STATIONS WHERE KNOWN = 1;"
                    Using rd As SQLiteDataReader = sqlCMD.ExecuteReader(CommandBehavior.SingleRow)
                        rd.Read()
                        Dim lat0 As Double = If(rd.IsDBNull(0), 0, rd("LAT_CENTER"))
                        Dim lon0 As Double = If(rd.IsDBNull(1), 0, rd("LON_CENTER"))
                        data.ProjectionFormula = New ProjectionFormulas.StereographicProjectionFormula(lat0, lon0, 1, 0, 0, data.Ellipsoid)
                    End Using
                End If

            End Using
            conn.Close()
        End Using

        ' This runs after the connection closes because it only needs the formula set above, and
        ' new stations keep their zero coordinates. Stored degrees are scaled by pi/180 before
        ' projecting, so 45 degrees becomes about 0.7854 radians. Only the first two coordinates
        ' are replaced, so the height stays as stored.
        If prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
            'I need to convert the control points from ellipsoidal coordinates to projected coordinates
            For Each staz As Adjustment.Station In data.Stations.Values.Where(Function(s) s.StationState <> Adjustment.Station.State.NewStation)
                Dim na_ea0 As Double() = data.ProjectionFormula.DirectFunction(staz.Coordinates(0) * (Math.PI / 180), staz.Coordinates(1) * (Math.PI / 180))
                staz.Coordinates(0) = na_ea0(0)
                staz.Coordinates(1) = na_ea0(1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Horizontal part: azimuths first, then 2D total-station observations, both read through one
    ''' command on one connection.
    ''' </summary>
    Public Sub FillOnlyHorizontalObservations(ByVal data As Adjustment.Data)
        Using conn As New SQLiteConnection(Me.connString)
            conn.Open()
            Using sqlCMD As New SQLiteCommand(conn)
                Me.GetAzimuthObservations(sqlCMD, data)
                Me.Get2DTotalStationObservations(sqlCMD, data)
            End Using
            conn.Close()
        End Using
    End Sub

    Public Sub FillOnlyGpsObservations(ByVal data As Adjustment.Data)
        Using conn As New SQLiteConnection(Me.connString)
            conn.Open()
            Using sqlCMD As New SQLiteCommand(conn)
                Me.GetGPSBaselinesObservations(sqlCMD, data)
            End Using
            conn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Vertical part: 1D total-station observations first, then levelling.
    ''' </summary>
    Public Sub FillOnlyVerticalObservations(ByVal data As Adjustment.Data)
        Using conn As New SQLiteConnection(Me.connString)
            conn.Open()
            Using sqlCMD As New SQLiteCommand(conn)
                Me.Get1DTotalStationObservations(sqlCMD, data)
                Me.GetLevellingObservations(sqlCMD, data)
            End Using
            conn.Close()
        End Using
    End Sub
#End Region

End Class
