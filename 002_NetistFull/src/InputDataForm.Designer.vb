<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class InputDataForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle23 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle24 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle27 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle28 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle29 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle30 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle31 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle32 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tbc = New System.Windows.Forms.TabControl()
        Me.tbp_stations = New System.Windows.Forms.TabPage()
        Me.dgv_stations = New System.Windows.Forms.DataGridView()
        Me.dCol_stationName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_station_type = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_station_coord2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_station_coord1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_station_coord3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_station_geoid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_station_defNS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_station_defWE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bs_netistDb = New System.Windows.Forms.BindingSource(Me.components)
        Me.tbp_stVariance = New System.Windows.Forms.TabPage()
        Me.dgv_stVar = New System.Windows.Forms.DataGridView()
        Me.bs_dbStations = New System.Windows.Forms.BindingSource(Me.components)
        Me.tbp_tsSet1 = New System.Windows.Forms.TabPage()
        Me.dgv_ts1 = New System.Windows.Forms.DataGridView()
        Me.dCol_ts1_at = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_ts1_target = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_ts1_ih = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts1_th = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts1_dirSet = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_ts1_dirValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts1_dirSd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts1_dsValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts1_dsSd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts1_zaValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts1_zaSd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cms_Observations = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DisableObservationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnableObservationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbp_tsSet2 = New System.Windows.Forms.TabPage()
        Me.dgv_ts2 = New System.Windows.Forms.DataGridView()
        Me.dCol_ts2_at = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_ts2_bs = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_ts2_target = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_ts2_ih = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts2_th = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts2_haValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts2_haSd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts2_dsValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts2_dsSd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts2_zaValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_ts2_zaSd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbp_gnss = New System.Windows.Forms.TabPage()
        Me.dgv_gnss = New System.Windows.Forms.DataGridView()
        Me.dCol_gnss_at = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_gnss_target = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_gnss_dx = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_gnss_dy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_gnss_dz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_gnss_qxx = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_gnss_qxy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_gnss_qxz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_gnss_qyy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_gnss_qyz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_gnss_qzz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbp_levelling = New System.Windows.Forms.TabPage()
        Me.dgv_lev = New System.Windows.Forms.DataGridView()
        Me.dCol_lev_at = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_lev_target = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_lev_value = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_lev_sd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbp_azimuth = New System.Windows.Forms.TabPage()
        Me.dgv_azim = New System.Windows.Forms.DataGridView()
        Me.dCol_azim_at = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_azim_target = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_azim_value = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_azim_sd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_stVar_station = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dCol_stVar_sdEast = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_stVar_sdNorth = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dCol_stVar_sdUp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbc.SuspendLayout()
        Me.tbp_stations.SuspendLayout()
        CType(Me.dgv_stations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bs_netistDb, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbp_stVariance.SuspendLayout()
        CType(Me.dgv_stVar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bs_dbStations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbp_tsSet1.SuspendLayout()
        CType(Me.dgv_ts1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cms_Observations.SuspendLayout()
        Me.tbp_tsSet2.SuspendLayout()
        CType(Me.dgv_ts2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbp_gnss.SuspendLayout()
        CType(Me.dgv_gnss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbp_levelling.SuspendLayout()
        CType(Me.dgv_lev, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbp_azimuth.SuspendLayout()
        CType(Me.dgv_azim, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbc
        '
        Me.tbc.Controls.Add(Me.tbp_stations)
        Me.tbc.Controls.Add(Me.tbp_stVariance)
        Me.tbc.Controls.Add(Me.tbp_tsSet1)
        Me.tbc.Controls.Add(Me.tbp_tsSet2)
        Me.tbc.Controls.Add(Me.tbp_gnss)
        Me.tbc.Controls.Add(Me.tbp_levelling)
        Me.tbc.Controls.Add(Me.tbp_azimuth)
        Me.tbc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbc.HotTrack = True
        Me.tbc.Location = New System.Drawing.Point(0, 0)
        Me.tbc.Margin = New System.Windows.Forms.Padding(4)
        Me.tbc.Name = "tbc"
        Me.tbc.Padding = New System.Drawing.Point(7, 7)
        Me.tbc.SelectedIndex = 0
        Me.tbc.Size = New System.Drawing.Size(1168, 416)
        Me.tbc.TabIndex = 3
        '
        'tbp_stations
        '
        Me.tbp_stations.Controls.Add(Me.dgv_stations)
        Me.tbp_stations.Location = New System.Drawing.Point(4, 33)
        Me.tbp_stations.Name = "tbp_stations"
        Me.tbp_stations.Size = New System.Drawing.Size(1160, 379)
        Me.tbp_stations.TabIndex = 8
        Me.tbp_stations.Text = "Stations"
        Me.tbp_stations.UseVisualStyleBackColor = True
        '
        'dgv_stations
        '
        Me.dgv_stations.AutoGenerateColumns = False
        Me.dgv_stations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_stations.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dCol_stationName, Me.dCol_station_type, Me.dCol_station_coord2, Me.dCol_station_coord1, Me.dCol_station_coord3, Me.dCol_station_geoid, Me.dCol_station_defNS, Me.dCol_station_defWE})
        Me.dgv_stations.DataMember = "STATIONS"
        Me.dgv_stations.DataSource = Me.bs_netistDb
        Me.dgv_stations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_stations.Location = New System.Drawing.Point(0, 0)
        Me.dgv_stations.Name = "dgv_stations"
        Me.dgv_stations.Size = New System.Drawing.Size(1160, 379)
        Me.dgv_stations.TabIndex = 3
        '
        'dCol_stationName
        '
        Me.dCol_stationName.DataPropertyName = "NAME"
        Me.dCol_stationName.HeaderText = "Station Name"
        Me.dCol_stationName.Name = "dCol_stationName"
        '
        'dCol_station_type
        '
        Me.dCol_station_type.DataPropertyName = "KNOWN"
        Me.dCol_station_type.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_station_type.HeaderText = "Type"
        Me.dCol_station_type.Name = "dCol_station_type"
        Me.dCol_station_type.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_station_type.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_station_coord2
        '
        Me.dCol_station_coord2.DataPropertyName = "COORD2"
        DataGridViewCellStyle1.Format = "0.####"
        Me.dCol_station_coord2.DefaultCellStyle = DataGridViewCellStyle1
        Me.dCol_station_coord2.HeaderText = "Easting/X (m)"
        Me.dCol_station_coord2.Name = "dCol_station_coord2"
        Me.dCol_station_coord2.Width = 115
        '
        'dCol_station_coord1
        '
        Me.dCol_station_coord1.DataPropertyName = "COORD1"
        DataGridViewCellStyle2.Format = "0.####"
        Me.dCol_station_coord1.DefaultCellStyle = DataGridViewCellStyle2
        Me.dCol_station_coord1.HeaderText = "Northing/Y (m)"
        Me.dCol_station_coord1.Name = "dCol_station_coord1"
        Me.dCol_station_coord1.Width = 118
        '
        'dCol_station_coord3
        '
        Me.dCol_station_coord3.DataPropertyName = "COORD3"
        DataGridViewCellStyle3.Format = "0.####"
        Me.dCol_station_coord3.DefaultCellStyle = DataGridViewCellStyle3
        Me.dCol_station_coord3.HeaderText = "Ellipsoidal Height (m)"
        Me.dCol_station_coord3.Name = "dCol_station_coord3"
        '
        'dCol_station_geoid
        '
        Me.dCol_station_geoid.DataPropertyName = "GEOID_N"
        DataGridViewCellStyle4.Format = "0.####"
        Me.dCol_station_geoid.DefaultCellStyle = DataGridViewCellStyle4
        Me.dCol_station_geoid.HeaderText = "Geoid Height (m)"
        Me.dCol_station_geoid.Name = "dCol_station_geoid"
        '
        'dCol_station_defNS
        '
        Me.dCol_station_defNS.DataPropertyName = "DEFLEC_XI"
        DataGridViewCellStyle5.Format = "0.####"
        Me.dCol_station_defNS.DefaultCellStyle = DataGridViewCellStyle5
        Me.dCol_station_defNS.HeaderText = "Deflec N-S (sec)"
        Me.dCol_station_defNS.Name = "dCol_station_defNS"
        '
        'dCol_station_defWE
        '
        Me.dCol_station_defWE.DataPropertyName = "DEFLEC_ETA"
        DataGridViewCellStyle6.Format = "0.####"
        Me.dCol_station_defWE.DefaultCellStyle = DataGridViewCellStyle6
        Me.dCol_station_defWE.HeaderText = "Deflec W-E (sec)"
        Me.dCol_station_defWE.Name = "dCol_station_defWE"
        '
        'bs_netistDb
        '
        Me.bs_netistDb.AllowNew = False
        Me.bs_netistDb.DataSource = GetType(NetistFull.NetistDb.NetistDataSet)
        Me.bs_netistDb.Position = 0
        '
        'tbp_stVariance
        '
        Me.tbp_stVariance.Controls.Add(Me.dgv_stVar)
        Me.tbp_stVariance.Location = New System.Drawing.Point(4, 33)
        Me.tbp_stVariance.Margin = New System.Windows.Forms.Padding(4)
        Me.tbp_stVariance.Name = "tbp_stVariance"
        Me.tbp_stVariance.Size = New System.Drawing.Size(1160, 379)
        Me.tbp_stVariance.TabIndex = 7
        Me.tbp_stVariance.Text = "A-priori St. Accuracy"
        Me.tbp_stVariance.UseVisualStyleBackColor = True
        '
        'dgv_stVar
        '
        Me.dgv_stVar.AutoGenerateColumns = False
        Me.dgv_stVar.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_stVar.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dCol_stVar_station, Me.dCol_stVar_sdEast, Me.dCol_stVar_sdNorth, Me.dCol_stVar_sdUp})
        Me.dgv_stVar.DataMember = "ST_VARIANCE"
        Me.dgv_stVar.DataSource = Me.bs_netistDb
        Me.dgv_stVar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_stVar.Location = New System.Drawing.Point(0, 0)
        Me.dgv_stVar.Name = "dgv_stVar"
        Me.dgv_stVar.Size = New System.Drawing.Size(1160, 379)
        Me.dgv_stVar.TabIndex = 0
        '
        'bs_dbStations
        '
        Me.bs_dbStations.DataMember = "STATIONS"
        Me.bs_dbStations.DataSource = Me.bs_netistDb
        '
        'tbp_tsSet1
        '
        Me.tbp_tsSet1.Controls.Add(Me.dgv_ts1)
        Me.tbp_tsSet1.Location = New System.Drawing.Point(4, 33)
        Me.tbp_tsSet1.Margin = New System.Windows.Forms.Padding(4)
        Me.tbp_tsSet1.Name = "tbp_tsSet1"
        Me.tbp_tsSet1.Padding = New System.Windows.Forms.Padding(4)
        Me.tbp_tsSet1.Size = New System.Drawing.Size(1160, 379)
        Me.tbp_tsSet1.TabIndex = 1
        Me.tbp_tsSet1.Text = "Total Station (with Directions)"
        Me.tbp_tsSet1.UseVisualStyleBackColor = True
        '
        'dgv_ts1
        '
        Me.dgv_ts1.AutoGenerateColumns = False
        Me.dgv_ts1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_ts1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dCol_ts1_at, Me.dCol_ts1_target, Me.dCol_ts1_ih, Me.dCol_ts1_th, Me.dCol_ts1_dirSet, Me.dCol_ts1_dirValue, Me.dCol_ts1_dirSd, Me.dCol_ts1_dsValue, Me.dCol_ts1_dsSd, Me.dCol_ts1_zaValue, Me.dCol_ts1_zaSd})
        Me.dgv_ts1.ContextMenuStrip = Me.cms_Observations
        Me.dgv_ts1.DataMember = "OBS_TS_DR"
        Me.dgv_ts1.DataSource = Me.bs_netistDb
        Me.dgv_ts1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_ts1.Location = New System.Drawing.Point(4, 4)
        Me.dgv_ts1.Name = "dgv_ts1"
        Me.dgv_ts1.Size = New System.Drawing.Size(1152, 371)
        Me.dgv_ts1.TabIndex = 2
        '
        'dCol_ts1_at
        '
        Me.dCol_ts1_at.DataPropertyName = "AT"
        Me.dCol_ts1_at.DataSource = Me.bs_dbStations
        Me.dCol_ts1_at.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_ts1_at.HeaderText = "From Station"
        Me.dCol_ts1_at.Name = "dCol_ts1_at"
        Me.dCol_ts1_at.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_ts1_at.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_ts1_target
        '
        Me.dCol_ts1_target.DataPropertyName = "TARGET"
        Me.dCol_ts1_target.DataSource = Me.bs_dbStations
        Me.dCol_ts1_target.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_ts1_target.HeaderText = "Target Station"
        Me.dCol_ts1_target.Name = "dCol_ts1_target"
        Me.dCol_ts1_target.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_ts1_target.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_ts1_ih
        '
        Me.dCol_ts1_ih.DataPropertyName = "INST_H"
        DataGridViewCellStyle7.Format = "0.####"
        Me.dCol_ts1_ih.DefaultCellStyle = DataGridViewCellStyle7
        Me.dCol_ts1_ih.HeaderText = "Instr. Height (m)"
        Me.dCol_ts1_ih.Name = "dCol_ts1_ih"
        '
        'dCol_ts1_th
        '
        Me.dCol_ts1_th.DataPropertyName = "TARG_H"
        DataGridViewCellStyle8.Format = "0.####"
        Me.dCol_ts1_th.DefaultCellStyle = DataGridViewCellStyle8
        Me.dCol_ts1_th.HeaderText = "Target Height (m)"
        Me.dCol_ts1_th.Name = "dCol_ts1_th"
        '
        'dCol_ts1_dirSet
        '
        Me.dCol_ts1_dirSet.DataPropertyName = "DR_SET"
        Me.dCol_ts1_dirSet.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_ts1_dirSet.HeaderText = "Set"
        Me.dCol_ts1_dirSet.Name = "dCol_ts1_dirSet"
        Me.dCol_ts1_dirSet.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_ts1_dirSet.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.dCol_ts1_dirSet.Width = 80
        '
        'dCol_ts1_dirValue
        '
        Me.dCol_ts1_dirValue.DataPropertyName = "DR_VALUE"
        DataGridViewCellStyle9.Format = "0.####"
        Me.dCol_ts1_dirValue.DefaultCellStyle = DataGridViewCellStyle9
        Me.dCol_ts1_dirValue.HeaderText = "Direction (gon)"
        Me.dCol_ts1_dirValue.Name = "dCol_ts1_dirValue"
        '
        'dCol_ts1_dirSd
        '
        Me.dCol_ts1_dirSd.DataPropertyName = "DR_SD"
        DataGridViewCellStyle10.Format = "0.####"
        Me.dCol_ts1_dirSd.DefaultCellStyle = DataGridViewCellStyle10
        Me.dCol_ts1_dirSd.HeaderText = "Sd (gon)"
        Me.dCol_ts1_dirSd.Name = "dCol_ts1_dirSd"
        '
        'dCol_ts1_dsValue
        '
        Me.dCol_ts1_dsValue.DataPropertyName = "DS_VALUE"
        DataGridViewCellStyle11.Format = "0.####"
        Me.dCol_ts1_dsValue.DefaultCellStyle = DataGridViewCellStyle11
        Me.dCol_ts1_dsValue.HeaderText = "Slope Distance (m)"
        Me.dCol_ts1_dsValue.Name = "dCol_ts1_dsValue"
        Me.dCol_ts1_dsValue.Width = 110
        '
        'dCol_ts1_dsSd
        '
        Me.dCol_ts1_dsSd.DataPropertyName = "DS_SD"
        DataGridViewCellStyle12.Format = "0.####"
        Me.dCol_ts1_dsSd.DefaultCellStyle = DataGridViewCellStyle12
        Me.dCol_ts1_dsSd.HeaderText = "Sd (m)"
        Me.dCol_ts1_dsSd.Name = "dCol_ts1_dsSd"
        '
        'dCol_ts1_zaValue
        '
        Me.dCol_ts1_zaValue.DataPropertyName = "ZA_VALUE"
        DataGridViewCellStyle13.Format = "0.####"
        Me.dCol_ts1_zaValue.DefaultCellStyle = DataGridViewCellStyle13
        Me.dCol_ts1_zaValue.HeaderText = "Zenith Angle (gon)"
        Me.dCol_ts1_zaValue.Name = "dCol_ts1_zaValue"
        '
        'dCol_ts1_zaSd
        '
        Me.dCol_ts1_zaSd.DataPropertyName = "ZA_SD"
        DataGridViewCellStyle14.Format = "0.####"
        Me.dCol_ts1_zaSd.DefaultCellStyle = DataGridViewCellStyle14
        Me.dCol_ts1_zaSd.HeaderText = "Sd (gon)"
        Me.dCol_ts1_zaSd.Name = "dCol_ts1_zaSd"
        '
        'cms_Observations
        '
        Me.cms_Observations.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DisableObservationToolStripMenuItem, Me.EnableObservationToolStripMenuItem, Me.ToolStripSeparator1, Me.DeleteToolStripMenuItem})
        Me.cms_Observations.Name = "cms_Observations"
        Me.cms_Observations.Size = New System.Drawing.Size(180, 76)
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
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete "
        '
        'tbp_tsSet2
        '
        Me.tbp_tsSet2.Controls.Add(Me.dgv_ts2)
        Me.tbp_tsSet2.Location = New System.Drawing.Point(4, 33)
        Me.tbp_tsSet2.Margin = New System.Windows.Forms.Padding(4)
        Me.tbp_tsSet2.Name = "tbp_tsSet2"
        Me.tbp_tsSet2.Padding = New System.Windows.Forms.Padding(4)
        Me.tbp_tsSet2.Size = New System.Drawing.Size(1160, 379)
        Me.tbp_tsSet2.TabIndex = 2
        Me.tbp_tsSet2.Text = "Total Station (with H.Angles)"
        Me.tbp_tsSet2.UseVisualStyleBackColor = True
        '
        'dgv_ts2
        '
        Me.dgv_ts2.AutoGenerateColumns = False
        Me.dgv_ts2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_ts2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dCol_ts2_at, Me.dCol_ts2_bs, Me.dCol_ts2_target, Me.dCol_ts2_ih, Me.dCol_ts2_th, Me.dCol_ts2_haValue, Me.dCol_ts2_haSd, Me.dCol_ts2_dsValue, Me.dCol_ts2_dsSd, Me.dCol_ts2_zaValue, Me.dCol_ts2_zaSd})
        Me.dgv_ts2.ContextMenuStrip = Me.cms_Observations
        Me.dgv_ts2.DataMember = "OBS_TS_HA"
        Me.dgv_ts2.DataSource = Me.bs_netistDb
        Me.dgv_ts2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_ts2.Location = New System.Drawing.Point(4, 4)
        Me.dgv_ts2.Name = "dgv_ts2"
        Me.dgv_ts2.Size = New System.Drawing.Size(1152, 371)
        Me.dgv_ts2.TabIndex = 3
        '
        'dCol_ts2_at
        '
        Me.dCol_ts2_at.DataPropertyName = "AT"
        Me.dCol_ts2_at.DataSource = Me.bs_dbStations
        Me.dCol_ts2_at.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_ts2_at.HeaderText = "From Station"
        Me.dCol_ts2_at.Name = "dCol_ts2_at"
        Me.dCol_ts2_at.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_ts2_at.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_ts2_bs
        '
        Me.dCol_ts2_bs.DataPropertyName = "HA_BS"
        Me.dCol_ts2_bs.DataSource = Me.bs_dbStations
        Me.dCol_ts2_bs.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_ts2_bs.HeaderText = "BackSight"
        Me.dCol_ts2_bs.Name = "dCol_ts2_bs"
        Me.dCol_ts2_bs.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_ts2_bs.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_ts2_target
        '
        Me.dCol_ts2_target.DataPropertyName = "TARGET"
        Me.dCol_ts2_target.DataSource = Me.bs_dbStations
        Me.dCol_ts2_target.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_ts2_target.HeaderText = "Target Station"
        Me.dCol_ts2_target.Name = "dCol_ts2_target"
        Me.dCol_ts2_target.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_ts2_target.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_ts2_ih
        '
        Me.dCol_ts2_ih.DataPropertyName = "INST_H"
        DataGridViewCellStyle15.Format = "0.####"
        Me.dCol_ts2_ih.DefaultCellStyle = DataGridViewCellStyle15
        Me.dCol_ts2_ih.HeaderText = "Instr. Height (m)"
        Me.dCol_ts2_ih.Name = "dCol_ts2_ih"
        '
        'dCol_ts2_th
        '
        Me.dCol_ts2_th.DataPropertyName = "TARG_H"
        DataGridViewCellStyle16.Format = "0.####"
        Me.dCol_ts2_th.DefaultCellStyle = DataGridViewCellStyle16
        Me.dCol_ts2_th.HeaderText = "Target Height (m)"
        Me.dCol_ts2_th.Name = "dCol_ts2_th"
        '
        'dCol_ts2_haValue
        '
        Me.dCol_ts2_haValue.DataPropertyName = "HA_VALUE"
        DataGridViewCellStyle17.Format = "0.####"
        Me.dCol_ts2_haValue.DefaultCellStyle = DataGridViewCellStyle17
        Me.dCol_ts2_haValue.HeaderText = "Horizontal Angle (gon)"
        Me.dCol_ts2_haValue.Name = "dCol_ts2_haValue"
        '
        'dCol_ts2_haSd
        '
        Me.dCol_ts2_haSd.DataPropertyName = "HA_SD"
        DataGridViewCellStyle18.Format = "0.####"
        Me.dCol_ts2_haSd.DefaultCellStyle = DataGridViewCellStyle18
        Me.dCol_ts2_haSd.HeaderText = "Sd (gon)"
        Me.dCol_ts2_haSd.Name = "dCol_ts2_haSd"
        '
        'dCol_ts2_dsValue
        '
        Me.dCol_ts2_dsValue.DataPropertyName = "DS_VALUE"
        DataGridViewCellStyle19.Format = "0.####"
        Me.dCol_ts2_dsValue.DefaultCellStyle = DataGridViewCellStyle19
        Me.dCol_ts2_dsValue.HeaderText = "Slope Distance (m)"
        Me.dCol_ts2_dsValue.Name = "dCol_ts2_dsValue"
        Me.dCol_ts2_dsValue.Width = 110
        '
        'dCol_ts2_dsSd
        '
        Me.dCol_ts2_dsSd.DataPropertyName = "DS_SD"
        DataGridViewCellStyle20.Format = "0.####"
        Me.dCol_ts2_dsSd.DefaultCellStyle = DataGridViewCellStyle20
        Me.dCol_ts2_dsSd.HeaderText = "Sd (m)"
        Me.dCol_ts2_dsSd.Name = "dCol_ts2_dsSd"
        '
        'dCol_ts2_zaValue
        '
        Me.dCol_ts2_zaValue.DataPropertyName = "ZA_VALUE"
        DataGridViewCellStyle21.Format = "0.####"
        Me.dCol_ts2_zaValue.DefaultCellStyle = DataGridViewCellStyle21
        Me.dCol_ts2_zaValue.HeaderText = "Zenith Angle (gon)"
        Me.dCol_ts2_zaValue.Name = "dCol_ts2_zaValue"
        '
        'dCol_ts2_zaSd
        '
        Me.dCol_ts2_zaSd.DataPropertyName = "ZA_SD"
        DataGridViewCellStyle22.Format = "0.####"
        Me.dCol_ts2_zaSd.DefaultCellStyle = DataGridViewCellStyle22
        Me.dCol_ts2_zaSd.HeaderText = "Sd (gon)"
        Me.dCol_ts2_zaSd.Name = "dCol_ts2_zaSd"
        '
        'tbp_gnss
        '
        Me.tbp_gnss.Controls.Add(Me.dgv_gnss)
        Me.tbp_gnss.Location = New System.Drawing.Point(4, 33)
        Me.tbp_gnss.Margin = New System.Windows.Forms.Padding(4)
        Me.tbp_gnss.Name = "tbp_gnss"
        Me.tbp_gnss.Padding = New System.Windows.Forms.Padding(4)
        Me.tbp_gnss.Size = New System.Drawing.Size(1160, 379)
        Me.tbp_gnss.TabIndex = 3
        Me.tbp_gnss.Text = "GNSS Baseline"
        Me.tbp_gnss.UseVisualStyleBackColor = True
        '
        'dgv_gnss
        '
        Me.dgv_gnss.AutoGenerateColumns = False
        Me.dgv_gnss.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_gnss.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dCol_gnss_at, Me.dCol_gnss_target, Me.dCol_gnss_dx, Me.dCol_gnss_dy, Me.dCol_gnss_dz, Me.dCol_gnss_qxx, Me.dCol_gnss_qxy, Me.dCol_gnss_qxz, Me.dCol_gnss_qyy, Me.dCol_gnss_qyz, Me.dCol_gnss_qzz})
        Me.dgv_gnss.ContextMenuStrip = Me.cms_Observations
        Me.dgv_gnss.DataMember = "OBS_GPS"
        Me.dgv_gnss.DataSource = Me.bs_netistDb
        Me.dgv_gnss.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_gnss.Location = New System.Drawing.Point(4, 4)
        Me.dgv_gnss.Name = "dgv_gnss"
        Me.dgv_gnss.Size = New System.Drawing.Size(1152, 371)
        Me.dgv_gnss.TabIndex = 2
        '
        'dCol_gnss_at
        '
        Me.dCol_gnss_at.DataPropertyName = "AT"
        Me.dCol_gnss_at.DataSource = Me.bs_dbStations
        Me.dCol_gnss_at.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_gnss_at.HeaderText = "From Station"
        Me.dCol_gnss_at.Name = "dCol_gnss_at"
        Me.dCol_gnss_at.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_gnss_at.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_gnss_target
        '
        Me.dCol_gnss_target.DataPropertyName = "TARGET"
        Me.dCol_gnss_target.DataSource = Me.bs_dbStations
        Me.dCol_gnss_target.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_gnss_target.HeaderText = "To Station"
        Me.dCol_gnss_target.Name = "dCol_gnss_target"
        Me.dCol_gnss_target.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_gnss_target.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_gnss_dx
        '
        Me.dCol_gnss_dx.DataPropertyName = "DX"
        DataGridViewCellStyle23.Format = "0.####"
        Me.dCol_gnss_dx.DefaultCellStyle = DataGridViewCellStyle23
        Me.dCol_gnss_dx.HeaderText = "Delta X (m)"
        Me.dCol_gnss_dx.Name = "dCol_gnss_dx"
        '
        'dCol_gnss_dy
        '
        Me.dCol_gnss_dy.DataPropertyName = "DY"
        DataGridViewCellStyle24.Format = "0.####"
        Me.dCol_gnss_dy.DefaultCellStyle = DataGridViewCellStyle24
        Me.dCol_gnss_dy.HeaderText = "Delta Y (m)"
        Me.dCol_gnss_dy.Name = "dCol_gnss_dy"
        '
        'dCol_gnss_dz
        '
        Me.dCol_gnss_dz.DataPropertyName = "DZ"
        DataGridViewCellStyle25.Format = "0.####"
        Me.dCol_gnss_dz.DefaultCellStyle = DataGridViewCellStyle25
        Me.dCol_gnss_dz.HeaderText = "Delta Z (m)"
        Me.dCol_gnss_dz.Name = "dCol_gnss_dz"
        '
        'dCol_gnss_qxx
        '
        Me.dCol_gnss_qxx.DataPropertyName = "QXX"
        Me.dCol_gnss_qxx.HeaderText = "Qxx (m^2)"
        Me.dCol_gnss_qxx.Name = "dCol_gnss_qxx"
        '
        'dCol_gnss_qxy
        '
        Me.dCol_gnss_qxy.DataPropertyName = "QXY"
        Me.dCol_gnss_qxy.HeaderText = "Qxy (m^2)"
        Me.dCol_gnss_qxy.Name = "dCol_gnss_qxy"
        '
        'dCol_gnss_qxz
        '
        Me.dCol_gnss_qxz.DataPropertyName = "QXZ"
        Me.dCol_gnss_qxz.HeaderText = "Qxz (m^2)"
        Me.dCol_gnss_qxz.Name = "dCol_gnss_qxz"
        '
        'dCol_gnss_qyy
        '
        Me.dCol_gnss_qyy.DataPropertyName = "QYY"
        Me.dCol_gnss_qyy.HeaderText = "Qyy (m^2)"
        Me.dCol_gnss_qyy.Name = "dCol_gnss_qyy"
        '
        'dCol_gnss_qyz
        '
        Me.dCol_gnss_qyz.DataPropertyName = "QYZ"
        Me.dCol_gnss_qyz.HeaderText = "Qyz (m^2)"
        Me.dCol_gnss_qyz.Name = "dCol_gnss_qyz"
        '
        'dCol_gnss_qzz
        '
        Me.dCol_gnss_qzz.DataPropertyName = "QZZ"
        Me.dCol_gnss_qzz.HeaderText = "Qzz (m^2)"
        Me.dCol_gnss_qzz.Name = "dCol_gnss_qzz"
        '
        'tbp_levelling
        '
        Me.tbp_levelling.Controls.Add(Me.dgv_lev)
        Me.tbp_levelling.Location = New System.Drawing.Point(4, 33)
        Me.tbp_levelling.Margin = New System.Windows.Forms.Padding(4)
        Me.tbp_levelling.Name = "tbp_levelling"
        Me.tbp_levelling.Padding = New System.Windows.Forms.Padding(4)
        Me.tbp_levelling.Size = New System.Drawing.Size(1160, 379)
        Me.tbp_levelling.TabIndex = 5
        Me.tbp_levelling.Text = "Levelling"
        Me.tbp_levelling.UseVisualStyleBackColor = True
        '
        'dgv_lev
        '
        Me.dgv_lev.AutoGenerateColumns = False
        Me.dgv_lev.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_lev.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dCol_lev_at, Me.dCol_lev_target, Me.dCol_lev_value, Me.dCol_lev_sd})
        Me.dgv_lev.ContextMenuStrip = Me.cms_Observations
        Me.dgv_lev.DataMember = "OBS_LEV"
        Me.dgv_lev.DataSource = Me.bs_netistDb
        Me.dgv_lev.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_lev.Location = New System.Drawing.Point(4, 4)
        Me.dgv_lev.Name = "dgv_lev"
        Me.dgv_lev.Size = New System.Drawing.Size(1152, 371)
        Me.dgv_lev.TabIndex = 2
        '
        'dCol_lev_at
        '
        Me.dCol_lev_at.DataPropertyName = "AT"
        Me.dCol_lev_at.DataSource = Me.bs_dbStations
        Me.dCol_lev_at.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_lev_at.HeaderText = "From Station"
        Me.dCol_lev_at.Name = "dCol_lev_at"
        Me.dCol_lev_at.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_lev_at.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_lev_target
        '
        Me.dCol_lev_target.DataPropertyName = "TARGET"
        Me.dCol_lev_target.DataSource = Me.bs_dbStations
        Me.dCol_lev_target.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_lev_target.HeaderText = "To Station"
        Me.dCol_lev_target.Name = "dCol_lev_target"
        Me.dCol_lev_target.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_lev_target.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_lev_value
        '
        Me.dCol_lev_value.DataPropertyName = "VALUE"
        DataGridViewCellStyle26.Format = "0.####"
        Me.dCol_lev_value.DefaultCellStyle = DataGridViewCellStyle26
        Me.dCol_lev_value.HeaderText = "Height Difference (m)"
        Me.dCol_lev_value.Name = "dCol_lev_value"
        Me.dCol_lev_value.Width = 120
        '
        'dCol_lev_sd
        '
        Me.dCol_lev_sd.DataPropertyName = "SD"
        DataGridViewCellStyle27.Format = "0.####"
        Me.dCol_lev_sd.DefaultCellStyle = DataGridViewCellStyle27
        Me.dCol_lev_sd.HeaderText = "Sd (m)"
        Me.dCol_lev_sd.Name = "dCol_lev_sd"
        '
        'tbp_azimuth
        '
        Me.tbp_azimuth.Controls.Add(Me.dgv_azim)
        Me.tbp_azimuth.Location = New System.Drawing.Point(4, 33)
        Me.tbp_azimuth.Margin = New System.Windows.Forms.Padding(4)
        Me.tbp_azimuth.Name = "tbp_azimuth"
        Me.tbp_azimuth.Padding = New System.Windows.Forms.Padding(4)
        Me.tbp_azimuth.Size = New System.Drawing.Size(1160, 379)
        Me.tbp_azimuth.TabIndex = 4
        Me.tbp_azimuth.Text = "Azimuth"
        Me.tbp_azimuth.UseVisualStyleBackColor = True
        '
        'dgv_azim
        '
        Me.dgv_azim.AutoGenerateColumns = False
        Me.dgv_azim.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_azim.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dCol_azim_at, Me.dCol_azim_target, Me.dCol_azim_value, Me.dCol_azim_sd})
        Me.dgv_azim.ContextMenuStrip = Me.cms_Observations
        Me.dgv_azim.DataMember = "OBS_AZIM"
        Me.dgv_azim.DataSource = Me.bs_netistDb
        Me.dgv_azim.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_azim.Location = New System.Drawing.Point(4, 4)
        Me.dgv_azim.Name = "dgv_azim"
        Me.dgv_azim.Size = New System.Drawing.Size(1152, 371)
        Me.dgv_azim.TabIndex = 2
        '
        'dCol_azim_at
        '
        Me.dCol_azim_at.DataPropertyName = "AT"
        Me.dCol_azim_at.DataSource = Me.bs_dbStations
        Me.dCol_azim_at.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_azim_at.HeaderText = "From Station"
        Me.dCol_azim_at.Name = "dCol_azim_at"
        Me.dCol_azim_at.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_azim_at.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_azim_target
        '
        Me.dCol_azim_target.DataPropertyName = "TARGET"
        Me.dCol_azim_target.DataSource = Me.bs_dbStations
        Me.dCol_azim_target.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_azim_target.HeaderText = "Target Station"
        Me.dCol_azim_target.Name = "dCol_azim_target"
        Me.dCol_azim_target.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_azim_target.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_azim_value
        '
        Me.dCol_azim_value.DataPropertyName = "VALUE"
        DataGridViewCellStyle28.Format = "0.####"
        Me.dCol_azim_value.DefaultCellStyle = DataGridViewCellStyle28
        Me.dCol_azim_value.HeaderText = "Azimuth (gon)"
        Me.dCol_azim_value.Name = "dCol_azim_value"
        '
        'dCol_azim_sd
        '
        Me.dCol_azim_sd.DataPropertyName = "SD"
        DataGridViewCellStyle29.Format = "0.####"
        Me.dCol_azim_sd.DefaultCellStyle = DataGridViewCellStyle29
        Me.dCol_azim_sd.HeaderText = "Sd (gon)"
        Me.dCol_azim_sd.Name = "dCol_azim_sd"
        '
        'dCol_stVar_station
        '
        Me.dCol_stVar_station.DataPropertyName = "ST_ID"
        Me.dCol_stVar_station.DataSource = Me.bs_dbStations
        Me.dCol_stVar_station.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dCol_stVar_station.HeaderText = "Station Name"
        Me.dCol_stVar_station.Name = "dCol_stVar_station"
        Me.dCol_stVar_station.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dCol_stVar_station.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'dCol_stVar_sdEast
        '
        Me.dCol_stVar_sdEast.DataPropertyName = "SD2"
        DataGridViewCellStyle30.Format = "0.####"
        Me.dCol_stVar_sdEast.DefaultCellStyle = DataGridViewCellStyle30
        Me.dCol_stVar_sdEast.HeaderText = "Sd East (m)"
        Me.dCol_stVar_sdEast.Name = "dCol_stVar_sdEast"
        Me.dCol_stVar_sdEast.Width = 110
        '
        'dCol_stVar_sdNorth
        '
        Me.dCol_stVar_sdNorth.DataPropertyName = "SD1"
        DataGridViewCellStyle31.Format = "0.####"
        Me.dCol_stVar_sdNorth.DefaultCellStyle = DataGridViewCellStyle31
        Me.dCol_stVar_sdNorth.HeaderText = "Sd North (m)"
        Me.dCol_stVar_sdNorth.Name = "dCol_stVar_sdNorth"
        Me.dCol_stVar_sdNorth.Width = 110
        '
        'dCol_stVar_sdUp
        '
        Me.dCol_stVar_sdUp.DataPropertyName = "SD3"
        DataGridViewCellStyle32.Format = "0.####"
        Me.dCol_stVar_sdUp.DefaultCellStyle = DataGridViewCellStyle32
        Me.dCol_stVar_sdUp.HeaderText = "Sd Up (m)"
        Me.dCol_stVar_sdUp.Name = "dCol_stVar_sdUp"
        '
        'InputDataForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1168, 416)
        Me.Controls.Add(Me.tbc)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InputDataForm"
        Me.Text = "InputDataForm"
        Me.tbc.ResumeLayout(False)
        Me.tbp_stations.ResumeLayout(False)
        CType(Me.dgv_stations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bs_netistDb, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbp_stVariance.ResumeLayout(False)
        CType(Me.dgv_stVar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bs_dbStations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbp_tsSet1.ResumeLayout(False)
        CType(Me.dgv_ts1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cms_Observations.ResumeLayout(False)
        Me.tbp_tsSet2.ResumeLayout(False)
        CType(Me.dgv_ts2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbp_gnss.ResumeLayout(False)
        CType(Me.dgv_gnss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbp_levelling.ResumeLayout(False)
        CType(Me.dgv_lev, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbp_azimuth.ResumeLayout(False)
        CType(Me.dgv_azim, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents tbc As Windows.Forms.TabControl
    Friend WithEvents dgv_stations As Windows.Forms.DataGridView
    Friend WithEvents dgv_ts1 As Windows.Forms.DataGridView
    Friend WithEvents dgv_ts2 As Windows.Forms.DataGridView
    Friend WithEvents dgv_gnss As Windows.Forms.DataGridView
    Friend WithEvents dgv_azim As Windows.Forms.DataGridView
    Friend WithEvents dgv_lev As Windows.Forms.DataGridView
    Private WithEvents bs_netistDb As Windows.Forms.BindingSource
    Friend WithEvents dgv_stVar As Windows.Forms.DataGridView
    Private WithEvents tbp_stVariance As Windows.Forms.TabPage
    Private WithEvents tbp_tsSet1 As Windows.Forms.TabPage
    Private WithEvents tbp_tsSet2 As Windows.Forms.TabPage
    Private WithEvents tbp_gnss As Windows.Forms.TabPage
    Private WithEvents tbp_azimuth As Windows.Forms.TabPage
    Private WithEvents tbp_levelling As Windows.Forms.TabPage
    Private WithEvents tbp_stations As Windows.Forms.TabPage
    Friend WithEvents bs_dbStations As Windows.Forms.BindingSource
    Friend WithEvents dCol_lev_at As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_lev_target As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_lev_value As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_lev_sd As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_azim_at As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_azim_target As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_azim_value As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_azim_sd As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cms_Observations As Windows.Forms.ContextMenuStrip
    Friend WithEvents DisableObservationToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnableObservationToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents dCol_ts1_at As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_ts1_target As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_ts1_ih As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts1_th As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts1_dirSet As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_ts1_dirValue As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts1_dirSd As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts1_dsValue As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts1_dsSd As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts1_zaValue As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts1_zaSd As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts2_at As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_ts2_bs As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_ts2_target As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_ts2_ih As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts2_th As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts2_haValue As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts2_haSd As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts2_dsValue As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts2_dsSd As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts2_zaValue As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_ts2_zaSd As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_gnss_at As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_gnss_target As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_gnss_dx As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_gnss_dy As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_gnss_dz As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_gnss_qxx As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_gnss_qxy As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_gnss_qxz As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_gnss_qyy As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_gnss_qyz As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_gnss_qzz As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_stationName As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_station_type As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_station_coord2 As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_station_coord1 As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_station_coord3 As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_station_geoid As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_station_defNS As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_station_defWE As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_stVar_station As Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dCol_stVar_sdEast As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_stVar_sdNorth As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dCol_stVar_sdUp As Windows.Forms.DataGridViewTextBoxColumn
End Class
