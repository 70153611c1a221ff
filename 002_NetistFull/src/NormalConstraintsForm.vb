' Lets the user mark, for each control station, which coordinate components are fixed or weighted
' in an adjustment, and shows the network's rank deficiencies. The constructor keeps the process
' and the project's coordinate type. On load, the columns are labelled and tagged with coordinate
' components, control stations are listed with each station key in the row tag, and the deficiency
' list is filled. Clicks and menu items only change cell text ("Fix", "Weighted" or empty). OK
' reads that text back through each column's component tag and replaces the process's constraint
' set with one built from it.
Imports M = MatLibO.Matrix
Public Class NormalConstraintsForm

    ''' <summary>
    ''' Adjustment process whose stations are listed and whose Constraints property is replaced when
    ''' OK is pressed.
    ''' </summary>
    Private proc As Adjustment.AdjustmentProcess
    ''' <summary>
    ''' Chooses whether the first two coordinate columns mean latitude/longitude or
    ''' easting/northing.
    ''' </summary>
    Private usedCoords As NetistOptions.CoordinateType
    Public Sub New(ByVal process As Adjustment.AdjustmentProcess, ByVal prj As GeoProject)
        InitializeComponent()
        proc = process
        usedCoords = prj.ProjectOptions.UsedCoordinateType
    End Sub
    ''' <summary>
    ''' Builds the grid from the process's stations and then fills the rank-deficiency panel.
    ''' </summary>
    Private Sub NormalConstraints_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With proc.ProcessData
            Select Case Me.usedCoords
                Case NetistOptions.CoordinateType.Geodetic
                    Me.colCoord1.Text = "Latitude"
                    ' The column Tag holds the component enum; btn_ok_Click casts it back, so each
                    ' coordinate column must carry a Tag.
                    Me.colCoord1.Tag = Adjustment.CoordinateObservation.Component.Latitude
                    Me.colCoord2.Text = "Longitude"
                    Me.colCoord2.Tag = Adjustment.CoordinateObservation.Component.Longitude
                Case NetistOptions.CoordinateType.Projected
                    Me.colCoord1.Text = "Easting"
                    Me.colCoord1.Tag = Adjustment.CoordinateObservation.Component.Easting
                    Me.colCoord2.Text = "Northing"
                    Me.colCoord2.Tag = Adjustment.CoordinateObservation.Component.Northing
            End Select
            Me.colCoord3.Text = "Height"
            Me.colCoord3.Tag = Adjustment.CoordinateObservation.Component.Height
            ' In 2D the height column is removed from the grid. Rows still get a fifth subitem,
            ' but OK only reads indexes up to 3 in that case.
            If Me.proc.Dimension = NetistFull.Adjustment.Dimension.Projected2D Or Me.proc.Dimension = NetistFull.Adjustment.Dimension.Geodetic2D Then
                Me.lst_constraints.Columns.Remove(Me.colCoord3)
                Me.colCoord3.Dispose()
            End If
            ' Only stations in state Control or ControlWithAprioriSd can take constraints;
            ' HasApriori becomes the "Yes"/"No" text of the second column.
            Dim items = From s In .Stations _
                            Where s.Value.StationState = Adjustment.Station.State.Control Or s.Value.StationState = Adjustment.Station.State.ControlWithAprioriSd _
                            Select Id = s.Key, s.Value.Name, HasApriori = If(s.Value.StationState = Adjustment.Station.State.ControlWithAprioriSd, "Yes", "No")
            Dim item As ListViewItem
            Me.lst_constraints.BeginUpdate()
            For Each s In items
                ' The station key is kept in the row Tag so OK can look the station up again with
                ' .Stations(id).
                item = New ListViewItem(s.Name) With {.Tag = s.Id}
                ' Subitem layout is 0 name, 1 apriori flag, 2 to 4 coordinate cells. All
                ' coordinate cells start empty, so the dialog never shows constraints set earlier.
                item.SubItems.AddRange( _
                                     New String() {s.HasApriori, "", "", ""})
                Me.lst_constraints.Items.Add(item)
            Next
            Me.lst_constraints.EndUpdate()

            Call FillRankListBox()
        End With

    End Sub

    ''' <summary>
    ''' Asks NetworkConstraints for the deficiencies of the current data and dimension. It shows
    ''' their count and one line for each kind found.
    ''' </summary>
    Private Sub FillRankListBox()
        Dim defs = Adjustment.NetworkConstraints.NetworkRankDeficiency(Me.proc.ProcessData, Me.proc.Dimension)
        ' The label shows the raw count, which can exceed the number of lines: NorthRotation plus
        ' EastRotation counts 2 but gives the single line "Additional 2 Rotations".
        Me.lbl_num.Text = defs.Count
        With Me.lstBox_rankDef
            .BeginUpdate()
            If defs.Contains(Adjustment.NetworkConstraints.RankDeficiency.EastTranslation) Then
                .Items.Add("East Translation")
            End If
            If defs.Contains(Adjustment.NetworkConstraints.RankDeficiency.NorthTranslation) Then
                .Items.Add("North Translation")
            End If
            If defs.Contains(Adjustment.NetworkConstraints.RankDeficiency.UpTranslation) Then
                .Items.Add("Up Translation")
            End If
            If defs.Contains(Adjustment.NetworkConstraints.RankDeficiency.NorthRotation) Or defs.Contains(Adjustment.NetworkConstraints.RankDeficiency.EastRotation) Then
                .Items.Add("Additional 2 Rotations")
            End If
            If defs.Contains(Adjustment.NetworkConstraints.RankDeficiency.UpRotation) Then
                .Items.Add("Horizontal Rotation")
            End If
            If defs.Contains(Adjustment.NetworkConstraints.RankDeficiency.Scale) Then
                .Items.Add("Scale")
            End If
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the whole constraint set from the grid text. Empty cells add nothing, so clearing a
    ''' cell drops that constraint.
    ''' </summary>
    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click

        With Me.proc.ProcessData
            Dim tmp As New Adjustment.CoordinateConstraints
            Const c0 = 2
            ' The last coordinate subitem read is 4 only for Geodetic3D; otherwise the loop covers
            ' subitems 2 and 3. For example, a Projected2D row with "Fix" and "Weighted" adds one
            ' fixed and one weighted constraint.
            Dim c = If(proc.Dimension = Adjustment.Dimension.Geodetic3D, 4, 3)
            Dim cStation As Adjustment.Station
            For Each item As ListViewItem In Me.lst_constraints.Items
                Dim id As Integer = CInt(item.Tag)
                cStation = .Stations(id)

                For i = c0 To c
                    Dim s1 As String = item.SubItems(i).Text
                    ' Column index i is the same as subitem index i, so the column's Tag gives the
                    ' component of this cell.
                    Dim comp = CType(Me.lst_constraints.Columns(i).Tag, Adjustment.CoordinateObservation.Component)
                    ' Matching is exact on the text the grid handlers write; any other text is
                    ' ignored.
                    If s1 = "Fix" Then
                        tmp.AddFixedConstraint(id, comp)
                    ElseIf s1 = "Weighted" Then
                        tmp.AddWeightedConstraint(id, comp, proc)
                    End If


                Next

            Next
            ' The old constraint set is replaced, not merged.
            Me.proc.ProcessData.Constraints = tmp
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End With
    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' A left click on a coordinate cell cycles its text: empty, then "Fix", then "Weighted", then
    ''' empty again.
    ''' </summary>
    Private Sub lst_constraints_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lst_constraints.MouseClick
        Dim hit = Me.lst_constraints.HitTest(e.Location)

        ' Ignores clicks that do not land on a listed row.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso Me.lst_constraints.Items.Contains(hit.Item) Then
            With hit.Item
                ' Only subitems 2 to 4 cycle; the name and apriori cells do not change.
                If hit.SubItem Is .SubItems(2) Or hit.SubItem Is .SubItems(3) Or hit.SubItem Is .SubItems(4) Then
                    If hit.SubItem.Text = "" Then
                        hit.SubItem.Text = "Fix"
                    ElseIf hit.SubItem.Text = "Fix" Then
                        hit.SubItem.Text = "Weighted"
                    Else
                        hit.SubItem.Text = ""
                    End If
                End If
            End With
        End If
    End Sub

    Private Sub CoordXToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.lst_constraints.SelectedItems.Count = 0 Then Exit Sub
        Dim sel = Me.lst_constraints.SelectedItems(0)
        sel.SubItems(1).Text = "Fixed X"
        If sel.SubItems(1).Text = "Constrained X" Then
            sel.SubItems(1).Text = ""
        End If
    End Sub

    Private Sub CoordYToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.lst_constraints.SelectedItems.Count = 0 Then Exit Sub
        Dim sel = Me.lst_constraints.SelectedItems(0)
        sel.SubItems(2).Text = "Fixed Y"
        If sel.SubItems(2).Text = "Constrained Y" Then
            sel.SubItems(2).Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Sets "Fix" on the first selected row. "Horizontally" changes cells 2 and 3, "Vertically"
    ''' cell 4, "All" all three.
    ''' </summary>
    Private Sub BothCoordsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HorizontallyToolStripMenuItem.Click, VerticallyToolStripMenuItem.Click, AllToolStripMenuItem.Click
        If Me.lst_constraints.SelectedItems.Count = 0 Then Exit Sub
        Dim sel = Me.lst_constraints.SelectedItems(0)
        ' The coordinate cells 2 and 3 are horizontal, cell 4 the height.
        If sender IsNot VerticallyToolStripMenuItem Then
            sel.SubItems(2).Text = "Fix"
            sel.SubItems(3).Text = "Fix"
        End If
        If sender IsNot HorizontallyToolStripMenuItem Then sel.SubItems(4).Text = "Fix"
    End Sub


    Private Sub CoordXToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.lst_constraints.SelectedItems.Count = 0 Then Exit Sub
        Dim sel = Me.lst_constraints.SelectedItems(0)
        sel.SubItems(1).Text = "Constrained X"
        If sel.SubItems(1).Text = "Fixed X" Then
            sel.SubItems(1).Text = ""
        End If
    End Sub

    Private Sub CoordYToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.lst_constraints.SelectedItems.Count = 0 Then Exit Sub
        Dim sel = Me.lst_constraints.SelectedItems(0)
        sel.SubItems(2).Text = "Constrained Y"
        If sel.SubItems(2).Text = "Fixed Y" Then
            sel.SubItems(2).Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Same routing as the Fix menu, but writes "Weighted", which OK turns into weighted
    ''' constraints.
    ''' </summary>
    Private Sub BothCoordsToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HorizontallyToolStripMenuItem1.Click, VerticallyToolStripMenuItem1.Click, AllToolStripMenuItem1.Click
        If Me.lst_constraints.SelectedItems.Count = 0 Then Exit Sub
        Dim sel = Me.lst_constraints.SelectedItems(0)
        If sender IsNot VerticallyToolStripMenuItem1 Then
            sel.SubItems(2).Text = "Weighted"
            sel.SubItems(3).Text = "Weighted"
        End If
        If sender IsNot HorizontallyToolStripMenuItem1 Then sel.SubItems(4).Text = "Weighted"
    End Sub

    ''' <summary>
    ''' Empties the coordinate cells of the first selected row only, so OK adds no constraint for
    ''' that station.
    ''' </summary>
    Private Sub ClearToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearToolStripMenuItem.Click
        If Me.lst_constraints.SelectedItems.Count = 0 Then Exit Sub
        Dim sel = Me.lst_constraints.SelectedItems(0)
        sel.SubItems(2).Text = ""
        sel.SubItems(3).Text = ""
        sel.SubItems(4).Text = ""
    End Sub

    ''' <summary>
    ''' Empties every coordinate cell. BeginUpdate/EndUpdate stop the list from redrawing once per
    ''' change.
    ''' </summary>
    Private Sub ClearAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearAllToolStripMenuItem.Click
        Me.lst_constraints.BeginUpdate()

        For Each item As ListViewItem In Me.lst_constraints.Items
            item.SubItems(2).Text = ""
            item.SubItems(3).Text = ""
            item.SubItems(4).Text = ""
        Next

        Me.lst_constraints.EndUpdate()
    End Sub
End Class
