' Shows Helmert-type variance component estimation results as HTML in the wb browser control and
' lets the user accept or reject them against the project's a-priori variance options. Two
' independent paths share the form: the levelling constructor stores three variances, renders with
' HtmLShow and wires the d_ handlers, including a closing handler that keeps or restores options
' depending on whether OK was pressed. The other constructor stores computed variances per
' observation type, renders with g_ShowHtml, and on OK copies them into the options and marks the
' project changed. Each constructor calls InitializeComponent first because rendering writes into
' wb.
Imports System.Text

Public Class VcEResults


    Dim project As INetistProject
    Dim data As Projdata
    ''' <summary>
    ''' The levelling path's three variances, kept unchanged so that cancel and close can write them
    ''' back into the options.
    ''' </summary>
    Dim sfirst As Double
    Dim s2first As Double
    Dim s3first As Double
    ''' <summary>
    ''' Starts False and is set True only by the levelling OK button, so d_OnClose restores the
    ''' original values unless OK was used.
    ''' </summary>
    Dim bool As Boolean = False
    Dim iter As Integer
    ''' <summary>
    ''' Filled only by the second constructor; its keys decide which table rows are drawn and which
    ''' options are overwritten.
    ''' </summary>
    Dim compVars As Dictionary(Of Adjustment.Observation.Type, Double)
    Dim VceIter As Integer

    ''' <summary>
    ''' Simple form for showing results of variance component estimate for Levelling projects.
    ''' </summary>
    ''' <param name="owner">Adjustment object owneing results</param>
    ''' <param name="project">Current project</param>
    ''' <param name="sfirst">Spirit levelling a-priori variance</param>
    ''' <param name="s2first">Trignometric levelling a-priori variance</param>
    ''' <param name="s3first">GPS levelling a-priori variance</param>
    ''' <param name="iter">Iterations performed</param>
    Sub New(ByVal owner As LevellingAdjustment, ByVal project As INetistProject, ByVal sfirst As Double, ByVal s2first As Double, ByVal s3first As Double, ByVal iter As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.project = project
        Me.sfirst = sfirst
        Me.s2first = s2first
        Me.s3first = s3first
        Me.iter = iter                     'to view number of iteration

        ' The respar1, respartri and respargps values of this data decide which of the three
        ' result rows are drawn.
        data = owner.AdjustmentData


        ' Must run after the fields above are set, because the HTML reads sfirst, s2first,
        ' s3first, iter and data.
        HtmLShow()

        AddHandler btn_ok.Click, AddressOf Me.d_btn_ok_Click
        AddHandler btn_cancel.Click, AddressOf Me.d_btn_cancel_Click
        AddHandler Me.FormClosing, AddressOf Me.d_OnClose
    End Sub
    Private Sub HtmLShow()
        Dim sb As StringBuilder = New StringBuilder()
        Dim projOpt As NetistOptions = Me.project.ProjectOptions

        sb.Append("<!DOCTYPE html>")
        sb.Append("<html><body>")
        sb.Append("<h2 align=""center"">  Variance Component Estimation </h2>")
        sb.Append("<h4 align=""center"">  (HELMERT-TYPE ESTIMATORS) </h2>")
        sb.Append("<hr></hr>")

        sb.Append("<table>")
        sb.Append(String.Format("<tr><td>Project Name</td><td>{0}</td></tr>", project.ProjectName))
        sb.Append(String.Format("<tr><td>Date</td><td>{0}</td></tr>", Date.Now))
        ' Displays one less than the count passed in, e.g. iter = 4 is shown as 3.
        sb.Append(String.Format("<tr><td>No. of iterations</td><td>{0}</td></tr>", iter - 1))
        sb.Append("</table>")

        sb.Append(String.Format("<table border={0} width={1}>", "1", "70%"))
        sb.Append("<tr>")
        sb.Append("<th>Observation group</th><th>Estimated VC</th><th>A-priori VC</th>")
        sb.Append("</tr>")


        sb.Append("<tr>")                  'results only the for observations choosed !
        ' A group's row is written only when its data value is greater than zero, so unused
        ' observation groups are left out of the table.
        If data.respar1 > 0 Then
            sb.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Spirit Levelling"))
            ' The second column holds the variance currently in the project options, and the third
            ' holds the value passed to the constructor.
            sb.Append(String.Format("<td style= text-align:center>{0}</td>", projOpt.AprioriVariances.LevellingVariance.ToString("0.0000")))
            sb.Append(String.Format("<td style= text-align:center>{0}</td>", sfirst.ToString("0.0000"))) : sb.Append("</tr>")
        End If

        If data.respartri > 0 Then
            sb.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "Trigonometric Levelling"))
            sb.Append(String.Format("<td style= text-align:center>{0}</td>", projOpt.AprioriVariances.TrigonometricVariance.ToString("0.0000")))
            sb.Append(String.Format("<td style= text-align:center>{0}</td>", s2first.ToString("0.0000"))) : sb.Append("</tr>")
        End If

        If data.respargps > 0 Then
            sb.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", "GNSS Levelling"))
            sb.Append(String.Format("<td style= text-align:center>{0}</td>", projOpt.AprioriVariances.GpsLevellingVariance.ToString("0.0000")))
            sb.Append(String.Format("<td style= text-align:center>{0}</td>", s3first.ToString("0.0000"))) : sb.Append("</tr>")
        End If

        sb.Append("</table>")
        sb.Append("</body></html>")

        wb.DocumentText = sb.ToString()
    End Sub
    Private Sub d_btn_ok_Click(ByVal sender As Object, ByVal e As EventArgs)
        bool = True

        Dim projOpt As NetistOptions = Me.project.ProjectOptions


        ' Only options that are still zero take the passed-in value; any nonzero option value is
        ' kept as it is.
        If projOpt.AprioriVariances.LevellingVariance = 0 Then
            projOpt.AprioriVariances.LevellingVariance = sfirst
        End If

        If projOpt.AprioriVariances.TrigonometricVariance = 0 Then
            projOpt.AprioriVariances.TrigonometricVariance = s2first
        End If

        If projOpt.AprioriVariances.GpsLevellingVariance = 0 Then
            projOpt.AprioriVariances.GpsLevellingVariance = s3first
        End If

        ' Close raises FormClosing, so d_OnClose runs next with bool True and repeats the same
        ' zero checks, which changes nothing further.
        Me.Close()
    End Sub
    Private Sub d_btn_cancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Cancel writes all three original values back unconditionally, discarding any change made
        ' to the options.
        bool = False
        Dim projOpt As NetistOptions = Me.project.ProjectOptions

        'values restored
        projOpt.AprioriVariances.LevellingVariance = sfirst
        projOpt.AprioriVariances.TrigonometricVariance = s2first
        projOpt.AprioriVariances.GpsLevellingVariance = s3first

        Me.Close()
    End Sub
    ''' <summary>
    ''' Runs on every close of a form built by the levelling constructor, including the title-bar
    ''' close button; in that case bool is still False and the originals are restored.
    ''' </summary>
    Private Sub d_OnClose(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        Dim projOpt As NetistOptions = Me.project.ProjectOptions

        If bool = True Then
            If projOpt.AprioriVariances.LevellingVariance = 0 Then
                projOpt.AprioriVariances.LevellingVariance = sfirst
            End If

            If projOpt.AprioriVariances.TrigonometricVariance = 0 Then
                projOpt.AprioriVariances.TrigonometricVariance = s2first
            End If

            If projOpt.AprioriVariances.GpsLevellingVariance = 0 Then
                projOpt.AprioriVariances.GpsLevellingVariance = s3first
            End If
        Else
            'values restored
            projOpt.AprioriVariances.LevellingVariance = sfirst
            projOpt.AprioriVariances.TrigonometricVariance = s2first
            projOpt.AprioriVariances.GpsLevellingVariance = s3first
        End If
    End Sub


    ''' <summary>
    ''' This path registers no FormClosing handler, so closing the form any way other than OK leaves
    ''' the options untouched.
    ''' </summary>
    Sub New(ByVal project As GeoProject, computedVariances As Dictionary(Of Adjustment.Observation.Type, Double), itera As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.VceIter = itera
        Me.project = project
        Me.compVars = computedVariances
        g_ShowHtml()

        AddHandler btn_ok.Click, AddressOf Me.g_btn_ok_Click
        AddHandler btn_cancel.Click, AddressOf Me.g_btn_cancel_Click

    End Sub

    ''' <summary>
    ''' Reads the value currently in the options; because g_ShowHtml runs in the constructor before
    ''' any write-back, the table shows the variances in force before this estimation.
    ''' HorizontalDistance and SlopeDistance both read the single DistanceVariance.
    ''' </summary>
    Private Function GetPreviousVariance(ByVal obsType As Adjustment.Observation.Type) As Double
        Dim vg As VarianceGroups = Me.project.ProjectOptions.AprioriVariances
        Dim retVal As Double
        Select Case obsType
            Case Adjustment.Observation.Type.Azimuth
                retVal = vg.AzimuthVariance
            Case Adjustment.Observation.Type.Direction
                retVal = vg.DirectionVariance
            Case Adjustment.Observation.Type.GpsBaseline
                retVal = vg.GpsBaselineVariance
            Case Adjustment.Observation.Type.HorizontalAngle
                retVal = vg.HorizontalAngleVariance
            Case Adjustment.Observation.Type.HorizontalDistance, Adjustment.Observation.Type.SlopeDistance
                retVal = vg.DistanceVariance
            Case Adjustment.Observation.Type.Levelling
                retVal = vg.LevellingVariance
            Case Adjustment.Observation.Type.TrigonometricLevelling
                retVal = vg.TrigonometricVariance
            Case Adjustment.Observation.Type.ZenithAngle
                retVal = vg.ZenithAngleVariance
            Case Else
                ' A type with no case here throws, and since this is called while building the
                ' HTML in the constructor, such a key makes construction fail.
                Throw New ArgumentException("Unknown type variance")
        End Select

        Return retVal
    End Function


    ''' <summary>
    ''' Copies every computed variance into the matching option. If both distance types are keys,
    ''' both write DistanceVariance and the one enumerated later wins.
    ''' </summary>
    Private Sub WriteBackToOptions()
        Dim optVars As VarianceGroups = Me.project.ProjectOptions.AprioriVariances
        For Each key As Adjustment.Observation.Type In Me.compVars.Keys
            Select Case key
                Case Adjustment.Observation.Type.Azimuth
                    optVars.AzimuthVariance = Me.compVars(key)
                Case Adjustment.Observation.Type.Direction
                    optVars.DirectionVariance = Me.compVars(key)
                Case Adjustment.Observation.Type.GpsBaseline
                    optVars.GpsBaselineVariance = Me.compVars(key)
                Case Adjustment.Observation.Type.HorizontalAngle
                    optVars.HorizontalAngleVariance = Me.compVars(key)
                Case Adjustment.Observation.Type.HorizontalDistance, Adjustment.Observation.Type.SlopeDistance
                    optVars.DistanceVariance = Me.compVars(key)
                Case Adjustment.Observation.Type.Levelling
                    optVars.LevellingVariance = Me.compVars(key)
                Case Adjustment.Observation.Type.TrigonometricLevelling
                    optVars.TrigonometricVariance = Me.compVars(key)
                Case Adjustment.Observation.Type.ZenithAngle
                    optVars.ZenithAngleVariance = Me.compVars(key)
                Case Else
                    Throw New ArgumentException("Unknown type variance")
            End Select
        Next key
    End Sub

    Private Sub g_ShowHtml()
        Dim sb As StringBuilder = New StringBuilder()


        sb.Append("<!DOCTYPE html>")
        sb.Append("<html><body>")
        sb.Append("<h2 align=""center"">  Variance Component Estimation </h2>")
        sb.Append("<h4 align=""center"">  (HELMERT-TYPE ESTIMATORS) </h2>")
        sb.Append("<hr></hr>")

        sb.Append("<table>")
        sb.Append(String.Format("<tr><td>Project Name</td><td>{0}</td></tr>", project.ProjectName))
        sb.Append(String.Format("<tr><td>Date</td><td>{0}</td></tr>", Date.Now))
        ' Shown exactly as passed, unlike the levelling path, which subtracts one.
        sb.Append(String.Format("<tr><td>No. of iterations</td><td>{0}</td></tr>", Me.VceIter))
        sb.Append("</table>")

        sb.Append("<style>th,td{text-align:center;}</style>")
        sb.Append(String.Format("<table border={0} width={1}>", "1", "70%"))
        sb.Append("<tr>")
        sb.Append("<th>Observation group</th><th>Estimated VC</th><th>A-priori VC</th>")
        sb.Append("</tr>")

        sb.Append("<tr>")                  'results only the for observations choosed !
        For Each key As Adjustment.Observation.Type In Me.compVars.Keys
            sb.Append("<tr>")
            ' Values are rounded to four decimals, e.g. 0.00012 is shown as 0.0001.
            sb.Append(String.Format("<td>{0}</td><td>{1:0.0000}</td><td>{2:0.0000}</td>",
                                    Adjustment.Observation.GetObsTypeDescription(key),
                                    Me.compVars(key), Me.GetPreviousVariance(key)))
            sb.Append("</tr>")
        Next

        sb.Append("</table>")
        sb.Append("</body></html>")

        wb.DocumentText = sb.ToString()
    End Sub

    Private Sub g_btn_ok_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.WriteBackToOptions()
        ' Flags the project as modified so that the new a-priori variances are treated as unsaved
        ' changes.
        project.HasChanges = True
        Me.Close()
    End Sub
    Private Sub g_btn_cancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

End Class
