<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProjectionEditor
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
        Me.btn_edit = New System.Windows.Forms.Button()
        Me.cb_type = New System.Windows.Forms.ComboBox()
        Me.txtbox_f0 = New System.Windows.Forms.TextBox()
        Me.txtbox_l0 = New System.Windows.Forms.TextBox()
        Me.txtbox_FE = New System.Windows.Forms.TextBox()
        Me.txtbox_FN = New System.Windows.Forms.TextBox()
        Me.txtbox_extra1 = New System.Windows.Forms.TextBox()
        Me.txtbox_name = New System.Windows.Forms.TextBox()
        Me.lbl_name = New System.Windows.Forms.Label()
        Me.lbl_type = New System.Windows.Forms.Label()
        Me.lbl_f0 = New System.Windows.Forms.Label()
        Me.lbl_l0 = New System.Windows.Forms.Label()
        Me.lbl_FE = New System.Windows.Forms.Label()
        Me.lbl_FN = New System.Windows.Forms.Label()
        Me.lbl_extra1 = New System.Windows.Forms.Label()
        Me.grp_general = New System.Windows.Forms.GroupBox()
        Me.grp_param = New System.Windows.Forms.GroupBox()
        Me.txtbox_extra2 = New System.Windows.Forms.TextBox()
        Me.lbl_extra2 = New System.Windows.Forms.Label()
        Me.btn_cancel = New System.Windows.Forms.Button()
        Me.grp_general.SuspendLayout()
        Me.grp_param.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_edit
        '
        Me.btn_edit.Location = New System.Drawing.Point(114, 322)
        Me.btn_edit.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btn_edit.Name = "btn_edit"
        Me.btn_edit.Size = New System.Drawing.Size(100, 30)
        Me.btn_edit.TabIndex = 0
        Me.btn_edit.Text = "Add"
        Me.btn_edit.UseVisualStyleBackColor = True
        '
        'cb_type
        '
        Me.cb_type.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_type.FormattingEnabled = True
        Me.cb_type.Location = New System.Drawing.Point(117, 50)
        Me.cb_type.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.cb_type.Name = "cb_type"
        Me.cb_type.Size = New System.Drawing.Size(194, 24)
        Me.cb_type.TabIndex = 1
        '
        'txtbox_f0
        '
        Me.txtbox_f0.Location = New System.Drawing.Point(194, 23)
        Me.txtbox_f0.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtbox_f0.Name = "txtbox_f0"
        Me.txtbox_f0.Size = New System.Drawing.Size(115, 22)
        Me.txtbox_f0.TabIndex = 2
        '
        'txtbox_l0
        '
        Me.txtbox_l0.Location = New System.Drawing.Point(194, 53)
        Me.txtbox_l0.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtbox_l0.Name = "txtbox_l0"
        Me.txtbox_l0.Size = New System.Drawing.Size(115, 22)
        Me.txtbox_l0.TabIndex = 3
        '
        'txtbox_FE
        '
        Me.txtbox_FE.Location = New System.Drawing.Point(194, 83)
        Me.txtbox_FE.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtbox_FE.Name = "txtbox_FE"
        Me.txtbox_FE.Size = New System.Drawing.Size(115, 22)
        Me.txtbox_FE.TabIndex = 4
        '
        'txtbox_FN
        '
        Me.txtbox_FN.Location = New System.Drawing.Point(194, 113)
        Me.txtbox_FN.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtbox_FN.Name = "txtbox_FN"
        Me.txtbox_FN.Size = New System.Drawing.Size(115, 22)
        Me.txtbox_FN.TabIndex = 5
        '
        'txtbox_extra1
        '
        Me.txtbox_extra1.Location = New System.Drawing.Point(194, 143)
        Me.txtbox_extra1.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtbox_extra1.Name = "txtbox_extra1"
        Me.txtbox_extra1.Size = New System.Drawing.Size(115, 22)
        Me.txtbox_extra1.TabIndex = 6
        '
        'txtbox_name
        '
        Me.txtbox_name.Location = New System.Drawing.Point(117, 20)
        Me.txtbox_name.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtbox_name.Name = "txtbox_name"
        Me.txtbox_name.Size = New System.Drawing.Size(194, 22)
        Me.txtbox_name.TabIndex = 7
        '
        'lbl_name
        '
        Me.lbl_name.AutoSize = True
        Me.lbl_name.Location = New System.Drawing.Point(13, 23)
        Me.lbl_name.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_name.Name = "lbl_name"
        Me.lbl_name.Size = New System.Drawing.Size(45, 16)
        Me.lbl_name.TabIndex = 8
        Me.lbl_name.Text = "Name"
        '
        'lbl_type
        '
        Me.lbl_type.AutoSize = True
        Me.lbl_type.Location = New System.Drawing.Point(13, 53)
        Me.lbl_type.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_type.Name = "lbl_type"
        Me.lbl_type.Size = New System.Drawing.Size(40, 16)
        Me.lbl_type.TabIndex = 9
        Me.lbl_type.Text = "Type"
        '
        'lbl_f0
        '
        Me.lbl_f0.AutoSize = True
        Me.lbl_f0.Location = New System.Drawing.Point(13, 26)
        Me.lbl_f0.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_f0.Name = "lbl_f0"
        Me.lbl_f0.Size = New System.Drawing.Size(136, 16)
        Me.lbl_f0.TabIndex = 10
        Me.lbl_f0.Text = "Central Parallel (dms)"
        '
        'lbl_l0
        '
        Me.lbl_l0.AutoSize = True
        Me.lbl_l0.Location = New System.Drawing.Point(13, 56)
        Me.lbl_l0.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_l0.Name = "lbl_l0"
        Me.lbl_l0.Size = New System.Drawing.Size(142, 16)
        Me.lbl_l0.TabIndex = 11
        Me.lbl_l0.Text = "Central Meridian (dms)"
        '
        'lbl_FE
        '
        Me.lbl_FE.AutoSize = True
        Me.lbl_FE.Location = New System.Drawing.Point(13, 86)
        Me.lbl_FE.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_FE.Name = "lbl_FE"
        Me.lbl_FE.Size = New System.Drawing.Size(112, 16)
        Me.lbl_FE.TabIndex = 12
        Me.lbl_FE.Text = "False Easting (m)"
        '
        'lbl_FN
        '
        Me.lbl_FN.AutoSize = True
        Me.lbl_FN.Location = New System.Drawing.Point(13, 116)
        Me.lbl_FN.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_FN.Name = "lbl_FN"
        Me.lbl_FN.Size = New System.Drawing.Size(117, 16)
        Me.lbl_FN.TabIndex = 13
        Me.lbl_FN.Text = "False Northing (m)"
        '
        'lbl_extra1
        '
        Me.lbl_extra1.AutoSize = True
        Me.lbl_extra1.Location = New System.Drawing.Point(13, 146)
        Me.lbl_extra1.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_extra1.Name = "lbl_extra1"
        Me.lbl_extra1.Size = New System.Drawing.Size(45, 16)
        Me.lbl_extra1.TabIndex = 14
        Me.lbl_extra1.Text = "Extra1"
        '
        'grp_general
        '
        Me.grp_general.Controls.Add(Me.txtbox_name)
        Me.grp_general.Controls.Add(Me.lbl_name)
        Me.grp_general.Controls.Add(Me.cb_type)
        Me.grp_general.Controls.Add(Me.lbl_type)
        Me.grp_general.Location = New System.Drawing.Point(13, 13)
        Me.grp_general.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.grp_general.Name = "grp_general"
        Me.grp_general.Padding = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.grp_general.Size = New System.Drawing.Size(325, 87)
        Me.grp_general.TabIndex = 15
        Me.grp_general.TabStop = False
        Me.grp_general.Text = "Projection Properties"
        '
        'grp_param
        '
        Me.grp_param.Controls.Add(Me.txtbox_extra2)
        Me.grp_param.Controls.Add(Me.lbl_extra2)
        Me.grp_param.Controls.Add(Me.lbl_f0)
        Me.grp_param.Controls.Add(Me.txtbox_FN)
        Me.grp_param.Controls.Add(Me.txtbox_l0)
        Me.grp_param.Controls.Add(Me.lbl_l0)
        Me.grp_param.Controls.Add(Me.txtbox_f0)
        Me.grp_param.Controls.Add(Me.txtbox_extra1)
        Me.grp_param.Controls.Add(Me.lbl_FN)
        Me.grp_param.Controls.Add(Me.lbl_FE)
        Me.grp_param.Controls.Add(Me.lbl_extra1)
        Me.grp_param.Controls.Add(Me.txtbox_FE)
        Me.grp_param.Location = New System.Drawing.Point(15, 108)
        Me.grp_param.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.grp_param.Name = "grp_param"
        Me.grp_param.Padding = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.grp_param.Size = New System.Drawing.Size(323, 206)
        Me.grp_param.TabIndex = 16
        Me.grp_param.TabStop = False
        Me.grp_param.Text = "Projection Parameters"
        '
        'txtbox_extra2
        '
        Me.txtbox_extra2.Location = New System.Drawing.Point(194, 173)
        Me.txtbox_extra2.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtbox_extra2.Name = "txtbox_extra2"
        Me.txtbox_extra2.Size = New System.Drawing.Size(115, 22)
        Me.txtbox_extra2.TabIndex = 15
        '
        'lbl_extra2
        '
        Me.lbl_extra2.AutoSize = True
        Me.lbl_extra2.Location = New System.Drawing.Point(13, 176)
        Me.lbl_extra2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbl_extra2.Name = "lbl_extra2"
        Me.lbl_extra2.Size = New System.Drawing.Size(45, 16)
        Me.lbl_extra2.TabIndex = 16
        Me.lbl_extra2.Text = "Extra2"
        '
        'btn_cancel
        '
        Me.btn_cancel.Location = New System.Drawing.Point(224, 322)
        Me.btn_cancel.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(100, 30)
        Me.btn_cancel.TabIndex = 17
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'ProjectionEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(352, 362)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.grp_param)
        Me.Controls.Add(Me.btn_edit)
        Me.Controls.Add(Me.grp_general)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProjectionEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Projection Editor"
        Me.grp_general.ResumeLayout(False)
        Me.grp_general.PerformLayout()
        Me.grp_param.ResumeLayout(False)
        Me.grp_param.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btn_edit As System.Windows.Forms.Button
    Friend WithEvents cb_type As System.Windows.Forms.ComboBox
    Friend WithEvents txtbox_f0 As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_l0 As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_FE As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_FN As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_extra1 As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_name As System.Windows.Forms.TextBox
    Friend WithEvents lbl_name As System.Windows.Forms.Label
    Friend WithEvents lbl_type As System.Windows.Forms.Label
    Friend WithEvents lbl_f0 As System.Windows.Forms.Label
    Friend WithEvents lbl_l0 As System.Windows.Forms.Label
    Friend WithEvents lbl_FE As System.Windows.Forms.Label
    Friend WithEvents lbl_FN As System.Windows.Forms.Label
    Friend WithEvents lbl_extra1 As System.Windows.Forms.Label
    Friend WithEvents grp_general As System.Windows.Forms.GroupBox
    Friend WithEvents grp_param As System.Windows.Forms.GroupBox
    Friend WithEvents txtbox_extra2 As System.Windows.Forms.TextBox
    Friend WithEvents lbl_extra2 As System.Windows.Forms.Label
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
End Class
