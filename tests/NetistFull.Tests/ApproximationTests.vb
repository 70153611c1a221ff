Imports System.IO
Imports System.Windows.Forms
Imports NetistFull
Imports NetistFull.NetistDb
Imports Xunit

<Collection("WinForms")>
Public Class ApproximationTests

    ' A project path as AddNewProject makes it: a folder of its own, no extension.
    Private Shared Function NewProjectPath() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "approx_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, "net")
    End Function

    ' A geodetic-side project whose database holds the stations (name, known, coord 1-3) and the
    ' observations added by addObs, written by the project's own editor.
    Private Shared Function GeoProjectWith(type As NetistOptions.ProjectType, stations As Object()(),
                                           addObs As Action(Of NetistDataSet, Dictionary(Of String, StationRow))) As GeoProject
        Dim prj As New GeoProject(NewProjectPath(), Nothing, New NetistOptions(type))
        Dim ds = prj.DataBaseEditor.LoadDataBase()
        Dim st As New Dictionary(Of String, StationRow)
        For Each s In stations
            Dim r = ds.Stations.GetNewStation()
            r.Name = s(0) : r.Known = s(1) : r.Coordinate1 = s(2) : r.Coordinate2 = s(3) : r.Coordinate3 = s(4)
            ds.Stations.Add(r)
            st(r.Name) = r
        Next
        addObs(ds, st)
        prj.DataBaseEditor.UpdateDatabase(ds)
        Return prj
    End Function

    Private Shared Function Link(Of R As ObservationSetRow)(row As R, at As DataRow, target As DataRow) As R
        row.AtStationId = at("ID")
        row.TargetStationId = target("ID")
        Return row
    End Function

    ' A total station row: a direction (set 1) and/or a distance; with a backsight, an angle.
    Private Shared Sub AddTs(ds As NetistDataSet, at As StationRow, target As StationRow, value As Double?, dist As Double?,
                             Optional backsight As StationRow = Nothing)
        If backsight Is Nothing Then
            Dim r = Link(ds.TSDirectionSets.GetNewTSDirectionSet(), at, target)
            r.DirectionValue = value : r.DirectionSd = 0.0005 : r.DistanceValue = dist : r.DistanceSd = 0.003
            ds.TSDirectionSets.Add(r)
        Else
            Dim r = Link(ds.TSHorizontalAngleSets.GetNewTSHorizontalAngleSet(), at, target)
            r.BackSightStationId = backsight.StationId : r.HorizontalAngleValue = value : r.HorizontalAngleSd = 0.0005
            r.DistanceValue = dist : r.DistanceSd = 0.003
            ds.TSHorizontalAngleSets.Add(r)
        End If
    End Sub

    Private Shared Sub AddAzimuth(ds As NetistDataSet, at As StationRow, target As StationRow, value As Double)
        Dim r = Link(ds.AzimuthSets.GetNewAzimuthSet(), at, target)
        r.AzimuthValue = value
        ds.AzimuthSets.Add(r)
    End Sub

    ' Runs act on the first dialog of type T once the modal loop of ShowDialog shows it.
    Private Shared Sub OnDialog(Of T As Form)(act As Action(Of T))
        Dim h As EventHandler = Nothing
        h = Sub(s, e)
                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                If f IsNot Nothing AndAlso f.Visible Then
                    RemoveHandler Application.Idle, h
                    act(f)
                End If
            End Sub
        AddHandler Application.Idle, h
    End Sub

    ' The horizontal network of the direction and intersection tests (northing, easting).
    Private Shared ReadOnly Truth As New Dictionary(Of String, Double()) From {
        {"C", {1800, 1500}}, {"D", {400, 1300}}, {"E", {1600, 2700}}, {"F", {300, 1600}}, {"G", {1500, 500}}}

    Private Shared Function HorizontalApproximation(addObs As Action(Of NetistDataSet, Dictionary(Of String, StationRow)),
                                                    ParamArray newStations As String()) As COGO.ApproximateComputation
        Dim stations = {New Object() {"A", True, 1000.0, 1000.0, 0.0}, New Object() {"B", True, 1000.0, 2000.0, 0.0}}.
            Concat(newStations.Select(Function(n) New Object() {n, False, 0.0, 0.0, 0.0})).ToArray
        Return New COGO.ApproximateComputation(GeoProjectWith(NetistOptions.ProjectType.Horizontal, stations, addObs))
    End Function

    Private Shared Sub AssertNearTruth(apx As COGO.ApproximateComputation, ParamArray names As String())
        For Each st In apx.ProcessData.Stations.Values.Where(Function(s) names.Contains(s.Name))
            Assert.True(Math.Abs(st.Coordinates(0) - Truth(st.Name)(0)) < 0.03 AndAlso Math.Abs(st.Coordinates(1) - Truth(st.Name)(1)) < 0.03,
                        $"{st.Name}: {st.Coordinates(0)} {st.Coordinates(1)}")
        Next
    End Sub

    <Fact>
    Public Sub Approximate_GeodeticBaselines_SaveWritesTheNewStations()
        ' B = A + (B - A); C at the start of the baseline C -> A. GRS80 vectors of the true points.
        ' E is reached by a levelling line only: its height is computed, its stored position is not.
        Dim prj = GeoProjectWith(NetistOptions.ProjectType.Geodetic,
            {New Object() {"A", True, 38.0, 23.7, 150.0}, New Object() {"B", False, 0.0, 0.0, 0.0}, New Object() {"C", False, 0.0, 0.0, 0.0},
             New Object() {"E", False, 38.02, 23.705, 0.0}},
            Sub(ds, st)
                For Each v In {(st("A"), st("B"), -1310.457, 1342.989, 893.0999), (st("C"), st("A"), -250.859, -1069.4906, 893.2094)}
                    Dim g = Link(ds.GpsBaselineSets.GetNewGpsBaselineSet(), v.Item1, v.Item2)
                    g.Vector.DeltaX = v.Item3 : g.Vector.DeltaY = v.Item4 : g.Vector.DeltaZ = v.Item5
                    ds.GpsBaselineSets.Add(g)
                Next
                Dim lev = Link(ds.LevellingSets.GetNewLevellingSet(), st("A"), st("E"))
                lev.LevellingValue = 12.5
                ds.LevellingSets.Add(lev)
            End Sub)
        OnDialog(Of ApproximateResults)(Sub(f) f.btn_ok.PerformClick())

        prj.Approximate()

        Dim t As New StationsTable
        prj.DataBaseEditor.LoadDataBaseTable(t)
        Dim rows = t.Rows.Cast(Of StationRow).ToDictionary(Function(r) r.Name)
        ' 0.0000003° is about 3 cm.
        For Each p In {("B", 38.01, 23.72, 180.0), ("C", 37.99, 23.71, 120.0), ("E", 38.02, 23.705, 162.5)}
            Dim r = rows(p.Item1)
            Assert.True(Math.Abs(r.Coordinate1 - p.Item2) < 0.0000003 AndAlso Math.Abs(r.Coordinate2 - p.Item3) < 0.0000003 AndAlso
                        Math.Abs(r.Coordinate3 - p.Item4) < 0.03, $"{r.Name}: {r.Coordinate1} {r.Coordinate2} {r.Coordinate3}")
        Next
        Assert.True(prj.HasChanges)
    End Sub

    <Fact>
    Public Sub ApproximateCoordinates_FromDirectionsAndDistances()
        ' Set 1 at A, oriented by A -> B; C polar from A; D by a direction and a distance measured at D.
        Dim apx = HorizontalApproximation(
            Sub(ds, st)
                AddTs(ds, st("A"), st("B"), 62.8766, Nothing)
                AddTs(ds, st("A"), st("C"), 398.43814, 943.3981)
                AddTs(ds, st("A"), st("D"), 133.35988, Nothing)
                AddTs(ds, st("D"), st("A"), Nothing, 670.8204)
            End Sub, "C", "D")

        AssertNearTruth(apx, "C", "D")
        Assert.False(apx.HasUnknownStations)
    End Sub

    <Fact>
    Public Sub ApproximateCoordinates_FromIntersections()
        ' E: angle at B (backsight A) with the azimuth A -> E; F: azimuth A -> F with the distance B - F;
        ' G: the backsight of an angle at A towards B, with the distance A - G. H has two distances only.
        Dim apx = HorizontalApproximation(
            Sub(ds, st)
                AddTs(ds, st("B"), st("E"), 154.88745, Nothing, st("A"))
                AddAzimuth(ds, st("A"), st("E"), 78.39996)
                AddAzimuth(ds, st("A"), st("F"), 154.88745)
                AddTs(ds, st("B"), st("F"), Nothing, 806.2258)
                AddTs(ds, st("A"), st("B"), 150.0, Nothing, st("G"))
                AddTs(ds, st("A"), st("G"), Nothing, 707.1068)
                AddTs(ds, st("A"), st("H"), Nothing, 500.0)
                AddTs(ds, st("B"), st("H"), Nothing, 700.0)
            End Sub, "E", "F", "G", "H")

        AssertNearTruth(apx, "E", "F", "G")
        Dim h = apx.ProcessData.Stations.Single(Function(s) s.Value.Name = "H")
        Assert.False(apx.IsStationComputed(h.Key, COGO.ApproximateComputation.Position.Horizontal))
        Assert.True(apx.HasUnknownStations)
    End Sub

    <Fact>
    Public Sub Approximate_Levelling_CarriesHeightsThroughEachKind_CancelRestoresThem()
        Dim prj As New DodosProject(NewProjectPath(), Nothing, New NetistOptions(NetistOptions.ProjectType.Vertical))
        Dim ds = prj.DatabaseData
        Dim st As New List(Of Station1DRow)
        For Each s In {("BM1", True, 100.0, 40.1), ("P1", False, 0.0, 40.15), ("P2", False, 0.0, 40.2), ("P3", False, 0.0, 40.25), ("P4", False, 7.5, 40.3)}
            Dim r = ds.Stations.GetNewStation1D()
            r.Name = s.Item1 : r.Known = s.Item2 : r.Height = s.Item3 : r.GeoidHeight = s.Item4
            ds.Stations.Add(r)
            st.Add(r)
        Next
        ' Spirit BM1 -> P1; trigonometric P1 -> P2 (d·cos z + ih - th); GNSS P3 -> P2 (dh - dN, dN = -0.05).
        Dim lev = Link(ds.SpiritLevelling.GetNewLevellingSet(), st(0), st(1))
        lev.LevellingValue = 1.2345
        ds.SpiritLevelling.Add(lev)
        Dim trig = Link(ds.TrigLevelling.GetNewTotalStationSetRow(), st(1), st(2))
        trig.InstrumentHeight = 1.5 : trig.TargetHeight = 1.6 : trig.DistanceValue = 250.0 : trig.ZenithValue = 99.7985
        ds.TrigLevelling.Add(trig)
        Dim gl = Link(ds.GpsLevelling.GetNewGpsLevellingSet(), st(3), st(2))
        gl.DhValue = 0.7113
        ds.GpsLevelling.Add(gl)
        Dim p2 = 101.2345 + 250.0 * Math.Cos(99.7985 * Math.PI / 200) - 0.1

        OnDialog(Of ApproximateResults)(Sub(f) f.btn_cancel.PerformClick())
        prj.Approximate()
        Assert.Equal({100.0, 0.0, 0.0, 0.0, 7.5}, st.Select(Function(r) r.Height))

        OnDialog(Of ApproximateResults)(Sub(f) f.btn_ok.PerformClick())
        prj.Approximate()
        Dim expected = {100.0, 101.2345, p2, p2 - 0.7613, 7.5}
        Assert.All(st.Zip(expected, Function(r, h) r.Height - h), Sub(d) Assert.True(Math.Abs(d) < 0.000001, d.ToString))
    End Sub

    <Fact>
    Public Sub Approximate_Levelling_AnIsolatedReferenceAndStation_TheConnectedOneStillComputed()
        Dim prj As New DodosProject(NewProjectPath(), Nothing, New NetistOptions(NetistOptions.ProjectType.Vertical))
        Dim ds = prj.DatabaseData
        Dim st As New List(Of Station1DRow)
        For Each s In {("BM1", True, 100.0), ("BM2", True, 50.0), ("P1", False, 0.0), ("P2", False, 0.0)}
            Dim r = ds.Stations.GetNewStation1D()
            r.Name = s.Item1 : r.Known = s.Item2 : r.Height = s.Item3
            ds.Stations.Add(r)
            st.Add(r)
        Next
        ' Only BM1 -> P1 is observed: BM2 and P2 are isolated, as many as the references.
        Dim lev = Link(ds.SpiritLevelling.GetNewLevellingSet(), st(0), st(2))
        lev.LevellingValue = 1.2345
        ds.SpiritLevelling.Add(lev)

        Dim ok As EventHandler = Sub(s, e) Application.OpenForms.OfType(Of ApproximateResults)().FirstOrDefault(Function(f) f.Visible)?.btn_ok.PerformClick()
        AddHandler Application.Idle, ok
        Dim messages = Answering(AddressOf prj.Approximate, "OK")
        RemoveHandler Application.Idle, ok
        Assert.Empty(messages)
        Assert.Equal(101.2345, st(2).Height, 6)
    End Sub

    ' A grid written as a .grd: header lines, a blank line, the values north to south, west to east.
    Private Shared Function WriteGrid(header As String, values As Double()) As String
        Dim f = Path.Combine(Path.GetTempPath(), "approx_" & Guid.NewGuid().ToString("N") & ".grd")
        File.WriteAllText(f, header.Replace(" ", vbLf) & vbLf & vbLf & String.Join(vbLf, values) & vbLf)
        Return f
    End Function

    <Fact>
    Public Sub GeoidInterpolation_GeodeticProject_SaveWritesGeoidHeights()
        Dim prj = GeoProjectWith(NetistOptions.ProjectType.Geodetic,
            {New Object() {"A", True, 38.0, 23.7, 150.0}, New Object() {"C", False, 37.99, 23.71, 120.0}}, Sub(ds, st) Return)
        prj.ProjectOptions.GeoidFilePath = WriteGrid("39 37 23 24 3600 3600", {40.1, 40.3, 40.0, 40.2, 39.5, 39.9})
        OnDialog(Of GeoidComputationResults)(Sub(f) f.btn_ok.PerformClick())

        prj.GeoidInterpolation()

        Dim t As New StationsTable
        prj.DataBaseEditor.LoadDataBaseTable(t)
        ' A lies on the 38° row: 40.00 + 0.7·0.20; C: west 39.995, east 40.197, 0.71 of the way.
        Assert.Equal({40.14, 40.13842}, t.Rows.Cast(Of StationRow).OrderBy(Function(r) r.Name).Select(Function(r) Math.Round(r.GeoidHeight, 9)))
    End Sub

    <Fact>
    Public Sub Interpolate_SmallGrid_BilinearInsideRefusedOutside()
        ' 40°..38° N, 22°..24° E, one degree apart.
        Dim reader As New GeoidFileReader
        Assert.True(reader.LoadGeoidFile(WriteGrid("40 38 22 24 3600 3600", {10, 11, 13, 12, 14, 17, 15, 18, 22})))

        Assert.Equal(14.0, reader.Interpolate(39, 23), 9)
        Assert.Equal((12 + 14 + 15 + 18) / 4.0, reader.Interpolate(38.5, 22.5), 9)
        Assert.Equal((14 + 17) / 2.0, reader.Interpolate(39, 23.5), 9)
        Assert.Equal((11 + 14) / 2.0, reader.Interpolate(39.5, 23), 9)
        ' The north and west edges belong to the grid, the south and east ones do not.
        Assert.Equal(10.0, reader.Interpolate(40, 22), 9)
        For Each p In {(40.01, 23.0), (38.0, 23.0), (39.0, 24.0), (39.0, 21.99)}
            Assert.Throws(Of GeoidFileReader.OutOfGridException)(Function() reader.Interpolate(p.Item1, p.Item2))
        Next
    End Sub

    <Fact>
    Public Sub LoadGeoidFile_AbsentBuiltInGridOrShortGrid_Refused()
        ' None of the built-in grids ships; the name resolves beside the program (here the test output).
        Assert.False(New GeoidFileReader().LoadGeoidFile("GeoidModelling/egm08_egsaTranslOnly.grd"))
        Assert.False(New GeoidFileReader().LoadGeoidFile(WriteGrid("39 38 23 24 3600 3600", {40.1, 40.3, 40.0})))
    End Sub

End Class
