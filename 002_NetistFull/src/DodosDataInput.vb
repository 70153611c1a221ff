''' <summary>
''' Edits a project's field data (stations plus spirit, trigonometric and GPS levelling
''' observations) in four grids that all bind through one BindingSource to the project's dataset.
''' The constructor sets number formats and, for non-projected coordinates, a
''' degrees-minutes-seconds display. Load then binds each grid's columns to its own table, and the
''' station pickers in the observation grids store station ids. While the form is open, the
''' observation tables accept null stations, a RowChanged handler records missing or identical
''' At/Target stations as errors, and each grid's CellValidating handler reverts typed text that is
''' not a number or is out of range. Closing commits pending edits, then either deletes rows in
''' error or cancels the close, and finally restores the null rules and detaches the handlers.
''' </summary>
Public Class DodosDataInput

    ''' <summary>
    ''' The project's dataset, shared with the project; rows edited here are the project's own data,
    ''' not a copy made by this form.
    ''' </summary>
    Private db As NetistDb.DodosDataSet
    ''' <summary>
    ''' Single BindingSource over the whole dataset; every grid uses it as DataSource and picks its
    ''' table through DataMember, so one EndEdit on closing commits them all.
    ''' </summary>
    Private bs As BindingSource
    Private project As DodosProject
    Private sel() As Boolean
    ''' <summary>
    ''' Font used only to measure and draw the "*" marker in row headers; created here and disposed
    ''' when the form closes.
    ''' </summary>
    Private fontz As Font

    Public Sub New(ByVal project As DodosProject)
        MyBase.New()
        Me.InitializeComponent()
        Me.project = project
        Me.db = project.DatabaseData
        Me.Text = project.ProjectName & "-Field Data"

        ' Double buffering is switched on for all four grids so that repainting (including the
        ' custom row-header markers) does not flicker.
        ExtensionMethods.DoubleBuffered(dgv_gpsLev, True)
        ExtensionMethods.DoubleBuffered(dgv_spiritLev, True)
        ExtensionMethods.DoubleBuffered(dgv_trigLev, True)
        ExtensionMethods.DoubleBuffered(dgv_stations, True)

        bs = New BindingSource With {.DataSource = Me.db}

        ' Handlers are attached before any grid is bound, so rows the user adds are checked from
        ' the first one.
        PrepareDataRowChangedHandlers()

        fontz = New Font("Microsoft San Serif", 12, FontStyle.Regular)

        ' Geodetic projects format only columns 2 to 4 as plain numbers, because columns 5 and 6
        ' get a DMS text instead. Any other coordinate type formats every column from 2 on, so
        ' 1.234567 shows as 1.2346 and 2.5 as 2.5.
        If project.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
            For Each col As DataGridViewColumn In Me.dgv_stations.Columns
                If col.Index > 1 And col.Index < 5 Then
                    col.DefaultCellStyle.Format = "0.####"
                End If
            Next
        Else
            For Each col As DataGridViewColumn In Me.dgv_stations.Columns
                If col.Index > 1 Then
                    col.DefaultCellStyle.Format = "0.####"
                End If
            Next
        End If

        ' Columns 0 and 1 of each observation grid are the station combo boxes, so number
        ' formatting starts at column 2.
        For Each col As DataGridViewColumn In Me.dgv_spiritLev.Columns
            If col.Index > 1 Then
                col.DefaultCellStyle.Format = "0.####"
            End If
        Next

        For Each col As DataGridViewColumn In Me.dgv_trigLev.Columns
            If col.Index > 1 Then
                col.DefaultCellStyle.Format = "0.####"
            End If
        Next

        For Each col As DataGridViewColumn In Me.dgv_gpsLev.Columns
            If col.Index > 1 Then
                col.DefaultCellStyle.Format = "0.####"
            End If
        Next

        ' The DMS display is attached for every coordinate type except Projected. It is a runtime
        ' AddHandler, unlike the Handles clauses elsewhere, because it depends on the project
        ' option.
        If Not project.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Projected Then
            AddHandler dgv_stations.CellFormatting, AddressOf Me.dgv_DMS_CellFormatting
        End If
        GridEditing.Accommodate(dgv_stations, dgv_spiritLev, dgv_trigLev, dgv_gpsLev)
    End Sub

    ''' <summary>
    ''' The order matters here: commit edits, test errors, delete or cancel, and only then restore
    ''' AllowDBNull. Setting AllowDBNull back to False while an observation row still holds a null
    ''' station would fail, so rows in error are deleted first.
    ''' </summary>
    Private Sub meclosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The grid being edited and EndEdit push a cell still in edit into the dataset first, so
        ' HasErrors also sees the last edit (Mono implements no ContainerControl.Validate).
        If TypeOf Me.ActiveControl Is IDataGridViewEditingControl Then CType(Me.ActiveControl, IDataGridViewEditingControl).EditingControlDataGridView.EndEdit()
        bs.EndEdit()
        If db.HasErrors Then
            ' YesNo gives only two outcomes. Yes deletes the rows in error and lets the form
            ' close, and No cancels the close and leaves every handler and setting in place for
            ' further editing.
            Dim result As DialogResult = MessageBox.Show("Errors in Data. Do you want Netist to remove them?", "Failed to exit", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = Windows.Forms.DialogResult.Yes Then
                ' Only rows in the observation tables are deleted. GetErrors returns an array, so
                ' deleting rows while looping over it does not disturb the loop.
                For Each ta As NetistDb.ObservationSetTable In db.Tables.OfType(Of NetistDb.ObservationSetTable)
                    For Each erow As DataRow In ta.GetErrors
                        erow.Delete()
                    Next
                Next
            ElseIf result = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        RemoveDataRowChangedHandlers()
        bs.Dispose()

        fontz.Dispose()
        ' The project is told to refresh its view only after a close has been accepted, so it sees
        ' the edited data.
        project.UpdateView()
    End Sub

    ''' <summary>
    ''' Columns are bound on Load rather than in the constructor, so the DataPropertyName settings
    ''' are in place before each grid receives its DataSource.
    ''' </summary>
    Private Sub DodosProject_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BindStations2Dgv()
        Me.BindSpiritLevelling2Dgv()
        Me.BindTrigonometricLevelling2Dgv()
        Me.BindGpsLevelling2Dgv()
        ExtensionMethods.ManualCenterParent(Me)
    End Sub

    ''' <summary>
    ''' AutoGenerateColumns is False so that only the designer columns appear. Each one is tied to a
    ''' table column by name, and the grid is attached to the BindingSource last.
    ''' </summary>
    Private Sub BindStations2Dgv()
        dgv_stations.AutoGenerateColumns = False
        ' Set up combobox column values
        Me.dgv_stations_Name.DataPropertyName = db.Stations.ColumnName.ColumnName
        Me.dgv_stations_Type.DataPropertyName = db.Stations.ColumnKnown.ColumnName
        ' The Type combo shows "New" or "Reference" but writes the dictionary key into the Known
        ' column. Picking "Reference" stores 1, and picking "New" stores 0.
        Dim stationtype As New Dictionary(Of Integer, String)
        stationtype.Add(0, "New")
        stationtype.Add(1, "Reference")
        dgv_stations_Type.DataSource = stationtype.ToList
        dgv_stations_Type.ValueMember = "Key"
        dgv_stations_Type.DisplayMember = "Value"

        ' Set up iteration values
        Me.dgv_stations_Height.DataPropertyName = db.Stations.ColumnHeight.ColumnName
        Me.dgv_stations_heightSd.DataPropertyName = db.Stations.ColumnHeightSd.ColumnName
        Me.dgv_stations_approx1.DataPropertyName = db.Stations.ColumnCoordinate1.ColumnName
        Me.dgv_stations_approx2.DataPropertyName = db.Stations.ColumnCoordinate2.ColumnName
        ' Only the header texts change with the coordinate type; both columns stay bound to
        ' Coordinate1 and Coordinate2 in every case.
        If project.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Projected Then
            Me.dgv_stations_approx1.HeaderText = "Easting (m)"
            Me.dgv_stations_approx2.HeaderText = "Northing (m)"
        ElseIf project.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
            Me.dgv_stations_approx1.HeaderText = "Latitude (dms)"
            Me.dgv_stations_approx2.HeaderText = "Longitude (dms)"
        End If

        Me.dgv_stations_geoid.DataPropertyName = db.Stations.ColumnGeoidN.ColumnName
        ' Set the data source to the master table
        Me.dgv_stations.DataSource = bs
        Me.dgv_stations.DataMember = db.Stations.TableName
    End Sub

    Private Sub BindSpiritLevelling2Dgv()
        dgv_spiritLev.AutoGenerateColumns = False
        GetDataBoundComboBox(dgv_spiritLev_from, db.SpiritLevelling.ColumnAt.ColumnName)
        GetDataBoundComboBox(dgv_spiritLev_to, db.SpiritLevelling.ColumnTarget.ColumnName)

        dgv_spiritLev_value.DataPropertyName = db.SpiritLevelling.ColumnLevellingValue.ColumnName
        dgv_spiritLev_sd.DataPropertyName = db.SpiritLevelling.ColumnLevellingSd.ColumnName
        ' The same Sd column holds either a traverse length or a standard deviation, depending on
        ' the levelling weight option. Only the header tells the user which one it is.
        If project.ProjectOptions.UsedLevellingSdType = Netistoptions.LevellingWeightType.Length Then
            dgv_spiritLev_sd.HeaderText = "Traverse Length (km)"
        ElseIf project.ProjectOptions.UsedLevellingSdType = Netistoptions.LevellingWeightType.StandardDeviation Then
            dgv_spiritLev_sd.HeaderText = "Sd (m)"
        End If
        Me.dgv_spiritLev.DataSource = bs
        Me.dgv_spiritLev.DataMember = db.SpiritLevelling.TableName
    End Sub

    Private Sub BindTrigonometricLevelling2Dgv()
        dgv_trigLev.AutoGenerateColumns = False
        GetDataBoundComboBox(dgv_trigLev_from, db.TrigLevelling.ColumnAt.ColumnName)
        GetDataBoundComboBox(dgv_trigLev_to, db.TrigLevelling.ColumnTarget.ColumnName)

        dgv_trigLev_ih.DataPropertyName = db.TrigLevelling.ColumnInstrumentHeight.ColumnName
        dgv_trigLev_th.DataPropertyName = db.TrigLevelling.ColumnTargetHeight.ColumnName
        dgv_trigLev_dsValue.DataPropertyName = db.TrigLevelling.ColumnDistanceValue.ColumnName
        dgv_trigLev_dsSd.DataPropertyName = db.TrigLevelling.ColumnDistanceSd.ColumnName
        dgv_trigLev_zenValue.DataPropertyName = db.TrigLevelling.ColumnZenithValue.ColumnName
        dgv_trigLev_zenSd.DataPropertyName = db.TrigLevelling.ColumnZenithSd.ColumnName
        Me.dgv_trigLev.DataSource = bs
        Me.dgv_trigLev.DataMember = db.TrigLevelling.TableName
    End Sub

    Private Sub BindGpsLevelling2Dgv()
        dgv_gpsLev.AutoGenerateColumns = False
        GetDataBoundComboBox(dgv_gpsLev_from, db.GpsLevelling.ColumnAt.ColumnName)
        GetDataBoundComboBox(dgv_gpsLev_To, db.GpsLevelling.ColumnTarget.ColumnName)

        dgv_gpsLev_dh.DataPropertyName = db.GpsLevelling.ColumnDhValue.ColumnName
        dgv_gpsLev_dhSd.DataPropertyName = db.GpsLevelling.ColumnDhSd.ColumnName
        dgv_gpsLev_dN.DataPropertyName = db.GpsLevelling.ColumnDN.ColumnName
        dgv_gpsLev_dNSd.DataPropertyName = db.GpsLevelling.ColumnDNSd.ColumnName
        Me.dgv_gpsLev.DataSource = bs
        Me.dgv_gpsLev.DataMember = db.GpsLevelling.TableName
    End Sub

    ''' <summary>
    ''' Each station combo box lists the rows of the Stations default view, shows the station name
    ''' and stores the station id. For example, a station with Id 7 named "A" displays as "A", but 7
    ''' is written into the observation's At or Target column.
    ''' </summary>
    Private Sub GetDataBoundComboBox(ByVal col As DataGridViewComboBoxColumn, ByVal dataPropertyName As String)
        col.DataSource = db.Stations.DefaultView
        col.DataPropertyName = dataPropertyName
        col.DisplayMember = db.Stations.ColumnName.ColumnName
        col.ValueMember = db.Stations.ColumnId.ColumnName
    End Sub

    ''' <summary>
    ''' AllowDBNull is relaxed on At and Target so that a new grid row can exist before both
    ''' stations are chosen. ObservationRowChanged reports the missing station as an error rather
    ''' than the table refusing the row.
    ''' </summary>
    Private Sub PrepareDataRowChangedHandlers()
        For Each t As NetistDb.ObservationSetTable In db.Tables.OfType(Of NetistDb.ObservationSetTable)
            t.ColumnAt.AllowDBNull = True
            t.ColumnTarget.AllowDBNull = True
            AddHandler t.RowChanged, AddressOf ObservationRowChanged
            AddHandler t.RowDeleted, AddressOf ObservationRowDeleted
        Next
    End Sub

    ''' <summary>
    ''' This undoes PrepareDataRowChangedHandlers for the same tables and must be called only once
    ''' no observation row holds a null At or Target.
    ''' </summary>
    Private Sub RemoveDataRowChangedHandlers()
        For Each t As NetistDb.ObservationSetTable In db.Tables.OfType(Of NetistDb.ObservationSetTable)
            t.ColumnAt.AllowDBNull = False
            t.ColumnTarget.AllowDBNull = False
            RemoveHandler t.RowChanged, AddressOf ObservationRowChanged
            RemoveHandler t.RowDeleted, AddressOf ObservationRowDeleted
        Next
    End Sub

    ''' <summary>
    ''' This runs after every committed change to an observation row. It rebuilds all three errors
    ''' each time, so fixing a value also clears its earlier message, and db.HasErrors on closing
    ''' reflects the current state.
    ''' </summary>
    Private Sub ObservationRowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
        Dim row As NetistDb.ObservationSetRow = CType(e.Row, NetistDb.ObservationSetRow)
        Dim table As NetistDb.ObservationSetTable = CType(row.Table, NetistDb.ObservationSetTable)

        If row.IsNullAtStation Then
            row.SetColumnError(table.ColumnAt, "At station not specified")
        Else
            ' An empty string clears the column error that an earlier change may have set.
            row.SetColumnError(table.ColumnAt, String.Empty)
        End If

        If row.IsNullTargetStation Then
            row.SetColumnError(table.ColumnTarget, "Target station not specified")
        Else
            row.SetColumnError(table.ColumnTarget, String.Empty)
        End If

        ' The same-station test is made only when both stations are present. For example, At = 3
        ' and Target = 3 sets the row error, while At = 3 and Target null gives only the Target
        ' column error.
        If Not (row.IsNullAtStation Or row.IsNullTargetStation) AndAlso row.AtStationId = row.TargetStationId Then
            row.RowError = "At and Target station have the same name"
        Else
            row.RowError = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' The error on a deleted row is cleared so that it no longer counts towards db.HasErrors.
    ''' </summary>
    Private Sub ObservationRowDeleted(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
        e.Row.RowError = String.Empty
    End Sub

    ''' <summary>
    ''' Typed text is rejected by RefreshEdit, which reloads the cell's stored value into the
    ''' editor, rather than by setting e.Cancel. The user can therefore leave the cell, and the bad
    ''' text is simply dropped.
    ''' </summary>
    Private Sub dgv_stations_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv_stations.CellValidating
        If (e.RowIndex = dgv_stations.NewRowIndex) Or Not dgv_stations.IsCurrentCellInEditMode Then Exit Sub

        Dim cell As DataGridViewCell = dgv_stations.Item(e.ColumnIndex, e.RowIndex)

        ' Columns 0 and 1 are the name and type columns and are not checked as numbers.
        If e.ColumnIndex = 0 OrElse e.ColumnIndex = 1 Then Exit Sub

        Dim doubleValue As Double
        Dim value As String = e.FormattedValue.ToString()

        ' Empty text counts as valid, but doubleValue then stays 0. So in column 3 an empty entry
        ' fails the "> 0" check and is reverted too. For example, "abc" is reverted, "-2" in
        ' column 3 is reverted, and "0.5" is kept.
        If Not (Double.TryParse(value, doubleValue) Or value = "") Then
            dgv_stations.RefreshEdit()
        ElseIf e.ColumnIndex = 3 AndAlso doubleValue <= 0.0 Then
            dgv_stations.RefreshEdit()
        End If

        ' For columns 5 and 6, e.FormattedValue still holds what the user typed, even if
        ' RefreshEdit ran above. A DMS string that Double.TryParse rejected is therefore parsed
        ' here, and on success its decimal-degree result replaces the editor text, so a number is
        ' what gets committed.
        If Me.project.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
            If e.ColumnIndex = 5 Then
                If Degree.TryParseDMS(CStr(e.FormattedValue), 90, doubleValue) Then
                    dgv_stations.EditingControl.Text = doubleValue.ToString
                Else
                    dgv_stations.RefreshEdit()
                End If
            ElseIf e.ColumnIndex = 6 Then
                If Degree.TryParseDMS(CStr(e.FormattedValue), 180, doubleValue) Then
                    dgv_stations.EditingControl.Text = doubleValue.ToString
                Else
                    dgv_stations.RefreshEdit()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' A left click on empty grid space clears both the selection and the current cell.
    ''' </summary>
    Private Sub dgv_stations_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgv_stations.MouseUp
        If e.Button = MouseButtons.Left Then
            If dgv_stations.HitTest(e.X, e.Y).Type = DataGridViewHitTestType.None Then
                dgv_stations.ClearSelection()
                dgv_stations.CurrentCell = Nothing
            End If
        End If
    End Sub

    Private Sub dgv_spiritLev_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv_spiritLev.CellValidating
        Dim cell As DataGridViewCell = dgv_spiritLev.Item(e.ColumnIndex, e.RowIndex)

        ' The new-row placeholder and cells that are not being edited are skipped, so only text
        ' the user actually typed is checked.
        If dgv_spiritLev.Rows(e.RowIndex).IsNewRow OrElse Not cell.IsInEditMode Then Exit Sub


        If e.ColumnIndex = 0 OrElse e.ColumnIndex = 1 Then Exit Sub

        Dim doubleValue As Double
        Dim value As String = e.FormattedValue.ToString()

        ' Column 3 (the Sd or traverse-length column) must be greater than 0, and an empty entry
        ' there is reverted as well.
        If Not (Double.TryParse(value, doubleValue) Or value = "") Then
            dgv_spiritLev.RefreshEdit()
        ElseIf e.ColumnIndex = 3 AndAlso doubleValue <= 0.0 Then
            dgv_spiritLev.RefreshEdit()
        End If
    End Sub

    Private Sub dgv_trigLev_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv_trigLev.CellValidating
        Dim cell As DataGridViewCell = dgv_trigLev.Item(e.ColumnIndex, e.RowIndex)

        If dgv_trigLev.Rows(e.RowIndex).IsNewRow OrElse Not cell.IsInEditMode Then Exit Sub

        If e.ColumnIndex = 0 OrElse e.ColumnIndex = 1 Then Exit Sub

        Dim doubleValue As Double
        Dim value As String = e.FormattedValue.ToString()

        ' These checks are separate Ifs rather than ElseIfs. A failed parse leaves doubleValue at
        ' 0, which then also fails the column 4, 5 and 7 tests; reverting twice leaves the same
        ' stored value.
        If Not (Double.TryParse(value, doubleValue) Or value = "") Then
            dgv_trigLev.RefreshEdit()
        End If

        If e.ColumnIndex = 4 AndAlso doubleValue <= 0.0 Then
            dgv_trigLev.RefreshEdit()
        End If

        If (e.ColumnIndex = 5 Or e.ColumnIndex = 7) AndAlso doubleValue <= 0.0 Then
            dgv_trigLev.RefreshEdit()
        End If

        ' Column 6 accepts any value within ±400. For example, 401 is reverted, while -399.9 and 0
        ' are kept.
        If e.ColumnIndex = 6 AndAlso Math.Abs(doubleValue) > 400.0 Then
            dgv_trigLev.RefreshEdit()
        End If

    End Sub

    Private Sub dgv_gpsLev_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv_gpsLev.CellValidating

        Dim cell As DataGridViewCell = dgv_gpsLev.Item(e.ColumnIndex, e.RowIndex)

        If dgv_gpsLev.Rows(e.RowIndex).IsNewRow OrElse Not cell.IsInEditMode Then Exit Sub

        If e.ColumnIndex = 0 OrElse e.ColumnIndex = 1 Then Exit Sub

        Dim doubleValue As Double
        Dim value As String = e.FormattedValue.ToString()

        If Not (Double.TryParse(value, doubleValue) Or value = "") Then
            dgv_gpsLev.RefreshEdit()
        ElseIf (e.ColumnIndex = 3 Or e.ColumnIndex = 5) AndAlso doubleValue <= 0.0 Then
            dgv_gpsLev.RefreshEdit()
        End If

    End Sub

    ''' <summary>
    ''' Only a constraint failure gets a message. Because this handler exists, other data errors
    ''' raised by the grid show nothing.
    ''' </summary>
    Private Sub dgv_stations_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgv_stations.DataError
        If TypeOf e.Exception Is ConstraintException Then
            MsgBox("Duplicate station", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub Disable(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisableObservationToolStripMenuItem.Click, DisableObservationToolStripMenuItem1.Click, DisableObservationToolStripMenuItem2.Click
        ' The same menu items serve all three observation grids. The grid is found from the menu's
        ' SourceControl, so each action applies to the grid that was right-clicked.
        Dim dgv As DataGridView = CType(CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl, DataGridView)
        For Each row As DataGridViewRow In dgv.SelectedRows
            If Not row.IsNewRow Then
                Dim bndrow As DataRow = CType(row.DataBoundItem, DataRowView).Row
                ' Setting IsSelected to False marks the observation as disabled. The RowPostPaint
                ' handlers then draw a "*" in its row header.
                CType(bndrow, NetistDb.ObservationSetRow).IsSelected = False
            End If
        Next
    End Sub
    Private Sub Enable(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableObservationToolStripMenuItem.Click, EnableObservationToolStripMenuItem1.Click, EnableObservationToolStripMenuItem2.Click
        Dim dgv As DataGridView = CType(CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl, DataGridView)
        For Each row As DataGridViewRow In dgv.SelectedRows
            If Not row.IsNewRow Then
                Dim bndrow As DataRow = CType(row.DataBoundItem, DataRowView).Row
                CType(bndrow, NetistDb.ObservationSetRow).IsSelected = True
            End If
        Next
    End Sub
    Private Sub DeleteObs(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteObservationToolStripMenuItem.Click, DeleteObservationToolStripMenuItem1.Click, DeleteObservationToolStripMenuItem2.Click
        Dim dgv As DataGridView = CType(CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl, DataGridView)

        For Each row As DataGridViewRow In dgv.SelectedRows
            If Not row.IsNewRow Then
                ' Deleting the bound DataRow fires ObservationRowDeleted; Mono's Rows.Remove leaves
                ' that row in place. No cell is current first: Mono's grid would commit an edit on
                ' the row after its deletion.
                dgv.CurrentCell = Nothing
                CType(row.DataBoundItem, DataRowView).Delete()
            End If
        Next
    End Sub
    ''' <summary>
    ''' This handler has no code of its own for header cells or non-right clicks; the existing
    ''' comment covers the selection behaviour.
    ''' </summary>
    Private Sub Observations_RightClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv_spiritLev.CellMouseClick, dgv_trigLev.CellMouseClick, dgv_gpsLev.CellMouseClick
        ' Header cells and other buttons are ignored. A right-click on a grid with nothing selected
        ' selects the row under the cursor, so the menu actions have a target. Its CellMouseClick
        ' comes before the menu opens; Mono's grid never raises CellContextMenuStripNeeded.
        If e.RowIndex < 0 Or e.ColumnIndex < 0 Or e.Button <> MouseButtons.Right Then

        ElseIf CType(sender, DataGridView).SelectedRows.Count = 0 Then
            CType(sender, DataGridView).Rows(e.RowIndex).Selected = True
        End If
    End Sub
    ''' <summary>
    ''' The grid row's DataBoundItem is a DataRowView over the table row. Callers skip the new-row
    ''' index, which has no bound row.
    ''' </summary>
    Private Function GetBoundDataRow(ByVal dgv As DataGridView, ByVal dgvRowIndex As Integer) As DataRow
        Dim drv As DataRowView = dgv.Rows(dgvRowIndex).DataBoundItem
        Return drv.Row
    End Function

    Private Sub dgv_spiritLev_RowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles dgv_spiritLev.RowPostPaint
        If Not e.RowIndex = dgv_spiritLev.NewRowIndex Then
            Dim row As NetistDb.LevellingSetRow = CType(GetBoundDataRow(dgv_spiritLev, e.RowIndex), NetistDb.LevellingSetRow)

            If Not row.IsSelected Then
                ' Column index -1 gives the row header cell. The "*" is placed 1.3 star widths in
                ' from its right edge and centred vertically. For example, a header at X = 0,
                ' Width = 40, Y = 100, Height = 22 with a 10×19 star is drawn at (27, 101.5).
                Dim rectangle As Rectangle = Me.dgv_spiritLev.GetCellDisplayRectangle(-1, e.RowIndex, True)

                Dim size As Size = e.Graphics.MeasureString("*", Me.fontz).ToSize

                Dim location As New PointF(rectangle.X + rectangle.Width - size.Width * 1.3F, rectangle.Y + rectangle.Height / 2.0F - size.Height / 2.0F)

                e.Graphics.DrawString("*", Me.fontz, System.Drawing.Brushes.Black, location)

            End If
        End If
    End Sub

    ''' <summary>
    ''' This repeats the spirit levelling marker for trigonometric rows, reading IsSelected through
    ''' the TotalStationSetRow type.
    ''' </summary>
    Private Sub dgvtriglevrowpaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles dgv_trigLev.RowPostPaint
        If Not e.RowIndex = dgv_trigLev.NewRowIndex Then
            Dim row As NetistDb.TotalStationSetRow = CType(GetBoundDataRow(dgv_trigLev, e.RowIndex), NetistDb.TotalStationSetRow)

            If Not row.IsSelected Then
                Dim rectangle As Rectangle = Me.dgv_trigLev.GetCellDisplayRectangle(-1, e.RowIndex, True)

                Dim size As Size = e.Graphics.MeasureString("*", Me.fontz).ToSize

                Dim location As New PointF(rectangle.X + rectangle.Width - size.Width * 1.3F, rectangle.Y + rectangle.Height / 2.0F - size.Height / 2.0F)


                e.Graphics.DrawString("*", Me.fontz, System.Drawing.Brushes.Black, location)

            End If
        End If
    End Sub

    ''' <summary>
    ''' This repeats the same marker for GPS rows, using the GpsLevellingSetRow type.
    ''' </summary>
    Private Sub dgvgpsrowpaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles dgv_gpsLev.RowPostPaint
        If Not e.RowIndex = dgv_gpsLev.NewRowIndex Then
            Dim row As NetistDb.GpsLevellingSetRow = CType(GetBoundDataRow(dgv_gpsLev, e.RowIndex), NetistDb.GpsLevellingSetRow)

            If Not row.IsSelected Then
                Dim rectangle As Rectangle = Me.dgv_gpsLev.GetCellDisplayRectangle(-1, e.RowIndex, True)

                Dim size As Size = e.Graphics.MeasureString("*", Me.fontz).ToSize

                Dim location As New PointF(rectangle.X + rectangle.Width - size.Width * 1.3F, rectangle.Y + rectangle.Height / 2.0F - size.Height / 2.0F)

                e.Graphics.DrawString("*", Me.fontz, System.Drawing.Brushes.Black, location)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Only columns 5 and 6 holding an actual number are formatted. The stored decimal degrees
    ''' become a DMS string for display, and null or DBNull values keep the default formatting.
    ''' </summary>
    Private Sub dgv_DMS_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        If (e.ColumnIndex = 5 Or e.ColumnIndex = 6) AndAlso e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) Then
            Dim value As Double = CDbl(e.Value)
            e.Value = Degree.Deg2Dms(value, 5)
            e.FormattingApplied = True
        End If
    End Sub

    ''' <summary>
    ''' A double click on a text column starts editing without selecting the existing text;
    ''' BeginEdit(False) leaves the caret in place.
    ''' </summary>
    Private Sub dgv_TextBoxCellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_stations.CellDoubleClick, dgv_spiritLev.CellDoubleClick, dgv_trigLev.CellDoubleClick, dgv_gpsLev.CellDoubleClick
        If e.ColumnIndex < 0 Or e.RowIndex < 0 Then Exit Sub
        If TypeOf CType(sender, DataGridView).Columns(e.ColumnIndex) Is DataGridViewTextBoxColumn Then
            CType(sender, DataGridView).BeginEdit(False)
        End If
    End Sub

    ''' <summary>
    ''' A single click on a combo-box cell enters edit mode and opens its drop-down list at once, so
    ''' choosing a station takes one click instead of three.
    ''' </summary>
    Private Sub dgv_ComboboxCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_stations.CellClick, dgv_spiritLev.CellClick, dgv_trigLev.CellClick, dgv_gpsLev.CellClick
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If e.ColumnIndex < 0 Or e.RowIndex < 0 Then Exit Sub
        If TypeOf CType(sender, DataGridView).Columns(e.ColumnIndex) Is DataGridViewComboBoxColumn Then
            dgv.BeginEdit(True)
            CType(dgv.EditingControl, ComboBox).DroppedDown = True
        End If
    End Sub

End Class
