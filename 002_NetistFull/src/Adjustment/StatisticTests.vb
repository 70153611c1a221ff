' Computes critical values for adjustment tests from the F distribution, using the statistics
' formulas of a Windows Forms Chart. The constructor fixes the variance test bounds and the two
' snooping limits from the degrees of freedom and significance levels. The test methods only
' compare their input against those stored values, and ExtractingTests returns them.
' GetEllipseScaler computes its factor on each call from its own arguments.
Imports System.Windows.Forms.DataVisualization.Charting

Namespace Adjustment
    Public Class StatisticTests
        Private fTestHigh, fTestLow As Double
        Private singleSnoopTest, gpsSnoopTest As Double
        Private c As StatisticFormula

        Public Sub New(ByVal degreesOfFreedom As Integer, ByVal fTestAlpha As Double, ByVal snoopingAlpha As Double)
            If degreesOfFreedom < 0 Then Throw New ArgumentException("Degrees of freedom less than zero")
            ' The Chart is created only to reach its StatisticFormula instance.
            c = New DataVisualization.Charting.Chart().DataManipulator.Statistics
            ' A denominator of Int32.MaxValue makes the second degrees of freedom effectively
            ' unbounded. Limits whose condition fails stay 0: with 0 degrees of freedom every
            ' limit is 0, and with 2 or 3 only gpsSnoopTest stays 0. Tests against a zero limit
            ' pass only for an input of exactly zero.
            If degreesOfFreedom > 0 Then fTestHigh = c.InverseFDistribution(fTestAlpha / 2, degreesOfFreedom, Int32.MaxValue)
            If degreesOfFreedom > 0 Then fTestLow = c.InverseFDistribution(1 - fTestAlpha / 2, degreesOfFreedom, Int32.MaxValue)
            ' Snooping limits are square roots of F quantiles with 1 or 3 numerator degrees of
            ' freedom, compared against the absolute normalized error.
            If degreesOfFreedom > 1 Then singleSnoopTest = Math.Sqrt(c.InverseFDistribution(snoopingAlpha, 1, degreesOfFreedom - 1))
            If degreesOfFreedom > 3 Then gpsSnoopTest = Math.Sqrt(c.InverseFDistribution(snoopingAlpha, 3, degreesOfFreedom - 3))
        End Sub

        ''' <summary>
        ''' The factor is 2 * F(2, dof) at probability 1 - confidence; for example, confidence 0.95
        ''' is passed as 0.05. With one or zero degrees of freedom, the factor is 1.
        ''' </summary>
        Public Function GetEllipseScaler(ByVal degreesOfFreedom As Integer, ByVal confidence As Double) As Double
            If degreesOfFreedom > 1 Then
                Return 2 * c.InverseFDistribution(1 - confidence, 2, degreesOfFreedom)
            Else
                Return 1.0
            End If
        End Function

        Public Function VarianceFTest(ByVal variance As Double) As Boolean
            If variance <= Me.fTestHigh And variance >= Me.fTestLow Then Return True
            Return False
        End Function

        Public Function SingleObservationSnooping(ByVal extNormError As Double) As Boolean
            If Math.Abs(extNormError) <= Me.singleSnoopTest Then Return True
            Return False
        End Function

        Public Function GpsBaselineSnooping(ByVal extNormError As Double) As Boolean
            If Math.Abs(extNormError) <= Me.gpsSnoopTest Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Fixed order: high F bound, low F bound, single snooping limit, GPS snooping limit.
        ''' </summary>
        Public Function ExtractingTests() As Double()
            Return New Double() {Me.fTestHigh, Me.fTestLow, Me.singleSnoopTest, Me.gpsSnoopTest}
        End Function

    End Class
End Namespace
