<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainFormV2
    Inherits System.Windows.Forms.RibbonForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainFormV2))
        Me.rib_main = New System.Windows.Forms.Ribbon()
        Me.orbbtn_new = New System.Windows.Forms.RibbonOrbMenuItem()
        Me.orbbtn_load = New System.Windows.Forms.RibbonOrbMenuItem()
        Me.orbbtn_save = New System.Windows.Forms.RibbonOrbMenuItem()
        Me.orbbtn_saveAs = New System.Windows.Forms.RibbonOrbMenuItem()
        Me.orbbtn_close = New System.Windows.Forms.RibbonOrbMenuItem()
        Me.RibbonSeparator2 = New System.Windows.Forms.RibbonSeparator()
        Me.orbbtn_info = New System.Windows.Forms.RibbonOrbMenuItem()
        Me.RibbonSeparator3 = New System.Windows.Forms.RibbonSeparator()
        Me.orbbtn_exit = New System.Windows.Forms.RibbonOrbMenuItem()
        Me.ribtab_network = New System.Windows.Forms.RibbonTab()
        Me.ribpanel_project = New System.Windows.Forms.RibbonPanel()
        Me.ribbtn_project_new = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_project_load = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_project_save = New System.Windows.Forms.RibbonButton()
        Me.ribpanel_navigate = New System.Windows.Forms.RibbonPanel()
        Me.ribbtn_navig_mouse = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_navig_pan = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_navig_zoomIn = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_navig_zoomOut = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_navig_extends = New System.Windows.Forms.RibbonButton()
        Me.ribpanel_fieldData = New System.Windows.Forms.RibbonPanel()
        Me.ribbtn_fData_edit = New System.Windows.Forms.RibbonButton()
        Me.ribsep_fData1 = New System.Windows.Forms.RibbonSeparator()
        Me.ribbtn_fData_importTxt = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_fData_importXls = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_fData_xlsTemplate = New System.Windows.Forms.RibbonButton()
        Me.ribpanel_options = New System.Windows.Forms.RibbonPanel()
        Me.ribbtn_options_edit = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_options_mapProjections = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_options_refEllipsoids = New System.Windows.Forms.RibbonButton()
        Me.ribtab_process = New System.Windows.Forms.RibbonTab()
        Me.ribpanel_adjust = New System.Windows.Forms.RibbonPanel()
        Me.ribbtn_adjust_begin = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_adjust_knownCoords = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_adjust_partialInner = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_adjust_inner = New System.Windows.Forms.RibbonButton()
        Me.ribpanel_neqs = New System.Windows.Forms.RibbonPanel()
        Me.ribbtn_neqs_exportTxt = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_neqs_exportXls = New System.Windows.Forms.RibbonButton()
        Me.ribpanel_calculations = New System.Windows.Forms.RibbonPanel()
        Me.ribbtn_calculations_approx = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_calculations_geoid = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_calculations_vce = New System.Windows.Forms.RibbonButton()
        Me.ribtab_view = New System.Windows.Forms.RibbonTab()
        Me.ribpanel_netView = New System.Windows.Forms.RibbonPanel()
        Me.ribbtn_netView_appearance = New System.Windows.Forms.RibbonButton()
        Me.ribpanel_window = New System.Windows.Forms.RibbonPanel()
        Me.ribbtn_windows_switch = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_windows_cascade = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_windows_horizontal = New System.Windows.Forms.RibbonButton()
        Me.ribbtn_windows_vertical = New System.Windows.Forms.RibbonButton()
        Me.RibbonOrbRecentItem1 = New System.Windows.Forms.RibbonOrbRecentItem()
        Me.SuspendLayout()
        '
        'rib_main
        '
        Me.rib_main.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.rib_main.Location = New System.Drawing.Point(0, 0)
        Me.rib_main.Minimized = False
        Me.rib_main.Name = "rib_main"
        '
        '
        '
        Me.rib_main.OrbDropDown.BorderRoundness = 8
        Me.rib_main.OrbDropDown.Location = New System.Drawing.Point(0, 0)
        Me.rib_main.OrbDropDown.MenuItems.Add(Me.orbbtn_new)
        Me.rib_main.OrbDropDown.MenuItems.Add(Me.orbbtn_load)
        Me.rib_main.OrbDropDown.MenuItems.Add(Me.orbbtn_save)
        Me.rib_main.OrbDropDown.MenuItems.Add(Me.orbbtn_saveAs)
        Me.rib_main.OrbDropDown.MenuItems.Add(Me.orbbtn_close)
        Me.rib_main.OrbDropDown.MenuItems.Add(Me.RibbonSeparator2)
        Me.rib_main.OrbDropDown.MenuItems.Add(Me.orbbtn_info)
        Me.rib_main.OrbDropDown.MenuItems.Add(Me.RibbonSeparator3)
        Me.rib_main.OrbDropDown.MenuItems.Add(Me.orbbtn_exit)
        Me.rib_main.OrbDropDown.Name = ""
        Me.rib_main.OrbDropDown.RecentItemsCaption = "Recent Projects"
        Me.rib_main.OrbDropDown.Size = New System.Drawing.Size(527, 386)
        Me.rib_main.OrbDropDown.TabIndex = 0
        Me.rib_main.OrbImage = Nothing
        Me.rib_main.OrbStyle = System.Windows.Forms.RibbonOrbStyle.Office_2013
        Me.rib_main.OrbText = "Project"
        Me.rib_main.QuickAcessToolbar.Visible = False
        Me.rib_main.RibbonTabFont = New System.Drawing.Font("Trebuchet MS", 9.0!)
        Me.rib_main.Size = New System.Drawing.Size(1528, 143)
        Me.rib_main.TabIndex = 0
        Me.rib_main.Tabs.Add(Me.ribtab_network)
        Me.rib_main.Tabs.Add(Me.ribtab_process)
        Me.rib_main.Tabs.Add(Me.ribtab_view)
        Me.rib_main.TabsMargin = New System.Windows.Forms.Padding(12, 26, 20, 0)
        Me.rib_main.Text = "Ribbon1"
        Me.rib_main.ThemeColor = System.Windows.Forms.RibbonTheme.Blue
        '
        'orbbtn_new
        '
        Me.orbbtn_new.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left
        Me.orbbtn_new.Image = CType(resources.GetObject("orbbtn_new.Image"), System.Drawing.Image)
        Me.orbbtn_new.SmallImage = CType(resources.GetObject("orbbtn_new.SmallImage"), System.Drawing.Image)
        Me.orbbtn_new.Text = "New"
        '
        'orbbtn_load
        '
        Me.orbbtn_load.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left
        Me.orbbtn_load.Image = CType(resources.GetObject("orbbtn_load.Image"), System.Drawing.Image)
        Me.orbbtn_load.SmallImage = CType(resources.GetObject("orbbtn_load.SmallImage"), System.Drawing.Image)
        Me.orbbtn_load.Text = "Load"
        '
        'orbbtn_save
        '
        Me.orbbtn_save.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left
        Me.orbbtn_save.Image = CType(resources.GetObject("orbbtn_save.Image"), System.Drawing.Image)
        Me.orbbtn_save.SmallImage = CType(resources.GetObject("orbbtn_save.SmallImage"), System.Drawing.Image)
        Me.orbbtn_save.Text = "Save"
        '
        'orbbtn_saveAs
        '
        Me.orbbtn_saveAs.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left
        Me.orbbtn_saveAs.Image = CType(resources.GetObject("orbbtn_saveAs.Image"), System.Drawing.Image)
        Me.orbbtn_saveAs.SmallImage = CType(resources.GetObject("orbbtn_saveAs.SmallImage"), System.Drawing.Image)
        Me.orbbtn_saveAs.Text = "Save As"
        '
        'orbbtn_close
        '
        Me.orbbtn_close.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left
        Me.orbbtn_close.Image = CType(resources.GetObject("orbbtn_close.Image"), System.Drawing.Image)
        Me.orbbtn_close.SmallImage = CType(resources.GetObject("orbbtn_close.SmallImage"), System.Drawing.Image)
        Me.orbbtn_close.Text = "Close"
        '
        'RibbonSeparator2
        '
        '
        'orbbtn_info
        '
        Me.orbbtn_info.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left
        Me.orbbtn_info.Image = CType(resources.GetObject("orbbtn_info.Image"), System.Drawing.Image)
        Me.orbbtn_info.SmallImage = CType(resources.GetObject("orbbtn_info.SmallImage"), System.Drawing.Image)
        Me.orbbtn_info.Text = "Info"
        '
        'RibbonSeparator3
        '
        '
        'orbbtn_exit
        '
        Me.orbbtn_exit.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left
        Me.orbbtn_exit.Image = CType(resources.GetObject("orbbtn_exit.Image"), System.Drawing.Image)
        Me.orbbtn_exit.SmallImage = CType(resources.GetObject("orbbtn_exit.SmallImage"), System.Drawing.Image)
        Me.orbbtn_exit.Text = "Exit"
        '
        'ribtab_network
        '
        Me.ribtab_network.Panels.Add(Me.ribpanel_project)
        Me.ribtab_network.Panels.Add(Me.ribpanel_navigate)
        Me.ribtab_network.Panels.Add(Me.ribpanel_fieldData)
        Me.ribtab_network.Panels.Add(Me.ribpanel_options)
        Me.ribtab_network.Text = "Network"
        '
        'ribpanel_project
        '
        Me.ribpanel_project.ButtonMoreEnabled = False
        Me.ribpanel_project.ButtonMoreVisible = False
        Me.ribpanel_project.Items.Add(Me.ribbtn_project_new)
        Me.ribpanel_project.Items.Add(Me.ribbtn_project_load)
        Me.ribpanel_project.Items.Add(Me.ribbtn_project_save)
        Me.ribpanel_project.Text = "Project"
        '
        'ribbtn_project_new
        '
        Me.ribbtn_project_new.Image = CType(resources.GetObject("ribbtn_project_new.Image"), System.Drawing.Image)
        Me.ribbtn_project_new.SmallImage = CType(resources.GetObject("ribbtn_project_new.SmallImage"), System.Drawing.Image)
        Me.ribbtn_project_new.Text = "New"
        '
        'ribbtn_project_load
        '
        Me.ribbtn_project_load.Image = CType(resources.GetObject("ribbtn_project_load.Image"), System.Drawing.Image)
        Me.ribbtn_project_load.SmallImage = CType(resources.GetObject("ribbtn_project_load.SmallImage"), System.Drawing.Image)
        Me.ribbtn_project_load.Text = "Load"
        '
        'ribbtn_project_save
        '
        Me.ribbtn_project_save.Image = CType(resources.GetObject("ribbtn_project_save.Image"), System.Drawing.Image)
        Me.ribbtn_project_save.SmallImage = CType(resources.GetObject("ribbtn_project_save.SmallImage"), System.Drawing.Image)
        Me.ribbtn_project_save.Text = "Save"
        '
        'ribpanel_navigate
        '
        Me.ribpanel_navigate.ButtonMoreEnabled = False
        Me.ribpanel_navigate.ButtonMoreVisible = False
        Me.ribpanel_navigate.Items.Add(Me.ribbtn_navig_mouse)
        Me.ribpanel_navigate.Items.Add(Me.ribbtn_navig_extends)
        Me.ribpanel_navigate.Text = "Navigate"
        '
        'ribbtn_navig_mouse
        '
        Me.ribbtn_navig_mouse.DropDownItems.Add(Me.ribbtn_navig_pan)
        Me.ribbtn_navig_mouse.DropDownItems.Add(Me.ribbtn_navig_zoomIn)
        Me.ribbtn_navig_mouse.DropDownItems.Add(Me.ribbtn_navig_zoomOut)
        Me.ribbtn_navig_mouse.Image = CType(resources.GetObject("ribbtn_navig_mouse.Image"), System.Drawing.Image)
        Me.ribbtn_navig_mouse.SmallImage = CType(resources.GetObject("ribbtn_navig_mouse.SmallImage"), System.Drawing.Image)
        Me.ribbtn_navig_mouse.Style = System.Windows.Forms.RibbonButtonStyle.DropDown
        Me.ribbtn_navig_mouse.Text = "Mouse"
        '
        'ribbtn_navig_pan
        '
        Me.ribbtn_navig_pan.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left
        Me.ribbtn_navig_pan.Image = CType(resources.GetObject("ribbtn_navig_pan.Image"), System.Drawing.Image)
        Me.ribbtn_navig_pan.SmallImage = CType(resources.GetObject("ribbtn_navig_pan.SmallImage"), System.Drawing.Image)
        Me.ribbtn_navig_pan.Text = "Pan"
        '
        'ribbtn_navig_zoomIn
        '
        Me.ribbtn_navig_zoomIn.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left
        Me.ribbtn_navig_zoomIn.Image = CType(resources.GetObject("ribbtn_navig_zoomIn.Image"), System.Drawing.Image)
        Me.ribbtn_navig_zoomIn.SmallImage = CType(resources.GetObject("ribbtn_navig_zoomIn.SmallImage"), System.Drawing.Image)
        Me.ribbtn_navig_zoomIn.Text = "Zoom In"
        '
        'ribbtn_navig_zoomOut
        '
        Me.ribbtn_navig_zoomOut.DropDownArrowDirection = System.Windows.Forms.RibbonArrowDirection.Left
        Me.ribbtn_navig_zoomOut.Image = CType(resources.GetObject("ribbtn_navig_zoomOut.Image"), System.Drawing.Image)
        Me.ribbtn_navig_zoomOut.SmallImage = CType(resources.GetObject("ribbtn_navig_zoomOut.SmallImage"), System.Drawing.Image)
        Me.ribbtn_navig_zoomOut.Text = "Zoom Out"
        '
        'ribbtn_navig_extends
        '
        Me.ribbtn_navig_extends.Image = CType(resources.GetObject("ribbtn_navig_extends.Image"), System.Drawing.Image)
        Me.ribbtn_navig_extends.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Overflow
        Me.ribbtn_navig_extends.SmallImage = CType(resources.GetObject("ribbtn_navig_extends.SmallImage"), System.Drawing.Image)
        Me.ribbtn_navig_extends.Text = "Zoom Extends"
        '
        'ribpanel_fieldData
        '
        Me.ribpanel_fieldData.ButtonMoreEnabled = False
        Me.ribpanel_fieldData.ButtonMoreVisible = False
        Me.ribpanel_fieldData.Items.Add(Me.ribbtn_fData_edit)
        Me.ribpanel_fieldData.Items.Add(Me.ribsep_fData1)
        Me.ribpanel_fieldData.Items.Add(Me.ribbtn_fData_importTxt)
        Me.ribpanel_fieldData.Items.Add(Me.ribbtn_fData_importXls)
        Me.ribpanel_fieldData.Items.Add(Me.ribbtn_fData_xlsTemplate)
        Me.ribpanel_fieldData.Text = "Field Data"
        '
        'ribbtn_fData_edit
        '
        Me.ribbtn_fData_edit.Image = CType(resources.GetObject("ribbtn_fData_edit.Image"), System.Drawing.Image)
        Me.ribbtn_fData_edit.SmallImage = CType(resources.GetObject("ribbtn_fData_edit.SmallImage"), System.Drawing.Image)
        Me.ribbtn_fData_edit.Text = "Edit Data"
        '
        'ribbtn_fData_importTxt
        '
        Me.ribbtn_fData_importTxt.Image = CType(resources.GetObject("ribbtn_fData_importTxt.Image"), System.Drawing.Image)
        Me.ribbtn_fData_importTxt.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_fData_importTxt.SmallImage = CType(resources.GetObject("ribbtn_fData_importTxt.SmallImage"), System.Drawing.Image)
        Me.ribbtn_fData_importTxt.Text = "Import Text"
        '
        'ribbtn_fData_importXls
        '
        Me.ribbtn_fData_importXls.Image = CType(resources.GetObject("ribbtn_fData_importXls.Image"), System.Drawing.Image)
        Me.ribbtn_fData_importXls.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_fData_importXls.SmallImage = CType(resources.GetObject("ribbtn_fData_importXls.SmallImage"), System.Drawing.Image)
        Me.ribbtn_fData_importXls.Text = "Import Excel"
        '
        'ribbtn_fData_xlsTemplate
        '
        Me.ribbtn_fData_xlsTemplate.Image = CType(resources.GetObject("ribbtn_fData_xlsTemplate.Image"), System.Drawing.Image)
        Me.ribbtn_fData_xlsTemplate.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_fData_xlsTemplate.SmallImage = CType(resources.GetObject("ribbtn_fData_xlsTemplate.SmallImage"), System.Drawing.Image)
        Me.ribbtn_fData_xlsTemplate.Text = "Create Excel Template"
        '
        'ribpanel_options
        '
        Me.ribpanel_options.ButtonMoreEnabled = False
        Me.ribpanel_options.ButtonMoreVisible = False
        Me.ribpanel_options.Items.Add(Me.ribbtn_options_edit)
        Me.ribpanel_options.Items.Add(Me.ribbtn_options_mapProjections)
        Me.ribpanel_options.Items.Add(Me.ribbtn_options_refEllipsoids)
        Me.ribpanel_options.Text = "Preferences & Datum"
        '
        'ribbtn_options_edit
        '
        Me.ribbtn_options_edit.Image = CType(resources.GetObject("ribbtn_options_edit.Image"), System.Drawing.Image)
        Me.ribbtn_options_edit.SmallImage = CType(resources.GetObject("ribbtn_options_edit.SmallImage"), System.Drawing.Image)
        Me.ribbtn_options_edit.Text = "Edit Options"
        '
        'ribbtn_options_mapProjections
        '
        Me.ribbtn_options_mapProjections.Image = CType(resources.GetObject("ribbtn_options_mapProjections.Image"), System.Drawing.Image)
        Me.ribbtn_options_mapProjections.SmallImage = CType(resources.GetObject("ribbtn_options_mapProjections.SmallImage"), System.Drawing.Image)
        Me.ribbtn_options_mapProjections.Text = "Map Projections"
        '
        'ribbtn_options_refEllipsoids
        '
        Me.ribbtn_options_refEllipsoids.Image = CType(resources.GetObject("ribbtn_options_refEllipsoids.Image"), System.Drawing.Image)
        Me.ribbtn_options_refEllipsoids.SmallImage = CType(resources.GetObject("ribbtn_options_refEllipsoids.SmallImage"), System.Drawing.Image)
        Me.ribbtn_options_refEllipsoids.Text = "Ref. Ellipsoids"
        '
        'ribtab_process
        '
        Me.ribtab_process.Panels.Add(Me.ribpanel_adjust)
        Me.ribtab_process.Panels.Add(Me.ribpanel_neqs)
        Me.ribtab_process.Panels.Add(Me.ribpanel_calculations)
        Me.ribtab_process.Text = "Process"
        '
        'ribpanel_adjust
        '
        Me.ribpanel_adjust.ButtonMoreEnabled = False
        Me.ribpanel_adjust.ButtonMoreVisible = False
        Me.ribpanel_adjust.Items.Add(Me.ribbtn_adjust_begin)
        Me.ribpanel_adjust.Items.Add(Me.ribbtn_adjust_knownCoords)
        Me.ribpanel_adjust.Items.Add(Me.ribbtn_adjust_partialInner)
        Me.ribpanel_adjust.Items.Add(Me.ribbtn_adjust_inner)
        Me.ribpanel_adjust.Text = "Network Adjustment"
        '
        'ribbtn_adjust_begin
        '
        Me.ribbtn_adjust_begin.Image = CType(resources.GetObject("ribbtn_adjust_begin.Image"), System.Drawing.Image)
        Me.ribbtn_adjust_begin.SmallImage = CType(resources.GetObject("ribbtn_adjust_begin.SmallImage"), System.Drawing.Image)
        Me.ribbtn_adjust_begin.Text = "Begin Adjustment"
        '
        'ribbtn_adjust_knownCoords
        '
        Me.ribbtn_adjust_knownCoords.CheckedGroup = "1"
        Me.ribbtn_adjust_knownCoords.CheckOnClick = True
        Me.ribbtn_adjust_knownCoords.Image = CType(resources.GetObject("ribbtn_adjust_knownCoords.Image"), System.Drawing.Image)
        Me.ribbtn_adjust_knownCoords.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_adjust_knownCoords.SmallImage = CType(resources.GetObject("ribbtn_adjust_knownCoords.SmallImage"), System.Drawing.Image)
        Me.ribbtn_adjust_knownCoords.Text = "Known Coord Constraints"
        '
        'ribbtn_adjust_partialInner
        '
        Me.ribbtn_adjust_partialInner.CheckedGroup = "1"
        Me.ribbtn_adjust_partialInner.CheckOnClick = True
        Me.ribbtn_adjust_partialInner.Image = CType(resources.GetObject("ribbtn_adjust_partialInner.Image"), System.Drawing.Image)
        Me.ribbtn_adjust_partialInner.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_adjust_partialInner.SmallImage = CType(resources.GetObject("ribbtn_adjust_partialInner.SmallImage"), System.Drawing.Image)
        Me.ribbtn_adjust_partialInner.Text = "Partial Inner Constraints"
        '
        'ribbtn_adjust_inner
        '
        Me.ribbtn_adjust_inner.CheckedGroup = "1"
        Me.ribbtn_adjust_inner.CheckOnClick = True
        Me.ribbtn_adjust_inner.Image = CType(resources.GetObject("ribbtn_adjust_inner.Image"), System.Drawing.Image)
        Me.ribbtn_adjust_inner.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_adjust_inner.SmallImage = CType(resources.GetObject("ribbtn_adjust_inner.SmallImage"), System.Drawing.Image)
        Me.ribbtn_adjust_inner.Text = "Inner Constraints"
        '
        'ribpanel_neqs
        '
        Me.ribpanel_neqs.ButtonMoreEnabled = False
        Me.ribpanel_neqs.ButtonMoreVisible = False
        Me.ribpanel_neqs.Items.Add(Me.ribbtn_neqs_exportTxt)
        Me.ribpanel_neqs.Items.Add(Me.ribbtn_neqs_exportXls)
        Me.ribpanel_neqs.Text = "Export NEQs"
        '
        'ribbtn_neqs_exportTxt
        '
        Me.ribbtn_neqs_exportTxt.Image = CType(resources.GetObject("ribbtn_neqs_exportTxt.Image"), System.Drawing.Image)
        Me.ribbtn_neqs_exportTxt.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_neqs_exportTxt.SmallImage = CType(resources.GetObject("ribbtn_neqs_exportTxt.SmallImage"), System.Drawing.Image)
        Me.ribbtn_neqs_exportTxt.Text = "Export Text"
        '
        'ribbtn_neqs_exportXls
        '
        Me.ribbtn_neqs_exportXls.Image = CType(resources.GetObject("ribbtn_neqs_exportXls.Image"), System.Drawing.Image)
        Me.ribbtn_neqs_exportXls.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_neqs_exportXls.SmallImage = CType(resources.GetObject("ribbtn_neqs_exportXls.SmallImage"), System.Drawing.Image)
        Me.ribbtn_neqs_exportXls.Text = "Export Excel"
        '
        'ribpanel_calculations
        '
        Me.ribpanel_calculations.ButtonMoreEnabled = False
        Me.ribpanel_calculations.ButtonMoreVisible = False
        Me.ribpanel_calculations.Items.Add(Me.ribbtn_calculations_approx)
        Me.ribpanel_calculations.Items.Add(Me.ribbtn_calculations_geoid)
        Me.ribpanel_calculations.Items.Add(Me.ribbtn_calculations_vce)
        Me.ribpanel_calculations.Text = "Estimations & Calculations"
        '
        'ribbtn_calculations_approx
        '
        Me.ribbtn_calculations_approx.Image = CType(resources.GetObject("ribbtn_calculations_approx.Image"), System.Drawing.Image)
        Me.ribbtn_calculations_approx.SmallImage = CType(resources.GetObject("ribbtn_calculations_approx.SmallImage"), System.Drawing.Image)
        Me.ribbtn_calculations_approx.Text = "Approximate Coordinates"
        '
        'ribbtn_calculations_geoid
        '
        Me.ribbtn_calculations_geoid.Image = CType(resources.GetObject("ribbtn_calculations_geoid.Image"), System.Drawing.Image)
        Me.ribbtn_calculations_geoid.SmallImage = CType(resources.GetObject("ribbtn_calculations_geoid.SmallImage"), System.Drawing.Image)
        Me.ribbtn_calculations_geoid.Text = "Geoid Hgt Interpolation"
        '
        'ribbtn_calculations_vce
        '
        Me.ribbtn_calculations_vce.Image = CType(resources.GetObject("ribbtn_calculations_vce.Image"), System.Drawing.Image)
        Me.ribbtn_calculations_vce.SmallImage = CType(resources.GetObject("ribbtn_calculations_vce.SmallImage"), System.Drawing.Image)
        Me.ribbtn_calculations_vce.Text = "Variance C Estimation"
        '
        'ribtab_view
        '
        Me.ribtab_view.Panels.Add(Me.ribpanel_netView)
        Me.ribtab_view.Panels.Add(Me.ribpanel_window)
        Me.ribtab_view.Text = "View"
        '
        'ribpanel_netView
        '
        Me.ribpanel_netView.ButtonMoreEnabled = False
        Me.ribpanel_netView.ButtonMoreVisible = False
        Me.ribpanel_netView.Items.Add(Me.ribbtn_netView_appearance)
        Me.ribpanel_netView.Text = "Network View"
        '
        'ribbtn_netView_appearance
        '
        Me.ribbtn_netView_appearance.Image = CType(resources.GetObject("ribbtn_netView_appearance.Image"), System.Drawing.Image)
        Me.ribbtn_netView_appearance.SmallImage = CType(resources.GetObject("ribbtn_netView_appearance.SmallImage"), System.Drawing.Image)
        Me.ribbtn_netView_appearance.Text = "Customize Appearance"
        '
        'ribpanel_window
        '
        Me.ribpanel_window.ButtonMoreEnabled = False
        Me.ribpanel_window.ButtonMoreVisible = False
        Me.ribpanel_window.Items.Add(Me.ribbtn_windows_switch)
        Me.ribpanel_window.Items.Add(Me.ribbtn_windows_cascade)
        Me.ribpanel_window.Items.Add(Me.ribbtn_windows_horizontal)
        Me.ribpanel_window.Items.Add(Me.ribbtn_windows_vertical)
        Me.ribpanel_window.Text = "Windows"
        '
        'ribbtn_windows_switch
        '
        Me.ribbtn_windows_switch.Image = CType(resources.GetObject("ribbtn_windows_switch.Image"), System.Drawing.Image)
        Me.ribbtn_windows_switch.SmallImage = CType(resources.GetObject("ribbtn_windows_switch.SmallImage"), System.Drawing.Image)
        Me.ribbtn_windows_switch.Style = System.Windows.Forms.RibbonButtonStyle.DropDown
        Me.ribbtn_windows_switch.Text = "Switch Windows"
        '
        'ribbtn_windows_cascade
        '
        Me.ribbtn_windows_cascade.Image = CType(resources.GetObject("ribbtn_windows_cascade.Image"), System.Drawing.Image)
        Me.ribbtn_windows_cascade.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_windows_cascade.SmallImage = CType(resources.GetObject("ribbtn_windows_cascade.SmallImage"), System.Drawing.Image)
        Me.ribbtn_windows_cascade.Text = "Cascade"
        '
        'ribbtn_windows_horizontal
        '
        Me.ribbtn_windows_horizontal.Image = CType(resources.GetObject("ribbtn_windows_horizontal.Image"), System.Drawing.Image)
        Me.ribbtn_windows_horizontal.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_windows_horizontal.SmallImage = CType(resources.GetObject("ribbtn_windows_horizontal.SmallImage"), System.Drawing.Image)
        Me.ribbtn_windows_horizontal.Text = "Horizontal"
        '
        'ribbtn_windows_vertical
        '
        Me.ribbtn_windows_vertical.Image = CType(resources.GetObject("ribbtn_windows_vertical.Image"), System.Drawing.Image)
        Me.ribbtn_windows_vertical.MaxSizeMode = System.Windows.Forms.RibbonElementSizeMode.Compact
        Me.ribbtn_windows_vertical.SmallImage = CType(resources.GetObject("ribbtn_windows_vertical.SmallImage"), System.Drawing.Image)
        Me.ribbtn_windows_vertical.Text = "Vertical"
        Me.ribbtn_windows_vertical.TextAlignment = System.Windows.Forms.RibbonItem.RibbonItemTextAlignment.Center
        '
        'RibbonOrbRecentItem1
        '
        Me.RibbonOrbRecentItem1.Image = CType(resources.GetObject("RibbonOrbRecentItem1.Image"), System.Drawing.Image)
        Me.RibbonOrbRecentItem1.SmallImage = CType(resources.GetObject("RibbonOrbRecentItem1.SmallImage"), System.Drawing.Image)
        Me.RibbonOrbRecentItem1.Text = "RibbonOrbRecentItem1"
        '
        'MainFormV2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1528, 673)
        Me.Controls.Add(Me.rib_main)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "MainFormV2"
        Me.Text = "Netist"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rib_main As System.Windows.Forms.Ribbon
    Friend WithEvents ribtab_network As System.Windows.Forms.RibbonTab
    Friend WithEvents ribpanel_project As System.Windows.Forms.RibbonPanel
    Friend WithEvents ribbtn_project_new As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_project_load As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_project_save As System.Windows.Forms.RibbonButton
    Friend WithEvents ribpanel_fieldData As System.Windows.Forms.RibbonPanel
    Friend WithEvents ribbtn_fData_edit As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_fData_importTxt As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_fData_importXls As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_fData_xlsTemplate As System.Windows.Forms.RibbonButton
    Friend WithEvents ribpanel_options As System.Windows.Forms.RibbonPanel
    Friend WithEvents ribbtn_options_edit As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_options_mapProjections As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_options_refEllipsoids As System.Windows.Forms.RibbonButton
    Friend WithEvents ribtab_process As System.Windows.Forms.RibbonTab
    Friend WithEvents ribtab_view As System.Windows.Forms.RibbonTab
    Friend WithEvents ribpanel_navigate As System.Windows.Forms.RibbonPanel
    Friend WithEvents ribbtn_navig_mouse As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_navig_extends As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_navig_pan As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_navig_zoomIn As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_navig_zoomOut As System.Windows.Forms.RibbonButton
    Friend WithEvents ribsep_fData1 As System.Windows.Forms.RibbonSeparator
    Friend WithEvents orbbtn_new As System.Windows.Forms.RibbonOrbMenuItem
    Friend WithEvents orbbtn_load As System.Windows.Forms.RibbonOrbMenuItem
    Friend WithEvents orbbtn_save As System.Windows.Forms.RibbonOrbMenuItem
    Friend WithEvents orbbtn_saveAs As System.Windows.Forms.RibbonOrbMenuItem
    Friend WithEvents RibbonSeparator2 As System.Windows.Forms.RibbonSeparator
    Friend WithEvents orbbtn_info As System.Windows.Forms.RibbonOrbMenuItem
    Friend WithEvents orbbtn_close As System.Windows.Forms.RibbonOrbMenuItem
    Friend WithEvents orbbtn_exit As System.Windows.Forms.RibbonOrbMenuItem
    Friend WithEvents RibbonSeparator3 As System.Windows.Forms.RibbonSeparator
    Friend WithEvents RibbonOrbRecentItem1 As System.Windows.Forms.RibbonOrbRecentItem
    Friend WithEvents ribpanel_window As System.Windows.Forms.RibbonPanel
    Friend WithEvents ribbtn_windows_switch As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_windows_cascade As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_windows_horizontal As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_windows_vertical As System.Windows.Forms.RibbonButton
    Friend WithEvents ribpanel_netView As System.Windows.Forms.RibbonPanel
    Friend WithEvents ribbtn_netView_appearance As System.Windows.Forms.RibbonButton
    Friend WithEvents ribpanel_adjust As System.Windows.Forms.RibbonPanel
    Friend WithEvents ribpanel_neqs As System.Windows.Forms.RibbonPanel
    Friend WithEvents ribbtn_adjust_begin As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_adjust_knownCoords As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_adjust_inner As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_adjust_partialInner As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_neqs_exportTxt As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_neqs_exportXls As System.Windows.Forms.RibbonButton
    Friend WithEvents ribpanel_calculations As System.Windows.Forms.RibbonPanel
    Friend WithEvents ribbtn_calculations_approx As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_calculations_geoid As System.Windows.Forms.RibbonButton
    Friend WithEvents ribbtn_calculations_vce As System.Windows.Forms.RibbonButton
End Class
