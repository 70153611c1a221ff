<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetViewOptionsForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gb_drawing = New System.Windows.Forms.GroupBox()
        Me.cb_showRelEllipses = New System.Windows.Forms.CheckBox()
        Me.cb_showAbsEllipses = New System.Windows.Forms.CheckBox()
        Me.cb_showObs = New System.Windows.Forms.CheckBox()
        Me.btn_ok = New System.Windows.Forms.Button()
        Me.btn_cancel = New System.Windows.Forms.Button()
        Me.txt_ellipseScale = New System.Windows.Forms.TextBox()
        Me.lbl_ellScale = New System.Windows.Forms.Label()
        Me.gb_ScaleEllipses = New System.Windows.Forms.GroupBox()
        Me.gb_drawing.SuspendLayout()
        Me.gb_ScaleEllipses.SuspendLayout()
        Me.SuspendLayout()
        '
        'gb_drawing
        '
        Me.gb_drawing.Controls.Add(Me.cb_showRelEllipses)
        Me.gb_drawing.Controls.Add(Me.cb_showAbsEllipses)
        Me.gb_drawing.Controls.Add(Me.cb_showObs)
        Me.gb_drawing.Location = New System.Drawing.Point(13, 10)
        Me.gb_drawing.Margin = New System.Windows.Forms.Padding(4)
        Me.gb_drawing.Name = "gb_drawing"
        Me.gb_drawing.Padding = New System.Windows.Forms.Padding(4)
        Me.gb_drawing.Size = New System.Drawing.Size(274, 105)
        Me.gb_drawing.TabIndex = 0
        Me.gb_drawing.TabStop = False
        '
        'cb_showRelEllipses
        '
        Me.cb_showRelEllipses.AutoSize = True
        Me.cb_showRelEllipses.Location = New System.Drawing.Point(8, 79)
        Me.cb_showRelEllipses.Margin = New System.Windows.Forms.Padding(4)
        Me.cb_showRelEllipses.Name = "cb_showRelEllipses"
        Me.cb_showRelEllipses.Size = New System.Drawing.Size(196, 20)
        Me.cb_showRelEllipses.TabIndex = 2
        Me.cb_showRelEllipses.Text = "Show Relative Error Ellipses"
        Me.cb_showRelEllipses.UseVisualStyleBackColor = True
        '
        'cb_showAbsEllipses
        '
        Me.cb_showAbsEllipses.AutoSize = True
        Me.cb_showAbsEllipses.Location = New System.Drawing.Point(8, 51)
        Me.cb_showAbsEllipses.Margin = New System.Windows.Forms.Padding(4)
        Me.cb_showAbsEllipses.Name = "cb_showAbsEllipses"
        Me.cb_showAbsEllipses.Size = New System.Drawing.Size(199, 20)
        Me.cb_showAbsEllipses.TabIndex = 1
        Me.cb_showAbsEllipses.Text = "Show Absolute Error Ellipses"
        Me.cb_showAbsEllipses.UseVisualStyleBackColor = True
        '
        'cb_showObs
        '
        Me.cb_showObs.AutoSize = True
        Me.cb_showObs.Location = New System.Drawing.Point(8, 23)
        Me.cb_showObs.Margin = New System.Windows.Forms.Padding(4)
        Me.cb_showObs.Name = "cb_showObs"
        Me.cb_showObs.Size = New System.Drawing.Size(143, 20)
        Me.cb_showObs.TabIndex = 0
        Me.cb_showObs.Text = "Show Observations"
        Me.cb_showObs.UseVisualStyleBackColor = True
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btn_ok.Location = New System.Drawing.Point(84, 192)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(99, 29)
        Me.btn_ok.TabIndex = 6
        Me.btn_ok.Text = "Ok"
        Me.btn_ok.UseVisualStyleBackColor = True
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btn_cancel.Location = New System.Drawing.Point(189, 192)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(99, 29)
        Me.btn_cancel.TabIndex = 7
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'txt_ellipseScale
        '
        Me.txt_ellipseScale.Location = New System.Drawing.Point(140, 26)
        Me.txt_ellipseScale.Name = "txt_ellipseScale"
        Me.txt_ellipseScale.Size = New System.Drawing.Size(100, 22)
        Me.txt_ellipseScale.TabIndex = 9
        '
        'lbl_ellScale
        '
        Me.lbl_ellScale.Location = New System.Drawing.Point(7, 19)
        Me.lbl_ellScale.Name = "lbl_ellScale"
        Me.lbl_ellScale.Size = New System.Drawing.Size(127, 41)
        Me.lbl_ellScale.TabIndex = 8
        Me.lbl_ellScale.Text = "Graphical scale for error ellipses (m)"
        '
        'gb_ScaleEllipses
        '
        Me.gb_ScaleEllipses.Controls.Add(Me.lbl_ellScale)
        Me.gb_ScaleEllipses.Controls.Add(Me.txt_ellipseScale)
        Me.gb_ScaleEllipses.Location = New System.Drawing.Point(13, 117)
        Me.gb_ScaleEllipses.Margin = New System.Windows.Forms.Padding(4)
        Me.gb_ScaleEllipses.Name = "gb_ScaleEllipses"
        Me.gb_ScaleEllipses.Padding = New System.Windows.Forms.Padding(4)
        Me.gb_ScaleEllipses.Size = New System.Drawing.Size(274, 68)
        Me.gb_ScaleEllipses.TabIndex = 3
        Me.gb_ScaleEllipses.TabStop = False
        '
        'NetViewOptionsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(300, 233)
        Me.Controls.Add(Me.gb_ScaleEllipses)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.gb_drawing)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NetViewOptionsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Network View Options"
        Me.gb_drawing.ResumeLayout(False)
        Me.gb_drawing.PerformLayout()
        Me.gb_ScaleEllipses.ResumeLayout(False)
        Me.gb_ScaleEllipses.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gb_drawing As System.Windows.Forms.GroupBox
    Friend WithEvents cb_showRelEllipses As System.Windows.Forms.CheckBox
    Friend WithEvents cb_showAbsEllipses As System.Windows.Forms.CheckBox
    Friend WithEvents cb_showObs As System.Windows.Forms.CheckBox
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents txt_ellipseScale As System.Windows.Forms.TextBox
    Friend WithEvents lbl_ellScale As System.Windows.Forms.Label
    Friend WithEvents gb_ScaleEllipses As System.Windows.Forms.GroupBox
End Class
