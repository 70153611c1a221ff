<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsForm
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
        Me.rb_coordsGeodetic = New System.Windows.Forms.RadioButton()
        Me.gb_usedCoords = New System.Windows.Forms.GroupBox()
        Me.rb_coordsProjected = New System.Windows.Forms.RadioButton()
        Me.cmb_usedEllipsoid = New System.Windows.Forms.ComboBox()
        Me.tbc_options = New System.Windows.Forms.TabControl()
        Me.tbp_general = New System.Windows.Forms.TabPage()
        Me.gb_heightMode = New System.Windows.Forms.GroupBox()
        Me.rb_heightOrtho = New System.Windows.Forms.RadioButton()
        Me.rb_heightEllips = New System.Windows.Forms.RadioButton()
        Me.gb_geoid = New System.Windows.Forms.GroupBox()
        Me.txtbox_DefaultGAcc = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmb_geoidModel = New System.Windows.Forms.ComboBox()
        Me.txtbox_geoidFilePath = New System.Windows.Forms.TextBox()
        Me.btn_browseGeoidGrid = New System.Windows.Forms.Button()
        Me.gb_coordSystem = New System.Windows.Forms.GroupBox()
        Me.cmb_usedProjection = New System.Windows.Forms.ComboBox()
        Me.lbl_projection = New System.Windows.Forms.Label()
        Me.lbl_ellipsoid = New System.Windows.Forms.Label()
        Me.tbp_dataWeighting = New System.Windows.Forms.TabPage()
        Me.gb_levWeightType = New System.Windows.Forms.GroupBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rb_levTypeLength = New System.Windows.Forms.RadioButton()
        Me.txtbox_levInstrAcc = New System.Windows.Forms.TextBox()
        Me.rb_levTypeStd = New System.Windows.Forms.RadioButton()
        Me.gb_apprioriVars = New System.Windows.Forms.GroupBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtbox_varGpsBase = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtbox_varDistances = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtbox_varZenAngles = New System.Windows.Forms.TextBox()
        Me.txtbox_varDirections = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtbox_varHorizAngles = New System.Windows.Forms.TextBox()
        Me.txtbox_varGpsLev = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtbox_varAzimuths = New System.Windows.Forms.TextBox()
        Me.txtbox_varSpiritLev = New System.Windows.Forms.TextBox()
        Me.txtbox_varTrigLev = New System.Windows.Forms.TextBox()
        Me.tbp_adjustment = New System.Windows.Forms.TabPage()
        Me.gb_MultiplyApost = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.chb_useApostVariance = New System.Windows.Forms.CheckBox()
        Me.cmb_ellipseAlpha = New System.Windows.Forms.ComboBox()
        Me.gb_adjProcess = New System.Windows.Forms.GroupBox()
        Me.txtbox_iterConverge = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.numTxt_maxIter = New System.Windows.Forms.NumericUpDown()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmb_Ftest = New System.Windows.Forms.ComboBox()
        Me.cmb_Ttest = New System.Windows.Forms.ComboBox()
        Me.tbp_otherParameters = New System.Windows.Forms.TabPage()
        Me.gb_other_horizontalOnly = New System.Windows.Forms.GroupBox()
        Me.txtbox_avgScaleFactor = New System.Windows.Forms.TextBox()
        Me.lbl_other_avgScaleFactor = New System.Windows.Forms.Label()
        Me.gb_other_geodeticOnly = New System.Windows.Forms.GroupBox()
        Me.cb_adjSolveGpsPars = New System.Windows.Forms.CheckBox()
        Me.gb_other_verticalOnly = New System.Windows.Forms.GroupBox()
        Me.lbl_adjGpsLevModel = New System.Windows.Forms.Label()
        Me.cmb_adjGpsLevModel = New System.Windows.Forms.ComboBox()
        Me.btn_ok = New System.Windows.Forms.Button()
        Me.btn_cancel = New System.Windows.Forms.Button()
        Me.gb_usedCoords.SuspendLayout()
        Me.tbc_options.SuspendLayout()
        Me.tbp_general.SuspendLayout()
        Me.gb_heightMode.SuspendLayout()
        Me.gb_geoid.SuspendLayout()
        Me.gb_coordSystem.SuspendLayout()
        Me.tbp_dataWeighting.SuspendLayout()
        Me.gb_levWeightType.SuspendLayout()
        Me.gb_apprioriVars.SuspendLayout()
        Me.tbp_adjustment.SuspendLayout()
        Me.gb_MultiplyApost.SuspendLayout()
        Me.gb_adjProcess.SuspendLayout()
        CType(Me.numTxt_maxIter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.tbp_otherParameters.SuspendLayout()
        Me.gb_other_horizontalOnly.SuspendLayout()
        Me.gb_other_geodeticOnly.SuspendLayout()
        Me.gb_other_verticalOnly.SuspendLayout()
        Me.SuspendLayout()
        '
        'rb_coordsGeodetic
        '
        Me.rb_coordsGeodetic.AutoSize = True
        Me.rb_coordsGeodetic.Location = New System.Drawing.Point(8, 23)
        Me.rb_coordsGeodetic.Name = "rb_coordsGeodetic"
        Me.rb_coordsGeodetic.Size = New System.Drawing.Size(202, 20)
        Me.rb_coordsGeodetic.TabIndex = 0
        Me.rb_coordsGeodetic.TabStop = True
        Me.rb_coordsGeodetic.Text = "Geodetic (Latitude/Longitude)"
        Me.rb_coordsGeodetic.UseVisualStyleBackColor = True
        '
        'gb_usedCoords
        '
        Me.gb_usedCoords.Controls.Add(Me.rb_coordsGeodetic)
        Me.gb_usedCoords.Controls.Add(Me.rb_coordsProjected)
        Me.gb_usedCoords.Location = New System.Drawing.Point(6, 6)
        Me.gb_usedCoords.Name = "gb_usedCoords"
        Me.gb_usedCoords.Size = New System.Drawing.Size(225, 85)
        Me.gb_usedCoords.TabIndex = 1
        Me.gb_usedCoords.TabStop = False
        Me.gb_usedCoords.Text = "Horizontal Coord Type"
        '
        'rb_coordsProjected
        '
        Me.rb_coordsProjected.AutoSize = True
        Me.rb_coordsProjected.Location = New System.Drawing.Point(8, 50)
        Me.rb_coordsProjected.Name = "rb_coordsProjected"
        Me.rb_coordsProjected.Size = New System.Drawing.Size(194, 20)
        Me.rb_coordsProjected.TabIndex = 1
        Me.rb_coordsProjected.TabStop = True
        Me.rb_coordsProjected.Text = "Projected (Easting/Northing)"
        Me.rb_coordsProjected.UseVisualStyleBackColor = True
        '
        'cmb_usedEllipsoid
        '
        Me.cmb_usedEllipsoid.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_usedEllipsoid.FormattingEnabled = True
        Me.cmb_usedEllipsoid.Location = New System.Drawing.Point(151, 20)
        Me.cmb_usedEllipsoid.Name = "cmb_usedEllipsoid"
        Me.cmb_usedEllipsoid.Size = New System.Drawing.Size(146, 24)
        Me.cmb_usedEllipsoid.TabIndex = 0
        '
        'tbc_options
        '
        Me.tbc_options.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbc_options.Controls.Add(Me.tbp_general)
        Me.tbc_options.Controls.Add(Me.tbp_dataWeighting)
        Me.tbc_options.Controls.Add(Me.tbp_adjustment)
        Me.tbc_options.Controls.Add(Me.tbp_otherParameters)
        Me.tbc_options.Location = New System.Drawing.Point(14, 13)
        Me.tbc_options.Multiline = True
        Me.tbc_options.Name = "tbc_options"
        Me.tbc_options.SelectedIndex = 0
        Me.tbc_options.Size = New System.Drawing.Size(438, 340)
        Me.tbc_options.TabIndex = 4
        '
        'tbp_general
        '
        Me.tbp_general.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tbp_general.Controls.Add(Me.gb_heightMode)
        Me.tbp_general.Controls.Add(Me.gb_geoid)
        Me.tbp_general.Controls.Add(Me.gb_coordSystem)
        Me.tbp_general.Controls.Add(Me.gb_usedCoords)
        Me.tbp_general.Location = New System.Drawing.Point(4, 25)
        Me.tbp_general.Name = "tbp_general"
        Me.tbp_general.Padding = New System.Windows.Forms.Padding(3)
        Me.tbp_general.Size = New System.Drawing.Size(430, 311)
        Me.tbp_general.TabIndex = 0
        Me.tbp_general.Text = "General"
        '
        'gb_heightMode
        '
        Me.gb_heightMode.Controls.Add(Me.rb_heightOrtho)
        Me.gb_heightMode.Controls.Add(Me.rb_heightEllips)
        Me.gb_heightMode.Location = New System.Drawing.Point(237, 6)
        Me.gb_heightMode.Name = "gb_heightMode"
        Me.gb_heightMode.Size = New System.Drawing.Size(187, 86)
        Me.gb_heightMode.TabIndex = 2
        Me.gb_heightMode.TabStop = False
        Me.gb_heightMode.Text = "Vertical Coord Type"
        '
        'rb_heightOrtho
        '
        Me.rb_heightOrtho.AutoSize = True
        Me.rb_heightOrtho.Location = New System.Drawing.Point(8, 23)
        Me.rb_heightOrtho.Name = "rb_heightOrtho"
        Me.rb_heightOrtho.Size = New System.Drawing.Size(136, 20)
        Me.rb_heightOrtho.TabIndex = 0
        Me.rb_heightOrtho.TabStop = True
        Me.rb_heightOrtho.Text = "Orthometric Height"
        Me.rb_heightOrtho.UseVisualStyleBackColor = True
        '
        'rb_heightEllips
        '
        Me.rb_heightEllips.AutoSize = True
        Me.rb_heightEllips.Location = New System.Drawing.Point(8, 50)
        Me.rb_heightEllips.Name = "rb_heightEllips"
        Me.rb_heightEllips.Size = New System.Drawing.Size(131, 20)
        Me.rb_heightEllips.TabIndex = 1
        Me.rb_heightEllips.TabStop = True
        Me.rb_heightEllips.Text = "Ellipsoidal Height"
        Me.rb_heightEllips.UseVisualStyleBackColor = True
        '
        'gb_geoid
        '
        Me.gb_geoid.Controls.Add(Me.txtbox_DefaultGAcc)
        Me.gb_geoid.Controls.Add(Me.Label3)
        Me.gb_geoid.Controls.Add(Me.Label2)
        Me.gb_geoid.Controls.Add(Me.Label14)
        Me.gb_geoid.Controls.Add(Me.Label13)
        Me.gb_geoid.Controls.Add(Me.cmb_geoidModel)
        Me.gb_geoid.Controls.Add(Me.txtbox_geoidFilePath)
        Me.gb_geoid.Controls.Add(Me.btn_browseGeoidGrid)
        Me.gb_geoid.Location = New System.Drawing.Point(6, 189)
        Me.gb_geoid.Name = "gb_geoid"
        Me.gb_geoid.Size = New System.Drawing.Size(418, 118)
        Me.gb_geoid.TabIndex = 26
        Me.gb_geoid.TabStop = False
        Me.gb_geoid.Text = "Geoid Model"
        '
        'txtbox_DefaultGAcc
        '
        Me.txtbox_DefaultGAcc.Location = New System.Drawing.Point(201, 82)
        Me.txtbox_DefaultGAcc.Name = "txtbox_DefaultGAcc"
        Me.txtbox_DefaultGAcc.Size = New System.Drawing.Size(79, 22)
        Me.txtbox_DefaultGAcc.TabIndex = 31
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(286, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(19, 16)
        Me.Label3.TabIndex = 30
        Me.Label3.Text = "m"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 85)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(191, 16)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Default Geoid Height Accuracy"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(8, 26)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(46, 16)
        Me.Label14.TabIndex = 27
        Me.Label14.Text = "Model"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(8, 56)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 16)
        Me.Label13.TabIndex = 26
        Me.Label13.Text = "File Path"
        '
        'cmb_geoidModel
        '
        Me.cmb_geoidModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_geoidModel.FormattingEnabled = True
        Me.cmb_geoidModel.Location = New System.Drawing.Point(67, 21)
        Me.cmb_geoidModel.Name = "cmb_geoidModel"
        Me.cmb_geoidModel.Size = New System.Drawing.Size(347, 24)
        Me.cmb_geoidModel.TabIndex = 4
        '
        'txtbox_geoidFilePath
        '
        Me.txtbox_geoidFilePath.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtbox_geoidFilePath.Location = New System.Drawing.Point(67, 53)
        Me.txtbox_geoidFilePath.Name = "txtbox_geoidFilePath"
        Me.txtbox_geoidFilePath.ReadOnly = True
        Me.txtbox_geoidFilePath.Size = New System.Drawing.Size(280, 22)
        Me.txtbox_geoidFilePath.TabIndex = 25
        '
        'btn_browseGeoidGrid
        '
        Me.btn_browseGeoidGrid.Location = New System.Drawing.Point(347, 51)
        Me.btn_browseGeoidGrid.Name = "btn_browseGeoidGrid"
        Me.btn_browseGeoidGrid.Size = New System.Drawing.Size(67, 25)
        Me.btn_browseGeoidGrid.TabIndex = 24
        Me.btn_browseGeoidGrid.Text = "Browse"
        Me.btn_browseGeoidGrid.UseVisualStyleBackColor = True
        '
        'gb_coordSystem
        '
        Me.gb_coordSystem.Controls.Add(Me.cmb_usedProjection)
        Me.gb_coordSystem.Controls.Add(Me.lbl_projection)
        Me.gb_coordSystem.Controls.Add(Me.lbl_ellipsoid)
        Me.gb_coordSystem.Controls.Add(Me.cmb_usedEllipsoid)
        Me.gb_coordSystem.Location = New System.Drawing.Point(6, 98)
        Me.gb_coordSystem.Name = "gb_coordSystem"
        Me.gb_coordSystem.Size = New System.Drawing.Size(418, 86)
        Me.gb_coordSystem.TabIndex = 2
        Me.gb_coordSystem.TabStop = False
        Me.gb_coordSystem.Text = "Reference System Parameters"
        '
        'cmb_usedProjection
        '
        Me.cmb_usedProjection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_usedProjection.FormattingEnabled = True
        Me.cmb_usedProjection.Location = New System.Drawing.Point(151, 51)
        Me.cmb_usedProjection.Name = "cmb_usedProjection"
        Me.cmb_usedProjection.Size = New System.Drawing.Size(146, 24)
        Me.cmb_usedProjection.TabIndex = 3
        '
        'lbl_projection
        '
        Me.lbl_projection.AutoSize = True
        Me.lbl_projection.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbl_projection.Location = New System.Drawing.Point(7, 54)
        Me.lbl_projection.Name = "lbl_projection"
        Me.lbl_projection.Size = New System.Drawing.Size(98, 16)
        Me.lbl_projection.TabIndex = 2
        Me.lbl_projection.Text = "Map Projection"
        '
        'lbl_ellipsoid
        '
        Me.lbl_ellipsoid.AutoSize = True
        Me.lbl_ellipsoid.Location = New System.Drawing.Point(7, 23)
        Me.lbl_ellipsoid.Name = "lbl_ellipsoid"
        Me.lbl_ellipsoid.Size = New System.Drawing.Size(126, 16)
        Me.lbl_ellipsoid.TabIndex = 1
        Me.lbl_ellipsoid.Text = "Reference Ellipsoid"
        '
        'tbp_dataWeighting
        '
        Me.tbp_dataWeighting.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tbp_dataWeighting.Controls.Add(Me.gb_levWeightType)
        Me.tbp_dataWeighting.Controls.Add(Me.gb_apprioriVars)
        Me.tbp_dataWeighting.Location = New System.Drawing.Point(4, 25)
        Me.tbp_dataWeighting.Name = "tbp_dataWeighting"
        Me.tbp_dataWeighting.Padding = New System.Windows.Forms.Padding(3)
        Me.tbp_dataWeighting.Size = New System.Drawing.Size(430, 311)
        Me.tbp_dataWeighting.TabIndex = 4
        Me.tbp_dataWeighting.Text = "Data Weighting"
        '
        'gb_levWeightType
        '
        Me.gb_levWeightType.Controls.Add(Me.Label24)
        Me.gb_levWeightType.Controls.Add(Me.Label1)
        Me.gb_levWeightType.Controls.Add(Me.rb_levTypeLength)
        Me.gb_levWeightType.Controls.Add(Me.txtbox_levInstrAcc)
        Me.gb_levWeightType.Controls.Add(Me.rb_levTypeStd)
        Me.gb_levWeightType.Location = New System.Drawing.Point(12, 195)
        Me.gb_levWeightType.Name = "gb_levWeightType"
        Me.gb_levWeightType.Size = New System.Drawing.Size(412, 82)
        Me.gb_levWeightType.TabIndex = 28
        Me.gb_levWeightType.TabStop = False
        Me.gb_levWeightType.Text = "Spirit Levelling Observations"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(244, 12)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(127, 16)
        Me.Label24.TabIndex = 8
        Me.Label24.Text = "Instrument Accuracy"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(329, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 16)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "m/sqrt(km)"
        '
        'rb_levTypeLength
        '
        Me.rb_levTypeLength.AutoSize = True
        Me.rb_levTypeLength.Location = New System.Drawing.Point(10, 21)
        Me.rb_levTypeLength.Name = "rb_levTypeLength"
        Me.rb_levTypeLength.Size = New System.Drawing.Size(151, 20)
        Me.rb_levTypeLength.TabIndex = 0
        Me.rb_levTypeLength.TabStop = True
        Me.rb_levTypeLength.Text = "Baseline Length (km)"
        Me.rb_levTypeLength.UseVisualStyleBackColor = True
        '
        'txtbox_levInstrAcc
        '
        Me.txtbox_levInstrAcc.Location = New System.Drawing.Point(247, 31)
        Me.txtbox_levInstrAcc.Name = "txtbox_levInstrAcc"
        Me.txtbox_levInstrAcc.Size = New System.Drawing.Size(79, 22)
        Me.txtbox_levInstrAcc.TabIndex = 5
        '
        'rb_levTypeStd
        '
        Me.rb_levTypeStd.AutoSize = True
        Me.rb_levTypeStd.Location = New System.Drawing.Point(10, 47)
        Me.rb_levTypeStd.Name = "rb_levTypeStd"
        Me.rb_levTypeStd.Size = New System.Drawing.Size(165, 20)
        Me.rb_levTypeStd.TabIndex = 1
        Me.rb_levTypeStd.TabStop = True
        Me.rb_levTypeStd.Text = "Sd Per Observation (m)"
        Me.rb_levTypeStd.UseVisualStyleBackColor = True
        '
        'gb_apprioriVars
        '
        Me.gb_apprioriVars.Controls.Add(Me.Label15)
        Me.gb_apprioriVars.Controls.Add(Me.Label16)
        Me.gb_apprioriVars.Controls.Add(Me.txtbox_varGpsBase)
        Me.gb_apprioriVars.Controls.Add(Me.Label17)
        Me.gb_apprioriVars.Controls.Add(Me.txtbox_varDistances)
        Me.gb_apprioriVars.Controls.Add(Me.Label21)
        Me.gb_apprioriVars.Controls.Add(Me.txtbox_varZenAngles)
        Me.gb_apprioriVars.Controls.Add(Me.txtbox_varDirections)
        Me.gb_apprioriVars.Controls.Add(Me.Label18)
        Me.gb_apprioriVars.Controls.Add(Me.txtbox_varHorizAngles)
        Me.gb_apprioriVars.Controls.Add(Me.txtbox_varGpsLev)
        Me.gb_apprioriVars.Controls.Add(Me.Label22)
        Me.gb_apprioriVars.Controls.Add(Me.Label19)
        Me.gb_apprioriVars.Controls.Add(Me.Label23)
        Me.gb_apprioriVars.Controls.Add(Me.Label20)
        Me.gb_apprioriVars.Controls.Add(Me.txtbox_varAzimuths)
        Me.gb_apprioriVars.Controls.Add(Me.txtbox_varSpiritLev)
        Me.gb_apprioriVars.Controls.Add(Me.txtbox_varTrigLev)
        Me.gb_apprioriVars.Location = New System.Drawing.Point(12, 6)
        Me.gb_apprioriVars.Name = "gb_apprioriVars"
        Me.gb_apprioriVars.Size = New System.Drawing.Size(412, 183)
        Me.gb_apprioriVars.TabIndex = 23
        Me.gb_apprioriVars.TabStop = False
        Me.gb_apprioriVars.Text = "Apriori Variances"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label15.Location = New System.Drawing.Point(7, 68)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(68, 16)
        Me.Label15.TabIndex = 7
        Me.Label15.Text = "Distances"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label16.Location = New System.Drawing.Point(248, 68)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(109, 16)
        Me.Label16.TabIndex = 19
        Me.Label16.Text = "GNSS Baselines"
        '
        'txtbox_varGpsBase
        '
        Me.txtbox_varGpsBase.Location = New System.Drawing.Point(251, 87)
        Me.txtbox_varGpsBase.Name = "txtbox_varGpsBase"
        Me.txtbox_varGpsBase.Size = New System.Drawing.Size(80, 22)
        Me.txtbox_varGpsBase.TabIndex = 5
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label17.Location = New System.Drawing.Point(128, 68)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(89, 16)
        Me.Label17.TabIndex = 8
        Me.Label17.Text = "Zenith Angles"
        '
        'txtbox_varDistances
        '
        Me.txtbox_varDistances.Location = New System.Drawing.Point(10, 87)
        Me.txtbox_varDistances.Name = "txtbox_varDistances"
        Me.txtbox_varDistances.Size = New System.Drawing.Size(80, 22)
        Me.txtbox_varDistances.TabIndex = 4
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(7, 24)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(68, 16)
        Me.Label21.TabIndex = 6
        Me.Label21.Text = "Directions"
        '
        'txtbox_varZenAngles
        '
        Me.txtbox_varZenAngles.Location = New System.Drawing.Point(131, 87)
        Me.txtbox_varZenAngles.Name = "txtbox_varZenAngles"
        Me.txtbox_varZenAngles.Size = New System.Drawing.Size(80, 22)
        Me.txtbox_varZenAngles.TabIndex = 3
        '
        'txtbox_varDirections
        '
        Me.txtbox_varDirections.Location = New System.Drawing.Point(10, 43)
        Me.txtbox_varDirections.Name = "txtbox_varDirections"
        Me.txtbox_varDirections.Size = New System.Drawing.Size(80, 22)
        Me.txtbox_varDirections.TabIndex = 0
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label18.Location = New System.Drawing.Point(7, 117)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(95, 16)
        Me.Label18.TabIndex = 12
        Me.Label18.Text = "Spirit Levelling" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'txtbox_varHorizAngles
        '
        Me.txtbox_varHorizAngles.Location = New System.Drawing.Point(131, 43)
        Me.txtbox_varHorizAngles.Name = "txtbox_varHorizAngles"
        Me.txtbox_varHorizAngles.Size = New System.Drawing.Size(80, 22)
        Me.txtbox_varHorizAngles.TabIndex = 1
        '
        'txtbox_varGpsLev
        '
        Me.txtbox_varGpsLev.Location = New System.Drawing.Point(251, 136)
        Me.txtbox_varGpsLev.Name = "txtbox_varGpsLev"
        Me.txtbox_varGpsLev.Size = New System.Drawing.Size(80, 22)
        Me.txtbox_varGpsLev.TabIndex = 8
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label22.Location = New System.Drawing.Point(128, 24)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(78, 16)
        Me.Label22.TabIndex = 9
        Me.Label22.Text = "Hor. Angles"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label19.Location = New System.Drawing.Point(128, 117)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(92, 16)
        Me.Label19.TabIndex = 11
        Me.Label19.Text = "Trig. Levelling"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label23.Location = New System.Drawing.Point(248, 24)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(61, 16)
        Me.Label23.TabIndex = 10
        Me.Label23.Text = "Azimuths"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label20.Location = New System.Drawing.Point(248, 117)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(103, 16)
        Me.Label20.TabIndex = 17
        Me.Label20.Text = "GNSS Levelling"
        '
        'txtbox_varAzimuths
        '
        Me.txtbox_varAzimuths.Location = New System.Drawing.Point(251, 43)
        Me.txtbox_varAzimuths.Name = "txtbox_varAzimuths"
        Me.txtbox_varAzimuths.Size = New System.Drawing.Size(80, 22)
        Me.txtbox_varAzimuths.TabIndex = 2
        '
        'txtbox_varSpiritLev
        '
        Me.txtbox_varSpiritLev.Location = New System.Drawing.Point(10, 136)
        Me.txtbox_varSpiritLev.Name = "txtbox_varSpiritLev"
        Me.txtbox_varSpiritLev.Size = New System.Drawing.Size(80, 22)
        Me.txtbox_varSpiritLev.TabIndex = 6
        '
        'txtbox_varTrigLev
        '
        Me.txtbox_varTrigLev.Location = New System.Drawing.Point(131, 136)
        Me.txtbox_varTrigLev.Name = "txtbox_varTrigLev"
        Me.txtbox_varTrigLev.Size = New System.Drawing.Size(80, 22)
        Me.txtbox_varTrigLev.TabIndex = 7
        '
        'tbp_adjustment
        '
        Me.tbp_adjustment.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tbp_adjustment.Controls.Add(Me.gb_MultiplyApost)
        Me.tbp_adjustment.Controls.Add(Me.gb_adjProcess)
        Me.tbp_adjustment.Controls.Add(Me.GroupBox2)
        Me.tbp_adjustment.Location = New System.Drawing.Point(4, 25)
        Me.tbp_adjustment.Name = "tbp_adjustment"
        Me.tbp_adjustment.Padding = New System.Windows.Forms.Padding(3)
        Me.tbp_adjustment.Size = New System.Drawing.Size(430, 311)
        Me.tbp_adjustment.TabIndex = 3
        Me.tbp_adjustment.Text = "Adjustment"
        '
        'gb_MultiplyApost
        '
        Me.gb_MultiplyApost.Controls.Add(Me.Label10)
        Me.gb_MultiplyApost.Controls.Add(Me.chb_useApostVariance)
        Me.gb_MultiplyApost.Controls.Add(Me.cmb_ellipseAlpha)
        Me.gb_MultiplyApost.Location = New System.Drawing.Point(6, 90)
        Me.gb_MultiplyApost.Name = "gb_MultiplyApost"
        Me.gb_MultiplyApost.Size = New System.Drawing.Size(418, 87)
        Me.gb_MultiplyApost.TabIndex = 20
        Me.gb_MultiplyApost.TabStop = False
        Me.gb_MultiplyApost.Text = "Reported statistics of adjustment results"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(9, 54)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(198, 16)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Error Ellipses Confidence lvl (%)"
        '
        'chb_useApostVariance
        '
        Me.chb_useApostVariance.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chb_useApostVariance.Location = New System.Drawing.Point(8, 21)
        Me.chb_useApostVariance.Name = "chb_useApostVariance"
        Me.chb_useApostVariance.Size = New System.Drawing.Size(390, 23)
        Me.chb_useApostVariance.TabIndex = 19
        Me.chb_useApostVariance.Text = "Multiply final CV matrices with a-posteriori variance factor"
        Me.chb_useApostVariance.UseVisualStyleBackColor = True
        '
        'cmb_ellipseAlpha
        '
        Me.cmb_ellipseAlpha.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_ellipseAlpha.FormattingEnabled = True
        Me.cmb_ellipseAlpha.Location = New System.Drawing.Point(302, 51)
        Me.cmb_ellipseAlpha.Name = "cmb_ellipseAlpha"
        Me.cmb_ellipseAlpha.Size = New System.Drawing.Size(96, 24)
        Me.cmb_ellipseAlpha.TabIndex = 14
        '
        'gb_adjProcess
        '
        Me.gb_adjProcess.Controls.Add(Me.txtbox_iterConverge)
        Me.gb_adjProcess.Controls.Add(Me.Label8)
        Me.gb_adjProcess.Controls.Add(Me.numTxt_maxIter)
        Me.gb_adjProcess.Controls.Add(Me.Label9)
        Me.gb_adjProcess.Location = New System.Drawing.Point(6, 3)
        Me.gb_adjProcess.Name = "gb_adjProcess"
        Me.gb_adjProcess.Size = New System.Drawing.Size(418, 80)
        Me.gb_adjProcess.TabIndex = 18
        Me.gb_adjProcess.TabStop = False
        Me.gb_adjProcess.Text = "Process"
        '
        'txtbox_iterConverge
        '
        Me.txtbox_iterConverge.Location = New System.Drawing.Point(302, 49)
        Me.txtbox_iterConverge.Name = "txtbox_iterConverge"
        Me.txtbox_iterConverge.Size = New System.Drawing.Size(96, 22)
        Me.txtbox_iterConverge.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 21)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(148, 16)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Maximum # Of Iterations"
        '
        'numTxt_maxIter
        '
        Me.numTxt_maxIter.Location = New System.Drawing.Point(302, 21)
        Me.numTxt_maxIter.Name = "numTxt_maxIter"
        Me.numTxt_maxIter.Size = New System.Drawing.Size(96, 22)
        Me.numTxt_maxIter.TabIndex = 15
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(9, 50)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(163, 16)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Convergence Criterion (m)"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.cmb_Ftest)
        Me.GroupBox2.Controls.Add(Me.cmb_Ttest)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 184)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(418, 83)
        Me.GroupBox2.TabIndex = 17
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Statistical Testing Parameters"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(9, 21)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(220, 16)
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "Global Test (F-Test) Significance lvl"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(9, 51)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(235, 16)
        Me.Label12.TabIndex = 9
        Me.Label12.Text = "Data Snooping (t-Test) Significance lvl"
        '
        'cmb_Ftest
        '
        Me.cmb_Ftest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Ftest.FormattingEnabled = True
        Me.cmb_Ftest.Location = New System.Drawing.Point(302, 18)
        Me.cmb_Ftest.Name = "cmb_Ftest"
        Me.cmb_Ftest.Size = New System.Drawing.Size(96, 24)
        Me.cmb_Ftest.TabIndex = 11
        '
        'cmb_Ttest
        '
        Me.cmb_Ttest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Ttest.FormattingEnabled = True
        Me.cmb_Ttest.Location = New System.Drawing.Point(302, 48)
        Me.cmb_Ttest.Name = "cmb_Ttest"
        Me.cmb_Ttest.Size = New System.Drawing.Size(96, 24)
        Me.cmb_Ttest.TabIndex = 12
        '
        'tbp_otherParameters
        '
        Me.tbp_otherParameters.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tbp_otherParameters.Controls.Add(Me.gb_other_horizontalOnly)
        Me.tbp_otherParameters.Controls.Add(Me.gb_other_geodeticOnly)
        Me.tbp_otherParameters.Controls.Add(Me.gb_other_verticalOnly)
        Me.tbp_otherParameters.Location = New System.Drawing.Point(4, 25)
        Me.tbp_otherParameters.Name = "tbp_otherParameters"
        Me.tbp_otherParameters.Padding = New System.Windows.Forms.Padding(3)
        Me.tbp_otherParameters.Size = New System.Drawing.Size(430, 311)
        Me.tbp_otherParameters.TabIndex = 5
        Me.tbp_otherParameters.Text = "Other Options"
        '
        'gb_other_horizontalOnly
        '
        Me.gb_other_horizontalOnly.Controls.Add(Me.txtbox_avgScaleFactor)
        Me.gb_other_horizontalOnly.Controls.Add(Me.lbl_other_avgScaleFactor)
        Me.gb_other_horizontalOnly.Location = New System.Drawing.Point(7, 84)
        Me.gb_other_horizontalOnly.Name = "gb_other_horizontalOnly"
        Me.gb_other_horizontalOnly.Size = New System.Drawing.Size(417, 71)
        Me.gb_other_horizontalOnly.TabIndex = 31
        Me.gb_other_horizontalOnly.TabStop = False
        Me.gb_other_horizontalOnly.Text = "For Horizontal Networks Only"
        '
        'txtbox_avgScaleFactor
        '
        Me.txtbox_avgScaleFactor.Location = New System.Drawing.Point(292, 30)
        Me.txtbox_avgScaleFactor.Name = "txtbox_avgScaleFactor"
        Me.txtbox_avgScaleFactor.Size = New System.Drawing.Size(99, 22)
        Me.txtbox_avgScaleFactor.TabIndex = 30
        '
        'lbl_other_avgScaleFactor
        '
        Me.lbl_other_avgScaleFactor.AutoSize = True
        Me.lbl_other_avgScaleFactor.Location = New System.Drawing.Point(6, 23)
        Me.lbl_other_avgScaleFactor.Name = "lbl_other_avgScaleFactor"
        Me.lbl_other_avgScaleFactor.Size = New System.Drawing.Size(140, 32)
        Me.lbl_other_avgScaleFactor.TabIndex = 29
        Me.lbl_other_avgScaleFactor.Text = "Apply Average " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Distance Scale Factor"
        '
        'gb_other_geodeticOnly
        '
        Me.gb_other_geodeticOnly.Controls.Add(Me.cb_adjSolveGpsPars)
        Me.gb_other_geodeticOnly.Location = New System.Drawing.Point(7, 161)
        Me.gb_other_geodeticOnly.Name = "gb_other_geodeticOnly"
        Me.gb_other_geodeticOnly.Size = New System.Drawing.Size(418, 85)
        Me.gb_other_geodeticOnly.TabIndex = 19
        Me.gb_other_geodeticOnly.TabStop = False
        Me.gb_other_geodeticOnly.Text = "For 3D Geodetic Networks Only"
        '
        'cb_adjSolveGpsPars
        '
        Me.cb_adjSolveGpsPars.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cb_adjSolveGpsPars.Location = New System.Drawing.Point(6, 21)
        Me.cb_adjSolveGpsPars.Name = "cb_adjSolveGpsPars"
        Me.cb_adjSolveGpsPars.Size = New System.Drawing.Size(385, 60)
        Me.cb_adjSolveGpsPars.TabIndex = 29
        Me.cb_adjSolveGpsPars.Text = "Solve for GNSS allignment parameters (3 rotations,1 scale parameter) in the local " &
    "datum"
        Me.cb_adjSolveGpsPars.UseVisualStyleBackColor = True
        '
        'gb_other_verticalOnly
        '
        Me.gb_other_verticalOnly.Controls.Add(Me.lbl_adjGpsLevModel)
        Me.gb_other_verticalOnly.Controls.Add(Me.cmb_adjGpsLevModel)
        Me.gb_other_verticalOnly.Location = New System.Drawing.Point(6, 6)
        Me.gb_other_verticalOnly.Name = "gb_other_verticalOnly"
        Me.gb_other_verticalOnly.Size = New System.Drawing.Size(418, 71)
        Me.gb_other_verticalOnly.TabIndex = 30
        Me.gb_other_verticalOnly.TabStop = False
        Me.gb_other_verticalOnly.Text = "For Vertical  Networks Only"
        '
        'lbl_adjGpsLevModel
        '
        Me.lbl_adjGpsLevModel.AutoSize = True
        Me.lbl_adjGpsLevModel.Location = New System.Drawing.Point(6, 23)
        Me.lbl_adjGpsLevModel.Name = "lbl_adjGpsLevModel"
        Me.lbl_adjGpsLevModel.Size = New System.Drawing.Size(114, 32)
        Me.lbl_adjGpsLevModel.TabIndex = 27
        Me.lbl_adjGpsLevModel.Text = "GNSS Levelling " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Parametric Model"
        '
        'cmb_adjGpsLevModel
        '
        Me.cmb_adjGpsLevModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_adjGpsLevModel.FormattingEnabled = True
        Me.cmb_adjGpsLevModel.Location = New System.Drawing.Point(222, 31)
        Me.cmb_adjGpsLevModel.Name = "cmb_adjGpsLevModel"
        Me.cmb_adjGpsLevModel.Size = New System.Drawing.Size(169, 24)
        Me.cmb_adjGpsLevModel.TabIndex = 28
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btn_ok.Location = New System.Drawing.Point(246, 359)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(99, 29)
        Me.btn_ok.TabIndex = 5
        Me.btn_ok.Text = "Ok"
        Me.btn_ok.UseVisualStyleBackColor = True
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btn_cancel.Location = New System.Drawing.Point(352, 359)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(99, 29)
        Me.btn_cancel.TabIndex = 6
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'OptionsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(459, 398)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.tbc_options)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptionsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Project Settings"
        Me.gb_usedCoords.ResumeLayout(False)
        Me.gb_usedCoords.PerformLayout()
        Me.tbc_options.ResumeLayout(False)
        Me.tbp_general.ResumeLayout(False)
        Me.gb_heightMode.ResumeLayout(False)
        Me.gb_heightMode.PerformLayout()
        Me.gb_geoid.ResumeLayout(False)
        Me.gb_geoid.PerformLayout()
        Me.gb_coordSystem.ResumeLayout(False)
        Me.gb_coordSystem.PerformLayout()
        Me.tbp_dataWeighting.ResumeLayout(False)
        Me.gb_levWeightType.ResumeLayout(False)
        Me.gb_levWeightType.PerformLayout()
        Me.gb_apprioriVars.ResumeLayout(False)
        Me.gb_apprioriVars.PerformLayout()
        Me.tbp_adjustment.ResumeLayout(False)
        Me.gb_MultiplyApost.ResumeLayout(False)
        Me.gb_MultiplyApost.PerformLayout()
        Me.gb_adjProcess.ResumeLayout(False)
        Me.gb_adjProcess.PerformLayout()
        CType(Me.numTxt_maxIter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.tbp_otherParameters.ResumeLayout(False)
        Me.gb_other_horizontalOnly.ResumeLayout(False)
        Me.gb_other_horizontalOnly.PerformLayout()
        Me.gb_other_geodeticOnly.ResumeLayout(False)
        Me.gb_other_verticalOnly.ResumeLayout(False)
        Me.gb_other_verticalOnly.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents gb_usedCoords As System.Windows.Forms.GroupBox
    Private WithEvents rb_coordsGeodetic As System.Windows.Forms.RadioButton
    Private WithEvents rb_coordsProjected As System.Windows.Forms.RadioButton
    Private WithEvents cmb_usedEllipsoid As System.Windows.Forms.ComboBox
    Friend WithEvents tbc_options As System.Windows.Forms.TabControl
    Friend WithEvents tbp_general As System.Windows.Forms.TabPage
    Friend WithEvents gb_coordSystem As System.Windows.Forms.GroupBox
    Private WithEvents cmb_usedProjection As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_projection As System.Windows.Forms.Label
    Friend WithEvents lbl_ellipsoid As System.Windows.Forms.Label
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents txtbox_geoidFilePath As System.Windows.Forms.TextBox
    Friend WithEvents btn_browseGeoidGrid As System.Windows.Forms.Button
    Friend WithEvents gb_geoid As System.Windows.Forms.GroupBox
    Friend WithEvents tbp_adjustment As System.Windows.Forms.TabPage
    Friend WithEvents cmb_ellipseAlpha As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmb_Ttest As System.Windows.Forms.ComboBox
    Friend WithEvents cmb_Ftest As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtbox_iterConverge As System.Windows.Forms.TextBox
    Friend WithEvents numTxt_maxIter As System.Windows.Forms.NumericUpDown
    Private WithEvents cmb_geoidModel As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents gb_heightMode As System.Windows.Forms.GroupBox
    Private WithEvents rb_heightOrtho As System.Windows.Forms.RadioButton
    Private WithEvents rb_heightEllips As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents gb_adjProcess As System.Windows.Forms.GroupBox
    Friend WithEvents tbp_dataWeighting As System.Windows.Forms.TabPage
    Friend WithEvents gb_apprioriVars As System.Windows.Forms.GroupBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtbox_varDistances As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtbox_varZenAngles As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_varGpsBase As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_varDirections As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtbox_varHorizAngles As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_varGpsLev As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtbox_varAzimuths As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_varSpiritLev As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_varTrigLev As System.Windows.Forms.TextBox
    Friend WithEvents gb_levWeightType As System.Windows.Forms.GroupBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rb_levTypeLength As System.Windows.Forms.RadioButton
    Friend WithEvents txtbox_levInstrAcc As System.Windows.Forms.TextBox
    Friend WithEvents rb_levTypeStd As System.Windows.Forms.RadioButton
    Friend WithEvents tbp_otherParameters As System.Windows.Forms.TabPage
    Friend WithEvents gb_other_geodeticOnly As System.Windows.Forms.GroupBox
    Friend WithEvents cb_adjSolveGpsPars As System.Windows.Forms.CheckBox
    Friend WithEvents gb_other_verticalOnly As System.Windows.Forms.GroupBox
    Friend WithEvents lbl_adjGpsLevModel As System.Windows.Forms.Label
    Friend WithEvents cmb_adjGpsLevModel As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtbox_DefaultGAcc As System.Windows.Forms.TextBox
    Friend WithEvents chb_useApostVariance As System.Windows.Forms.CheckBox
    Friend WithEvents gb_MultiplyApost As System.Windows.Forms.GroupBox
    Friend WithEvents gb_other_horizontalOnly As System.Windows.Forms.GroupBox
    Friend WithEvents txtbox_avgScaleFactor As System.Windows.Forms.TextBox
    Friend WithEvents lbl_other_avgScaleFactor As System.Windows.Forms.Label
End Class
