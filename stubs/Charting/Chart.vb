' Stand-in for the chart control (System.Windows.Forms.DataVisualization.Charting.Chart), whose Mono
' build throws NotImplementedException. It draws the series of its first chart area plainly: columns,
' areas or points over the point index, the Y axis scaled to the data, with titles and legend.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Private Shared ReadOnly BaseColors As Color() = {Color.SteelBlue, Color.OrangeRed, Color.SeaGreen, Color.Goldenrod, Color.MediumPurple, Color.Teal}
        Private _initializing As Boolean

        Public Sub New()
            ChartAreas = New ChartNamedElementCollection(Of ChartArea)(Me)
            Series = New ChartNamedElementCollection(Of Series)(Me)
            Legends = New ChartNamedElementCollection(Of Legend)(Me)
            Titles = New ChartNamedElementCollection(Of Title)(Me)
            DataManipulator = New DataManipulator(Me)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            BackColor = Color.White
        End Sub

        Public ReadOnly Property ChartAreas As ChartNamedElementCollection(Of ChartArea)
        Public ReadOnly Property Series As ChartNamedElementCollection(Of Series)
        Public ReadOnly Property Legends As ChartNamedElementCollection(Of Legend)
        Public ReadOnly Property Titles As ChartNamedElementCollection(Of Title)
        Public ReadOnly Property DataManipulator As DataManipulator

        Private _palette As ChartColorPalette
        Public Property Palette As ChartColorPalette
            Get
                Return _palette
            End Get
            Set(ByVal value As ChartColorPalette)
                _palette = value
                Redraw()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            Invalidate()
        End Sub

        Friend Sub Redraw()
            If Not _initializing Then Invalidate()
        End Sub

        Private Function SeriesColor(ByVal index As Integer) As Color
            Dim c As Color = BaseColors(index Mod BaseColors.Length)
            ' Colours cycle through the six fixed BaseColors and only SemiTransparent changes
            ' them, to alpha 160; any other palette draws the same colours, unlike the library,
            ' where each palette has its own colour set.
            Return If(Palette = ChartColorPalette.SemiTransparent, Color.FromArgb(160, c), c)
        End Function

        Private Shared Function IsStacked(ByVal s As Series) As Boolean
            ' Only StackedBar and StackedBar100 pile up here; the library also stacks
            ' StackedColumn and StackedArea, which this stub draws as plain columns from zero.
            Return s.ChartType = SeriesChartType.StackedBar OrElse s.ChartType = SeriesChartType.StackedBar100
        End Function

        ''' <summary>
        ''' The bottom and top value drawn for each point of each series: stacked series pile up on
        ''' the ones before them (in percent of the pile for StackedBar100), columns and areas start
        ''' from zero, points are a single value.
        ''' </summary>
        Private Function Spans(ByVal n As Integer) As List(Of Double(,))
            Dim result As New List(Of Double(,))
            Dim pile(n - 1), total(n - 1) As Double
            For Each s As Series In Series
                If IsStacked(s) Then
                    For i = 0 To s.Points.Count - 1
                        total(i) += Math.Abs(s.Points(i).YValues(0))
                    Next
                End If
            Next
            For j = 0 To Series.Count - 1
                Dim s As Series = Series(j)
                Dim span(s.Points.Count - 1, 1) As Double
                For i = 0 To s.Points.Count - 1
                    Dim v As Double = s.Points(i).YValues(0)
                    If s.ChartType = SeriesChartType.StackedBar100 Then v = If(total(i) = 0, 0, 100 * v / total(i))
                    If IsStacked(s) Then
                        span(i, 0) = pile(i)
                        pile(i) += v
                    ElseIf s.ChartType = SeriesChartType.Point Then
                        span(i, 0) = v
                    End If
                    span(i, 1) = span(i, 0) + If(s.ChartType = SeriesChartType.Point, 0, v)
                Next
                result.Add(span)
            Next
            Return result
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim r As Rectangle = ClientRectangle
            r.Inflate(-10, -10)
            Dim centre As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}

            For Each t As Title In Titles
                If t.Text <> "" Then
                    Dim h As Integer = CInt(Math.Ceiling(g.MeasureString(t.Text, Font).Height))
                    g.DrawString(t.Text, Font, Brushes.Black, New RectangleF(r.X, r.Y, r.Width, h), centre)
                    r = New Rectangle(r.X, r.Y + h, r.Width, r.Height - h)
                End If
            Next

            ' One legend lists every series: a row at the bottom or a column at the right.
            If Legends.Count > 0 AndAlso Series.Count > 0 Then
                Dim lh As Integer = Font.Height + 4
                ' Only the first legend is drawn, and any docking but Bottom is placed at the
                ' right, while the library draws every legend and also docks at the top or left.
                Dim bottom As Boolean = Legends(0).Docking = Docking.Bottom
                Dim width As Integer = Series.Max(Function(s) CInt(g.MeasureString(s.Name, Font).Width)) + 24
                Dim x As Integer = If(bottom, r.X + Math.Max(0, (r.Width - width * Series.Count) \ 2), r.Right - width)
                Dim y As Integer = If(bottom, r.Bottom - lh, r.Y)
                For j = 0 To Series.Count - 1
                    Using b As New SolidBrush(SeriesColor(j))
                        g.FillRectangle(b, x, y + 3, 12, lh - 6)
                    End Using
                    g.DrawString(Series(j).Name, Font, Brushes.Black, x + 16, y + 2)
                    If bottom Then x += width Else y += lh
                Next
                If bottom Then r.Height -= lh Else r.Width -= width
            End If
            If ChartAreas.Count = 0 Then Return

            ' Only the first chart area is drawn; the library draws every chart area, each with
            ' its own series.
            Dim area As ChartArea = ChartAreas(0)
            Dim xFont As Font = If(area.AxisX.TitleFont, Font)
            Dim yFont As Font = If(area.AxisY.TitleFont, Font)
            Dim xTitleH As Integer = If(area.AxisX.Title = "", 0, xFont.Height + 4)
            Dim yTitleW As Integer = If(area.AxisY.Title = "", 0, yFont.Height + 4)
            g.DrawString(area.AxisX.Title, xFont, Brushes.Black, New RectangleF(r.X, r.Bottom - xTitleH, r.Width, xTitleH), centre)
            Dim state As GraphicsState = g.Save()
            g.TranslateTransform(r.X + yTitleW / 2.0F, r.Y + r.Height / 2.0F)
            g.RotateTransform(-90)
            g.DrawString(area.AxisY.Title, yFont, Brushes.Black, 0, 0, centre)
            g.Restore(state)

            ' The Y axis spans all finite values drawn, rounded out to a whole step.
            Dim n As Integer = If(Series.Count = 0, 0, Series.Max(Function(s) s.Points.Count))
            Dim spans As List(Of Double(,)) = Me.Spans(n)
            Dim values As New List(Of Double)
            For Each span In spans
                values.AddRange(span.Cast(Of Double)().Where(Function(v) Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v)))
            Next
            Dim yMin As Double = If(values.Count = 0, 0, values.Min())
            Dim yMax As Double = If(values.Count = 0, 1, values.Max())
            If yMax = yMin Then yMin -= 1 : yMax += 1
            Dim stepY As Double = NiceStep((yMax - yMin) / 5)
            yMin = Math.Floor(yMin / stepY) * stepY
            yMax = Math.Ceiling(yMax / stepY) * stepY
            Dim yLabelW As Single = Math.Max(g.MeasureString(yMin.ToString("G6"), Font).Width, g.MeasureString(yMax.ToString("G6"), Font).Width)

            ' X labels are drawn upright when they do not fit across their slot.
            Dim left As Integer = r.X + yTitleW + CInt(yLabelW) + 4
            Dim slot As Single = CSng((r.Right - left) / Math.Max(n, 1))
            Dim every As Integer = If(area.AxisX.Interval >= 1, CInt(area.AxisX.Interval), Math.Max(1, CInt(Math.Ceiling(40 / slot))))
            Dim labels(n - 1) As String
            For i = 0 To n - 1
                labels(i) = (i + 1).ToString()
                For Each s As Series In Series
                    If i < s.Points.Count AndAlso s.Points(i).AxisLabel <> "" Then labels(i) = s.Points(i).AxisLabel : Exit For
                Next
            Next
            Dim widest As Single = If(n = 0, 0, labels.Max(Function(l) g.MeasureString(l, Font).Width))
            Dim upright As Boolean = widest > slot * every
            Dim xLabelH As Integer = CInt(If(upright, Math.Min(widest, r.Height / 3), Font.Height)) + 4
            Dim plot As New Rectangle(left, r.Y, r.Right - left, r.Height - xTitleH - xLabelH)
            If plot.Width <= 0 OrElse plot.Height <= 0 Then Return
            Dim py As Func(Of Double, Single) = Function(v) CSng(plot.Bottom - (v - yMin) / (yMax - yMin) * plot.Height)
            Dim px As Func(Of Integer, Single) = Function(i) plot.X + (i + 0.5F) * slot

            Dim rightAlign As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
            For k = 0 To CInt(Math.Round((yMax - yMin) / stepY))
                Dim v As Double = yMin + k * stepY
                g.DrawLine(Pens.Gainsboro, plot.X, py(v), plot.Right, py(v))
                g.DrawString((Math.Round(v / stepY) * stepY).ToString("G6"), Font, Brushes.Black, plot.X - 2, py(v), rightAlign)
            Next
            For i = 0 To n - 1 Step every
                If upright Then
                    state = g.Save()
                    g.TranslateTransform(px(i), plot.Bottom + 2)
                    g.RotateTransform(90)
                    g.DrawString(labels(i), Font, Brushes.Black, 0, -Font.Height / 2.0F)
                    g.Restore(state)
                Else
                    g.DrawString(labels(i), Font, Brushes.Black, New RectangleF(px(i) - slot * every / 2, plot.Bottom + 2, slot * every, xLabelH), New StringFormat With {.Alignment = StringAlignment.Center})
                End If
            Next

            Dim zero As Single = py(Math.Max(yMin, Math.Min(yMax, 0)))
            For j = 0 To Series.Count - 1
                Dim s As Series = Series(j)
                Dim span As Double(,) = spans(j)
                Using b As New SolidBrush(SeriesColor(j)), p As New Pen(BaseColors(j Mod BaseColors.Length), 1.5F)
                    If s.ChartType = SeriesChartType.Area AndAlso s.Points.Count > 0 Then
                        Dim outline As New List(Of PointF) From {New PointF(px(0), zero)}
                        For i = 0 To s.Points.Count - 1
                            If Not Double.IsNaN(span(i, 1)) AndAlso Not Double.IsInfinity(span(i, 1)) Then outline.Add(New PointF(px(i), py(span(i, 1))))
                        Next
                        outline.Add(New PointF(px(s.Points.Count - 1), zero))
                        g.FillPolygon(b, outline.ToArray())
                        g.DrawLines(p, outline.ToArray())
                    End If
                    For i = 0 To s.Points.Count - 1
                        If Double.IsNaN(span(i, 1)) OrElse Double.IsInfinity(span(i, 1)) Then Continue For
                        Dim top As Single = py(span(i, 1))
                        If s.ChartType = SeriesChartType.Point Then
                            g.FillEllipse(b, px(i) - s.MarkerSize / 2.0F, top - s.MarkerSize / 2.0F, s.MarkerSize, s.MarkerSize)
                        ElseIf s.ChartType <> SeriesChartType.Area Then
                            Dim bottom As Single = py(span(i, 0))
                            g.FillRectangle(b, px(i) - slot * 0.35F, Math.Min(top, bottom), slot * 0.7F, Math.Abs(bottom - top))
                        End If
                        If s.IsValueShownAsLabel Then
                            g.DrawString(s.Points(i).YValues(0).ToString("G6"), Font, Brushes.Black, px(i), top - Font.Height, New StringFormat With {.Alignment = StringAlignment.Center})
                        End If
                    Next
                End Using
            Next
            g.DrawLine(Pens.Black, plot.X, plot.Y, plot.X, plot.Bottom)
            g.DrawLine(Pens.Black, plot.X, plot.Bottom, plot.Right, plot.Bottom)
        End Sub

        ''' <summary>The smallest of 1, 2 or 5 times a power of ten that is at least raw.</summary>
        Private Shared Function NiceStep(ByVal raw As Double) As Double
            Dim p As Double = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            For Each m As Double In {1.0, 2.0, 5.0}
                If m * p >= raw Then Return m * p
            Next
            Return 10 * p
        End Function

    End Class

End Namespace
