''' <summary>
''' Lets the user pick datum stations from the points marked as reference in the owner's adjustment
''' data, and choose whether scale is estimated alongside vertical translation. Load builds one list
''' row per reference point, with an empty second column that mouse clicks toggle to "Selected". The
''' scale checkbox writes data.scale directly and updates the rank-defect list and its count. OK
''' checks that enough rows are selected, then stores their names in resmereswt. Cancel clears
''' resmereswt, reselax and resple.
''' </summary>
Public Class PartialInner
    Private data As Projdata
    Sub New(ByVal owner As LevellingAdjustment)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        data = owner.AdjustmentData
    End Sub
    ''' <summary>
    ''' Index-aligned with data.respoints: l flags each point shown as a row, and conn holds that
    ''' row's name. OK uses them to map rows back to points.
    ''' </summary>
    Private l() As Boolean
    Private conn() As String
    Private Sub NormalC_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ReDim l(data.respoints.Length - 1)
        ReDim conn(data.respoints.Length - 1)
        For i As Integer = 0 To data.respoints.Length - 1
            l(i) = False
            ' Only points with resref equal to 1 get a row. Every other point keeps l = False and
            ' conn = Nothing.
            If data.resref(i) = 1 Then
                Dim litem As New ListViewItem(data.respoints(i))
                litem.SubItems.Add("")
                lst_stations.Items.Add(litem)
                l(i) = True
                conn(i) = data.respoints(i)
            End If
        Next
        ' With scale there are two datum defects (translation and scale), so the count shown is 2.
        ' Without it the count is 1.
        If data.scale = True Then
            chBox_scale.Checked = True
            lstBox_rankDef.Items.Clear()
            lstBox_rankDef.Items.Add("Vertical Translation")
            lstBox_rankDef.Items.Add("Scale")
            lbl_num.Text = "2"
        Else
            chBox_scale.Checked = False
            lstBox_rankDef.Items.Add("Vertical Translation")
            lbl_num.Text = "1"
        End If
    End Sub
    Private Sub btn_ok_Click(sender As System.Object, e As System.EventArgs) Handles btn_ok.Click
        data.resmereswt = Nothing
        Dim ss As Integer = 0
        For i As Integer = 0 To lst_stations.Items.Count - 1
            If lst_stations.Items(i).SubItems(1).Text <> "" Then ss += 1
        Next
        ' Scale needs at least two selected stations; otherwise one is enough. On failure the form
        ' stays open and resmereswt remains Nothing.
        If data.scale = True Then
            If ss < 2 Then
                MessageBox.Show("Need at least two selected stations.", "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
        Else
            If ss < 1 Then
                MessageBox.Show("Need at least one selected station.", "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
        End If
        ReDim data.resmereswt(ss - 1)
        Dim x As Integer = 0
        ' Names are written in point order, not list order. For example, if rows B and A are
        ' selected and A comes first in respoints, the result is {A, B}.
        For i As Integer = 0 To data.resunk - 1
            For k As Integer = 0 To lst_stations.Items.Count - 1
                If l(i) = True And lst_stations.Items(k).SubItems(1).Text = "Selected" And conn(i) = lst_stations.Items(k).Text Then
                    data.resmereswt(x) = lst_stations.Items(k).Text
                    data.residentdesm = 4
                    x += 1
                End If
            Next
        Next
        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As System.Object, e As System.EventArgs) Handles btn_cancel.Click
        data.resmereswt = Nothing
        data.reselax = Nothing
        data.resple = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' HitTest gives subitem 0 when the name column is clicked. Its text is neither "" nor
    ''' "Selected", so only clicks on the second column toggle.
    ''' </summary>
    Private Sub lst_constraints_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles lst_stations.MouseClick
        Dim litem1 As ListViewHitTestInfo = lst_stations.HitTest(e.X, e.Y)
        If litem1.SubItem Is Nothing Then Return
        If litem1.SubItem.Text = "" Then
            litem1.SubItem.Text = "Selected"
        ElseIf litem1.SubItem.Text = "Selected" Then
            litem1.SubItem.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Writes data.scale at once, so Cancel does not undo this change.
    ''' </summary>
    Private Sub chBox_scale_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chBox_scale.CheckedChanged
        If chBox_scale.Checked = True Then
            data.scale = True
            lstBox_rankDef.Items.Clear()
            lstBox_rankDef.Items.Add("Vertical Translation")
            lstBox_rankDef.Items.Add("Scale")
            lbl_num.Text = "2"
        Else
            data.scale = False
            lstBox_rankDef.Items.Clear()
            lstBox_rankDef.Items.Add("Vertical Translation")
            lbl_num.Text = "1"
        End If
    End Sub
End Class
