' Builds the adjustment results window for a project: the constructor stores the project data,
' hides the ellipses tab and fills the summary, station, observation, statistics and graph views
' in that order. A gradient brush in customTabBrush is created from the first observation tab's
' rectangle and disposed when the form closes. Three tab controls share one owner-draw handler,
' and three noise menu items share one click handler.
Imports MatLibO
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataVisualization
Imports System.Windows.Forms.DataVisualization.Charting

Partial Friend Class AdjustmentResults
    Inherits System.Windows.Forms.Form

    Private WithEvents tbp_results_graphs As System.Windows.Forms.TabPage
    Private WithEvents wb_summary As System.Windows.Forms.WebBrowser
    Private WithEvents lv_stations As System.Windows.Forms.ListView
    Private WithEvents lv_stations_name As System.Windows.Forms.ColumnHeader
    Private WithEvents lv_stations_coord1 As System.Windows.Forms.ColumnHeader
    Private WithEvents lv_stations_coord2 As System.Windows.Forms.ColumnHeader
    Private WithEvents tbc_obsAdj As System.Windows.Forms.TabControl
    Private WithEvents lv_obsAdj As System.Windows.Forms.ListView
    Private WithEvents tbc_graphs As System.Windows.Forms.TabControl
    Private WithEvents Chart1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Private WithEvents lv_obsStats As System.Windows.Forms.ListView
    Private WithEvents tbc_obsStats As System.Windows.Forms.TabControl
    Private WithEvents tbp_results_ellipses As System.Windows.Forms.TabPage
    Private WithEvents lv_ellipses As System.Windows.Forms.ListView
    Private WithEvents tbc_ellipses As System.Windows.Forms.TabControl

    ''' <summary>
    ''' Copy stays disabled at every load, and the form is centred on its parent.
    ''' </summary>
    Private Sub AdjustmentResults_Load(sender As Object, e As EventArgs) Handles Me.Load
        CopyToolStripButton.Enabled = False
        Call Me.ManualCenterParent
    End Sub

    Private Sub MeClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Frees the brush created in the constructor, since the form owns it.
        customTabBrush.Dispose()
    End Sub

    Sub New(ByVal dodosData As Projdata, ByVal prj As DodosProject)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _dataD = dodosData
        _prj = prj
        Me.Text = String.Format("{0} - Adjustment Results", _prj.ProjectName)

        ' The ellipses page is only taken off the tab control; the field still references it.
        tbc_results.TabPages.Remove(tbp_results_ellipses)

        Dim secTabname As TabPage = tbc_obsAdj.TabPages(0)
        ' The brush must be built before the first page is removed, because GetTabRect(0) reads
        ' that page's rectangle; angle 0 gives a horizontal white-to-light-gray gradient.
        customTabBrush = New LinearGradientBrush(tbc_obsAdj.GetTabRect(0), Color.White, Color.LightGray, 0.0F)
        tbc_obsAdj.TabPages.Remove(secTabname)
        secTabname.Dispose()

        AddHandler tbc_obsAdj.SelectedIndexChanged, AddressOf d_ObsAdjSelectedIndexChanged
        AddHandler tbc_obsStats.SelectedIndexChanged, AddressOf d_ObsStatSelectedIndexChanged

        ' One DrawItem handler serves all three secondary tab controls.
        AddHandler tbc_obsAdj.DrawItem, AddressOf tbcSecondaryDrawItem
        AddHandler tbc_obsStats.DrawItem, AddressOf tbcSecondaryDrawItem
        AddHandler tbc_graphs.DrawItem, AddressOf tbcSecondaryDrawItem

        AddHandler tbc_results.SelectedIndexChanged, AddressOf d_tbc_results_SelectedIndexChanged
        Call Summary1D()
        Call ResStations()
        Call ResObservations()

        Call ResStatObs()
        ' GraphsMain runs before GraphsDraw, so the drawing step follows the graph setup.
        Call GraphsMain()
        Call GraphsDraw()

        lv_obsAdj.DoubleBuffered(True)
        lv_obsStats.DoubleBuffered(True)
        lv_stations.DoubleBuffered(True)

        AddHandler tsmi_dataNoise.Click, AddressOf tsmi_stationNoise_Cl
        AddHandler tsmi_datumNoise.Click, AddressOf tsmi_stationNoise_Cl
        AddHandler tsmi_fullNoise.Click, AddressOf tsmi_stationNoise_Cl
        ' PerformClick raises Click, so the shared handler runs once at startup with the
        ' full-noise item as sender.
        tsmi_fullNoise.PerformClick()
        tsbtn_stationAcc.Enabled = False
    End Sub

End Class
