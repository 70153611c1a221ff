' Displays the results of a levelling adjustment: it fills the observation-statistics and station
' list views, keeps toolbar buttons in step with the selected results tab, and adds the graph tab
' pages. Every value shown is read from the result arrays in _dataD and the options in
' _prj.ProjectOptions, then rounded or formatted with mF. The observation list is rebuilt from
' scratch on each tab change, and the tab's Tag picks the slice of the shared arrays to show.
' ResStations builds the station list, and tsmi_stationNoise_Cl later replaces it with a view that
' shows a single noise component.
Imports System.Windows.Forms.DataVisualization.Charting

Partial Class AdjustmentResults
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds lv_obsStats for the observation group whose tab is selected, using the tab's Tag (1
    ''' to 4) to pick which rows of the result arrays to show. Clear removes both items and columns,
    ''' so each branch adds its own headers before filling rows. A Tag outside 1 to 4 leaves the
    ''' list empty.
    ''' </summary>
    Private Sub d_ObsStatSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        lv_obsStats.Clear()
        lv_obsStats.BeginUpdate()
        ' Tag 1 covers result rows 0 to respar1 - 1. In this block the list index equals the array
        ' index, so Items(row) is used directly. The column order is From, To, Observation, a
        ' priori Sd, Residual, residual Sd, Redundancy, External Normalized Error, and the
        ' colouring calls below rely on indices 6 and 7 matching it.
        If tbc_obsStats.SelectedTab.Tag = 1 Then
            lv_obsStats.Columns.Add("From")
            lv_obsStats.Columns.Add("To")
            lv_obsStats.Columns.Add("Observation (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Residual (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Redundancy")
            lv_obsStats.Columns.Add("External Normalized Error")
            For row = 0 To _dataD.respar1 - 1
                lv_obsStats.Items.Add(_dataD.ress1(row).ToString)
                lv_obsStats.Items(row).SubItems.Add(_dataD.ress2(row).ToString)
                lv_obsStats.Items(row).SubItems.Add(Math.Round(_dataD.resy(row), 4))
                ' The a priori Sd depends on the weighting mode. Under Length weights it is
                ' sqrt(resL × variance factor), with an extra LevellingAccuracy² factor when
                ' MultiplyAccFalse is not set; for example, resL = 2, accuracy 0.003 and variance
                ' 1 give sqrt(0.000018) ≈ 0.0042. Under StandardDeviation weights, resL is scaled
                ' by the square root of the variance factor instead.
                If _prj.ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length Then
                    If _dataD.MultiplyAccFalse Then
                        If _dataD.MultiplyAccFalse = True Then
                            lv_obsStats.Items(row).SubItems.Add(Math.Round((Math.Sqrt(_dataD.resL(row) * _prj.ProjectOptions.AprioriVariances.LevellingVariance)), 4))
                        Else
                            lv_obsStats.Items(row).SubItems.Add(Math.Round((Math.Sqrt((_dataD.resL(row) * (_prj.ProjectOptions.LevellingAccuracy ^ 2) * _prj.ProjectOptions.AprioriVariances.LevellingVariance))), 4))
                        End If
                    Else
                        lv_obsStats.Items(row).SubItems.Add(Math.Round((Math.Sqrt((_dataD.resL(row) * (_prj.ProjectOptions.LevellingAccuracy ^ 2) * _prj.ProjectOptions.AprioriVariances.LevellingVariance))), 4))
                    End If
                ElseIf _prj.ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.StandardDeviation Then
                    lv_obsStats.Items(row).SubItems.Add(((_dataD.resL(row) * Math.Sqrt(_prj.ProjectOptions.AprioriVariances.LevellingVariance)).ToString("0.0000")))
                End If
                lv_obsStats.Items(row).SubItems.Add(Math.Round(_dataD.resvkapl(row), 4).ToString)
                lv_obsStats.Items(row).SubItems.Add(_dataD.rescvl(row).ToString(mF))
                lv_obsStats.Items(row).SubItems.Add(Math.Round(_dataD.resRedud(row), 2).ToString)
                ' Column 6 is coloured from the unrounded redundancy, not from the two-decimal
                ' text shown in the cell.
                RedudancyColoring(lv_obsStats.Items(row), 6, _dataD.resRedud(row))
                lv_obsStats.Items(row).SubItems.Add(_dataD.resExor(row).ToString(mF))
                ' The outlier colour goes on the External Normalized Error cell (index 7), but it
                ' is driven by resTtest rather than by the displayed resExor value.
                OutlierColoring(lv_obsStats.Items(row).SubItems(7), _dataD.resTtest(row))
            Next
        ElseIf tbc_obsStats.SelectedTab.Tag = 2 Then
            Dim startpos As Integer
            lv_obsStats.Columns.Add("From")
            lv_obsStats.Columns.Add("To")
            lv_obsStats.Columns.Add("Observation (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Residual (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Redundancy")
            lv_obsStats.Columns.Add("External Normalized Error")
            startpos = _dataD.respar1
            For row = startpos To _dataD.respar - _dataD.respargps - 1
                lv_obsStats.Items.Add(_dataD.ress1(row).ToString)
                lv_obsStats.Items(row - _dataD.respar1).SubItems.Add(_dataD.ress2(row).ToString)
                lv_obsStats.Items(row - _dataD.respar1).SubItems.Add(Math.Round(_dataD.resy(row), 4))
                ' Here resstdtri is treated as a variance: the a priori Sd is the square root of
                ' its product with the trigonometric variance factor.
                lv_obsStats.Items(row - _dataD.respar1).SubItems.Add(CStr(Math.Sqrt(_dataD.resstdtri(row - _dataD.respar1) * _prj.ProjectOptions.AprioriVariances.TrigonometricVariance).ToString(mF)))
                lv_obsStats.Items(row - _dataD.respar1).SubItems.Add(Math.Round(_dataD.resvkapl(row), 4).ToString)
                lv_obsStats.Items(row - _dataD.respar1).SubItems.Add(_dataD.rescvl(row).ToString(mF))
                lv_obsStats.Items(row - _dataD.respar1).SubItems.Add(Math.Round(_dataD.resRedud(row), 2).ToString)
                RedudancyColoring(lv_obsStats.Items(row - _dataD.respar1), 6, _dataD.resRedud(row))
                lv_obsStats.Items(row - _dataD.respar1).SubItems.Add(_dataD.resExor(row).ToString(mF))
                OutlierColoring(lv_obsStats.Items(row - _dataD.respar1).SubItems(7), _dataD.resTtest(row))
            Next row
        ElseIf tbc_obsStats.SelectedTab.Tag = 3 Then
            Dim startpos As Integer
            lv_obsStats.Columns.Add("From")
            lv_obsStats.Columns.Add("To")
            lv_obsStats.Columns.Add("Observation (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Residual (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Redundancy")
            lv_obsStats.Columns.Add("External Normalized Error")
            startpos = _dataD.respar1 + _dataD.respartri
            For row = startpos To _dataD.respar - 1
                lv_obsStats.Items.Add(_dataD.ress1(row).ToString)
                lv_obsStats.Items(row - _dataD.respar1 - _dataD.respartri).SubItems.Add(_dataD.ress2(row).ToString)
                lv_obsStats.Items(row - _dataD.respar1 - _dataD.respartri).SubItems.Add(Math.Round(_dataD.resy(row), 4))
                ' Unlike the trigonometric branch, this one scales resstdgps directly by the
                ' square root of the GPS levelling variance factor; for example, 0.01 with a
                ' factor of 4 gives 0.02.
                lv_obsStats.Items(row - _dataD.respar1 - _dataD.respartri).SubItems.Add((_dataD.resstdgps(row - _dataD.respar1 - _dataD.respartri) * Math.Sqrt(_prj.ProjectOptions.AprioriVariances.GpsLevellingVariance)).ToString(mF))
                lv_obsStats.Items(row - _dataD.respar1 - _dataD.respartri).SubItems.Add(Math.Round(_dataD.resvkapl(row), 4).ToString)
                lv_obsStats.Items(row - _dataD.respar1 - _dataD.respartri).SubItems.Add(_dataD.rescvl(row).ToString(mF))
                lv_obsStats.Items(row - _dataD.respar1 - _dataD.respartri).SubItems.Add(Math.Round(_dataD.resRedud(row), 2).ToString)
                RedudancyColoring(lv_obsStats.Items(row - _dataD.respar1 - _dataD.respartri), 6, _dataD.resRedud(row))
                lv_obsStats.Items(row - _dataD.respar1 - _dataD.respartri).SubItems.Add(_dataD.resExor(row).ToString(mF))
                OutlierColoring(lv_obsStats.Items(row - _dataD.respar1 - _dataD.respartri).SubItems(7), _dataD.resTtest(row))
            Next row
        ElseIf tbc_obsStats.SelectedTab.Tag = 4 Then
            lv_obsStats.Columns.Add("Name")
            lv_obsStats.Columns.Add("Observation (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Residual (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Redundancy")
            Dim it As Integer = 0
            For row As Integer = 0 To _dataD.resunk - 1
                If _dataD.resdesmtype(row) = 2 And _dataD.resw(row) <> 0.000001 Then
                    lv_obsStats.Items.Add(_dataD.respoints(row).ToString)
                    lv_obsStats.Items(it).SubItems.Add(Math.Round(_dataD.respross(row), 3))
                    lv_obsStats.Items(it).SubItems.Add(CStr(_dataD.resw(row)))
                    lv_obsStats.Items(it).SubItems.Add(Math.Round(_dataD.resxa(row), 3))
                    lv_obsStats.Items(it).SubItems.Add(_dataD.resOrtho1(it).ToString(mF))
                    ' Negative resOrtho3 values are shown as 0, but the colouring call still
                    ' receives the raw value. In this tab's layout, column 5 is Redundancy.
                    lv_obsStats.Items(it).SubItems.Add(Math.Max(_dataD.resOrtho3(it), 0).ToString(mF))
                    RedudancyColoring(lv_obsStats.Items(it), 5, _dataD.resOrtho3(it))
                    it += 1
                End If
            Next row
        End If
        ' Columns are sized to their header text rather than their cell contents, and EndUpdate
        ' resumes the redrawing that BeginUpdate suspended.
        lv_obsStats.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        lv_obsStats.EndUpdate()
    End Sub

    ''' <summary>
    ''' Fills lv_stations with every unknown, showing the height and all three Sd components side by
    ''' side. Rows can be addressed by row because the list is cleared first.
    ''' </summary>
    Private Sub ResStations()
        lv_stations.Clear()
        lv_stations.Columns.Add("Name")
        lv_stations.Columns.Add("Orthometric Height (m)")
        lv_stations.Columns.Add("Height Sd")
        lv_stations.Columns.Add("Datum Sd")
        lv_stations.Columns.Add("Data Sd")
        lv_stations.BeginUpdate()
        For row As Integer = 0 To _dataD.resunk - 1
            lv_stations.Items.Add(_dataD.respoints(row).ToString)
            lv_stations.Items(row).SubItems.Add(_dataD.resxa(row).ToString(mF))
            lv_stations.Items(row).SubItems.Add(_dataD.rescxdgv(row).ToString(mF))
            lv_stations.Items(row).SubItems.Add(_dataD.resCxc(row).ToString(mF))
            lv_stations.Items(row).SubItems.Add(_dataD.resCxobs(row).ToString(mF))
        Next
        lv_stations.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        ' Set after the auto-resize so that the Data Sd column keeps a fixed width of 75 instead
        ' of its header width.
        lv_stations.Columns(4).Width = 75
        lv_stations.EndUpdate()
    End Sub

    ''' <summary>
    ''' Copy is disabled on results tabs 0 and 4. The station-accuracy drop-down, whose items call
    ''' tsmi_stationNoise_Cl, is enabled only on tab 1.
    ''' </summary>
    Private Sub d_tbc_results_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If tbc_results.SelectedIndex = 0 Or tbc_results.SelectedIndex = 4 Then
            CopyToolStripButton.Enabled = False
        Else
            CopyToolStripButton.Enabled = True
        End If
        If tbc_results.SelectedIndex = 1 Then
            tsbtn_stationAcc.Enabled = True
        Else
            tsbtn_stationAcc.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Clicking the item that is already checked does nothing. Otherwise the items behave like
    ''' radio buttons, so only the clicked one ends up checked. lv_stations is then rebuilt with
    ''' Name, height and the matching Sd: rescxdgv for full noise, resCxobs for data noise and
    ''' resCxc for datum noise.
    ''' </summary>
    Private Sub tsmi_stationNoise_Cl(sender As Object, e As EventArgs)
        Dim tsmi As ToolStripMenuItem = sender
        If tsmi.Checked = False Then
            For Each item As ToolStripMenuItem In tsbtn_stationAcc.DropDownItems
                item.Checked = item Is tsmi
            Next
            ' The branch is chosen by the checked states the loop just set. The full-noise column
            ' shows the same values that ResStations shows as Height Sd.
            If tsmi_fullNoise.Checked Then
                lv_stations.Clear()
                lv_stations.Columns.Add("Name")
                lv_stations.Columns.Add("Orthometric Height (m)")
                lv_stations.Columns.Add("Full Noise Sd (m)")
                lv_stations.BeginUpdate()
                For row As Integer = 0 To _dataD.resunk - 1
                    lv_stations.Items.Add(_dataD.respoints(row).ToString)
                    lv_stations.Items(row).SubItems.Add(_dataD.resxa(row).ToString(mF))
                    lv_stations.Items(row).SubItems.Add(_dataD.rescxdgv(row).ToString(mF))
                Next
                lv_stations.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
                lv_stations.EndUpdate()

            ElseIf tsmi_dataNoise.Checked Then
                lv_stations.Clear()
                lv_stations.Columns.Add("Name")
                lv_stations.Columns.Add("Orthometric Height (m)")
                lv_stations.Columns.Add("Data Noise Sd (m)")
                lv_stations.BeginUpdate()
                For row As Integer = 0 To _dataD.resunk - 1
                    lv_stations.Items.Add(_dataD.respoints(row).ToString)
                    lv_stations.Items(row).SubItems.Add(_dataD.resxa(row).ToString(mF))
                    lv_stations.Items(row).SubItems.Add(_dataD.resCxobs(row).ToString(mF))
                Next
                lv_stations.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
                lv_stations.EndUpdate()
            ElseIf tsmi_datumNoise.Checked Then
                lv_stations.Clear()
                lv_stations.Columns.Add("Name")
                lv_stations.Columns.Add("Orthometric Height (m)")
                lv_stations.Columns.Add("Datum Noise Sd (m)")
                lv_stations.BeginUpdate()
                For row As Integer = 0 To _dataD.resunk - 1
                    lv_stations.Items.Add(_dataD.respoints(row).ToString)
                    lv_stations.Items(row).SubItems.Add(_dataD.resxa(row).ToString(mF))
                    lv_stations.Items(row).SubItems.Add(_dataD.resCxc(row).ToString(mF))
                Next
                lv_stations.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
                lv_stations.EndUpdate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the graph tab pages in a fixed order. The PPm page is added only under Length
    ''' weighting, so StandardDeviation weighting yields six pages instead of seven.
    ''' </summary>
    Private Sub GraphsMain()
        ' This just inserts the page labels
        tbc_graphs.TabPages.Add("Adjusted Heights")
        tbc_graphs.TabPages.Add("Adjusted Sd Heights")
        tbc_graphs.TabPages.Add("Adjusted Sd Heights(%)")
        tbc_graphs.TabPages.Add("Adjusted Sd Observations")
        tbc_graphs.TabPages.Add("Residual Sd Observations")
        tbc_graphs.TabPages.Add("Redundancy, Adjusted Sd Obs")
        If _prj.ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length Then
            tbc_graphs.TabPages.Add("PPm")
        End If
    End Sub

End Class
