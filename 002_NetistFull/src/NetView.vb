' Draws a survey network of stations and observation lines on a user control and lets the user pan
' and zoom it with the mouse. Station coordinates are kept in net units in a dictionary keyed by
' station id. A shared GraphTransformation, made of a scale and an X/Y translation, maps them to
' screen pixels on every paint, and the pan and zoom handlers only change that transformation and
' invalidate. Callers fill StationPoints and ObservationLines, then call DrawDefaultView, which
' for geodetic input first replaces degree coordinates with pseudo-Mercator easting/northing and
' then fits the net to the window.
Imports System.Drawing.Drawing2D


Public Class NetView
    Inherits System.Windows.Forms.UserControl

    Public ReadOnly Property StationPoints As Dictionary(Of Integer, StationView)
        Get
            Return stations
        End Get
    End Property
    Private stations As New Dictionary(Of Integer, StationView)
    Public Property ObservationLines As New ConnectionLineCollection
    Private tr As New GraphTransformation
    Private tooManyobservations As Boolean
    ''' <summary>
    ''' Scale bar anchored 10 px from the left and 45 px above the bottom; the Resize handler keeps
    ''' this anchor and the bar's width limit in step with the control.
    ''' </summary>
    Private scaleView As New ScaleView(New Point(10, Me.Height - 45), Me.Width)
    Private usedCoordType As NetistOptions.CoordinateType
    ''' <summary>
    ''' Starts with 0 as its first parameter and is replaced by NonProjectedCoordinatesInput; the
    ''' mouse readout also runs it in reverse to show latitude and longitude.
    ''' </summary>
    Private geoProjection As ProjectionFormulas.ProjectionFormula = New ProjectionFormulas.VisualizationPseudoMercatorProjectionFormula(0, 0, 0, New Ellipsoid(Ellipsoid.Template.GRS80))

    Public Property UsedCoordinateType As NetistOptions.CoordinateType
        Get
            Return usedCoordType
        End Get
        Set(value As NetistOptions.CoordinateType)
            usedCoordType = value
        End Set
    End Property
    Enum MouseMode As Integer
        Pan
        ZoomIn
        ZoomOut
    End Enum
    Public Property CurrentMouseMode As MouseMode = MouseMode.Pan


    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        ' Together with the double-buffer style above and painting only in WM_PAINT, this keeps
        ' redraws during pan and zoom from flickering.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.BackColor = Color.White

    End Sub


    ''' <summary>
    ''' Records the coordinate type and, when extends is True, fits all stations into view; with no
    ''' stations it only repaints. Projection has to come before fitting, because DrawExtends reads
    ''' the already projected station points.
    ''' </summary>
    Public Sub DrawDefaultView(ByVal extends As Boolean, ByVal usedCoordinateType As NetistOptions.CoordinateType)
        usedCoordType = usedCoordinateType

        If stations.Count = 0 Then
            Me.Invalidate()
            Exit Sub
        End If
        ' More than 200 lines switches painting to fast drawing without antialiasing.
        tooManyobservations = (ObservationLines.Count > 200)
        If extends Then
            If usedCoordType = NetistOptions.CoordinateType.Geodetic Then
                NonProjectedCoordinatesInput()
            End If
            DrawExtends(False)

        End If
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Resets the transformation, then sets scale and translation so the bounding box of all
    ''' stations fills 90% of the area above the lower strip, centered in it. For example, stations
    ''' 1000 wide and 500 tall in an 800 by 575 px area give xs 0.8 and ys 1.15, so the scale is 0.8
    ''' × 0.9 = 0.72.
    ''' </summary>
    Public Sub DrawExtends(ByVal refresh As Boolean)
        tr.SetDefaults()

        Dim center As New PointF
        If stations.Count = 0 Then Exit Sub
        Dim maxX As Double = stations.Values.Max(Function(s) s.Point.X)
        Dim minX As Double = stations.Values.Min(Function(s) s.Point.X)
        Dim maxY As Double = stations.Values.Max(Function(s) s.Point.Y)
        Dim minY As Double = stations.Values.Min(Function(s) s.Point.Y)

        center.X = (maxX + minX) / 2
        center.Y = (maxY + minY) / 2

        Dim outHeigth = Me.Height - Me.strip_Lower.Height
        Dim scrCenter = New Point(CInt(Me.Width / 2), CInt(outHeigth / 2))

        ' A zero span, with all stations on one horizontal or vertical line or at one point, makes
        ' these ratios infinite or NaN, and the check below replaces that by a scale of 1.
        Dim ys = outHeigth / (maxY - minY)
        Dim xs = Me.Width / (maxX - minX)

        If ys < xs Then
            tr.ScaleFactor = ys
        Else
            tr.ScaleFactor = xs
        End If

        tr.ScaleFactor *= 0.9

        If Double.IsNaN(tr.ScaleFactor) Or Double.IsInfinity(tr.ScaleFactor) Then
            tr.ScaleFactor = 1
        End If

        tr.TranslationX = scrCenter.X - tr.ScaleFactor * center.X
        ' Y adds the scaled center where X subtracts it, so net Y is treated as running opposite
        ' to screen Y.
        tr.TranslationY = scrCenter.Y + tr.ScaleFactor * center.Y

        If refresh Then
            Me.Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' Treats Point.X as longitude and Point.Y as latitude in degrees and overwrites each station
    ''' point with projected easting and northing, using the mean longitude as the projection's
    ''' first parameter. Once it has run, the points are no longer degrees, so it must run only once
    ''' per loaded set of geodetic points.
    ''' </summary>
    Private Sub NonProjectedCoordinatesInput()
        'determine average longitude (needed for projection)
        Dim avgLon = stations.Values.Average(Function(x) x.Point.X)
        geoProjection = New ProjectionFormulas.VisualizationPseudoMercatorProjectionFormula(avgLon, 0, 0, New Ellipsoid(Ellipsoid.Template.GRS80))

        'convert to projected coordinates from degrees
        For Each station In stations.Values
            Dim loc = New Coordinates.GeodeticCoord(station.Point.Y, station.Point.X, 0, Coordinates.GeodeticCoord.Unit.Degrees)
            Dim p = loc.Convert(geoProjection)
            station.Point = New PointF(p.Easting, p.Northing)
        Next
    End Sub

    Private Sub Net_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim gfx As Graphics = e.Graphics

        ' While a mouse button is held or the net is large, lines are drawn without antialiasing
        ' so redraws stay fast.
        If mousePressed Or tooManyobservations Then
            gfx.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        Else
            gfx.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        End If

        ' Lines are painted before stations so station symbols sit on top, and the scale bar is
        ' drawn last.
        For Each obs In ObservationLines.Values
            obs.Paint(gfx, stations, tr)
        Next

        For Each stat In stations.Values
            stat.Paint(gfx, tr)
        Next
        scaleView.Paint(gfx, tr)
    End Sub
    Private Sub NetView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        mousePressed = True
        scaleView.Position = New Point(10, Me.Height - 45)
        scaleView.SetMaxWidth(Me.Width)
        Me.Invalidate()
        mousePressed = False
    End Sub
    Private tempCursor As Cursor
    ''' <summary>
    ''' Each read builds a fresh cursor from the icon for the current mouse mode and disposes the
    ''' one built by the previous read; the setter only passes the value to the base control.
    ''' </summary>
    Public Overrides Property Cursor As Cursor
        Get
            If tempCursor IsNot Nothing Then
                tempCursor.Dispose()
            End If
            Select Case Me.CurrentMouseMode
                Case MouseMode.Pan
                    tempCursor = New Cursor(My.Resources.hand_16.Handle)
                Case MouseMode.ZoomIn
                    tempCursor = New Cursor(My.Resources.zoom_in_16.Handle)
                Case Else
                    tempCursor = New Cursor(My.Resources.zoom_out_16.Handle)
            End Select
            Return tempCursor
        End Get
        Set(value As Cursor)
            MyBase.Cursor = value
        End Set
    End Property

    Private mousePressed As Boolean
    Private mouseStart, mouseEnd As Point
    ''' <summary>
    ''' mousePressed is set for any button, but the start point is taken only for the left one.
    ''' </summary>
    Private Sub View_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        mousePressed = True
        If e.Button = Windows.Forms.MouseButtons.Left Then
            mouseStart = e.Location
        End If
    End Sub
    Private Sub View_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If mousePressed And e.Button = Windows.Forms.MouseButtons.Left Then
            Select Case Me.CurrentMouseMode
                Case MouseMode.Pan
                    ' Translation moves by the pixel delta since the last event and the start
                    ' point is reset, so panning follows the pointer step by step.
                    tr.TranslationX += e.X - mouseStart.X
                    tr.TranslationY += e.Y - mouseStart.Y
                    mouseStart = e.Location
                    Me.Invalidate()
                Case MouseMode.ZoomIn
                    ' The rubber band is redrawn from the previous and the new end point; on the
                    ' first move there is no previous end point yet, so only mouseEnd is recorded.
                    If mouseEnd <> Point.Empty Then
                        Using g As Graphics = Me.CreateGraphics()
                            XorDrawing.DrawRubberBandRectangle(g, mouseStart, mouseEnd, e.Location, True)
                        End Using
                    End If
                    mouseEnd = e.Location
            End Select
        End If


        ' The status strip shows the net coordinates under the pointer on every move, whether a
        ' button is pressed or not.
        Dim cord As PointF = tr.Graph2Net(Me.PointToClient(MousePosition))
        If usedCoordType = NetistOptions.CoordinateType.Projected Then
            tslbl_x.Text = String.Format("Easting: {0:0.00}", cord.X)
            tslbl_y.Text = String.Format("Northing: {0:0.00}", cord.Y)
        Else
            ' The reverse projection result is treated as radians with latitude first, and both
            ' values are turned into degrees before being formatted as degrees, minutes and
            ' seconds.
            Dim loc = geoProjection.ReverseFunction(cord.Y, cord.X)
            loc(0) /= (Math.PI / 180)
            loc(1) /= (Math.PI / 180)

            tslbl_x.Text = "Lat: " + Degree.Deg2Dms(loc(0), 4)
            tslbl_y.Text = "Lon: " + Degree.Deg2Dms(loc(1), 4)

        End If
    End Sub
    ''' <summary>
    ''' Finishes a left-button gesture for the zoom modes, then always clears the press state and
    ''' both points so the next gesture starts without an old rubber band end.
    ''' </summary>
    Private Sub View_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If mousePressed And e.Button = Windows.Forms.MouseButtons.Left Then
            If CurrentMouseMode = MouseMode.ZoomIn Then
                Dim dx As Integer = mouseEnd.X - mouseStart.X
                Dim dy As Integer = mouseEnd.Y - mouseStart.Y
                Dim tmpCenter = New Point(mouseStart.X + dx / 2, mouseStart.Y + dy / 2)
                ' Only a box dragged by more than 10 px each way zooms to the box; anything else,
                ' a click with no move included, acts as a click zooming 2.5 times.
                If mouseEnd <> Point.Empty And Math.Abs(dx) > 10 And Math.Abs(dy) > 10 Then
                    dx = Math.Abs(dx)
                    dy = Math.Abs(dy)
                    ' Zooms by the smaller of the width and height ratios so the whole box fits.
                    ' For example, a 200 by 100 px box in an 800 by 600 control gives 4 and 6, so
                    ' the zoom is 4, and the box midpoint is moved to the control center.
                    Dim zfx As Single = Me.Size.Width / dx
                    Dim zfy As Single = Me.Size.Height / dy
                    Zoom(If(zfx < zfy, zfx, zfy), tmpCenter, True)
                Else
                    Zoom(2.5F, e.Location, True)
                End If
            End If
            If CurrentMouseMode = MouseMode.ZoomOut Then
                Zoom(0.4F, e.Location, True)
            End If
            Invalidate()
        End If
        mousePressed = False
        mouseStart = Point.Empty
        mouseEnd = Point.Empty
    End Sub
    Private Sub View_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If e.Delta > 0 Then
            ' Zooming in by 1.4 and out by 0.7142, close to 1/1.4, makes an in step and an out
            ' step nearly cancel; the point under the pointer stays fixed.
            Zoom(1.4F, e.Location, False)
        ElseIf e.Delta < 1 Then
            Zoom(0.7142F, e.Location, False)
        End If
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Scales the whole mapping by zoomstep. With pt2center False, adding atPoint × (1 − zoomstep)
    ''' keeps the net point under atPoint at the same screen spot. With True, that net point moves
    ''' to the control center: a 2.5 zoom at (100, 50) in an 800 by 600 control puts it at (400,
    ''' 300).
    ''' </summary>
    Private Sub Zoom(ByVal zoomstep As Single, ByVal atPoint As Point, ByVal pt2center As Boolean)
        ' The check runs before multiplying, so the scale can overshoot a limit by one step; once
        ' outside the range, only zooming back toward it is allowed.
        If (tr.ScaleFactor > 10000000000.0 And zoomstep > 1) OrElse (tr.ScaleFactor < 0.0000000001 And zoomstep < 1) Then Exit Sub
        tr.ScaleFactor *= zoomstep
        tr.TranslationX *= zoomstep
        tr.TranslationY *= zoomstep
        If pt2center Then
            tr.TranslationX += Me.Width / 2 - zoomstep * atPoint.X
            tr.TranslationY += Me.Height / 2 - zoomstep * atPoint.Y
        Else
            tr.TranslationX += atPoint.X * (1 - zoomstep)
            tr.TranslationY += atPoint.Y * (1 - zoomstep)
        End If
    End Sub

End Class

''' <summary>
''' Dictionary of lines keyed by the (smaller id, larger id) pair of the stations they join.
''' </summary>
Public Class ConnectionLineCollection
    Inherits Dictionary(Of Tuple(Of Integer, Integer), ConnectionLine)
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Keeps one line per unordered station pair. Adding the same pair again, in either direction,
    ''' keeps the existing line and raises its colour to the higher enum value, so Gps outranks
    ''' Levelling, which outranks TotalStation.
    ''' </summary>
    Public Overloads Sub Add(ByVal fromId As Integer, ByVal toId As Integer, ByVal type As ConnectionLine.ObservationColour)
        Dim l As New ConnectionLine(fromId, toId, type)
        Dim key = l.Connecting
        If Me.ContainsKey(key) Then
            l = MyBase.Item(key)
            If type > l.ObsColouring Then
                l.ObsColouring = type
            End If
        Else
            MyBase.Add(key, l)
        End If
    End Sub
    Public Sub AddRelativeEllipse(ByVal fromId As Integer, ByVal toId As Integer, ByVal ellipse As EllipseView)
        ' The key is built in the order given, so it finds a line only when fromId is the smaller
        ' id, matching how ConnectionLine orders its pair; otherwise the ellipse is not attached.
        Dim key = New Tuple(Of Integer, Integer)(fromId, toId)
        If Me.ContainsKey(key) Then
            Me.Item(key).RelativeEllipse = ellipse
        End If
    End Sub
End Class


Public Class ConnectionLine
    Private _conn As Tuple(Of Integer, Integer)

    Public ReadOnly Property Connecting As Tuple(Of Integer, Integer)
        Get
            Return _conn
        End Get
    End Property
    Private _colour As ObservationColour
    Public Property ObsColouring As ObservationColour
        Get
            Return _colour
        End Get
        Set(value As ObservationColour)
            _colour = value
        End Set
    End Property
    Public WriteOnly Property RelativeEllipse As EllipseView
        Set(value As EllipseView)
            _relEllipse = value
        End Set
    End Property
    Private _relEllipse As EllipseView

    Enum ObservationColour As Integer
        TotalStation
        Levelling
        Gps
    End Enum

    Public Sub New(ByVal fromId As Integer, ByVal toId As Integer, ByVal type As ObservationColour)
        ' Storing the smaller id first makes A–B and B–A give the same key.
        If fromId < toId Then
            _conn = New Tuple(Of Integer, Integer)(fromId, toId)
        Else
            _conn = New Tuple(Of Integer, Integer)(toId, fromId)
        End If
        _colour = type
    End Sub

    ''' <summary>
    ''' Looks up both end stations by id, so each id in the pair must exist in the stations
    ''' dictionary. The line is drawn in the pen for its observation type unless observations are
    ''' hidden. The relative ellipse is placed at the line midpoint by translating there, rotating
    ''' by Theta and shifting back by half its size, and the transform is reset afterwards so later
    ''' drawing is unaffected.
    ''' </summary>
    Public Sub Paint(ByVal gfx As Graphics, ByVal stations As Dictionary(Of Integer, StationView), ByVal transf As GraphTransformation)
        Dim from As StationView = stations(Connecting.Item1)
        Dim [to] As StationView = stations(Connecting.Item2)
        Dim p0 As PointF = transf.Net2Graph(from.Point)
        Dim p1 As PointF = transf.Net2Graph([to].Point)

        If Not NetViewOptions.HideObservations Then
            Select Case _colour
                Case ObservationColour.TotalStation
                    gfx.DrawLine(NetViewOptions.TotalStationColor, p0, p1)
                Case ObservationColour.Levelling
                    gfx.DrawLine(NetViewOptions.LevellingColor, p0, p1)
                Case ObservationColour.Gps
                    gfx.DrawLine(NetViewOptions.GNSSColor, p0, p1)
            End Select
        End If


        If Not (_relEllipse.IsEmpty Or NetViewOptions.HideRelEllipses) Then
            Dim angle As Double = _relEllipse.Theta
            ' A and B are doubled to full axis lengths and used directly as pixels, without going
            ' through the net transformation.
            Dim width As Integer = _relEllipse.A * 2
            Dim height As Integer = _relEllipse.B * 2

            Dim offX As Single = (p1.X - p0.X) / 2 + p0.X
            Dim offY As Single = (p1.Y - p0.Y) / 2 + p0.Y
            gfx.TranslateTransform(offX, offY)
            gfx.RotateTransform(_relEllipse.Theta, MatrixOrder.Prepend)
            gfx.TranslateTransform(-0.5 * height, -0.5 * width)

            gfx.DrawEllipse(NetViewOptions.RelEllipsePen, 0, 0, height, width)
            gfx.ResetTransform()
        End If
    End Sub

End Class
