<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EllipsoidAndProjectionForm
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
        Me.components = New System.ComponentModel.Container()
        Me.lstv_projections = New System.Windows.Forms.ListView()
        Me.lv_proj_name = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lv_proj_type = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lv_proj_build = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cms = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbc_data = New System.Windows.Forms.TabControl()
        Me.tbp_projections = New System.Windows.Forms.TabPage()
        Me.tbc_ellipsoids = New System.Windows.Forms.TabPage()
        Me.lstv_ellipsoids = New System.Windows.Forms.ListView()
        Me.lv_ell_name = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lv_ell_build = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btn_add = New System.Windows.Forms.Button()
        Me.cms.SuspendLayout()
        Me.tbc_data.SuspendLayout()
        Me.tbp_projections.SuspendLayout()
        Me.tbc_ellipsoids.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstv_projections
        '
        Me.lstv_projections.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.lv_proj_name, Me.lv_proj_type, Me.lv_proj_build})
        Me.lstv_projections.ContextMenuStrip = Me.cms
        Me.lstv_projections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstv_projections.FullRowSelect = True
        Me.lstv_projections.GridLines = True
        Me.lstv_projections.Location = New System.Drawing.Point(3, 3)
        Me.lstv_projections.MultiSelect = False
        Me.lstv_projections.Name = "lstv_projections"
        Me.lstv_projections.Size = New System.Drawing.Size(493, 237)
        Me.lstv_projections.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstv_projections.TabIndex = 0
        Me.lstv_projections.UseCompatibleStateImageBehavior = False
        Me.lstv_projections.View = System.Windows.Forms.View.Details
        '
        'lv_proj_name
        '
        Me.lv_proj_name.Text = "Name"
        Me.lv_proj_name.Width = 108
        '
        'lv_proj_type
        '
        Me.lv_proj_type.Text = "Type"
        Me.lv_proj_type.Width = 107
        '
        'lv_proj_build
        '
        Me.lv_proj_build.Text = "Build"
        Me.lv_proj_build.Width = 111
        '
        'cms
        '
        Me.cms.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToolStripMenuItem, Me.EditToolStripMenuItem, Me.DeleteToolStripMenuItem})
        Me.cms.Name = "cms"
        Me.cms.Size = New System.Drawing.Size(124, 70)
        '
        'AddToolStripMenuItem
        '
        Me.AddToolStripMenuItem.Name = "AddToolStripMenuItem"
        Me.AddToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.AddToolStripMenuItem.Text = "Add New"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(123, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'tbc_data
        '
        Me.tbc_data.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tbc_data.Controls.Add(Me.tbp_projections)
        Me.tbc_data.Controls.Add(Me.tbc_ellipsoids)
        Me.tbc_data.Location = New System.Drawing.Point(12, 12)
        Me.tbc_data.Name = "tbc_data"
        Me.tbc_data.SelectedIndex = 0
        Me.tbc_data.Size = New System.Drawing.Size(507, 272)
        Me.tbc_data.TabIndex = 4
        '
        'tbp_projections
        '
        Me.tbp_projections.Controls.Add(Me.lstv_projections)
        Me.tbp_projections.Location = New System.Drawing.Point(4, 25)
        Me.tbp_projections.Name = "tbp_projections"
        Me.tbp_projections.Padding = New System.Windows.Forms.Padding(3)
        Me.tbp_projections.Size = New System.Drawing.Size(499, 243)
        Me.tbp_projections.TabIndex = 0
        Me.tbp_projections.Text = "Projections"
        Me.tbp_projections.UseVisualStyleBackColor = True
        '
        'tbc_ellipsoids
        '
        Me.tbc_ellipsoids.Controls.Add(Me.lstv_ellipsoids)
        Me.tbc_ellipsoids.Location = New System.Drawing.Point(4, 25)
        Me.tbc_ellipsoids.Name = "tbc_ellipsoids"
        Me.tbc_ellipsoids.Padding = New System.Windows.Forms.Padding(3)
        Me.tbc_ellipsoids.Size = New System.Drawing.Size(499, 243)
        Me.tbc_ellipsoids.TabIndex = 1
        Me.tbc_ellipsoids.Text = "Ellipsoids"
        Me.tbc_ellipsoids.UseVisualStyleBackColor = True
        '
        'lstv_ellipsoids
        '
        Me.lstv_ellipsoids.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.lv_ell_name, Me.lv_ell_build})
        Me.lstv_ellipsoids.ContextMenuStrip = Me.cms
        Me.lstv_ellipsoids.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstv_ellipsoids.FullRowSelect = True
        Me.lstv_ellipsoids.GridLines = True
        Me.lstv_ellipsoids.Location = New System.Drawing.Point(3, 3)
        Me.lstv_ellipsoids.MultiSelect = False
        Me.lstv_ellipsoids.Name = "lstv_ellipsoids"
        Me.lstv_ellipsoids.Size = New System.Drawing.Size(493, 237)
        Me.lstv_ellipsoids.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstv_ellipsoids.TabIndex = 0
        Me.lstv_ellipsoids.UseCompatibleStateImageBehavior = False
        Me.lstv_ellipsoids.View = System.Windows.Forms.View.Details
        '
        'lv_ell_name
        '
        Me.lv_ell_name.Text = "Name"
        Me.lv_ell_name.Width = 119
        '
        'lv_ell_build
        '
        Me.lv_ell_build.Text = "Build"
        Me.lv_ell_build.Width = 127
        '
        'btn_add
        '
        Me.btn_add.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_add.Location = New System.Drawing.Point(419, 290)
        Me.btn_add.Name = "btn_add"
        Me.btn_add.Size = New System.Drawing.Size(100, 30)
        Me.btn_add.TabIndex = 6
        Me.btn_add.Text = "Add New"
        Me.btn_add.UseVisualStyleBackColor = True
        '
        'EllipsoidAndProjectionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(531, 329)
        Me.Controls.Add(Me.btn_add)
        Me.Controls.Add(Me.tbc_data)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EllipsoidAndProjectionForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Map Projections and Reference Ellipsoids"
        Me.cms.ResumeLayout(False)
        Me.tbc_data.ResumeLayout(False)
        Me.tbp_projections.ResumeLayout(False)
        Me.tbc_ellipsoids.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents lstv_projections As System.Windows.Forms.ListView
    Friend WithEvents tbc_data As System.Windows.Forms.TabControl
    Friend WithEvents tbp_projections As System.Windows.Forms.TabPage
    Friend WithEvents tbc_ellipsoids As System.Windows.Forms.TabPage
    Friend WithEvents lstv_ellipsoids As System.Windows.Forms.ListView
    Friend WithEvents lv_proj_name As System.Windows.Forms.ColumnHeader
    Friend WithEvents lv_proj_type As System.Windows.Forms.ColumnHeader
    Friend WithEvents lv_proj_build As System.Windows.Forms.ColumnHeader
    Friend WithEvents lv_ell_name As System.Windows.Forms.ColumnHeader
    Friend WithEvents lv_ell_build As System.Windows.Forms.ColumnHeader
    Friend WithEvents cms As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btn_add As System.Windows.Forms.Button

End Class
