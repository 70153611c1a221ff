' Rebuilds the single chart control Chart1 from scratch for whichever tab of tbc_graphs is
' selected, drawing adjusted survey results held in _dataD. Each branch clears the chart, adds one
' chart area with axis titles, adds one or two series and fills them with labelled points before
' sorting them. Station charts walk the first resunk entries of the station arrays, while
' observation charts walk the respar observations in consecutive index bands. The bands are
' bounded by respar1, respartri and respargps and labelled SpL, TrL and GpsL. Chart1, tbc_graphs
' and _dataD are shared form state, so _dataD must already hold results whose arrays match these
' counts.
Imports System.Windows.Forms.DataVisualization.Charting
Partial Friend Class AdjustmentResults
    Inherits System.Windows.Forms.Form

#Region " Regions "

#Region " Definitions "
#End Region

#Region " Methods "
    ''' <summary>
    ''' Tab index picks the chart: 0 adjusted heights, 1 stacked height Sd, 2 stacked height Sd as a
    ''' share, 3 adjusted observation Sd, 4 residual Sd, 5 redundancy against Sd, 6 scaled Sd of the
    ''' first band; any other index leaves the chart as it was.
    ''' </summary>
    Private Sub GraphsDraw()

        ' Loop counters reused by every branch; i is also the index of the point just added in
        ' each fill loop.
        Dim i, j As Integer

        'Adjusted Heights
        If tbc_graphs.SelectedIndex = 0 Then
            ' Everything is cleared first so that ChartAreas(0), Series(0) and Legends(0) below
            ' refer to objects created by this branch, not to ones left by a previously drawn tab.
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()

            Chart1.ChartAreas.Add("Ch1")

            Chart1.ChartAreas(0).AxisX.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Stations"

            Chart1.ChartAreas(0).AxisY.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisY.Title = "Adjusted Heights"

            Chart1.Series.Clear()
            Chart1.Legends.Clear()

            Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

            Chart1.Titles.Add("")

            Chart1.Series.Add("Adjusted Heights")
            Chart1.Series(0).ChartArea = "Ch1"
            Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.Area

            Chart1.Legends.Add("Adjusted Heights")

            ' An interval of 1 puts every point's axis label on the axis instead of letting the
            ' chart skip labels when stations are dense.
            Chart1.ChartAreas(0).AxisX.Interval = 1
            Chart1.Legends(0).Docking = DataVisualization.Charting.Docking.Bottom

            With Chart1.Series(0)

                ' Points(i) is the point just added only because the series starts empty; with
                ' resunk = 0 the series stays empty and nothing is labelled.
                For i = 0 To _dataD.resunk - 1
                    .Points.Add(_dataD.resxa(i))
                    .Points(i).AxisLabel = _dataD.respoints(i).ToString

                Next i
            End With

            ' Sorting by Y reorders the points by adjusted height, and each point keeps its
            ' station label, so e.g. heights 12.3 and 10.1 put the 10.1 station first.
            Chart1.Series("Adjusted Heights").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y")


            'Height Sd
        ElseIf tbc_graphs.SelectedIndex = 1 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()

            Chart1.ChartAreas.Add("Ch2")

            Chart1.ChartAreas(0).AxisX.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Stations"

            Chart1.ChartAreas(0).AxisY.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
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

            ' Legends(1) belongs to the Datum Sd series and Legends(0) to Data Sd; both are docked
            ' below the plot.
            Chart1.Legends(1).Docking = DataVisualization.Charting.Docking.Bottom
            Chart1.Legends(0).Docking = DataVisualization.Charting.Docking.Bottom
            Chart1.ChartAreas(0).AxisX.Interval = 1

            'Sum
            Dim totstd(_dataD.resunk - 1) As Double

            ' Per-station total of the two Sd parts, e.g. resCxc 0.003 plus resCxobs 0.002 gives
            ' 0.005; it is stored as each point's second Y value so the later sort can order
            ' stations by total.
            For j = 0 To _dataD.resunk - 1
                totstd(j) = _dataD.resCxc(j) + _dataD.resCxobs(j)
            Next

            ' Two Y values per point: Y is the series' own Sd part, which is what gets stacked,
            ' and Y2 carries the station total.
            Chart1.Series(0).YValuesPerPoint = 2
            Chart1.Series(1).YValuesPerPoint = 2

            With Chart1.Series(0)

                For i = 0 To _dataD.resunk - 1
                    ' Data Sd points take the observation part as Y and the total as Y2.
                    .Points.AddY(_dataD.resCxobs(i), totstd(i))
                    .Points(i).AxisLabel = _dataD.respoints(i).ToString

                Next i
            End With

            With Chart1.Series(1)

                For i = 0 To _dataD.resunk - 1
                    ' Datum Sd points take the datum part as Y with the same total as Y2, so both
                    ' series carry matching totals per station.
                    .Points.Add(_dataD.resCxc(i), totstd(i))
                    .Points(i).AxisLabel = _dataD.respoints(i).ToString

                Next i

            End With
            ' Points that share an axis label are merged with a sum within each series, so a
            ' station label that appears more than once becomes a single stacked bar.
            Chart1.DataManipulator.GroupByAxisLabel("SUM", "Data Sd, Datum Sd")
            ' Both listed series are sorted ascending on Y2, the station total, so the stacked
            ' bars run from the smallest to the largest total Sd.
            Chart1.DataManipulator.Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y2", "Data Sd, Datum Sd")

            'Height Sd %
        ElseIf tbc_graphs.SelectedIndex = 2 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()

            Chart1.ChartAreas.Add("Ch4")

            Chart1.ChartAreas(0).AxisX.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Stations"

            Chart1.ChartAreas(0).AxisY.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisY.Title = "Adjusted Heights Sd (%)"
            Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

            Chart1.Titles.Add("")

            Chart1.Series.Add("Data Sd")
            ' StackedBar100 scales each station's stack to full length, so the two segments show
            ' shares; e.g. parts 0.002 and 0.003 draw as 40% and 60%.
            Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.StackedBar100
            Chart1.Legends.Add("Data Sd")
            Chart1.Series(0).Legend = "Data Sd"

            Chart1.Series.Add("Datum Sd")
            Chart1.Series(1).ChartType = DataVisualization.Charting.SeriesChartType.StackedBar100
            Chart1.Legends.Add("Datum Sd")
            Chart1.Series(1).Legend = "Datum Sd"

            Chart1.Legends(1).Docking = DataVisualization.Charting.Docking.Bottom
            Chart1.Legends(0).Docking = DataVisualization.Charting.Docking.Bottom
            Chart1.ChartAreas(0).AxisX.Interval = 1

            ' Each segment gets a value label as well, since the bar lengths alone show only the
            ' shares.
            Chart1.Series(1).IsValueShownAsLabel = True
            Chart1.Series(0).IsValueShownAsLabel = True

            'Sum
            Dim totstd(_dataD.resunk - 1) As Double

            ' Same per-station total as the absolute chart, again stored as Y2 for sorting.
            For j = 0 To _dataD.resunk - 1
                totstd(j) = _dataD.resCxc(j) + _dataD.resCxobs(j)
            Next

            Chart1.Series(0).YValuesPerPoint = 2
            Chart1.Series(1).YValuesPerPoint = 2

            With Chart1.Series(0)

                For i = 0 To _dataD.resunk - 1
                    ' Points.Add with two numbers sets Y and Y2, matching AddY in the absolute
                    ' chart.
                    .Points.Add(_dataD.resCxobs(i), totstd(i))
                    .Points(i).AxisLabel = _dataD.respoints(i).ToString

                Next i
            End With

            With Chart1.Series(1)

                For i = 0 To _dataD.resunk - 1
                    .Points.Add(_dataD.resCxc(i), totstd(i))
                    .Points(i).AxisLabel = _dataD.respoints(i).ToString

                Next i

            End With
            ' Merging and sorting follow the same steps as the absolute Sd chart, ordering
            ' stations by total Sd.
            Chart1.DataManipulator.GroupByAxisLabel("Sum", "Data Sd, Datum Sd")
            Chart1.DataManipulator.Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y2", "Data Sd, Datum Sd")


            'Observations Sd
        ElseIf tbc_graphs.SelectedIndex = 3 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()

            Chart1.ChartAreas.Add("Ch3")

            Chart1.ChartAreas(0).AxisX.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
            ' From here the x axis lists observations, each labelled by its two endpoints from
            ' ress1 and ress2.
            Chart1.ChartAreas(0).AxisX.Title = "Observations"

            Chart1.ChartAreas(0).AxisY.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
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
            Chart1.Legends(0).Docking = DataVisualization.Charting.Docking.Bottom

            ' The three loops cover consecutive index bands. Points(i) is the point just added
            ' only while each band starts where the previous one ended, i.e. respar = respar1 +
            ' respartri + respargps; e.g. 4, 3 and 2 give indices 0-3, 4-6 and 7-8.
            With Chart1.Series(0)

                'GPS Lines

                For i = 0 To _dataD.respar1 - 1
                    ' First band, 0 to respar1 - 1, tagged SpL.
                    .Points.Add(_dataD.rescyl(i))
                    .Points(i).AxisLabel = _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(SpL)"
                Next

                For i = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                    .Points.Add(_dataD.rescyl(i))
                    ' Second band ends at respar - respargps - 1 and is tagged TrL.
                    .Points(i).AxisLabel = _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(TrL)"
                Next

                For i = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                    .Points.Add(_dataD.rescyl(i))
                    ' Third band starts after respar1 + respartri and runs to the last
                    ' observation, tagged GpsL.
                    .Points(i).AxisLabel = _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(GpsL)"
                Next


            End With

            ' Ascending sort by adjusted Sd; the endpoint labels travel with their points.
            Chart1.Series("Adjusted Sd").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y")
            'Residuals Sd
        ElseIf tbc_graphs.SelectedIndex = 4 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()

            Chart1.ChartAreas.Add("Ch3")

            Chart1.ChartAreas(0).AxisX.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Observations"

            Chart1.ChartAreas(0).AxisY.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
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
            Chart1.Legends(0).Docking = DataVisualization.Charting.Docking.Bottom

            ' Same band layout and labels as the adjusted Sd chart, but the values come from
            ' rescvl.
            With Chart1.Series(0)

                'GPS Lines
                For i = 0 To _dataD.respar1 - 1
                    .Points.Add(_dataD.rescvl(i))
                    .Points(i).AxisLabel = _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(SpL)"
                Next
                'Trilateration

                For i = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                    .Points.Add(_dataD.rescvl(i))
                    .Points(i).AxisLabel = _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(TrL)"
                Next
                'GPS Vectors

                For i = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                    .Points.Add(_dataD.rescvl(i))
                    .Points(i).AxisLabel = _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(GpsL)"
                Next

            End With
            ' Residual bars are ordered from smallest to largest Sd.
            Chart1.Series("Residual Sd").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y")

            'GPS PPM
        ElseIf tbc_graphs.SelectedIndex = 6 Then
            Chart1.ChartAreas.Clear()
            Chart1.Series.Clear()
            Chart1.Legends.Clear()
            Chart1.Titles.Clear()

            Chart1.ChartAreas.Add("Ch3")

            Chart1.ChartAreas(0).AxisX.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisX.Title = "Observations"

            Chart1.ChartAreas(0).AxisY.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
            Chart1.ChartAreas(0).AxisY.Title = "ppm"

            Chart1.Series.Clear()
            Chart1.Legends.Clear()

            Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

            Chart1.Titles.Add("")

            Chart1.Series.Add("Sd")

            Chart1.Series(0).ChartArea = "Ch3"
            Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.Bar

            ' No legend is added for this chart, only the single series.
            Chart1.ChartAreas(0).AxisX.Interval = 1

            With Chart1.Series(0)

                'GPS Lines
                For i = 0 To _dataD.respar1 - 1
                    ' Only the first band is plotted, as rescyl * 1000 / resL; e.g. 0.004 over
                    ' 2000 gives 0.004 * 1000 / 2000 = 0.002. A resL of zero gives an infinite or
                    ' NaN value, because Double division does not raise an error.
                    .Points.Add(_dataD.rescyl(i) * 1000 / _dataD.resL(i))
                    .Points(i).AxisLabel = _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(SpL)"
                Next
            End With
            ' Sorted ascending so the largest scaled values end up last.
            Chart1.Series("Sd").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y")

            'Redundancy ranking
        ElseIf tbc_graphs.SelectedIndex = 5 Then
            ' Splits on more than 30 observations; as the code stands, both branches build the
            ' same chart.
            If _dataD.respar > 30 Then
                Chart1.ChartAreas.Clear()
                Chart1.Series.Clear()
                Chart1.Legends.Clear()
                Chart1.Titles.Clear()

                Chart1.ChartAreas.Add("Ch3")

                Chart1.ChartAreas(0).AxisX.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
                Chart1.ChartAreas(0).AxisX.Title = "Adjusted Observation Sd"

                Chart1.ChartAreas(0).AxisY.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
                Chart1.ChartAreas(0).AxisY.Title = "Redundancy"

                Chart1.Series.Clear()
                Chart1.Legends.Clear()

                Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

                Chart1.Titles.Add("")

                Chart1.Series.Add("Adjusted Sd")

                Chart1.Series(0).ChartArea = "Ch3"
                ' Point chart, so each observation is a single marker rather than a bar.
                Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.Point

                ' Y holds the redundancy and Y2 the adjusted Sd, so one point carries both
                ' numbers.
                Chart1.Series("Adjusted Sd").YValuesPerPoint = 2

                Chart1.ChartAreas(0).AxisX.Interval = 1

                With Chart1.Series(0)

                    'GPS Lines
                    For i = 0 To _dataD.respar1 - 1
                        ' Redundancy is rounded to 2 decimals and Sd to 5; e.g. 0.0031234567
                        ' becomes 0.00312, the same figure that starts the axis label.
                        .Points.Add({Math.Round(_dataD.resRedud(i), 2), Math.Round(_dataD.rescyl(i), 5)})
                        .Points(i).AxisLabel = CStr(Math.Round(_dataD.rescyl(i), 5)) + " " + _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(SpL)"

                    Next

                    'Trilateration
                    For i = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                        .Points.Add({Math.Round(_dataD.resRedud(i), 2), Math.Round(_dataD.rescyl(i), 5)})
                        .Points(i).AxisLabel = CStr(Math.Round(_dataD.rescyl(i), 5)) + " " + _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(TrL)"
                    Next

                    'GPS Vectors
                    For i = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                        .Points.Add({Math.Round(_dataD.resRedud(i), 2), Math.Round(_dataD.rescyl(i), 5)})
                        .Points(i).AxisLabel = CStr(Math.Round(_dataD.rescyl(i), 5)) + " " + _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(GpsL)"
                    Next

                End With

                'Marker size
                Chart1.Series(0).MarkerSize = 10

                'print values
                Chart1.Series(0).IsValueShownAsLabel = True

                ' Sorting on Y2 orders the markers by adjusted Sd, matching the x axis title,
                ' while Y gives the plotted redundancy.
                Chart1.Series("Adjusted Sd").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y2")

            Else 'In case is small network

                ' Small-network path: the same clearing and rebuild steps as above.
                Chart1.ChartAreas.Clear()
                Chart1.Series.Clear()
                Chart1.Legends.Clear()
                Chart1.Titles.Clear()

                Chart1.ChartAreas.Add("Ch3")

                Chart1.ChartAreas(0).AxisX.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
                Chart1.ChartAreas(0).AxisX.Title = "Adjusted Observation Sd"

                Chart1.ChartAreas(0).AxisY.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 14)
                Chart1.ChartAreas(0).AxisY.Title = "Redundancy"

                Chart1.Series.Clear()
                Chart1.Legends.Clear()

                Chart1.ChartAreas(0).Area3DStyle.Enable3D = True

                Chart1.Titles.Add("")

                Chart1.Series.Add("Adjusted Sd")

                Chart1.Series(0).ChartArea = "Ch3"
                Chart1.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.Point

                ' Two Y values again: redundancy as Y and adjusted Sd as Y2.
                Chart1.Series("Adjusted Sd").YValuesPerPoint = 2

                Chart1.ChartAreas(0).AxisX.Interval = 1

                With Chart1.Series(0)

                    'GPS Lines
                    For i = 0 To _dataD.respar1 - 1
                        ' Same band loops as the large-network path, with the same requirement
                        ' that the bands are contiguous.
                        .Points.Add({Math.Round(_dataD.resRedud(i), 2), Math.Round(_dataD.rescyl(i), 5)})
                        .Points(i).AxisLabel = CStr(Math.Round(_dataD.rescyl(i), 5)) + " " + _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(SpL)"

                    Next

                    'Trilateration
                    For i = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                        .Points.Add({Math.Round(_dataD.resRedud(i), 2), Math.Round(_dataD.rescyl(i), 5)})
                        .Points(i).AxisLabel = CStr(Math.Round(_dataD.rescyl(i), 5)) + " " + _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(TrL)"
                    Next

                    'GPS Vectors
                    For i = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                        .Points.Add({Math.Round(_dataD.resRedud(i), 2), Math.Round(_dataD.rescyl(i), 5)})
                        .Points(i).AxisLabel = CStr(Math.Round(_dataD.rescyl(i), 5)) + " " + _dataD.ress1(i).ToString + "-" + _dataD.ress2(i).ToString + "(GpsL)"
                    Next

                End With

                'Marker size
                Chart1.Series(0).MarkerSize = 10

                'print values
                Chart1.Series(0).IsValueShownAsLabel = True

                ' Final ordering by adjusted Sd, the same as in the large-network path.
                Chart1.Series("Adjusted Sd").Sort(DataVisualization.Charting.PointSortOrder.Ascending, "Y2")

            End If

        End If

    End Sub

#End Region

#End Region


End Class
