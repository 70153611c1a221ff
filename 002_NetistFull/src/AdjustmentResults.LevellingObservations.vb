' Fills two results list views, one for adjusted observations and one for observation statistics,
' with a tab for each kind of height observation found in the adjustment data. The observation
' arrays in _dataD are read as consecutive blocks: spirit levelling first, then trigonometric,
' then GNSS, sized by respar1, respartri and respargps. Orthometric-height rows come instead from
' the unknowns that pass a resdesmtype and resw test. ResObservations and ResStatObs add pages
' tagged 1 to 4 and then draw the list for the selected page, and d_ObsAdjSelectedIndexChanged
' redraws the adjusted list from the tag alone. No pages are removed before adding, so calling a
' Res method again adds further tabs.
Partial Friend Class AdjustmentResults
    Inherits System.Windows.Forms.Form

#Region "Results 2: Adjusted Observations"

    ''' <summary>
    ''' Adds a page for each observation kind that has data, then lists the adjusted values for the
    ''' selected page. Every later branch tests the Tag values 1 to 4 set here, so a new kind needs
    ''' a new tag here, in ResStatObs and in the event handler.
    ''' </summary>
    Private Sub ResObservations()

        ' respar1 sizes the spirit-levelling block, which occupies indices 0 to respar1-1 of the
        ' shared observation arrays.
        If _dataD.respar1 > 0 Then
            Dim thisTab As New TabPage
            thisTab.Text = "Spirit Levelling"
            tbc_obsAdj.TabPages.Add(thisTab)
            thisTab.Tag = 1
        End If
        If _dataD.respartri > 0 Then
            Dim thisTab2 As New TabPage
            thisTab2.Text = "Trigonometric Levelling"
            tbc_obsAdj.TabPages.Add(thisTab2)
            thisTab2.Tag = 2
        End If
        If _dataD.respargps > 0 Then
            Dim thisTab3 As New TabPage
            thisTab3.Text = "GNSS Levelling"
            tbc_obsAdj.TabPages.Add(thisTab3)
            thisTab3.Tag = 3
        End If
        ' At most one Ortho Heights page is added, because the loop stops at the first unknown
        ' with resdesmtype 2 whose resw is not exactly 0.000001. The tag-4 branch uses the same
        ' test to pick its rows, so the page appears only when that branch has at least one row.
        For i As Integer = 0 To _dataD.resunk - 1
            If _dataD.resdesmtype(i) = 2 And _dataD.resw(i) <> 0.000001 Then
                Dim thisTab4 As New TabPage
                thisTab4.Text = "Ortho Heights"
                tbc_obsAdj.TabPages.Add(thisTab4)
                thisTab4.Tag = 4
                Exit For
            End If
        Next

        ' Clear removes both items and columns, so every branch re-adds its headers. BeginUpdate
        ' holds off repainting until the EndUpdate at the end of the method.
        lv_obsAdj.Clear()
        lv_obsAdj.BeginUpdate()

        ' Tag is an Object and is compared with an integer through late-bound conversion. The
        ' selected page decides which block is drawn, and a tag outside 1 to 4 leaves the list
        ' with no columns or rows.
        If tbc_obsAdj.SelectedTab.Tag = 1 Then
            lv_obsAdj.Columns.Add("From")
            lv_obsAdj.Columns.Add("To")
            lv_obsAdj.Columns.Add("Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            lv_obsAdj.Columns.Add("Adjusted Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            ' Spirit-levelling rows start at index 0, so the list item index equals the array
            ' index.
            For i As Integer = 0 To _dataD.respar1 - 1
                lv_obsAdj.Items.Add(_dataD.ress1(i).ToString)
                lv_obsAdj.Items(i).SubItems.Add(_dataD.ress2(i).ToString)
                ' Math.Round returns a Double that is turned into text implicitly, so trailing
                ' zeros are dropped (1.2 shows as 1.2, not 1.2000). The StandardDeviation branch
                ' instead uses the fixed ToString("0.0000").
                lv_obsAdj.Items(i).SubItems.Add(Math.Round(_dataD.resy(i), 4))
                ' In Length mode resL is turned into a variance before the square root. With
                ' MultiplyAccFalse, resL is used as the variance factor itself; otherwise it is
                ' multiplied by LevellingAccuracy squared. For example, resL 2, accuracy 0.001 and
                ' a priori variance 1 give sqrt(2 × 0.000001 × 1) ≈ 0.001414, shown as 0.0014.
                If _prj.ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length Then
                    If _dataD.MultiplyAccFalse Then
                        lv_obsAdj.Items(i).SubItems.Add(Math.Round(Math.Sqrt(_dataD.resL(i) * _prj.ProjectOptions.AprioriVariances.LevellingVariance), 4))
                    Else
                        lv_obsAdj.Items(i).SubItems.Add(Math.Round(Math.Sqrt(_dataD.resL(i) * _prj.ProjectOptions.LevellingAccuracy ^ 2 * _prj.ProjectOptions.AprioriVariances.LevellingVariance), 4))
                    End If

                ElseIf _prj.ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.StandardDeviation Then
                    ' In StandardDeviation mode, resL is multiplied by the square root of the a
                    ' priori variance instead of being square-rooted together with it.
                    lv_obsAdj.Items(i).SubItems.Add((_dataD.resL(i) * Math.Sqrt(_prj.ProjectOptions.AprioriVariances.LevellingVariance)).ToString("0.0000"))
                End If
                ' The adjusted value is the observation minus resvkapl, e.g. 1.2345 − 0.0012 =
                ' 1.2333. ResStatObs lists the same resvkapl as the residual.
                lv_obsAdj.Items(i).SubItems.Add(Math.Round(_dataD.resy(i) - _dataD.resvkapl(i), 4))
                ' rescyl is shown as it is, formatted with mF, with no a priori variance scaling.
                lv_obsAdj.Items(i).SubItems.Add(_dataD.rescyl(i).ToString(mF))
            Next
        ElseIf tbc_obsAdj.SelectedTab.Tag = 2 Then
            lv_obsAdj.Columns.Add("From")
            lv_obsAdj.Columns.Add("To")
            lv_obsAdj.Columns.Add("Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            lv_obsAdj.Columns.Add("Adjusted Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            ' The trigonometric block follows the spirit-levelling block, and the upper bound
            ' respar − respargps − 1 stops before the GNSS block. That bound equals respar1 +
            ' respartri − 1 while respar is the sum of the three counts. Subtracting respar1 gives
            ' the zero-based item index.
            For i As Integer = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                lv_obsAdj.Items.Add(_dataD.ress1(i).ToString)
                lv_obsAdj.Items(i - _dataD.respar1).SubItems.Add(_dataD.ress2(i).ToString)
                lv_obsAdj.Items(i - _dataD.respar1).SubItems.Add(Math.Round(_dataD.resy(i), 4))
                ' resstdtri is indexed within its own block, starting at 0, and is treated as a
                ' variance. It is multiplied by the trigonometric a priori variance before the
                ' square root, e.g. 0.000004 × 1 gives 0.002.
                lv_obsAdj.Items(i - _dataD.respar1).SubItems.Add(Math.Sqrt(_dataD.resstdtri(i - _dataD.respar1) * _prj.ProjectOptions.AprioriVariances.TrigonometricVariance).ToString(mF))
                lv_obsAdj.Items(i - _dataD.respar1).SubItems.Add(Math.Round(_dataD.resy(i) - _dataD.resvkapl(i), 4))
                lv_obsAdj.Items(i - _dataD.respar1).SubItems.Add(_dataD.rescyl(i).ToString(mF))
            Next
        ElseIf tbc_obsAdj.SelectedTab.Tag = 3 Then
            lv_obsAdj.Columns.Add("From")
            lv_obsAdj.Columns.Add("To")
            lv_obsAdj.Columns.Add("Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            lv_obsAdj.Columns.Add("Adjusted Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            ' GNSS rows start after both other blocks and run to the last observation. Subtracting
            ' respar1 and respartri gives the zero-based item index, which also indexes resstdgps.
            For i As Integer = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                lv_obsAdj.Items.Add(_dataD.ress1(i).ToString)
                lv_obsAdj.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(_dataD.ress2(i).ToString)
                lv_obsAdj.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(Math.Round(_dataD.resy(i), 4))
                ' Unlike the trigonometric case, resstdgps is scaled as a standard deviation: it
                ' is multiplied by the square root of the GNSS a priori variance, e.g. 0.01 ×
                ' sqrt(4) = 0.02.
                lv_obsAdj.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add((_dataD.resstdgps(i - _dataD.respar1 - _dataD.respartri) * Math.Sqrt(_prj.ProjectOptions.AprioriVariances.GpsLevellingVariance)).ToString(mF))
                lv_obsAdj.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(Math.Round(_dataD.resy(i) - _dataD.resvkapl(i), 4))
                lv_obsAdj.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(_dataD.rescyl(i).ToString(mF))
            Next
        ElseIf tbc_obsAdj.SelectedTab.Tag = 4 Then
            lv_obsAdj.Columns.Add("From")
            lv_obsAdj.Columns.Add("To")
            lv_obsAdj.Columns.Add("Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            lv_obsAdj.Columns.Add("Adjusted Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            ' Not every unknown yields a row, so count tracks the next list item. It also indexes
            ' resOrtho1 and resOrtho2, which therefore hold one entry per passing unknown, in loop
            ' order.
            Dim count As Integer = 0
            For i As Integer = 0 To _dataD.resunk - 1
                If _dataD.resdesmtype(i) = 2 And _dataD.resw(i) <> 0.000001 Then
                    ' Each row is keyed by a point name rather than a From/To pair. respross and
                    ' resxa are rounded to 3 decimals, while resw is written unrounded.
                    lv_obsAdj.Items.Add(_dataD.respoints(i).ToString)
                    lv_obsAdj.Items(count).SubItems.Add(Math.Round(_dataD.respross(i), 3))
                    lv_obsAdj.Items(count).SubItems.Add(_dataD.resw(i))
                    lv_obsAdj.Items(count).SubItems.Add(Math.Round(_dataD.resxa(i), 3))
                    lv_obsAdj.Items(count).SubItems.Add(_dataD.resOrtho1(count).ToString(mF))
                    ' A NaN in resOrtho2 is shown as a dash instead of the text NaN.
                    If Double.IsNaN(_dataD.resOrtho2(count)) Then
                        lv_obsAdj.Items(count).SubItems.Add("-")
                    Else
                        lv_obsAdj.Items(count).SubItems.Add(_dataD.resOrtho2(count).ToString(mF))
                    End If
                    count += 1
                End If
            Next
        End If
        ' Columns are sized to their header text once all rows exist, before EndUpdate lets the
        ' list repaint.
        lv_obsAdj.AutoResizeColumns(System.Windows.Forms.ColumnHeaderAutoResizeStyle.HeaderSize)
        lv_obsAdj.EndUpdate()
    End Sub
#End Region

#Region "Results 3: Observation Statistics"

    ''' <summary>
    ''' Builds pages on tbc_obsStats, a separate tab control, using the same presence tests and tags
    ''' as ResObservations. It then lists, for the selected page, residuals, their standard
    ''' deviations, redundancy and the external normalized error.
    ''' </summary>
    Private Sub ResStatObs()
        If _dataD.respar1 > 0 Then
            Dim thisTab As New TabPage
            thisTab.Text = "Spirit Levelling"
            tbc_obsStats.TabPages.Add(thisTab)
            thisTab.Tag = 1
        End If
        If _dataD.respartri > 0 Then
            Dim thisTab2 As New TabPage
            thisTab2.Text = "Trigonometric Levelling"
            tbc_obsStats.TabPages.Add(thisTab2)
            thisTab2.Tag = 2
        End If
        If _dataD.respargps > 0 Then
            Dim thisTab3 As New TabPage
            thisTab3.Text = "GNSS Levelling"
            tbc_obsStats.TabPages.Add(thisTab3)
            thisTab3.Tag = 3
        End If
        For i As Integer = 0 To _dataD.resunk - 1
            If _dataD.resdesmtype(i) = 2 And _dataD.resw(i) <> 0.000001 Then
                Dim thisTab4 As New TabPage
                thisTab4.Text = "Ortho Heights"
                tbc_obsStats.TabPages.Add(thisTab4)
                thisTab4.Tag = 4
                Exit For
            End If
        Next

        lv_obsStats.Clear()
        lv_obsStats.BeginUpdate()

        ' The columns are numbered from From at 0 to External Normalized Error at 7. The colouring
        ' calls below rely on Redundancy being column 6 and the error being column 7, so inserting
        ' a column means changing those indices.
        If tbc_obsStats.SelectedTab.Tag = 1 Then
            lv_obsStats.Columns.Add("From")
            lv_obsStats.Columns.Add("To")
            lv_obsStats.Columns.Add("Observation (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Residual (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Redundancy")
            lv_obsStats.Columns.Add("External Normalized Error")
            For i As Integer = 0 To _dataD.respar1 - 1
                lv_obsStats.Items.Add(_dataD.ress1(i).ToString)
                lv_obsStats.Items(i).SubItems.Add(_dataD.ress2(i).ToString)
                lv_obsStats.Items(i).SubItems.Add(Math.Round(_dataD.resy(i), 4))
                If _prj.ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length Then
                    If _dataD.MultiplyAccFalse Then
                        lv_obsStats.Items(i).SubItems.Add(Math.Round(Math.Sqrt(_dataD.resL(i) * _prj.ProjectOptions.AprioriVariances.LevellingVariance), 4))
                    Else
                        lv_obsStats.Items(i).SubItems.Add(Math.Round(Math.Sqrt(_dataD.resL(i) * _prj.ProjectOptions.LevellingAccuracy ^ 2 * _prj.ProjectOptions.AprioriVariances.LevellingVariance), 4))
                    End If
                ElseIf _prj.ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.StandardDeviation Then
                    lv_obsStats.Items(i).SubItems.Add((_dataD.resL(i) * Math.Sqrt(_prj.ProjectOptions.AprioriVariances.LevellingVariance)).ToString("0.0000"))
                End If
                ' resvkapl, the amount subtracted from the observation in the adjusted list, is
                ' shown here as the residual, and rescvl fills the Sd column after it.
                lv_obsStats.Items(i).SubItems.Add(Math.Round(_dataD.resvkapl(i), 4).ToString)
                lv_obsStats.Items(i).SubItems.Add(_dataD.rescvl(i).ToString(mF))
                lv_obsStats.Items(i).SubItems.Add(Math.Round(_dataD.resRedud(i), 2).ToString)
                ' The call receives the whole item, the Redundancy column index and the unrounded
                ' redundancy, so it sees the exact value even though only two decimals are
                ' displayed.
                RedudancyColoring(lv_obsStats.Items(i), 6, _dataD.resRedud(i))
                lv_obsStats.Items(i).SubItems.Add(_dataD.resExor(i).ToString(mF))
                ' Only the External Normalized Error sub-item is passed, together with resTtest
                ' rather than the displayed resExor value.
                OutlierColoring(lv_obsStats.Items(i).SubItems(7), _dataD.resTtest(i))
            Next
        ElseIf tbc_obsStats.SelectedTab.Tag = 2 Then
            lv_obsStats.Columns.Add("From")
            lv_obsStats.Columns.Add("To")
            lv_obsStats.Columns.Add("Observation (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Residual (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Redundancy")
            lv_obsStats.Columns.Add("External Normalized Error")
            ' Same block bounds and zero-based item offset as the trigonometric branch of
            ' ResObservations.
            For i As Integer = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                lv_obsStats.Items.Add(_dataD.ress1(i).ToString)
                lv_obsStats.Items(i - _dataD.respar1).SubItems.Add(_dataD.ress2(i).ToString)
                lv_obsStats.Items(i - _dataD.respar1).SubItems.Add(Math.Round(_dataD.resy(i), 4))
                ' As in the adjusted list, resstdtri is square-rooted after scaling by the
                ' trigonometric a priori variance.
                lv_obsStats.Items(i - _dataD.respar1).SubItems.Add(Math.Sqrt(_dataD.resstdtri(i - _dataD.respar1) * _prj.ProjectOptions.AprioriVariances.TrigonometricVariance).ToString(mF))
                lv_obsStats.Items(i - _dataD.respar1).SubItems.Add(Math.Round(_dataD.resvkapl(i), 4).ToString)
                lv_obsStats.Items(i - _dataD.respar1).SubItems.Add(_dataD.rescvl(i).ToString(mF))
                lv_obsStats.Items(i - _dataD.respar1).SubItems.Add(Math.Round(_dataD.resRedud(i), 2).ToString)
                RedudancyColoring(lv_obsStats.Items(i - _dataD.respar1), 6, _dataD.resRedud(i))
                lv_obsStats.Items(i - _dataD.respar1).SubItems.Add(_dataD.resExor(i).ToString(mF))
                OutlierColoring(lv_obsStats.Items(i - _dataD.respar1).SubItems(7), _dataD.resTtest(i))
            Next
        ElseIf tbc_obsStats.SelectedTab.Tag = 3 Then
            lv_obsStats.Columns.Add("From")
            lv_obsStats.Columns.Add("To")
            lv_obsStats.Columns.Add("Observation (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Residual (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Redundancy")
            lv_obsStats.Columns.Add("External Normalized Error")
            ' GNSS block offset by respar1 + respartri; resstdgps is indexed with the same offset.
            For i As Integer = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                lv_obsStats.Items.Add(_dataD.ress1(i).ToString)
                lv_obsStats.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(_dataD.ress2(i).ToString)
                lv_obsStats.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(Math.Round(_dataD.resy(i), 4))
                lv_obsStats.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add((_dataD.resstdgps(i - _dataD.respar1 - _dataD.respartri) * Math.Sqrt(_prj.ProjectOptions.AprioriVariances.GpsLevellingVariance)).ToString(mF))
                lv_obsStats.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(Math.Round(_dataD.resvkapl(i), 4).ToString)
                lv_obsStats.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(_dataD.rescvl(i).ToString(mF))
                lv_obsStats.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(Math.Round(_dataD.resRedud(i), 2).ToString)
                RedudancyColoring(lv_obsStats.Items(i - _dataD.respar1 - _dataD.respartri), 6, _dataD.resRedud(i))
                lv_obsStats.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(_dataD.resExor(i).ToString(mF))
                OutlierColoring(lv_obsStats.Items(i - _dataD.respar1 - _dataD.respartri).SubItems(7), _dataD.resTtest(i))
            Next
        ElseIf tbc_obsStats.SelectedTab.Tag = 4 Then
            ' This layout has six columns, from Name at 0 to Redundancy at 5, which is why
            ' RedudancyColoring receives index 5 below.
            lv_obsStats.Columns.Add("Name")
            lv_obsStats.Columns.Add("Observation (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Residual (m)")
            lv_obsStats.Columns.Add("Sd (m)")
            lv_obsStats.Columns.Add("Redundancy")
            ' count indexes both the list items and the compact resOrtho arrays, as in
            ' ResObservations.
            Dim count As Integer = 0
            For i As Integer = 0 To _dataD.resunk - 1
                If _dataD.resdesmtype(i) = 2 And _dataD.resw(i) <> 0.000001 Then
                    lv_obsStats.Items.Add(_dataD.respoints(i).ToString)
                    lv_obsStats.Items(count).SubItems.Add(Math.Round(_dataD.respross(i), 3))
                    lv_obsStats.Items(count).SubItems.Add(_dataD.resw(i))
                    lv_obsStats.Items(count).SubItems.Add(Math.Round(_dataD.resxa(i), 3))
                    lv_obsStats.Items(count).SubItems.Add(_dataD.resOrtho1(count).ToString(mF))
                    ' A negative resOrtho3 is displayed as 0, e.g. −0.02 appears as 0 formatted
                    ' with mF. The colouring call still receives the raw value, sign included.
                    lv_obsStats.Items(count).SubItems.Add(Math.Max(_dataD.resOrtho3(count), 0.0).ToString(mF))
                    RedudancyColoring(lv_obsStats.Items(count), 5, _dataD.resOrtho3(count))
                    count += 1
                End If
            Next
        End If
        ' Sizing must come after all rows are added and before EndUpdate ends the batched update.
        lv_obsStats.AutoResizeColumns(System.Windows.Forms.ColumnHeaderAutoResizeStyle.HeaderSize)
        lv_obsStats.EndUpdate()
    End Sub
