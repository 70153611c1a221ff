<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileErrorResults
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtbox = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtbox
        '
        Me.txtbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtbox.Multiline = True
        Me.txtbox.Name = "txtbox"
        Me.txtbox.ReadOnly = True
        Me.txtbox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtbox.WordWrap = False
        '
        'FileErrorResults
        '
        Me.ClientSize = New System.Drawing.Size(520, 360)
        Me.Controls.Add(Me.txtbox)
        Me.Name = "FileErrorResults"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import Errors"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtbox As System.Windows.Forms.TextBox
End Class
