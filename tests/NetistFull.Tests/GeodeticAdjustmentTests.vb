Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports MatLibO
Imports NetistFull
Imports NetistFull.Adjustment
Imports NetistFull.NetistDb
Imports Xunit

''' <summary>
''' xUnit runs the tests of one collection one after another, never in parallel; the tests here
''' answer dialogs through Application.Idle and Application.OpenForms, which are shared by the whole
''' process, so a handler of one test could otherwise click a form another test opened.
''' </summary>
<Collection("WinForms")>
Public Class GeodeticAdjustmentTests

    ' Four stations, north/east/up in metres from the first; A and B are control stations.
    Private Shared ReadOnly Local As Double()() = {New Double() {0, 0, 0}, New Double() {20, 620, 5}, New Double() {530, 310, 12}, New Double() {-410, 350, -8}}

    ' A project on a new database, as AddNewProject makes it.
    Private Shared Function NewProject(type As NetistOptions.ProjectType) As GeoProject
        ' The GUID gives every test its own folder and so its own new database; the project path
        ' inside it has no extension.
        Dim dir = Path.Combine(Path.GetTempPath(), "geo_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Return New GeoProject(Path.Combine(dir, "geo"), Nothing, New NetistOptions(type))
    End Function

    Private Shared Function DimensionOf(prj As GeoProject) As Dimension
        ' Only Horizontal projects adjust in the plane; Geodetic and Local3d both take the 3D
        ' geodetic path, and Offset and WriteNetwork switch their units on this same choice.
        Return If(prj.ProjectOptions.NetistProjectType = NetistOptions.ProjectType.Horizontal, Dimension.Projected2D, Dimension.Geodetic3D)
    End Function

    ' Writes the network through the project's database editor: the stations, then in each of `sets`
    ' rounds a direction set at every station and the distances (3D: and zenith angles), and GNSS
    ' baselines scaled by gps (0: none), computed from true places with noise of noise (directions:
    ' dirNoise) standard deviations; the new stations C and D truly lie some centimetres off their
    ' written places; with others, also an azimuth A-B, an angle at C from A to B and (3D) a height
    ' difference A-D. Returns the true coordinates the adjustment works in, by station id.
    Private Shared Function WriteNetwork(prj As GeoProject, Optional noise As Double = 0, Optional dirNoise As Double = 0, Optional sets As Integer = 1,
                                         Optional gps As Double = 0, Optional blunder As Double = 0, Optional others As Boolean = False) As Dictionary(Of Integer, Double())
        Dim nde = prj.DataBaseEditor, dimension = DimensionOf(prj)
        Dim ds = nde.LoadDataBase()
        Dim rows As New List(Of StationRow)
        For i = 0 To 3
            Dim s = ds.Stations.GetNewStation()
            ' The i-th letter names the station, so rows 0 to 3 are A to D, and only A and B (i <
            ' 2) are control stations.
            s.Name = "ABCD"(i) : s.Known = i < 2
            If prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
                ' North and east metres become degrees with about 111000 m per degree of latitude
                ' and 87500 m per degree of longitude near 38°; B's 620 m east gives 23 +
                ' 620/87500 ≈ 23.00709°.
                s.Coordinate1 = 38 + Local(i)(0) / 111000.0 : s.Coordinate2 = 23 + Local(i)(1) / 87500.0
            Else
                s.Coordinate1 = 4000 + Local(i)(0) : s.Coordinate2 = 5000 + Local(i)(1)
            End If
            s.Coordinate3 = 150 + Local(i)(2)
            ds.Stations.Add(s) : rows.Add(s)
        Next
        ' The stations are stored before GetDataForAdjustment reads them back, so their ids and
        ' their coordinates are in the units the adjustment works in.
        nde.UpdateDatabase(ds)
        Dim truth = nde.AdjustmentReader.GetDataForAdjustment(dimension)
        Dim t = Function(i As Integer) truth.Stations(rows(i).StationId).Coordinates
        ' A metre is 1 in the plane and 1/6378137 of a radian in 3D, the same radius Offset
        ' multiplies back by.
        Dim m = If(dimension = Dimension.Projected2D, 1, 1 / 6378137.0)
        ' C is moved 8 cm north and 8 cm east and D 6 cm south from their written places, so the
        ' adjustment has centimetre corrections to find.
        t(2)(0) += 0.08 * m : t(2)(1) += 0.08 * m : t(3)(0) -= 0.06 * m
        ' Heights stay in metres in 3D, so D's 5 cm rise needs no scaling.
        If dimension <> Dimension.Projected2D Then t(3)(2) += 0.05
        Dim rnd As New Random(11)
        ' Box–Muller: sqrt(-2·ln U1)·cos(2π·U2) is a standard normal value, scaled by sd; 1 -
        ' NextDouble lies in (0, 1], so Log never gets zero.
        Dim gauss = Function(sd As Double) sd * Math.Sqrt(-2 * Math.Log(1 - rnd.NextDouble)) * Math.Cos(2 * Math.PI * rnd.NextDouble)
        Dim ell = truth.Ellipsoid, plane = dimension = Dimension.Projected2D
        ' Both azimuth functions give radians; multiplying by 200/π gives gon, so π becomes 200.
        Dim az = Function(i As Integer, j As Integer) If(plane, GeodeticFunctions.AzimuthEquationPlanar(t(i), t(j)), GeodeticFunctions.AzimuthEquationInLocalGeodetic(t(i), t(j), ell)) * 200 / Math.PI
        For k = 1 To sets
            For i = 0 To 3
                For j = 0 To 3
                    If i = j Then Continue For
                    Dim dr = ds.TSDirectionSets.GetNewTSDirectionSet()
                    dr.AtStationId = rows(i).StationId : dr.TargetStationId = rows(j).StationId : dr.DirectionSetNumber = k
                    ' Each station and set gets its own orientation unknown, 37·i + 11·k gon; with
                    ' az 350, i = 2 and k = 1 the reading is (350 - 74 - 11 + 400) Mod 400 = 265.
                    ' The noise is added after the Mod.
                    dr.DirectionValue = (az(i, j) - 37 * i - 11 * k + 400) Mod 400 + dirNoise * gauss(0.0005) : dr.DirectionSd = 0.0005
                    ' Directions are written both ways between every pair, distances and zenith
                    ' angles only once per pair.
                    If i < j Then
                        Dim dist = If(plane, GeodeticFunctions.DistanceEquationPlanar(t(i), t(j)), GeodeticFunctions.DistanceEquationInLocalGeodetic(t(i), t(j), ell))
                        ' The blunder goes on the A→C distance of set 1 alone, which is why the
                        ' statistics test expects that observation to be the worst.
                        dr.DistanceValue = dist + noise * gauss(0.005) + If(i = 0 AndAlso j = 2 AndAlso k = 1, blunder, 0) : dr.DistanceSd = 0.005
                        If Not plane Then
                            ' Zenith angle = 100 gon minus the vertical angle, kept in [0, 400) by
                            ' the Mod: a vertical angle of 1 gon gives (500 - 1) Mod 400 = 99.
                            dr.ZenithValue = (500 - GeodeticFunctions.VerticalAngleEquationInLocalGeodetic(t(i), t(j), ell) * 200 / Math.PI) Mod 400 + noise * gauss(0.001) : dr.ZenithSd = 0.001
                        End If
                    End If
                    ds.TSDirectionSets.Add(dr)
                    ' Baselines are written once per pair and only in set 1, so more sets add
                    ' terrestrial observations only.
                    If gps <> 0 AndAlso i < j AndAlso k = 1 Then
                        Dim g = ds.GpsBaselineSets.GetNewGpsBaselineSet()
                        g.AtStationId = rows(i).StationId : g.TargetStationId = rows(j).StationId
                        Dim xi = GeodeticFunctions.GeodeticToGeocentric(t(i)(0), t(i)(1), t(i)(2), ell), xj = GeodeticFunctions.GeodeticToGeocentric(t(j)(0), t(j)(1), t(j)(2), ell)
                        ' The vector of the true places is multiplied by gps, so 1.00001 is a
                        ' scale 10 parts per million too large, the value the GNSS parameter test
                        ' reads back as 10.000.
                        g.Vector.DeltaX = gps * (xj(0) - xi(0)) + noise * gauss(0.01) : g.Vector.DeltaY = gps * (xj(1) - xi(1)) + noise * gauss(0.01) : g.Vector.DeltaZ = gps * (xj(2) - xi(2)) + noise * gauss(0.01)
                        ds.GpsBaselineSets.Add(g)
                    End If
                Next
            Next
        Next
        If others Then
            ' The levelling row is created in every case but added only in 3D.
            Dim a = ds.AzimuthSets.GetNewAzimuthSet(), h = ds.TSHorizontalAngleSets.GetNewTSHorizontalAngleSet(), l = ds.LevellingSets.GetNewLevellingSet()
            a.AtStationId = rows(0).StationId : a.TargetStationId = rows(1).StationId : a.AzimuthValue = az(0, 1)
            h.AtStationId = rows(2).StationId : h.BackSightStationId = rows(0).StationId : h.TargetStationId = rows(1).StationId
            ' The angle at C turns from the backsight A to the target B: az(C→B) - az(C→A),
            ' brought into [0, 400) gon.
            h.HorizontalAngleValue = (az(2, 1) - az(2, 0) + 400) Mod 400 : h.HorizontalAngleSd = 0.0005
            ds.AzimuthSets.Add(a) : ds.TSHorizontalAngleSets.Add(h)
            If Not plane Then
                ' The height difference is taken from the true heights, D's 5 cm rise included.
                l.AtStationId = rows(0).StationId : l.TargetStationId = rows(3).StationId : l.LevellingValue = t(3)(2) - t(0)(2)
                ds.LevellingSets.Add(l)
            End If
        End If
        ' The second write stores the observations added to the same dataset after the stations.
        nde.UpdateDatabase(ds)
        Return rows.ToDictionary(Function(r) r.StationId, Function(r) truth.Stations(r.StationId).Coordinates)
    End Function

    ' Answers the form (of type F, and title text if given) the code opens next, once it is up.
    Private Shared Sub WhenShown(Of F As Form)(answer As Action(Of F), Optional text As String = Nothing)
        Dim h As EventHandler = Nothing
        h = Sub()
                ' The text filter lets a plain Form type wait for one window title without
                ' catching other open forms.
                Dim dlg = Application.OpenForms.OfType(Of F).FirstOrDefault(Function(x) x.Visible AndAlso (text Is Nothing OrElse x.Text = text))
                If dlg Is Nothing Then Return
                ' The handler removes itself before answering, so clicking a button that opens
                ' another form cannot make it run again; until a matching visible form exists it
                ' keeps waiting on each Idle.
                RemoveHandler Application.Idle, h
                answer(dlg)
            End Sub
        AddHandler Application.Idle, h
    End Sub

    ' The datum as a user sets it in the form BeginProcess opens: Known Coord Constraints with A
    ' fixed and B weighted in all coordinates (context menu); (Partial) Inner Constraints as the
    ' form proposes them, over A and B for the partial ones.
    Private Shared Sub AnswerDatum(kind As INetistProject.AdjustmentType)
        If kind = INetistProject.AdjustmentType.Normal Then
            WhenShown(Of NormalConstraintsForm)(
                Sub(f)
                    ' Only one row is selected at a time, so each menu item acts on that station
                    ' alone: the plain All item holds A in every coordinate, and the item with the
                    ' 1 suffix weights B.
                    f.lst_constraints.Items(0).Selected = True
                    f.AllToolStripMenuItem.PerformClick()
                    f.lst_constraints.Items(0).Selected = False
                    f.lst_constraints.Items(1).Selected = True
                    f.AllToolStripMenuItem1.PerformClick()
                    f.btn_ok.PerformClick()
                End Sub)
        Else
            WhenShown(Of InnerConstraintsForm)(
                Sub(f)
                    ' Column 1 of every listed station is set to "Selected", whatever the form
                    ' proposed.
                    For Each it As ListViewItem In f.lst_stations.Items
                        it.SubItems(1).Text = "Selected"
                    Next
                    f.btn_ok.PerformClick()
                End Sub)
        End If
    End Sub

    Private Shared Function Adjust(prj As GeoProject, kind As INetistProject.AdjustmentType) As AdjustmentProcess
        Dim proc As New AdjustmentProcess(prj, DimensionOf(prj))
        ' The answer is registered before BeginProcess, which opens the datum form modally and
        ' only returns after it is closed.
        AnswerDatum(kind)
        proc.BeginProcess(kind)
        Return proc
    End Function

    ' Metres north, east (and up) from b to a, coordinates of the adjustment (radians in 3D).
    Private Shared Function Offset(a As Double(), b As Double(), dimension As Dimension) As Double()
        If dimension = Dimension.Projected2D Then Return {a(0) - b(0), a(1) - b(1)}
        ' In 3D the differences are radians: latitude times the radius gives north, longitude
        ' times radius·cos(latitude) gives east; 1e-7 rad of latitude is about 0.64 m.
        Return {(a(0) - b(0)) * 6378137, (a(1) - b(1)) * 6378137 * Math.Cos(a(0)), a(2) - b(2)}
    End Function

    Private Shared Function Find(Of T As Control)(f As Form, name As String) As T
        ' Controls.Find searches nested containers too; Single throws if the name is missing or
        ' appears twice.
        Return CType(f.Controls.Find(name, True).Single, T)
    End Function

    ' A text export's matrix (symmetric, from its lower triangle) and U vector, n unknowns.
    Private Shared Function ReadExport(file As String, n As Integer, Optional u As Double() = Nothing) As Double(,)
        Dim m(n - 1, n - 1) As Double, inU = False
        For Each line In IO.File.ReadLines(file)
            ' Lines starting with "=" are section headers, and a header mentioning "U matrix"
            ' switches the following lines to the vector.
            If line.StartsWith("=") Then inU = line.Contains("U matrix")
            Dim t = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim r, c As Integer
            ' Lines with fewer than two tokens or a non-numeric first token, such as titles, are
            ' skipped.
            If t.Length < 2 OrElse Not Integer.TryParse(t(0), r) Then Continue For
            If inU Then u(r - 1) = Double.Parse(t(1), CultureInfo.InvariantCulture) : Continue For
            If Not Integer.TryParse(t(1), c) Then Continue For
            For k = 2 To t.Length - 1
                ' A row line holds row r, its first column c and values for columns c, c+1, …, all
                ' 1-based: "3 1 0.5 0.2" sets m(2,0) = 0.5 and m(2,1) = 0.2, each mirrored to the
                ' upper triangle.
                m(r - 1, c + k - 3) = Double.Parse(t(k), CultureInfo.InvariantCulture)
                m(c + k - 3, r - 1) = m(r - 1, c + k - 3)
            Next
        Next
        Return m
    End Function

    <Fact>
    Public Sub Adjust_FromTheProject_ShowsStationsObservationsAndEllipses_AndCopiesRows()
        Dim prj = NewProject(NetistOptions.ProjectType.Geodetic)
        WriteNetwork(prj, noise:=1, dirNoise:=1, gps:=1)
        AnswerDatum(INetistProject.AdjustmentType.Normal)
        prj.Adjust(INetistProject.AdjustmentType.Normal)
        ' Adjust returns with the results window still open, so it is found among the open forms
        ' and closed in Finally, so it is gone before the next test.
        Dim res = Application.OpenForms.OfType(Of AdjustmentResults).Single
        Try
            Dim stations = Find(Of ListView)(res, "lv_stations")
            Assert.Equal("A B C D", String.Join(" ", stations.Items.Cast(Of ListViewItem).Select(Function(i) i.Text)))
            ' Each observation type has its statistics tab; switching between them rebuilds the list.
            Find(Of TabControl)(res, "tbc_results").SelectedTab = Find(Of TabPage)(res, "tbp_results_statObs")
            Dim tabs = Find(Of TabControl)(res, "tbc_obsStats")
            Assert.Equal("Directions,Slope Distances,Zenith Angles,GNSS Baselines,Known Coordinates", String.Join(",", tabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text)))
            For Each p As TabPage In tabs.TabPages
                tabs.SelectedTab = p
                Assert.NotEmpty(Find(Of ListView)(res, "lv_obsStats").Items)
            Next
            ' The absolute ellipses are listed and go to the network view, scaled by their mean semi-major axis.
            Find(Of TabControl)(res, "tbc_results").SelectedTab = Find(Of TabPage)(res, "tbp_results_ellipses")
            Dim mean = Find(Of ListView)(res, "lv_ellipses").Items.Cast(Of ListViewItem).Average(Function(i) CDbl(i.SubItems(1).Text))
            ' The scaler times the mean semi-major axis must come within 3% of 0.01.
            Assert.InRange(NetViewOptions.EllipseScaler * mean / 0.01, 0.97, 1.03)
            ' Copy puts the selected rows on the clipboard, tab separated.
            Find(Of TabControl)(res, "tbc_results").SelectedTab = Find(Of TabPage)(res, "tbp_results_stations")
            stations.Items(2).Selected = True
            res.CopyToolStripButton.PerformClick()
            ' The expected text is every cell of row C with a tab after each, then a new line.
            Assert.Equal(String.Join(vbTab, stations.Items(2).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text)) & vbTab & Environment.NewLine, Clipboard.GetText())
        Finally
            res.Close()
        End Try
    End Sub

    <Theory>
    <InlineData(NetistOptions.ProjectType.Horizontal, INetistProject.AdjustmentType.Normal)>
    <InlineData(NetistOptions.ProjectType.Horizontal, INetistProject.AdjustmentType.Inner)>
    <InlineData(NetistOptions.ProjectType.Horizontal, INetistProject.AdjustmentType.SemiInner)>
    <InlineData(NetistOptions.ProjectType.Geodetic, INetistProject.AdjustmentType.Normal)>
    <InlineData(NetistOptions.ProjectType.Geodetic, INetistProject.AdjustmentType.Inner)>
    <InlineData(NetistOptions.ProjectType.Geodetic, INetistProject.AdjustmentType.SemiInner)>
    <InlineData(NetistOptions.ProjectType.Local3d, INetistProject.AdjustmentType.Normal)>
    <InlineData(NetistOptions.ProjectType.Local3d, INetistProject.AdjustmentType.Inner)>
    <InlineData(NetistOptions.ProjectType.Local3d, INetistProject.AdjustmentType.SemiInner)>
    Public Sub ConsistentNetwork_EachDatum_ReturnsTheTrueNetworkInOneIteration(type As NetistOptions.ProjectType, kind As INetistProject.AdjustmentType)
        Dim prj = NewProject(type)
        ' Baselines are written only for Geodetic projects; azimuth, angle and levelling only for
        ' the known-coordinate datum.
        Dim truth = WriteNetwork(prj, gps:=If(type = NetistOptions.ProjectType.Geodetic, 1, 0), others:=kind = INetistProject.AdjustmentType.Normal)
        ' A new process made before adjusting holds the stations at their written places, the
        ' reference for the inner-constraint sums.
        Dim approx = New AdjustmentProcess(prj, DimensionOf(prj)).ProcessData.Stations
        Dim proc = Adjust(prj, kind)
        Assert.False(proc.IsAborted)
        ' The data are free of noise, so one iteration already reaches the true network.
        Assert.Equal(1, proc.Iterations)
        Dim adjusted = proc.ProcessData.Stations
        If kind = INetistProject.AdjustmentType.Inner Then
            ' The true shape, placed so that the corrections to the written places sum to zero.
            Dim distance = Function(a As Double(), b As Double()) If(proc.Dimension = Dimension.Projected2D, GeodeticFunctions.DistanceEquationPlanar(a, b), GeodeticFunctions.DistanceEquationInLocalGeodetic(a, b, proc.ProcessData.Ellipsoid))
            For Each k In truth.Keys
                For Each k2 In truth.Keys.Where(Function(x) x > k)
                    Assert.Equal(distance(truth(k), truth(k2)), distance(adjusted(k).Coordinates, adjusted(k2).Coordinates), 4)
                Next
            Next
            For i = 0 To If(proc.Dimension = Dimension.Projected2D, 1, 2)
                ' The lambda needs its own copy of the loop variable.
                Dim axis = i
                ' Inner constraints keep the centroid: on each axis the corrections from the
                ' written places sum to zero.
                Assert.Equal(0, truth.Keys.Sum(Function(k) Offset(adjusted(k).Coordinates, approx(k).Coordinates, proc.Dimension)(axis)), 4)
            Next
        Else
            ' A and B stay where they are written, which is their true place.
            For Each k In truth.Keys
                ' Every station, C and D included, must lie within 0.1 mm of its true place.
                For Each d In Offset(adjusted(k).Coordinates, truth(k), proc.Dimension)
                    Assert.InRange(d, -0.0001, 0.0001)
                Next
            Next
        End If
    End Sub

    <Fact>
    Public Sub AzimuthEquationPlanar_DueSouth_IsHalfATurn()
        ' From (4000, 5000) to (3500, 5000) the northing falls and the easting stays, due south,
        ' an azimuth of π.
        Assert.Equal(Math.PI, GeodeticFunctions.AzimuthEquationPlanar({4000.0, 5000.0}, {3500.0, 5000.0}), 12)
    End Sub

    <Fact>
    Public Sub HorizontalAngle_Statistics_KeepTheResidualOfTheSolvedPass()
        ' One pass: C and D move by their whole corrections (centimetres), and the angle at C of the
        ' consistent network must still be met, as the residual of that pass says.
        Dim prj = NewProject(NetistOptions.ProjectType.Horizontal)
        WriteNetwork(prj, others:=True)
        prj.ProjectOptions.AdjustmentOptions.MaxIterations = 0
        Dim proc = Adjust(prj, INetistProject.AdjustmentType.Normal)
        ' The residual must be within 1e-5 of zero.
        Assert.InRange(proc.ProcessData.Observations.OfType(Of HorizontalAngle).Single.ResidualValue, -0.00001, 0.00001)
    End Sub

    <Fact>
    Public Sub GnssParameters_WhenSolved_TakeUpTheScaleOfTheBaselines()
        Dim prj = NewProject(NetistOptions.ProjectType.Geodetic)
        Dim truth = WriteNetwork(prj, gps:=1.00001)
        prj.ProjectOptions.AdjustmentOptions.SolveGpsParameters = True
        Dim proc = Adjust(prj, INetistProject.AdjustmentType.Normal)
        Dim pars = proc.ProcessData.NuissanceGPSParameters
        Assert.Equal("10.000 0.000 0.000 0.000", $"{pars.LocalScale:0.000} {pars.LocalRotation(0):0.000} {pars.LocalRotation(1):0.000} {pars.LocalRotation(2):0.000}")
        For Each k In truth.Keys
            ' With the scale taken up by its parameter, all stations still land within 0.1 mm of
            ' their true places.
            Assert.All(Offset(proc.ProcessData.Stations(k).Coordinates, truth(k), proc.Dimension), Sub(d) Assert.InRange(d, -0.0001, 0.0001))
        Next
    End Sub

    <Fact>
    Public Sub Ellipse_EqualVariancesWithACovariance_LiesHalfwayBetweenTheAxes()
        Assert.Equal(Math.PI / 4, New Ellipse(2, 2, 1, 1).Azimuth, 12)
    End Sub

    <Fact>
    Public Sub ConstraintsMenu_MarksTheCoordinateCellsItsItemsName()
        Dim prj = NewProject(NetistOptions.ProjectType.Geodetic)
        WriteNetwork(prj)
        Using f As New NormalConstraintsForm(New AdjustmentProcess(prj, Dimension.Geodetic3D), prj)
            ' Shown without ShowDialog, the form stays usable, so its menu items can be clicked
            ' and its cells read here.
            f.Show()
            ' Subitem 0 is the station name; the rest are the constraint cells.
            Dim cells = Function(i As Integer) String.Join("|", f.lst_constraints.Items(i).SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(c) c.Text))
            f.lst_constraints.Items(0).Selected = True
            f.HorizontallyToolStripMenuItem.PerformClick()
            Assert.Equal("No|Fix|Fix|", cells(0))
            f.VerticallyToolStripMenuItem1.PerformClick()
            Assert.Equal("No|Fix|Fix|Weighted", cells(0))
            f.ClearToolStripMenuItem.PerformClick()
            Assert.Equal("No|||", cells(0))
            f.AllToolStripMenuItem.PerformClick()
            f.lst_constraints.Items(0).Selected = False
            f.lst_constraints.Items(1).Selected = True
            f.HorizontallyToolStripMenuItem1.PerformClick()
            Assert.Equal("No|Fix|Fix|Fix No|Weighted|Weighted|", cells(0) & " " & cells(1))
            f.ClearAllToolStripMenuItem.PerformClick()
            Assert.Equal("No||| No|||", cells(0) & " " & cells(1))
        End Using
    End Sub

    <Fact>
    Public Sub Statistics_WellWeightedNetworkPassesTheFTestAndSnooping_APlantedBlunderFailsSnooping()
        ' The same network is adjusted twice, once clean and once with a 6 cm error on the A→C
        ' distance.
        For Each blunder In {0, 0.06}
            Dim prj = NewProject(NetistOptions.ProjectType.Horizontal)
            WriteNetwork(prj, noise:=1, dirNoise:=1, sets:=2, blunder:=blunder)
            Dim proc = Adjust(prj, INetistProject.AdjustmentType.Normal)
            Dim st = proc.ProcessData.Observations.Stats
            ' The external normed error of each terrestrial observation uses the a posteriori
            ' variance and the redundancy.
            Dim normErrors = proc.ProcessData.Observations.OfType(Of TerrestrialObservation).ToDictionary(Function(o) o, Function(o) o.ExternalNormError(st.AposterioriVariance, CInt(st.Redundancy)))
            Dim failing = normErrors.Where(Function(kv) Not proc.StatisticTester.SingleObservationSnooping(kv.Value)).Select(Function(kv) kv.Key).ToList
            If blunder = 0 Then
                Assert.True(proc.StatisticTester.VarianceFTest(st.AposterioriVariance))
                Assert.Empty(failing)
                ' 4 stations give 6 relative ellipses; an absolute one is scaled from the station's variances.
                Assert.Equal(6, proc.ProcessData.RelativeEllipses.Count)
                Dim c = proc.ProcessData.Stations.Values(2)
                ' The scaler GetEllipseScaler returns for this redundancy and 0.39 must equal C's
                ' squared semi-axes summed, divided by c(0,2)² + c(1,2)².
                Assert.Equal(proc.StatisticTester.GetEllipseScaler(CInt(st.Redundancy), 0.39), (c.Ellipse.SemiA ^ 2 + c.Ellipse.SemiB ^ 2) / (c(0, 2) ^ 2 + c(1, 2) ^ 2), 6)
            Else
                Dim worst = normErrors.OrderByDescending(Function(kv) Math.Abs(kv.Value)).First.Key
                Assert.Equal("A C HorizontalDistance", $"{worst.BaseStation(proc.ProcessData).Name} {worst.TargetStation(proc.ProcessData).Name} {worst.ObservationType}")
                Assert.Contains(worst, failing)
            End If
        Next
    End Sub

    <Fact>
    Public Sub AprioriSds_OfAWeightedControlStation_ReachTheirAxes()
        Dim prj = NewProject(NetistOptions.ProjectType.Local3d)
        ' The second key is B's id, since the dictionary holds the stations in the order A to D.
        Dim b = WriteNetwork(prj).Keys(1)
        Dim ds = prj.DataBaseEditor.LoadDataBase()
        Dim v = ds.StationVariances.GetNewStationVarianceData()
        v.VarianceId = b : v.SdNorth = 0.02 : v.SdEast = 0.05 : v.SdUp = 0.03
        ds.StationVariances.Add(v)
        prj.DataBaseEditor.UpdateDatabase(ds)
        Dim proc = Adjust(prj, INetistProject.AdjustmentType.Normal)
        Dim weighted = CType(proc.ProcessData.Constraints, CoordinateConstraints).WeightedCoordinates
        ' The weighted coordinates list easting before northing, each with its a priori standard
        ' deviation.
        Assert.Equal("Easting 0.05,Northing 0.02,Height 0.03", String.Join(",", weighted.Select(Function(c) $"{c.CoordType} {c.ObservedSd:0.00}")))
        Assert.False(proc.IsAborted)
    End Sub

    <Fact>
    Public Sub Exports_NormalEquationsAndCovarianceMatrix_MatchTheSolvedSystem()
        Dim prj = NewProject(NetistOptions.ProjectType.Horizontal)
        Dim truth = WriteNetwork(prj)
        prj.ProjectOptions.AdjustmentOptions.UseAposteriori = False
        Dim neq = Path.GetTempFileName(), neqXls = neq & ".xlsx", cov = Path.GetTempFileName(), covXls = cov & ".xlsx"
        ' Export NEQs (ribbon): the corrections (cm) from the written to the true places solve them.
        Call New NormalEquationsExporter(prj).WriteNQsToText(neq)
        Call New NormalEquationsExporter(prj).WriteNQsToExcel(neqXls)
        ' Four stations with two coordinates each give eight unknowns and an eight-element U
        ' vector.
        Dim u(7) As Double
        Dim n = ReadExport(neq, 8, u)
        Dim book = CreateObject("Excel.Application").Workbooks.Open(neqXls)
        ' Both spreadsheets are read through Excel automation; each cell must match the text
        ' export.
        Assert.Equal(u(7), CDbl(book.Worksheets(1).Cells(11, 3).Value), 9)
        Assert.Equal(n(7, 6), CDbl(book.Worksheets(2).Cells(11, 9).Value), 9)
        Dim approx = New AdjustmentProcess(prj, Dimension.Projected2D).ProcessData.Stations
        ' Each station adds its north and east correction in centimetres, in the order of the
        ' unknowns.
        Dim delta = truth.Keys.SelectMany(Function(k) Offset(truth(k), approx(k).Coordinates, Dimension.Projected2D)).Select(Function(x) x * 100).ToArray
        For r = 0 To 7
            Dim row = r
            ' For each row, N·δ must equal U within 0.05.
            Assert.InRange(Enumerable.Range(0, 8).Sum(Function(c) n(row, c) * delta(c)) - u(row), -0.05, 0.05)
        Next
        ' Coord. Covariance Matrix (results window): with A and B held, the block of C and D is
        ' the inverse of theirs in the normal equations.
        Dim proc = Adjust(prj, INetistProject.AdjustmentType.Normal)
        Call New NormalEquationsExporter(proc).WriteInverseNQToText(cov)
        Call New NormalEquationsExporter(proc).WriteInverseNQsToExcel(covXls)
        Dim cx = ReadExport(cov, 8)
        ' Rows and columns 4 to 7 are C's and D's unknowns; their block is inverted by Cholesky
        ' decomposition.
        Dim inverse = New Matrix(Enumerable.Range(4, 4).Select(Function(r) Enumerable.Range(4, 4).Select(Function(c) n(r, c)).ToArray).ToArray).CholeskyDecomposition().Inverse()
        Dim sheet = CreateObject("Excel.Application").Workbooks.Open(covXls).Worksheets(1)
        For r = 0 To 3
            For c = 0 To 3
                Assert.InRange(cx(r + 4, c + 4) - inverse(r, c), -0.0001, 0.0001)
                ' The spreadsheet holds only the lower triangle, from row 9 and column 7 on.
                If c <= r Then Assert.Equal(cx(r + 4, c + 4), CDbl(sheet.Cells(r + 9, c + 7).Value), 12)
            Next
        Next
    End Sub

    <Fact>
    Public Sub VarianceComponents_OfMisweightedGroups_ReachTheirRatio_SaveKeepsThemCancelDoesNot()
        Dim prj = NewProject(NetistOptions.ProjectType.Horizontal)
        ' Directions twice as noisy as their standard deviations claim, distances as claimed.
        WriteNetwork(prj, noise:=1, dirNoise:=2, sets:=4)
        Dim proc As New AdjustmentProcess(prj, Dimension.Projected2D)
        Dim vars = proc.BeginVCE()
        Assert.False(proc.IsAborted)
        ' Must converge within 1 to 14 iterations.
        Assert.InRange(proc.VceIterations, 1, 14)
        ' Directions twice as noisy should give about 2² = 4 times the distances' variance; the
        ' range allows for the noise.
        Assert.InRange(vars(Observation.Type.Direction) / vars(Observation.Type.HorizontalDistance), 3, 5.5)
        ' Variance C Estimation (ribbon) shows the estimates; Cancel leaves the options, Save sets them.
        WhenShown(Of VcEResults)(Sub(f) f.btn_cancel.PerformClick())
        prj.VarianceComponentEstimation()
        ' Cancel leaves the a priori direction variance at 1.0.
        Assert.Equal(1.0, prj.ProjectOptions.AprioriVariances.DirectionVariance)
        WhenShown(Of VcEResults)(Sub(f) f.btn_ok.PerformClick())
        prj.VarianceComponentEstimation()
        Assert.Equal(vars(Observation.Type.Direction), prj.ProjectOptions.AprioriVariances.DirectionVariance, 9)
        Assert.Equal(vars(Observation.Type.HorizontalDistance), prj.ProjectOptions.AprioriVariances.DistanceVariance, 9)
    End Sub

    <Fact>
    Public Sub Adjust_WithTooFewConstraints_IsRefusedWithoutResults()
        Dim prj = NewProject(NetistOptions.ProjectType.Horizontal)
        WriteNetwork(prj)
        ' Only A's Easting fixed, where translations and the rotation need three.
        WhenShown(Of NormalConstraintsForm)(
            Sub(f)
                ' Column 2 of A's row is its easting.
                f.lst_constraints.Items(0).SubItems(2).Text = "Fix"
                f.btn_ok.PerformClick()
            End Sub)
        Dim refused = False
        ' Both handlers wait at once; the title filter keeps this one from taking the constraints
        ' form and catches only the refusal window.
        WhenShown(Of Form)(
            Sub(f)
                refused = True
                f.Close()
            End Sub, "Adjustment")
        prj.Adjust(INetistProject.AdjustmentType.Normal)
        Assert.True(refused)
        ' No results window opens after the refusal.
        Assert.Empty(Application.OpenForms.OfType(Of AdjustmentResults))
    End Sub

End Class
