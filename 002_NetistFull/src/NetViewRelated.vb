' Draws the network view's map furniture and stations. ScaleView paints a scale bar, a north arrow
' and an ellipse legend at a fixed pixel position. StationView paints one station marker, its
' label and an optional absolute error ellipse. Both map distances or coordinates to pixels
' through the GraphTransformation passed to Paint and take styling from the shared NetViewOptions.
' Each Paint resets the Graphics transform at the end, so later drawing is unaffected.
Imports System.Math

Public Class ScaleView

    Private _pos As Point
    Private _maxWidth As Integer

    Public Sub New(position As Point, viewWidth As Integer)
        _pos = position
        SetMaxWidth(viewWidth)
    End Sub

    Public Sub Paint(gfx As Graphics, tf As GraphTransformation)
        Dim width = GetScaleWidth(tf)
        Dim widthPx = CInt(width * tf.ScaleFactor)
        gfx.DrawLine(Pens.Black, _pos.X, _pos.Y, _pos.X + widthPx, _pos.Y)

        Dim rect As New Rectangle(0, 0, widthPx, 10)
        Dim halfRectWidth = CInt(widthPx / 2)
        ' Later coordinates are relative to the bar's left end, and each following translation
        ' builds on the previous one.
        gfx.TranslateTransform(_pos.X, _pos.Y)
        gfx.DrawRectangle(Pens.Black, rect)

        Dim t As Point = New Point(0, -70)
        Dim r As Point = New Point(14, -95)
        Dim l As Point = New Point(28, -70)
        Dim c As Point = New Point(14, -82)
        Dim right() As Point = {r, l, c}
        Dim left() As Point = {t, r, c}

        gfx.DrawPolygon(Pens.Black, right)
        gfx.DrawPolygon(Pens.Black, left)
        gfx.FillPolygon(Brushes.Black, right)
        gfx.FillPolygon(Brushes.White, left)
        Using northFont As New Font("Microsoft Sans Serif", 15)
            gfx.DrawString("N", northFont, Brushes.Black, 5, -70)
        End Using

        ' The rect is reused as the filled top-left half of the bar; after shifting right by half
        ' the width and down 5, the same rect fills the bottom-right half, which gives the
        ' alternating pattern.
        rect.Width = halfRectWidth
        rect.Height = 5
        gfx.FillRectangle(Brushes.Black, rect)
        gfx.TranslateTransform(halfRectWidth, 5)
        gfx.DrawString(width.ToString("0.0# meters"), SystemFonts.DefaultFont, Brushes.Black, -25, -25)

        gfx.FillRectangle(Brushes.Black, rect)

        gfx.TranslateTransform(halfRectWidth + 20, -10)
        gfx.DrawEllipse(Pens.Black, 25, 0, 60, 20)
        gfx.DrawLine(Pens.Black, 55, 10, 85, 10)
        ' The legend shows the same value the options dialog edits, which is 0.01 divided by
        ' EllipseScaler.
        gfx.DrawString((0.01 / NetViewOptions.EllipseScaler).ToString("0.000# meters"), SystemFonts.DefaultFont, Brushes.Black, 29, -15)

        gfx.ResetTransform()
    End Sub

    ''' <summary>
    ''' Picks a round bar length that fits in _maxWidth pixels. With _maxWidth 200 and ScaleFactor
    ''' 0.25, log10(800) = 2.90, so the floor is 2 and the fraction 0.90 &gt; 0.6 gives 5 × 100 =
    ''' 500; a fraction of 0.6 or less gives just the power of ten.
    ''' </summary>
    Private Function GetScaleWidth(tf As GraphTransformation) As Double
        Dim logWidth = Log10(_maxWidth / tf.ScaleFactor)
        Dim floor = CInt(Math.Floor(logWidth))
        Dim base = 10.0 ^ floor
        If (logWidth - floor > 0.6) Then
            Return 5 * base
        Else
            Return base
        End If
    End Function

    Public Property Position As Point
        Set(value As Point)
            _pos = value
        End Set
        Get
            Return _pos
        End Get
    End Property

    Public Sub SetMaxWidth(viewWidth As Integer)
        ' The bar may take at most a quarter of the view width, so 800 px gives 200.
        _maxWidth = CInt(viewWidth / 4)
    End Sub

End Class

Public Class StationView
    'Stores data on stations drawn in the network view

    Private _name As String
    Private _point As PointF
    Private _ref As Boolean
    Private _visible As Boolean
    Private _ellipse As EllipseView

    Public Sub New(name As String, reference As Boolean, x As Single, y As Single)
        _name = name
        _ref = reference
        _point = New PointF(x, y)
    End Sub

    Public Sub Paint(gfx As Graphics, transf As GraphTransformation)
        Dim graphPoint = transf.Net2Graph(_point)
        If _ref Then 'station is reference
            'Display as triangle
            Dim v1 = New Point(graphPoint.X - 9.2, graphPoint.Y + 8)
            Dim v2 = New Point(graphPoint.X + 9.2, graphPoint.Y + 8)
            Dim v3 = New Point(CInt(graphPoint.X), graphPoint.Y - 9.2)
            gfx.FillPolygon(NetViewOptions.StationBrush, {v1, v2, v3})
        Else
            'display station with circle marker
            gfx.DrawEllipse(NetViewOptions.StationPen, graphPoint.X - 8, graphPoint.Y - 8, 16, 16)
        End If
        gfx.DrawString(_name, NetViewOptions.StationFont, NetViewOptions.StationBrush, graphPoint.X + 10, graphPoint.Y + 10)

        If Not (_ellipse.IsEmpty Or NetViewOptions.HideAbsEllipses) Then
            Dim theta = _ellipse.Theta
            Dim axisVert As Integer = _ellipse.A * 2
            Dim axisHoriz As Integer = _ellipse.B * 2

            'Set up transformation for the ellipses
            gfx.TranslateTransform(graphPoint.X, graphPoint.Y)
            ' The origin is moved to the station, rotated by Theta degrees, then shifted back by
            ' half of each axis so that the ellipse drawn from (0,0) is centred on the station;
            ' before rotation, B sets the horizontal axis and A the vertical one.
            gfx.RotateTransform(_ellipse.Theta, Drawing2D.MatrixOrder.Prepend)
            gfx.TranslateTransform(-0.5 * axisHoriz, -0.5 * axisVert)
            gfx.DrawEllipse(NetViewOptions.AbsEllipsePen, 0, 0, axisHoriz, axisVert)
            gfx.ResetTransform()
        End If
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public Property Point As PointF
        Set(value As PointF)
            _point = value
        End Set
        Get
            Return _point
        End Get
    End Property

    Public ReadOnly Property IsVisible As Boolean
        Get
            Return _visible
        End Get
    End Property

    Public WriteOnly Property AbsoluteEllipse As EllipseView
        Set(value As EllipseView)
            _ellipse = value
        End Set
    End Property

End Class
