' Stand-in for the elements of the chart control (System.Windows.Forms.DataVisualization.Charting):
' chart areas, axes, series, data points, legends, titles and their enumerations.
Imports System.Collections.ObjectModel
Imports System.Drawing

Namespace System.Windows.Forms.DataVisualization.Charting

    ''' <summary>
    ''' Only a few of the library's chart types are here; the library's enumeration has many more,
    ''' such as Line and Pie.
    ''' </summary>
    Public Enum SeriesChartType
        Column
        Point
        Area
        Bar
        StackedBar
        StackedBar100
    End Enum

    ''' <summary>
    ''' The library's Docking also has Top and Left; only Right and Bottom are here.
    ''' </summary>
    Public Enum Docking
        Right
        Bottom
    End Enum

    Public Enum PointSortOrder
        Ascending
        Descending
    End Enum

    Public Enum ChartColorPalette
        None
        SemiTransparent
    End Enum

    ''' <summary>An element a chart holds by name.</summary>
    Public MustInherit Class ChartNamedElement
        Public Property Name As String = ""

        Friend Overridable Sub SetName(ByVal text As String)
            Name = text
        End Sub
    End Class

    ''' <summary>Elements of one kind, reached by index or by name; any change redraws the chart.</summary>
    Public Class ChartNamedElementCollection(Of T As {ChartNamedElement, New})
        Inherits Collection(Of T)
        Private ReadOnly _chart As Chart

        Friend Sub New(ByVal chart As Chart)
            _chart = chart
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                For Each e As T In Me
                    If e.Name = name Then Return e
                Next
                Throw New ArgumentException("No chart element named " & name)
            End Get
        End Property

        ''' <summary>
        ''' A name already in the collection is accepted here, which leaves two elements with one
        ''' name, whereas the library's collection throws ArgumentException.
        ''' </summary>
        Public Overloads Function Add(ByVal name As String) As T
            Dim e As New T
            e.SetName(name)
            Add(e)
            Return e
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
            MyBase.InsertItem(index, item)
            Dim s = TryCast(CObj(item), Series)
            If s IsNot Nothing Then s.Chart = _chart
            _chart.Redraw()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _chart.Redraw()
        End Sub
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement
        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
        Public ReadOnly Property Area3DStyle As New ChartArea3DStyle
    End Class

    Public Class ChartArea3DStyle
        ' Kept as set; the stand-in draws flat.
        Public Property Enable3D As Boolean
    End Class

    Public Class Axis
        Public Property Title As String = ""
        Public Property TitleFont As Font
        ''' <summary>Every how many points a label is drawn; 0 lets the chart choose.</summary>
        Public Property Interval As Double
    End Class

    Public Class Legend
        Inherits ChartNamedElement
        Public Property Docking As Docking = Docking.Right
    End Class

    Public Class Title
        Inherits ChartNamedElement
        Public Property Text As String = ""

        Friend Overrides Sub SetName(ByVal text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class DataPoint
        Public Property YValues As Double()
        Public Property AxisLabel As String = ""
    End Class

    ''' <summary>The points of a series; Add and AddY take the Y values of one point.</summary>
    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)
        Private ReadOnly _series As Series

        Friend Sub New(ByVal series As Series)
            _series = series
        End Sub

        Public Overloads Function Add(ByVal ParamArray y As Double()) As DataPoint
            Dim values(Math.Max(y.Length, _series.YValuesPerPoint) - 1) As Double
            y.CopyTo(values, 0)
            Dim p As New DataPoint With {.YValues = values}
            Add(p)
            Return p
        End Function

        Public Function AddY(ByVal ParamArray y As Double()) As Integer
            Add(y)
            Return Count - 1
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As DataPoint)
            MyBase.InsertItem(index, item)
            _series.Chart?.Redraw()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _series.Chart?.Redraw()
        End Sub
    End Class

    Public Class Series
        Inherits ChartNamedElement

        Public Sub New()
            Points = New DataPointCollection(Me)
        End Sub

        Public ReadOnly Property Points As DataPointCollection
        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property YValuesPerPoint As Integer = 1
        Public Property IsValueShownAsLabel As Boolean
        Public Property MarkerSize As Integer = 5
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Friend Property Chart As Chart

        ''' <summary>Sorts the points by the Y value named: Y (the first), Y2, Y3 ...</summary>
        Public Sub Sort(ByVal pointSortOrder As PointSortOrder, ByVal sortBy As String)
            Dim order As Integer() = SortOrder(pointSortOrder, sortBy)
            Dim old As DataPoint() = Points.ToArray()
            Points.Clear()
            For Each i As Integer In order
                Points.Add(old(i))
            Next
        End Sub

        ''' <summary>The indexes of the points in sorted order; points of equal value keep their order.</summary>
        Friend Function SortOrder(ByVal pointSortOrder As PointSortOrder, ByVal sortBy As String) As Integer()
            sortBy = sortBy.Trim().ToUpperInvariant()
            ' Only Y, Y2, Y3 ... are known here. The library's Series.Sort also sorts by X and
            ' AxisLabel, which throw ArgumentException in this stub.
            If Not sortBy.StartsWith("Y") Then Throw New ArgumentException("Unknown sort value: " & sortBy)
            Dim n As Integer = If(sortBy = "Y", 0, Integer.Parse(sortBy.Substring(1)) - 1)
            Dim key As Func(Of Integer, Double) = Function(i) Points(i).YValues(n)
            Dim indexes = Enumerable.Range(0, Points.Count)
            If pointSortOrder = PointSortOrder.Ascending Then Return indexes.OrderBy(key).ToArray()
            Return indexes.OrderByDescending(key).ToArray()
        End Function
    End Class

End Namespace
