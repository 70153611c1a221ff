' Fills the result list views of the adjustment report form, rebuilds their columns when a tab
' changes, and exports the coordinate covariance matrix. A tab change reaches
' ObservationTab_SelectedIndexChanged, which clears the list view and passes it to the
' terrestrial, GPS or coordinate writer. Each writer adds the columns first and then the rows. The
' statistics list view gets residual, redundancy and error columns instead of adjusted ones, and
' colored cells. The copy, print and export handlers act on whichever list view or project is
' current.
Imports NetistFull.Adjustment

Partial Friend Class AdjustmentResults
    Inherits System.Windows.Forms.Form

    Private Sub ShowTerrestrialObservations(lv As ListView, obType As Observation.Type)
        ' The same routine serves both observation tabs, and comparing against lv_obsStats is the
        ' only thing that picks the column set.
        Dim isStatTab = lv Is lv_obsStats 'is Statistical Observations Tab
        Dim data = _geoProc.ProcessData
        Dim unitStr As String
        Dim format As String
        ' Angular types are shown in gon with format gF; every other terrestrial type is shown in
        ' metres with format mF.
        If obType = Observation.Type.Azimuth _
        Or obType = Observation.Type.Direction _
        Or obType = Observation.Type.HorizontalAngle _
        Or obType = Observation.Type.ZenithAngle Then
            unitStr = "(gon)"
            format = gF
        Else
            unitStr = "(m)"
            format = mF
        End If
        'render columns
        lv.Columns.Add("From")
        ' The header order here must match the sub-item order built per row below, including the
        ' Set and BackSight columns inserted after the row is filled.
        If obType = Observation.Type.Direction Then
            lv.Columns.Add("Target")
            lv.Columns.Add("Set")
        ElseIf obType = Observation.Type.HorizontalAngle Then
            lv.Columns.Add("BackSight")
            lv.Columns.Add("Target")
        ElseIf obType = Observation.Type.Levelling Then
            lv.Columns.Add("To")
        Else
            lv.Columns.Add("Target")
        End If
        With lv.Columns
            .Add("Observation " & unitStr)
            .Add("Sd " & unitStr)
            If Not isStatTab Then
                .Add("Adjusted Observation " & unitStr)
                .Add("Sd " & unitStr)
                ' In 3D geodetic mode an extra header holding only a note is added, and rows put
                ' no value under it.
                If _geoProc.Dimension = Dimension.Geodetic3D Then _
                    .Add(" (Adjusted observation value is mark-to-mark.)")
            Else
                .Add("Residual " & unitStr)
                .Add("Sd " & unitStr)
                .Add("Redundancy")
                .Add("External Normalized Error")
            End If
        End With

        'Insert data
        Dim observations = From o As Observation In data.Observations Where o.ObservationType = obType
        Dim stats = data.Observations.Stats
        ' Standard deviations are multiplied by the square root of the a-posteriori variance when
        ' that option is on, otherwise by 1. For example, a variance of 2.25 gives a factor of
        ' 1.5, so a stored Sd of 0.002 is shown as 0.003.
        Dim sigma02 = If(_prj.ProjectOptions.AdjustmentOptions.UseAposteriori, _
                         Math.Sqrt(stats.AposterioriVariance), 1.0)
        Dim statpack As StatisticTests = _geoProc.StatisticTester
        For Each item As TerrestrialObservation In observations
            ' UseItemStyleForSubItems is switched off so the per-cell ForeColor set by the
            ' coloring helpers is drawn.
            Dim lvitem As New ListViewItem(item.BaseStation(data).Name) With {.UseItemStyleForSubItems = False}
            lvitem.SubItems.AddRange({item.TargetStation(data).Name, _
                                      item.ObservedValue.ToString(format), _
                                      item.ObservedSd.ToString(format)})
            If Not isStatTab Then
                lvitem.SubItems.AddRange({item.AdjustedValue.ToString(format), _
                                          (item.AdjustedSd * sigma02).ToString(format)})
            Else
                Dim redundancy As Double = item.Redundancy
                ' The external normalized error uses the global a-posteriori variance and the
                ' total redundancy of the adjustment. A NaN result is shown as "-".
                Dim extNormError As Double = item.ExternalNormError(stats.AposterioriVariance, _
                                                                    CInt(stats.Redundancy))
                lvitem.SubItems.AddRange({item.ResidualValue.ToString(format), _
                                          (item.ResidualSd * sigma02).ToString(format), _
                                          redundancy.ToString("0.00"), _
                                          If(Double.IsNaN(extNormError), _
                                          "-", _
                                          extNormError.ToString(format))})
                'Setting Colors
                RedudancyColoring(lvitem.SubItems(lvitem.SubItems.Count - 2), redundancy)
                OutlierColoring(lvitem.SubItems(lvitem.SubItems.Count - 1), _
                                          statpack.SingleObservationSnooping(extNormError))
            End If
            ' The set number goes in at index 2, after From and Target, which matches the
            ' Direction header order From, Target, Set.
            If item.ObservationType = Observation.Type.Direction Then _
                lvitem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(lvitem, _
                                                                           DirectCast(item, Direction).DirectionSetNumber))

            ' The backsight name goes in at index 1, before the target, which matches the headers
            ' From, BackSight, Target.
            If item.ObservationType = Observation.Type.HorizontalAngle Then _
                lvitem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(lvitem, _
                                                                           DirectCast(item, HorizontalAngle).BacksightStation(data).Name))
            lv.Items.Add(lvitem)
        Next
    End Sub

    Private Sub ShowGpsObservations(lv As ListView)
        Dim data = _geoProc.ProcessData
        Dim isStatTab = lv Is lv_obsStats 'is Statistical Observations Tab
        With lv.Columns
            .Add("From")
            .Add("To")
            .Add("Comp.")
            .Add("Observed Value(m)")
            .Add("Observed Sd(m)")
            If Not isStatTab Then
                .Add("Adjusted Value(m)")
                .Add("Adjusted Sd(m)")
            Else
                .Add("Residual Value(m)")
                .Add("Residual Sd(m)")
                .Add("Redundancy")
                .Add("Ext. Norm. Error")
            End If
        End With

        Dim stats = data.Observations.Stats
        Dim sigma02 = If(_prj.ProjectOptions.AdjustmentOptions.UseAposteriori, _
                         Math.Sqrt(stats.AposterioriVariance), 1.0)
        Dim statpack As StatisticTests = _geoProc.StatisticTester

        ' Each baseline becomes three rows, one per vector component j = 0, 1, 2. Station names
        ' appear only on the first row so the three rows read as one group.
        For Each item In data.Observations.OfType(Of GPSBaseline)()

            ' Redundancy and external normalized error are worked out once per baseline, not per
            ' component, and are shown only on the component-0 row.
            Dim redundancy As Double = item.Redundancy
            Dim extNormError As Double = item.ExternalNormError(stats.AposterioriVariance, _
                                                                CInt(stats.Redundancy))
            For j = 0 To 2
                Dim lvitem As New ListViewItem(If(j = 0, _
                                                  item.AtStation(data).Name, _
                                                  "")) With {.UseItemStyleForSubItems = False}
                lvitem.SubItems.AddRange({If(j = 0, _
                                             item.ToStation(data).Name, _
                                             ""), _
                                          CType(j, GPSBaseline.VectorComponent).ToString, _
                                          item.ObservedVector(j).ToString(mF), _
                                          item.ObservedSd(j).ToString(mF)})
                If Not isStatTab Then
                    lvitem.SubItems.AddRange({item.AdjustedVector(j).ToString(mF), _
                                              (sigma02 * item.AdjustedSd(j)).ToString(mF)})
                Else
                    lvitem.SubItems.AddRange({item.ResidualVector(j).ToString(mF), _
                                              (sigma02 * item.ResidualSd(j)).ToString(mF)})
                    If j = 0 Then
                        lvitem.SubItems.AddRange({redundancy.ToString("0.00"), _
                                                  If(Double.IsNaN(extNormError), _
                                                  "-", _
                                                  extNormError.ToString(mF))})
                        RedudancyColoring(lvitem.SubItems(lvitem.SubItems.Count - 2), redundancy)
                        OutlierColoring(lvitem.SubItems(lvitem.SubItems.Count - 1), _
                                  statpack.GpsBaselineSnooping(extNormError))
                    End If
                End If
                lv.Items.Add(lvitem)
            Next
        Next
    End Sub

    Private Sub ShowCoordinateObservations(lv As ListView)
        Dim data = _geoProc.ProcessData
        Dim isStatTab = lv Is lv_obsStats 'is Statistical Observations Tab
        Dim unitStr As String
        ' Observed and adjusted values are printed as degrees-minutes-seconds for geodetic
        ' coordinates and in metres otherwise. Sd columns always stay in metres.
        If _prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
            unitStr = "(dms)"
        Else
            unitStr = "(m)"
        End If
        'render columns
        With lv.Columns
            .Add("At")
            .Add("Coord.Type")
            .Add("Observation " & unitStr)
            .Add("Sd(m)")
            If Not isStatTab Then
                .Add("Adjusted Observation " & unitStr)
                .Add("Sd (m)")
            Else
                .Add("Residual " & unitStr)
                .Add("Sd (m)")
                .Add("Redundancy")
            End If
        End With

        'Insert data
        Dim exportCoord As Func(Of Double, CoordinateObservation.Component, String) = _
            Function(value As Double, component As CoordinateObservation.Component) As String
                ' Latitude and longitude values are in radians. Dividing by pi/180 turns them into
                ' degrees before the DMS formatting. All other components are printed in metres.
                If component = CoordinateObservation.Component.Longitude _
                Or component = CoordinateObservation.Component.Latitude Then
                    'To degree
                    Return Degree.Deg2Dms(value / 0.017453292519943295, 5)
                Else
                    Return (value).ToString(mF)
                End If
            End Function

        Dim observations = From o In data.Observations
                           Where o.ObservationType = Observation.Type.CoordinateObservation
        Dim stats = data.Observations.Stats
        Dim sigma02 = If(_prj.ProjectOptions.AdjustmentOptions.UseAposteriori, _
                         Math.Sqrt(stats.AposterioriVariance), 1.0)
        For Each item As CoordinateObservation In observations
            Dim lvitem As New ListViewItem(item.AtStation(data).Name)
            With lvitem
                ' The observed value is read through the item's indexer with the processor, not
                ' through a stored field.
                .SubItems.AddRange({item.CoordType.ToString, _
                                    exportCoord(item(_geoProc), item.CoordType), _
                                    item.ObservedSd.ToString(mF)})
                If Not isStatTab Then
                    .SubItems.AddRange({exportCoord(item.AdjustedValue(_geoProc), item.CoordType), _
                                        (sigma02 * item.AdjustedSd).ToString(mF)})
                Else
                    .SubItems.AddRange({exportCoord(item.ResidualValue(_geoProc), item.CoordType), _
                                        (sigma02 * item.ResidualSd).ToString(mF), _
                                        item.Redundancy.ToString("0.00")})
                End If
                lv.Items.Add(lvitem)
            End With
        Next
    End Sub

    Private Sub tsmi_stationNoise_Click(sender As Object, e As EventArgs)
        Dim tsi = DirectCast(sender, ToolStripMenuItem)
        ' Clicking the already checked entry does nothing. Otherwise the loop below checks only
        ' the clicked entry, so the dropdown behaves like a radio group.
        If tsi.Checked Then Exit Sub
        For Each item As ToolStripMenuItem In tsbtn_stationAcc.DropDownItems
            If item Is tsi Then item.Checked = True Else item.Checked = False
        Next
        ' The menu item's Tag holds the accuracy index passed as the second indexer argument of
        ' each station.
        Dim index As Byte = CByte(tsi.Tag)
        Dim prjType As NetistOptions.ProjectType = _prj.ProjectOptions.NetistProjectType

        lv_stations.BeginUpdate()
        Dim i As Integer = 0
        ' Rows are matched to stations by position, so this relies on lv_stations having been
        ' filled in the same order that Stations.Values enumerates.
        For Each item In _geoProc.ProcessData.Stations.Values
            With lv_stations.Items(i)
                .SubItems(lv_stations_SdN.Index).Text = item(0, index).ToString(mF)
                .SubItems(lv_stations_SdE.Index).Text = item(1, index).ToString(mF)
                ' The Up Sd column is rewritten only for Local3d and Geodetic projects; other
                ' project types have only north and east values.
                If prjType = NetistOptions.ProjectType.Local3d Or _
                prjType = NetistOptions.ProjectType.Geodetic Then _
                .SubItems(lv_stations_SdU.Index).Text = item(2, index).ToString(mF)
            End With
            i += 1
        Next
        ' The column header text is updated to show which accuracy entry is now selected.
        lv_stations_noise.Text = String.Format("({0})", tsi.Text)
        lv_stations.EndUpdate()
    End Sub


    Private Sub g_tbc_results_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Switching to an observation or ellipse tab rebuilds its list view from the currently
        ' selected sub-tab, so the content follows the sub-tab even if it changed while the page
        ' was hidden.
        If tbc_results.SelectedTab Is tbp_results_adjObs Then
            ObservationTab_SelectedIndexChanged(tbc_obsAdj, e)
        ElseIf tbc_results.SelectedTab Is tbp_results_statObs Then
            ObservationTab_SelectedIndexChanged(tbc_obsStats, e)
        ElseIf tbc_results.SelectedTab Is tbp_results_ellipses Then
            EllipsesTab_SelectedIndexChanged(tbc_ellipses, e)
        End If
        'enable the copy button
        CopyToolStripButton.Enabled = Not (tbc_results.SelectedTab Is tbp_results_summary)
        tsbtn_stationAcc.Enabled = tbc_results.SelectedTab Is tbp_results_stations
    End Sub

    Private Sub ObservationTab_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' With no observation sub-tabs there is nothing to show, so the list view is left as it
        ' is.
        If tbc_obsAdj.TabPages.Count = 0 Then Exit Sub
        Dim lv As ListView
        If sender Is tbc_obsStats Then
            lv = lv_obsStats
        Else
            lv = lv_obsAdj
        End If
        lv.BeginUpdate()
        ClearListViewColumns(lv)
        ' Each observation sub-tab stores its observation type as an integer in Tag. GPS and
        ' coordinate types have their own writers, and everything else uses the terrestrial
        ' writer.
        Dim obType As Observation.Type = CInt(DirectCast(sender, TabControl).SelectedTab.Tag)
        If obType = Observation.Type.GpsBaseline Then
            ShowGpsObservations(lv)
        ElseIf obType = Observation.Type.CoordinateObservation Then
            ShowCoordinateObservations(lv)
        Else
            ShowTerrestrialObservations(lv, obType)
        End If
        ' Columns are sized to their headers after the rows are added, inside
        ' BeginUpdate/EndUpdate so the control repaints once.
        lv.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        lv.EndUpdate()
    End Sub

    Private Sub EllipsesTab_SelectedIndexChanged(sender As Object, e As EventArgs)
        lv_ellipses.BeginUpdate()
        ClearListViewColumns(lv_ellipses)
        If tbc_ellipses.SelectedTab Is tbp_ellipseAbs Then
            'INSERT ITEM
            Call ShowAbsoluteEllipses()
        Else
            'INSERT ITEM
            Call ShowRelativeEllipses()
        End If
        lv_ellipses.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        lv_ellipses.EndUpdate()
    End Sub

    Private Sub ClearListViewColumns(listView As ListView)
        ' A copy is walked, as Mono's column collection refuses removal while it is enumerated.
        For Each col As ColumnHeader In listView.Columns.Cast(Of ColumnHeader).ToList
            listView.Columns.Remove(col)
            col.Dispose()
        Next
        ' Clear then removes the items, leaving an empty list view for the next writer.
        listView.Clear()
    End Sub


    Private Sub tbcSecondaryDrawItem(sender As Object, e As DrawItemEventArgs) _
        Handles tbc_obsAdj.DrawItem, tbc_obsStats.DrawItem, tbc_ellipses.DrawItem
        Dim tab As TabControl = CType(sender, TabControl)
        Dim g As Graphics = e.Graphics
        Dim p As TabPage = tab.TabPages(e.Index)
        Dim r As Rectangle = tab.GetTabRect(e.Index)

        ' The selected tab is drawn on white and the others with customTabBrush, and the caption
        ' is centred in the tab rectangle.
        If e.State = DrawItemState.Selected Then
            g.FillRectangle(Brushes.White, e.Bounds)
        Else
            g.FillRectangle(customTabBrush, e.Bounds)
        End If

        Dim sf As New StringFormat()
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center

        Dim f = System.Drawing.SystemFonts.DefaultFont
        g.DrawString(p.Text, f, Brushes.Black, CType(r, RectangleF), New StringFormat(sf))
        sf.Dispose()
    End Sub

    Private Sub RedudancyColoring(lsb As ListViewItem.ListViewSubItem, number As Double)
        ' A redundancy of 0.1 or less is colored violet-red, up to 0.25 orange, and above that
        ' green. For example, 0.18 turns orange. A NaN matches no case, so the cell keeps its
        ' previous color.
        Select Case number
            Case Is <= 0.1
                lsb.ForeColor = Color.MediumVioletRed
            Case Is <= 0.25
                lsb.ForeColor = Color.DarkOrange
            Case Is > 0.25
                lsb.ForeColor = Color.SeaGreen
        End Select
    End Sub

    ''' <summary>
    ''' This overload colors a sub-item by index and switches off item styling itself, with
    ''' OrangeRed instead of MediumVioletRed for the lowest range.
    ''' </summary>
    Private Sub RedudancyColoring(item As ListViewItem, si As Integer, number As Double)
        item.UseItemStyleForSubItems = False
        Select Case number
            Case Is <= 0.1
                item.SubItems(si).ForeColor = Color.OrangeRed
            Case Is <= 0.25
                item.SubItems(si).ForeColor = Color.DarkOrange
            Case Is > 0.25
                item.SubItems(si).ForeColor = Color.SeaGreen
        End Select
    End Sub

    Private Sub OutlierColoring(lsb As ListViewItem.ListViewSubItem, number As Integer)
        ' A value of 1 marks the cell OrangeRed, and any other value marks it green.
        If number = 1 Then
            lsb.ForeColor = Color.OrangeRed
        Else
            lsb.ForeColor = Color.SeaGreen
        End If
    End Sub

    Private Sub OutlierColoring(lsb As ListViewItem.ListViewSubItem, passed As Boolean)
        ' A passed snooping test is shown green and a failed one OrangeRed.
        If passed Then
            lsb.ForeColor = Color.SeaGreen
        Else
            lsb.ForeColor = Color.OrangeRed
        End If
    End Sub
