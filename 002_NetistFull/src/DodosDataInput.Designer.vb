<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DodosDataInput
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
        Me.tbc = New System.Windows.Forms.TabControl
        Me.tbp_stations = New System.Windows.Forms.TabPage
        Me.dgv_stations = New System.Windows.Forms.DataGridView
        Me.tbp_spiritLev = New System.Windows.Forms.TabPage
        Me.dgv_spiritLev = New System.Windows.Forms.DataGridView
        Me.dgv_spiritLev_from = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.dgv_spiritLev_to = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.dgv_spiritLev_value = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_spiritLev_sd = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.rightclc_SL = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DisableObservationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EnableObservationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.DeleteObservationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tbp_trigLev = New System.Windows.Forms.TabPage
        Me.dgv_trigLev = New System.Windows.Forms.DataGridView
        Me.dgv_trigLev_from = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.dgv_trigLev_to = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.dgv_trigLev_ih = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_trigLev_th = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_trigLev_dsValue = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_trigLev_dsSd = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_trigLev_zenValue = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_trigLev_zenSd = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.rightclc_TL = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DisableObservationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.EnableObservationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.DeleteObservationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.tbp_gpsLev = New System.Windows.Forms.TabPage
        Me.dgv_gpsLev = New System.Windows.Forms.DataGridView
        Me.dgv_gpsLev_from = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.dgv_gpsLev_To = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.dgv_gpsLev_dh = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_gpsLev_dhSd = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_gpsLev_dN = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_gpsLev_dNSd = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.rightclc_GL = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DisableObservationToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.EnableObservationToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.DeleteObservationToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.dgv_stations_Name = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_stations_Type = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.dgv_stations_Height = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_stations_heightSd = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_stations_geoid = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_stations_approx1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgv_stations_approx2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.tbc.SuspendLayout()
        Me.tbp_stations.SuspendLayout()
        CType(Me.dgv_stations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbp_spiritLev.SuspendLayout()
        CType(Me.dgv_spiritLev, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.rightclc_SL.SuspendLayout()
        Me.tbp_trigLev.SuspendLayout()
        CType(Me.dgv_trigLev, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.rightclc_TL.SuspendLayout()
        Me.tbp_gpsLev.SuspendLayout()
        CType(Me.dgv_gpsLev, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.rightclc_GL.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbc
        '
        Me.tbc.Controls.Add(Me.tbp_stations)
        Me.tbc.Controls.Add(Me.tbp_spiritLev)
        Me.tbc.Controls.Add(Me.tbp_trigLev)
        Me.tbc.Controls.Add(Me.tbp_gpsLev)
        Me.tbc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbc.Location = New System.Drawing.Point(0, 0)
        Me.tbc.Margin = New System.Windows.Forms.Padding(4)
        Me.tbc.Name = "tbc"
        Me.tbc.Padding = New System.Drawing.Point(7, 7)
        Me.tbc.SelectedIndex = 0
        Me.tbc.Size = New System.Drawing.Size(857, 403)
        Me.tbc.TabIndex = 0
        '
        'tbp_stations
        '
        Me.tbp_stations.Controls.Add(Me.dgv_stations)
        Me.tbp_stations.Location = New System.Drawing.Point(4, 33)
        Me.tbp_stations.Margin = New System.Windows.Forms.Padding(4)
        Me.tbp_stations.Name = "tbp_stations"
        Me.tbp_stations.Size = New System.Drawing.Size(849, 366)
        Me.tbp_stations.TabIndex = 0
        Me.tbp_stations.Text = "Stations"
        Me.tbp_stations.UseVisualStyleBackColor = True
        '
        'dgv_stations
        '
        Me.dgv_stations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_stations.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgv_stations_Name, Me.dgv_stations_Type, Me.dgv_stations_Height, Me.dgv_stations_heightSd, Me.dgv_stations_geoid, Me.dgv_stations_approx1, Me.dgv_stations_approx2})
        Me.dgv_stations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_stations.Location = New System.Drawing.Point(0, 0)
        Me.dgv_stations.Name = "dgv_stations"
        Me.dgv_stations.Size = New System.Drawing.Size(849, 366)
        Me.dgv_stations.TabIndex = 0
        '
        'tbp_spiritLev
        '
        Me.tbp_spiritLev.Controls.Add(Me.dgv_spiritLev)
        Me.tbp_spiritLev.Location = New System.Drawing.Point(4, 33)
        Me.tbp_spiritLev.Margin = New System.Windows.Forms.Padding(4)
        Me.tbp_spiritLev.Name = "tbp_spiritLev"
        Me.tbp_spiritLev.Size = New System.Drawing.Size(849, 366)
        Me.tbp_spiritLev.TabIndex = 1
        Me.tbp_spiritLev.Text = "Spirit Levelling"
        Me.tbp_spiritLev.UseVisualStyleBackColor = True
        '
        'dgv_spiritLev
        '
        Me.dgv_spiritLev.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_spiritLev.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgv_spiritLev_from, Me.dgv_spiritLev_to, Me.dgv_spiritLev_value, Me.dgv_spiritLev_sd})
        Me.dgv_spiritLev.ContextMenuStrip = Me.rightclc_SL
        Me.dgv_spiritLev.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_spiritLev.Location = New System.Drawing.Point(0, 0)
        Me.dgv_spiritLev.Name = "dgv_spiritLev"
        Me.dgv_spiritLev.Size = New System.Drawing.Size(849, 366)
        Me.dgv_spiritLev.TabIndex = 1
        '
        'dgv_spiritLev_from
        '
        Me.dgv_spiritLev_from.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dgv_spiritLev_from.HeaderText = "From"
        Me.dgv_spiritLev_from.Name = "dgv_spiritLev_from"
        Me.dgv_spiritLev_from.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_spiritLev_from.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dgv_spiritLev_to
        '
        Me.dgv_spiritLev_to.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dgv_spiritLev_to.HeaderText = "To"
        Me.dgv_spiritLev_to.Name = "dgv_spiritLev_to"
        '
        'dgv_spiritLev_value
        '
        Me.dgv_spiritLev_value.HeaderText = "Ortho Height Difference (m)"
        Me.dgv_spiritLev_value.Name = "dgv_spiritLev_value"
        Me.dgv_spiritLev_value.Width = 120
        '
        'dgv_spiritLev_sd
        '
        Me.dgv_spiritLev_sd.HeaderText = "Sd (m)"
        Me.dgv_spiritLev_sd.Name = "dgv_spiritLev_sd"
        '
        'rightclc_SL
        '
        Me.rightclc_SL.AllowMerge = False
        Me.rightclc_SL.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DisableObservationToolStripMenuItem, Me.EnableObservationToolStripMenuItem, Me.ToolStripSeparator1, Me.DeleteObservationToolStripMenuItem})
        Me.rightclc_SL.Name = "rightclc_SL"
        Me.rightclc_SL.Size = New System.Drawing.Size(180, 76)
        '
        'DisableObservationToolStripMenuItem
        '
        Me.DisableObservationToolStripMenuItem.Name = "DisableObservationToolStripMenuItem"
        Me.DisableObservationToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.DisableObservationToolStripMenuItem.Text = "Disable Observation"
        '
        'EnableObservationToolStripMenuItem
        '
        Me.EnableObservationToolStripMenuItem.Name = "EnableObservationToolStripMenuItem"
        Me.EnableObservationToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.EnableObservationToolStripMenuItem.Text = "Enable Observation"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(176, 6)
        '
        'DeleteObservationToolStripMenuItem
        '
        Me.DeleteObservationToolStripMenuItem.Name = "DeleteObservationToolStripMenuItem"
        Me.DeleteObservationToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.DeleteObservationToolStripMenuItem.Text = "Delete Observation"
        '
        'tbp_trigLev
        '
        Me.tbp_trigLev.Controls.Add(Me.dgv_trigLev)
        Me.tbp_trigLev.Location = New System.Drawing.Point(4, 33)
        Me.tbp_trigLev.Margin = New System.Windows.Forms.Padding(4)
        Me.tbp_trigLev.Name = "tbp_trigLev"
        Me.tbp_trigLev.Size = New System.Drawing.Size(849, 366)
        Me.tbp_trigLev.TabIndex = 2
        Me.tbp_trigLev.Text = "Trigonometric Levelling"
        Me.tbp_trigLev.UseVisualStyleBackColor = True
        '
        'dgv_trigLev
        '
        Me.dgv_trigLev.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_trigLev.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgv_trigLev_from, Me.dgv_trigLev_to, Me.dgv_trigLev_ih, Me.dgv_trigLev_th, Me.dgv_trigLev_dsValue, Me.dgv_trigLev_dsSd, Me.dgv_trigLev_zenValue, Me.dgv_trigLev_zenSd})
        Me.dgv_trigLev.ContextMenuStrip = Me.rightclc_TL
        Me.dgv_trigLev.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_trigLev.Location = New System.Drawing.Point(0, 0)
        Me.dgv_trigLev.Name = "dgv_trigLev"
        Me.dgv_trigLev.Size = New System.Drawing.Size(849, 366)
        Me.dgv_trigLev.TabIndex = 1
        '
        'dgv_trigLev_from
        '
        Me.dgv_trigLev_from.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dgv_trigLev_from.HeaderText = "From"
        Me.dgv_trigLev_from.Name = "dgv_trigLev_from"
        '
        'dgv_trigLev_to
        '
        Me.dgv_trigLev_to.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dgv_trigLev_to.HeaderText = "To"
        Me.dgv_trigLev_to.Name = "dgv_trigLev_to"
        '
        'dgv_trigLev_ih
        '
        Me.dgv_trigLev_ih.HeaderText = "Instrument Height (m)"
        Me.dgv_trigLev_ih.Name = "dgv_trigLev_ih"
        '
        'dgv_trigLev_th
        '
        Me.dgv_trigLev_th.HeaderText = "Target Height (m)"
        Me.dgv_trigLev_th.Name = "dgv_trigLev_th"
        '
        'dgv_trigLev_dsValue
        '
        Me.dgv_trigLev_dsValue.HeaderText = "Slope Distance (m)"
        Me.dgv_trigLev_dsValue.Name = "dgv_trigLev_dsValue"
        '
        'dgv_trigLev_dsSd
        '
        Me.dgv_trigLev_dsSd.HeaderText = "Sd (m)"
        Me.dgv_trigLev_dsSd.Name = "dgv_trigLev_dsSd"
        '
        'dgv_trigLev_zenValue
        '
        Me.dgv_trigLev_zenValue.HeaderText = "Zenith Angle (gon)"
        Me.dgv_trigLev_zenValue.Name = "dgv_trigLev_zenValue"
        '
        'dgv_trigLev_zenSd
        '
        Me.dgv_trigLev_zenSd.HeaderText = "Sd (gon)"
        Me.dgv_trigLev_zenSd.Name = "dgv_trigLev_zenSd"
        '
        'rightclc_TL
        '
        Me.rightclc_TL.AllowMerge = False
        Me.rightclc_TL.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DisableObservationToolStripMenuItem1, Me.EnableObservationToolStripMenuItem1, Me.ToolStripSeparator2, Me.DeleteObservationToolStripMenuItem1})
        Me.rightclc_TL.Name = "rightclc_TL"
        Me.rightclc_TL.Size = New System.Drawing.Size(180, 76)
        '
        'DisableObservationToolStripMenuItem1
        '
        Me.DisableObservationToolStripMenuItem1.Name = "DisableObservationToolStripMenuItem1"
        Me.DisableObservationToolStripMenuItem1.Size = New System.Drawing.Size(179, 22)
        Me.DisableObservationToolStripMenuItem1.Text = "Disable Observation"
        '
        'EnableObservationToolStripMenuItem1
        '
        Me.EnableObservationToolStripMenuItem1.Name = "EnableObservationToolStripMenuItem1"
        Me.EnableObservationToolStripMenuItem1.Size = New System.Drawing.Size(179, 22)
        Me.EnableObservationToolStripMenuItem1.Text = "Enable Observation"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(176, 6)
        '
        'DeleteObservationToolStripMenuItem1
        '
        Me.DeleteObservationToolStripMenuItem1.Name = "DeleteObservationToolStripMenuItem1"
        Me.DeleteObservationToolStripMenuItem1.Size = New System.Drawing.Size(179, 22)
        Me.DeleteObservationToolStripMenuItem1.Text = "Delete Observation"
        '
        'tbp_gpsLev
        '
        Me.tbp_gpsLev.Controls.Add(Me.dgv_gpsLev)
        Me.tbp_gpsLev.Location = New System.Drawing.Point(4, 33)
        Me.tbp_gpsLev.Margin = New System.Windows.Forms.Padding(4)
        Me.tbp_gpsLev.Name = "tbp_gpsLev"
        Me.tbp_gpsLev.Size = New System.Drawing.Size(849, 366)
        Me.tbp_gpsLev.TabIndex = 3
        Me.tbp_gpsLev.Text = "GNSS Levelling"
        Me.tbp_gpsLev.UseVisualStyleBackColor = True
        '
        'dgv_gpsLev
        '
        Me.dgv_gpsLev.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_gpsLev.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgv_gpsLev_from, Me.dgv_gpsLev_To, Me.dgv_gpsLev_dh, Me.dgv_gpsLev_dhSd, Me.dgv_gpsLev_dN, Me.dgv_gpsLev_dNSd})
        Me.dgv_gpsLev.ContextMenuStrip = Me.rightclc_GL
        Me.dgv_gpsLev.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_gpsLev.Location = New System.Drawing.Point(0, 0)
        Me.dgv_gpsLev.Name = "dgv_gpsLev"
        Me.dgv_gpsLev.Size = New System.Drawing.Size(849, 366)
        Me.dgv_gpsLev.TabIndex = 1
        '
        'dgv_gpsLev_from
        '
        Me.dgv_gpsLev_from.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dgv_gpsLev_from.HeaderText = "From"
        Me.dgv_gpsLev_from.Name = "dgv_gpsLev_from"
        '
        'dgv_gpsLev_To
        '
        Me.dgv_gpsLev_To.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dgv_gpsLev_To.HeaderText = "To"
        Me.dgv_gpsLev_To.Name = "dgv_gpsLev_To"
        '
        'dgv_gpsLev_dh
        '
        Me.dgv_gpsLev_dh.HeaderText = "Ellipsoidal Height Diff. (m)"
        Me.dgv_gpsLev_dh.Name = "dgv_gpsLev_dh"
        Me.dgv_gpsLev_dh.Width = 120
        '
        'dgv_gpsLev_dhSd
        '
        Me.dgv_gpsLev_dhSd.HeaderText = "Sd (m)"
        Me.dgv_gpsLev_dhSd.Name = "dgv_gpsLev_dhSd"
        Me.dgv_gpsLev_dhSd.Width = 140
        '
        'dgv_gpsLev_dN
        '
        Me.dgv_gpsLev_dN.HeaderText = "Geoid Height Diff. (m)"
        Me.dgv_gpsLev_dN.Name = "dgv_gpsLev_dN"
        Me.dgv_gpsLev_dN.ReadOnly = True
        Me.dgv_gpsLev_dN.Width = 120
        '
        'dgv_gpsLev_dNSd
        '
        Me.dgv_gpsLev_dNSd.HeaderText = "Sd (m)"
        Me.dgv_gpsLev_dNSd.Name = "dgv_gpsLev_dNSd"
        Me.dgv_gpsLev_dNSd.Width = 120
        '
        'rightclc_GL
        '
        Me.rightclc_GL.AllowMerge = False
        Me.rightclc_GL.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DisableObservationToolStripMenuItem2, Me.EnableObservationToolStripMenuItem2, Me.ToolStripSeparator3, Me.DeleteObservationToolStripMenuItem2})
        Me.rightclc_GL.Name = "ContextMenuStrip1"
        Me.rightclc_GL.Size = New System.Drawing.Size(180, 76)
        '
        'DisableObservationToolStripMenuItem2
        '
        Me.DisableObservationToolStripMenuItem2.Name = "DisableObservationToolStripMenuItem2"
        Me.DisableObservationToolStripMenuItem2.Size = New System.Drawing.Size(179, 22)
        Me.DisableObservationToolStripMenuItem2.Text = "Disable Observation"
        '
        'EnableObservationToolStripMenuItem2
        '
        Me.EnableObservationToolStripMenuItem2.Name = "EnableObservationToolStripMenuItem2"
        Me.EnableObservationToolStripMenuItem2.Size = New System.Drawing.Size(179, 22)
        Me.EnableObservationToolStripMenuItem2.Text = "Enable Observation"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(176, 6)
        '
        'DeleteObservationToolStripMenuItem2
        '
        Me.DeleteObservationToolStripMenuItem2.Name = "DeleteObservationToolStripMenuItem2"
        Me.DeleteObservationToolStripMenuItem2.Size = New System.Drawing.Size(179, 22)
        Me.DeleteObservationToolStripMenuItem2.Text = "Delete Observation"
        '
        'dgv_stations_Name
        '
        Me.dgv_stations_Name.HeaderText = "Station Name"
        Me.dgv_stations_Name.Name = "dgv_stations_Name"
        '
        'dgv_stations_Type
        '
        Me.dgv_stations_Type.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dgv_stations_Type.HeaderText = "Type"
        Me.dgv_stations_Type.Name = "dgv_stations_Type"
        Me.dgv_stations_Type.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_stations_Type.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dgv_stations_Height
        '
        Me.dgv_stations_Height.HeaderText = "Ortho Height (m)"
        Me.dgv_stations_Height.Name = "dgv_stations_Height"
        '
        'dgv_stations_heightSd
        '
        Me.dgv_stations_heightSd.HeaderText = "Sd (m)"
        Me.dgv_stations_heightSd.Name = "dgv_stations_heightSd"
        '
        'dgv_stations_geoid
        '
        Me.dgv_stations_geoid.HeaderText = "Optional Geoid Height (m)"
        Me.dgv_stations_geoid.Name = "dgv_stations_geoid"
        '
        'dgv_stations_approx1
        '
        Me.dgv_stations_approx1.HeaderText = "Latitude (dms)"
        Me.dgv_stations_approx1.Name = "dgv_stations_approx1"
        '
        'dgv_stations_approx2
        '
        Me.dgv_stations_approx2.HeaderText = "Longitude (dms)"
        Me.dgv_stations_approx2.Name = "dgv_stations_approx2"
        Me.dgv_stations_approx2.Width = 110
        '
        'DodosDataInput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(857, 403)
        Me.Controls.Add(Me.tbc)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DodosDataInput"
        Me.Text = "DodosDataInput"
        Me.tbc.ResumeLayout(False)
        Me.tbp_stations.ResumeLayout(False)
        CType(Me.dgv_stations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbp_spiritLev.ResumeLayout(False)
        CType(Me.dgv_spiritLev, System.ComponentModel.ISupportInitialize).EndInit()
        Me.rightclc_SL.ResumeLayout(False)
        Me.tbp_trigLev.ResumeLayout(False)
        CType(Me.dgv_trigLev, System.ComponentModel.ISupportInitialize).EndInit()
        Me.rightclc_TL.ResumeLayout(False)
        Me.tbp_gpsLev.ResumeLayout(False)
        CType(Me.dgv_gpsLev, System.ComponentModel.ISupportInitialize).EndInit()
        Me.rightclc_GL.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbc As System.Windows.Forms.TabControl
    Friend WithEvents tbp_stations As System.Windows.Forms.TabPage
    Friend WithEvents dgv_stations As System.Windows.Forms.DataGridView
    Friend WithEvents tbp_spiritLev As System.Windows.Forms.TabPage
    Friend WithEvents tbp_trigLev As System.Windows.Forms.TabPage
    Friend WithEvents dgv_trigLev As System.Windows.Forms.DataGridView
    Friend WithEvents tbp_gpsLev As System.Windows.Forms.TabPage
    Friend WithEvents dgv_gpsLev As System.Windows.Forms.DataGridView
    Friend WithEvents DisableObservationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnableObservationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents dgv_spiritLev As System.Windows.Forms.DataGridView
    Friend WithEvents DisableObservationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnableObservationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisableObservationToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnableObservationToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents rightclc_SL As System.Windows.Forms.ContextMenuStrip
    Private WithEvents rightclc_TL As System.Windows.Forms.ContextMenuStrip
    Private WithEvents rightclc_GL As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteObservationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteObservationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteObservationToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgv_trigLev_from As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgv_trigLev_to As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgv_trigLev_ih As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_trigLev_th As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_trigLev_dsValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_trigLev_dsSd As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_trigLev_zenValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_trigLev_zenSd As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_gpsLev_from As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgv_gpsLev_To As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgv_gpsLev_dh As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_gpsLev_dhSd As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_gpsLev_dN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_gpsLev_dNSd As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_spiritLev_from As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgv_spiritLev_to As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgv_spiritLev_value As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_spiritLev_sd As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_stations_Name As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_stations_Type As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dgv_stations_Height As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_stations_heightSd As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_stations_geoid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_stations_approx1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgv_stations_approx2 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
