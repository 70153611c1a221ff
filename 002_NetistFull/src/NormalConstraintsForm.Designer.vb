<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NormalConstraintsForm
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
        Me.components = New System.ComponentModel.Container
        Me.cms_menu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FixToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HorizontallyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VerticallyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ConstraintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HorizontallyToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.VerticallyToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.AllToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ClearToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ClearAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.btn_ok = New System.Windows.Forms.Button
        Me.pnl = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.gb_rankDef = New System.Windows.Forms.GroupBox
        Me.lstBox_rankDef = New System.Windows.Forms.ListBox
        Me.lbl_mc = New System.Windows.Forms.Label
        Me.lbl_num = New System.Windows.Forms.Label
        Me.lst_constraints = New System.Windows.Forms.ListView
        Me.colName = New System.Windows.Forms.ColumnHeader
        Me.colContainsApriori = New System.Windows.Forms.ColumnHeader
        Me.colCoord1 = New System.Windows.Forms.ColumnHeader
        Me.colCoord2 = New System.Windows.Forms.ColumnHeader
        Me.colCoord3 = New System.Windows.Forms.ColumnHeader
        Me.pnl2 = New System.Windows.Forms.Panel
        Me.btn_cancel = New System.Windows.Forms.Button
        Me.cms_menu.SuspendLayout()
        Me.pnl.SuspendLayout()
        Me.gb_rankDef.SuspendLayout()
        Me.pnl2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cms_menu
        '
        Me.cms_menu.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.cms_menu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FixToolStripMenuItem, Me.ConstraintToolStripMenuItem, Me.ToolStripSeparator1, Me.ClearToolStripMenuItem, Me.ClearAllToolStripMenuItem})
        Me.cms_menu.Name = "cms_menu"
        Me.cms_menu.ShowImageMargin = False
        Me.cms_menu.Size = New System.Drawing.Size(141, 106)
        '
        'FixToolStripMenuItem
        '
        Me.FixToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HorizontallyToolStripMenuItem, Me.VerticallyToolStripMenuItem, Me.AllToolStripMenuItem})
        Me.FixToolStripMenuItem.Name = "FixToolStripMenuItem"
        Me.FixToolStripMenuItem.Size = New System.Drawing.Size(140, 24)
        Me.FixToolStripMenuItem.Text = "Absolute Fix"
        '
        'HorizontallyToolStripMenuItem
        '
        Me.HorizontallyToolStripMenuItem.Name = "HorizontallyToolStripMenuItem"
        Me.HorizontallyToolStripMenuItem.Size = New System.Drawing.Size(159, 24)
        Me.HorizontallyToolStripMenuItem.Text = "Horizontally"
        '
        'VerticallyToolStripMenuItem
        '
        Me.VerticallyToolStripMenuItem.Name = "VerticallyToolStripMenuItem"
        Me.VerticallyToolStripMenuItem.Size = New System.Drawing.Size(159, 24)
        Me.VerticallyToolStripMenuItem.Text = "Vertically"
        '
        'AllToolStripMenuItem
        '
        Me.AllToolStripMenuItem.Name = "AllToolStripMenuItem"
        Me.AllToolStripMenuItem.Size = New System.Drawing.Size(159, 24)
        Me.AllToolStripMenuItem.Text = "All"
        '
        'ConstraintToolStripMenuItem
        '
        Me.ConstraintToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HorizontallyToolStripMenuItem1, Me.VerticallyToolStripMenuItem1, Me.AllToolStripMenuItem1})
        Me.ConstraintToolStripMenuItem.Name = "ConstraintToolStripMenuItem"
        Me.ConstraintToolStripMenuItem.Size = New System.Drawing.Size(140, 24)
        Me.ConstraintToolStripMenuItem.Text = "Weighted Fix"
        '
        'HorizontallyToolStripMenuItem1
        '
        Me.HorizontallyToolStripMenuItem1.Name = "HorizontallyToolStripMenuItem1"
        Me.HorizontallyToolStripMenuItem1.Size = New System.Drawing.Size(159, 24)
        Me.HorizontallyToolStripMenuItem1.Text = "Horizontally"
        '
        'VerticallyToolStripMenuItem1
        '
        Me.VerticallyToolStripMenuItem1.Name = "VerticallyToolStripMenuItem1"
        Me.VerticallyToolStripMenuItem1.Size = New System.Drawing.Size(159, 24)
        Me.VerticallyToolStripMenuItem1.Text = "Vertically"
        '
        'AllToolStripMenuItem1
        '
        Me.AllToolStripMenuItem1.Name = "AllToolStripMenuItem1"
        Me.AllToolStripMenuItem1.Size = New System.Drawing.Size(159, 24)
        Me.AllToolStripMenuItem1.Text = "All"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(137, 6)
        '
        'ClearToolStripMenuItem
        '
        Me.ClearToolStripMenuItem.Name = "ClearToolStripMenuItem"
        Me.ClearToolStripMenuItem.Size = New System.Drawing.Size(140, 24)
        Me.ClearToolStripMenuItem.Text = "Clear "
        '
        'ClearAllToolStripMenuItem
        '
        Me.ClearAllToolStripMenuItem.Name = "ClearAllToolStripMenuItem"
        Me.ClearAllToolStripMenuItem.Size = New System.Drawing.Size(140, 24)
        Me.ClearAllToolStripMenuItem.Text = "Clear All"
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.btn_ok.Location = New System.Drawing.Point(424, 8)
        Me.btn_ok.Margin = New System.Windows.Forms.Padding(4)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(109, 31)
        Me.btn_ok.TabIndex = 1
        Me.btn_ok.Text = "Ok"
        Me.btn_ok.UseVisualStyleBackColor = True
        '
        'pnl
        '
        Me.pnl.Controls.Add(Me.Label1)
        Me.pnl.Controls.Add(Me.gb_rankDef)
        Me.pnl.Controls.Add(Me.lst_constraints)
        Me.pnl.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnl.Location = New System.Drawing.Point(0, 0)
        Me.pnl.Name = "pnl"
        Me.pnl.Size = New System.Drawing.Size(667, 302)
        Me.pnl.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(10, 281)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(232, 16)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Click station coordinates to constrain"
        '
        'gb_rankDef
        '
        Me.gb_rankDef.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.gb_rankDef.Controls.Add(Me.lstBox_rankDef)
        Me.gb_rankDef.Controls.Add(Me.lbl_mc)
        Me.gb_rankDef.Controls.Add(Me.lbl_num)
        Me.gb_rankDef.Location = New System.Drawing.Point(444, 7)
        Me.gb_rankDef.Name = "gb_rankDef"
        Me.gb_rankDef.Size = New System.Drawing.Size(211, 272)
        Me.gb_rankDef.TabIndex = 7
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
        Me.lbl_mc.Text = "Minimum number of required constraints :" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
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
        'lst_constraints
        '
        Me.lst_constraints.AllowColumnReorder = True
        Me.lst_constraints.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colContainsApriori, Me.colCoord1, Me.colCoord2, Me.colCoord3})
        Me.lst_constraints.ContextMenuStrip = Me.cms_menu
        Me.lst_constraints.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lst_constraints.FullRowSelect = True
        Me.lst_constraints.GridLines = True
        Me.lst_constraints.Location = New System.Drawing.Point(13, 13)
        Me.lst_constraints.Margin = New System.Windows.Forms.Padding(4)
        Me.lst_constraints.MultiSelect = False
        Me.lst_constraints.Name = "lst_constraints"
        Me.lst_constraints.Size = New System.Drawing.Size(424, 266)
        Me.lst_constraints.TabIndex = 0
        Me.lst_constraints.UseCompatibleStateImageBehavior = False
        Me.lst_constraints.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Control Station"
        Me.colName.Width = 101
        '
        'colContainsApriori
        '
        Me.colContainsApriori.Text = "Has Apriori"
        Me.colContainsApriori.Width = 82
        '
        'colCoord1
        '
        Me.colCoord1.Text = "Coord1"
        Me.colCoord1.Width = 75
        '
        'colCoord2
        '
        Me.colCoord2.Text = "Coord2"
        Me.colCoord2.Width = 80
        '
        'colCoord3
        '
        Me.colCoord3.Text = "Coord3"
        Me.colCoord3.Width = 80
        '
        'pnl2
        '
        Me.pnl2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl2.Controls.Add(Me.btn_ok)
        Me.pnl2.Controls.Add(Me.btn_cancel)
        Me.pnl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnl2.Location = New System.Drawing.Point(0, 300)
        Me.pnl2.Name = "pnl2"
        Me.pnl2.Size = New System.Drawing.Size(667, 52)
        Me.pnl2.TabIndex = 4
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(540, 8)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(114, 31)
        Me.btn_cancel.TabIndex = 4
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'NormalConstraintsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(667, 352)
        Me.Controls.Add(Me.pnl2)
        Me.Controls.Add(Me.pnl)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NormalConstraintsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Known Coordinates"
        Me.cms_menu.ResumeLayout(False)
        Me.pnl.ResumeLayout(False)
        Me.gb_rankDef.ResumeLayout(False)
        Me.gb_rankDef.PerformLayout()
        Me.pnl2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents cms_menu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ConstraintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ClearToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FixToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HorizontallyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnl As System.Windows.Forms.Panel
    Friend WithEvents lst_constraints As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colCoord1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents colCoord2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lbl_mc As System.Windows.Forms.Label
    Friend WithEvents pnl2 As System.Windows.Forms.Panel
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents lbl_num As System.Windows.Forms.Label
    Friend WithEvents colContainsApriori As System.Windows.Forms.ColumnHeader
    Friend WithEvents colCoord3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents VerticallyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HorizontallyToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VerticallyToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lstBox_rankDef As System.Windows.Forms.ListBox
    Friend WithEvents gb_rankDef As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
