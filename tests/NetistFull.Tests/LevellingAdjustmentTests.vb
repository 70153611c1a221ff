Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports NetistFull
Imports NetistFull.NetistDb
Imports Xunit

' Levelling networks adjusted as DodosProject.Adjust starts them (New LevellingAdjustment); the datum
' dialogs (NormalC, Inner, PartialInner) and VcEResults are answered when they show, as a user would.
<Collection("WinForms")>
Public Class LevellingAdjustmentTests
    Implements IDisposable

    ' A and B are known. Approximate heights are off by C +2, D -1, E -1 cm: their sum and their
    ' sum weighted by the approximate heights are zero, so every datum kind (also with scale)
    ' returns the true heights.
    Private Shared ReadOnly Heights As Double() = {100.0, 103.25, 101.12, 99.7, 102.6}
    Private Shared ReadOnly Offsets As Double() = {0, 0, 0.02, -0.01, -0.01}
    Private Const EarthR As Double = 6371000

    Private Class Net
        Public Prj As DodosProject
        Public St As New List(Of Station1DRow)
    End Class

    Private ReadOnly dirs As New List(Of String), hosts As New List(Of Form)

    ' Closes the windows of the test (the project, unsaved, without asking) and removes its folders.
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each h In hosts
            For Each prj In h.MdiChildren.OfType(Of DodosProject)()
                prj.DatabaseData.AcceptChanges()
                prj.HasChanges = False
            Next
            h.Close()
        Next
        Application.OpenForms.OfType(Of AdjustmentResults)().Where(Function(f) f.Text.StartsWith("levnet")).ToList().ForEach(Sub(f) f.Close())
        dirs.ForEach(Sub(d) Directory.Delete(d, True))
    End Sub

    Private Function NewProject() As Net
        Dim dir = Path.Combine(Path.GetTempPath(), "levnet_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        dirs.Add(dir)
        Dim host As New Form With {.IsMdiContainer = True}
        host.Show()
        hosts.Add(host)
        Dim n As New Net With {.Prj = New DodosProject(Path.Combine(dir, "levnet"), host, New NetistOptions(NetistOptions.ProjectType.Vertical))}
        n.Prj.Show()
        Return n
    End Function

    Private Shared Sub AddStation(n As Net, name As String, known As Boolean, h As Double)
        Dim s = n.Prj.DatabaseData.Stations.GetNewStation1D()
        Dim i = n.St.Count
        s.Name = name : s.Known = known : s.Height = h
        s.Coordinate1 = 38 + 0.01 * i : s.Coordinate2 = 23.7 + 0.02 * ((i * 3) Mod 5) : s.GeoidHeight = 40 + 0.1 * i
        n.Prj.DatabaseData.Stations.Add(s)
        n.St.Add(s)
    End Sub

    Private Shared Sub Spirit(n As Net, a As Integer, b As Integer, dh As Double, sd As Double)
        Dim r = n.Prj.DatabaseData.SpiritLevelling.GetNewLevellingSet()
        r.AtStationId = n.St(a).StationId : r.TargetStationId = n.St(b).StationId
        r.LevellingValue = dh : r.LevellingSd = sd
        n.Prj.DatabaseData.SpiritLevelling.Add(r)
    End Sub

    ' Horizontal sight (100 gon): the curvature term d·tan(d/2R) is taken up by the instrument height.
    Private Shared Sub Trig(n As Net, a As Integer, b As Integer, dh As Double, d As Double)
        Dim r = n.Prj.DatabaseData.TrigLevelling.GetNewTotalStationSetRow()
        r.AtStationId = n.St(a).StationId : r.TargetStationId = n.St(b).StationId
        r.DistanceValue = d : r.DistanceSd = 0.01 : r.ZenithValue = 100 : r.ZenithSd = 0.001
        r.TargetHeight = 1.5 : r.InstrumentHeight = dh - d * Math.Tan(d / (2 * EarthR)) + 1.5
        n.Prj.DatabaseData.TrigLevelling.Add(r)
    End Sub

    Private Shared Sub Gnss(n As Net, a As Integer, b As Integer, dh As Double)
        Dim r = n.Prj.DatabaseData.GpsLevelling.GetNewGpsLevellingSet()
        r.AtStationId = n.St(a).StationId : r.TargetStationId = n.St(b).StationId
        r.DhValue = dh + n.St(b).GeoidHeight - n.St(a).GeoidHeight : r.DhSd = 0.01 : r.DNSd = 0.01
        n.Prj.DatabaseData.GpsLevelling.Add(r)
    End Sub

    ' Spirit (6 lines, lengths in km), trigonometric (2) and GNSS levelling (4); B has a height sd.
    ' The GNSS height differences carry the scale s of the ScaleOnly model (l = dH + s·l). The loop
    ' A→C→D→A carries noise c·σ² along it, which the adjustment leaves wholly in its residuals.
    Private Function Network(Optional s As Double = 0, Optional blunder As Double = 0) As Net
        Dim n = NewProject()
        For i = 0 To 4
            AddStation(n, "ABCDE"(i), i < 2, Heights(i) + Offsets(i))
        Next
        n.St(1).HeightSd = 0.005
        Dim dH = Function(a As Integer, b As Integer) Heights(b) - Heights(a)
        Dim c = 10.0, trigVar = (0.001 * Math.PI / 200 * 400) ^ 2
        Spirit(n, 0, 2, dH(0, 2) + c * 0.0001 * 1.2, 1.2)
        Spirit(n, 2, 3, dH(2, 3) + c * 0.0001 * 0.8, 0.8)
        Spirit(n, 3, 1, dH(3, 1) + blunder, 1.5)
        For Each l In {(1, 4, 1.0), (4, 0, 1.1), (2, 4, 0.9)}
            Spirit(n, l.Item1, l.Item2, dH(l.Item1, l.Item2), l.Item3)
        Next
        Trig(n, 0, 3, dH(0, 3) - c * trigVar, 400)
        Trig(n, 3, 4, dH(3, 4), 600)
        For Each g In {(0, 1), (2, 3), (3, 4), (1, 2)}
            Gnss(n, g.Item1, g.Item2, dH(g.Item1, g.Item2) / (1 - s))
        Next
        Return n
    End Function

    ' Runs act on the first visible form of type T (of that type name, if given) once it shows,
    ' inside a modal loop too.
    Private Shared Sub WhenShown(Of T As Form)(act As Action(Of T), Optional typeName As String = Nothing)
        Dim tm As New Timer With {.Interval = 20}
        AddHandler tm.Tick, Sub()
                                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso (typeName Is Nothing OrElse x.GetType().Name = typeName))
                                If f Is Nothing Then Return
                                tm.Stop()
                                tm.Dispose()
                                act(f)
                            End Sub
        tm.Start()
    End Sub

    Private Shared Function ResultsWindows() As Integer
        Return Application.OpenForms.OfType(Of AdjustmentResults)().Count()
    End Function

    ' The datum choice of the dialogs: Known (A fixed), Known2 (A fixed, B weighted), Inner,
    ' Partial (A and B); "+" adds the scale constraint.
    Private Shared Function Adjust(n As Net, datum As String) As Projdata
        Dim scale = datum.EndsWith("+")
        Select Case datum.TrimEnd("+"c)
            Case "Known", "Known2"
                WhenShown(Of NormalC)(Sub(f)
                                          f.lst_constraints.Items(0).SubItems(2).Text = "Fixed"
                                          If datum = "Known2" Then f.lst_constraints.Items(1).SubItems(2).Text = "Weighted"
                                          f.btn_ok.PerformClick()
                                      End Sub)
            Case "Inner"
                WhenShown(Of Inner)(Sub(f)
                                        f.chBox_scale.Checked = scale
                                        f.btn_ok.PerformClick()
                                    End Sub)
            Case "Partial"
                WhenShown(Of PartialInner)(Sub(f)
                                               f.chBox_scale.Checked = scale
                                               f.lst_stations.Items(0).SubItems(1).Text = "Selected"
                                               f.lst_stations.Items(1).SubItems(1).Text = "Selected"
                                               f.btn_ok.PerformClick()
                                           End Sub)
        End Select
        Dim type = If(datum.StartsWith("Known"), INetistProject.AdjustmentType.Normal,
                      If(datum.StartsWith("Inner"), INetistProject.AdjustmentType.Inner, INetistProject.AdjustmentType.SemiInner))
        Return New LevellingAdjustment(n.Prj, type, False).AdjustmentData
    End Function

    <Theory>
    <InlineData("Known", False)>
    <InlineData("Known2", False)>
    <InlineData("Inner", False)>
    <InlineData("Inner+", False)>
    <InlineData("Partial", False)>
    <InlineData("Partial+", False)>
    <InlineData("Known", True)>
    <InlineData("Known2", True)>
    <InlineData("Inner", True)>
    <InlineData("Inner+", True)>
    <InlineData("Partial", True)>
    <InlineData("Partial+", True)>
    Public Sub ConsistentNetwork_EachDatum_WithAndWithoutGnssModel_ReturnsTheKnownHeights(datum As String, model As Boolean)
        Dim s = If(model, 0.0002, 0.0)
        Dim n = Network(s)
        n.Prj.ProjectOptions.UsedGpsLevellingModel = If(model, NetistOptions.GpsLevellingModelType.ScaleOnly, NetistOptions.GpsLevellingModelType.None)
        Dim before = ResultsWindows()

        Dim d = Adjust(n, datum)

        For i = 0 To 4
            Assert.Equal(Heights(i), d.resxa(i), 5)
        Next
        If model Then Assert.Equal(s, d.resGMODEL1, 9)
        ' The loop noise stays in the residuals of its three observations only.
        Assert.Equal(0.0012, d.resvkapl(0), 6)
        Assert.Equal(0.0, d.resvkapl(2), 6)
        ' The statistical tests ran and the results window opened.
        Assert.Equal(12, d.resTtest.Length)
        Assert.Equal(before + 1, ResultsWindows())
    End Sub

    ' With the scale constraint the covariance meets both constraints: each row of CxFull sums to
    ' zero weighted by the approximate heights, and the height Sds stay small.
    <Fact>
    Public Sub InnerWithScale_CovarianceMeetsBothConstraints()
        Dim n = Network()
        n.Prj.ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.None

        Dim d = Adjust(n, "Inner+")

        Assert.Equal(9, d.resf)
        For i = 0 To 4
            Assert.InRange(d.rescxdgv(i), 0.0, 0.001)
            Assert.Equal(0.0, Enumerable.Range(0, 5).Sum(Function(j) d.CxFull(i, j) * (Heights(j) + Offsets(j))), 9)
        Next
    End Sub

    <Theory>
    <InlineData(NetistOptions.LevellingWeightType.Length)>
    <InlineData(NetistOptions.LevellingWeightType.StandardDeviation)>
    Public Sub Weights_FollowLevellingSdType(sdType As NetistOptions.LevellingWeightType)
        Dim n = Network()
        With n.Prj.ProjectOptions
            .UsedLevellingSdType = sdType
            .LevellingAccuracy = 0.002
            .AprioriVariances.LevellingVariance = 4
            .AprioriVariances.GpsLevellingVariance = 2
        End With

        Dim d = Adjust(n, "Inner")

        ' Spirit line A→C, 1.2 (km or m): σ² = accuracy²·length or sd², times its a-priori variance.
        Dim sigma2 = If(sdType = NetistOptions.LevellingWeightType.Length, 0.002 ^ 2 * 1.2, 1.2 ^ 2) * 4
        Assert.Equal(1 / sigma2, d.resp(0, 0), 6)
        ' GNSS: dh sd and dN sd in quadrature, times its a-priori variance.
        Assert.Equal(1 / ((0.01 ^ 2 + 0.01 ^ 2) * 2), d.resp(8, 8), 6)
    End Sub

    <Fact>
    Public Sub Blunder_FailsItsTTest()
        Dim d = Adjust(Network(blunder:=0.1), "Known")

        Assert.Equal(1, d.resTtest(2))
        Dim worst = Enumerable.Range(0, d.respar).OrderByDescending(Function(i) Math.Abs(d.resExor(i))).First()
        Assert.Equal(2, worst)
        Assert.False(d.resFtest)
    End Sub

    <Fact>
    Public Sub PartialInner_NoStationPicked_AsksAgain_AndCancelAdjustsNothing()
        Dim n = Network()
        Dim before = ResultsWindows()
        Dim message As String = Nothing
        WhenShown(Of PartialInner)(Sub(f)
                                       WhenShown(Of Form)(Sub(box)
                                                              message = box.Text
                                                              box.Close()
                                                              f.btn_cancel.PerformClick()
                                                          End Sub, "MessageBoxForm")
                                       f.btn_ok.PerformClick()
                                   End Sub)

        Dim d = New LevellingAdjustment(n.Prj, INetistProject.AdjustmentType.SemiInner, False).AdjustmentData

        Assert.Equal("Notice", message)
        Assert.Null(d.resxa)
        Assert.Equal(before, ResultsWindows())
    End Sub

    ' The lower triangle after the title line of an exported matrix: three values a line, each line
    ' led by the row and column of its first value.
    Private Shared Iterator Function LowerTriangle(lines As String(), title As String) As IEnumerable(Of (Row As Integer, Col As Integer, Value As Double))
        For Each l In lines.SkipWhile(Function(x) Not x.Contains(title)).Skip(3).Where(Function(x) x.Trim() <> "")
            Dim row = Integer.Parse(l.Substring(0, 10)) - 1, col = Integer.Parse(l.Substring(10, 10)) - 1
            For Each v In l.Substring(20).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                Yield (row, col, Double.Parse(v))
                col += 1
            Next
        Next
    End Function

    <Theory>
    <InlineData(NetistOptions.GpsLevellingModelType.None)>
    <InlineData(NetistOptions.GpsLevellingModelType.ScaleOnly)>
    <InlineData(NetistOptions.GpsLevellingModelType.TiltsAndScale)>
    Public Sub ExportedNormalEquations_MatchThoseSolved(model As NetistOptions.GpsLevellingModelType)
        Dim n = Network()
        n.Prj.ProjectOptions.UsedGpsLevellingModel = model
        Dim solved = Adjust(n, "Inner")
        Dim file = Path.Combine(dirs.Last(), "neq.txt")
        ' As the ribbon's Export NEQs > Export Text does.
        Dim exp As New NQLevellingExporter(n.Prj)
        If exp.checkingDB Then exp.AdjustPhase1()
        exp.ExportNqsText(file)

        ' To a millionth of the largest value.
        Dim uMax = solved.resu.Max(Function(x) Math.Abs(x)), nMax = solved.resN.Cast(Of Double).Max(Function(x) Math.Abs(x))
        Dim lines = IO.File.ReadAllLines(file)
        Dim u = lines.SkipWhile(Function(l) Not l.Contains("U Matrix")).Skip(3).Take(5).ToList()
        For i = 0 To 4
            Assert.InRange(Double.Parse(u(i).Substring(10)) - solved.resu(i), -0.000001 * uMax, 0.000001 * uMax)
        Next
        Dim nEntries = LowerTriangle(lines, "Lower N Matrix").ToList()
        Assert.Equal(15, nEntries.Count)
        For Each e In nEntries
            Assert.InRange(e.Value - solved.resN(e.Row, e.Col), -0.000001 * nMax, 0.000001 * nMax)
        Next
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub CovarianceExport_WritesCxFull_ScaledAsItsHeaderSays(aposteriori As Boolean)
        Dim n = Network()
        n.Prj.ProjectOptions.AdjustmentOptions.UseAposteriori = aposteriori
        Dim d = Adjust(n, "Known")
        Dim file = Path.Combine(dirs.Last(), "cx.txt")
        ' Export > Coord. Covariance Matrix > Text of the results window, past its file dialog.
        Dim results = Application.OpenForms.OfType(Of AdjustmentResults)().Last()
        GetType(AdjustmentResults).GetMethod("ExportTextCxDodos", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(results, {file})

        Dim lines = IO.File.ReadAllLines(file)
        Assert.Equal("Multiplied with aposteriori= " & aposteriori, lines(2))
        Dim factor = If(aposteriori, 1, 1 / d.resskap22)
        Dim entries = LowerTriangle(lines, "Lower Cx Matrix").ToList()
        Assert.Equal(15, entries.Count)
        For Each e In entries
            Assert.Equal(d.CxFull(e.Row, e.Col) * factor, e.Value, 12)
        Next
    End Sub

    ' Six stations, every pair levelled k times by spirit levelling (with the σ given) and by GNSS
    ' (with twice the σ given), so the GNSS/spirit variance ratio is 4.
    Private Function NoisyNetwork(k As Integer) As Net
        Dim n = NewProject()
        For i = 0 To 5
            AddStation(n, "S" & i, i = 0, 100 + i)
        Next
        Dim rnd As New Random(12)
        Dim gauss = Function() Math.Sqrt(-2 * Math.Log(1 - rnd.NextDouble())) * Math.Cos(2 * Math.PI * rnd.NextDouble())
        For rep = 1 To k
            For a = 0 To 5
                For b = a + 1 To 5
                    Spirit(n, a, b, b - a + 0.01 * gauss(), 1.0)
                    Gnss(n, a, b, b - a + 2 * 0.01 * Math.Sqrt(2) * gauss())
                Next
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub VarianceComponentEstimation_RecoversAKnownVarianceRatio_AndSaveKeepsIt()
        Dim n = NoisyNetwork(20)
        n.Prj.ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.None
        WhenShown(Of VcEResults)(Sub(f) f.btn_ok.PerformClick())

        n.Prj.VarianceComponentEstimation()

        With n.Prj.ProjectOptions.AprioriVariances
            Assert.InRange(.GpsLevellingVariance / .LevellingVariance, 3.2, 4.8)
            Assert.InRange(.LevellingVariance, 0.85, 1.15)
            ' No trigonometric levelling: Save puts its a-priori value back.
            Assert.Equal(1.0, .TrigonometricVariance)
        End With
    End Sub

    <Fact>
    Public Sub VarianceComponentEstimation_WithGnssModel_CancelRestoresTheVariances()
        Dim n = NoisyNetwork(2)
        Dim estimated As Double
        WhenShown(Of VcEResults)(Sub(f)
                                     estimated = n.Prj.ProjectOptions.AprioriVariances.GpsLevellingVariance
                                     f.btn_cancel.PerformClick()
                                 End Sub)

        n.Prj.VarianceComponentEstimation()

        Assert.InRange(estimated, 2.0, 8.0)
        Assert.Equal(1.0, n.Prj.ProjectOptions.AprioriVariances.LevellingVariance)
        Assert.Equal(1.0, n.Prj.ProjectOptions.AprioriVariances.GpsLevellingVariance)
    End Sub

End Class