#Region "Contents Editing"


    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles cms_copyTsmi.Click
        ' The context menu's SourceControl is the list view it was opened on, so one menu item
        ' serves every list view that uses this menu.
        DirectCast(DirectCast(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl, ListView).CopyFromListView()
    End Sub


    Private Sub CopyToolStripButton_Click(sender As Object, e As EventArgs) Handles CopyToolStripButton.Click
        If tbc_results.SelectedTab Is tbp_results_stations Then
            lv_stations.CopyFromListView()
        ElseIf tbc_results.SelectedTab Is tbp_results_adjObs Then
            lv_obsAdj.CopyFromListView()
        ElseIf tbc_results.SelectedTab Is tbp_results_statObs Then
            lv_obsStats.CopyFromListView()
        ElseIf tbc_results.SelectedTab Is tbp_results_ellipses Then
            lv_ellipses.CopyFromListView()
        End If
    End Sub

    Private Sub lv_Copy_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles lv_stations.KeyDown, lv_obsAdj.KeyDown, lv_obsStats.KeyDown, lv_ellipses.KeyDown
        Dim lv = DirectCast(sender, ListView)
        ' Ctrl+C copies from whichever of the four list views has focus.
        If e.Control And e.KeyCode = Keys.C Then lv.CopyFromListView()
    End Sub

#End Region

#Region "Contents Printing"
    Private Sub tsmi_printSummary_Click(sender As Object, e As EventArgs) Handles tsmi_printSummary.Click
        wb_summary.Print()
    End Sub
#End Region

#Region "Contents Exporting"
    Private Sub tsmi_covMatrixText_Click(sender As Object, e As EventArgs) _
        Handles tsmi_covMatrixText.Click
        Dim saveDialog As New SaveFileDialog With {.Filter = "Text Files (*.txt)|*.txt"}
        If saveDialog.ShowDialog = DialogResult.OK Then
            ' Projects that are neither GeoProject nor DodosProject produce no file, even after a
            ' name was chosen.
            If TypeOf _prj Is GeoProject Then
                Dim normalEqExporter As New NormalEquationsExporter(_geoProc)
                normalEqExporter.WriteInverseNQToText(saveDialog.FileName)
            ElseIf TypeOf _prj Is DodosProject Then
                Call ExportTextCxDodos(saveDialog.FileName)
            End If
        End If
    End Sub

    Private Sub tsmi_covMatrixExcel_Click(sender As Object, e As EventArgs) _
        Handles tsmi_covMatrixExcel.Click
        Dim filename As String
        ' The dialog is disposed before the export runs. A cancelled dialog returns before any
        ' work is done.
        Using saveDialog As New SaveFileDialog With {.Filter = "Excel(2007) files (*.xlsx)|*.xlsx|" & _
                                                     "Excel files (*.xls)|*.xls"}
            If saveDialog.ShowDialog <> DialogResult.OK Then Return
            filename = saveDialog.FileName
        End Using
        ' The exporter is chosen by whether a geodetic processor exists, not by project type as in
        ' the text export.
        If Not _geoProc Is Nothing Then
            Dim normalEqExporter As New NormalEquationsExporter(_geoProc)
            normalEqExporter.WriteInverseNQsToExcel(filename)
        Else
            Call ExportExcelCxDodos(filename)
        End If
    End Sub
    Private Sub ExportTextCxDodos(fileName As String)
        Using writer As New IO.StreamWriter(fileName)
            Dim RowColumnWidth As Integer = 10
            Dim matrColumnWidth As Integer = 30
            With writer
                .WriteLine("Units: m^2")
                .WriteLine("Coordinates: dH")
                If _prj.ProjectOptions.AdjustmentOptions.UseAposteriori Then
                    .WriteLine("Multiplied with aposteriori= True")
                Else
                    .WriteLine("Multiplied with aposteriori= False")
                End If
                .WriteLine()
                .WriteLine()
                ' The file has a header, a station table mapping each name to its 1-based row
                ' index, and then the lower triangle of the covariance matrix.
                .WriteLine(String.Empty.PadRight(40, "="c) & "Stations" & String.Empty.PadRight(40, "="c))
                .WriteLine()
                .WriteLine("Name".PadRight(matrColumnWidth) & "RowIndex".PadRight(matrColumnWidth))
                For i As Integer = 0 To _dataD.resunk - 1
                    .WriteLine(_dataD.respoints(i).ToString.PadRight(matrColumnWidth) & (i + 1).ToString.PadRight(matrColumnWidth))
                Next
                .WriteLine()
                .WriteLine()
                .WriteLine(String.Empty.PadRight(40, "="c) & "Lower Cx Matrix" & String.Empty.PadRight(40, "="c))
                .WriteLine()

                .WriteLine("RowIndex".PadRight(RowColumnWidth) & "ColIndex".PadRight(RowColumnWidth) & _
                           "Col(i)".PadRight(matrColumnWidth) & "Col(i+1)".PadRight(matrColumnWidth) & _
                           "Col(i+2)".PadRight(matrColumnWidth))

                ' The lower triangle is wrapped at three values per line, and each line starts
                ' with the 1-based row and column of its first value. For example, row 5 has five
                ' values: a line "5 1" with three values, then "5 4" with two.
                Dim cont As Integer, write As Boolean = True
                For i As Integer = 0 To _dataD.resunk - 1
                    For j As Integer = 0 To i
                        If write Then
                            .Write((i + 1).ToString.PadRight(RowColumnWidth))
                            .Write((j + 1).ToString.PadRight(RowColumnWidth))
                            write = False
                        End If
                        ' Format "R" writes round-trip values, so the text can be read back
                        ' without losing digits. CxFull is scaled by the a-posteriori variance
                        ' factor; without UseAposteriori it is written divided by it, as the header says.
                        .Write((_dataD.CxFull(i, j) / If(_prj.ProjectOptions.AdjustmentOptions.UseAposteriori, 1, _dataD.resskap22)).ToString("R").PadRight(matrColumnWidth))
                        cont += 1
                        ' A line ends at the diagonal or after three values. Resetting cont here
                        ' means every matrix row starts on a fresh line.
                        If j = i Or _
                        cont = 3 Then
                            write = True
                            .WriteLine()
                            cont = 0
                        End If
                    Next
                Next
            End With
        End Using
    End Sub

    Private Sub ExportExcelCxDodos(filename As String)
        ' Excel is driven through late-bound COM objects, so member names such as cells and
        ' Worksheets are resolved at run time.
        Dim App, wBook, wSheet As Object
        Try
            ' If Excel cannot be created, the user is told and nothing is written.
            App = CreateObject("Excel.Application")
        Catch ex As Exception
            MessageBox.Show("No excel application detected", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        wBook = App.Workbooks.Add
        wSheet = wBook.Worksheets(1)
        wSheet.name = "Lower Cx matrix"
        wSheet.cells(1, 1) = "Units: m^2"
        wSheet.cells(2, 1) = "Coordinates: dH"
        If _prj.ProjectOptions.AdjustmentOptions.UseAposteriori Then
            wSheet.cells(3, 1) = "Multiplied with aposteriori = True"
        Else
            wSheet.cells(3, 1) = "Multiplied with aposteriori = False"
        End If

        wSheet.cells(4, 1) = "Name"

        ' Station names go in column A from row 5, and row i's lower-triangle values start in
        ' column C. Matrix row i therefore lands on sheet row i+5.
        wSheet.columns(2).columnwidth = 10
        For i As Integer = 0 To _dataD.resunk - 1

            wSheet.cells(i + 5, 1) = _dataD.respoints(i)
            For j As Integer = 0 To i
                ' Values are written as default-formatted strings, and the a-posteriori scaling
                ' rule is the same as in the text export.
                wSheet.Cells(i + 5, j + 3) = (_dataD.CxFull(i, j) / If(_prj.ProjectOptions.AdjustmentOptions.UseAposteriori, 1, _dataD.resskap22)).ToString
            Next
        Next
        wBook.SaveAs(filename)

        ' The COM references are released in order sheet, workbook, application, with Close and
        ' Quit called before the matching release so the Excel process can end.
        If System.Runtime.InteropServices.Marshal.IsComObject(wSheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(wSheet)
        wBook.Close()
        If System.Runtime.InteropServices.Marshal.IsComObject(wBook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(wBook)
        App.Quit()
        If System.Runtime.InteropServices.Marshal.IsComObject(App) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(App)

    End Sub
#End Region

End Class
