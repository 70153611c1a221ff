' Holds one height-network project as an MDI child form: a dataset of stations plus spirit,
' trigonometric and GPS levelling observations, which an editor object loads and saves and a
' network view draws. Approximate spreads known heights along the selected observations to give
' unknown stations starting heights, then shows them in a dialog. Adjust and
' VarianceComponentEstimation pass the form to LevellingAdjustment. The dataset must exist before
' ProjectOptions is assigned, because its setter writes default standard deviations into it.
' UpdateView rebuilds the drawing after loading, importing and coordinate transforms.
Imports System.Math

Public Class DodosProject
    Implements INetistProject

    ''' <summary>
    ''' Order matters here: the caption needs _filePath, and _ds must be created before
    ''' ProjectOptions is set, because the setter calls _ds.GetDefaultSdValues.
    ''' </summary>
    Public Sub New(ByVal filePath As String, ByVal main As Form, options As NetistOptions)

        ' This call is required by the designer.
        InitializeComponent()
        MdiParent = main
        _filePath = filePath

        ' ProjectName is the file name of _filePath without its extension, so this line needs the
        ' assignment above it.
        Text = ProjectName & " - Vertical Network"
        _editor = New DodosDbEditor(Me)

        _ds = New NetistDb.DodosDataSet()
        Me.ProjectOptions = options


        ' Reads the options through the property, so this line has to come after the options are
        ' assigned.
        Me.NetView1.UsedCoordinateType = ProjectOptions.UsedCoordinateType
    End Sub

    ''' <summary>
    ''' The form owns this dataset and passes it to the dialogs it opens (ApproximateResults,
    ''' GeoidComputationResults), which work on the same rows.
    ''' </summary>
    Dim _ds As NetistDb.DodosDataSet
    Dim _editor As DodosDbEditor
    Dim _filePath As String
    ''' <summary>
    ''' Backing field for ProjectOptions; the setter also updates the dataset's default standard
    ''' deviations.
    ''' </summary>
    Dim prjopts As NetistOptions


    ReadOnly Property DatabaseData As NetistDb.DodosDataSet
        Get
            Return _ds
        End Get
    End Property

    Private Sub DodosProject_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If TypeOf Me.MdiParent Is MainFormV2 Then
            Me.ControlBox = False
        End If
        Me.WindowState = FormWindowState.Maximized
        Me.ControlBox = True
    End Sub


    ''' <summary>
    ''' Raised only by the ProjectFilePath setter, and only when the new path differs, before the
    ''' field changes.
    ''' </summary>
    Event CurrentDirectoryChanging(ByVal NewDirectory As String)

    Sub Adjust(type As INetistProject.AdjustmentType) Implements INetistProject.Adjust


        ' Constructing LevellingAdjustment does all the work and the instance is not kept; passing
        ' False here, against True in VarianceComponentEstimation, selects the plain adjustment.
        Dim adj As LevellingAdjustment = New LevellingAdjustment(Me, type, False)
    End Sub

    Sub Approximate() Implements INetistProject.Approximate
        ' Builds DataTable.Select filters of the form "<column>=1", so only observations whose
        ' selection column is 1 take part in the approximation.
        Dim levselectedrows = _ds.SpiritLevelling.ColumnSelected.ColumnName & "=1"
        Dim trigselectedrows = _ds.TrigLevelling.ColumnSelected.ColumnName & "=1"
        Dim gpslevselectedrows = _ds.GpsLevelling.ColumnSelected.ColumnName & "=1"
        Dim i As Integer
        Dim n As Integer

        ' Counts the non-deleted stations; n sizes every per-station array, and each later loop
        ' fills those arrays in this same non-deleted row order, so index k, j, l or z always
        ' refers to the same station.
        For Each drrow As NetistDb.Station1DRow In _ds.Stations.Rows
            If drrow.RowState <> DataRowState.Deleted Then
                n = n + 1
            End If
        Next

        ' Holds the heights as they were before any approximation, for the results dialog to
        ' compare with.
        Dim AppRes(n - 1) As Double

        Dim k As Integer = 0
        For Each drrow As NetistDb.Station1DRow In _ds.Stations.Rows
            If drrow.RowState <> DataRowState.Deleted Then
                AppRes(k) = drrow.Height
                k = k + 1
            End If
        Next

        'get values of selected rows

        Dim levelitems As ICollection(Of NetistDb.LevellingSetRow) = _ds.SpiritLevelling.Select(levselectedrows, "", DataViewRowState.CurrentRows)
        Dim trigitems As ICollection(Of NetistDb.TotalStationSetRow) = _ds.TrigLevelling.Select(trigselectedrows, "", DataViewRowState.CurrentRows)
        Dim gpsitems As ICollection(Of NetistDb.GpsLevellingSetRow) = _ds.GpsLevelling.Select(gpslevselectedrows, "", DataViewRowState.CurrentRows)
        'Create connections for calculations
        Dim j As Integer = 0
        ' An entry becomes True when the station is neither the at station nor the target station
        ' of any selected observation.
        Dim stations_notinsys_bool(n - 1) As Boolean
        For Each drrow As NetistDb.Station1DRow In _ds.Stations.Rows
            If drrow.RowState <> DataRowState.Deleted Then
                stations_notinsys_bool(j) = False
                Dim bool As Boolean = False


                For Each row In levelitems
                    If drrow.StationId = row.AtStationId Or drrow.StationId = row.TargetStationId Then
                        bool = True
                    End If
                Next
                For Each row In trigitems
                    If drrow.StationId = row.AtStationId Or drrow.StationId = row.TargetStationId Then
                        bool = True
                    End If
                Next
                For Each row In gpsitems
                    If drrow.StationId = row.AtStationId Or drrow.StationId = row.TargetStationId Then
                        bool = True
                    End If
                Next

                If bool = False Then
                    stations_notinsys_bool(j) = True
                End If
                j = j + 1
            End If
        Next
        ' Find known stations

        Dim countk As Integer = 0
        ' The known flags are set to True as heights are propagated, so they also mean "height now
        ' available"; stations_id keeps the matching ids for the lookups below.
        Dim stations_known_bool(n - 1) As Boolean
        Dim stations_id(n - 1) As Integer
        Dim l As Integer = 0
        For Each drrow As NetistDb.Station1DRow In _ds.Stations.Rows
            If drrow.RowState <> DataRowState.Deleted Then
                If drrow.Known Then
                    stations_known_bool(l) = True
                    countk = countk + 1
                ElseIf Not drrow.Known Then
                    stations_known_bool(l) = False
                End If
                stations_id(l) = drrow.StationId
                l = l + 1
            End If
        Next
        ' With no reference station there is no height to start from.
        If countk = 0 Then
            MessageBox.Show("Need at least one reference station.", "Notice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim countkl As Integer = 0
        ' j equals n at this point. countkl counts reference stations that are in no observation;
        ' for example, with two known stations that are both unconnected, countkl = 2 = countk and
        ' the method stops.
        For l = 0 To j - 1
            ' This message is shown only when every reference station is unconnected.
            If stations_notinsys_bool(l) = True And stations_known_bool(l) = True Then
                countkl = countkl + 1
            End If
        Next
        If countkl = countk Then
            MessageBox.Show("All reference stations are not connected to observations." & vbNewLine & "No approximate values can be computed!", "Notice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim z As Integer
        Dim b As Boolean
' Each pass walks every station once; z is the index of the current non-deleted station and b
' records whether this pass found any new height.
startover:

        z = 0
        b = False


        For Each drrow As NetistDb.Station1DRow In _ds.Stations.Rows
            If drrow.RowState <> DataRowState.Deleted Then
                ' Tests the table's Known flag, so a station given a height in an earlier pass is
                ' still entered here; its stations_known_bool entry is True, though, so the Do
                ' While below skips it.
                If Not drrow.Known Then
                    ' The body runs once in effect: it leaves by GoTo nextstation when a height is
                    ' found, or by Exit Do when none is.
                    Do While stations_known_bool(z) = False
                        ' find connection between current station and already known ones
                        For Each row In levelitems
                            Dim targetstation As NetistDb.Station1DRow = row.TargetStation
                            Dim atstation As NetistDb.Station1DRow = row.AtStation

                            For i = 0 To n - 1
                                If drrow.StationId = row.AtStationId And stations_id(i) = targetstation.StationId And stations_known_bool(i) Then
                                    drrow.Height = targetstation.Height - row.LevellingValue
                                    stations_known_bool(z) = True
                                    countk = countk + 1
                                    b = True
                                    GoTo nextstation
                                End If
                            Next

                            ' The reverse case: the current station is the target and the at
                            ' station is known, so the value is added, e.g. 100.000 + 1.250 =
                            ' 101.250.
                            For i = 0 To n - 1
                                If drrow.StationId = row.TargetStationId And stations_id(i) = atstation.StationId And stations_known_bool(i) Then
                                    drrow.Height = atstation.Height + row.LevellingValue
                                    stations_known_bool(z) = True
                                    countk = countk + 1
                                    b = True
                                    GoTo nextstation
                                End If
                            Next
                        Next
                        For Each row In trigitems
                            Dim targetstation As NetistDb.Station1DRow = row.TargetStation
                            Dim atstation As NetistDb.Station1DRow = row.AtStation
                            Dim trigappr() As Double
                            ' Element 0 is the height difference; the variance in element 1 is not
                            ' used here.
                            trigappr = CreateTrigonometricDifference(row.DistanceValue, row.DistanceSd, row.ZenithValue, row.ZenithSd, row.InstrumentHeight, row.TargetHeight)

                            For i = 0 To n - 1
                                If drrow.StationId = row.AtStationId And stations_id(i) = targetstation.StationId And stations_known_bool(i) Then
                                    drrow.Height = targetstation.Height - trigappr(0)
                                    stations_known_bool(z) = True
                                    countk = countk + 1
                                    b = True
                                    GoTo nextstation
                                End If
                            Next

                            For i = 0 To n - 1
                                If drrow.StationId = row.TargetStationId And stations_id(i) = atstation.StationId And stations_known_bool(i) Then
                                    drrow.Height = atstation.Height + trigappr(0)
                                    stations_known_bool(z) = True
                                    countk = countk + 1
                                    b = True
                                    GoTo nextstation
                                End If
                            Next
                        Next
                        For Each row In gpsitems
                            Dim targetstation As NetistDb.Station1DRow = row.TargetStation
                            Dim atstation As NetistDb.Station1DRow = row.AtStation
                            ' The GPS height difference is the DhValue minus the DNValue of the
                            ' row, applied with the same sign rules as levelling.
                            Dim gpsappr As Double = row.DhValue - row.DNValue

                            For i = 0 To n - 1
                                If drrow.StationId = row.AtStationId And stations_id(i) = targetstation.StationId And stations_known_bool(i) Then
                                    drrow.Height = targetstation.Height - gpsappr
                                    stations_known_bool(z) = True
                                    countk = countk + 1
                                    b = True
                                    GoTo nextstation
                                End If
                            Next

                            For i = 0 To n - 1
                                If drrow.StationId = row.TargetStationId And stations_id(i) = atstation.StationId And stations_known_bool(i) Then
                                    drrow.Height = atstation.Height + gpsappr
                                    stations_known_bool(z) = True
                                    countk = countk + 1
                                    b = True
                                    GoTo nextstation
                                End If
                            Next
                        Next
                        ' No selected observation links this station to a station with a height
                        ' yet; it is retried on a later pass.
                        If stations_known_bool(z) = False Then
                            Exit Do
                        End If

                    Loop
                End If
' Reached both by falling through and by GoTo from the searches, so z advances exactly once per
' non-deleted station.
nextstation:
                z = z + 1
            End If
            ' After the last non-deleted station: if the pass found heights and some are still
            ' missing, run another pass; if it found none, stop. Example with rows C, B and chain
            ' A(known)-B-C: pass one sets B, pass two sets C, and then countk = n ends the loop.
            If z = n Then
                If b = True Then
                    If Not n = countk Then
                        b = False
                        GoTo startover
                    End If
                Else
                    GoTo exitapp
                End If
            End If
        Next

exitapp:
        ' The dataset rows already hold the new heights; the dialog gets the original heights and
        ' the final known flags.
        Dim apprwd As New ApproximateResults(Me, _ds, AppRes, stations_known_bool)
        apprwd.ShowDialog(Parent)
    End Sub

    ''' <summary>
    ''' The setter raises the event before storing the path, and the caption becomes ProjectName
    ''' without the " - Vertical Network" suffix.
    ''' </summary>
    Property ProjectFilePath As String Implements INetistProject.ProjectFilePath
        Get
            Return _filePath
        End Get
        Set(value As String)
            If Not value = _filePath Then
                RaiseEvent CurrentDirectoryChanging(value)
            End If
            _filePath = value
            Text = ProjectName
        End Set
    End Property

    ReadOnly Property ProjectName As String Implements INetistProject.ProjectName

        Get
            Return IO.Path.GetFileNameWithoutExtension(_filePath)
        End Get
    End Property

    ''' <summary>
    ''' Stores the options and then pushes their default standard deviations into the dataset, so
    ''' _ds must not be Nothing.
    ''' </summary>
    Property ProjectOptions As NetistOptions Implements INetistProject.ProjectOptions
        Get
            Return prjopts
        End Get

        Set(opts As NetistOptions)
            prjopts = opts
            _ds.GetDefaultSdValues(ProjectOptions)
        End Set
    End Property

    ''' <summary>
    ''' The editor writes the dataset, the options are saved as XML using the project path, and then
    ''' the form-level flag is cleared; the dataset's own HasChanges is checked separately when the
    ''' form closes.
    ''' </summary>
    Sub SaveNetistProject() Implements INetistProject.SaveNetistProject
        _editor.UpdateDatabase(_ds)
        Me.ProjectOptions.SaveToXml(_filePath)
        HasChanges = False

    End Sub

    ''' <summary>
    ''' Fills the dataset through the editor and redraws the network from it.
    ''' </summary>
    Sub LoadNetistProject() Implements INetistProject.LoadNetistProject

        _editor.LoadDataBase(_ds)
        UpdateView()
    End Sub

    Sub VarianceComponentEstimation() Implements INetistProject.VarianceComponentEstimation
        ' Runs an inner adjustment with the True flag, then marks the project changed so closing
        ' asks to save.
        Dim adj As LevellingAdjustment = New LevellingAdjustment(Me, INetistProject.AdjustmentType.Inner, True)

        HasChanges = True


    End Sub
    ''' <summary>
    ''' The zenith is in gon (200 gon = π). Element 0 = distance·cos(z) + (ih − th); for example,
    ''' 100 m at 90 gon gives 100·cos(0.45π) ≈ 15.64 plus ih − th. Element 1 propagates the variance
    ''' from the distance and zenith standard deviations, with the zenith sd also converted to
    ''' radians.
    ''' </summary>
    Private Function CreateTrigonometricDifference(distance As Double, distanceSd As Double, zenith As Double, zenithSd As Double, ih As Double, th As Double) As Double()

        Dim resApprox(1) As Double

        zenith *= Pi / 200
        zenithSd *= Pi / 200

        resApprox(0) = distance * Cos(zenith) + (ih - th)


        resApprox(1) = distanceSd ^ 2 * Cos(zenith) ^ 2 + zenithSd ^ 2 * Sin(zenith) ^ 2 * distance ^ 2

        Return resApprox
    End Function

    Sub UpdateView()
        ' Rebuilds the whole drawing from the dataset, keyed by StationId. For geodetic
        ' coordinates the order is swapped so that Coordinate2 comes first.
        Me.SuspendLayout()
        NetView1.StationPoints.Clear()
        NetView1.ObservationLines.Clear()

        For Each drrow As NetistDb.Station1DRow In _ds.Stations.Rows
            If drrow.RowState <> DataRowState.Deleted Then
                If Me.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then

                    NetView1.StationPoints.Add(drrow.StationId, New StationView(drrow.Name, drrow.Known, CSng(drrow.Coordinate2), CSng(drrow.Coordinate1)))
                Else

                    NetView1.StationPoints.Add(drrow.StationId, New StationView(drrow.Name, drrow.Known, CSng(drrow.Coordinate1), CSng(drrow.Coordinate2)))
                End If

            End If
        Next

        ' The line colour is chosen by matching the table's name against the three observation
        ' tables.
        For Each table In _ds.Tables.OfType(Of NetistDb.ObservationSetTable)()
            Dim line_col As ConnectionLine.ObservationColour
            Select Case table.TableName
                Case _ds.SpiritLevelling.TableName
                    line_col = ConnectionLine.ObservationColour.Levelling
                Case _ds.TrigLevelling.TableName
                    line_col = ConnectionLine.ObservationColour.TotalStation
                Case _ds.GpsLevelling.TableName
                    line_col = ConnectionLine.ObservationColour.Gps

            End Select
            For Each drrow As NetistDb.ObservationSetRow In table.Rows
                If drrow.RowState <> DataRowState.Deleted Then
                    NetView1.ObservationLines.Add(drrow.AtStationId, drrow.TargetStationId, line_col)
                End If
            Next
        Next
        ' Shown when no current station has a non-zero coordinate; the next test hides it again
        ' when there are no stations at all.
        lbl_nostations.Visible = Not (From x As NetistDb.Station1DRow In _ds.Stations Where x.RowState <> DataRowState.Deleted AndAlso (x.Coordinate1 <> 0 OrElse Not x.Coordinate2 = 0)).Any
        If _ds.Stations.DefaultView.Count = 0 Then
            lbl_nostations.Visible = False
        End If

        ' While the label is visible nothing is drawn, so stations without coordinates are not all
        ' drawn at the origin.
        If lbl_nostations.Visible Then
            NetView1.StationPoints.Clear()
            NetView1.ObservationLines.Clear()
        End If


        Me.ResumeLayout()

        Me.NetView1.DrawDefaultView(True, Me.ProjectOptions.UsedCoordinateType)
    End Sub


    ''' <summary>
    ''' dir = 1 turns degree coordinates (converted to radians) into projected ones, writing element
    ''' 0 to Coordinate2 and element 1 to Coordinate1; dir = 0 passes Coordinate2 and Coordinate1 to
    ''' the reverse function and converts its radians back to degrees. Any other dir changes nothing
    ''' but still redraws.
    ''' </summary>
    Sub CoordinateTransformers(projformula As ProjectionFormulas.ProjectionFormula, dir As Integer)
        If dir = 1 Then
            For Each drrow As NetistDb.Station1DRow In _ds.Stations.Rows
                If drrow.RowState <> DataRowState.Deleted Then

                    Dim ptG() As Double
                    ptG = projformula.DirectFunction(drrow.Coordinate1 * Pi / 180, drrow.Coordinate2 * Pi / 180)

                    drrow.Coordinate2 = ptG(0)
                    drrow.Coordinate1 = ptG(1)
                End If
            Next
        ElseIf dir = 0 Then

            For Each drrow As NetistDb.Station1DRow In _ds.Stations.Rows
                If drrow.RowState <> DataRowState.Deleted Then

                    Dim ptG() As Double
                    ptG = projformula.ReverseFunction(drrow.Coordinate2, drrow.Coordinate1)

                    drrow.Coordinate1 = ptG(0) * 180 / Pi
                    drrow.Coordinate2 = ptG(1) * 180 / Pi

                End If
            Next
        End If
        Me.UpdateView()
    End Sub

    ''' <summary>
    ''' Asks only when the dataset or the form flag shows changes: Yes saves and closes, Cancel
    ''' keeps the form open, and No closes without saving.
    ''' </summary>
    Private Sub DodosProject_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If _ds.HasChanges Or HasChanges Then
            Dim result As DialogResult = Windows.Forms.DialogResult.None
            result = MessageBox.Show("Save changes in " & ProjectName & " ?", "Closing " & ProjectName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If result = Windows.Forms.DialogResult.Yes Then

                SaveNetistProject()

            ElseIf result = Windows.Forms.DialogResult.Cancel Then

                e.Cancel = True

            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs a reference ellipsoid other than "None" and a geoid file that loads; the results
    ''' dialog opens only when ComputeGeoid returns True.
    ''' </summary>
    Sub GeoidInterpolation() Implements INetistProject.GeoidInterpolation


        If ProjectOptions.UsedEllipsoid.EllipsoidName = "None" Then
            MessageBox.Show("Cant perform interpolation with 'None' as Reference Ellipsoid!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim altfilepath As String = ProjectOptions.GeoidFilePath
        Dim geoid As New GeoidFileReader


        If geoid.LoadGeoidFile(altfilepath) = False Then
            MessageBox.Show("Error in Geoid File.", "Geoid File Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else

            Dim geoidco As New GeoidComputationResults(Me, _ds, geoid)
            If geoidco.ComputeGeoid() = True Then


                geoidco.ShowDialog(Me.Parent)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A form-level change flag, set by VarianceComponentEstimation and cleared by saving,
    ''' alongside the dataset's own change tracking.
    ''' </summary>
    Public Property HasChanges As Boolean Implements INetistProject.HasChanges

    Public ReadOnly Property NetworkView() As NetView Implements INetistProject.NetworkView
        Get
            Return Me.NetView1
        End Get
    End Property


    ''' <summary>
    ''' Opens the data input dialog modally, centred on this form, with this project as its owner.
    ''' </summary>
    Sub ShowData()
        Dim existingdii As DodosDataInput = Application.OpenForms("DodosDataInput")
        Dim dii As DodosDataInput
        dii = New DodosDataInput(Me)
        dii.StartPosition = FormStartPosition.CenterParent
        dii.ShowDialog()
        dii.BringToFront()

    End Sub

    ''' <summary>
    ''' Excel input goes through DodosExcel and every other type through the 1D text importer; both
    ''' paths redraw afterwards.
    ''' </summary>
    Sub ImportFile(type As INetistProject.InputFileType) Implements INetistProject.ImportFile
        If type = INetistProject.InputFileType.Excel Then

            Dim de As New DodosExcel

            de.Import(_ds, ProjectOptions, Me)

            Me.UpdateView()
        Else

            Dim insf As New NetistTextFiles.TextFileImporter1D(Me)
            insf.ImportFile()

            Me.UpdateView()
        End If

    End Sub
    Sub ProgressBarVisible(vis As Boolean)
        If vis = True Then
            nv_ProgressBar.Visible = True
        End If
        If vis = False Then
            nv_ProgressBar.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The value must lie between the bar's Minimum and Maximum, otherwise the ProgressBar throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Sub ProgressBarValue(value As Integer)
        nv_ProgressBar.Value = value
    End Sub
End Class
