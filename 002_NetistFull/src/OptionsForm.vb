' Edits a copy of a project's options in a dialog. On OK it hands the copy to the project,
' rebuilds the chosen ellipsoid and projection from the XML catalogue, and converts existing
' station coordinates when the coordinate type changed. The constructor fills the combo boxes and
' data bindings, sets the radio buttons from the copy, and enables option groups by project type.
' After that, CheckedChanged handlers write radio choices into the copy, while bound controls
' update it directly. Validating handlers put back the bound value when typed text is out of
' range, and Cancel closes without touching the project.
Imports System.Data.SQLite
Imports NetistFull.XmlNetistFiles

Public Class OptionsForm
    ''' <summary>
    ''' Working copy that every control on the form writes into; the project only receives it when
    ''' OK is pressed.
    ''' </summary>
    Private _nOpt As NetistOptions
    Private _prj As INetistProject
    ''' <summary>
    ''' Maps a geoid grid path to its display name. The last entry is always a "Custom" item, which
    ''' the geoid combo handler relies on.
    ''' </summary>
    Private geoids As Dictionary(Of String, String)
#Region "Init"
    Public Sub New(ByVal projectOptions As NetistOptions, ByVal project As INetistProject)
        InitializeComponent()
        _prj = project 'Reference to project currently considered
        ' Editing a copy lets Cancel discard everything, since bindings and handlers write into
        ' _nOpt as soon as a control changes.
        _nOpt = projectOptions.Copy

        'Set data bindings
        Initializebindings()

        If _nOpt.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
            rb_coordsGeodetic.Checked = True
        Else
            rb_coordsProjected.Checked = True
        End If

        If _nOpt.HeightMode = NetistOptions.HeightType.Orthometric Then
            rb_heightOrtho.Checked = True
        Else
            rb_heightEllips.Checked = True
        End If

        ' These run after Initializebindings, so the combos already have data sources; the geoid
        ' is picked by its path key. Setting the ellipsoid fires
        ' cmb_usedEllipsoid_SelectedIndexChanged, which already sees the coordinate radios set
        ' above.
        cmb_geoidModel.SelectedValue = _nOpt.GeoidFilePath
        cmb_usedProjection.SelectedItem = _nOpt.UsedProjection.ProjectionName
        cmb_usedEllipsoid.SelectedItem = _nOpt.UsedEllipsoid.EllipsoidName

        If _nOpt.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length Then
            rb_levTypeLength.Checked = True
        Else
            rb_levTypeStd.Checked = True
        End If

        ' Limits the MaxIterations spinner, bound earlier, to the range 0 to 9.
        numTxt_maxIter.Minimum = 0
        numTxt_maxIter.Maximum = 9

        InitializeValidators()

        ' The type-specific groups start disabled, and the project type below enables at most one
        ' of them; Local3d instead turns off the height, coordinate system and geoid groups.
        gb_other_geodeticOnly.Enabled = False
        gb_other_horizontalOnly.Enabled = False
        gb_other_verticalOnly.Enabled = False

        If _nOpt.NetistProjectType = NetistOptions.ProjectType.Local3d Then
            gb_heightMode.Enabled = False
            rb_coordsGeodetic.Enabled = False
            gb_coordSystem.Enabled = False
            gb_geoid.Enabled = False
        ElseIf _nOpt.NetistProjectType = NetistOptions.ProjectType.Geodetic Then
            gb_other_geodeticOnly.Enabled = True
        ElseIf _nOpt.NetistProjectType = NetistOptions.ProjectType.Horizontal Then
            gb_heightMode.Enabled = False
            gb_levWeightType.Enabled = False
            gb_other_horizontalOnly.Enabled = True
        ElseIf _nOpt.NetistProjectType = NetistOptions.ProjectType.Vertical Then
            gb_other_verticalOnly.Enabled = True
        End If
    End Sub

    Private Sub Initializebindings()
        'Initialize geoid grids combobox bindings        
        geoids = New Dictionary(Of String, String) From {
                    {"GeoidModelling/egm08_egsaTranslOnly.grd", "EGM2008 EGSA87 (wrt.EGSA87, translation only)"},
                    {"GeoidModelling/egm08_egsaFullTransf.grd", "EGM2008 EGSA87 (wrt.EGSA87, full similarity transf)"},
                    {"GeoidModelling/egm2008_geocentric.grd", "EGM2008 (geocentric)"}
        }
        ' A path that is not built in is kept under "Custom" so the combo can show it; otherwise
        ' an empty-path "Custom" entry is added. Either way "Custom" ends up last: with a user
        ' grid path the list has four entries and index 3 is Custom.
        If Not geoids.ContainsKey(_nOpt.GeoidFilePath) Then
            geoids.Add(_nOpt.GeoidFilePath(), "Custom")
        Else
            geoids.Add("", "Custom")
        End If

        ' Items are KeyValuePairs with the description shown and the path as value, so
        ' SelectedValue is a file path.
        cmb_geoidModel.DisplayMember = "Value"
        cmb_geoidModel.ValueMember = "Key"
        cmb_geoidModel.DataSource = geoids.ToList

        ' The path textbox follows the combo's SelectedValue, so a built-in model shows its path
        ' and an empty Custom entry shows an empty box.
        txtbox_geoidFilePath.DataBindings.Add("Text", cmb_geoidModel, "SelectedValue")        

        ' Index 0 holds projection names and index 1 holds ellipsoid names, as used below.
        Dim xmlNames As List(Of String)() = XmlFilesPE.GetAllNamesForOptions()

        '** Initialize (reference) ellipsoids combobox
        cmb_usedEllipsoid.DataSource = xmlNames(1)

        '** Initialize projections combobox
        cmb_usedProjection.DataSource = xmlNames(0)

        '** Initialize spirit levelling accuracy textbox databindings
        txtbox_levInstrAcc.DataBindings.Add(New Binding("Text", _nOpt, "LevellingAccuracy", True) With {.FormatString = "0.####"})
        '** Initialize default geoid height accuracy textbox databindings
        txtbox_DefaultGAcc.DataBindings.Add(New Binding("Text", _nOpt, "DefaultGeoidHeightAcc", True) With {.FormatString = "0.####"})

        '** Initialize apriori variance textboxes databindings
        Dim apVars As VarianceGroups = _nOpt.AprioriVariances

        ' Formatting is enabled with up to eight decimals, so 0.123456789 shows as 0.12345679; the
        ' accuracy boxes above show at most four.
        txtbox_varSpiritLev.DataBindings.Add(New Binding("Text", apVars, "LevellingVariance", True) With {.FormatString = "0.########"})
        txtbox_varAzimuths.DataBindings.Add(New Binding("Text", apVars, "AzimuthVariance", True) With {.FormatString = "0.########"})
        txtbox_varDirections.DataBindings.Add(New Binding("Text", apVars, "DirectionVariance", True) With {.FormatString = "0.########"})
        txtbox_varDistances.DataBindings.Add(New Binding("Text", apVars, "DistanceVariance", True) With {.FormatString = "0.########"})
        txtbox_varHorizAngles.DataBindings.Add(New Binding("Text", apVars, "HorizontalAngleVariance", True) With {.FormatString = "0.########"})
        txtbox_varTrigLev.DataBindings.Add(New Binding("Text", apVars, "TrigonometricVariance", True) With {.FormatString = "0.########"})
        txtbox_varZenAngles.DataBindings.Add(New Binding("Text", apVars, "ZenithAngleVariance", True) With {.FormatString = "0.########"})
        txtbox_varGpsBase.DataBindings.Add(New Binding("Text", apVars, "GpsBaselineVariance", True) With {.FormatString = "0.########"})
        txtbox_varGpsLev.DataBindings.Add(New Binding("Text", apVars, "GpsLevellingVariance", True) With {.FormatString = "0.########"})

        '** Initialize advanced tab databindings
        Dim apparJ As AdjustmentOptions = _nOpt.AdjustmentOptions
        ' The AdjustmentOptions object comes from the copy, so these bindings also change only the
        ' copy.
        numTxt_maxIter.DataBindings.Add(New Binding("Value", apparJ, "MaxIterations"))
        txtbox_iterConverge.DataBindings.Add(New Binding("Text", apparJ, "IterationCriterion"))
        chb_useApostVariance.DataBindings.Add("Checked", apparJ, "UseAposteriori")

        ' Significance levels offered for the F and T tests; the display text and the bound value
        ' are the same number.
        Dim testAlphas As New Dictionary(Of String, Double) From {{"0.001", 0.001}, {"0.01", 0.01}, {"0.05", 0.05}}
        cmb_Ftest.DisplayMember = "Key"
        cmb_Ftest.ValueMember = "Value"
        ' ToList is called once per combo so each has its own list and currency position. Sharing
        ' one list would make a selection in one combo move the other.
        cmb_Ftest.DataSource = testAlphas.ToList()
        cmb_Ttest.DisplayMember = "Key"
        cmb_Ttest.ValueMember = "Value"
        cmb_Ttest.DataSource = testAlphas.ToList()
        cmb_Ftest.DataBindings.Add("SelectedValue", apparJ, "FTestAlpha")
        cmb_Ttest.DataBindings.Add("SelectedValue", apparJ, "TTestAlpha")

        ' Confidence levels for error ellipses; "Standard" maps to 0.39, roughly the probability
        ' content of the two-dimensional one-sigma ellipse.
        Dim ellipseAlphas As New Dictionary(Of String, Double) From {
                {"Standard", 0.39},
                {"90", 0.9},
                {"95", 0.95},
                {"99", 0.99}
        }
        cmb_ellipseAlpha.DisplayMember = "Key"
        cmb_ellipseAlpha.ValueMember = "Value"
        cmb_ellipseAlpha.DataSource = ellipseAlphas.ToList()
        cmb_ellipseAlpha.DataBindings.Add("SelectedValue", apparJ, "EllipseConfidence")

        '** Initialize Gnss levelling model databindings
        Dim gpsLevModels As New Dictionary(Of NetistOptions.GpsLevellingModelType, String)
        gpsLevModels.Add(NetistOptions.GpsLevellingModelType.ScaleOnly, "Scale Only")
        gpsLevModels.Add(NetistOptions.GpsLevellingModelType.TiltsOnly, "Tilts Only")
        gpsLevModels.Add(NetistOptions.GpsLevellingModelType.TiltsAndScale, "Tilts and scale")
        gpsLevModels.Add(NetistOptions.GpsLevellingModelType.None, "No model")

        cmb_adjGpsLevModel.DisplayMember = "Value"
        cmb_adjGpsLevModel.ValueMember = "Key"
        cmb_adjGpsLevModel.DataSource = gpsLevModels.ToList
        ' SelectedValue is the enum key, which is bound to UsedGpsLevellingModel.
        cmb_adjGpsLevModel.DataBindings.Add("SelectedValue", _nOpt, "UsedGpsLevellingModel")

        '** Initialize geodetic-only options
        cb_adjSolveGpsPars.DataBindings.Add("Checked", apparJ, "SolveGpsParameters")

        '** Initialize horizontal-only options
        txtbox_avgScaleFactor.DataBindings.Add("Text", _nOpt, "AverageScaleFactor")
    End Sub

    ''' <summary>
    ''' Adds validation event on apriori textboxes for quick
    ''' indications of wrong values on databindings
    ''' </summary>
    Private Sub InitializeValidators()

        ' Every TextBox inside the a-priori variance group gets the range check, and so do the two
        ' accuracy boxes. The handler reads each box's first binding.
        For Each txtbox As TextBox In gb_apprioriVars.Controls.OfType(Of TextBox)()
            AddHandler txtbox.Validating, AddressOf txtboxVariances_Validating
        Next

        AddHandler txtbox_levInstrAcc.Validating, AddressOf txtboxVariances_Validating
        AddHandler txtbox_DefaultGAcc.Validating, AddressOf txtboxVariances_Validating
    End Sub
