<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EllipsoidEditor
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
        Me.grp_general = New System.Windows.Forms.GroupBox()
        Me.txtbox_name = New System.Windows.Forms.TextBox()
        Me.lbl_name = New System.Windows.Forms.Label()
        Me.lbl_a = New System.Windows.Forms.Label()
        Me.txtbox_secondary = New System.Windows.Forms.TextBox()
        Me.lbl_secondary = New System.Windows.Forms.Label()
        Me.txtbox_a = New System.Windows.Forms.TextBox()
        Me.btn_edit = New System.Windows.Forms.Button()
        Me.btn_cancel = New System.Windows.Forms.Button()
        Me.rb_invF = New System.Windows.Forms.RadioButton()
        Me.rb_b = New System.Windows.Forms.RadioButton()
        Me.grp_secondaryParam = New System.Windows.Forms.GroupBox()
        Me.rb_f = New System.Windows.Forms.RadioButton()
        Me.grp_general.SuspendLayout()
        Me.grp_secondaryParam.SuspendLayout()
        Me.SuspendLayout()
        '
        'grp_general
        '
        Me.grp_general.Controls.Add(Me.txtbox_name)
        Me.grp_general.Controls.Add(Me.lbl_name)
        Me.grp_general.Controls.Add(Me.lbl_a)
        Me.grp_general.Controls.Add(Me.txtbox_secondary)
        Me.grp_general.Controls.Add(Me.lbl_secondary)
        Me.grp_general.Controls.Add(Me.txtbox_a)
        Me.grp_general.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.grp_general.Location = New System.Drawing.Point(13, 13)
        Me.grp_general.Margin = New System.Windows.Forms.Padding(4)
        Me.grp_general.Name = "grp_general"
        Me.grp_general.Padding = New System.Windows.Forms.Padding(4)
        Me.grp_general.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grp_general.Size = New System.Drawing.Size(263, 110)
        Me.grp_general.TabIndex = 0
        Me.grp_general.TabStop = False
        Me.grp_general.Text = "Ellipsoid Properties"
        '
        'txtbox_name
        '
        Me.txtbox_name.Location = New System.Drawing.Point(133, 20)
        Me.txtbox_name.Margin = New System.Windows.Forms.Padding(5)
        Me.txtbox_name.Name = "txtbox_name"
        Me.txtbox_name.Size = New System.Drawing.Size(114, 22)
        Me.txtbox_name.TabIndex = 14
        '
        'lbl_name
        '
        Me.lbl_name.AutoSize = True
        Me.lbl_name.Location = New System.Drawing.Point(9, 23)
        Me.lbl_name.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_name.Name = "lbl_name"
        Me.lbl_name.Size = New System.Drawing.Size(45, 16)
        Me.lbl_name.TabIndex = 15
        Me.lbl_name.Text = "Name"
        '
        'lbl_a
        '
        Me.lbl_a.AutoSize = True
        Me.lbl_a.Location = New System.Drawing.Point(9, 50)
        Me.lbl_a.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_a.Name = "lbl_a"
        Me.lbl_a.Size = New System.Drawing.Size(104, 16)
        Me.lbl_a.TabIndex = 16
        Me.lbl_a.Text = "Semi Major Axis"
        '
        'txtbox_secondary
        '
        Me.txtbox_secondary.Location = New System.Drawing.Point(133, 76)
        Me.txtbox_secondary.Margin = New System.Windows.Forms.Padding(5)
        Me.txtbox_secondary.Name = "txtbox_secondary"
        Me.txtbox_secondary.Size = New System.Drawing.Size(114, 22)
        Me.txtbox_secondary.TabIndex = 13
        '
        'lbl_secondary
        '
        Me.lbl_secondary.AutoSize = True
        Me.lbl_secondary.Location = New System.Drawing.Point(9, 77)
        Me.lbl_secondary.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_secondary.Name = "lbl_secondary"
        Me.lbl_secondary.Size = New System.Drawing.Size(113, 16)
        Me.lbl_secondary.TabIndex = 17
        Me.lbl_secondary.Text = "Inverse Flattening"
        '
        'txtbox_a
        '
        Me.txtbox_a.Location = New System.Drawing.Point(133, 48)
        Me.txtbox_a.Margin = New System.Windows.Forms.Padding(5)
        Me.txtbox_a.Name = "txtbox_a"
        Me.txtbox_a.Size = New System.Drawing.Size(114, 22)
        Me.txtbox_a.TabIndex = 12
        '
        'btn_edit
        '
        Me.btn_edit.Location = New System.Drawing.Point(234, 132)
        Me.btn_edit.Margin = New System.Windows.Forms.Padding(5)
        Me.btn_edit.Name = "btn_edit"
        Me.btn_edit.Size = New System.Drawing.Size(100, 30)
        Me.btn_edit.TabIndex = 18
        Me.btn_edit.Text = "Add"
        Me.btn_edit.UseVisualStyleBackColor = True
        '
        'btn_cancel
        '
        Me.btn_cancel.Location = New System.Drawing.Point(345, 132)
        Me.btn_cancel.Margin = New System.Windows.Forms.Padding(5)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(100, 30)
        Me.btn_cancel.TabIndex = 19
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'rb_invF
        '
        Me.rb_invF.AutoSize = True
        Me.rb_invF.Checked = True
        Me.rb_invF.Location = New System.Drawing.Point(8, 23)
        Me.rb_invF.Margin = New System.Windows.Forms.Padding(4)
        Me.rb_invF.Name = "rb_invF"
        Me.rb_invF.Size = New System.Drawing.Size(131, 20)
        Me.rb_invF.TabIndex = 18
        Me.rb_invF.TabStop = True
        Me.rb_invF.Text = "Inverse Flattening"
        Me.rb_invF.UseVisualStyleBackColor = True
        '
        'rb_b
        '
        Me.rb_b.AutoSize = True
        Me.rb_b.Location = New System.Drawing.Point(8, 72)
        Me.rb_b.Margin = New System.Windows.Forms.Padding(4)
        Me.rb_b.Name = "rb_b"
        Me.rb_b.Size = New System.Drawing.Size(121, 20)
        Me.rb_b.TabIndex = 19
        Me.rb_b.Text = "Semi Minor Axis"
        Me.rb_b.UseVisualStyleBackColor = True
        '
        'grp_secondaryParam
        '
        Me.grp_secondaryParam.Controls.Add(Me.rb_f)
        Me.grp_secondaryParam.Controls.Add(Me.rb_invF)
        Me.grp_secondaryParam.Controls.Add(Me.rb_b)
        Me.grp_secondaryParam.Location = New System.Drawing.Point(284, 16)
        Me.grp_secondaryParam.Margin = New System.Windows.Forms.Padding(4)
        Me.grp_secondaryParam.Name = "grp_secondaryParam"
        Me.grp_secondaryParam.Padding = New System.Windows.Forms.Padding(4)
        Me.grp_secondaryParam.Size = New System.Drawing.Size(160, 107)
        Me.grp_secondaryParam.TabIndex = 20
        Me.grp_secondaryParam.TabStop = False
        Me.grp_secondaryParam.Text = "Secondary Parameter"
        '
        'rb_f
        '
        Me.rb_f.AutoSize = True
        Me.rb_f.Location = New System.Drawing.Point(8, 47)
        Me.rb_f.Margin = New System.Windows.Forms.Padding(4)
        Me.rb_f.Name = "rb_f"
        Me.rb_f.Size = New System.Drawing.Size(84, 20)
        Me.rb_f.TabIndex = 20
        Me.rb_f.Text = "Flattening"
        Me.rb_f.UseVisualStyleBackColor = True
        '
        'EllipsoidEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(459, 171)
        Me.Controls.Add(Me.grp_secondaryParam)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_edit)
        Me.Controls.Add(Me.grp_general)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EllipsoidEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Ellipsoid Editor"
        Me.grp_general.ResumeLayout(False)
        Me.grp_general.PerformLayout()
        Me.grp_secondaryParam.ResumeLayout(False)
        Me.grp_secondaryParam.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grp_general As System.Windows.Forms.GroupBox
    Friend WithEvents txtbox_name As System.Windows.Forms.TextBox
    Friend WithEvents lbl_name As System.Windows.Forms.Label
    Friend WithEvents lbl_a As System.Windows.Forms.Label
    Friend WithEvents txtbox_secondary As System.Windows.Forms.TextBox
    Friend WithEvents lbl_secondary As System.Windows.Forms.Label
    Friend WithEvents txtbox_a As System.Windows.Forms.TextBox
    Friend WithEvents btn_edit As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents rb_invF As System.Windows.Forms.RadioButton
    Friend WithEvents rb_b As System.Windows.Forms.RadioButton
    Friend WithEvents grp_secondaryParam As System.Windows.Forms.GroupBox
    Friend WithEvents rb_f As System.Windows.Forms.RadioButton
End Class
