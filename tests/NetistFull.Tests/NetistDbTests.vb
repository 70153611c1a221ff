Imports System.Data.SQLite
Imports System.IO
Imports NetistFull.NetistDb
Imports Xunit

Public Class NetistDbTests

    ' A new database made from the embedded schema as the editors make it: one command in a transaction.
    Private Shared Function NewDatabase(resource As String) As String
        Dim connString = $"Data Source = {Path.GetTempFileName()};foreign keys=TRUE;"
        Using conn As New SQLiteConnection(connString)
            conn.Open()
            Using tr = conn.BeginTransaction, cmd As New SQLiteCommand(conn) With {.Transaction = tr}
                Using sr As New StreamReader(GetType(NetistDataSet).Assembly.GetManifestResourceStream(resource))
                    cmd.CommandText = sr.ReadToEnd()
                End Using
                cmd.ExecuteNonQuery()
                tr.Commit()
            End Using
        End Using
        Return connString
    End Function

    ' The write order of NetistDatabaseEditor/DodosDbEditor.UpdateDatabase, until those compile here:
    ' other deletions, stations added or changed, other changes, station deletions.
    Private Shared Sub Save(connString As String, ds As DataSet, stations As DataTable)
        Using conn As New SQLiteConnection(connString)
            conn.Open()
            Using tr = conn.BeginTransaction
                Dim adapters = ds.Tables.Cast(Of DataTable).ToDictionary(Function(t) t, Function(t) CType(t, INetistTable).BuildDatabaseAdapter(conn, tr, True))
                Dim others = adapters.Keys.Where(Function(t) t IsNot stations).ToList
                others.ForEach(Sub(t) adapters(t).Update(t.Select("", "", DataViewRowState.Deleted)))
                adapters(stations).Update(stations.Select("", "", DataViewRowState.Added Or DataViewRowState.ModifiedCurrent))
                others.ForEach(Sub(t) adapters(t).Update(t))
                adapters(stations).Update(stations.Select("", "", DataViewRowState.Deleted))
                tr.Commit()
            End Using
        End Using
    End Sub

    ' The fill of LoadDataBase.
    Private Shared Function Load(Of T As DataSet)(connString As String, ds As T) As T
        Using conn As New SQLiteConnection(connString)
            conn.Open()
            For Each dt As DataTable In ds.Tables
                CType(dt, INetistTable).BuildDatabaseAdapter(conn, Nothing, False).Fill(dt)
            Next
        End Using
        Return ds
    End Function

    Private Shared Function Scalar(connString As String, sql As String) As Object
        Using conn As New SQLiteConnection(connString), cmd As New SQLiteCommand(sql, conn)
            conn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function AddStation(ds As NetistDataSet, name As String) As StationRow
        Dim s = ds.Stations.GetNewStation()
        s.Name = name
        s.Coordinate1 = 4200000.5
        ds.Stations.Add(s)
        Return s
    End Function

    Private Shared Function Link(Of R As ObservationSetRow)(row As R, at As DataRow, target As DataRow) As R
        row.AtStationId = at("ID")
        row.TargetStationId = target("ID")
        Return row
    End Function

    <Fact>
    Public Sub Geodetic_EveryObservationType_WrittenAndReadBackWithDatabaseIds()
        Dim db = NewDatabase("NetistFull.SQLTableCreator.txt")
        Dim ds As New NetistDataSet()
        Dim a = AddStation(ds, "A"), b = AddStation(ds, "B"), c = AddStation(ds, "C")
        a.Known = True
        Dim v = ds.StationVariances.GetNewStationVarianceData()
        v.VarianceId = a.StationId : v.SdEast = 0.02
        ds.StationVariances.Add(v)
        Dim dr = Link(ds.TSDirectionSets.GetNewTSDirectionSet(), a, b)
        dr.DirectionValue = 123.4567 : dr.DirectionSetNumber = 2
        ds.TSDirectionSets.Add(dr)
        Dim ha = Link(ds.TSHorizontalAngleSets.GetNewTSHorizontalAngleSet(), a, b)
        ha.BackSightStationId = c.StationId : ha.HorizontalAngleValue = 45.5
        ds.TSHorizontalAngleSets.Add(ha)
        Dim gps = Link(ds.GpsBaselineSets.GetNewGpsBaselineSet(), b, c)
        gps.Vector.DeltaX = -12.345
        ds.GpsBaselineSets.Add(gps)
        Dim az = Link(ds.AzimuthSets.GetNewAzimuthSet(), c, a)
        az.AzimuthValue = 200.25
        az.IsSelected = False
        ds.AzimuthSets.Add(az)
        Dim lev = Link(ds.LevellingSets.GetNewLevellingSet(), b, a)
        lev.LevellingValue = 1.234
        ds.LevellingSets.Add(lev)
        Assert.True(a.StationId <= 0 AndAlso gps.AtStationId = b.StationId)

        Save(db, ds, ds.Stations)

        ' The database IDs replace the temporary ones, in the stations and in every row naming them.
        Assert.True(a.StationId > 0 AndAlso b.StationId > 0 AndAlso c.StationId > 0 AndAlso az("ID") > 0)
        Assert.Equal({b.StationId, c.StationId, c.StationId}, {gps.AtStationId, gps.TargetStationId, ha.BackSightStationId})
        Assert.Equal(a.StationId, v.VarianceId)
        Dim back = Load(db, New NetistDataSet())
        Dim ra = CType(back.Stations.Rows.Find(a.StationId), StationRow)
        Assert.Equal({"A", "True", "4200000.5"}, {ra.Name, ra.Known.ToString, ra.Coordinate1.ToString})
        Assert.Equal(0.02, CType(back.StationVariances.Rows.Find(a.StationId), StationVarianceRow).SdEast)
        Assert.Equal(2, back.TSDirectionSets(0).DirectionSetNumber)
        Assert.Equal(123.4567, back.TSDirectionSets(0).DirectionValue)
        Assert.Null(back.TSDirectionSets(0).DistanceValue)
        Assert.Equal(c.StationId, back.TSHorizontalAngleSets(0).BackSightStationId)
        Assert.Equal(-12.345, back.GpsBaselineSets(0).Vector.DeltaX)
        Assert.Equal(0.0001, back.GpsBaselineSets(0).Variance.Qzz)
        Assert.Equal("B", CType(back.LevellingSets(0).AtStation, StationRow).Name)
        Assert.Equal(200.25, back.AzimuthSets(0).AzimuthValue)
        Assert.False(back.AzimuthSets(0).IsSelected)
        Assert.True(back.LevellingSets(0).IsSelected)
        ' One line per observation, TYPE 0 azimuth, 1-2 total station, 3 GNSS, 4 levelling.
        Assert.Equal($"{c.StationId}-{a.StationId}-0,{a.StationId}-{b.StationId}-1,{a.StationId}-{b.StationId}-2,{b.StationId}-{c.StationId}-3,{b.StationId}-{a.StationId}-4",
                     Scalar(db, "SELECT GROUP_CONCAT(AT || '-' || TARGET || '-' || TYPE) FROM (SELECT * FROM NETVIEW_OBS ORDER BY TYPE);"))
    End Sub

    <Fact>
    Public Sub Geodetic_LoadedStationDeletedAndOneAdded_ObservationsFollow()
        Dim db = NewDatabase("NetistFull.SQLTableCreator.txt")
        Dim ds As New NetistDataSet()
        Dim a = AddStation(ds, "A"), b = AddStation(ds, "B"), c = AddStation(ds, "C")
        ds.LevellingSets.Add(Link(ds.LevellingSets.GetNewLevellingSet(), a, b))
        ds.LevellingSets.Add(Link(ds.LevellingSets.GetNewLevellingSet(), b, c))
        ds.AzimuthSets.Add(Link(ds.AzimuthSets.GetNewAzimuthSet(), a, c))
        Dim v = ds.StationVariances.GetNewStationVarianceData()
        v.VarianceId = c.StationId
        ds.StationVariances.Add(v)
        Save(db, ds, ds.Stations)

        ' The DataSet's relations delete C's rows; the write order deletes them before the station.
        Dim back = Load(db, New NetistDataSet())
        back.Stations.Rows.Find(c.StationId).Delete()
        Assert.Single(back.LevellingSets.Select("", "", DataViewRowState.CurrentRows))
        ' A station added after the load gets a temporary ID apart from the loaded ones.
        Dim d = AddStation(back, "D")
        Dim lev = Link(back.LevellingSets.GetNewLevellingSet(), d, back.Stations.Rows.Find(a.StationId))
        back.LevellingSets.Add(lev)
        Save(db, back, back.Stations)

        Assert.True(d.StationId > c.StationId AndAlso lev.AtStationId = d.StationId)
        Assert.Equal("0,2,0,A B D", Scalar(db, "SELECT (SELECT COUNT(*) FROM ST_VARIANCE) || ',' || (SELECT COUNT(*) FROM OBS_LEV) || ',' || " &
                                               "(SELECT COUNT(*) FROM OBS_AZIM) || ',' || (SELECT GROUP_CONCAT(NAME, ' ') FROM STATIONS);"))
    End Sub

    <Fact>
    Public Sub Levelling_StationsAndObservations_WrittenAndReadBack()
        Dim db = NewDatabase("NetistFull.DodosSqlTemplate.txt")
        Dim ds As New DodosDataSet()
        Dim a = ds.Stations.GetNewStation1D(), b = ds.Stations.GetNewStation1D()
        a.Name = "A" : a.Known = True : a.Height = 100.5 : a.GeoidHeight = 40.1
        b.Name = "B" : b.HeightSd = 0.005 : b.GeoidHeight = 40.4
        ds.Stations.Add(a) : ds.Stations.Add(b)
        Dim lev = Link(ds.SpiritLevelling.GetNewLevellingSet(), a, b)
        lev.LevellingValue = 2.5
        ds.SpiritLevelling.Add(lev)
        Dim trig = Link(ds.TrigLevelling.GetNewTotalStationSetRow(), b, a)
        trig.DistanceValue = 150.25
        trig.IsSelected = False
        ds.TrigLevelling.Add(trig)
        Dim gl = Link(ds.GpsLevelling.GetNewGpsLevellingSet(), a, b)
        gl.DhValue = 2.7
        ds.GpsLevelling.Add(gl)

        Save(db, ds, ds.Stations)

        Assert.True(a.StationId > 0 AndAlso trig.AtStationId = b.StationId)
        Dim back = Load(db, New DodosDataSet())
        Dim ra = CType(back.Tables("Stations").Rows.Find(a.StationId), Station1DRow)
        Dim rb = CType(back.Stations.Rows.Find(b.StationId), Station1DRow)
        Assert.True(ra.Known)
        Assert.Equal(100.5, ra.Height)
        Assert.True(ra.HeightSd Is Nothing)
        Assert.Equal(0.005, rb.HeightSd)
        Assert.Equal(2.5, back.SpiritLevelling(0).LevellingValue)
        Assert.Equal(150.25, CType(back.TrigLevelling.Rows(0), TotalStationSetRow).DistanceValue)
        Assert.Equal(0.001, CType(back.TrigLevelling.Rows(0), TotalStationSetRow).ZenithSd)
        ' DN is N(target) - N(at) of the stations read back.
        Assert.Equal(0.3, back.GpsLevelling(0).DNValue, 9)
        Assert.Same(rb, back.GpsLevelling(0).TargetStation)
        ' The filter the levelling computations use.
        Assert.Empty(back.TrigLevelling.Select(back.TrigLevelling.ColumnSelected.ColumnName & "=1"))
        Assert.Single(back.SpiritLevelling.Select(back.SpiritLevelling.ColumnSelected.ColumnName & "=1"))
    End Sub

End Class