#End Region

    ''' <summary>
    ''' The conversion prompt comes first, so a refusal leaves the project untouched. The station
    ''' conversion runs last because it reads the ellipsoid and projection just rebuilt into _nOpt.
    ''' </summary>
    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click

        ' The project's current options still hold the coordinate type in force before the dialog
        ' opened.
        Dim prevCoordType As NetistOptions.CoordinateType = _prj.ProjectOptions.UsedCoordinateType

        If prevCoordType <> _nOpt.UsedCoordinateType Then
            If Not ConfirmCoordinatesConversion(prevCoordType) Then
                ' The two radio buttons form one pair, so setting each from the previous type
                ' restores the previous choice. Their CheckedChanged handler also writes the old
                ' coordinate type back into _nOpt, and returning keeps the dialog open.
                rb_coordsGeodetic.Checked = (prevCoordType = NetistOptions.CoordinateType.Geodetic)
                rb_coordsProjected.Checked = (prevCoordType = NetistOptions.CoordinateType.Projected)
                Return
            End If
        End If

        _prj.ProjectOptions = _nOpt 'Update changes to project

        ' An empty path, from the empty "Custom" entry, falls back to the first built-in grid.
        If txtbox_geoidFilePath.Text = "" Then
            _nOpt.GeoidFilePath = geoids.First.Key
        Else
            _nOpt.GeoidFilePath = txtbox_geoidFilePath.Text
        End If

        Dim xEllipse As XElement
        ' The ellipsoid and projection objects are rebuilt from their XML entries by the names
        ' selected in the combos.
        xEllipse = XmlFilesPE.GetElementDirectly(cmb_usedEllipsoid.SelectedItem.ToString, XmlFilesPE.DataType.Ellipsoids)
        Dim ellips As New XEllipsoid(xEllipse)
        _nOpt.UsedEllipsoid = ellips


        Dim xProjection As XElement
        xProjection = XmlFilesPE.GetElementDirectly(cmb_usedProjection.SelectedItem.ToString, XmlFilesPE.DataType.Projections)
        Dim proj As XProjection = XmlNetistFiles.XProjection.CreateXmlProjection(xProjection)
        _nOpt.UsedProjection = proj

        ' Only a changed coordinate type triggers conversion of the stored stations.
        If prevCoordType <> _nOpt.UsedCoordinateType Then
            ChangeStationCoordinates(prevCoordType, _nOpt.UsedCoordinateType)
        End If

        _prj.HasChanges = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closing without assigning to the project discards the edited copy.
    ''' </summary>
    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The chosen file replaces the shown path; cancelling the file dialog leaves the path
    ''' unchanged.
    ''' </summary>
    Private Sub browse_geoidgrid_Click(sender As Object, e As EventArgs) Handles btn_browseGeoidGrid.Click
        Dim d As New OpenFileDialog
        d.Filter = "Grid files(*.grd)|*.grd"
        If d.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtbox_geoidFilePath.Text = d.FileName
        End If
    End Sub

    Private Sub cmb_geoidBuildIn_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmb_geoidModel.SelectedValueChanged
        ' The last item is always "Custom" (see Initializebindings), so browsing is allowed only
        ' for it.
        If cmb_geoidModel.SelectedIndex = cmb_geoidModel.Items.Count - 1 Then
            btn_browseGeoidGrid.Enabled = True
            Return
        End If
        btn_browseGeoidGrid.Enabled = False
    End Sub

    ''' <summary>
    ''' Asks the user to confirm the coordinates conversion if there are any points
    ''' with different coordinate type
    ''' </summary>
    ''' <param name="prevCoordType">The type of coordinates which are going to be converted</param>
    ''' <returns></returns>
    Private Function ConfirmCoordinatesConversion(ByVal prevCoordType As NetistOptions.CoordinateType) As Boolean
        ' Stays 0 for any other project type, so the prompt is skipped and the conversion counts
        ' as accepted.
        Dim stationNo As Integer

        If TypeOf (_prj) Is GeoProject Then
            stationNo = DirectCast(_prj, GeoProject).DataBaseEditor.StationAdapter.GetNumberOfStations()
        ElseIf TypeOf (_prj) Is DodosProject Then
            ' Counts the rows visible through the Stations table's default view.
            stationNo = DirectCast(_prj, DodosProject).DatabaseData.Stations.DefaultView.Count
        End If

        ' With prevCoordType Geodetic, the message asks to convert geodetic coordinates to
        ' projected. Cancel returns False, and OK falls through to True.
        If stationNo > 0 Then
            If MsgBox(String.Format("There exist stations with {0} coordinates. Are you sure you want to convert them to {1} coordinates?",
                                        If(prevCoordType = NetistOptions.CoordinateType.Geodetic, "geodetic", "projected"),
                                        If(prevCoordType = NetistOptions.CoordinateType.Geodetic, "projected", "geodetic")), _
                              MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "Coordinate Conversion") = MsgBoxResult.Cancel Then
                Return False
            End If
        End If

        Return True
    End Function


    ''' <summary>
    ''' Changes stations coordinates
    ''' </summary>
    ''' <param name="prevCoordType">The coordinates type(geoditic,projected) that is being converted</param>
    ''' <param name="newCoordType">The coordinates type(geoditic,projected) to which we are converting to</param>
    ''' <remarks>Works for geo,dodos</remarks>
    Private Sub ChangeStationCoordinates(ByVal prevCoordType As NetistOptions.CoordinateType, ByVal newCoordType As NetistOptions.CoordinateType)

        ' 0 means projected to geodetic, and 1 means geodetic to projected.
        Dim conversionType As Integer
        '** Check which type of conversion is needed and update view
        If prevCoordType = NetistOptions.CoordinateType.Projected And newCoordType = NetistOptions.CoordinateType.Geodetic Then
            '** The 0 value as a conversion type indicates conversion from
            '** projected to geodetic
            conversionType = 0
        ElseIf prevCoordType = NetistOptions.CoordinateType.Geodetic And newCoordType = NetistOptions.CoordinateType.Projected Then
            ' With "None" there is no ellipsoid to project with, so no coordinates are converted
            ' and only the station views are refreshed.
            If Not cmb_usedEllipsoid.SelectedItem = "None" Then
                conversionType = 1
            Else
                '** No reference ellipsoid: only update the stations view
                If TypeOf (_prj) Is GeoProject Then
                    ' The GeoProject database is the project path with ".nwd" appended. Foreign
                    ' keys are enforced on this connection, and Using disposes it even if the
                    ' update throws.
                    Dim conString As String = String.Format("Data Source = {0};foreign keys=TRUE;", _
                                                                 String.Format("{0}.nwd", _prj.ProjectFilePath))
                    Using openedConnection As New SQLiteConnection(conString)
                        openedConnection.Open()
                        DirectCast(_prj, GeoProject).DataBaseEditor.UpdateNetworkView(openedConnection, True, False, True)
                        openedConnection.Close()
                    End Using
                ElseIf TypeOf (_prj) Is DodosProject Then
                    DirectCast(_prj, DodosProject).UpdateView()
                End If
                Return
            End If
        End If

        ' The projection formula is built on the ellipsoid now in _nOpt and passed with the
        ' direction code.
        If TypeOf (_prj) Is GeoProject Then
            DirectCast(_prj, GeoProject).DataBaseEditor.CoordinatesConversion(_nOpt.UsedProjection.GetProjectionFormula(_nOpt.UsedEllipsoid.CreateEllipsoidObject), conversionType)
        ElseIf TypeOf (_prj) Is DodosProject Then
            DirectCast(_prj, DodosProject).CoordinateTransformers(_nOpt.UsedProjection.GetProjectionFormula(_nOpt.UsedEllipsoid.CreateEllipsoidObject), conversionType)
        End If
    End Sub

#Region "Convenient Methods"

    ''' <summary>
    ''' Only rb_levTypeStd raises this, but toggling either radio of the pair changes its Checked
    ''' state, so one handler covers both. The instrument accuracy box is editable only for
    ''' length-based weights.
    ''' </summary>
    Private Sub rb_levTypeStd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_levTypeStd.CheckedChanged
        If rb_levTypeLength.Checked Then
            txtbox_levInstrAcc.Enabled = True
            _nOpt.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length
        Else
            txtbox_levInstrAcc.Enabled = False
            _nOpt.UsedLevellingSdType = NetistOptions.LevellingWeightType.StandardDeviation
        End If
    End Sub

    ''' <summary>
    ''' Same single-handler pattern; the projection combo is editable only for projected
    ''' coordinates.
    ''' </summary>
    Private Sub rb_coordsGeodetic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_coordsGeodetic.CheckedChanged
        If rb_coordsGeodetic.Checked Then
            cmb_usedProjection.Enabled = False
            _nOpt.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic
        Else
            cmb_usedProjection.Enabled = True
            _nOpt.UsedCoordinateType = NetistOptions.CoordinateType.Projected
        End If
    End Sub

    ''' <summary>
    ''' Same single-handler pattern, reading the ellipsoidal radio to decide the height mode.
    ''' </summary>
    Private Sub rb_heightOrtho_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_heightOrtho.CheckedChanged

        If rb_heightEllips.Checked Then
            _nOpt.HeightMode = NetistOptions.HeightType.Ellipsoidal
        Else
            _nOpt.HeightMode = NetistOptions.HeightType.Orthometric
        End If
    End Sub


    ''' <summary>
    ''' Shared by the variance and accuracy textboxes. It never cancels the event; it only restores
    ''' the box's text from the bound value through its first binding.
    ''' </summary>
    Private Sub txtboxVariances_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim txtBox As TextBox = DirectCast(sender, TextBox)
        Dim val As Double

        ' On a failed parse val stays 0, so the range check below restores the text as well.
        If Not Double.TryParse(txtBox.Text, val) Then
            txtBox.DataBindings.Item(0).ReadValue()
        End If

        ' The accepted range is 1e-8 to 1e8; "-1" or "0.000000001" is replaced by the previous
        ' bound value.
        If val < 0.00000001 Or val > 100000000 Then
            txtBox.DataBindings.Item(0).ReadValue()
        End If
    End Sub

    Private Sub txtbox_iterConverge_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtbox_iterConverge.Validating
        Dim txtBox As TextBox = DirectCast(sender, TextBox)
        Dim val As Double

        ' The convergence criterion must parse and be at least 0.0001; there is no upper limit.
        If Not Double.TryParse(txtBox.Text, val) OrElse val < 0.0001 Then
            txtBox.DataBindings.Item(0).ReadValue()
        End If
    End Sub

    ''' <summary>
    ''' Handles the changing of the  reference ellipsoid.If we choose None for the
    ''' reference ellipsoid then the form checks projected coords radiobutton
    ''' </summary>
    Private Sub cmb_usedEllipsoid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_usedEllipsoid.SelectedIndexChanged
        ' Index 0 is treated as the "None" ellipsoid. Picking it while geodetic is checked reverts
        ' to the ellipsoid in _nOpt; that assignment re-enters this handler, and the check below
        ' then sees the reverted index.
        If cmb_usedEllipsoid.SelectedIndex = 0 And rb_coordsGeodetic.Checked Then
            cmb_usedEllipsoid.SelectedItem = _nOpt.UsedEllipsoid.EllipsoidName()
        End If
        ' With no ellipsoid only projected coordinates apply, so geodetic is forced off and
        ' disabled until another ellipsoid is chosen.
        If cmb_usedEllipsoid.SelectedIndex = 0 Then
            '** Check projected coordinates radiobutton if the elliipsoid is set to None
            Me.rb_coordsProjected.Checked = True
            Me.rb_coordsGeodetic.Checked = False
            Me.rb_coordsGeodetic.Enabled = False
        Else
            Me.rb_coordsGeodetic.Enabled = True
        End If

    End Sub

#End Region
End Class
