Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports NetistFull.NetistDb
Imports Xunit

' Mono's WinForms is not safe to drive from two test threads at once.
<Collection("WinForms")>
Public Class ProjectJobsTests

    ''' <summary>
    ''' Each call makes a unique temp folder; the tests that use it delete it recursively at the
    ''' end.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "jobs_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' The row is added to the dataset and returned, so observations can point at its StationId.
    ''' </summary>
    Private Shared Function Station(ds As NetistDataSet, name As String, north As Double, east As Double) As StationRow
        Dim s = ds.Stations.GetNewStation()
        s.Name = name : s.Coordinate1 = north : s.Coordinate2 = east
        ds.Stations.Add(s)
        Return s
    End Function

    ''' <summary>
    ''' The azimuth value is fixed at 50. IsSelected is the flag that the adjustment reader and the
    ''' saved-data filters check.
    ''' </summary>
    Private Shared Function Azimuth(ds As NetistDataSet, at As StationRow, target As StationRow, selected As Boolean) As AzimuthSetRow
        Dim az = ds.AzimuthSets.GetNewAzimuthSet()
        az.AtStationId = at.StationId : az.TargetStationId = target.StationId
        az.AzimuthValue = 50 : az.IsSelected = selected
        ds.AzimuthSets.Add(az)
        Return az
    End Function

    ' The dialog's controls are Private WithEvents properties.
    Private Shared Function Ctl(Of T)(form As Form, name As String) As T
        ' GetProperty returns Nothing for an unknown name, and GetValue then throws, so a misspelt
        ' control name fails the test.
        Return CType(form.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    ' The New Project dialog's Ok, for each of its four types, in the combo's order.
    <Fact>
    Public Sub NewProject_EachType_HasNexAndDatabaseAndReopensWithTheSameOptions()
        ' All four projects share one folder, and each goes in its own subfolder p0 to p3.
        Dim dir = NewFolder()
        Dim types = {NetistOptions.ProjectType.Vertical, NetistOptions.ProjectType.Horizontal, NetistOptions.ProjectType.Local3d, NetistOptions.ProjectType.Geodetic}
        For i = 0 To 3
            Using dlg As New AddNewProject()
                dlg.Show()
                Ctl(Of TextBox)(dlg, "txtbox_directory").Text = dir
                Ctl(Of TextBox)(dlg, "txtbox_name").Text = "p" & i
                ' The combo index i matches types(i), so the Vertical project is always index 0.
                Ctl(Of ComboBox)(dlg, "cbox_type").SelectedIndex = i
                Ctl(Of Button)(dlg, "btn_ok").PerformClick()
                Assert.Equal(DialogResult.OK, dlg.DialogResult)
                ' Ok opens the new project as a form that implements INetistProject. It is found
                ' among the open forms by the path the dialog reports.
                Dim prj = Application.OpenForms.OfType(Of INetistProject).Single(Function(p) p.ProjectFilePath = dlg.ProjectPath)
                ' The dialog makes folder pi with files named pi inside it. This is the path
                ' without extension.
                Dim files = Path.Combine(dir, "p" & i, "p" & i)
                Assert.True(File.Exists(files & ".nex"))
                ' Levelling projects work on the .ndb; geodetic ones on the .nwd working copy until Save.
                Assert.True(File.Exists(files & If(i = 0, ".ndb", ".nwd")))
                Dim reread As New NetistOptions(dlg.ProjectPath)
                Assert.Equal(types(i), reread.NetistProjectType)
                Assert.Equal({prj.ProjectOptions.UsedCoordinateType, prj.ProjectOptions.HeightMode}, {reread.UsedCoordinateType, reread.HeightMode})
                Assert.Equal(prj.ProjectOptions.UsedEllipsoid.EllipsoidName, reread.UsedEllipsoid.EllipsoidName)
                ' Only the Vertical type opens as a DodosProject; the other three open as
                ' GeoProject.
                Assert.Equal(If(i = 0, GetType(DodosProject), GetType(GeoProject)), prj.GetType())
                CType(prj, Form).Close()
                ' Closing an unchanged geodetic project removes its working copy.
                Assert.False(File.Exists(files & ".nwd"))
            End Using
        Next
        Directory.Delete(dir, True)
    End Sub

    ' From the second start on: Mono saves the untouched projects folder setting empty, and
    ' the start's fallback must be a folder where New Project can make the project.
    <Fact>
    Public Sub NewProject_AfterTheProjectsFolderWasSavedEmpty_IsMadeInTheStartsFallback()
        ' The user settings object is shared by the whole process, so the folder setting is
        ' cleared here and put back in Finally for the other tests.
        Dim settings = NetistFull.My.MySettings.Default
        Dim saved = settings.DefaultFilePath
        settings.DefaultFilePath = ""
        Try
            ' The directory box is left as the dialog fills it, so the project goes wherever the
            ' cleared setting's fallback points.
            Using form As New MainFormV2(), dlg As New AddNewProject()
                form.Show()
                dlg.Show()
                ' The GUID name keeps repeated runs from colliding in the shared fallback folder.
                Ctl(Of TextBox)(dlg, "txtbox_name").Text = "new_" & Guid.NewGuid().ToString("N")
                Ctl(Of Button)(dlg, "btn_ok").PerformClick()
                Assert.True(File.Exists(dlg.ProjectPath & ".nex") AndAlso File.Exists(dlg.ProjectPath & ".ndb"))
                Application.OpenForms.OfType(Of DodosProject).Single(Function(p) p.ProjectFilePath = dlg.ProjectPath).Close()
                ' Only the new project's own folder is deleted, not the fallback folder that holds
                ' it.
                Directory.Delete(Path.GetDirectoryName(dlg.ProjectPath), True)
                form.Close()
            End Using
        Finally
            settings.DefaultFilePath = saved
        End Try
    End Sub

    ' Load of a project made with New finds it open, whichever way each built its path.
    <Fact>
    Public Sub Load_OfAProjectMadeWithNew_FindsItAlreadyOpen()
        Dim dir = NewFolder()
        Using form As New MainFormV2(), dlg As New AddNewProject()
            form.Show()
            ' The main form owns the dialog, so the new project opens as its MDI child.
            dlg.Show(form)
            Ctl(Of TextBox)(dlg, "txtbox_directory").Text = dir
            Ctl(Of TextBox)(dlg, "txtbox_name").Text = "p"
            Ctl(Of Button)(dlg, "btn_ok").PerformClick()
            ' Load answers two prompts, the file chosen and then an OK, for the project that is
            ' already open.
            Assert.Equal(2, Answering(AddressOf form.ribbtn_project_load.PerformClick, Path.Combine(dir, "p", "p.nex"), "OK").Count)
            ' Only one MDI child remains, so Load did not open the project a second time.
            Assert.Single(form.MdiChildren)
            form.Close()
        End Using
        Directory.Delete(dir, True)
    End Sub

    ' Exit answered No on one changed project and Cancel on the next keeps both open
    ' with their working copies; these go only when the windows really close.
    <Fact>
    Public Sub Exit_CancelledAtTheSecondProject_KeepsBothWorkingCopies()
        Dim dir = NewFolder()
        Using form As New MainFormV2()
            form.Show()
            ' Both projects are MDI children of the main form, so closing the form asks about each
            ' one.
            Dim prjs = {"a", "b"}.Select(Function(n) New GeoProject(Path.Combine(dir, n), form, New NetistOptions(NetistOptions.ProjectType.Horizontal))).ToList
            For Each prj In prjs
                prj.Show()
                Dim ds = prj.DataBaseEditor.LoadDataBase()
                Station(ds, "A", 5000, 1000)
                ' Writing a station gives each project unsaved changes and a .nwd working copy.
                prj.DataBaseEditor.UpdateDatabase(ds)
            Next
            ' Closing asks once per changed project. No skips saving the first project, and Cancel
            ' on the second stops the exit, so exactly two prompts appear.
            Assert.Equal(2, Answering(AddressOf form.Close, "No", "Cancel").Count)
            For Each prj In prjs
                Assert.True(File.Exists(prj.ProjectFilePath & ".nwd"))
                ' Saving clears the changes, so the next Close asks nothing.
                prj.SaveNetistProject()
            Next
            form.Close()
            ' Once the windows really close, both working copies are gone.
            Assert.Equal({False, False}, prjs.Select(Function(p) File.Exists(p.ProjectFilePath & ".nwd")))
        End Using
        Directory.Delete(dir, True)
    End Sub

    ' Data written through the editor, saved, and read back by a new project on the same path.
    <Fact>
    Public Sub GeodeticData_SavedAndReopened_IsReadBackAndDrawn()
        Dim path = IO.Path.Combine(NewFolder(), "g")
        Dim opts As New NetistOptions(NetistOptions.ProjectType.Horizontal)
        Using prj As New GeoProject(path, Nothing, opts)
            Dim ds = prj.DataBaseEditor.LoadDataBase()
            Dim a = Station(ds, "A", 5000, 1000), b = Station(ds, "B", 5200, 1800)
            Azimuth(ds, a, b, True)
            prj.DataBaseEditor.UpdateDatabase(ds)
            ' The write through the editor marks the project as changed, and the save clears the
            ' flag.
            Assert.True(prj.HasChanges)
            prj.SaveNetistProject()
            Assert.False(prj.HasChanges)
        End Using
        ' The second project takes its options from the .nex the first one saved on the same path.
        Using prj As New GeoProject(path, Nothing, New NetistOptions(path))
            prj.LoadNetistProject()
            ' Loading fills the network view with both stations drawn as points.
            Assert.Equal({"A", "B"}, prj.NetworkView.StationPoints.Values.Select(Function(s) s.Name).OrderBy(Function(n) n))
            ' The single azimuth between A and B is drawn as one observation line.
            Assert.Single(prj.NetworkView.ObservationLines)
            Dim back = prj.DataBaseEditor.LoadDataBase()
            ' The DataTable filter finds B, whose Coordinate2 is the easting 1800.
            Assert.Equal(1800.0, back.Stations.Select("NAME='B'").Cast(Of StationRow).Single().Coordinate2)
            Assert.Equal(50.0, back.AzimuthSets(0).AzimuthValue)
        End Using
        Directory.Delete(IO.Path.GetDirectoryName(path), True)
    End Sub

    <Fact>
    Public Sub LevellingData_KeptInTheProjectUntilSave_ThenReadBackWithDisabledObservationLeftOut()
        Dim path = IO.Path.Combine(NewFolder(), "v")
        Using prj As New DodosProject(path, Nothing, New NetistOptions(NetistOptions.ProjectType.Vertical))
            Dim ds = prj.DatabaseData
            Dim a = ds.Stations.GetNewStation1D(), b = ds.Stations.GetNewStation1D()
            ' Station A is known with height 100, and both stations carry latitude and longitude
            ' in degrees.
            a.Name = "A" : a.Known = True : a.Height = 100 : a.Coordinate1 = 38 : a.Coordinate2 = 23.7
            b.Name = "B" : b.Height = 101 : b.Coordinate1 = 38.01 : b.Coordinate2 = 23.7
            ds.Stations.Add(a) : ds.Stations.Add(b)
            ' Two levelling sets from A to B are added, one selected and one not, so a filter on
            ' the selection flag has something to leave out.
            For Each sel In {True, False}
                Dim lev = ds.SpiritLevelling.GetNewLevellingSet()
                lev.AtStationId = a.StationId : lev.TargetStationId = b.StationId : lev.IsSelected = sel
                ds.SpiritLevelling.Add(lev)
            Next
            ' The save writes the in-memory DatabaseData to the .ndb.
            prj.SaveNetistProject()
        End Using
        Using prj As New DodosProject(path, Nothing, New NetistOptions(path))
            prj.LoadNetistProject()
            Assert.Equal(2, prj.NetworkView.StationPoints.Count)
            Dim levs = prj.DatabaseData.SpiritLevelling
            ' Both rows are stored and read back, including the one not selected.
            Assert.Equal(2, levs.Rows.Count)
            ' The filter the levelling adjustment, NEQ export and VCE read with.
            Assert.Single(levs.Select(levs.ColumnSelected.ColumnName & "=1"))
        End Using
        Directory.Delete(IO.Path.GetDirectoryName(path), True)
    End Sub

    ' The geodetic adjustment reader skips SELEC 0 rows.
    <Fact>
    Public Sub DisabledGeodeticObservation_IsLeftOutByTheAdjustmentReader()
        Dim path = IO.Path.Combine(NewFolder(), "d")
        Using prj As New GeoProject(path, Nothing, New NetistOptions(NetistOptions.ProjectType.Horizontal))
            Dim ds = prj.DataBaseEditor.LoadDataBase()
            Dim a = Station(ds, "A", 5000, 1000), b = Station(ds, "B", 5200, 1800)
            Azimuth(ds, a, b, True)
            ' The reverse azimuth is added with IsSelected False, so it is the one the reader must
            ' skip.
            Azimuth(ds, b, a, False)
            prj.DataBaseEditor.UpdateDatabase(ds)
            ' For the Projected2D dimension the reader returns one observation, the selected A to
            ' B azimuth.
            Dim obs = prj.DataBaseEditor.AdjustmentReader.GetDataForAdjustment(Adjustment.Dimension.Projected2D).Observations
            Assert.Single(obs)
        End Using
        Directory.Delete(IO.Path.GetDirectoryName(path), True)
    End Sub

    ' Save As moves the working copy and writes the .nex and .ndb under the new name.
    <Fact>
    Public Sub SaveAs_BothKinds_WriteTheProjectUnderTheNewName()
        Dim dir = NewFolder()
        Dim oldPath = Path.Combine(dir, "old"), newPath = Path.Combine(dir, "new")
        Using prj As New GeoProject(oldPath, Nothing, New NetistOptions(NetistOptions.ProjectType.Geodetic))
            Dim ds = prj.DataBaseEditor.LoadDataBase()
            Station(ds, "A", 38, 23.7)
            prj.DataBaseEditor.UpdateDatabase(ds)
            ' Setting ProjectFilePath before saving is what Save As does.
            prj.ProjectFilePath = newPath
            prj.SaveNetistProject()
            ' The working copy moves, and the .nex and .ndb are written under the new name while
            ' the old .nwd is removed.
            Assert.Equal({False, True, True, True}, {File.Exists(oldPath & ".nwd"), File.Exists(newPath & ".nwd"), File.Exists(newPath & ".nex"), File.Exists(newPath & ".ndb")})
            ' ProjectName follows the file name of the new path.
            Assert.Equal("new", prj.ProjectName)
            Assert.Single(prj.DataBaseEditor.LoadDataBase().Stations.Rows)
        End Using
        Using prj As New DodosProject(oldPath, Nothing, New NetistOptions(NetistOptions.ProjectType.Vertical))
            Dim s = prj.DatabaseData.Stations.GetNewStation1D()
            s.Name = "A"
            prj.DatabaseData.Stations.Add(s)
            ' The levelling project is saved under "newv", apart from the geodetic one, and its
            ' old path never had a save.
            prj.ProjectFilePath = newPath & "v"
            prj.SaveNetistProject()
        End Using
        ' The old levelling database keeps what was saved there (nothing); the new one has the station.
        Using old As New DodosProject(oldPath, Nothing, New NetistOptions(NetistOptions.ProjectType.Vertical)), renamed As New DodosProject(newPath & "v", Nothing, New NetistOptions(newPath & "v"))
            old.LoadNetistProject() : renamed.LoadNetistProject()
            Assert.Equal({0, 1}, {old.DatabaseData.Stations.Rows.Count, renamed.DatabaseData.Stations.Rows.Count})
        End Using
        Directory.Delete(dir, True)
    End Sub

    ' What LoadProject catches as "Corrupted File" / "Invalid File".
    <Fact>
    Public Sub CorruptOrMissingNex_ThrowsWhatLoadProjectCatches()
        Dim dir = NewFolder()
        Dim path = IO.Path.Combine(dir, "c")
        ' The XML ends inside an open element, so the parser throws XmlException.
        File.WriteAllText(path & ".nex", "<Project Type=""Horizontal""><General>")
        Assert.Throws(Of Xml.XmlException)(Function() New NetistOptions(path))
        ' An enum name the reader does not know (case counts) refuses the whole file.
        Dim opts As New NetistOptions(NetistOptions.ProjectType.Horizontal)
        opts.SaveToXml(path)
        File.WriteAllText(path & ".nex", File.ReadAllText(path & ".nex").Replace(">Projected<", ">projected<"))
        Assert.Throws(Of NullReferenceException)(Function() New NetistOptions(path))
        ' A missing element does too; AverageScaleFactor alone is optional.
        opts.SaveToXml(path)
        Dim xdoc = XDocument.Load(path & ".nex")
        ' Only AverageScaleFactor is removed, so the file loads with that option at its default of
        ' 1.0.
        xdoc.Root.Element("General").Element("AverageScaleFactor").Remove()
        xdoc.Save(path & ".nex")
        Assert.Equal(1.0, New NetistOptions(path).AverageScaleFactor)
        ' The same document already lacks AverageScaleFactor. HeightMode is removed as well, and
        ' that file is refused.
        xdoc.Root.Element("General").Element("HeightMode").Remove()
        xdoc.Save(path & ".nex")
        Assert.Throws(Of NullReferenceException)(Function() New NetistOptions(path))
        ' A recent project whose folder is gone: an IOException either way.
        Assert.ThrowsAny(Of IOException)(Function() New NetistOptions(IO.Path.Combine(dir, "gone", "x")))
        ' A folder that does not exist gives DirectoryNotFoundException and a missing .nex gives
        ' FileNotFoundException. ThrowsAny accepts both because each derives from IOException.
        Assert.ThrowsAny(Of IOException)(Function() New NetistOptions(IO.Path.Combine(dir, "x")))
        Directory.Delete(dir, True)
    End Sub

    ' The orb's recent list (MainFormV2.UpdateRecents as Load/New call it).
    <Fact>
    Public Sub RecentProjects_KeepFiveNewestFirst_AndAReopenedOneMovesToTheTop()
        ' RecentFiles.txt sits beside the test assembly. Its text is saved first and put back in
        ' Finally.
        Dim file = AppDomain.CurrentDomain.BaseDirectory & "/RecentFiles.txt"
        Dim saved = IO.File.ReadAllText(file)
        Try
            IO.File.WriteAllText(file, "")
            Using form As New MainFormV2()
                form.Show()
                Dim update = GetType(MainFormV2).GetMethod("UpdateRecents", BindingFlags.NonPublic Or BindingFlags.Instance)
                ' This traces p1 to p6 and then p3 again. Adding p6 pushes out p1, which keeps
                ' five entries. The second p3 is moved to the end, giving p2, p4, p5, p6, p3
                ' oldest first.
                For Each p In {"p1", "p2", "p3", "p4", "p5", "p6", "p3"}
                    update.Invoke(form, {p})
                Next
                Assert.Equal({"p2", "p4", "p5", "p6", "p3"}, IO.File.ReadAllLines(file))
                ' The file lists the oldest entry first, while the orb's menu shows the same five
                ' newest first.
                Assert.Equal({"p3", "p6", "p5", "p4", "p2"}, form.rib_main.OrbDropDown.RecentItems.Select(Function(i) i.Text))
                form.Close()
            End Using
        Finally
            IO.File.WriteAllText(file, saved)
        End Try
    End Sub

End Class