#End Region

#Region "Result Events"
    ''' <summary>
    ''' Has an event-handler signature and redraws only the adjusted-observation list for whichever
    ''' page is selected, leaving the pages themselves untouched. Each branch repeats the matching
    ''' branch of ResObservations, so a column or formula change must be made in both places to keep
    ''' the first view and later redraws identical.
    ''' </summary>
    Private Sub d_ObsAdjSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        lv_obsAdj.Clear()
        lv_obsAdj.BeginUpdate()
        ' Same tag test as ResObservations; a tag outside 1 to 4 leaves the cleared list empty.
        If tbc_obsAdj.SelectedTab.Tag = 1 Then
            lv_obsAdj.Columns.Add("From")
            lv_obsAdj.Columns.Add("To")
            lv_obsAdj.Columns.Add("Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            lv_obsAdj.Columns.Add("Adjusted Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            For i As Integer = 0 To _dataD.respar1 - 1
                lv_obsAdj.Items.Add(_dataD.ress1(i).ToString)
                lv_obsAdj.Items(i).SubItems.Add(_dataD.ress2(i).ToString)
                lv_obsAdj.Items(i).SubItems.Add(Math.Round(_dataD.resy(i), 4))

                ' Same two weighting modes as in ResObservations. Length square-roots resL after
                ' scaling, and StandardDeviation scales resL by the square root of the variance.
                If _prj.ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length Then
                    If _dataD.MultiplyAccFalse Then
                        lv_obsAdj.Items(i).SubItems.Add(Math.Round(Math.Sqrt(_dataD.resL(i) * _prj.ProjectOptions.AprioriVariances.LevellingVariance), 4))
                    Else
                        lv_obsAdj.Items(i).SubItems.Add(Math.Round(Math.Sqrt(_dataD.resL(i) * _prj.ProjectOptions.LevellingAccuracy ^ 2 * _prj.ProjectOptions.AprioriVariances.LevellingVariance), 4))
                    End If

                ElseIf _prj.ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.StandardDeviation Then
                    lv_obsAdj.Items(i).SubItems.Add((_dataD.resL(i) * Math.Sqrt(_prj.ProjectOptions.AprioriVariances.LevellingVariance)).ToString("0.0000"))
                End If
                lv_obsAdj.Items(i).SubItems.Add(Math.Round(_dataD.resy(i) - _dataD.resvkapl(i), 4))
                lv_obsAdj.Items(i).SubItems.Add(_dataD.rescyl(i).ToString(mF))
            Next
        ElseIf tbc_obsAdj.SelectedTab.Tag = 2 Then
            lv_obsAdj.Columns.Add("From")
            lv_obsAdj.Columns.Add("To")
            lv_obsAdj.Columns.Add("Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            lv_obsAdj.Columns.Add("Adjusted Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            ' Trigonometric block, with the item index offset by respar1.
            For i As Integer = _dataD.respar1 To _dataD.respar - _dataD.respargps - 1
                lv_obsAdj.Items.Add(_dataD.ress1(i).ToString)
                lv_obsAdj.Items(i - _dataD.respar1).SubItems.Add(_dataD.ress2(i).ToString)
                lv_obsAdj.Items(i - _dataD.respar1).SubItems.Add(Math.Round(_dataD.resy(i), 4))
                ' resstdtri is indexed from the start of its own block and treated as a variance
                ' before the square root.
                lv_obsAdj.Items(i - _dataD.respar1).SubItems.Add(Math.Sqrt(_dataD.resstdtri(i - _dataD.respar1) * _prj.ProjectOptions.AprioriVariances.TrigonometricVariance).ToString(mF))
                lv_obsAdj.Items(i - _dataD.respar1).SubItems.Add(Math.Round(_dataD.resy(i) - _dataD.resvkapl(i), 4))
                lv_obsAdj.Items(i - _dataD.respar1).SubItems.Add(_dataD.rescyl(i).ToString(mF))
            Next
        ElseIf tbc_obsAdj.SelectedTab.Tag = 3 Then
            lv_obsAdj.Columns.Add("From")
            lv_obsAdj.Columns.Add("To")
            lv_obsAdj.Columns.Add("Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            lv_obsAdj.Columns.Add("Adjusted Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            ' GNSS block, with the item index offset by respar1 + respartri.
            For i As Integer = _dataD.respar1 + _dataD.respartri To _dataD.respar - 1
                lv_obsAdj.Items.Add(_dataD.ress1(i).ToString)
                lv_obsAdj.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(_dataD.ress2(i).ToString)
                lv_obsAdj.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(Math.Round(_dataD.resy(i), 4))
                ' resstdgps is scaled by the square root of the GNSS a priori variance, not
                ' square-rooted itself.
                lv_obsAdj.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add((_dataD.resstdgps(i - _dataD.respar1 - _dataD.respartri) * Math.Sqrt(_prj.ProjectOptions.AprioriVariances.GpsLevellingVariance)).ToString(mF))
                lv_obsAdj.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(Math.Round(_dataD.resy(i) - _dataD.resvkapl(i), 4))
                lv_obsAdj.Items(i - _dataD.respar1 - _dataD.respartri).SubItems.Add(_dataD.rescyl(i).ToString(mF))
            Next
        ElseIf tbc_obsAdj.SelectedTab.Tag = 4 Then
            lv_obsAdj.Columns.Add("From")
            lv_obsAdj.Columns.Add("To")
            lv_obsAdj.Columns.Add("Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            lv_obsAdj.Columns.Add("Adjusted Observation (m)")
            lv_obsAdj.Columns.Add("Sd (m)")
            Dim count As Integer = 0
            ' The filter must match the one in ResObservations exactly, because resOrtho1 and
            ' resOrtho2 are read by count and assume the same sequence of passing unknowns.
            For i As Integer = 0 To _dataD.resunk - 1
                If _dataD.resdesmtype(i) = 2 And _dataD.resw(i) <> 0.000001 Then
                    lv_obsAdj.Items.Add(_dataD.respoints(i).ToString)
                    lv_obsAdj.Items(count).SubItems.Add(Math.Round(_dataD.respross(i), 3))
                    lv_obsAdj.Items(count).SubItems.Add(_dataD.resw(i))
                    lv_obsAdj.Items(count).SubItems.Add(Math.Round(_dataD.resxa(i), 3))
                    lv_obsAdj.Items(count).SubItems.Add(_dataD.resOrtho1(count).ToString(mF))
                    ' NaN is shown as a dash here too, so both ways of drawing this page look the
                    ' same.
                    If Double.IsNaN(_dataD.resOrtho2(count)) Then
                        lv_obsAdj.Items(count).SubItems.Add("-")
                    Else
                        lv_obsAdj.Items(count).SubItems.Add(_dataD.resOrtho2(count).ToString(mF))
                    End If
                    count += 1
                End If
            Next
        End If
        ' Sizing and EndUpdate close the update begun at the top of the handler.
        lv_obsAdj.AutoResizeColumns(System.Windows.Forms.ColumnHeaderAutoResizeStyle.HeaderSize)
        lv_obsAdj.EndUpdate()
    End Sub
#End Region

End Class
