Partial Class AdjustmentResults
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdjustmentResults))
        Me.tbc_results = New System.Windows.Forms.TabControl()
        Me.tbp_results_summary = New System.Windows.Forms.TabPage()
        Me.wb_summary = New System.Windows.Forms.WebBrowser()
        Me.tbp_results_stations = New System.Windows.Forms.TabPage()
        Me.lv_stations = New System.Windows.Forms.ListView()
        Me.lv_stations_name = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lv_stations_coord1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lv_stations_coord2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lv_stations_coord3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lv_stations_SdE = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lv_stations_SdN = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lv_stations_SdU = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lv_stations_noise = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cms_CopyList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cms_copyTsmi = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbp_results_ellipses = New System.Windows.Forms.TabPage()
        Me.pnl_ellipseList = New System.Windows.Forms.Panel()
        Me.lv_ellipses = New System.Windows.Forms.ListView()
        Me.pnl_ellipseTab = New System.Windows.Forms.Panel()
        Me.tbc_ellipses = New System.Windows.Forms.TabControl()
        Me.tbp_ellipseAbs = New System.Windows.Forms.TabPage()
        Me.tbp_ellipseRel = New System.Windows.Forms.TabPage()
        Me.tbp_results_adjObs = New System.Windows.Forms.TabPage()
        Me.pnl_adjObsList = New System.Windows.Forms.Panel()
        Me.lv_obsAdj = New System.Windows.Forms.ListView()
        Me.pnl_adjObsTab = New System.Windows.Forms.Panel()
        Me.tbc_obsAdj = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.tbp_results_statObs = New System.Windows.Forms.TabPage()
        Me.pnl_statList = New System.Windows.Forms.Panel()
        Me.lv_obsStats = New System.Windows.Forms.ListView()
        Me.pnl_statTab = New System.Windows.Forms.Panel()
        Me.tbc_obsStats = New System.Windows.Forms.TabControl()
        Me.tbp_results_graphs = New System.Windows.Forms.TabPage()
        Me.pnl_graphsChart = New System.Windows.Forms.Panel()
        Me.Chart1 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.pnl_graphsTab = New System.Windows.Forms.Panel()
        Me.tbc_graphs = New System.Windows.Forms.TabControl()
        Me.toolStrip = New System.Windows.Forms.ToolStrip()
        Me.ts_export = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsmi_printSummary = New System.Windows.Forms.ToolStripMenuItem()
        Me.tss1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmi_matrix = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmi_covMatrixText = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmi_covMatrixExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtn_stationAcc = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsmi_dataNoise = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmi_datumNoise = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmi_fullNoise = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbc_results.SuspendLayout()
        Me.tbp_results_summary.SuspendLayout()
        Me.tbp_results_stations.SuspendLayout()
        Me.cms_CopyList.SuspendLayout()
        Me.tbp_results_ellipses.SuspendLayout()
        Me.pnl_ellipseList.SuspendLayout()
        Me.pnl_ellipseTab.SuspendLayout()
        Me.tbc_ellipses.SuspendLayout()
        Me.tbp_results_adjObs.SuspendLayout()
        Me.pnl_adjObsList.SuspendLayout()
        Me.pnl_adjObsTab.SuspendLayout()
        Me.tbc_obsAdj.SuspendLayout()
        Me.tbp_results_statObs.SuspendLayout()
        Me.pnl_statList.SuspendLayout()
        Me.pnl_statTab.SuspendLayout()
        Me.tbp_results_graphs.SuspendLayout()
        Me.pnl_graphsChart.SuspendLayout()
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl_graphsTab.SuspendLayout()
        Me.toolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbc_results
        '
        Me.tbc_results.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbc_results.Controls.Add(Me.tbp_results_summary)
        Me.tbc_results.Controls.Add(Me.tbp_results_stations)
        Me.tbc_results.Controls.Add(Me.tbp_results_ellipses)
        Me.tbc_results.Controls.Add(Me.tbp_results_adjObs)
        Me.tbc_results.Controls.Add(Me.tbp_results_statObs)
        Me.tbc_results.Controls.Add(Me.tbp_results_graphs)
        Me.tbc_results.Location = New System.Drawing.Point(0, 28)
        Me.tbc_results.Multiline = True
        Me.tbc_results.Name = "tbc_results"
        Me.tbc_results.Padding = New System.Drawing.Point(7, 7)
        Me.tbc_results.SelectedIndex = 0
        Me.tbc_results.Size = New System.Drawing.Size(1135, 524)
        Me.tbc_results.TabIndex = 2
        '
        'tbp_results_summary
        '
        Me.tbp_results_summary.Controls.Add(Me.wb_summary)
        Me.tbp_results_summary.Location = New System.Drawing.Point(4, 33)
        Me.tbp_results_summary.Name = "tbp_results_summary"
        Me.tbp_results_summary.Size = New System.Drawing.Size(1127, 487)
        Me.tbp_results_summary.TabIndex = 0
        Me.tbp_results_summary.Text = "Summary"
        Me.tbp_results_summary.UseVisualStyleBackColor = True
        '
        'wb_summary
        '
        Me.wb_summary.AllowNavigation = False
        Me.wb_summary.AllowWebBrowserDrop = False
        Me.wb_summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wb_summary.Location = New System.Drawing.Point(0, 0)
        Me.wb_summary.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wb_summary.Name = "wb_summary"
        Me.wb_summary.Size = New System.Drawing.Size(1127, 487)
        Me.wb_summary.TabIndex = 1
        '
        'tbp_results_stations
        '
        Me.tbp_results_stations.Controls.Add(Me.lv_stations)
        Me.tbp_results_stations.Location = New System.Drawing.Point(4, 33)
        Me.tbp_results_stations.Name = "tbp_results_stations"
        Me.tbp_results_stations.Size = New System.Drawing.Size(1127, 487)
        Me.tbp_results_stations.TabIndex = 1
        Me.tbp_results_stations.Text = "Adjusted Stations"
        Me.tbp_results_stations.UseVisualStyleBackColor = True
        '
        'lv_stations
        '
        Me.lv_stations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.lv_stations_name, Me.lv_stations_coord1, Me.lv_stations_coord2, Me.lv_stations_coord3, Me.lv_stations_SdE, Me.lv_stations_SdN, Me.lv_stations_SdU, Me.lv_stations_noise})
        Me.lv_stations.ContextMenuStrip = Me.cms_CopyList
        Me.lv_stations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lv_stations.FullRowSelect = True
        Me.lv_stations.GridLines = True
        Me.lv_stations.Location = New System.Drawing.Point(0, 0)
        Me.lv_stations.Name = "lv_stations"
        Me.lv_stations.Size = New System.Drawing.Size(1127, 487)
        Me.lv_stations.TabIndex = 0
        Me.lv_stations.UseCompatibleStateImageBehavior = False
        Me.lv_stations.View = System.Windows.Forms.View.Details
        '
        'lv_stations_name
        '
        Me.lv_stations_name.Text = "Station Name"
        Me.lv_stations_name.Width = 100
        '
        'lv_stations_coord1
        '
        Me.lv_stations_coord1.Text = "Coord1"
        Me.lv_stations_coord1.Width = 94
        '
        'lv_stations_coord2
        '
        Me.lv_stations_coord2.Text = "Coord2"
        Me.lv_stations_coord2.Width = 94
        '
        'lv_stations_coord3
        '
        Me.lv_stations_coord3.Text = "Coord3"
        Me.lv_stations_coord3.Width = 88
        '
        'lv_stations_SdE
        '
        Me.lv_stations_SdE.Text = "Sd E (m)"
        Me.lv_stations_SdE.Width = 80
        '
        'lv_stations_SdN
        '
        Me.lv_stations_SdN.Text = "Sd N (m)"
        Me.lv_stations_SdN.Width = 80
        '
        'lv_stations_SdU
        '
        Me.lv_stations_SdU.Text = "Sd U (m)"
        Me.lv_stations_SdU.Width = 87
        '
        'lv_stations_noise
        '
        Me.lv_stations_noise.Text = "Noise"
        Me.lv_stations_noise.Width = 76
        '
        'cms_CopyList
        '
        Me.cms_CopyList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cms_copyTsmi})
        Me.cms_CopyList.Name = "cms_CopyList"
        Me.cms_CopyList.Size = New System.Drawing.Size(103, 26)
        '
        'cms_copyTsmi
        '
        Me.cms_copyTsmi.Name = "cms_copyTsmi"
        Me.cms_copyTsmi.Size = New System.Drawing.Size(102, 22)
        Me.cms_copyTsmi.Text = "Copy"
        '
        'tbp_results_ellipses
        '
        Me.tbp_results_ellipses.Controls.Add(Me.pnl_ellipseList)
        Me.tbp_results_ellipses.Controls.Add(Me.pnl_ellipseTab)
        Me.tbp_results_ellipses.Location = New System.Drawing.Point(4, 33)
        Me.tbp_results_ellipses.Name = "tbp_results_ellipses"
        Me.tbp_results_ellipses.Size = New System.Drawing.Size(1127, 487)
        Me.tbp_results_ellipses.TabIndex = 6
        Me.tbp_results_ellipses.Text = "Horizontal Error Ellipses"
        Me.tbp_results_ellipses.UseVisualStyleBackColor = True
        '
        'pnl_ellipseList
        '
        Me.pnl_ellipseList.Controls.Add(Me.lv_ellipses)
        Me.pnl_ellipseList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_ellipseList.Location = New System.Drawing.Point(109, 0)
        Me.pnl_ellipseList.Name = "pnl_ellipseList"
        Me.pnl_ellipseList.Size = New System.Drawing.Size(1018, 487)
        Me.pnl_ellipseList.TabIndex = 5
        '
        'lv_ellipses
        '
        Me.lv_ellipses.ContextMenuStrip = Me.cms_CopyList
        Me.lv_ellipses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lv_ellipses.FullRowSelect = True
        Me.lv_ellipses.GridLines = True
        Me.lv_ellipses.Location = New System.Drawing.Point(0, 0)
        Me.lv_ellipses.Name = "lv_ellipses"
        Me.lv_ellipses.Size = New System.Drawing.Size(1018, 487)
        Me.lv_ellipses.TabIndex = 3
        Me.lv_ellipses.UseCompatibleStateImageBehavior = False
        Me.lv_ellipses.View = System.Windows.Forms.View.Details
        '
        'pnl_ellipseTab
        '
        Me.pnl_ellipseTab.Controls.Add(Me.tbc_ellipses)
        Me.pnl_ellipseTab.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnl_ellipseTab.Location = New System.Drawing.Point(0, 0)
        Me.pnl_ellipseTab.Name = "pnl_ellipseTab"
        Me.pnl_ellipseTab.Size = New System.Drawing.Size(109, 487)
        Me.pnl_ellipseTab.TabIndex = 4
        '
        'tbc_ellipses
        '
        Me.tbc_ellipses.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.tbc_ellipses.Controls.Add(Me.tbp_ellipseAbs)
        Me.tbc_ellipses.Controls.Add(Me.tbp_ellipseRel)
        Me.tbc_ellipses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbc_ellipses.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.tbc_ellipses.ItemSize = New System.Drawing.Size(35, 105)
        Me.tbc_ellipses.Location = New System.Drawing.Point(0, 0)
        Me.tbc_ellipses.Multiline = True
        Me.tbc_ellipses.Name = "tbc_ellipses"
        Me.tbc_ellipses.Padding = New System.Drawing.Point(7, 7)
        Me.tbc_ellipses.SelectedIndex = 0
        Me.tbc_ellipses.Size = New System.Drawing.Size(109, 487)
        Me.tbc_ellipses.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tbc_ellipses.TabIndex = 2
        '
        'tbp_ellipseAbs
        '
        Me.tbp_ellipseAbs.Location = New System.Drawing.Point(109, 4)
        Me.tbp_ellipseAbs.Name = "tbp_ellipseAbs"
        Me.tbp_ellipseAbs.Size = New System.Drawing.Size(0, 479)
        Me.tbp_ellipseAbs.TabIndex = 0
        Me.tbp_ellipseAbs.Text = "Absolute"
        Me.tbp_ellipseAbs.UseVisualStyleBackColor = True
        '
        'tbp_ellipseRel
        '
        Me.tbp_ellipseRel.Location = New System.Drawing.Point(109, 4)
        Me.tbp_ellipseRel.Name = "tbp_ellipseRel"
        Me.tbp_ellipseRel.Size = New System.Drawing.Size(0, 479)
        Me.tbp_ellipseRel.TabIndex = 1
        Me.tbp_ellipseRel.Text = "Relative"
        Me.tbp_ellipseRel.UseVisualStyleBackColor = True
        '
        'tbp_results_adjObs
        '
        Me.tbp_results_adjObs.Controls.Add(Me.pnl_adjObsList)
        Me.tbp_results_adjObs.Controls.Add(Me.pnl_adjObsTab)
        Me.tbp_results_adjObs.Location = New System.Drawing.Point(4, 33)
        Me.tbp_results_adjObs.Name = "tbp_results_adjObs"
        Me.tbp_results_adjObs.Size = New System.Drawing.Size(1127, 487)
        Me.tbp_results_adjObs.TabIndex = 2
        Me.tbp_results_adjObs.Text = "Adjusted Observations"
        Me.tbp_results_adjObs.UseVisualStyleBackColor = True
        '
        'pnl_adjObsList
        '
        Me.pnl_adjObsList.Controls.Add(Me.lv_obsAdj)
        Me.pnl_adjObsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_adjObsList.Location = New System.Drawing.Point(109, 0)
        Me.pnl_adjObsList.Name = "pnl_adjObsList"
        Me.pnl_adjObsList.Size = New System.Drawing.Size(1018, 487)
        Me.pnl_adjObsList.TabIndex = 3
        '
        'lv_obsAdj
        '
        Me.lv_obsAdj.ContextMenuStrip = Me.cms_CopyList
        Me.lv_obsAdj.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lv_obsAdj.FullRowSelect = True
        Me.lv_obsAdj.GridLines = True
        Me.lv_obsAdj.Location = New System.Drawing.Point(0, 0)
        Me.lv_obsAdj.Name = "lv_obsAdj"
        Me.lv_obsAdj.Size = New System.Drawing.Size(1018, 487)
        Me.lv_obsAdj.TabIndex = 1
        Me.lv_obsAdj.UseCompatibleStateImageBehavior = False
        Me.lv_obsAdj.View = System.Windows.Forms.View.Details
        '
        'pnl_adjObsTab
        '
        Me.pnl_adjObsTab.Controls.Add(Me.tbc_obsAdj)
        Me.pnl_adjObsTab.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnl_adjObsTab.Location = New System.Drawing.Point(0, 0)
        Me.pnl_adjObsTab.Name = "pnl_adjObsTab"
        Me.pnl_adjObsTab.Size = New System.Drawing.Size(109, 487)
        Me.pnl_adjObsTab.TabIndex = 2
        '
        'tbc_obsAdj
        '
        Me.tbc_obsAdj.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.tbc_obsAdj.Controls.Add(Me.TabPage1)
        Me.tbc_obsAdj.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbc_obsAdj.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.tbc_obsAdj.ItemSize = New System.Drawing.Size(35, 105)
        Me.tbc_obsAdj.Location = New System.Drawing.Point(0, 0)
        Me.tbc_obsAdj.Multiline = True
        Me.tbc_obsAdj.Name = "tbc_obsAdj"
        Me.tbc_obsAdj.Padding = New System.Drawing.Point(7, 7)
        Me.tbc_obsAdj.SelectedIndex = 0
        Me.tbc_obsAdj.Size = New System.Drawing.Size(109, 487)
        Me.tbc_obsAdj.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tbc_obsAdj.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(109, 4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(0, 479)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'tbp_results_statObs
        '
        Me.tbp_results_statObs.Controls.Add(Me.pnl_statList)
        Me.tbp_results_statObs.Controls.Add(Me.pnl_statTab)
        Me.tbp_results_statObs.Location = New System.Drawing.Point(4, 33)
        Me.tbp_results_statObs.Name = "tbp_results_statObs"
        Me.tbp_results_statObs.Size = New System.Drawing.Size(1127, 487)
        Me.tbp_results_statObs.TabIndex = 3
        Me.tbp_results_statObs.Text = "Observations Statistics"
        Me.tbp_results_statObs.UseVisualStyleBackColor = True
        '
        'pnl_statList
        '
        Me.pnl_statList.Controls.Add(Me.lv_obsStats)
        Me.pnl_statList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_statList.Location = New System.Drawing.Point(109, 0)
        Me.pnl_statList.Name = "pnl_statList"
        Me.pnl_statList.Size = New System.Drawing.Size(1018, 487)
        Me.pnl_statList.TabIndex = 5
        '
        'lv_obsStats
        '
        Me.lv_obsStats.ContextMenuStrip = Me.cms_CopyList
        Me.lv_obsStats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lv_obsStats.FullRowSelect = True
        Me.lv_obsStats.GridLines = True
        Me.lv_obsStats.Location = New System.Drawing.Point(0, 0)
        Me.lv_obsStats.Name = "lv_obsStats"
        Me.lv_obsStats.Size = New System.Drawing.Size(1018, 487)
        Me.lv_obsStats.TabIndex = 3
        Me.lv_obsStats.UseCompatibleStateImageBehavior = False
        Me.lv_obsStats.View = System.Windows.Forms.View.Details
        '
        'pnl_statTab
        '
        Me.pnl_statTab.Controls.Add(Me.tbc_obsStats)
        Me.pnl_statTab.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnl_statTab.Location = New System.Drawing.Point(0, 0)
        Me.pnl_statTab.Name = "pnl_statTab"
        Me.pnl_statTab.Size = New System.Drawing.Size(109, 487)
        Me.pnl_statTab.TabIndex = 4
        '
        'tbc_obsStats
        '
        Me.tbc_obsStats.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.tbc_obsStats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbc_obsStats.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.tbc_obsStats.ItemSize = New System.Drawing.Size(35, 105)
        Me.tbc_obsStats.Location = New System.Drawing.Point(0, 0)
        Me.tbc_obsStats.Multiline = True
        Me.tbc_obsStats.Name = "tbc_obsStats"
        Me.tbc_obsStats.Padding = New System.Drawing.Point(7, 7)
        Me.tbc_obsStats.SelectedIndex = 0
        Me.tbc_obsStats.Size = New System.Drawing.Size(109, 487)
        Me.tbc_obsStats.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tbc_obsStats.TabIndex = 2
        '
        'tbp_results_graphs
        '
        Me.tbp_results_graphs.Controls.Add(Me.pnl_graphsChart)
        Me.tbp_results_graphs.Controls.Add(Me.pnl_graphsTab)
        Me.tbp_results_graphs.Location = New System.Drawing.Point(4, 33)
        Me.tbp_results_graphs.Name = "tbp_results_graphs"
        Me.tbp_results_graphs.Size = New System.Drawing.Size(1127, 487)
        Me.tbp_results_graphs.TabIndex = 5
        Me.tbp_results_graphs.Text = "Graphs"
        Me.tbp_results_graphs.UseVisualStyleBackColor = True
        '
        'pnl_graphsChart
        '
        Me.pnl_graphsChart.Controls.Add(Me.Chart1)
        Me.pnl_graphsChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_graphsChart.Location = New System.Drawing.Point(109, 0)
        Me.pnl_graphsChart.Name = "pnl_graphsChart"
        Me.pnl_graphsChart.Size = New System.Drawing.Size(1018, 487)
        Me.pnl_graphsChart.TabIndex = 4
        '
        'Chart1
        '
        ChartArea1.Name = "ChartArea1"
        Me.Chart1.ChartAreas.Add(ChartArea1)
        Me.Chart1.Dock = System.Windows.Forms.DockStyle.Fill
        Legend1.Name = "Legend1"
        Me.Chart1.Legends.Add(Legend1)
        Me.Chart1.Location = New System.Drawing.Point(0, 0)
        Me.Chart1.Name = "Chart1"
        Me.Chart1.Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.SemiTransparent
        Series1.ChartArea = "ChartArea1"
        Series1.Legend = "Legend1"
        Series1.Name = "Series1"
        Me.Chart1.Series.Add(Series1)
        Me.Chart1.Size = New System.Drawing.Size(1018, 487)
        Me.Chart1.TabIndex = 2
        Me.Chart1.Text = "Chart1"
        '
        'pnl_graphsTab
        '
        Me.pnl_graphsTab.Controls.Add(Me.tbc_graphs)
        Me.pnl_graphsTab.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnl_graphsTab.Location = New System.Drawing.Point(0, 0)
        Me.pnl_graphsTab.Name = "pnl_graphsTab"
        Me.pnl_graphsTab.Size = New System.Drawing.Size(109, 487)
        Me.pnl_graphsTab.TabIndex = 3
        '
        'tbc_graphs
        '
        Me.tbc_graphs.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.tbc_graphs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbc_graphs.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.tbc_graphs.ItemSize = New System.Drawing.Size(35, 105)
        Me.tbc_graphs.Location = New System.Drawing.Point(0, 0)
        Me.tbc_graphs.Multiline = True
        Me.tbc_graphs.Name = "tbc_graphs"
        Me.tbc_graphs.Padding = New System.Drawing.Point(7, 7)
        Me.tbc_graphs.SelectedIndex = 0
        Me.tbc_graphs.Size = New System.Drawing.Size(109, 487)
        Me.tbc_graphs.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tbc_graphs.TabIndex = 1
        '
        'toolStrip
        '
        Me.toolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ts_export, Me.toolStripSeparator, Me.CopyToolStripButton, Me.toolStripSeparator1, Me.tsbtn_stationAcc})
        Me.toolStrip.Location = New System.Drawing.Point(0, 0)
        Me.toolStrip.Name = "toolStrip"
        Me.toolStrip.Size = New System.Drawing.Size(1135, 25)
        Me.toolStrip.TabIndex = 3
        Me.toolStrip.Text = "ToolStrip1"
        '
        'ts_export
        '
        Me.ts_export.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ts_export.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmi_printSummary, Me.tss1, Me.tsmi_matrix})
        Me.ts_export.Image = CType(resources.GetObject("ts_export.Image"), System.Drawing.Image)
        Me.ts_export.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ts_export.Name = "ts_export"
        Me.ts_export.Size = New System.Drawing.Size(53, 22)
        Me.ts_export.Text = "Export"
        '
        'tsmi_printSummary
        '
        Me.tsmi_printSummary.Name = "tsmi_printSummary"
        Me.tsmi_printSummary.Size = New System.Drawing.Size(211, 22)
        Me.tsmi_printSummary.Text = "Print Summary"
        '
        'tss1
        '
        Me.tss1.Name = "tss1"
        Me.tss1.Size = New System.Drawing.Size(208, 6)
        '
        'tsmi_matrix
        '
        Me.tsmi_matrix.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmi_covMatrixText, Me.tsmi_covMatrixExcel})
        Me.tsmi_matrix.Name = "tsmi_matrix"
        Me.tsmi_matrix.Size = New System.Drawing.Size(211, 22)
        Me.tsmi_matrix.Text = "Coord. Covariance Matrix "
        '
        'tsmi_covMatrixText
        '
        Me.tsmi_covMatrixText.Name = "tsmi_covMatrixText"
        Me.tsmi_covMatrixText.Size = New System.Drawing.Size(152, 22)
        Me.tsmi_covMatrixText.Text = "Text"
        '
        'tsmi_covMatrixExcel
        '
        Me.tsmi_covMatrixExcel.Name = "tsmi_covMatrixExcel"
        Me.tsmi_covMatrixExcel.Size = New System.Drawing.Size(152, 22)
        Me.tsmi_covMatrixExcel.Text = "Excel"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'CopyToolStripButton
        '
        Me.CopyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CopyToolStripButton.Image = CType(resources.GetObject("CopyToolStripButton.Image"), System.Drawing.Image)
        Me.CopyToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyToolStripButton.Name = "CopyToolStripButton"
        Me.CopyToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.CopyToolStripButton.Text = "&Copy"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbtn_stationAcc
        '
        Me.tsbtn_stationAcc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbtn_stationAcc.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmi_dataNoise, Me.tsmi_datumNoise, Me.tsmi_fullNoise})
        Me.tsbtn_stationAcc.Image = CType(resources.GetObject("tsbtn_stationAcc.Image"), System.Drawing.Image)
        Me.tsbtn_stationAcc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtn_stationAcc.Name = "tsbtn_stationAcc"
        Me.tsbtn_stationAcc.Size = New System.Drawing.Size(109, 22)
        Me.tsbtn_stationAcc.Text = "Station Accuracy"
        '
        'tsmi_dataNoise
        '
        Me.tsmi_dataNoise.Name = "tsmi_dataNoise"
        Me.tsmi_dataNoise.Size = New System.Drawing.Size(143, 22)
        Me.tsmi_dataNoise.Tag = "0"
        Me.tsmi_dataNoise.Text = "Data Noise"
        '
        'tsmi_datumNoise
        '
        Me.tsmi_datumNoise.Name = "tsmi_datumNoise"
        Me.tsmi_datumNoise.Size = New System.Drawing.Size(143, 22)
        Me.tsmi_datumNoise.Tag = "1"
        Me.tsmi_datumNoise.Text = "Datum Noise"
        '
        'tsmi_fullNoise
        '
        Me.tsmi_fullNoise.Name = "tsmi_fullNoise"
        Me.tsmi_fullNoise.Size = New System.Drawing.Size(143, 22)
        Me.tsmi_fullNoise.Tag = "2"
        Me.tsmi_fullNoise.Text = "Full Noise"
        '
        'AdjustmentResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1135, 552)
        Me.Controls.Add(Me.toolStrip)
        Me.Controls.Add(Me.tbc_results)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "AdjustmentResults"
        Me.Text = "Adjustment Results"
        Me.tbc_results.ResumeLayout(False)
        Me.tbp_results_summary.ResumeLayout(False)
        Me.tbp_results_stations.ResumeLayout(False)
        Me.cms_CopyList.ResumeLayout(False)
        Me.tbp_results_ellipses.ResumeLayout(False)
        Me.pnl_ellipseList.ResumeLayout(False)
        Me.pnl_ellipseTab.ResumeLayout(False)
        Me.tbc_ellipses.ResumeLayout(False)
        Me.tbp_results_adjObs.ResumeLayout(False)
        Me.pnl_adjObsList.ResumeLayout(False)
        Me.pnl_adjObsTab.ResumeLayout(False)
        Me.tbc_obsAdj.ResumeLayout(False)
        Me.tbp_results_statObs.ResumeLayout(False)
        Me.pnl_statList.ResumeLayout(False)
        Me.pnl_statTab.ResumeLayout(False)
        Me.tbp_results_graphs.ResumeLayout(False)
        Me.pnl_graphsChart.ResumeLayout(False)
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl_graphsTab.ResumeLayout(False)
        Me.toolStrip.ResumeLayout(False)
        Me.toolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbc_results As System.Windows.Forms.TabControl
    Private WithEvents tbp_results_summary As System.Windows.Forms.TabPage
    Private WithEvents tbp_results_stations As System.Windows.Forms.TabPage
    Private WithEvents tbp_results_adjObs As System.Windows.Forms.TabPage
    Private WithEvents tbp_results_statObs As System.Windows.Forms.TabPage
End Class
