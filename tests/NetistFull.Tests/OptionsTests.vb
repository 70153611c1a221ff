Imports System.IO
Imports System.Windows.Forms
Imports NetistFull
Imports NetistFull.NetistDb
Imports NetistFull.XmlNetistFiles
Imports Xunit

''' <summary>
''' The WinForms collection makes xUnit run these tests one after another, never in parallel with
''' other classes in the same collection, since they all create and show forms.
''' </summary>
<Collection("WinForms")>
Public Class OptionsTests

    ' TM87 (Greek grid) on GRS80: 38°N 23°E by Krüger's series to n^6; 38°N on the central meridian is
    ' 0.9996 times the meridian arc to 38° (numerical integration: 4207498.0190 m).
    Private Shared ReadOnly Tm87Known As Double()() = {New Double() {38, 23, 4206286.7579, 412201.5822},
                                                       New Double() {38, 24, 4205815.0198, 500000}}

    ''' <summary>
    ''' Each call makes a new temp folder named with a 32-hex-digit GUID and returns a path inside
    ''' it with no extension, so two tests never share project files. Callers and the project
    ''' classes add ".nex", ".ndb" and the like themselves.
    ''' </summary>
    Private Shared Function NewProjectPath(name As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "options_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, name)
    End Function

    ' The options of a new project with the catalogue's TM87 and GRS80, as Edit Options stores them.
    Private Shared Function Tm87Options(type As NetistOptions.ProjectType) As NetistOptions
        ' The type passed in is kept, and the projection and ellipsoid are then replaced with
        ' catalogue entries looked up by name. Several tests depend on this pairing because
        ' Tm87Known holds TM87 values on GRS80.
        Dim o As New NetistOptions(type)
        o.UsedProjection = XProjection.CreateXmlProjection(XmlFilesPE.GetElementDirectly("TM87", XmlFilesPE.DataType.Projections))
        o.UsedEllipsoid = New XEllipsoid(XmlFilesPE.GetElementDirectly("GRS80", XmlFilesPE.DataType.Ellipsoids))
        Return o
    End Function

    ''' <summary>
    ''' Builds the numeric formula from the options' projection entry and the ellipsoid object it is
    ''' given. The conversion tests pass the result with a direction flag, where 1 means geodetic to
    ''' grid and 0 means grid back.
    ''' </summary>
    Private Shared Function Tm87(o As NetistOptions) As ProjectionFormulas.ProjectionFormula
        Return o.UsedProjection.GetProjectionFormula(o.UsedEllipsoid.CreateEllipsoidObject)
    End Function

    ''' <summary>
    ''' The stations are named S0, S1 and so on, and each coords row supplies Coordinate1 and
    ''' Coordinate2. The height is fixed at 100, which the conversion test later checks is left
    ''' alone.
    ''' </summary>
    Private Shared Sub GeoStations(prj As GeoProject, coords As Double()())
        Dim t As New StationsTable
        For i = 0 To coords.Length - 1
            Dim s = t.GetNewStation()
            s.Name = "S" & i : s.Coordinate1 = coords(i)(0) : s.Coordinate2 = coords(i)(1) : s.Coordinate3 = 100
            t.Add(s)
        Next
        ' The write goes through the project's database editor, and the assertion requires that no
        ' message box was answered, so a failed update fails the test here.
        Assert.Empty(Answering(Sub() prj.DataBaseEditor.UpdateDataBaseTable(t), "OK"))
    End Sub

    ''' <summary>
    ''' A fresh table is filled from the project's database, so assertions see what was stored and
    ''' not the in-memory table passed to UpdateDataBaseTable.
    ''' </summary>
    Private Shared Function Reload(prj As GeoProject) As StationsTable
        Dim t As New StationsTable
        prj.DataBaseEditor.LoadDataBaseTable(t)
        Return t
    End Function

    ''' <summary>
    ''' The search covers every nested container. Single throws on zero or several matches, so a
    ''' renamed or duplicated control fails loudly instead of returning Nothing.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single, T)
    End Function

    ' Custom.xml beside the test assembly, as beside the exe; the tests that write it put it back.
    Private Shared ReadOnly CustomXml As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EllipsoidsAndProjections", "Custom.xml")

    ''' <summary>
    ''' The text is read before the action runs and written back in Finally, so Custom.xml is
    ''' restored even when an assertion inside the action throws. The file must already exist, or
    ''' ReadAllText throws before the action starts.
    ''' </summary>
    Private Shared Sub WithCustomXml(action As Action)
        Dim saved = System.IO.File.ReadAllText(CustomXml)
        Try
            action()
        Finally
            System.IO.File.WriteAllText(CustomXml, saved)
        End Try
    End Sub

    ' Typing into a bound box and leaving it: validation writes the text to the bound object.
    Private Shared Sub Enter(box As TextBox, text As String)
        box.Text = text
        ' Setting Text alone does not reach the data source until the box validates. Pushing
        ' through the first binding does it at once, and this needs the box to have at least one
        ' binding.
        box.DataBindings(0).WriteValue()
    End Sub

    <Fact>
    Public Sub EditOptions_SwitchToGeodetic_AsksThenConvertsTheStationsAndKeepsTheOptions()
        Dim prj As New GeoProject(NewProjectPath("edit"), Nothing, Tm87Options(NetistOptions.ProjectType.Geodetic))
        prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Projected
        ' Tm87Known columns are latitude, longitude, northing and easting. Taking columns 2 and 3
        ' stores each station with its northing in Coordinate1 and its easting in Coordinate2, as
        ' a projected project holds them.
        GeoStations(prj, Tm87Known.Select(Function(k) New Double() {k(2), k(3)}).ToArray)
        Using form As New OptionsForm(prj.ProjectOptions, prj)
            form.Show()
            ' The combo is filled from the options passed to the form, so it must show the
            ' catalogue name that Tm87Options set.
            Assert.Equal("TM87", Find(Of ComboBox)(form, "cmb_usedProjection").SelectedItem)
            Find(Of RadioButton)(form, "rb_coordsGeodetic").Checked = True
            ' The variance box sits on the data weighting tab, which is selected before the value
            ' is entered into it.
            form.tbc_options.SelectedTab = form.tbp_dataWeighting
            Enter(form.txtbox_varDistances, "2.5")

            ' Cancel on the question: the dialog stays, back on projected, nothing converted.
            Assert.Equal({"Coordinate Conversion"}, Answering(AddressOf form.btn_ok.PerformClick, "Cancel"))
            ' After Cancel the form itself puts the radio button back on projected.
            Assert.True(Find(Of RadioButton)(form, "rb_coordsProjected").Checked)
            Assert.Equal(NetistOptions.CoordinateType.Projected, prj.ProjectOptions.UsedCoordinateType)
            ' The first station's Coordinate1 still holds the known northing, which shows no
            ' conversion was written to the database.
            Assert.Equal(Tm87Known(0)(2), Reload(prj)(0).Coordinate1)

            Find(Of RadioButton)(form, "rb_coordsGeodetic").Checked = True
            ' The second attempt is answered OK, so the dialog closes and writes both the options
            ' and the converted stations.
            Answering(AddressOf form.btn_ok.PerformClick, "OK")
        End Using
        ' The form edits the project's own options object, so the new coordinate type and variance
        ' show on prj.ProjectOptions after the form is disposed.
        Dim opts = prj.ProjectOptions
        Assert.Equal(NetistOptions.CoordinateType.Geodetic, opts.UsedCoordinateType)
        Assert.Equal(2.5, opts.AprioriVariances.DistanceVariance)
        Assert.Equal("GeoidModelling/egm08_egsaTranslOnly.grd", opts.GeoidFilePath)
        ' The project is flagged as changed after the dialog, so closing it will ask to save.
        Assert.True(prj.HasChanges)
        Dim rows = Reload(prj)
        ' The inverse projection from the stored northing and easting must return each known
        ' latitude and longitude to 8 decimal places.
        For i = 0 To 1
            Assert.Equal(Tm87Known(i)(0), rows(i).Coordinate1, 8)
            Assert.Equal(Tm87Known(i)(1), rows(i).Coordinate2, 8)
        Next

        ' Saved with the project and read back.
        opts.SaveToXml(prj.ProjectFilePath)
        ' This constructor reads the .nex that SaveToXml wrote for the same path without
        ' extension.
        Dim loaded As New NetistOptions(prj.ProjectFilePath)
        Assert.Equal(NetistOptions.CoordinateType.Geodetic, loaded.UsedCoordinateType)
        Assert.Equal("TM87", loaded.UsedProjection.ProjectionName)
        Assert.Equal(2.5, loaded.AprioriVariances.DistanceVariance)

        ' Back to projected with the ellipsoid "None": no projection to run, the view is only redrawn.
        Using form As New OptionsForm(prj.ProjectOptions, prj)
            form.Show()
            Find(Of RadioButton)(form, "rb_coordsProjected").Checked = True
            Find(Of ComboBox)(form, "cmb_usedEllipsoid").SelectedItem = "None"
            ' With no ellipsoid chosen, the geodetic choice is disabled because there is nothing
            ' to project on.
            Assert.False(Find(Of RadioButton)(form, "rb_coordsGeodetic").Enabled)
            ' Only one box is answered this time, and the stations must stay as they are.
            Assert.Single(Answering(AddressOf form.btn_ok.PerformClick, "OK"))
        End Using
        Assert.Equal(NetistOptions.CoordinateType.Projected, prj.ProjectOptions.UsedCoordinateType)
        Assert.Equal("None", prj.ProjectOptions.UsedEllipsoid.EllipsoidName)
        ' Coordinate1 still holds latitude 38 to 8 decimals, because switching back to projected
        ' with no ellipsoid converted nothing.
        Assert.Equal(Tm87Known(0)(0), Reload(prj)(0).Coordinate1, 8)
    End Sub

    <Fact>
    Public Sub Editors_CustomProjectionAndEllipsoid_SavedToCustomXmlAndOfferedInTheOptions()
        WithCustomXml(
            Sub()
                ' One XmlFilesPE instance is passed to both editors, so both new entries end up in
                ' the single document that SaveCustomXmlDoc writes at the end.
                Dim xml As New XmlFilesPE
                Using pe As New ProjectionEditor
                    pe.AddProjection(xml)
                    pe.Show()
                    pe.cb_type.SelectedIndex = 3 ' Lambert Double Parallel
                    Enter(pe.txtbox_name, "My LCC")
                    ' Angles are typed as degrees, minutes and seconds separated by spaces; "38 0
                    ' 0" is 38°00'00".
                    Enter(pe.txtbox_f0, "38 0 0") : Enter(pe.txtbox_l0, "24 0 0") : Enter(pe.txtbox_FE, "500000")
                    ' For this projection type the two extra boxes take the standard parallels,
                    ' 37° and 40°30', as the second parallel assertion below shows.
                    Enter(pe.txtbox_extra1, "37 0 0") : Enter(pe.txtbox_extra2, "40 30 0")
                    pe.btn_edit.PerformClick()
                    ' DialogResult OK means the editor accepted the entry and added it to the
                    ' shared document.
                    Assert.Equal(DialogResult.OK, pe.DialogResult)
                End Using
                Using ee As New EllipsoidEditor
                    ee.AddEllipsoid(xml)
                    ee.Show()
                    ' A name already in the catalogue, in any case, is refused and cleared.
                    Enter(ee.txtbox_name, "grs80")
                    ' Exactly one box, titled "Ellipsoid", is raised, so the duplicate name is
                    ' caught without regard to case.
                    Assert.Equal({"Ellipsoid"}, Answering(AddressOf ee.btn_edit.PerformClick, "OK"))
                    Assert.Equal("", ee.txtbox_name.Text)
                    ' The edit button stays disabled until an acceptable name is typed again.
                    Assert.False(ee.btn_edit.Enabled)
                    Enter(ee.txtbox_name, "My Krassowsky")
                    Enter(ee.txtbox_a, "6378245")
                    ' This radio button makes the secondary value the semi-minor axis b instead of
                    ' another shape parameter.
                    ee.rb_b.Checked = True
                    ' With a = 6378245 and b = 6356863.019, a − b = 21381.981 and 1/f = a/(a − b)
                    ' ≈ 298.3000032. This rounds to 298.30000 at the 5 decimals checked below.
                    Enter(ee.txtbox_secondary, "6356863.019")
                    ee.btn_edit.PerformClick()
                End Using
                ' What the library window does when it closes.
                xml.SaveCustomXmlDoc()

                ' Index 0 holds projection names and index 1 ellipsoid names. In each list the
                ' catalogue's own entries come first and the user's entries are added after them.
                Dim names = XmlFilesPE.GetAllNamesForOptions()
                Assert.Equal({"Local", "UTM Zone 34N", "UTM Zone 35N", "TM87", "My LCC"}, names(0))
                Assert.Equal({"None", "GRS80", "WGS84", "International 1924", "Bessel 1841", "My Krassowsky"}, names(1))
                Dim ell As New XEllipsoid(XmlFilesPE.GetElementDirectly("My Krassowsky", XmlFilesPE.DataType.Ellipsoids))
                Assert.Equal(298.3, ell.InverseFlattening, 5)
                ' The cast proves that type index 3 produced a double-parallel projection object.
                Dim lcc = CType(XProjection.CreateXmlProjection(XmlFilesPE.GetElementDirectly("My LCC", XmlFilesPE.DataType.Projections)), XLambertDouble)
                ' The expected text comes from a fresh object given the same DMS string, so the
                ' test uses the class's own formatting of the parallel instead of a literal.
                Assert.Equal(New XLambertDouble With {.SecondStandardParallelDMS = "40 30 0"}.SecondStandardParallelDMS, lcc.SecondStandardParallelDMS)
                Assert.Equal(500000, lcc.FalseEasting)
            End Sub)
    End Sub

    <Fact>
    Public Sub Library_BuiltInEntries_ReadOnlyAndNotDeleted_UserEntryDeletedOnClose()
        WithCustomXml(
            Sub()
                ' Custom.xml is replaced with one user ellipsoid named Mine and no user
                ' projections, so the only deletable entry is known.
                System.IO.File.WriteAllText(CustomXml, "<Data><Projections/><Ellipsoids><Ellipsoid Name='Mine'><A>6378000</A><INVF>300</INVF></Ellipsoid></Ellipsoids></Data>")
                Using pe As New ProjectionEditor
                    ' TM87 is opened as a built-in entry. Its fields must be read-only, and the
                    ' edit button returns Cancel because there is nothing to save.
                    pe.EditProjection(New XmlFilesPE, XProjection.CreateXmlProjection("TM87", New XmlFilesPE), XmlFilesPE.BuildType.BuiltIn)
                    pe.Show()
                    Assert.True(pe.txtbox_name.ReadOnly And pe.txtbox_l0.ReadOnly And pe.txtbox_extra1.ReadOnly)
                    pe.btn_edit.PerformClick()
                    Assert.Equal(DialogResult.Cancel, pe.DialogResult)
                End Using

                ' The library window is opened on its ellipsoid tab so the list view holds both
                ' the built-in and the user ellipsoids.
                Dim f As New EllipsoidAndProjectionForm
                f.Show()
                f.ChangeTab(XmlFilesPE.DataType.Ellipsoids)
                ' The helper selects the single row whose text matches the name, opens the context
                ' menu on the list, clicks Delete, and returns the boxes answered OK.
                Dim delete = Function(name As String)
                                 f.lstv_ellipsoids.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = name).Selected = True
                                 ' A right-click on the list: Mono sets the menu's SourceControl (SetSourceControl), then shows it.
                                 GetType(ContextMenuStrip).GetMethod("SetSourceControl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.cms, {f.lstv_ellipsoids})
                                 ' The menu is shown at the list's top-left corner, after its
                                 ' source control has been set as on a real right-click.
                                 f.cms.Show(f.lstv_ellipsoids, Drawing.Point.Empty)
                                 Return Answering(AddressOf f.DeleteToolStripMenuItem.PerformClick, "OK")
                             End Function
                Assert.Single(delete("GRS80")) ' "Cannot delete predefined Ellipsoids"
                ' A user entry is deleted with no box at all.
                Assert.Empty(delete("Mine"))
                Dim left = f.lstv_ellipsoids.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList
                Assert.Contains("GRS80", left)
                Assert.DoesNotContain("Mine", left)
                ' Closing the window writes the catalogue. The names read back afterwards no
                ' longer include Mine, which shows the deletion reached Custom.xml.
                f.Close()
                Assert.Equal({"None", "GRS80", "WGS84", "International 1924", "Bessel 1841"}, XmlFilesPE.GetAllNamesForOptions()(1))
            End Sub)
    End Sub

    ' Runs action; returns the editors it opened, each with its a or false easting as shown, closed unchanged.
    Private Shared Function EditorsOpened(action As Action) As List(Of String)
        ' The seen list is filled on timer ticks while the action runs.
        Dim seen As New List(Of String)
        ' The Windows Forms timer ticks on the UI thread through the message loop, which keeps
        ' running while an editor is shown modally. Each tick can therefore read and close the
        ' editor, so the action returns.
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' Only visible editor windows count. The ToList copies them
                                   ' first because Close changes Application.OpenForms during the
                                   ' loop.
                                   For Each ed In Application.OpenForms.OfType(Of Form).Where(Function(x) x.Visible AndAlso (TypeOf x Is EllipsoidEditor OrElse TypeOf x Is ProjectionEditor)).ToList
                                       ' The a or false easting text is read before Close. It is
                                       ' the value that tells a user entry apart from the built-in
                                       ' entry with the same name.
                                       seen.Add(If(TypeOf ed Is EllipsoidEditor, "a " & CType(ed, EllipsoidEditor).txtbox_a.Text, "FE " & CType(ed, ProjectionEditor).txtbox_FE.Text))
                                       ed.Close()
                                   Next
                               End Sub
            t.Start()
            ' If the action opens no editor, the list comes back empty and the callers' Single
            ' fails. Disposing the timer stops it.
            action()
        End Using
        Return seen
    End Function

    ' The tab chosen before the window is shown decides what Add adds; Edit and a double click open the
    ' row's own entry where a user entry has a built-in name.
    <Fact>
    Public Sub Library_AddOnTheChosenTab_EditAndDoubleClickOpenTheRowsOwnEntry()
        WithCustomXml(
            Sub()
                ' The user TM87 has false easting 200000 and the user GRS80 has a = 6378000. These
                ' differ from the built-in entries with the same names, so the value seen shows
                ' which entry was opened.
                System.IO.File.WriteAllText(CustomXml, "<Data><Projections><Projection Type='TM' Name='TM87'><CP>0</CP><CM>24</CM><FE>200000</FE><FN>0</FN><SF>0.9996</SF></Projection></Projections>" &
                                            "<Ellipsoids><Ellipsoid Name='GRS80'><A>6378000</A><INVF>300</INVF></Ellipsoid></Ellipsoids></Data>")
                Dim f As New EllipsoidAndProjectionForm
                f.ChangeTab(XmlFilesPE.DataType.Ellipsoids)
                f.Show()
                ' Add on the ellipsoid tab must open an ellipsoid editor, whose text starts with
                ' "a ".
                Assert.StartsWith("a ", EditorsOpened(AddressOf f.btn_add.PerformClick).Single)

                ' Two rows are named GRS80. The Tag value 1 picks the one whose editor shows
                ' 6378000, the Custom.xml entry.
                Dim userRow = f.lstv_ellipsoids.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "GRS80" AndAlso CInt(i.Tag) = 1)
                userRow.Selected = True
                GetType(ContextMenuStrip).GetMethod("SetSourceControl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.cms, {f.lstv_ellipsoids})
                f.cms.Show(f.lstv_ellipsoids, Drawing.Point.Empty)
                Assert.Contains("6378000", EditorsOpened(AddressOf f.EditToolStripMenuItem.PerformClick).Single)

                f.ChangeTab(XmlFilesPE.DataType.Projections)
                Dim projections = Find(Of ListView)(f, "lstv_projections")
                Dim userProj = projections.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "TM87" AndAlso CInt(i.Tag) = 1)
                ' The click point is 5 pixels in from the row's left edge and halfway down the
                ' row, so it falls inside the user TM87 row.
                Dim centre = New Drawing.Point(userProj.Bounds.X + 5, userProj.Bounds.Y + userProj.Bounds.Height \ 2)
                Dim doubleClick = GetType(EllipsoidAndProjectionForm).GetMethod("lst_projection_MouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                ' The private double-click handler is invoked through reflection with a two-click
                ' left-button event. A false easting of 200000 proves the user projection, not the
                ' built-in one, was opened.
                Assert.Contains("200000", EditorsOpened(Sub() doubleClick.Invoke(f, {projections, New MouseEventArgs(MouseButtons.Left, 2, centre.X, centre.Y, 0)})).Single)
                f.Close()
            End Sub)
    End Sub

    ' A catalogue that does not load is kept as it is, not overwritten by the empty one on closing.
    <Fact>
    Public Sub Library_UnreadableCustomXml_KeptWhenTheWindowCloses()
        WithCustomXml(
            Sub()
                ' The XML stops inside an open Ellipsoid element, so it cannot be parsed.
                Dim text = "<Data><Projections/><Ellipsoids><Ellipsoid Name='Mine'>"
                System.IO.File.WriteAllText(CustomXml, text)
                Dim f As New EllipsoidAndProjectionForm
                ' Showing the window raises one box titled "Xml Files" for the parse failure.
                Assert.Equal({"Xml Files"}, Answering(AddressOf f.Show, "OK"))
                f.Close()
                ' The file keeps its exact text after closing, so the empty catalogue was not
                ' saved over it.
                Assert.Equal(text, System.IO.File.ReadAllText(CustomXml))
            End Sub)
    End Sub

    Public Shared ReadOnly Property ProjectTypes As TheoryData(Of NetistOptions.ProjectType)
        Get
            ' All four project types are supplied, so the round-trip test runs once for each.
            Return New TheoryData(Of NetistOptions.ProjectType) From {
                NetistOptions.ProjectType.Vertical, NetistOptions.ProjectType.Horizontal,
                NetistOptions.ProjectType.Local3d, NetistOptions.ProjectType.Geodetic}
        End Get
    End Property

    <Theory, MemberData(NameOf(ProjectTypes))>
    Public Sub Nex_OptionsOfEachProjectType_RoundTrip(type As NetistOptions.ProjectType)
        Dim o = Tm87Options(type)
        ' Bessel 1841 replaces GRS80, and each option below is set away from its default value, so
        ' a field that is not saved or not read shows as a difference.
        o.UsedEllipsoid = New XEllipsoid(XmlFilesPE.GetElementDirectly("Bessel 1841", XmlFilesPE.DataType.Ellipsoids))
        o.UsedCoordinateType = NetistOptions.CoordinateType.Projected
        o.HeightMode = NetistOptions.HeightType.Orthometric
        o.GeoidFilePath = "/tmp/i10.grd"
        o.LevellingAccuracy = 0.003
        o.UsedLevellingSdType = NetistOptions.LevellingWeightType.StandardDeviation
        o.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsAndScale
        o.DefaultGeoidHeightAcc = 0.25
        o.AverageScaleFactor = 0.9996
        o.AprioriVariances.GpsBaselineVariance = 4
        o.AdjustmentOptions.MaxIterations = 7
        o.AdjustmentOptions.FTestAlpha = 0.01
        o.AdjustmentOptions.SolveGpsParameters = True
        Dim file = NewProjectPath("nex")
        o.SaveToXml(file)

        Dim loaded As New NetistOptions(file)
        Assert.Equal(type, loaded.NetistProjectType)
        ' 6377397.155 m is Bessel 1841's semi-major axis, so the ellipsoid came back from the file
        ' and not from a default.
        Assert.Equal(6377397.155, loaded.UsedEllipsoid.SemiMajorAxis)
        ' TM87 loads as a projection with a scale factor, and its 0.9996 must survive the round
        ' trip.
        Assert.Equal(0.9996, CType(loaded.UsedProjection, XProjectionWithScale).Scale)
        Assert.Equal(NetistOptions.HeightType.Orthometric, loaded.HeightMode)
        Assert.Equal(0.003, loaded.LevellingAccuracy)
        Assert.Equal(0.01, loaded.AdjustmentOptions.FTestAlpha)
        ' Every other option: the reloaded options write the same file.
        loaded.SaveToXml(file & "_again")
        ' The two .nex files are compared as plain text. Any option that is written but read back
        ' differently breaks the equality.
        Assert.Equal(System.IO.File.ReadAllText(file & ".nex"), System.IO.File.ReadAllText(file & "_again.nex"))

        ' Enum names are read case-sensitively: a file naming an unknown one is refused.
        System.IO.File.WriteAllText(file & ".nex", System.IO.File.ReadAllText(file & ".nex").Replace(">Projected<", ">projected<"))
        Assert.Throws(Of NullReferenceException)(Function() New NetistOptions(file))
    End Sub

    <Fact>
    Public Sub CoordinatesConversion_GeodeticToTm87AndBack_KnownValuesToTheFourDecimalsItKeeps()
        Dim prj As New GeoProject(NewProjectPath("conv"), Nothing, Tm87Options(NetistOptions.ProjectType.Geodetic))
        ' The stations are stored as latitude and longitude in degrees, taken from columns 0 and 1
        ' of the known values.
        GeoStations(prj, Tm87Known.Select(Function(k) New Double() {k(0), k(1)}).ToArray)

        ' A failed write would show "Cannot Update database..".
        Assert.Empty(Answering(Sub() prj.DataBaseEditor.CoordinatesConversion(Tm87(prj.ProjectOptions), 1), "OK"))
        Dim rows = Reload(prj)
        For i = 0 To 1
            ' Three decimals means the known grid values are matched to the millimetre.
            Assert.Equal(Tm87Known(i)(2), rows(i).Coordinate1, 3)
            Assert.Equal(Tm87Known(i)(3), rows(i).Coordinate2, 3)
            ' A value that equals itself rounded to 4 decimals shows the conversion stores at most
            ' 0.1 mm of precision.
            Assert.Equal(Math.Round(rows(i).Coordinate1, 4), rows(i).Coordinate1)
            ' The height is not touched by the planar conversion.
            Assert.Equal(100, rows(i).Coordinate3)
        Next

        ' Direction 0 converts the rounded grid values back to latitude and longitude.
        Assert.Empty(Answering(Sub() prj.DataBaseEditor.CoordinatesConversion(Tm87(prj.ProjectOptions), 0), "OK"))
        rows = Reload(prj)
        For i = 0 To 1
            ' 0.05 mm of rounding is below 1e-9 degrees.
            Assert.Equal(Tm87Known(i)(0), rows(i).Coordinate1, 9)
            Assert.Equal(Tm87Known(i)(1), rows(i).Coordinate2, 9)
        Next
    End Sub

    <Fact>
    Public Sub CoordinateTransformers_LevellingStations_ToEastingNorthingAndBack()
        ' Vertical projects are DodosProject windows whose stations live in the in-memory
        ' DatabaseData, so no database write or reload is involved.
        Dim opts = Tm87Options(NetistOptions.ProjectType.Vertical)
        Dim prj As New DodosProject(NewProjectPath("lev"), Nothing, opts)
        For Each k In Tm87Known
            Dim s = prj.DatabaseData.Stations.GetNewStation1D()
            ' The names come from the longitude, L23 and L24, and each station holds latitude in
            ' Coordinate1 and longitude in Coordinate2.
            s.Name = "L" & k(1) : s.Coordinate1 = k(0) : s.Coordinate2 = k(1)
            prj.DatabaseData.Stations.Add(s)
        Next

        ' The rows list is taken after the forward conversion and reused after the inverse one. It
        ' refers to the same row objects, which are changed in place.
        prj.CoordinateTransformers(Tm87(opts), 1)
        Dim rows = prj.DatabaseData.Stations.Rows.Cast(Of Station1DRow).ToList
        For i = 0 To 1
            ' Levelling stations keep easting first, northing second.
            Assert.Equal(Tm87Known(i)(3), rows(i).Coordinate1, 3)
            Assert.Equal(Tm87Known(i)(2), rows(i).Coordinate2, 3)
        Next

        prj.CoordinateTransformers(Tm87(opts), 0)
        For i = 0 To 1
            Assert.Equal(Tm87Known(i)(0), rows(i).Coordinate1, 9)
            Assert.Equal(Tm87Known(i)(1), rows(i).Coordinate2, 9)
        Next
    End Sub

    ' Published examples of EPSG Guidance Note 7-2 (coordinate conversions): projection element,
    ' ellipsoid a and 1/f, latitude and longitude in degrees, northing and easting, tolerance in metres
    ' (Clarke 1866 in US survey feet for Texas South Central, whose grid is in those feet).
    Public Shared ReadOnly Property PublishedExamples As TheoryData(Of String, Double, Double, Double, Double, Double, Double, Double)
        Get
            ' Each row gives the projection XML, the ellipsoid's a and 1/f, the geodetic point in
            ' degrees, the expected northing and easting, and the tolerance allowed on each.
            Return New TheoryData(Of String, Double, Double, Double, Double, Double, Double, Double) From {
                {"<Projection Type='TM' Name='OSGB'><CP>49</CP><CM>-2</CM><FE>400000</FE><FN>-100000</FN><SF>0.9996012717</SF></Projection>",
                    6377563.396, 299.3249646, 50.5, 0.5, 69740.5, 577274.99, 0.01},
                {"<Projection Type='SG' Name='RD New'><CP>52.1561605556</CP><CM>5.3876388889</CM><FE>155000</FE><FN>463000</FN><SF>0.9999079</SF></Projection>",
                    6377397.155, 299.1528128, 53, 6, 557057.739, 196105.283, 0.002},
                {"<Projection Type='LSP' Name='Jamaica'><CP>18</CP><CM>-77</CM><FE>250000</FE><FN>150000</FN><SF>1</SF></Projection>",
                    6378206.4, 294.9786982, 17.9321666667, -76.9436833333, 142493.51, 255966.58, 0.01},
                {"<Projection Type='LDP' Name='Texas South Central'><CP>27.8333333333</CP><CM>-99</CM><FE>2000000</FE><FN>0</FN><SP1>28.3833333333</SP1><SP2>30.2833333333</SP2></Projection>",
                    20925832.164, 294.9786982, 28.5, -96, 254759.8, 2963503.91, 0.01},
                {"<Projection Type='AE' Name='Yap'><CP>9.5467083333</CP><CM>138.1687444444</CM><FE>40000</FE><FN>60000</FN></Projection>",
                    6378206.4, 294.9786982, 9.5965258333, 138.19303, 65509.82, 42665.9, 0.01}}
        End Get
    End Property

    <Theory, MemberData(NameOf(PublishedExamples))>
    Public Sub ProjectionFormula_PublishedExample_ForwardGivesItAndInverseReturnsThePoint(projection As String, a As Double, invF As Double,
                                                                                       lat As Double, lon As Double, north As Double, east As Double, tol As Double)
        ' The ellipsoid is built inline from a and 1/f, not taken from the catalogue, so each
        ' example uses its own ellipsoid.
        Dim ell As New XEllipsoid With {.EllipsoidName = "E", .SemiMajorAxis = a, .InverseFlattening = invF}
        ' The row's XML text is parsed into an element and passed straight to the same factory the
        ' catalogue uses.
        Dim formula = XProjection.CreateXmlProjection(XElement.Parse(projection)).GetProjectionFormula(ell.CreateEllipsoidObject)

        ' The point is given in degrees at height 0, and converting it through the formula gives
        ' grid coordinates.
        Dim ne = New Coordinates.GeodeticCoord(lat, lon, 0, Coordinates.GeodeticCoord.Unit.Degrees).Convert(formula)
        ' Checking the difference against −tol to tol applies a symmetric tolerance in grid units.
        Assert.InRange(ne.Northing - north, -tol, tol)
        Assert.InRange(ne.Easting - east, -tol, tol)

        ' Converting the grid coordinate with the same formula runs the inverse. Nine decimals of
        ' a degree is about 0.1 mm on the ground.
        Dim back = ne.Convert(formula)
        Assert.Equal(lat, back.Latitude(Coordinates.GeodeticCoord.Unit.Degrees), 9)
        Assert.Equal(lon, back.Longitude(Coordinates.GeodeticCoord.Unit.Degrees), 9)
    End Sub

    <Fact>
    Public Sub LambertSingleParallel_WithAScaleFactor_PutsItsOriginOnTheFalseOrigin()
        Dim ell As New XEllipsoid With {.EllipsoidName = "E", .SemiMajorAxis = 6378206.4, .InverseFlattening = 294.9786982}
        ' These are the LSP example's parameters with the scale factor changed to 0.9999.
        Dim formula = XProjection.CreateXmlProjection(XElement.Parse("<Projection Type='LSP' Name='L'><CP>18</CP><CM>-77</CM><FE>250000</FE><FN>150000</FN><SF>0.9999</SF></Projection>")).GetProjectionFormula(ell.CreateEllipsoidObject)
        Dim ne = New Coordinates.GeodeticCoord(18, -77, 0, Coordinates.GeodeticCoord.Unit.Degrees).Convert(formula)
        ' At the projection's own origin, 18°N 77°W, the result must equal the false northing and
        ' false easting to the millimetre, whatever the scale.
        Assert.Equal(150000, ne.Northing, 3)
        Assert.Equal(250000, ne.Easting, 3)
    End Sub
End Class
