' Shows a dialog for choosing which datum defects of an adjustment network are removed by inner
' constraints, either over all stations or, in partial mode, over stations the user marks. The
' constructor stores the process and mode before Load runs, so Load can list the detected rank
' defects, pre-check the matching boxes and, in partial mode, list stations. Clicking a row's
' second column toggles a "Selected" marker. OK builds an InnerConstraints or
' PartialInnerConstraints from the boxes and marked stations and stores it on the process data.
Imports NetistFull.Adjustment

Public Class InnerConstraintsForm
    Private proc As AdjustmentProcess
    Private semi As Boolean

    Public Sub New(ByVal process As AdjustmentProcess, ByVal partialConst As Boolean)
        MyBase.New()
        InitializeComponent()
        proc = process
        semi = partialConst
        If semi Then
            Me.Text = "Partial Inner Constraints"
        Else
            Me.Text = "Inner Constraints"
        End If
    End Sub

    Private Sub FillRankDeficiency()

        ' The defect set comes from the network data and its dimension, and the count label shows
        ' its size. North and East rotation count as two here even though the list shows them as
        ' one entry.
        Dim resRankDef As HashSet(Of NetworkConstraints.RankDeficiency) = NetworkConstraints.NetworkRankDeficiency(proc.ProcessData, proc.Dimension)

        lbl_num.Text = CStr(resRankDef.Count)

        With lstBox_rankDef
            .BeginUpdate()

            If resRankDef.Contains(NetworkConstraints.RankDeficiency.EastTranslation) Then .Items.Add("East Translation")
            If resRankDef.Contains(NetworkConstraints.RankDeficiency.NorthTranslation) Then .Items.Add("North Translation")
            If resRankDef.Contains(NetworkConstraints.RankDeficiency.UpTranslation) Then .Items.Add("Up Translation")
            ' North and East rotation are merged into one entry, so the entry appears if either
            ' one is present.
            If resRankDef.Contains(NetworkConstraints.RankDeficiency.NorthRotation) Or resRankDef.Contains(NetworkConstraints.RankDeficiency.EastRotation) Then .Items.Add("Additional 2 Rotations")
            If resRankDef.Contains(NetworkConstraints.RankDeficiency.UpRotation) Then .Items.Add("Horizontal Rotation")
            If resRankDef.Contains(NetworkConstraints.RankDeficiency.Scale) Then .Items.Add("Scale")

            .EndUpdate()
        End With

        ' Boxes start checked to match the detected defects. Boxes for defects not detected are
        ' left in their designer state, and the user may change any enabled box.
        If resRankDef.Contains(NetworkConstraints.RankDeficiency.EastTranslation) Then chBox_tEast.Checked = True
        If resRankDef.Contains(NetworkConstraints.RankDeficiency.NorthTranslation) Then chBox_tNorth.Checked = True
        If resRankDef.Contains(NetworkConstraints.RankDeficiency.UpTranslation) Then chBox_tUp.Checked = True
        If resRankDef.Contains(NetworkConstraints.RankDeficiency.NorthRotation) Or resRankDef.Contains(NetworkConstraints.RankDeficiency.EastRotation) Then chBox_rotAdditional.Checked = True
        If resRankDef.Contains(NetworkConstraints.RankDeficiency.UpRotation) Then chBox_rotUp.Checked = True
        If resRankDef.Contains(NetworkConstraints.RankDeficiency.Scale) Then chBox_scale.Checked = True

        ' Outside 3D these two boxes become read-only but keep any checked state set above, and
        ' that state still reaches the constraints on OK.
        If proc.Dimension <> Dimension.Geodetic3D Then
            chBox_rotAdditional.Enabled = False
            chBox_tUp.Enabled = False
        End If

    End Sub

    Private Sub InnerConstraintsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        FillRankDeficiency()

        If semi Then
            'fill names and ids listview
            Dim stList = From st In proc.ProcessData.Stations Where CInt(st.Value.StationState) <> 0 Select New With {.Id = st.Key, .Name = st.Value.Name}
            Dim newit As ListViewItem
            With lst_stations
                .BeginUpdate()
                For Each item In stList
                    newit = New ListViewItem(item.Name)
                    newit.Tag = item.Id
                    ' The empty second column is the selection marker toggled by mouse clicks.
                    newit.SubItems.Add("")
                    .Items.Add(newit)
                Next
                .EndUpdate()
            End With

        Else
            lst_stations.Enabled = False
        End If

    End Sub

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click
        Dim consts As InnerConstraints

        If semi Then
            consts = New PartialInnerConstraints(proc)
            For Each lvItem As ListViewItem In lst_stations.Items
                ' Inclusion depends on the exact text "Selected" written by the click handler. An
                ' unmarked station is skipped, so with no marks the selected list stays empty.
                If lvItem.SubItems(1).Text = "Selected" Then
                    DirectCast(consts, PartialInnerConstraints).SelectedStations.Add(proc.ProcessData.Stations(CInt(lvItem.Tag)))
                End If
            Next
        Else
            consts = New InnerConstraints(proc)
        End If

        With consts
            .TranslationNorth = chBox_tNorth.Checked
            .TranslationEast = chBox_tEast.Checked
            .TranslationUp = chBox_tUp.Checked
            ' One checkbox drives both the North and East rotation flags, so they are always set
            ' together.
            .RotationNorth = chBox_rotAdditional.Checked
            .RotationEast = chBox_rotAdditional.Checked
            .RotationUp = chBox_rotUp.Checked
            .Scale = chBox_scale.Checked
        End With

        ' Any constraints already on the process data are replaced.
        proc.ProcessData.Constraints = consts

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lst_stations_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lst_stations.MouseClick
        ' --- Perform a hit test to see what item was selected.
        Dim selectedItem As ListViewHitTestInfo = Me.lst_stations.HitTest(e.Location)
        ' --- Make sure the mouse was clicked on an item.
        If e.Button = System.Windows.Forms.MouseButtons.Left AndAlso selectedItem.Item IsNot Nothing AndAlso Me.lst_stations.Items.Contains(selectedItem.Item) Then
            With selectedItem.Item
                ' Only a click on the marker column toggles it. Clicks on the name column do
                ' nothing, and each click flips between blank and "Selected".
                If selectedItem.SubItem Is .SubItems(1) Then
                    If selectedItem.SubItem.Text = "" Then
                        selectedItem.SubItem.Text = "Selected"
                    Else
                        selectedItem.SubItem.Text = ""
                    End If
                End If
            End With
        End If
    End Sub

End Class
