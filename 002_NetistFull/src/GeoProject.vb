' Hosts one survey network project as an MDI child window that ties together a project options
' object, a database editor owned by this form, and the network view. The constructor stores the
' file path, builds the editor and titles the window from the project type. Loading, importing,
' saving and the computation commands then all go through that editor and options object.
' Adjustment, variance estimation and geoid interpolation each build a helper with this form as
' owner, and open a result window only when the helper did not abort or fail. A save clears
' HasChanges, and closing the window checks it so the user can save, discard or cancel.
Imports NetistFull.Adjustment
Imports System.IO
Imports NetistFull.NetistDb
Imports NetistFull.COGO

Public Class GeoProject
    Implements INetistProject

    ''' <summary>
    ''' Project file path; options are saved to it and ProjectName is derived from it, so the window
    ''' title follows it.
    ''' </summary>
    Private _filePath As String
    ''' <summary>
    ''' Editor created once per window with this form as its owner; loads, saves, imports and the
    ''' temporary working file all go through it.
    ''' </summary>
    Private _nde As NetistDatabaseEditor
    Private _ProjectOptions As NetistOptions
    Public Property ProjectOptions() As NetistOptions Implements INetistProject.ProjectOptions
        Get
            Return _ProjectOptions
        End Get
        Set(ByVal value As NetistOptions)
            _ProjectOptions = value
        End Set
    End Property

    Public Sub New(ByVal filePath As String, ByVal parent As Form, ByVal options As NetistOptions)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.MdiParent = parent

        _filePath = filePath

        _nde = New NetistDatabaseEditor(Me)

        ProjectOptions = options
        ' The title is ProjectName plus a type suffix, e.g. a Horizontal project named Campus
        ' gives "Campus - Horizontal Network"; any other type throws, so no window is built for an
        ' unknown type.
        Select Case ProjectOptions.NetistProjectType
            Case NetistOptions.ProjectType.Geodetic
                Me.Text = ProjectName & " - 3D Geodetic Network"
            Case NetistOptions.ProjectType.Horizontal
                Me.Text = ProjectName & " - Horizontal Network"
            Case NetistOptions.ProjectType.Local3d
                Me.Text = ProjectName & " - 3D Local Network"
            Case Else
                Throw New ArgumentException("Project Type Not Defined")
        End Select

        ' The view shows coordinates in the type chosen in the options passed in here; the
        ' ProjectOptions setter does not touch the view.
        NetView.UsedCoordinateType = ProjectOptions.UsedCoordinateType

    End Sub

    Private Sub GeoProject_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If TypeOf (Me.MdiParent) Is MainFormV2 Then
            Me.ControlBox = False
        End If
        ' Project windows open maximised inside the MDI parent.
        Me.WindowState = FormWindowState.Maximized
        Me.ControlBox = True
    End Sub

    Public Sub LoadNetistProject() Implements INetistProject.LoadNetistProject

        ' The constructor does not fill the network view, so callers invoke this after
        ' construction to draw the stored network.
        _nde.LoadNetworkView()

    End Sub

    Public Sub SaveNetistProject() Implements INetistProject.SaveNetistProject

        ' The title is rebuilt on every save, so a path assigned through ProjectFilePath shows in
        ' the caption after saving.
        Select Case ProjectOptions.NetistProjectType
            Case NetistOptions.ProjectType.Geodetic
                Me.Text = ProjectName & " - 3D Geodetic Network"
            Case NetistOptions.ProjectType.Horizontal
                Me.Text = ProjectName & " - Horizontal Network"
            Case NetistOptions.ProjectType.Local3d
                Me.Text = ProjectName & " - 3D Local Network"
            Case Else
                Throw New ArgumentException("Project Type Not Defined")
        End Select
        ' Options are written to the project file first, then the editor writes the database;
        ' HasChanges is cleared only if both return without throwing.
        ProjectOptions.SaveToXml(_filePath)
        _nde.SaveNdbFileInCurrentDirectory()

        HasChanges = False

    End Sub

    Private Sub GeoProject_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.HasChanges Then
            Dim res As DialogResult = New DialogResult
            ' Yes saves and lets the close go on, No closes without saving, and Cancel keeps the
            ' window open.
            res = MessageBox.Show("Save changes in " & ProjectName & " ?", "Closing " & ProjectName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If res = Windows.Forms.DialogResult.Yes Then
                Me.SaveNetistProject()
            ElseIf res = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
                Exit Sub
            End If

        End If

    End Sub

    ' Runs once the window has really closed (a later Cancel of Exit keeps it open). With No,
    ' unsaved edits are dropped along with the working file.
    Private Sub GeoProject_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        _nde.CleanTemporaryWorkingFile()
    End Sub


    Public Sub ShowData()
        Dim obs As InputDataForm = DirectCast(Application.OpenForms("InputDataForm"), InputDataForm)

        ' Each call opens a new data form with this project as owner; ShowDialog blocks until the
        ' user closes it.
        obs = New InputDataForm(Me)
        obs.StartPosition = FormStartPosition.CenterParent
        obs.ShowDialog()

        obs.BringToFront()

    End Sub

    ''' <summary>
    ''' Raised by the ProjectFilePath setter before the new path is stored, so handlers can still
    ''' read the old one; assigning the same path raises nothing.
    ''' </summary>
    Public Event CurrentDirectoryChanging(ByVal newFilePath As String)
    Public Sub ImportFile(ByVal type As INetistProject.InputFileType) Implements INetistProject.ImportFile

        ' Imports go into a scratch data set built from the current options and preloaded with the
        ' current stations table, and the database itself is not touched yet.
        Dim dsTest As NetistDataSet = New NetistDataSet(ProjectOptions)
        DataBaseEditor.LoadDataBaseTable(dsTest.Stations)

        ' Excel selects the spreadsheet importer; every other file type goes to the 3D text
        ' importer.
        If type = INetistProject.InputFileType.Excel Then
            Dim excel As New SelledorExcel
            excel.Import(dsTest)
        Else
            Dim imp3 As New NetistTextFiles.TextFileImporter3D
            imp3.InputFile(dsTest)
        End If


        ' The database is written only when the importer left no errors in the data set.
        If dsTest.HasErrors = False Then
            DataBaseEditor.UpdateDatabase(dsTest)
        End If

        ' UpdateDatabase marks the project changed when it writes rows; an import rejected for
        ' errors leaves HasChanges as it was.
        dsTest.Clear()
        dsTest.Dispose()
    End Sub

    Public Sub Adjust(ByVal constraints As INetistProject.AdjustmentType) Implements INetistProject.Adjust

        Me.Cursor = Cursors.WaitCursor
        Dim adjproc As AdjustmentProcess
        ' Horizontal projects adjust in projected 2D, while Geodetic and Local3d both use the
        ' geodetic 3D model; any other type throws before anything runs.
        Select Case ProjectOptions.NetistProjectType
            Case NetistOptions.ProjectType.Horizontal
                adjproc = New AdjustmentProcess(Me, Dimension.Projected2D)
            Case NetistOptions.ProjectType.Geodetic
                adjproc = New AdjustmentProcess(Me, Dimension.Geodetic3D)
            Case NetistOptions.ProjectType.Local3d
                adjproc = New AdjustmentProcess(Me, Dimension.Geodetic3D)
            Case Else
                Throw New Exception("Levelling not yet done")
        End Select

        ' BeginProcess runs under the wait cursor; afterwards the results window opens modeless,
        ' owned by this form, only if the run was not aborted.
        adjproc.BeginProcess(constraints)

        Me.Cursor = Cursors.Default

        If adjproc.IsAborted = False Then
            Dim AdjRes As New AdjustmentResults(adjproc, Me)
            AdjRes.Show(Me)
        End If


    End Sub

    Public Sub Approximate() Implements INetistProject.Approximate

        Me.Cursor = Cursors.WaitCursor
        ' The wait cursor covers only the construction of the computation; ShowResults runs after
        ' the default cursor is restored.
        Dim approx = New ApproximateComputation(Me)

        Me.Cursor = Cursors.Default

        approx.ShowResults()


    End Sub

    Public Sub VarianceComponentEstimation() Implements INetistProject.VarianceComponentEstimation
        Me.Cursor = Cursors.WaitCursor
        Dim adjproc As AdjustmentProcess
        Select Case ProjectOptions.NetistProjectType
            Case NetistOptions.ProjectType.Horizontal
                adjproc = New AdjustmentProcess(Me, Dimension.Projected2D)
            Case NetistOptions.ProjectType.Geodetic
                adjproc = New AdjustmentProcess(Me, Dimension.Geodetic3D)
            Case NetistOptions.ProjectType.Local3d
                adjproc = New AdjustmentProcess(Me, Dimension.Geodetic3D)
            Case Else
                Throw New Exception("Levelling not yet done")
        End Select

        ' BeginVCE returns one estimated variance per observation type; the dialog also receives
        ' the iteration count and is disposed once it closes.
        Dim AllVariances As Dictionary(Of Observation.Type, Double) = adjproc.BeginVCE()

        Me.Cursor = Cursors.Default

        If adjproc.IsAborted = False Then
            Using vce As New VcEResults(Me, AllVariances, adjproc.VceIterations)
                vce.ShowDialog()
            End Using
        End If

    End Sub

    Public Sub GeoidInterpolation() Implements INetistProject.GeoidInterpolation

        'Check Ellipsoid
        If ProjectOptions.UsedEllipsoid.EllipsoidName = "None" Then
            ' Geoid interpolation needs a real reference ellipsoid, so a project whose ellipsoid
            ' is named None stops here.
            MessageBox.Show("Can not perform interpolation with 'None' as Reference Ellipsoid!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        Dim geoid As GeoidFileReader = New GeoidFileReader
        ' LoadGeoidFile reports failure by returning False; that path also restores the cursor
        ' before leaving.
        If geoid.LoadGeoidFile(ProjectOptions.GeoidFilePath) = False Then
            MessageBox.Show("Error in Geoid File.", "Geoid Interpolation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        Me.Cursor = Cursors.Default

        ' The results window is disposed as soon as ShowResults returns.
        Using GeoidComp As New GeoidComputationResults(Me, geoid)
            GeoidComp.ShowResults()
        End Using
    End Sub


    Public ReadOnly Property DataBaseEditor() As NetistDatabaseEditor
        Get
            Return _nde
        End Get
    End Property

    Public ReadOnly Property ProjectName() As String Implements INetistProject.ProjectName
        Get
            ' The name is the file name without folder or extension, e.g. a path ending in
            ' Campus.prj gives Campus.
            Return IO.Path.GetFileNameWithoutExtension(_filePath)
        End Get
    End Property

    Public Property ProjectFilePath() As String Implements INetistProject.ProjectFilePath
        Get
            Return _filePath
        End Get
        Set(ByVal value As String)
            If value <> _filePath Then RaiseEvent CurrentDirectoryChanging(value)
            _filePath = value
        End Set
    End Property

    ''' <summary>
    ''' SaveNetistProject clears this flag, and FormClosing reads it to decide whether to ask the
    ''' user to save.
    ''' </summary>
    Public Property HasChanges() As Boolean Implements INetistProject.HasChanges
    Public ReadOnly Property NetworkView() As NetView Implements INetistProject.NetworkView
        Get
            ' Exposes the form's own view control through the project interface.
            Return Me.NetView
        End Get
    End Property
End Class
