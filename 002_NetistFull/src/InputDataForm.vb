''' <summary>
''' Lets the user edit a project's field data (stations, station variances, two kinds of
''' total-station sets, GNSS vectors, azimuths and levelling) in grids bound to a dataset. The
''' constructor loads that dataset from the project's database editor and copies the project options
''' into it. It then shapes the grids, removing columns and tabs according to the project type and
''' coordinate type, and attaches RowChanged and RowDeleted handlers that set row and column errors.
''' While the user edits, each grid's CellValidating handler reverts any unacceptable text through
''' RefreshEdit. On closing, the form commits pending edits, lets the user delete the rows that have
''' errors or cancel the close, detaches the handlers, restores the columns' null rules, writes the
''' dataset back and disposes it. The handlers and the relaxed AllowDBNull settings are set in the
''' constructor and must be undone before UpdateDatabase runs.
''' </summary>
Public Class InputDataForm
    ''' <summary>
    ''' Dataset owned by this form from construction until closing. It feeds bs_netistDb, is saved
    ''' through the project's DataBaseEditor when the form closes, and is then cleared and disposed.
    ''' </summary>
    Private db As NetistDb.NetistDataSet
    Private prj As GeoProject
    ''' <summary>
    ''' Read once from the options in the constructor. It decides the station columns' headers and
    ''' order, whether DMS formatting is attached, and how the first two coordinate columns are
    ''' parsed.
    ''' </summary>
    Private usedStationCoords As NetistOptions.CoordinateType
    ''' <summary>
    ''' Font for the asterisk that marks disabled observations. It is created in the constructor and
    ''' disposed in the closing handler.
    ''' </summary>
    Private deselectedObsFont As Font
    ''' <summary>
    ''' The order matters here: the options must be on db before usedStationCoords is read, and both
    ''' CustomizeViewInRespectToOptions and ApplySpecialHandlers depend on that field and on the
    ''' options.
    ''' </summary>
    Sub New(ByVal prj As GeoProject)
        InitializeComponent()
        Me.prj = prj
        Me.Text = prj.ProjectName & "-Field Data"
        ' The returned dataset is owned by this form, which disposes it on closing.
        Me.db = prj.DataBaseEditor.LoadDataBase()
        ' CustomizeViewInRespectToOptions reads the project type from db.NetistOptions, so this
        ' assignment must come first.
        Me.db.NetistOptions = prj.ProjectOptions
        Me.usedStationCoords = db.NetistOptions.UsedCoordinateType

        Me.BindComboboxes()
        Me.bs_netistDb.DataSource = Me.db
        ' Mono drops the station list's member, set in the designer while its parent source was still
        ' a type.
        Me.bs_dbStations.DataMember = Me.db.Stations.TableName
        Me.CustomizeViewInRespectToOptions()
        ' Attaches the DMS formatting and the row-error handlers only after the grids are bound
        ' and shaped.
        Me.ApplySpecialHandlers()
        GridEditing.Accommodate(dgv_stations, dgv_stVar, dgv_ts1, dgv_ts2, dgv_gnss, dgv_azim, dgv_lev)

        ' Used only by dgv_ObservationDeselection_PostPaint.
        Me.deselectedObsFont = New Font("Times New Roman", 12, FontStyle.Bold)

    End Sub

    ''' <summary>
    ''' The DMS formatter is attached only for geodetic coordinates. The row handlers added here are
    ''' removed again by RemoveDataRowChangedHandlers before saving.
    ''' </summary>
    Private Sub ApplySpecialHandlers()
        If Me.usedStationCoords = NetistOptions.CoordinateType.Geodetic Then
            AddHandler Me.dgv_stations.CellFormatting, AddressOf Me.dgv_Stations_DMS_CellFormatting
        End If
        PrepareDataRowChangedHandlers()
    End Sub

    ''' <summary>
    ''' Runs once from the constructor. Removed columns and tab pages are also disposed, so nothing
    ''' later may re-add them.
    ''' </summary>
    Private Sub CustomizeViewInRespectToOptions()
        If Me.usedStationCoords = NetistOptions.CoordinateType.Geodetic Then 'Use lat-long instead of Easting, Northing
            ' In geodetic mode, coord1 takes coord2's display position and coord2 is then asked to
            ' sit just after it, so the two coordinates are shown in latitude-then-longitude
            ' order.
            Me.dCol_station_coord1.DisplayIndex = Me.dCol_station_coord2.DisplayIndex
            Me.dCol_station_coord2.DisplayIndex = Me.dCol_station_coord1.DisplayIndex + 1
            Me.dCol_station_coord1.HeaderText = "Latitude (dms)"
            Me.dCol_station_coord2.HeaderText = "Longitude (dms)"
        End If

        If Me.prj.ProjectOptions.HeightMode = NetistOptions.HeightType.Orthometric Then
            Me.dCol_station_coord3.HeaderText = "Orthometric Height (m)"
        End If

        Select Case Me.prj.ProjectOptions.NetistProjectType
            Case NetistOptions.ProjectType.Horizontal
                Me.dCol_ts1_dsValue.HeaderText = "Slope/Horiz. Distance (m)"
                Me.dCol_ts2_dsValue.HeaderText = "Slope/Horiz. Distance (m)"
        End Select

        ' With length weighting, the levelling sd column holds a line length rather than a
        ' standard deviation.
        If Me.prj.ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length Then
            dCol_lev_sd.HeaderText = "Length (km)"
        End If

        ' Horizontal projects keep no height data: the height, geoid and up-variance columns are
        ' removed, and so are the GNSS and levelling tabs.
        If db.NetistOptions.NetistProjectType = NetistOptions.ProjectType.Horizontal Then
            dgv_stations.Columns.Remove(dCol_station_coord3)
            dCol_station_coord3.Dispose()
            dgv_stations.Columns.Remove(dCol_station_geoid)
            dCol_station_geoid.Dispose()
            dgv_stVar.Columns.Remove(dCol_stVar_sdUp)
            dCol_stVar_sdUp.Dispose()

            For Each tp As TabPage In {Me.tbp_gnss, Me.tbp_levelling}
                Me.tbc.TabPages.Remove(tp)
                tp.Dispose()
            Next

        ElseIf db.NetistOptions.NetistProjectType = NetistOptions.ProjectType.Local3d Then
            Me.tbc.TabPages.Remove(tbp_gnss)
            Me.tbp_gnss.Dispose()

            dgv_stations.Columns.Remove(dCol_station_geoid)
            dCol_station_geoid.Dispose()
        End If

        ' The two deflection columns are removed for every project type.
        dgv_stations.Columns.Remove(dCol_station_defNS)
        dCol_station_defNS.Dispose()
        dgv_stations.Columns.Remove(dCol_station_defWE)
        dCol_station_defWE.Dispose()
    End Sub

    ''' <summary>
    ''' Makes the station combo columns show a station's name while storing its id. It also supplies
    ''' fixed lists for the station-type column and the direction-set column.
    ''' </summary>
    Private Sub BindComboboxes()
        Dim atName As String = db.Stations.ColumnName.ColumnName
        Dim idName As String = db.Stations.ColumnId.ColumnName

        'Station Type
        With Me.dCol_station_type
            ' Two-row lookup table: stored value 0 shows "New" and 1 shows "Reference".
            Dim types As DataTable = New DataTable("KNOWN_TYPES")
            types.Columns.Add(New DataColumn("TYPE_ID", GetType(Integer)))
            types.Columns.Add(New DataColumn("TYPE_STRING", GetType(String)))
            types.Rows.Add(0, "New")
            types.Rows.Add(1, "Reference")
            .DataSource = types
            .DisplayMember = "TYPE_STRING"
            .ValueType = GetType(Integer)
            .ValueMember = "TYPE_ID"
        End With

        'TotalStation Set
        With Me.dCol_ts1_dirSet
            ' Keys 1 through 10 map to "Set 1" through "Set 10". ToList gives KeyValuePair items,
            ' whose Key and Value properties serve as value and display members, so choosing "Set
            ' 3" stores 3.
            Dim sets As New Dictionary(Of Integer, String)
            For i As Integer = 1 To 10
                sets.Add(i, "Set " & i)
            Next
            .DataSource = sets.ToList
            .ValueType = GetType(Integer)
            .ValueMember = "Key"
            .DisplayMember = "Value"
        End With

        ' The leading columns of each observation grid are station pickers: one in dgv_stVar,
        ' three in dgv_ts2 and two in each of the others. DirectCast throws if any of those
        ' leading columns is not a DataGridViewComboBoxColumn.
        For Each dgv As DataGridView In {Me.dgv_stVar, Me.dgv_ts1, Me.dgv_ts2, Me.dgv_gnss, Me.dgv_azim, Me.dgv_lev}
            Dim lastStationColumn As Integer = 2
            If dgv Is Me.dgv_stVar Then
                lastStationColumn = 1
            End If
            If dgv Is Me.dgv_ts2 Then
                lastStationColumn = 3
            End If

            For i As Integer = 0 To lastStationColumn - 1
                With DirectCast(dgv.Columns(i), DataGridViewComboBoxColumn)
                    .DisplayMember = atName
                    .ValueMember = idName
                End With
            Next
        Next
    End Sub
    Private Sub InputDataForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        With Me
            .dgv_stations.DoubleBuffered(True)
            .dgv_stVar.DoubleBuffered(True)
            .dgv_ts1.DoubleBuffered(True)
            .dgv_ts2.DoubleBuffered(True)
            .dgv_gnss.DoubleBuffered(True)
            .dgv_azim.DoubleBuffered(True)
            .dgv_lev.DoubleBuffered(True)
        End With
        Me.ManualCenterParent()
    End Sub

