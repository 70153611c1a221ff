''' <summary>
''' Dialog for editing the shared NetViewOptions display settings. On load, the three hide flags
''' fill the checkboxes inverted, since a box means "show", and EllipseScaler is turned back into
''' the scale shown in the text box. OK writes the values back and repaints the owner; Cancel closes
''' without writing.
''' </summary>
Public Class NetViewOptionsForm

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click
        NetViewOptions.HideObservations = Not cb_showObs.Checked
        NetViewOptions.HideAbsEllipses = Not cb_showAbsEllipses.Checked
        NetViewOptions.HideRelEllipses = Not cb_showRelEllipses.Checked
        Dim scale As Double
        If Double.TryParse(txt_ellipseScale.Text, scale) AndAlso scale > 0.0005 Then
            ' The shown scale and the stored scaler are inverses around 0.01: entering 0.02 stores
            ' 0.5, and on load 0.01 / 0.5 shows as 0.0200.
            NetViewOptions.EllipseScaler = 0.01 / scale
        End If
        Owner.Refresh()
        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub NetViewOptionsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.cb_showObs.Checked = Not NetViewOptions.HideObservations
        Me.cb_showAbsEllipses.Checked = Not NetViewOptions.HideAbsEllipses
        Me.cb_showRelEllipses.Checked = Not NetViewOptions.HideRelEllipses
        Me.txt_ellipseScale.Text = (0.01 / NetViewOptions.EllipseScaler).ToString("0.000#")
    End Sub

    Private Sub txt_ellipseScale_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txt_ellipseScale.Validating
        Dim val As Double
        ' Bad or too-small input is reset to the stored value instead of cancelling, so focus can
        ' still leave the box.
        If Not Double.TryParse(Me.txt_ellipseScale.Text, val) OrElse Not (val > 0.0005) Then
            ' wrong format
            Me.txt_ellipseScale.Text = (0.01 / NetViewOptions.EllipseScaler).ToString("0.000#")
        End If
    End Sub
End Class
