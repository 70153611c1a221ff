''' <summary>
''' Dialog that edits the scale option and cancel flag of the owner's adjustment data. Load and the
''' checkbox handler keep the checkbox, the rank-defect list and its count in step with data.scale.
''' OK clears innercanceled. Cancel clears innercanceled's counterpart results and marks the run
''' canceled, and closing any other way is also treated as canceled.
''' </summary>
Public Class Inner

    Dim data As Projdata
    Dim l() As Boolean
    Dim conn() As String
    ''' <summary>
    ''' Set True only by OK, so the closing handler can tell OK apart from Cancel or the title-bar
    ''' close box.
    ''' </summary>
    Dim bool As Boolean
    Public Sub New(ByVal owner As LevellingAdjustment)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        data = owner.AdjustmentData
    End Sub
    Private Sub NormalC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Changing Checked here raises CheckedChanged, which rebuilds the list the same way.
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

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click
        data.innercanceled = False
        bool = True
        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        ' Cancelling discards the result objects held on the shared data.
        data.resmereswt = Nothing
        data.reselax = Nothing
        data.resple = Nothing
        data.innercanceled = True
        bool = False
        Me.Close()
    End Sub

    Private Sub onclose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' A close that did not come through OK counts as a cancel, so innercanceled stays True.
        If bool = False Then
            data.innercanceled = True
        End If

    End Sub

    Private Sub chBox_scale_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chBox_scale.CheckedChanged
        ' With scale on, the list holds two entries and the label shows 2; without it, one entry
        ' and 1.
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
