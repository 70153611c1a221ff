' Runs the main MDI window, which hosts open network projects as child forms and routes every
' ribbon and orb-menu command to the active child through the INetistProject interface, or through
' the concrete GeoProject or DodosProject type where behaviour differs. Opening, creating and
' closing a project all feed one path: LoadProject builds and shows the child, UpdateRecents
' rewrites the recent-files list and menu, and MdiProjectOpened registers the child in the
' window-switch menu, which MdiProjectClosing later trims. Several ribbon buttons keep their
' current choice in their Tag (mouse mode, adjustment type), and later handlers read it back, so
' the Tags set in the Load handler must be in place before those handlers run. Recent files
' persist as a plain text file beside the executable, one path per line, oldest first.
Imports System.Globalization

Imports System.IO
Public Class MainFormV2

    ' On Form Loaded
    Private Sub MainFormV2_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        'Set default project path
        ' Mono saves an untouched default as empty, so an empty setting takes the setting's own default.
        If My.Settings.DefaultFilePath = "" Then
            ' Under Mono an untouched setting is saved as an empty string, so the default declared
            ' in the settings schema is copied back in.
            My.Settings.DefaultFilePath = CStr(My.Settings.Properties("DefaultFilePath").DefaultValue)
        End If
        'Set Culture to US
        Application.CurrentCulture = New CultureInfo("EN-US")

        'Add recent files to rib_menu
        Dim recents As List(Of String) = ReadRecentFiles()

        ' The file lists paths oldest first, so walking it backwards puts the most recently used
        ' project at the top of the orb menu.
        For i = recents.Count - 1 To 0 Step -1
            'This is the right order
            Dim newMenuItem As New RibbonOrbRecentItem(recents(i))
            AddHandler newMenuItem.Click, AddressOf RecentFilesMenuItem_Clicked
            rib_main.OrbDropDown.RecentItems.Add(newMenuItem)
        Next

        'Set ribbontab mouse on down up
        ribbtn_navig_pan.Tag = NetView.MouseMode.Pan
        ribbtn_navig_zoomIn.Tag = NetView.MouseMode.ZoomIn
        ribbtn_navig_zoomOut.Tag = NetView.MouseMode.ZoomOut
        ' Calling the drop-down handler directly selects Pan at startup, giving the split button
        ' its image, text and a valid Tag before any project opens.
        ribbtn_navig_mouse_DropDownItemClicked(Nothing, New RibbonItemEventArgs(ribbtn_navig_pan))
        'Set ribbontab for adj types
        ribbtn_adjust_knownCoords.Tag = INetistProject.AdjustmentType.Normal
        ribbtn_adjust_inner.Tag = INetistProject.AdjustmentType.Inner
        ribbtn_adjust_partialInner.Tag = INetistProject.AdjustmentType.SemiInner
        'Add this here in order to set the images for the rib_adjusment tab
        ribbtn_adjust_knownCoords.PerformClick()

    End Sub

    ''' <summary>
    ''' Shows an error box and returns False when no project window is active, so command handlers
    ''' can simply return.
    ''' </summary>
    Private Function ActiveProjectExists() As Boolean
        If Me.ActiveMdiChild Is Nothing Then
            MessageBox.Show("No active project.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Must run while the newly opened project is the active MDI child, because that form is the
    ''' one hooked and listed. The closing hook lets the switch menu drop the form's entry.
    ''' </summary>
    Private Sub MdiProjectOpened()
        'When a new project opens... perform various actions.
        Dim activeframe As Form = Me.ActiveMdiChild
        'Add Neccessary Events Handlers
        AddHandler activeframe.FormClosing, New FormClosingEventHandler(AddressOf MdiProjectClosing)
        'add to switch windows menu
        Dim projNo = 1
        ' The entry's Tag is the project form itself; both the renaming loops and the switch
        ' handler rely on every entry's Tag being such a form.
        Dim newWinItem As New RibbonButton
        newWinItem.Tag = activeframe
        ribbtn_windows_switch.DropDownItems.Add(newWinItem)
        ' All entries are renumbered from 1 each time, so the labels stay sequential, e.g. "1 -
        ' A", "2 - B", "3 - C".
        For Each itm As RibbonButton In ribbtn_windows_switch.DropDownItems
            itm.Text = String.Format("{0} - {1}", projNo, DirectCast(itm.Tag, INetistProject).ProjectName)
            projNo += 1
        Next
        'Set default mouse move
        CType(activeframe, INetistProject).NetworkView.CurrentMouseMode = CInt(ribbtn_navig_mouse.Tag)
    End Sub
    ''' <summary>
    ''' Runs for every project form as it closes and matches the menu entry by reference to the
    ''' closing form.
    ''' </summary>
    Private Sub MdiProjectClosing(sender As Object, e As FormClosingEventArgs)
        'remove form from windows switch
        Dim toRemove = ribbtn_windows_switch.DropDownItems.Where(Function(x) x.Tag Is sender).FirstOrDefault
        If toRemove IsNot Nothing Then
            ribbtn_windows_switch.DropDownItems.Remove(toRemove)
            ' After removal the rest are renumbered, so closing the second of three windows leaves
            ' labels 1 and 2.
            Dim projNo = 1
            For Each itm As RibbonButton In ribbtn_windows_switch.DropDownItems
                itm.Text = String.Format("{0} - {1}", projNo, DirectCast(itm.Tag, INetistProject).ProjectName)
                projNo += 1
            Next
        End If
    End Sub
    ''' <summary>
    ''' filePath is the project path without the .nex extension, as produced by the load and
    ''' recent-file handlers.
    ''' </summary>
    Private Sub LoadProject(filePath As String)

        Dim newNetistOptions As NetistOptions
        Try
            ' Only null-reference, XML and IO failures while reading the options are reported to
            ' the user; any other exception propagates.
            newNetistOptions = New NetistOptions(filePath)

        Catch ex As NullReferenceException
            MsgBox("Corrupted File", MsgBoxStyle.Critical, "Nex File")
            Return
        Catch ex As Xml.XmlException
            MsgBox("Corrupted File", MsgBoxStyle.Critical, "Nex File")
            Return
        Catch ex As IOException
            MsgBox("Invalid File", MsgBoxStyle.Critical, "Nex File")
            Return
        End Try

        Dim newProject As INetistProject
        ' The options decide the project class: Vertical projects open as DodosProject and every
        ' other type opens as GeoProject.
        Select Case newNetistOptions.NetistProjectType
            Case NetistOptions.ProjectType.Vertical
                newProject = New DodosProject(filePath, Me, newNetistOptions)
            Case Else
                newProject = New GeoProject(filePath, Me, newNetistOptions)
        End Select

        ' The form is shown before its data is loaded; showing it also makes it the active MDI
        ' child, which MdiProjectOpened relies on at the end.
        DirectCast(newProject, Form).Show()

        newProject.LoadNetistProject()
        UpdateRecents(filePath)
        MdiProjectOpened()

    End Sub
    ' ORB FRAME
    Private Sub orbbtn_new_Click(ByVal sender As Object, ByVal e As EventArgs) Handles orbbtn_new.Click
        'Check for projects location
        Dim defFolder As String = My.Settings.DefaultFilePath
        ' The default projects folder is created on demand so the new-project dialog has a place
        ' to save.
        If Directory.Exists(defFolder) = False Then
            Directory.CreateDirectory(defFolder)
        End If
        Using newProjForm As New AddNewProject()
            ' Cancelling leaves recents and menus untouched; on OK the dialog's ProjectPath goes
            ' into the recents list.
            If newProjForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                UpdateRecents(newProjForm.ProjectPath)
            Else
                Return
            End If
        End Using
        'Ask if should enter projection system mode
        If MessageBox.Show("Do you want to define project options?", "Netist", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The options editor is invoked through its click handler, so it also performs the
            ' active-project check.
            ribbtn_options_edit_Click(Me, New EventArgs)
        End If

        'Set default mouse move
        MdiProjectOpened()

    End Sub
    Private Sub orbbtn_load_Click(ByVal sender As Object, ByVal e As EventArgs) Handles orbbtn_load.Click
        Dim filename As String
        Using OpenFD As OpenFileDialog = New OpenFileDialog
            OpenFD.Filter = "Netist File (*.nex) | *.nex"
            OpenFD.InitialDirectory = My.Settings.DefaultFilePath
            If OpenFD.ShowDialog = Windows.Forms.DialogResult.Cancel Then Return
            ' The extension is stripped, e.g. "C:\Nets\site.nex" becomes "C:\Nets\site", because
            ' open projects store their path without it.
            filename = Path.Combine(Path.GetDirectoryName(OpenFD.FileName), Path.GetFileNameWithoutExtension(OpenFD.FileName))
        End Using

        ' Each MDI child is treated as an INetistProject; a project whose stored path equals the
        ' chosen one is not opened twice.
        For Each projectForm As INetistProject In Me.MdiChildren

            If projectForm.ProjectFilePath = filename Then
                MsgBox("Project Already Open!", MsgBoxStyle.Exclamation)
                Return
            End If
        Next
        LoadProject(filename)
    End Sub
    Private Sub orbbtn_save_Click(ByVal sender As Object, ByVal e As EventArgs) Handles orbbtn_save.Click
        If Not ActiveProjectExists() Then Return
        CType(Me.ActiveMdiChild, INetistProject).SaveNetistProject()
    End Sub
    Private Sub orbbtn_saveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles orbbtn_saveAs.Click
        If Not ActiveProjectExists() Then Return
        ' filename stays empty when the dialog returns no name; a cancelled dialog returns before
        ' it is used.
        Dim filename As String = ""
        Dim result As DialogResult
        Using FileSaveD As New SaveFileDialog
            FileSaveD.Filter = "Netist File|*.nex"
            result = FileSaveD.ShowDialog()
            If FileSaveD.FileName <> "" Then
                ' As with loading, the path is stored without its .nex extension.
                filename = Path.Combine(Path.GetDirectoryName(FileSaveD.FileName), Path.GetFileNameWithoutExtension(FileSaveD.FileName))
            End If
        End Using
        If result = Windows.Forms.DialogResult.Cancel Then Return
        Dim oldframe = CType(Me.ActiveMdiChild, INetistProject)
        ' Save As only repoints the active project at the new path and saves; the window stays the
        ' same.
        oldframe.ProjectFilePath = filename
        oldframe.SaveNetistProject()
    End Sub
    Private Sub orbbtn_close_Click(ByVal sender As Object, ByVal e As EventArgs) Handles orbbtn_close.Click
        If Not ActiveProjectExists() Then Return
        Me.ActiveMdiChild.Close()
    End Sub
    Private Sub orbbtn_info_Click(ByVal sender As Object, ByVal e As EventArgs) Handles orbbtn_info.Click
        About_Netist.StartPosition = FormStartPosition.CenterParent
        About_Netist.ShowDialog()
    End Sub
    Private Sub orbbtn_exit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles orbbtn_exit.Click
        Me.Close()
    End Sub
    Private Sub UpdateRecents(projectName As String)
        'Updates recent menues
        Dim MAX_RECENTS As Integer = 5
        Dim orbItems = rib_main.OrbDropDown.RecentItems
        ' Existing menu items are disposed before clearing, since the menu is rebuilt from the
        ' file below.
        For i = orbItems.Count - 1 To 0 Step -1
            orbItems(i).Dispose()
        Next
        orbItems.Clear()
        Dim recents As List(Of String) = ReadRecentFiles()
        ' A project already listed moves to the end, the newest slot: [a,b,c,d] with b opened
        ' becomes [a,c,d,b].
        If recents.Contains(projectName) Then
            'Move project to last used spot
            recents.RemoveAt(recents.IndexOf(projectName))
            recents.Insert(recents.Count, projectName)
        Else
            recents.Add(projectName)
        End If

        Dim rcntno As Integer = recents.Count
        ' Only the oldest entry (index 0) is dropped, enough when one new path has pushed a
        ' five-entry list to six: [a,b,c,d,e] plus f gives [b,c,d,e,f].
        If rcntno > MAX_RECENTS Then
            recents.RemoveAt(0)
            rcntno = MAX_RECENTS
        End If

        ' Built newest first, matching the order used at startup.
        For i = rcntno - 1 To 0 Step -1
            Dim newMenuItem As New RibbonOrbRecentItem(recents(i))
            AddHandler newMenuItem.Click, AddressOf RecentFilesMenuItem_Clicked
            rib_main.OrbDropDown.RecentItems.Add(newMenuItem)
        Next

        ' The list is written oldest first so ReadRecentFiles and the reverse loops agree on the
        ' order.
        WriteRecentFiles(recents)
    End Sub
    Private Function ReadRecentFiles() As List(Of String)
        ' Reads and Returns Recent Files from the recentFiles.txt
        Dim outlist As New List(Of String)
        ' The file sits in the application's base directory; StreamReader throws if it does not
        ' exist.
        Using fReader As New StreamReader(AppDomain.CurrentDomain.BaseDirectory & "\RecentFiles.txt")

            Do While Not fReader.EndOfStream
                outlist.Add(fReader.ReadLine)
            Loop

        End Using
        Return outlist
    End Function
    Private Sub WriteRecentFiles(list As List(Of String))
        ' Writes Recent Files to the recentFiles.txt

        Using fWriter As New StreamWriter(AppDomain.CurrentDomain.BaseDirectory & "\RecentFiles.txt", False)
            For Each itm In list
                fWriter.WriteLine(itm)
            Next
        End Using
    End Sub
    Private Sub RecentFilesMenuItem_Clicked(sender As Object, e As EventArgs)
        ' The menu item's text is the stored project path, without extension, so it can be passed
        ' straight to LoadProject.
        Dim fileName As String = CType(sender, RibbonOrbRecentItem).Text
        For Each projectForm As INetistProject In Me.MdiChildren

            If projectForm.ProjectFilePath = fileName Then
                MsgBox("Project Already Open",,)
                Return
            End If
        Next
        LoadProject(fileName)
    End Sub
    ' NETWORK FRAME
    Private Sub ribbtn_project_new_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_project_new.Click
        ' The project-tab buttons reuse the orb handlers, so both menus behave identically.
        orbbtn_new_Click(sender, e)

    End Sub
    Private Sub ribbtn_project_load_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_project_load.Click
        orbbtn_load_Click(sender, e)
    End Sub
    Private Sub ribbtn_project_save_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_project_save.Click
        orbbtn_save_Click(sender, e)
    End Sub
    Private Sub ribbtn_navig_extends_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_navig_extends.Click
        If Me.ActiveMdiChild IsNot Nothing Then
            ' Passing True to DrawExtends for the active project's network view.
            CType(Me.ActiveMdiChild, INetistProject).NetworkView.DrawExtends(True)
        End If

    End Sub
    Private Sub ribbtn_navig_mouse_DropDownItemClicked(sender As Object, e As RibbonItemEventArgs) Handles ribbtn_navig_mouse.DropDownItemClicked
        ' The split button takes on the chosen item's look and Tag, so it always shows the current
        ' mouse mode.
        ribbtn_navig_mouse.Image = e.Item.Image
        ribbtn_navig_mouse.SmallImage = e.Item.Image
        ribbtn_navig_mouse.Text = e.Item.Text
        ribbtn_navig_mouse.Tag = e.Item.Tag
        'Set Active Form Mouse Wheel
        If Me.ActiveMdiChild IsNot Nothing Then
            ' The new mode goes to every open project, not only the active one, keeping all
            ' windows consistent.
            For Each projectForm As INetistProject In Me.MdiChildren
                projectForm.NetworkView.CurrentMouseMode = CInt(e.Item.Tag)
            Next
        End If
    End Sub
    Private Sub ribbtn_fData_edit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_fData_edit.Click
        If Not ActiveProjectExists() Then Return
        ' ShowData is called on the concrete class, so a child that is neither type does nothing
        ' here.
        If TypeOf Me.ActiveMdiChild Is GeoProject Then
            CType(Me.ActiveMdiChild, GeoProject).ShowData()
        ElseIf TypeOf Me.ActiveMdiChild Is DodosProject Then
            CType(Me.ActiveMdiChild, DodosProject).ShowData()
        End If

    End Sub
    Private Sub ribbtn_fData_importTxt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_fData_importTxt.Click
        If Not ActiveProjectExists() Then Return
        CType(Me.ActiveMdiChild, INetistProject).ImportFile(INetistProject.InputFileType.Text)
    End Sub
    Private Sub ribbtn_fData_importXls_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_fData_importXls.Click
        If Not ActiveProjectExists() Then Return
        CType(Me.ActiveMdiChild, INetistProject).ImportFile(INetistProject.InputFileType.Excel)

    End Sub
    Private Sub ribbtn_fData_xlsTemplate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_fData_xlsTemplate.Click
        If Not ActiveProjectExists() Then Return
        Using SaveD As New SaveFileDialog()
            SaveD.Filter = "Excel(2007) files (*.xlsx)|*.xlsx|Excel files (*.xls)|*.xls"
            If Not SaveD.ShowDialog() = DialogResult.OK Then Return
            ' An existing file is deleted first; if it is locked the IOException is reported and
            ' the export stops.
            If File.Exists(SaveD.FileName) Then
                Try
                    File.Delete(SaveD.FileName)
                Catch ex As IOException
                    MsgBox("Specified file is used by an application. It can not be overwritten.", MsgBoxStyle.Critical, "File Access Error")
                    Return
                End Try
            End If
            ' Constructing ExcelTemplates with the project and target path is the whole export
            ' step here; the instance is not kept. Any child that is not a DodosProject is cast to
            ' GeoProject.
            If TypeOf Me.ActiveMdiChild Is DodosProject Then
                Dim temp = New ExcelTemplates(CType(Me.ActiveMdiChild, DodosProject), SaveD.FileName)
            Else
                Dim temp = New ExcelTemplates(CType(Me.ActiveMdiChild, GeoProject), SaveD.FileName)
            End If
        End Using

    End Sub

    ' OPTIONS FRAME
    Private Sub ribbtn_options_edit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_options_edit.Click
        If Not ActiveProjectExists() Then Return
        ' The options form receives both the project's options object and the project itself, and
        ' runs modally.
        Using OptionsForm As New OptionsForm(CType(Me.ActiveMdiChild, INetistProject).ProjectOptions, CType(Me.ActiveMdiChild, INetistProject))
            OptionsForm.ShowDialog()
        End Using

    End Sub
    Private Sub ribbtn_options_mapProjections_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_options_mapProjections.Click
        ' The shared form is shown modeless and owned by the main window, then switched to the
        ' requested tab.
        EllipsoidAndProjectionForm.Show(Me)
        EllipsoidAndProjectionForm.ChangeTab(XmlNetistFiles.XmlFilesPE.DataType.Projections)
    End Sub
    Private Sub ribbtn_options_refEllipsoids_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_options_refEllipsoids.Click
        EllipsoidAndProjectionForm.Show(Me)
        EllipsoidAndProjectionForm.ChangeTab(XmlNetistFiles.XmlFilesPE.DataType.Ellipsoids)
    End Sub

    ' VIEW FRAME
    Private Sub ribbtn_netView_appearance_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_netView_appearance.Click
        Using NetViewOptionsForm As New NetViewOptionsForm()
            ' The dialog is owned by the active project window when one exists, otherwise by the
            ' main window.
            If Me.ActiveMdiChild Is Nothing Then
                NetViewOptionsForm.ShowDialog(Me)
            Else
                NetViewOptionsForm.ShowDialog(Me.ActiveMdiChild)
            End If
        End Using

    End Sub
    Private Sub ribbtn_windows_switch_DropDownItemClicked(sender As Object, e As RibbonItemEventArgs) Handles ribbtn_windows_switch.DropDownItemClicked
        ' The entry's Tag is the project form stored by MdiProjectOpened.
        Dim form As Form = CType(e.Item.Tag, Form)
        form.BringToFront()
    End Sub
    Private Sub ribbtn_windows_cascade_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_windows_cascade.Click
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub
    Private Sub ribbtn_windows_horizontal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_windows_horizontal.Click
        Me.LayoutMdi(MdiLayout.TileHorizontal)

    End Sub
    Private Sub ribbtn_windows_vertical_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_windows_vertical.Click
        Me.LayoutMdi(MdiLayout.TileVertical)
    End Sub

    ' PROCESS FRAME
    Private Sub ribbtn_adjust_begin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_adjust_begin.Click
        If Not ActiveProjectExists() Then Return
        ' The Tag holds the AdjustmentType last copied by the adjustment-type click handler, first
        ' set at startup.
        CType(Me.ActiveMdiChild, INetistProject).Adjust(CInt(ribbtn_adjust_begin.Tag))
    End Sub
    ''' <summary>
    ''' Shared by all three adjustment-type buttons. If none is checked, the clicked one is checked,
    ''' which happens on the PerformClick at startup.
    ''' </summary>
    Private Sub ribbtn_adjust_knownCoords_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_adjust_knownCoords.Click, ribbtn_adjust_inner.Click, ribbtn_adjust_partialInner.Click
        Dim cntrl As RibbonButton
        cntrl = CType(sender, RibbonButton)
        If Not (ribbtn_adjust_knownCoords.Checked Or ribbtn_adjust_inner.Checked Or ribbtn_adjust_partialInner.Checked) Then
            cntrl.Checked = True
        End If
        ' The begin button copies the chosen type's images and Tag, so starting an adjustment uses
        ' the type shown.
        ribbtn_adjust_begin.Image = cntrl.Image
        ribbtn_adjust_begin.SmallImage = cntrl.SmallImage
        ribbtn_adjust_begin.Tag = cntrl.Tag
    End Sub
    Private Sub ribbtn_neqs_exportTxt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_neqs_exportTxt.Click
        Dim SaveD As SaveFileDialog
        If Not ActiveProjectExists() Then Return
        SaveD = New SaveFileDialog()
        Using SaveD
            SaveD.Filter = "Text files (*.txt)|*.txt"
            If SaveD.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Levelling (DodosProject) and geodetic (GeoProject) projects use different
                ' normal-equation exporters.
                If TypeOf Me.ActiveMdiChild Is DodosProject Then
                    Dim nqsExp As New NQLevellingExporter(CType(Me.ActiveMdiChild, DodosProject))
                    ' When checkingDB is set, the first adjustment phase runs before the normal
                    ' equations are exported.
                    If nqsExp.checkingDB Then
                        nqsExp.AdjustPhase1()
                    End If
                    nqsExp.ExportNqsText(SaveD.FileName)
                ElseIf TypeOf Me.ActiveMdiChild Is GeoProject Then
                    Dim nqsExp As New NetistFull.Adjustment.NormalEquationsExporter(CType(Me.ActiveMdiChild, GeoProject))
                    nqsExp.WriteNQsToText(SaveD.FileName)
                End If

            End If
        End Using
    End Sub
    Private Sub ribbtn_neqs_exportXls_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_neqs_exportXls.Click
        If Not ActiveProjectExists() Then Return
        Dim fileName As String
        ' The dialog is closed before the file work; only the chosen path is kept.
        Using SaveD As New SaveFileDialog()
            SaveD.Filter = "Excel(2007) files (*.xlsx)|*.xlsx|Excel files (*.xls)|*.xls"
            If Not SaveD.ShowDialog() = DialogResult.OK Then Return
            fileName = SaveD.FileName
        End Using
        ' Same overwrite rule as the template export: a locked file is reported and nothing is
        ' written.
        If File.Exists(fileName) Then
            Try
                File.Delete(fileName)
            Catch ex As IOException
                MsgBox("Specified file is used by an application. It can not be overwritten.", MsgBoxStyle.Critical, "File Access Error")
                Return
            End Try
        End If
        ' Same dispatch as the text export, writing Excel output instead.
        If TypeOf Me.ActiveMdiChild Is DodosProject Then
            Dim nqsExp As New NQLevellingExporter(CType(Me.ActiveMdiChild, DodosProject))
            If nqsExp.checkingDB Then
                nqsExp.AdjustPhase1()
            End If
            nqsExp.ExportNqsExcel(fileName)
        ElseIf TypeOf Me.ActiveMdiChild Is GeoProject Then
            Dim nqsExp As New NetistFull.Adjustment.NormalEquationsExporter(CType(Me.ActiveMdiChild, GeoProject))
            nqsExp.WriteNQsToExcel(fileName)
        End If
    End Sub

    Private Sub ribbtn_calculations_approx_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_calculations_approx.Click
        If Not ActiveProjectExists() Then Return
        ' Approximation runs on whatever project window is active.
        CType(Me.ActiveMdiChild, INetistProject).Approximate()
    End Sub
    Private Sub ribbtn_calculations_geoid_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_calculations_geoid.Click
        If Not ActiveProjectExists() Then Return
        ' Geoid interpolation is left entirely to the active project.
        CType(Me.ActiveMdiChild, INetistProject).GeoidInterpolation()
    End Sub


    'VCE
    Private Sub ribbtn_calculations_vce_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ribbtn_calculations_vce.Click
        If Not ActiveProjectExists() Then Return

        ' Variance component estimation is delegated to the active project through the interface.
        Dim proj = CType(Me.ActiveMdiChild, INetistProject)
        proj.VarianceComponentEstimation()
    End Sub
End Class
