Imports System.Data.SQLite
Imports System.IO
Imports NetistFull.NetistDb
Imports Xunit

' Mono's WinForms is not safe to drive from two test threads at once.
<Collection("WinForms")>
Public Class NetistDbTests

    ' A new project of the kind; its constructor has the editor make the database from the embedded schema.
    Private Shared Function NewGeoProject() As GeoProject
        ' Each call makes a fresh folder named by a GUID, so no two tests share a database file.
        Dim dir = Path.Combine(Path.GetTempPath(), "db_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' No host form is passed. The database sits beside the path given here, with the extension
        ' that Db appends.
        Return New GeoProject(Path.Combine(dir, "g"), Nothing, New NetistOptions(NetistOptions.ProjectType.Geodetic))
    End Function

    Private Shared Function Db(prj As GeoProject) As String
        ' The geodetic database is the project path plus ".nwd"; the levelling tests below open
        ' ".ndb" instead.
        Return $"Data Source = {prj.ProjectFilePath}.nwd;"
    End Function

    Private Shared Function Scalar(connString As String, sql As String) As Object
        ' Using disposes both objects even though the Return leaves it early. ExecuteScalar gives
        ' the first column of the first row.
        Using conn As New SQLiteConnection(connString), cmd As New SQLiteCommand(sql, conn)
            conn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function AddStation(ds As NetistDataSet, name As String) As StationRow
        Dim s = ds.Stations.GetNewStation()
        s.Name = name
        ' A value with a fraction, so the round trip can be checked through its text "4200000.5".
        s.Coordinate1 = 4200000.5
        ds.Stations.Add(s)
        Return s
    End Function

    ''' <summary>
    ''' The generic keeps the caller's specific row type. The IDs copied are whatever the stations
    ''' hold now, which are temporary before a save.
    ''' </summary>
    Private Shared Function Link(Of R As ObservationSetRow)(row As R, at As DataRow, target As DataRow) As R
        row.AtStationId = at("ID")
        row.TargetStationId = target("ID")
        Return row
    End Function

    <Fact>
    Public Sub Geodetic_EveryObservationType_WrittenAndReadBackWithDatabaseIds()
        Dim prj = NewGeoProject()
        Dim ds = prj.DataBaseEditor.LoadDataBase()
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
        ' Cleared here to show the flag survives the write, while the levelling row keeps its
        ' default, selected.
        az.IsSelected = False
        ds.AzimuthSets.Add(az)
        Dim lev = Link(ds.LevellingSets.GetNewLevellingSet(), b, a)
        lev.LevellingValue = 1.234
        ds.LevellingSets.Add(lev)
        ' Before the write, A's temporary ID is at most zero, and Link has already copied the
        ' temporary IDs into the observations.
        Assert.True(a.StationId <= 0 AndAlso gps.AtStationId = b.StationId)

        prj.DataBaseEditor.UpdateDatabase(ds)

        ' The database IDs replace the temporary ones, in the stations and in every row naming them.
        Assert.True(a.StationId > 0 AndAlso b.StationId > 0 AndAlso c.StationId > 0 AndAlso az("ID") > 0)
        Assert.Equal({b.StationId, c.StationId, c.StationId}, {gps.AtStationId, gps.TargetStationId, ha.BackSightStationId})
        Assert.Equal(a.StationId, v.VarianceId)
        ' A second load builds a separate DataSet from the file, so the values below come from the
        ' database, not from the rows written.
        Dim back = prj.DataBaseEditor.LoadDataBase()
        Dim ra = CType(back.Stations.Rows.Find(a.StationId), StationRow)
        Assert.Equal({"A", "True", "4200000.5"}, {ra.Name, ra.Known.ToString, ra.Coordinate1.ToString})
        Assert.Equal(0.02, CType(back.StationVariances.Rows.Find(a.StationId), StationVarianceRow).SdEast)
        Assert.Equal(2, back.TSDirectionSets(0).DirectionSetNumber)
        Assert.Equal(123.4567, back.TSDirectionSets(0).DirectionValue)
        ' Never set, so it reads back as Nothing rather than zero.
        Assert.Null(back.TSDirectionSets(0).DistanceValue)
        Assert.Equal(c.StationId, back.TSHorizontalAngleSets(0).BackSightStationId)
        Assert.Equal(-12.345, back.GpsBaselineSets(0).Vector.DeltaX)
        ' Qzz was never set: 0.0001 is the value the new row starts with, kept through the write.
        Assert.Equal(0.0001, back.GpsBaselineSets(0).Variance.Qzz)
        ' AtStation follows the relation to the station row, here B.
        Assert.Equal("B", CType(back.LevellingSets(0).AtStation, StationRow).Name)
        Assert.Equal(200.25, back.AzimuthSets(0).AzimuthValue)
        Assert.False(back.AzimuthSets(0).IsSelected)
        Assert.True(back.LevellingSets(0).IsSelected)
        ' One line per observation, TYPE 0 azimuth, 1-2 total station, 3 GNSS, 4 levelling.
        Assert.Equal($"{c.StationId}-{a.StationId}-0,{a.StationId}-{b.StationId}-1,{a.StationId}-{b.StationId}-2,{b.StationId}-{c.StationId}-3,{b.StationId}-{a.StationId}-4",
                     Scalar(Db(prj), "SELECT GROUP_CONCAT(AT || '-' || TARGET || '-' || TYPE) FROM (SELECT * FROM NETVIEW_OBS ORDER BY TYPE);"))
        ' The view redrawn after the write: one line per pair of stations.
        Assert.Equal(3, prj.NetworkView.ObservationLines.Count)
        prj.Dispose()
    End Sub

    <Fact>
    Public Sub Geodetic_LoadedStationDeletedAndOneAdded_ObservationsFollow()
        Dim prj = NewGeoProject()
        Dim ds = prj.DataBaseEditor.LoadDataBase()
        Dim a = AddStation(ds, "A"), b = AddStation(ds, "B"), c = AddStation(ds, "C")
        ds.LevellingSets.Add(Link(ds.LevellingSets.GetNewLevellingSet(), a, b))
        ds.LevellingSets.Add(Link(ds.LevellingSets.GetNewLevellingSet(), b, c))
        ds.AzimuthSets.Add(Link(ds.AzimuthSets.GetNewAzimuthSet(), a, c))
        Dim v = ds.StationVariances.GetNewStationVarianceData()
        v.VarianceId = c.StationId
        ds.StationVariances.Add(v)
        prj.DataBaseEditor.UpdateDatabase(ds)

        ' The DataSet's relations delete C's rows; the write order deletes them before the station.
        Dim back = prj.DataBaseEditor.LoadDataBase()
        back.Stations.Rows.Find(c.StationId).Delete()
        ' Deleted rows stay in their tables, marked Deleted, until the write. Only the CurrentRows
        ' filter narrows them to the one line A→B.
        Assert.Single(back.LevellingSets.Select("", "", DataViewRowState.CurrentRows))
        ' A station added after the load gets a temporary ID apart from the loaded ones.
        Dim d = AddStation(back, "D")
        ' Rows.Find gives a plain DataRow, which Link takes as the target.
        Dim lev = Link(back.LevellingSets.GetNewLevellingSet(), d, back.Stations.Rows.Find(a.StationId))
        back.LevellingSets.Add(lev)
        prj.DataBaseEditor.UpdateDatabase(back)

        ' D's database ID is above the deleted C's, so C's ID was not reused for D. The new
        ' levelling row also carries D's real ID.
        Assert.True(d.StationId > c.StationId AndAlso lev.AtStationId = d.StationId)
        ' Expected counts: no variances (C's went with it), two levellings (A→B and D→A), no
        ' azimuths (A→C went), and stations A, B and D.
        Assert.Equal("0,2,0,A B D", Scalar(Db(prj), "SELECT (SELECT COUNT(*) FROM ST_VARIANCE) || ',' || (SELECT COUNT(*) FROM OBS_LEV) || ',' || " &
                                               "(SELECT COUNT(*) FROM OBS_AZIM) || ',' || (SELECT GROUP_CONCAT(NAME, ' ') FROM STATIONS);"))
        prj.Dispose()
    End Sub

    <Fact>
    Public Sub Levelling_StationsAndObservations_WrittenAndReadBack()
        Dim dir = Path.Combine(Path.GetTempPath(), "db_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' The project's constructor makes the .ndb with its own editor; a second one works on the same file.
        Dim prj As New DodosProject(Path.Combine(dir, "v"), Nothing, New NetistOptions(NetistOptions.ProjectType.Vertical))
        Dim editor As New DodosDbEditor(prj)
        ' This DataSet never read the file, so every row in it is new.
        Dim ds As New DodosDataSet()
        Dim a = ds.Stations.GetNewStation1D(), b = ds.Stations.GetNewStation1D()
        ' A gets no height sd, so it reads back as Nothing, while B's 0.005 comes back as written.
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

        editor.UpdateDatabase(ds)

        Assert.True(a.StationId > 0 AndAlso trig.AtStationId = b.StationId)
        Dim back As New DodosDataSet()
        editor.LoadDataBase(back)
        ' Tables("Stations") and the typed Stations property reach the same table.
        Dim ra = CType(back.Tables("Stations").Rows.Find(a.StationId), Station1DRow)
        Dim rb = CType(back.Stations.Rows.Find(b.StationId), Station1DRow)
        Assert.True(ra.Known)
        Assert.Equal(100.5, ra.Height)
        Assert.True(ra.HeightSd Is Nothing)
        Assert.Equal(0.005, rb.HeightSd)
        Assert.Equal(2.5, back.SpiritLevelling(0).LevellingValue)
        Assert.Equal(150.25, CType(back.TrigLevelling.Rows(0), TotalStationSetRow).DistanceValue)
        ' ZenithSd was never set; 0.001 is the new row's starting value.
        Assert.Equal(0.001, CType(back.TrigLevelling.Rows(0), TotalStationSetRow).ZenithSd)
        ' DN is N(target) - N(at) of the stations read back.
        Assert.Equal(0.3, back.GpsLevelling(0).DNValue, 9)
        ' The relation yields the very row that Find returned from the same DataSet, not an equal
        ' copy.
        Assert.Same(rb, back.GpsLevelling(0).TargetStation)
        ' The filter the levelling computations use.
        Assert.Empty(back.TrigLevelling.Select(back.TrigLevelling.ColumnSelected.ColumnName & "=1"))
        Assert.Single(back.SpiritLevelling.Select(back.SpiritLevelling.ColumnSelected.ColumnName & "=1"))
        prj.Dispose()
    End Sub

    ' A save the database refuses part way (a name it holds already) keeps every change pending,
    ' so the next save writes the station sent before the refusal.
    <Fact>
    Public Sub Geodetic_SaveRefusedPartway_KeepsTheChangesForTheNextSave()
        Dim prj = NewGeoProject()
        Dim ds = prj.DataBaseEditor.LoadDataBase()
        AddStation(ds, "A")
        prj.DataBaseEditor.UpdateDatabase(ds)
        ' This DataSet never loaded the database, so its A is new and clashes by name with the A
        ' saved above.
        Dim other As New NetistDataSet(prj.ProjectOptions)
        ' B is added first, so it goes out before A is refused.
        AddStation(other, "B")
        Dim a = AddStation(other, "A")
        ' Exactly one element comes back from Answering while the clashing save runs.
        Assert.Single(Answering(Sub() prj.DataBaseEditor.UpdateDatabase(other), "OK"))
        ' Remove takes the clashing A out of the table. B, still pending from the refused save, is
        ' left for the retry.
        other.Stations.Rows.Remove(a)
        prj.DataBaseEditor.UpdateDatabase(other)
        ' One A from the first save and B from the retry.
        Assert.Equal("A B", Scalar(Db(prj), "SELECT GROUP_CONCAT(NAME, ' ') FROM STATIONS;"))
        prj.Dispose()
    End Sub

    <Fact>
    Public Sub Levelling_SaveRefusedPartway_KeepsTheChangesForTheNextSave()
        Dim dir = Path.Combine(Path.GetTempPath(), "db_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim prj As New DodosProject(Path.Combine(dir, "v"), Nothing, New NetistOptions(NetistOptions.ProjectType.Vertical))
        Dim editor As New DodosDbEditor(prj)
        Dim ds As New DodosDataSet(), other As New DodosDataSet()
        ' a goes in the first DataSet. b and a2, named B and A, go in the second, in that order.
        Dim a = ds.Stations.GetNewStation1D(), b = other.Stations.GetNewStation1D(), a2 = other.Stations.GetNewStation1D()
        a.Name = "A" : b.Name = "B" : a2.Name = "A"
        ds.Stations.Add(a) : other.Stations.Add(b) : other.Stations.Add(a2)
        editor.UpdateDatabase(ds)
        ' As above, one element comes back while the duplicate A is refused.
        Assert.Single(Answering(Sub() editor.UpdateDatabase(other), "OK"))
        other.Stations.Rows.Remove(a2)
        editor.UpdateDatabase(other)
        ' The same check on the levelling database, the ".ndb" file.
        Assert.Equal("A B", Scalar($"Data Source = {prj.ProjectFilePath}.ndb;", "SELECT GROUP_CONCAT(NAME, ' ') FROM STATIONS;"))
        prj.Dispose()
    End Sub

End Class