#Region "Allow changes only if data is correct"
    ''' <summary>
    ''' As in every CellValidating handler here, bad text is not cancelled. RefreshEdit puts the
    ''' cell's stored value back into the editor, so the typed text is discarded and the user can
    ''' still move on.
    ''' </summary>
    Private Sub dgv_stations_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgv_stations.CellValidating
        With Me.dgv_stations
            Dim dv As Double
            ' The new row and cells that are not being edited are skipped, so only text the user
            ' typed is checked.
            If e.RowIndex = .NewRowIndex Or Not .IsCurrentCellInEditMode Then Return
            Select Case e.ColumnIndex
                Case Me.dCol_stationName.Index
                    If e.FormattedValue = String.Empty Then
                        .RefreshEdit()
                    End If

                Case Me.dCol_station_coord1.Index
                    If Me.usedStationCoords = NetistOptions.CoordinateType.Geodetic Then 'DMS Str
                        ' On success, the editor text is replaced with the parsed number, so the
                        ' cell stores a plain degree value. dgv_Stations_DMS_CellFormatting turns
                        ' it back into DMS for display. The second coordinate uses 180 here
                        ' instead of 90.
                        If Not Degree.TryParseDMS(e.FormattedValue, 90, dv) Then
                            .RefreshEdit()
                        Else
                            .EditingControl.Text = dv.ToString
                        End If
                    Else
                        ' Projected coordinates must parse and be below 1e10. Negative values are
                        ' accepted.
                        If Not (Double.TryParse(e.FormattedValue, dv) AndAlso dv < 10000000000) Then
                            .RefreshEdit()
                        End If
                    End If
                Case Me.dCol_station_coord2.Index
                    If Me.usedStationCoords = NetistOptions.CoordinateType.Geodetic Then 'DMS Str
                        If Not Degree.TryParseDMS(e.FormattedValue, 180, dv) Then
                            .RefreshEdit()
                        Else
                            .EditingControl.Text = dv.ToString
                        End If
                    Else
                        If Not (Double.TryParse(e.FormattedValue, dv) AndAlso dv < 10000000000) Then
                            .RefreshEdit()
                        End If
                    End If
                Case Me.dCol_station_coord3.Index, Me.dCol_station_geoid.Index, Me.dCol_station_defNS.Index, Me.dCol_station_defWE.Index
                    If Not Double.TryParse(e.FormattedValue, dv) Then
                        .RefreshEdit()
                    End If
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Every column except the station picker must parse to a number greater than zero. For
    ''' example, "0" is reverted and "0.005" is kept.
    ''' </summary>
    Private Sub dgv_stVar_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgv_stVar.CellValidating
        With Me.dgv_stVar
            If e.RowIndex = .NewRowIndex Or Not .IsCurrentCellInEditMode Then Return
            If e.ColumnIndex <> Me.dCol_stVar_station.Index Then
                Dim dv As Double
                If Not Double.TryParse(e.FormattedValue, dv) OrElse Not dv > 0 Then
                    .RefreshEdit()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' In dgv_ts1 each value column is immediately followed by its sd column. The value cases write
    ''' to ColumnIndex + 1, and the sd cases read ColumnIndex - 1.
    ''' </summary>
    Private Sub dgv_ts1_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgv_ts1.CellValidating
        Dim dv As Double
        With Me.dgv_ts1
            If e.RowIndex = .NewRowIndex Or Not .IsCurrentCellInEditMode Then Return
            Select Case e.ColumnIndex
                Case Me.dCol_ts1_ih.Index, Me.dCol_ts1_th.Index
                    If Not Double.TryParse(e.FormattedValue, dv) Then
                        .RefreshEdit()
                    End If
                Case Me.dCol_ts1_dirValue.Index, Me.dCol_ts1_zaValue.Index
                    ' AndAlso binds tighter than Or, so this accepts either an empty cell or a
                    ' number within ±400. When a value is entered and its sd cell is still DBNull,
                    ' the sd gets 0.01. For example, typing 123.45 with an empty sd keeps 123.45
                    ' and sets the sd to 0.01, while typing 450 is reverted.
                    If Not (Double.TryParse(e.FormattedValue, dv) AndAlso Math.Abs(dv) <= 400 Or e.FormattedValue = String.Empty) Then
                        .RefreshEdit()
                    ElseIf e.FormattedValue <> String.Empty AndAlso .Item(e.ColumnIndex + 1, e.RowIndex).Value Is DBNull.Value Then
                        .Item(e.ColumnIndex + 1, e.RowIndex).Value = 0.01
                    End If

                Case Me.dCol_ts1_dsValue.Index
                    ' A distance must be positive or left empty, and it gets the same 0.01 default
                    ' sd.
                    If Not (Double.TryParse(e.FormattedValue, dv) AndAlso dv > 0 Or e.FormattedValue = String.Empty) Then
                        .RefreshEdit()
                    ElseIf e.FormattedValue <> String.Empty AndAlso .Item(e.ColumnIndex + 1, e.RowIndex).Value Is DBNull.Value Then
                        .Item(e.ColumnIndex + 1, e.RowIndex).Value = 0.01
                    End If

                Case Me.dCol_ts1_dirSd.Index, Me.dCol_ts1_dsSd.Index, Me.dCol_ts1_zaSd.Index
                    ' An sd may be left empty only while its value cell, one column to the left,
                    ' is DBNull. Otherwise it must be positive. This uses the neighbour's stored
                    ' value, not its editor text, so clearing an sd beside a stored direction is
                    ' reverted.
                    Dim emptystring As Boolean = .Item(e.ColumnIndex - 1, e.RowIndex).Value Is DBNull.Value
                    If Not (Double.TryParse(e.FormattedValue, dv) AndAlso dv > 0 Or (e.FormattedValue = String.Empty And emptystring)) Then
                        .RefreshEdit()
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Follows the same rules as dgv_ts1, with the horizontal angle in place of the direction. The
    ''' same column order is needed: each value is followed by its sd.
    ''' </summary>
    Private Sub dgv_ts2_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgv_ts2.CellValidating
        Dim dv As Double
        With Me.dgv_ts2
            If e.RowIndex = .NewRowIndex Or Not .IsCurrentCellInEditMode Then Return
            Select Case e.ColumnIndex
                Case Me.dCol_ts2_ih.Index, Me.dCol_ts2_th.Index
                    If Not Double.TryParse(e.FormattedValue, dv) Then
                        .RefreshEdit()
                    End If
                Case Me.dCol_ts2_haValue.Index, Me.dCol_ts2_zaValue.Index
                    If Not (Double.TryParse(e.FormattedValue, dv) AndAlso Math.Abs(dv) <= 400 Or e.FormattedValue = String.Empty) Then
                        .RefreshEdit()
                    ElseIf e.FormattedValue <> String.Empty AndAlso .Item(e.ColumnIndex + 1, e.RowIndex).Value Is DBNull.Value Then
                        .Item(e.ColumnIndex + 1, e.RowIndex).Value = 0.01
                    End If
                Case Me.dCol_ts2_dsValue.Index
                    If Not (Double.TryParse(e.FormattedValue, dv) AndAlso dv > 0 Or e.FormattedValue = String.Empty) Then
                        .RefreshEdit()
                    ElseIf e.FormattedValue <> String.Empty AndAlso .Item(e.ColumnIndex + 1, e.RowIndex).Value Is DBNull.Value Then
                        .Item(e.ColumnIndex + 1, e.RowIndex).Value = 0.01
                    End If
                Case Me.dCol_ts2_haSd.Index, Me.dCol_ts2_dsSd.Index, Me.dCol_ts2_zaSd.Index
                    Dim emptystring As Boolean = .Item(e.ColumnIndex - 1, e.RowIndex).Value Is DBNull.Value
                    If Not (Double.TryParse(e.FormattedValue, dv) AndAlso dv > 0 Or (e.FormattedValue = String.Empty And emptystring)) Then
                        .RefreshEdit()
                    End If
            End Select
        End With
    End Sub

    Private Sub dgv_gnss_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgv_gnss.CellValidating
        Dim dv As Double
        With Me.dgv_gnss
            If e.RowIndex = .NewRowIndex Or Not .IsCurrentCellInEditMode Then Return
            Select Case e.ColumnIndex
                ' The dx, dy and dz components may take any sign.
                Case Me.dCol_gnss_dx.Index, Me.dCol_gnss_dy.Index, Me.dCol_gnss_dz.Index
                    If Not Double.TryParse(e.FormattedValue, dv) Then
                        .RefreshEdit()
                    End If
                ' qxx, qyy and qzz must be positive, while qxy, qyz and qxz below may be any
                ' number.
                Case Me.dCol_gnss_qxx.Index, Me.dCol_gnss_qyy.Index, Me.dCol_gnss_qzz.Index
                    If Not (Double.TryParse(e.FormattedValue, dv) AndAlso dv > 0) Then
                        .RefreshEdit()
                    End If
                Case Me.dCol_gnss_qxy.Index, Me.dCol_gnss_qyz.Index, Me.dCol_gnss_qxz.Index
                    If Not (Double.TryParse(e.FormattedValue, dv)) Then
                        .RefreshEdit()
                    End If
            End Select
        End With
    End Sub

    Private Sub dgv_azim_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgv_azim.CellValidating
        Dim dv As Double
        With Me.dgv_azim
            If e.RowIndex = .NewRowIndex Or Not .IsCurrentCellInEditMode Then Return
            Select Case e.ColumnIndex
                Case Me.dCol_azim_value.Index
                    ' An azimuth must lie within ±400, and its sd on the next case must be
                    ' positive.
                    If Not (Double.TryParse(e.FormattedValue, dv) AndAlso Math.Abs(dv) <= 400) Then
                        .RefreshEdit()
                    End If
                Case Me.dCol_azim_sd.Index
                    If Not (Double.TryParse(e.FormattedValue, dv) AndAlso dv > 0) Then
                        .RefreshEdit()
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' A height difference may be any number. The sd column, which holds a length under length
    ''' weighting, must be positive.
    ''' </summary>
    Private Sub dgv_lev_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgv_lev.CellValidating
        Dim dv As Double
        With Me.dgv_lev
            If e.RowIndex = .NewRowIndex Or Not .IsCurrentCellInEditMode Then Return
            Select Case e.ColumnIndex
                Case Me.dCol_lev_value.Index
                    If Not (Double.TryParse(e.FormattedValue, dv)) Then
                        .RefreshEdit()
                    End If
                Case Me.dCol_lev_sd.Index
                    If Not (Double.TryParse(e.FormattedValue, dv) AndAlso dv > 0) Then
                        .RefreshEdit()
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Attached only in geodetic mode. It uses column indexes 2 and 3, which are collection
    ''' positions rather than display positions, so the coordinate columns must stay at those
    ''' indexes. Null and DBNull values fall through to default formatting.
    ''' </summary>
    Private Sub dgv_Stations_DMS_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        If (e.ColumnIndex = 2 Or e.ColumnIndex = 3) AndAlso e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) Then
            Dim degs As Double = CDbl(e.Value)
            e.Value = Degree.Deg2Dms(degs, 5)
            e.FormattingApplied = True
        End If
    End Sub

    ''' <summary>
    ''' Draws an asterisk in the row header of each row whose ObservationSetRow has IsSelected
    ''' False. Every non-new row in these five grids must be bound to a DataRowView over an
    ''' ObservationSetRow, or the casts throw.
    ''' </summary>
    Private Sub dgv_ObservationDeselection_PostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles dgv_ts1.RowPostPaint, dgv_ts2.RowPostPaint, dgv_gnss.RowPostPaint, dgv_azim.RowPostPaint, dgv_lev.RowPostPaint
        Dim dgv As DataGridView = CType(sender, DataGridView)
        ' The new row has no bound data row to read.
        If e.RowIndex = dgv.NewRowIndex Then Exit Sub
        If Not CType(CType(dgv.Rows(e.RowIndex).DataBoundItem, DataRowView).Row, NetistDb.ObservationSetRow).IsSelected Then
            ' Column index -1 gives the row header cell.
            Dim cellDisp As Rectangle = dgv.GetCellDisplayRectangle(-1, e.RowIndex, True)
            ' Rows that carry error text get no asterisk.
            If dgv.Rows(e.RowIndex).ErrorText = String.Empty Then
                Dim stringSize As Size = e.Graphics.MeasureString("*", Me.deselectedObsFont).ToSize
                ' The asterisk is placed 1.3 glyph widths in from the header's right edge and
                ' centred vertically. For example, with a header from x 0 and 41 wide and a glyph
                ' 10 wide, it is drawn at x 28.
                Dim pnt As New PointF(cellDisp.X + cellDisp.Width - stringSize.Width * 1.3F, cellDisp.Y + (cellDisp.Height / 2.0F) - (stringSize.Height / 2.0F))

                e.Graphics.DrawString("*", Me.deselectedObsFont, Brushes.Black, pnt)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double-click on a text cell opens it for editing without selecting its text. Header clicks
    ''' have index -1 and are ignored.
    ''' </summary>
    Private Sub dgv_TextBoxCellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv_lev.CellDoubleClick, dgv_azim.CellDoubleClick, dgv_ts1.CellDoubleClick, dgv_ts2.CellDoubleClick, dgv_gnss.CellDoubleClick, dgv_stations.CellDoubleClick, dgv_stVar.CellDoubleClick
        If e.ColumnIndex < 0 Or e.RowIndex < 0 Then Exit Sub
        If TypeOf CType(sender, DataGridView).Columns(e.ColumnIndex) Is DataGridViewTextBoxColumn Then
            CType(sender, DataGridView).BeginEdit(False)
        End If
    End Sub

    ''' <summary>
    ''' A single click on a combo cell starts the edit and opens its list at once. The cast relies
    ''' on the combo editing control being a ComboBox.
    ''' </summary>
    Private Sub dgv_ComboboxCellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv_lev.CellClick, dgv_azim.CellClick, dgv_ts1.CellClick, dgv_ts2.CellClick, dgv_gnss.CellClick, dgv_stations.CellClick, dgv_stVar.CellClick
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If e.ColumnIndex < 0 Or e.RowIndex < 0 Then Exit Sub
        If TypeOf CType(sender, DataGridView).Columns(e.ColumnIndex) Is DataGridViewComboBoxColumn Then
            dgv.BeginEdit(True)
            CType(dgv.EditingControl, Windows.Forms.ComboBox).DroppedDown = True 'DroppedDown <=> ShowDropDownList
        End If
    End Sub

    ''' <summary>
    ''' Shared by the station and station-variance grids. A ConstraintException is reported as a
    ''' duplicate station, and any other exception type gets no message here.
    ''' </summary>
    Private Sub dgv_stations_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgv_stations.DataError, dgv_stVar.DataError
        If TypeOf e.Exception Is ConstraintException Then
            MsgBox("Duplicate station", MsgBoxStyle.Exclamation)
        End If
    End Sub

    ' The right click's CellMouseClick comes before its menu opens; Mono's grid never raises
    ' CellContextMenuStripNeeded.
    Private Sub Observations_RightClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv_ts1.CellMouseClick, dgv_ts2.CellMouseClick, dgv_gnss.CellMouseClick, dgv_lev.CellMouseClick, dgv_azim.CellMouseClick
        ' An existing selection is kept, so the context menu acts on every selected row. Only when
        ' nothing is selected does the clicked row become the selection.
        If e.RowIndex < 0 Or e.ColumnIndex < 0 Or e.Button <> MouseButtons.Right Then Exit Sub
        With CType(sender, DataGridView)
            If .SelectedRows.Count = 0 Then
                .Rows(e.RowIndex).Selected = True
            End If
        End With
    End Sub

    Private Sub DisableObservationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DisableObservationToolStripMenuItem.Click
        ' The menu's SourceControl is the grid that opened it, so one menu serves all five
        ' observation grids.
        Dim dgv As DataGridView = CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl
        For Each row As DataGridViewRow In dgv.SelectedRows
            If Not row.IsNewRow Then
                ' Disabling only clears IsSelected on the data row. The row stays in the data, and
                ' the post-paint handler marks it with an asterisk.
                CType(CType(row.DataBoundItem, DataRowView).Row, NetistDb.ObservationSetRow).IsSelected = False
            End If
        Next
    End Sub

    Private Sub EnableObservationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnableObservationToolStripMenuItem.Click
        Dim dgv As DataGridView = CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl
        For Each row As DataGridViewRow In dgv.SelectedRows
            If Not row.IsNewRow Then
                ' Sets IsSelected back to True, which undoes the disable and removes the asterisk.
                CType(CType(row.DataBoundItem, DataRowView).Row, NetistDb.ObservationSetRow).IsSelected = True
            End If
        Next
    End Sub

    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItem.Click
        Dim dgv As DataGridView = CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl
        For Each row As DataGridViewRow In dgv.SelectedRows
            If Not row.IsNewRow Then
                ' Deleted through its data row, which Mono's Rows.Remove leaves in place, once no
                ' cell is current: Mono's grid would commit an edit on the row after its deletion.
                dgv.CurrentCell = Nothing
                ' Deleting through the DataRowView deletes the underlying DataRow.
                CType(row.DataBoundItem, DataRowView).Delete()
            End If
        Next
    End Sub
#End Region

#Region "Validation"
    Private Sub InputDataForm_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' The grid being edited commits its cell (Mono implements no ContainerControl.Validate), and
        ' EndEdit commits the pending row edit. This lets the RowChanged handlers run and HasErrors
        ' include the last change.
        If TypeOf Me.ActiveControl Is IDataGridViewEditingControl Then CType(Me.ActiveControl, IDataGridViewEditingControl).EditingControlDataGridView.EndEdit()
        ' Commits any pending row on the dataset's binding source, so the handlers' checks cover
        ' it too.
        Me.bs_netistDb.EndEdit()


        ' HasErrors reflects the row and column errors set by the RowChanged handlers.
        If Me.db.HasErrors Then
            Dim msgresult As DialogResult = MessageBox.Show("Errors in Data. Do you want Netist to remove them?", "Failed to exit", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If msgresult = Windows.Forms.DialogResult.Yes Then
                For Each dt As DataTable In db.Tables
                    ' GetErrors returns an array, so deleting its rows inside the loop does not
                    ' disturb the enumeration.
                    For Each dr As DataRow In dt.GetErrors
                        dr.Delete()
                    Next
                Next

            ElseIf msgresult = Windows.Forms.DialogResult.No Then
                ' The dialog offers only Yes and No, so No keeps the form open with the dataset
                ' untouched.
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' Handlers are removed and AllowDBNull is set back to False before saving. Rows with a
        ' missing station carry a column error, so on the Yes path they have already been deleted
        ' by this point.
        Me.RemoveDataRowChangedHandlers()
        Me.prj.DataBaseEditor.UpdateDatabase(db)
        ' The dataset is cleared and disposed after saving, so this form cannot be reused once
        ' closed.
        db.Clear()
        db.Dispose()
        deselectedObsFont.Dispose()
    End Sub

    ''' <summary>
    ''' Relaxing AllowDBNull on the at and target columns lets a row be committed without a station.
    ''' ObservationRowChanged then flags it with a column error instead of the constraint rejecting
    ''' it.
    ''' </summary>
    Private Sub PrepareDataRowChangedHandlers()
        For Each ot As NetistDb.ObservationSetTable In db.Tables.OfType(Of NetistDb.ObservationSetTable)

            ot.ColumnAt.AllowDBNull = True 'Just to act as disabled
            ot.ColumnTarget.AllowDBNull = True
            AddHandler ot.RowChanged, AddressOf Me.ObservationRowChanged
            AddHandler ot.RowDeleted, AddressOf Me.ObservationErrorAbleRowDeleted

        Next
        AddHandler db.TSDirectionSets.RowChanged, AddressOf Me.TSDirectionSetRowChanged
        AddHandler db.TSHorizontalAngleSets.RowChanged, AddressOf Me.TSHorAngleSetRowChanged
    End Sub

    ''' <summary>
    ''' Undoes everything PrepareDataRowChangedHandlers did. It must run before UpdateDatabase.
    ''' </summary>
    Private Sub RemoveDataRowChangedHandlers()
        For Each ot As NetistDb.ObservationSetTable In db.Tables.OfType(Of NetistDb.ObservationSetTable)
            ot.ColumnAt.AllowDBNull = False
            ot.ColumnTarget.AllowDBNull = False

            RemoveHandler ot.RowChanged, AddressOf Me.ObservationRowChanged
            RemoveHandler ot.RowDeleted, AddressOf Me.ObservationErrorAbleRowDeleted
        Next
        RemoveHandler db.TSDirectionSets.RowChanged, AddressOf Me.TSDirectionSetRowChanged
        RemoveHandler db.TSHorizontalAngleSets.RowChanged, AddressOf Me.TSHorAngleSetRowChanged
    End Sub

    ''' <summary>
    ''' Each missing station sets an error on its own column, and a present station clears that
    ''' column's error. The row error is cleared unless both stations are present and equal. For
    ''' example, At 5 and Target 5 give the row error while both column errors stay empty.
    ''' </summary>
    Private Sub ObservationRowChanged(sender As Object, e As DataRowChangeEventArgs)
        Dim tmp_Obs As NetistDb.ObservationSetRow = CType(e.Row, NetistDb.ObservationSetRow)
        Dim tmp_ObsSet As NetistDb.ObservationSetTable = CType(tmp_Obs.Table, NetistDb.ObservationSetTable)
        'Check for null stations
        If tmp_Obs.IsNullAtStation Then
            tmp_Obs.SetColumnError(tmp_ObsSet.ColumnAt, "At station not specified")
        Else
            tmp_Obs.SetColumnError(tmp_ObsSet.ColumnAt, String.Empty)
        End If
        If tmp_Obs.IsNullTargetStation Then
            tmp_Obs.SetColumnError(tmp_ObsSet.ColumnTarget, "Target station not specified")
        Else
            tmp_Obs.SetColumnError(tmp_ObsSet.ColumnTarget, String.Empty)
        End If
        'Check that T-S are not the same
        If Not (tmp_Obs.IsNullAtStation Or tmp_Obs.IsNullTargetStation) Then
            If tmp_Obs.AtStationId = tmp_Obs.TargetStationId Then
                tmp_Obs.RowError = "At and Target station have the same name"
                Exit Sub
            End If
        End If
        tmp_Obs.RowError = String.Empty
    End Sub

    ''' <summary>
    ''' A direction set with no direction, distance or zenith value gets a row error, and the method
    ''' returns.
    ''' </summary>
    Private Sub TSDirectionSetRowChanged(sender As Object, e As DataRowChangeEventArgs)
        Dim tmp_tsSet As NetistDb.TSDirectionSetRow = CType(e.Row, NetistDb.TSDirectionSetRow)
        Dim tmp_TsObs As NetistDb.TSDirectionSetTable = db.TSDirectionSets
        'Make sure there is at least one observation
        If Not tmp_tsSet.DirectionValue.HasValue Then
            If Not tmp_tsSet.DistanceValue.HasValue Then
                If Not tmp_tsSet.ZenithValue.HasValue Then
                    tmp_tsSet.RowError = "Does not contain at least one total station observation"
                    Exit Sub
                End If
            End If
        End If
        ' Otherwise the row error is cleared only while the row reports no errors at all.
        If Not tmp_tsSet.HasErrors Then
            tmp_tsSet.RowError = String.Empty
        End If

    End Sub
    Private Sub TSHorAngleSetRowChanged(sender As Object, e As DataRowChangeEventArgs)
        'Firstly check that observations exist
        Dim tmp_tsSet As NetistDb.TSHorizontalAngleSetRow = CType(e.Row, NetistDb.TSHorizontalAngleSetRow)
        Dim tmp_tsSetTable As NetistDb.TSHorizontalAngleSetTable = db.TSHorizontalAngleSets
        ' Captured once. The backsight matters only when a horizontal angle is present.
        Dim NoBackSightSpecified As Boolean = Not tmp_tsSet.BackSightStationId.HasValue

        If Not tmp_tsSet.HorizontalAngleValue.HasValue AndAlso Not tmp_tsSet.DistanceValue.HasValue AndAlso Not tmp_tsSet.ZenithValue.HasValue Then
            tmp_tsSet.RowError = "Does not contain at least one total station observation"
        ElseIf Not tmp_tsSet.HasErrors Then
            tmp_tsSet.RowError = String.Empty
        End If

        'Now Check if the required Backsight is specified and that it is not one of the other stations
        If tmp_tsSet.HorizontalAngleValue.HasValue Then
            If NoBackSightSpecified Then
                tmp_tsSet.SetColumnError(tmp_tsSetTable.ColumnHorAngleBackSight, "Backsight station needed")
                Exit Sub
            ElseIf Not (tmp_tsSet.IsNullAtStation Or tmp_tsSet.IsNullTargetStation) Then
                ' These comparisons are Boolean?, and a Nothing result counts as False in OrElse.
                ' For example, At 3, Target 7 and Backsight 3 give "Backsight station invalid".
                Dim AtStationEqBs As Boolean? = tmp_tsSet.AtStationId = tmp_tsSet.BackSightStationId
                Dim TguStationEqBs As Boolean? = tmp_tsSet.TargetStationId = tmp_tsSet.BackSightStationId

                If AtStationEqBs OrElse TguStationEqBs Then
                    tmp_tsSet.SetColumnError(tmp_tsSetTable.ColumnHorAngleBackSight, "Backsight station invalid")
                    Exit Sub
                End If
            End If
        End If
        ' This is reached with no angle, with a valid backsight, or when a station is missing, and
        ' it clears the backsight column error.
        tmp_tsSet.SetColumnError(tmp_tsSetTable.ColumnHorAngleBackSight, String.Empty)
    End Sub

    ''' <summary>
    ''' Clears a deleted row's error, so deleted observation rows do not count toward HasErrors or
    ''' GetErrors in the closing check.
    ''' </summary>
    Private Sub ObservationErrorAbleRowDeleted(sender As Object, e As DataRowChangeEventArgs)
        e.Row.RowError = String.Empty
    End Sub

#End Region
End Class
