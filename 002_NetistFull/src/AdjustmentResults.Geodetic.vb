' Builds the adjustment results window for a project and redraws its single statistics chart from
' the adjustment's result arrays. The constructor stores the adjustment process and project first,
' because the observation tabs, summary, station list and ellipse import all read from them. It
' then sets up the tab headers and attaches the event handlers. The graph handler reads counts and
' arrays from _dataD. Each time a graph tab is selected, it clears Chart1 completely and rebuilds
' it, so no chart state carries over from one selection to the next.
Imports System.ComponentModel
Imports System.Windows.Forms.DataVisualization.Charting

Partial Friend Class AdjustmentResults
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets up the form in a fixed order: it stores the process and project, adds tabs, fills the
    ''' content, trims tabs, creates the header brush, and finally wires the handlers and picks the
    ''' initial noise view.
    ''' </summary>
    Public Sub New(ByVal geoProcess As Adjustment.AdjustmentProcess, ByVal prj As GeoProject)
        InitializeComponent()
        _geoProc = geoProcess
        _prj = prj
        Text = String.Format("{0} - Adjustment Results", _prj.ProjectName)
        Dim firstTab As TabPage
        ' Adds one tab per observation type present in the adjustment, in the same order on both
        ' tab controls. The Tag keeps the type so a tab can be mapped back to it. If no types are
        ' present, no tabs are added here.
        For Each obsType As Adjustment.Observation.Type In _geoProc.ProcessData.Observations.ContainedTypes.Keys
            Dim description As String = CStr(Adjustment.Observation.GetObsTypeDescription(obsType))
            tbc_obsAdj.TabPages.Add(New TabPage(description) With {.Tag = obsType})
            tbc_obsStats.TabPages.Add(New TabPage(description) With {.Tag = obsType})
        Next
        ExtensionMethods.DoubleBuffered(lv_obsAdj, True)
        ExtensionMethods.DoubleBuffered(lv_obsStats, True)
        ExtensionMethods.DoubleBuffered(lv_stations, True)
        ExtensionMethods.DoubleBuffered(tbc_results, True)
        ExtensionMethods.DoubleBuffered(tbc_obsAdj, True)
        ' These run only after _geoProc and _prj are assigned above, since the summary, station
        ' list and ellipses all come from the stored process and project.
        ShowSummary()
        ShowStations()
        ImportEllipsesInNetview()
        ' Removes the graphs page from the results tab control, so the chart handler below fires
        ' only if that page is shown again elsewhere.
        tbc_results.TabPages.Remove(tbp_results_graphs)
        ' Tab index 0 must exist at this point. Its header rectangle sizes the horizontal
        ' white-to-grey gradient brush, so the brush is created before the tab is removed and
        ' disposed.
        firstTab = tbc_obsAdj.TabPages(0)
        customTabBrush = New Drawing2D.LinearGradientBrush(tbc_obsAdj.GetTabRect(0), Drawing.Color.White, Drawing.Color.LightGray, 0F)
        tbc_obsAdj.TabPages.Remove(firstTab)
        firstTab.Dispose()
        ' The handlers are attached only now, so the tab additions and the removal above do not
        ' trigger them during construction.
        AddHandler tbc_results.SelectedIndexChanged, AddressOf g_tbc_results_SelectedIndexChanged
        AddHandler tbc_ellipses.SelectedIndexChanged, AddressOf EllipsesTab_SelectedIndexChanged
        AddHandler tbc_obsAdj.SelectedIndexChanged, AddressOf ObservationTab_SelectedIndexChanged
        AddHandler tbc_obsStats.SelectedIndexChanged, AddressOf ObservationTab_SelectedIndexChanged
        ' The data, datum and full noise menu items all share one click handler.
        AddHandler tsmi_dataNoise.Click, AddressOf tsmi_stationNoise_Click
        AddHandler tsmi_datumNoise.Click, AddressOf tsmi_stationNoise_Click
        AddHandler tsmi_fullNoise.Click, AddressOf tsmi_stationNoise_Click
        ' Raises the Click event, so the shared handler runs once with full noise as the starting
        ' view.
        tsmi_fullNoise.PerformClick()
        ' The station accuracy button is disabled last, after the simulated click has already run.
        tsbtn_stationAcc.Enabled = False
    End Sub

#Region "Graphs"
    ''' <summary>
    ''' Rebuilds Chart1 for the selected graph tab. Indices 0 to 2 plot per-station values over
    ''' _dataD.resunk stations. Indices 3 to 6 plot per-observation values. An index outside 0 to 6
    ''' leaves the chart unchanged.
    ''' </summary>
    Private Sub tbc_gr_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbc_graphs.SelectedIndexChanged
        ' Every branch first clears areas, series, legends and titles, because series and legends
        ' from the previous graph would otherwise remain.
        If tbc_graphs.SelectedIndex = 0 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()
            Chart1.ChartAreas.Add("Ch1")
            Chart1.ChartAreas(0).AxisX.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Stations"
            Chart1.ChartAreas(0).AxisY.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisY.Title = "Adjusted Heights"

            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

            Chart1.Titles.Add("")
            Chart1.Series.Add("Adjusted Heights")
            Chart1.Series(0).ChartArea = "Ch1"
            Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.Area
            Chart1.Legends.Add("Adjusted Heights")
            Chart1.ChartAreas(0).AxisX.Interval = 1
            Chart1.Legends(0).Docking = Docking.Bottom
            Dim s As Series = Chart1.Series(0)
            ' Adds one point per station with the adjusted value resxa(k), labelled with the
            ' station name respoints(k). Point k matches array index k because the series starts
            ' empty.
            For k = 0 To _dataD.resunk - 1
                s.Points.Add(_dataD.resxa(k))
                s.Points(k).AxisLabel = _dataD.respoints(k).ToString
            Next k

            ' Sorting moves each label along with its point, so stations appear in ascending order
            ' of their adjusted value.
            Chart1.Series("Adjusted Heights").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y")
        End If
        If tbc_graphs.SelectedIndex = 1 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()
            Chart1.ChartAreas.Add("Ch2")
            Chart1.ChartAreas(0).AxisX.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Stations"
            Chart1.ChartAreas(0).AxisY.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisY.Title = "Adjusted Heights Sd"

            Chart1.ChartAreas(0).Area3DStyle.Enable3D = True
            Chart1.Series.Add("Data Sd")
            Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.StackedBar
            Chart1.Legends.Add("Data Sd")
            Chart1.Series(0).Legend = "Data Sd"
            Chart1.Series.Add("Datum Sd")
            Chart1.Series(1).ChartType = DataVisualization.Charting.SeriesChartType.StackedBar
            Chart1.Legends.Add("Datum Sd")
            Chart1.Series(1).Legend = "Datum Sd"

            Chart1.Legends(1).Docking = Docking.Bottom
            Chart1.Legends(0).Docking = Docking.Bottom

            Chart1.ChartAreas(0).AxisX.Interval = 1
            ' Holds each station's total, resCxc(k) + resCxobs(k). It is stored as the second Y
            ' value of both series so that both can be sorted by the same key.
            Dim tot(0 To _dataD.resunk - 1) As Double

            For k = 0 To _dataD.resunk - 1
                tot(k) = _dataD.resCxc(k) + _dataD.resCxobs(k)
            Next k

            ' Two Y values per point: Y1 is the drawn part and Y2 is the shared total used for
            ' sorting.
            Chart1.Series(0).YValuesPerPoint = 2
            Chart1.Series(1).YValuesPerPoint = 2

            Dim s1 As Series = Chart1.Series(0)

            For k = 0 To _dataD.resunk - 1
                ' Y1 is the data part and Y2 is the total. For example, resCxobs 0.003 and resCxc
                ' 0.001 give a Data bar of 0.003 with a Datum bar of 0.001 stacked on it, reaching
                ' 0.004.
                s1.Points.AddY(_dataD.resCxobs(k), tot(k))

                s1.Points(k).AxisLabel = _dataD.respoints(k).ToString
            Next k

            Dim s2 As Series = Chart1.Series(1)
            For k = 0 To _dataD.resunk - 1
                ' Points.Add with two values adds two Y values here, the same as AddY above.
                s2.Points.Add(_dataD.resCxc(k), tot(k))

                s2.Points(k).AxisLabel = _dataD.respoints(k).ToString
            Next k
            ' Merges points that share an axis label by summing them, so a station name that
            ' appears twice yields one stacked bar.
            Chart1.DataManipulator.GroupByAxisLabel("SUM", "Data Sd, Datum Sd")
            ' Both series are sorted by the same Y2 total, which keeps their points aligned per
            ' station, ordered by total.
            Chart1.DataManipulator.Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y2", "Data Sd, Datum Sd")
        End If

        If tbc_graphs.SelectedIndex = 2 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()
            Chart1.ChartAreas.Add("Ch4")
            Chart1.ChartAreas(0).AxisX.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Stations"
            Chart1.ChartAreas(0).AxisY.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisY.Title = "Adjusted Heights Sd (%)"
            Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

            Chart1.Titles.Add("")
            Chart1.Series.Add("Data Sd")
            ' StackedBar100 scales each station's bar to 100 percent. With the 0.003 and 0.001
            ' example, the Data part shows 75 percent and the Datum part 25 percent.
            Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.StackedBar100
            Chart1.Legends.Add("Data Sd")
            Chart1.Series(0).Legend = "Data Sd"
            Chart1.Series.Add("Datum Sd")
            Chart1.Series(1).ChartType = DataVisualization.Charting.SeriesChartType.StackedBar100
            Chart1.Legends.Add("Datum Sd")
            Chart1.Series(1).Legend = "Datum Sd"
            Chart1.Legends(1).Docking = Docking.Bottom
            Chart1.Legends(0).Docking = Docking.Bottom

            Chart1.ChartAreas(0).AxisX.Interval = 1
            Chart1.Series(1).IsValueShownAsLabel = True
            Chart1.Series(0).IsValueShownAsLabel = True
            Dim tot(0 To _dataD.resunk - 1) As Double
            For k = 0 To _dataD.resunk - 1
                tot(k) = _dataD.resCxc(k) + _dataD.resCxobs(k)
            Next k
            Chart1.Series(0).YValuesPerPoint = 2
            Chart1.Series(1).YValuesPerPoint = 2

            Dim s1 As Series = Chart1.Series(0)

            For k = 0 To _dataD.resunk - 1
                s1.Points.Add(_dataD.resCxobs(k), tot(k))

                s1.Points(k).AxisLabel = _dataD.respoints(k).ToString
            Next k

            Dim s2 As Series = Chart1.Series(1)
            For k = 0 To _dataD.resunk - 1
                s2.Points.Add(_dataD.resCxc(k), tot(k))

                s2.Points(k).AxisLabel = _dataD.respoints(k).ToString
            Next k
            Chart1.DataManipulator.GroupByAxisLabel("Sum", "Data Sd, Datum Sd")
            Chart1.DataManipulator.Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y2", "Data Sd, Datum Sd")
        End If


        If tbc_graphs.SelectedIndex = 3 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()
            Chart1.ChartAreas.Add("Ch3")
            Chart1.ChartAreas(0).AxisX.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Observations"
            Chart1.ChartAreas(0).AxisY.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisY.Title = "Adjusted Sd"

            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

            Chart1.Titles.Add("")
            Chart1.Series.Add("Adjusted Sd")
            Chart1.Series(0).ChartArea = "Ch3"
            Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.Bar
            Chart1.Legends.Add("Adjusted Sd")
            Chart1.ChartAreas(0).AxisX.Interval = 1
            Chart1.Legends(0).Docking = Docking.Bottom
            Dim s As Series = Chart1.Series(0)
            ' The observations fall into three index ranges of the same arrays. The first respar1
            ' entries are labelled SpL, the entries up to respar - respargps are labelled TrL, and
            ' the rest are labelled GpsL.
            For k = 0 To _dataD.respar1 - 1
                s.Points.Add(_dataD.rescyl(k))
                s.Points(k).AxisLabel = _dataD.ress1(k).ToString + "-" + _dataD.ress2(k).ToString + "(SpL)"
            Next k
            ' The TrL range ends just before the GpsL range starts when respar1 + respartri equals
            ' respar - respargps. For example, respar1 = 4, respartri = 3, respargps = 2 and
            ' respar = 9 give ranges 0-3, 4-6 and 7-8.
            For k = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                s.Points.Add(_dataD.rescyl(k))
                ' Indexing s.Points(k) relies on the ranges being contiguous from zero, so that
                ' point number k is array entry k.
                s.Points(k).AxisLabel = _dataD.ress1(k).ToString + "-" + _dataD.ress2(k).ToString + "(TrL)"
            Next
            ' Each label joins the two station names from ress1 and ress2 with a dash and adds the
            ' range suffix, for example "A-B(GpsL)".
            For k = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                s.Points.Add(_dataD.rescyl(k))
                s.Points(k).AxisLabel = _dataD.ress1(k).ToString + "-" + _dataD.ress2(k).ToString + "(GpsL)"
            Next k
            Chart1.Series("Adjusted Sd").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y")
        End If

        If tbc_graphs.SelectedIndex = 4 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()
            Chart1.ChartAreas.Add("Ch3")
            Chart1.ChartAreas(0).AxisX.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Observations"
            Chart1.ChartAreas(0).AxisY.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisY.Title = "Residual Sd"

            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

            Chart1.Titles.Add("")
            Chart1.Series.Add("Residual Sd")
            Chart1.Series(0).ChartArea = "Ch3"
            Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.Bar
            Chart1.Legends.Add("Residual Sd")
            Chart1.ChartAreas(0).AxisX.Interval = 1
            Chart1.Legends(0).Docking = Docking.Bottom
            Dim s As Series = Chart1.Series(0)
            For k = 0 To _dataD.respar1 - 1
                ' This branch repeats the observation layout of index 3, but plots the residual
                ' values rescvl instead of rescyl.
                s.Points.Add(_dataD.rescvl(k))
                s.Points(k).AxisLabel = _dataD.ress1(k).ToString + "-" + _dataD.ress2(k).ToString + "(SpL)"
            Next k
            For k = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                s.Points.Add(_dataD.rescvl(k))
                s.Points(k).AxisLabel = _dataD.ress1(k).ToString + "-" + _dataD.ress2(k).ToString + "(TrL)"
            Next
            For k = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                s.Points.Add(_dataD.rescvl(k))
                s.Points(k).AxisLabel = _dataD.ress1(k).ToString + "-" + _dataD.ress2(k).ToString + "(GpsL)"
            Next k
            Chart1.Series("Residual Sd").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y")
        End If

        ' Only the first respar1 observations are plotted here, and no legend is added, since
        ' legends were cleared above.
        If tbc_graphs.SelectedIndex = 6 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()
            Chart1.ChartAreas.Add("Ch3")
            Chart1.ChartAreas(0).AxisX.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Observations"
            Chart1.ChartAreas(0).AxisY.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisY.Title = "ppm"

            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

            Chart1.Titles.Add("")
            Chart1.Series.Add("Adjusted Sd")
            Chart1.Series(0).ChartArea = "Ch3"
            Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.Bar
            Chart1.ChartAreas(0).AxisX.Interval = 1

            Dim s As Series = Chart1.Series(0)
            For k = 0 To _dataD.respar1 - 1
                ' Plots 1000 times the ratio of rescyl to resL. For example, 0.003 over 1.5 gives
                ' 2. Because this is Double arithmetic, a zero resL produces an infinite value
                ' rather than an exception.
                s.Points.Add(1000 * _dataD.rescyl(k) / _dataD.resL(k))
                s.Points(k).AxisLabel = _dataD.ress1(k).ToString + "-" + _dataD.ress2(k).ToString + "(SpL)"
            Next k
            Chart1.Series("Adjusted Sd").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y")
        End If

        ' Point chart in which Y1 is the redundancy and Y2 is the adjusted value. The axis titles
        ' describe the category axis ordered by that value, with redundancy on the value axis.
        If tbc_graphs.SelectedIndex = 5 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()
            Chart1.ChartAreas.Add("Ch3")
            Chart1.ChartAreas(0).AxisX.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Adjusted Observation Sd"
            Chart1.ChartAreas(0).AxisY.TitleFont = New Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisY.Title = "Redundancy"

            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

            Chart1.Titles.Add("")
            Chart1.Series.Add("Adjusted Sd")
            Chart1.Series(0).ChartArea = "Ch3"
            Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.Point
            Chart1.Series("Adjusted Sd").YValuesPerPoint = 2
            Chart1.ChartAreas(0).AxisX.Interval = 1

            Dim s As Series = Chart1.Series(0)
            For k = 0 To _dataD.respar1 - 1
                ' Redundancy is rounded to 2 decimals and the adjusted value to 5. The label
                ' repeats the rounded value in front of the station pair, for example "0.00312
                ' A-B(SpL)".
                s.Points.Add(Math.Round(_dataD.resRedud(k), 2), Math.Round(_dataD.rescyl(k), 5))
                s.Points(k).AxisLabel = Math.Round(_dataD.rescyl(k), 5) & " " & _dataD.ress1(k).ToString + "-" + _dataD.ress2(k).ToString + "(SpL)"
            Next k
            For k = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                s.Points.Add(Math.Round(_dataD.resRedud(k), 2), Math.Round(_dataD.rescyl(k), 5))
                s.Points(k).AxisLabel = Math.Round(_dataD.rescyl(k), 5) & " " & _dataD.ress1(k).ToString + "-" + _dataD.ress2(k).ToString + "(TrL)"
            Next
            For k = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                s.Points.Add(Math.Round(_dataD.resRedud(k), 2), Math.Round(_dataD.rescyl(k), 5))
                s.Points(k).AxisLabel = Math.Round(_dataD.rescyl(k), 5) & " " & _dataD.ress1(k).ToString + "-" + _dataD.ress2(k).ToString + "(GpsL)"
            Next k
            ' Large markers with value labels make each redundancy readable without gridlines.
            Chart1.Series(0).MarkerSize = 10
            Chart1.Series(0).IsValueShownAsLabel = True
            ' Sorting on Y2 orders the points along the category axis by their adjusted value,
            ' matching the axis title, while each point's height still shows its redundancy.
            Chart1.Series("Adjusted Sd").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y2")
        End If

    End Sub

#End Region
End Class
