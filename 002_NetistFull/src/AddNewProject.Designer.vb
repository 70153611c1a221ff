<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddNewProject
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
        Me.lbl_name = New System.Windows.Forms.Label()
        Me.lbl_type = New System.Windows.Forms.Label()
        Me.lbl_path = New System.Windows.Forms.Label()
        Me.btn_ok = New System.Windows.Forms.Button()
        Me.btn_browse = New System.Windows.Forms.Button()
        Me.txtbox_name = New System.Windows.Forms.TextBox()
        Me.txtbox_directory = New System.Windows.Forms.TextBox()
        Me.cbox_type = New System.Windows.Forms.ComboBox()
        Me.btn_cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lbl_name
        '
        Me.lbl_name.AutoSize = True
        Me.lbl_name.Location = New System.Drawing.Point(23, 28)
        Me.lbl_name.Name = "lbl_name"
        Me.lbl_name.Size = New System.Drawing.Size(51, 16)
        Me.lbl_name.TabIndex = 0
        Me.lbl_name.Text = "Name :"
        '
        'lbl_type
        '
        Me.lbl_type.AutoSize = True
        Me.lbl_type.Location = New System.Drawing.Point(23, 57)
        Me.lbl_type.Name = "lbl_type"
        Me.lbl_type.Size = New System.Drawing.Size(46, 16)
        Me.lbl_type.TabIndex = 1
        Me.lbl_type.Text = "Type :"
        '
        'lbl_path
        '
        Me.lbl_path.AutoSize = True
        Me.lbl_path.Location = New System.Drawing.Point(23, 88)
        Me.lbl_path.Name = "lbl_path"
        Me.lbl_path.Size = New System.Drawing.Size(41, 16)
        Me.lbl_path.TabIndex = 2
        Me.lbl_path.Text = "Path :"
        '
        'btn_ok
        '
        Me.btn_ok.Location = New System.Drawing.Point(242, 127)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(75, 26)
        Me.btn_ok.TabIndex = 3
        Me.btn_ok.Text = "Ok"
        Me.btn_ok.UseVisualStyleBackColor = True
        '
        'btn_browse
        '
        Me.btn_browse.Location = New System.Drawing.Point(323, 85)
        Me.btn_browse.Name = "btn_browse"
        Me.btn_browse.Size = New System.Drawing.Size(75, 23)
        Me.btn_browse.TabIndex = 4
        Me.btn_browse.Text = "Browse"
        Me.btn_browse.UseVisualStyleBackColor = True
        '
        'txtbox_name
        '
        Me.txtbox_name.Location = New System.Drawing.Point(90, 25)
        Me.txtbox_name.Name = "txtbox_name"
        Me.txtbox_name.Size = New System.Drawing.Size(172, 22)
        Me.txtbox_name.TabIndex = 5
        '
        'txtbox_directory
        '
        Me.txtbox_directory.Location = New System.Drawing.Point(90, 88)
        Me.txtbox_directory.Name = "txtbox_directory"
        Me.txtbox_directory.Size = New System.Drawing.Size(227, 22)
        Me.txtbox_directory.TabIndex = 6
        '
        'cbox_type
        '
        Me.cbox_type.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbox_type.FormattingEnabled = True
        Me.cbox_type.Items.AddRange(New Object() {"Vertical Network", "Horizontal Network", "3D Local Network", "3D Geodetic Network"})
        Me.cbox_type.Location = New System.Drawing.Point(90, 54)
        Me.cbox_type.Name = "cbox_type"
        Me.cbox_type.Size = New System.Drawing.Size(172, 24)
        Me.cbox_type.TabIndex = 7
        '
        'btn_cancel
        '
        Me.btn_cancel.Location = New System.Drawing.Point(323, 127)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(75, 26)
        Me.btn_cancel.TabIndex = 8
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'AddNewProject
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(410, 161)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.cbox_type)
        Me.Controls.Add(Me.txtbox_directory)
        Me.Controls.Add(Me.txtbox_name)
        Me.Controls.Add(Me.btn_browse)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.lbl_path)
        Me.Controls.Add(Me.lbl_type)
        Me.Controls.Add(Me.lbl_name)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddNewProject"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Project"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lbl_name As System.Windows.Forms.Label
    Private WithEvents lbl_type As System.Windows.Forms.Label
    Private WithEvents lbl_path As System.Windows.Forms.Label
    Private WithEvents btn_ok As System.Windows.Forms.Button
    Private WithEvents btn_browse As System.Windows.Forms.Button
    Private WithEvents cbox_type As System.Windows.Forms.ComboBox
    Private WithEvents btn_cancel As System.Windows.Forms.Button
    Private WithEvents txtbox_directory As System.Windows.Forms.TextBox
    Private WithEvents txtbox_name As System.Windows.Forms.TextBox
End Class
