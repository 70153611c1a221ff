<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Inner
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
        Me.pnl1 = New System.Windows.Forms.Panel
        Me.gb_translations = New System.Windows.Forms.GroupBox
        Me.chBox_scale = New System.Windows.Forms.CheckBox
        Me.chBox_tUp = New System.Windows.Forms.CheckBox
        Me.gb_rankDef = New System.Windows.Forms.GroupBox
        Me.lstBox_rankDef = New System.Windows.Forms.ListBox
        Me.lbl_mc = New System.Windows.Forms.Label
        Me.lbl_num = New System.Windows.Forms.Label
        Me.lst_stations = New System.Windows.Forms.ListView
        Me.colName = New System.Windows.Forms.ColumnHeader
        Me.btn_ok = New System.Windows.Forms.Button
        Me.btn_cancel = New System.Windows.Forms.Button
        Me.pnl2 = New System.Windows.Forms.Panel
        Me.pnl1.SuspendLayout()
        Me.gb_translations.SuspendLayout()
        Me.gb_rankDef.SuspendLayout()
        Me.pnl2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnl1
        '
        Me.pnl1.Controls.Add(Me.gb_translations)
        Me.pnl1.Controls.Add(Me.gb_rankDef)
        Me.pnl1.Controls.Add(Me.lst_stations)
        Me.pnl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnl1.Location = New System.Drawing.Point(0, 0)
        Me.pnl1.Margin = New System.Windows.Forms.Padding(4)
        Me.pnl1.Name = "pnl1"
        Me.pnl1.Size = New System.Drawing.Size(475, 289)
        Me.pnl1.TabIndex = 11
        '
        'gb_translations
        '
        Me.gb_translations.Controls.Add(Me.chBox_scale)
        Me.gb_translations.Controls.Add(Me.chBox_tUp)
        Me.gb_translations.Location = New System.Drawing.Point(16, 15)
        Me.gb_translations.Margin = New System.Windows.Forms.Padding(4)
        Me.gb_translations.Name = "gb_translations"
        Me.gb_translations.Padding = New System.Windows.Forms.Padding(4)
        Me.gb_translations.Size = New System.Drawing.Size(216, 93)
        Me.gb_translations.TabIndex = 9
        Me.gb_translations.TabStop = False
        Me.gb_translations.Text = "Inner Constraints"
        '
        'chBox_scale
        '
        Me.chBox_scale.AutoSize = True
        Me.chBox_scale.Location = New System.Drawing.Point(9, 57)
        Me.chBox_scale.Margin = New System.Windows.Forms.Padding(5)
        Me.chBox_scale.Name = "chBox_scale"
        Me.chBox_scale.Size = New System.Drawing.Size(62, 20)
        Me.chBox_scale.TabIndex = 6
        Me.chBox_scale.Text = "Scale"
        Me.chBox_scale.UseVisualStyleBackColor = True
        '
        'chBox_tUp
        '
        Me.chBox_tUp.AutoSize = True
        Me.chBox_tUp.Checked = True
        Me.chBox_tUp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chBox_tUp.Enabled = False
        Me.chBox_tUp.Location = New System.Drawing.Point(9, 27)
        Me.chBox_tUp.Margin = New System.Windows.Forms.Padding(5)
        Me.chBox_tUp.Name = "chBox_tUp"
        Me.chBox_tUp.Size = New System.Drawing.Size(142, 20)
        Me.chBox_tUp.TabIndex = 2
        Me.chBox_tUp.Text = "Vertical Translation"
        Me.chBox_tUp.UseVisualStyleBackColor = True
        '
        'gb_rankDef
        '
        Me.gb_rankDef.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.gb_rankDef.Controls.Add(Me.lstBox_rankDef)
        Me.gb_rankDef.Controls.Add(Me.lbl_mc)
        Me.gb_rankDef.Controls.Add(Me.lbl_num)
        Me.gb_rankDef.Location = New System.Drawing.Point(241, 11)
        Me.gb_rankDef.Margin = New System.Windows.Forms.Padding(4)
        Me.gb_rankDef.Name = "gb_rankDef"
        Me.gb_rankDef.Padding = New System.Windows.Forms.Padding(4)
        Me.gb_rankDef.Size = New System.Drawing.Size(225, 254)
        Me.gb_rankDef.TabIndex = 8
        Me.gb_rankDef.TabStop = False
        Me.gb_rankDef.Text = "Network Rank Deficiency"
        '
        'lstBox_rankDef
        '
        Me.lstBox_rankDef.ForeColor = System.Drawing.Color.OrangeRed
        Me.lstBox_rankDef.FormattingEnabled = True
        Me.lstBox_rankDef.ItemHeight = 16
        Me.lstBox_rankDef.Location = New System.Drawing.Point(8, 26)
        Me.lstBox_rankDef.Margin = New System.Windows.Forms.Padding(4)
        Me.lstBox_rankDef.Name = "lstBox_rankDef"
        Me.lstBox_rankDef.Size = New System.Drawing.Size(209, 164)
        Me.lstBox_rankDef.TabIndex = 1
        '
        'lbl_mc
        '
        Me.lbl_mc.Location = New System.Drawing.Point(8, 204)
        Me.lbl_mc.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_mc.Name = "lbl_mc"
        Me.lbl_mc.Size = New System.Drawing.Size(140, 32)
        Me.lbl_mc.TabIndex = 2
        Me.lbl_mc.Text = "Minimum number of required constraints :"
        '
        'lbl_num
        '
        Me.lbl_num.AutoSize = True
        Me.lbl_num.ForeColor = System.Drawing.Color.OrangeRed
        Me.lbl_num.Location = New System.Drawing.Point(144, 220)
        Me.lbl_num.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_num.Name = "lbl_num"
        Me.lbl_num.Size = New System.Drawing.Size(56, 16)
        Me.lbl_num.TabIndex = 5
        Me.lbl_num.Text = "Number"
        '
        'lst_stations
        '
        Me.lst_stations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName})
        Me.lst_stations.Enabled = False
        Me.lst_stations.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lst_stations.FullRowSelect = True
        Me.lst_stations.GridLines = True
        Me.lst_stations.Location = New System.Drawing.Point(16, 118)
        Me.lst_stations.Margin = New System.Windows.Forms.Padding(5)
        Me.lst_stations.MultiSelect = False
        Me.lst_stations.Name = "lst_stations"
        Me.lst_stations.Size = New System.Drawing.Size(216, 147)
        Me.lst_stations.TabIndex = 0
        Me.lst_stations.UseCompatibleStateImageBehavior = False
        Me.lst_stations.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Free Network"
        Me.colName.Width = 210
        '
        'btn_ok
        '
        Me.btn_ok.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.btn_ok.Location = New System.Drawing.Point(234, 5)
        Me.btn_ok.Margin = New System.Windows.Forms.Padding(5)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(109, 31)
        Me.btn_ok.TabIndex = 1
        Me.btn_ok.Text = "Ok"
        Me.btn_ok.UseVisualStyleBackColor = True
        '
        'btn_cancel
        '
        Me.btn_cancel.Location = New System.Drawing.Point(352, 4)
        Me.btn_cancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(109, 31)
        Me.btn_cancel.TabIndex = 4
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'pnl2
        '
        Me.pnl2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl2.Controls.Add(Me.btn_ok)
        Me.pnl2.Controls.Add(Me.btn_cancel)
        Me.pnl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnl2.Location = New System.Drawing.Point(0, 292)
        Me.pnl2.Margin = New System.Windows.Forms.Padding(4)
        Me.pnl2.Name = "pnl2"
        Me.pnl2.Size = New System.Drawing.Size(475, 45)
        Me.pnl2.TabIndex = 12
        '
        'Inner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(475, 337)
        Me.Controls.Add(Me.pnl1)
        Me.Controls.Add(Me.pnl2)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximumSize = New System.Drawing.Size(491, 375)
        Me.MinimumSize = New System.Drawing.Size(491, 375)
        Me.Name = "Inner"
        Me.Text = "Inner Constraints"
        Me.pnl1.ResumeLayout(False)
        Me.gb_translations.ResumeLayout(False)
        Me.gb_translations.PerformLayout()
        Me.gb_rankDef.ResumeLayout(False)
        Me.gb_rankDef.PerformLayout()
        Me.pnl2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnl1 As System.Windows.Forms.Panel
    Friend WithEvents gb_translations As System.Windows.Forms.GroupBox
    Friend WithEvents chBox_scale As System.Windows.Forms.CheckBox
    Friend WithEvents chBox_tUp As System.Windows.Forms.CheckBox
    Friend WithEvents gb_rankDef As System.Windows.Forms.GroupBox
    Friend WithEvents lstBox_rankDef As System.Windows.Forms.ListBox
    Friend WithEvents lbl_mc As System.Windows.Forms.Label
    Friend WithEvents lbl_num As System.Windows.Forms.Label
    Friend WithEvents lst_stations As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents pnl2 As System.Windows.Forms.Panel
End Class
