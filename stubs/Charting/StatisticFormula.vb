' Stand-in for the chart control's DataManipulator and StatisticFormula
' (System.Windows.Forms.DataVisualization.Charting), whose Mono build throws NotImplementedException.
Imports MathNet.Numerics.Distributions

Namespace System.Windows.Forms.DataVisualization.Charting

    ''' <summary>Quantiles of the F and t distributions, handed on to MathNet.Numerics.</summary>
    Public Class StatisticFormula

        ''' <summary>The F value whose upper-tail probability is probability.</summary>
        Public Function InverseFDistribution(ByVal probability As Double, ByVal firstDegreeOfFreedom As Integer, ByVal secondDegreeOfFreedom As Integer) As Double
            Return FisherSnedecor.InvCDF(firstDegreeOfFreedom, secondDegreeOfFreedom, 1 - probability)
        End Function

        ''' <summary>The t value whose two-tailed probability is probability.</summary>
        Public Function InverseTDistribution(ByVal probability As Double, ByVal degreeOfFreedom As Integer) As Double
            Return StudentT.InvCDF(0, 1, degreeOfFreedom, 1 - probability / 2)
        End Function

    End Class

    ''' <summary>Sorting, grouping and statistics over the series of one chart.</summary>
    Public Class DataManipulator
        Private ReadOnly _chart As Chart

        Friend Sub New(ByVal chart As Chart)
            _chart = chart
        End Sub

        Public ReadOnly Property Statistics As New StatisticFormula

        ''' <summary>
        ''' Sorts the first named series by the value named (X, Y, Y2 ...) and puts the points of the
        ''' other named series in the same order, so points at one index stay together.
        ''' </summary>
        Public Sub Sort(ByVal pointSortOrder As PointSortOrder, ByVal sortBy As String, ByVal seriesName As String)
            Dim named As List(Of Series) = NamedSeries(seriesName)
            Dim order As Integer() = named(0).SortOrder(pointSortOrder, sortBy)
            For Each s As Series In named
                Dim old As DataPoint() = s.Points.ToArray()
                s.Points.Clear()
                For Each i As Integer In order
                    If i < old.Length Then s.Points.Add(old(i))
                Next
            Next
        End Sub

        ''' <summary>
        ''' Merges, in each named series, the points that share an axis label into one point at the
        ''' place of the first; formula SUM adds up each of their Y values.
        ''' </summary>
        Public Sub GroupByAxisLabel(ByVal formula As String, ByVal inputSeriesName As String)
            If Not String.Equals(formula.Trim(), "SUM", StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException("Unknown grouping formula: " & formula)
            End If
            For Each s As Series In NamedSeries(inputSeriesName)
                Dim groups As New Dictionary(Of String, DataPoint)
                Dim merged As New List(Of DataPoint)
                For Each p As DataPoint In s.Points
                    Dim first As DataPoint = Nothing
                    If groups.TryGetValue(p.AxisLabel, first) Then
                        For k = 0 To Math.Min(first.YValues.Length, p.YValues.Length) - 1
                            first.YValues(k) += p.YValues(k)
                        Next
                    Else
                        groups.Add(p.AxisLabel, p)
                        merged.Add(p)
                    End If
                Next
                s.Points.Clear()
                For Each p As DataPoint In merged
                    s.Points.Add(p)
                Next
            Next
        End Sub

        Private Function NamedSeries(ByVal names As String) As List(Of Series)
            Return names.Split(","c).Select(Function(n) _chart.Series(n.Trim())).ToList()
        End Function

    End Class

End Namespace
