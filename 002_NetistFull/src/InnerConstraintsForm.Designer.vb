<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InnerConstraintsForm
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
        Me.chBox_tNorth = New System.Windows.Forms.CheckBox()
        Me.chBox_tEast = New System.Windows.Forms.CheckBox()
        Me.chBox_tUp = New System.Windows.Forms.CheckBox()
        Me.chBox_rotAdditional = New System.Windows.Forms.CheckBox()
        Me.chBox_rotUp = New System.Windows.Forms.CheckBox()
        Me.chBox_scale = New System.Windows.Forms.CheckBox()
        Me.pnl2 = New System.Windows.Forms.Panel()
        Me.btn_ok = New System.Windows.Forms.Button()
        Me.btn_cancel = New System.Windows.Forms.Button()
        Me.lst_stations = New System.Windows.Forms.ListView()
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSelected = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pnl1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gb_constraints = New System.Windows.Forms.GroupBox()
        Me.gb_rankDef = New System.Windows.Forms.GroupBox()
        Me.lstBox_rankDef = New System.Windows.Forms.ListBox()
        Me.lbl_mc = New System.Windows.Forms.Label()
        Me.lbl_num = New System.Windows.Forms.Label()
        Me.pnl2.SuspendLayout()
        Me.pnl1.SuspendLayout()
        Me.gb_constraints.SuspendLayout()
        Me.gb_rankDef.SuspendLayout()
        Me.SuspendLayout()
        '
        'chBox_tNorth
        '
        Me.chBox_tNorth.AutoSize = True
        Me.chBox_tNorth.Location = New System.Drawing.Point(7, 22)
        Me.chBox_tNorth.Margin = New System.Windows.Forms.Padding(4)
        Me.chBox_tNorth.Name = "chBox_tNorth"
        Me.chBox_tNorth.Size = New System.Drawing.Size(129, 20)
        Me.chBox_tNorth.TabIndex = 0
        Me.chBox_tNorth.Text = "North Translation"
        Me.chBox_tNorth.UseVisualStyleBackColor = True
        '
        'chBox_tEast
        '
        Me.chBox_tEast.AutoSize = True
        Me.chBox_tEast.Location = New System.Drawing.Point(7, 50)
        Me.chBox_tEast.Margin = New System.Windows.Forms.Padding(4)
        Me.chBox_tEast.Name = "chBox_tEast"
        Me.chBox_tEast.Size = New System.Drawing.Size(124, 20)
        Me.chBox_tEast.TabIndex = 1
        Me.chBox_tEast.Text = "East Translation"
        Me.chBox_tEast.UseVisualStyleBackColor = True
        '
        'chBox_tUp
        '
        Me.chBox_tUp.AutoSize = True
        Me.chBox_tUp.Location = New System.Drawing.Point(7, 78)
        Me.chBox_tUp.Margin = New System.Windows.Forms.Padding(4)
        Me.chBox_tUp.Name = "chBox_tUp"
        Me.chBox_tUp.Size = New System.Drawing.Size(118, 20)
        Me.chBox_tUp.TabIndex = 2
        Me.chBox_tUp.Text = "Up Translation "
        Me.chBox_tUp.UseVisualStyleBackColor = True
        '
        'chBox_rotAdditional
        '
        Me.chBox_rotAdditional.AutoSize = True
        Me.chBox_rotAdditional.Location = New System.Drawing.Point(139, 50)
        Me.chBox_rotAdditional.Margin = New System.Windows.Forms.Padding(4)
        Me.chBox_rotAdditional.Name = "chBox_rotAdditional"
        Me.chBox_rotAdditional.Size = New System.Drawing.Size(157, 20)
        Me.chBox_rotAdditional.TabIndex = 3
        Me.chBox_rotAdditional.Text = "Additional 2 Rotations"
        Me.chBox_rotAdditional.UseVisualStyleBackColor = True
        '
        'chBox_rotUp
        '
        Me.chBox_rotUp.AutoSize = True
        Me.chBox_rotUp.Location = New System.Drawing.Point(139, 22)
        Me.chBox_rotUp.Margin = New System.Windows.Forms.Padding(4)
        Me.chBox_rotUp.Name = "chBox_rotUp"
        Me.chBox_rotUp.Size = New System.Drawing.Size(140, 20)
        Me.chBox_rotUp.TabIndex = 5
        Me.chBox_rotUp.Text = "Horizontal Rotation"
        Me.chBox_rotUp.UseVisualStyleBackColor = True
        '
        'chBox_scale
        '
        Me.chBox_scale.AutoSize = True
        Me.chBox_scale.Location = New System.Drawing.Point(139, 78)
        Me.chBox_scale.Margin = New System.Windows.Forms.Padding(4)
        Me.chBox_scale.Name = "chBox_scale"
        Me.chBox_scale.Size = New System.Drawing.Size(62, 20)
        Me.chBox_scale.TabIndex = 6
        Me.chBox_scale.Text = "Scale"
        Me.chBox_scale.UseVisualStyleBackColor = True
        '
        'pnl2
        '
        Me.pnl2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl2.Controls.Add(Me.btn_ok)
        Me.pnl2.Controls.Add(Me.btn_cancel)
        Me.pnl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnl2.Location = New System.Drawing.Point(0, 300)
        Me.pnl2.Name = "pnl2"
        Me.pnl2.Size = New System.Drawing.Size(608, 54)
        Me.pnl2.TabIndex = 8
        '
        'btn_ok
        '
        Me.btn_ok.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.btn_ok.Location = New System.Drawing.Point(360, 10)
        Me.btn_ok.Margin = New System.Windows.Forms.Padding(4)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(109, 31)
        Me.btn_ok.TabIndex = 1
        Me.btn_ok.Text = "Ok"
        Me.btn_ok.UseVisualStyleBackColor = True
        '
        'btn_cancel
        '
        Me.btn_cancel.Location = New System.Drawing.Point(476, 10)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(114, 31)
        Me.btn_cancel.TabIndex = 4
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'lst_stations
        '
        Me.lst_stations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colSelected})
        Me.lst_stations.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lst_stations.FullRowSelect = True
        Me.lst_stations.GridLines = True
        Me.lst_stations.Location = New System.Drawing.Point(12, 130)
        Me.lst_stations.Margin = New System.Windows.Forms.Padding(4)
        Me.lst_stations.MultiSelect = False
        Me.lst_stations.Name = "lst_stations"
        Me.lst_stations.Size = New System.Drawing.Size(361, 147)
        Me.lst_stations.TabIndex = 0
        Me.lst_stations.UseCompatibleStateImageBehavior = False
        Me.lst_stations.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Control Station"
        Me.colName.Width = 115
        '
        'colSelected
        '
        Me.colSelected.Text = "Selection"
        Me.colSelected.Width = 94
        '
        'pnl1
        '
        Me.pnl1.Controls.Add(Me.Label1)
        Me.pnl1.Controls.Add(Me.gb_constraints)
        Me.pnl1.Controls.Add(Me.gb_rankDef)
        Me.pnl1.Controls.Add(Me.lst_stations)
        Me.pnl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnl1.Location = New System.Drawing.Point(0, 0)
        Me.pnl1.Name = "pnl1"
        Me.pnl1.Size = New System.Drawing.Size(608, 332)
        Me.pnl1.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 281)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(256, 16)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Click station to select"
        '
        'gb_constraints
        '
        Me.gb_constraints.Controls.Add(Me.chBox_tNorth)
        Me.gb_constraints.Controls.Add(Me.chBox_tEast)
        Me.gb_constraints.Controls.Add(Me.chBox_scale)
        Me.gb_constraints.Controls.Add(Me.chBox_tUp)
        Me.gb_constraints.Controls.Add(Me.chBox_rotAdditional)
        Me.gb_constraints.Controls.Add(Me.chBox_rotUp)
        Me.gb_constraints.Location = New System.Drawing.Point(12, 12)
        Me.gb_constraints.Name = "gb_constraints"
        Me.gb_constraints.Size = New System.Drawing.Size(361, 111)
        Me.gb_constraints.TabIndex = 9
        Me.gb_constraints.TabStop = False
        Me.gb_constraints.Text = "Inner Constraints"
        '
        'gb_rankDef
        '
        Me.gb_rankDef.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.gb_rankDef.Controls.Add(Me.lstBox_rankDef)
        Me.gb_rankDef.Controls.Add(Me.lbl_mc)
        Me.gb_rankDef.Controls.Add(Me.lbl_num)
        Me.gb_rankDef.Location = New System.Drawing.Point(381, 13)
        Me.gb_rankDef.Name = "gb_rankDef"
        Me.gb_rankDef.Size = New System.Drawing.Size(210, 264)
        Me.gb_rankDef.TabIndex = 8
        Me.gb_rankDef.TabStop = False
        Me.gb_rankDef.Text = "Network Rank Deficiency"
        '
        'lstBox_rankDef
        '
        Me.lstBox_rankDef.ForeColor = System.Drawing.Color.OrangeRed
        Me.lstBox_rankDef.FormattingEnabled = True
        Me.lstBox_rankDef.ItemHeight = 16
        Me.lstBox_rankDef.Location = New System.Drawing.Point(6, 21)
        Me.lstBox_rankDef.Name = "lstBox_rankDef"
        Me.lstBox_rankDef.Size = New System.Drawing.Size(198, 196)
        Me.lstBox_rankDef.TabIndex = 1
        '
        'lbl_mc
        '
        Me.lbl_mc.Location = New System.Drawing.Point(6, 220)
        Me.lbl_mc.Name = "lbl_mc"
        Me.lbl_mc.Size = New System.Drawing.Size(140, 32)
        Me.lbl_mc.TabIndex = 2
        Me.lbl_mc.Text = "Minimm number of required constraints :" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'lbl_num
        '
        Me.lbl_num.AutoSize = True
        Me.lbl_num.ForeColor = System.Drawing.Color.OrangeRed
        Me.lbl_num.Location = New System.Drawing.Point(148, 236)
        Me.lbl_num.Name = "lbl_num"
        Me.lbl_num.Size = New System.Drawing.Size(56, 16)
        Me.lbl_num.TabIndex = 5
        Me.lbl_num.Text = "Number"
        '
        'InnerConstraintsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(608, 354)
        Me.Controls.Add(Me.pnl2)
        Me.Controls.Add(Me.pnl1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InnerConstraintsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Inner Constraints"
        Me.pnl2.ResumeLayout(False)
        Me.pnl1.ResumeLayout(False)
        Me.gb_constraints.ResumeLayout(False)
        Me.gb_constraints.PerformLayout()
        Me.gb_rankDef.ResumeLayout(False)
        Me.gb_rankDef.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chBox_tNorth As System.Windows.Forms.CheckBox
    Friend WithEvents chBox_tEast As System.Windows.Forms.CheckBox
    Friend WithEvents chBox_tUp As System.Windows.Forms.CheckBox
    Friend WithEvents chBox_rotAdditional As System.Windows.Forms.CheckBox
    Friend WithEvents chBox_rotUp As System.Windows.Forms.CheckBox
    Friend WithEvents chBox_scale As System.Windows.Forms.CheckBox
    Friend WithEvents pnl2 As System.Windows.Forms.Panel
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents pnl1 As System.Windows.Forms.Panel
    Friend WithEvents lst_stations As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents gb_rankDef As System.Windows.Forms.GroupBox
    Friend WithEvents lstBox_rankDef As System.Windows.Forms.ListBox
    Friend WithEvents lbl_mc As System.Windows.Forms.Label
    Friend WithEvents lbl_num As System.Windows.Forms.Label
    Friend WithEvents gb_constraints As System.Windows.Forms.GroupBox
    Friend WithEvents colSelected As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
