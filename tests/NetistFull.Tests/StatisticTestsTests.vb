Imports NetistFull.Adjustment
Imports Xunit

Public Class StatisticTestsTests

    ' Published table values: F(a; n, infinity) = chi-square(a; n) / n, sqrt(F(a; 1, n)) = t(a two-tailed; n).
    Private Const Tol As Double = 0.0005

    <Fact>
    Public Sub CriticalValues_MatchPublishedFAndTTables()
        ' 13 degrees of freedom, F test alpha 0.05 (two-sided), snooping alpha 0.05.
        Dim st As New StatisticTests(13, 0.05, 0.05)
        Dim tests As Double() = st.ExtractingTests()
        Assert.Equal(1.9027, tests(0), Tol)  ' F(0.025; 13, inf) = 24.7356 / 13
        Assert.Equal(0.3853, tests(1), Tol)  ' F(0.975; 13, inf) = 5.0088 / 13
        Assert.Equal(2.1788, tests(2), Tol)  ' t(0.05; 12) = sqrt(F(0.05; 1, 12) = 4.7472)
        Assert.Equal(1.9257, tests(3), Tol)  ' sqrt(F(0.05; 3, 10) = 3.7083)
        ' Error ellipses scale by 2 F(1 - confidence; 2, n): F(0.05; 2, 10) = 4.1028.
        Assert.Equal(2 * 4.1028, st.GetEllipseScaler(10, 0.95), 0.001)
        Assert.Equal(1.0, st.GetEllipseScaler(1, 0.95))
    End Sub

    <Fact>
    Public Sub Tests_AcceptInsideTheirBoundsAndRejectOutside()
        Dim st As New StatisticTests(13, 0.05, 0.05)
        Dim bounds As Double() = st.ExtractingTests()
        Assert.True(st.VarianceFTest(1.0))
        Assert.True(st.VarianceFTest(bounds(0)))
        Assert.True(st.VarianceFTest(bounds(1)))
        Assert.False(st.VarianceFTest(1.95))
        Assert.False(st.VarianceFTest(0.3))
        ' Snooping compares the absolute normalized error.
        Assert.True(st.SingleObservationSnooping(-2.1))
        Assert.False(st.SingleObservationSnooping(2.2))
        Assert.False(st.SingleObservationSnooping(-2.2))
        Assert.True(st.GpsBaselineSnooping(-1.9))
        Assert.False(st.GpsBaselineSnooping(1.95))
    End Sub

    <Fact>
    Public Sub FewDegreesOfFreedom_LeaveZeroCriticalValues()
        ' 3 degrees: F(0.05; 3, inf) = 2.6049 and F(0.95; 3, inf) = 0.1173, no GPS snooping value.
        Dim three As New StatisticTests(3, 0.1, 0.05)
        Assert.Equal(2.6049, three.ExtractingTests()(0), Tol)
        Assert.Equal(0.1173, three.ExtractingTests()(1), Tol)
        Assert.Equal(4.3027, three.ExtractingTests()(2), Tol)  ' t(0.05; 2)
        Assert.Equal(0.0, three.ExtractingTests()(3))
        Assert.False(three.GpsBaselineSnooping(0.01))
        ' 1 degree: no snooping value, so every nonzero error fails.
        Dim one As New StatisticTests(1, 0.05, 0.05)
        Assert.False(one.SingleObservationSnooping(0.01))
        Assert.True(one.SingleObservationSnooping(0))
        ' 0 degrees: both F bounds stay 0, only a variance of exactly 0 passes.
        Dim none As New StatisticTests(0, 0.05, 0.05)
        Assert.True(none.VarianceFTest(0))
        Assert.False(none.VarianceFTest(1.0))
        Assert.Throws(Of ArgumentException)(Function() New StatisticTests(-1, 0.05, 0.05))
    End Sub

End Class
