' Runs the last stages of a levelling network adjustment. It solves the normal equations with
' selected points tied together, then estimates the parameters of an auxiliary GNSS-levelling
' model, derives residual, redundancy and group variance statistics, and applies F- and t-tests.
' AdjustWithAdiaforesMerikes shows the PartialInner dialog and continues only when residentdesm is
' 4 and resmereswt is set afterwards. It writes every result into the shared data object and then
' reaches AdjustLastpHase through GNSS. AdjustLastpHase reads the stored values (resf, resskap22,
' resvkapl, rescvl, CxFull), tests them and opens the results form. The stopwatch stp is paused
' while the dialog is open and stopped before the final timing is stored.
Imports MatLibO
Imports System.Xml.Linq
Partial Public Class LevellingAdjustment

#Region "Fields"
#End Region

    ''' <summary>
    ''' Performs adjustment using free adiafores Merikes 3x4 model
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AdjustWithAdiaforesMerikes()
        data.reselax = Nothing
        data.resple = Nothing
        ' The stopwatch is paused while the modal dialog waits for the user, so that waiting time
        ' is not counted in data.watch.
        stp.Stop()
        Dim inner As New PartialInner(Me)
        inner.StartPosition = FormStartPosition.CenterParent
        inner.ShowDialog(_prj)
        inner.Dispose()
        stp.Start()

        ' Only mode 4 with a chosen point list continues. Otherwise the method returns without
        ' showing any result.
        If data.residentdesm <> 4 Then Exit Sub
        If data.resmereswt Is Nothing Then Exit Sub

        ' With scaling on, AdjustWithAdiaforesMerikesPleonazouses does the work instead of the
        ' solve below.
        If data.scale = True Then AdjustWithAdiaforesMerikesPleonazouses() : Exit Sub

        Dim c As Double
        ' N is a working copy, so the constraint added below leaves data.resN unchanged.
        Dim N(0 To data.resunk - 1, 0 To data.resunk - 1) As Double
        Dim Q(0 To data.resunk - 1, 0 To data.resunk - 1) As Double
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                N(i, j) = data.resN(i, j)
            Next
        Next
        ' reselax maps each chosen point to its index among the unknowns by matching it against
        ' respoints. A point with no match keeps index 0.
        Dim reselax(0 To data.resunk - 1) As Integer
        For i = 0 To data.resmereswt.Length - 1
            For j = 0 To data.resunk - 1
                If data.resmereswt(i) = data.respoints(j) Then
                    reselax(i) = j
                    Q(j, j) = 1
                End If
            Next
        Next

        ' Q becomes a block of ones over the chosen unknowns, so xᵀQx equals the square of the sum
        ' of those unknowns.
        For i = 0 To data.resmereswt.Length - 2
            For j = i + 1 To data.resmereswt.Length - 1
                Q(reselax(i), reselax(j)) = 1
                Q(reselax(j), reselax(i)) = 1
            Next
        Next
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                ' Adding a huge multiple of Q penalises any nonzero sum of the chosen unknowns.
                ' With 3 chosen points, each affected entry grows by 3·10^12.
                N(i, j) = N(i, j) + (data.resmereswt.Length * 10 ^ 12) * Q(i, j)
            Next
        Next
        Dim T(0 To data.resunk - 1, 0 To data.resunk - 1) As Double
        ' Cholesky factorisation N = T·Tᵀ with T lower triangular. Each diagonal is the square
        ' root of the reduced pivot, and each entry below it is the reduced value divided by that
        ' pivot. A negative pivot gives NaN rather than an exception.
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                c = N(i, j)
                For k = 0 To i - 1
                    c = c - T(i, k) * T(j, k)
                Next
                If i = j Then
                    T(i, i) = Math.Sqrt(c)
                ElseIf i < j Then
                    T(j, i) = c / T(i, i)
                End If
            Next
        Next


        For i = 0 To data.resunk - 1
        Next

        Dim TT(0 To data.resunk - 1, 0 To data.resunk - 1) As Double
        For i = 0 To data.resunk - 1
            T(i, i) = 1 / T(i, i) 'inversion
        Next
        ' Inverts the factor in place, column by column and downwards within a column. T(k,j) for
        ' k<i already holds the inverse, while T(i,k) for k>j still holds the factor because later
        ' columns are untouched. The recurrence needs exactly this mix, so changing the loop order
        ' would break it.
        For j = 0 To data.resunk - 2 'inversion
            For i = j + 1 To data.resunk - 1
                For k = j To i - 1
                    TT(i, j) = TT(i, j) + T(i, k) * T(k, j)
                Next
                T(i, j) = TT(i, j) * (-T(i, i))
            Next
        Next


        Dim Qxy(0 To data.resunk - 1, 0 To data.resunk - 1) As Double
        Dim Qxx_check(0 To data.resunk - 1, 0 To data.resunk - 1) As Double
        ' Qxy = T⁻ᵀ·T⁻¹ is the inverse of the constrained normal matrix. The sum starts at k = i
        ' because the inverted factor is lower triangular, and the upper half is mirrored.
        For i = 0 To data.resunk - 1
            For j = 0 To i
                For k = i To data.resunk - 1
                    Qxy(i, j) = Qxy(i, j) + T(k, i) * T(k, j)
                    Qxy(j, i) = Qxy(i, j)
                Next
            Next
        Next

        ' The corrections u = Qxy·resu are added to the provisional values respross.
        Dim u(0 To data.resunk - 1) As Double
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                u(i) = u(i) + Qxy(i, j) * data.resu(j)
            Next
        Next

        Dim X(0 To data.resunk - 1) As Double
        For i = 0 To data.resunk - 1
            X(i) = data.respross(i) + u(i)
        Next
        data.resxa = X

        ' The Matrix constructor takes upper index bounds, as the fill loops show. With m =
        ' CInt(UsedGpsLevellingModel), the model block has m+1 parameters.
        Dim Nyy As New Matrix(CInt(ProjectOptions.UsedGpsLevellingModel), CInt(ProjectOptions.UsedGpsLevellingModel))
        Dim Nxy As New Matrix(data.resunk - 1, CInt(ProjectOptions.UsedGpsLevellingModel))
        Dim Uy As New Matrix(CInt(ProjectOptions.UsedGpsLevellingModel), 0)
        Dim Bay As New Matrix(data.respar - 1, CInt(ProjectOptions.UsedGpsLevellingModel))

        Dim Dy As New Matrix(CInt(ProjectOptions.UsedGpsLevellingModel), 0)
        Dim Ux As New Matrix(data.resunk - 1, 0)

        For i = 0 To data.resunk - 1
            Ux.Element(i, 0) = u(i)
        Next

        For i = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
            For j = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
                Nyy.Element(i, j) = data.resNyy(i, j)

            Next
        Next
        For i = 0 To data.resunk - 1
            For j = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
                Nxy.Element(i, j) = data.resNxy(i, j)
            Next
        Next

        For i = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
            Uy.Element(i, 0) = data.resuy(i)
        Next
        For i = 0 To data.respar - 1
            For j = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
                Bay.Element(i, j) = data.resBgps(i, j)
            Next
        Next
        ' Model parameters are solved from their own normal block after the coupling to the
        ' already solved point corrections is removed: Dy = Nyy⁻¹(Uy − Nxyᵀ·Ux).
        Dy = Nyy.CholeskyDecomposition(0.000000000000001).Inverse() * (Uy - Nxy.Transpose() * Ux)

        Dim W As New Matrix(data.respar - 1, data.respar - 1)
        Dim I1 As New Matrix(data.respar - 1, data.respar - 1)
        For i = 0 To data.respar - 1
            I1.Element(i, i) = 1
        Next

        Dim Pp As New Matrix(data.respar - 1, data.respar - 1)
        For i = 0 To data.respar - 1
            For j = 0 To data.respar - 1
                Pp.Element(i, j) = data.resp(i, j)
            Next
        Next

        ' W = I − B(BᵀPB)⁻¹BᵀP projects out the part of the misclosures that the model parameters
        ' can absorb, so W·l yields the residuals.
        W = I1 - Bay * (Bay.Transpose() * Pp * Bay).CholeskyDecomposition(0.000000000000001).Inverse() * Bay.Transpose() * Pp

        Dim vector1 As New Vector(data.respar - 1)
        Dim BAX(0 To data.respar - 1) As Double
        For i = 0 To data.respar - 1
            For j = 0 To data.resunk - 1
                BAX(i) = BAX(i) + data.resa(i, j) * u(j)
            Next
        Next
        ' l is the misclosure remaining after the point corrections: resb minus resa·u.
        Dim l(0 To data.respar - 1) As Double
        For i = 0 To data.respar - 1
            l(i) = data.resb(i) - BAX(i)
        Next

        For i = 0 To data.respar - 1
            vector1.Element(i) = l(i)
        Next

        Dim v1 As New Vector(data.respar - 1)
        v1 = W * vector1 ' ok

        Dim res1 As Double = v1.Transpose * Pp * v1
        ' Save data
        data.resf = data.respar - data.resunk + 1 - CInt(ProjectOptions.UsedGpsLevellingModel) - 1

        ' The degrees of freedom stored above equal observations minus unknowns minus model
        ' parameters (respar − resunk − m). For example, 20 observations, 8 unknowns and m = 1
        ' give 11. skap22 = vᵀPv / resf is the a posteriori variance factor.
        Dim skap22 As Double = res1 / data.resf
        'After common sigma zero

        Dim Qxx_prosepikries(0 To data.resunk - 1, 0 To data.resunk - 1) As Double

        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                ' The covariance of the unknowns is the cofactor matrix scaled by skap22. CxFull
                ' keeps it for AdjustLastpHase, which divides the factor back out.
                Qxx_prosepikries(i, j) = skap22 * Qxy(i, j)
            Next
        Next
        ReDim data.CxFull(0 To data.resunk - 1, 0 To data.resunk - 1)
        data.CxFull = Qxx_prosepikries

        Dim Cxfullmatrix As New Matrix(data.resunk - 1, data.resunk - 1)
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                Cxfullmatrix.Element(i, j) = Qxx_prosepikries(i, j)

            Next
        Next
        ' GetQyy fills data.Qyy or sets Gpsfailed, which is checked next. On failure nothing
        ' further is stored and no results form opens.
        GetQyy(skap22, Cxfullmatrix, Nyy, Nxy)

        If Gpsfailed = True Then MessageBox.Show("Not enough GNSS levelling observations to solve help parameters", "Critical", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub

        Dim cxd(0 To data.resunk - 1) As Double


        For i = 0 To data.resunk - 1
            cxd(i) = Math.Sqrt(Qxx_prosepikries(i, i))
        Next
        data.rescxdgv = cxd

        Dim vl(0 To data.respar - 1) As Double
        Dim cvl(0 To data.respar - 1) As Double
        Dim cyl(0 To data.respar - 1) As Double

        For i = 0 To data.respar - 1
            vl(i) = v1.Element(i)
        Next


        Dim Bx As New Matrix(data.respar - 1, data.resunk - 1)
        For i = 0 To data.respar - 1
            For j = 0 To data.resunk - 1
                Bx.Element(i, j) = data.resa(i, j)
            Next
        Next

        Dim mult1 As New Matrix(data.respar - 1, data.respar - 1)
        ' Covariance of the adjusted observations: the model part skap22·B(BᵀPB)⁻¹Bᵀ plus the
        ' point part W·A·Cx·Aᵀ·Wᵀ. cyl keeps the square roots of its diagonal.
        mult1 = skap22 * (Bay * (Bay.Transpose() * Pp * Bay).CholeskyDecomposition(0.000000000000001).Inverse() * Bay.Transpose()) + W * (Bx * Cxfullmatrix * Bx.Transpose()) * W.Transpose()
        For i = 0 To data.respar - 1
            cyl(i) = Math.Sqrt(mult1.Element(i, i))
        Next


        Dim mult2 As New Matrix(data.respar - 1, data.respar - 1)

        ' Residual covariance is skap22·P⁻¹ minus the adjusted-observation covariance. Negative
        ' diagonals from rounding are clamped to zero before the square root.
        mult2 = skap22 * Pp.CholeskyDecomposition(0.000000000000001).Inverse() - mult1
        Dim Cx1(0 To data.respar - 1) As Double

        For i = 0 To data.respar - 1
            Cx1(i) = Math.Max(mult2.Element(i, i), 0)
            Cx1(i) = Math.Sqrt(Cx1(i))
        Next
        For i = 0 To data.respar - 1
            cvl(i) = Cx1(i)
        Next


        Dim predres(0 To data.respar - 1) As Double
        Dim Cxc(0 To data.resunk - 1) As Double
        Dim Cxobs(0 To data.resunk - 1) As Double

        For i = 0 To data.resunk - 1

            Cxobs(i) = data.rescxdgv(i)
            Cxc(i) = 0
            data.resskap22 = skap22
        Next

        Dim Cx2(0 To data.respar - 1) As Double
        For i = 0 To data.respar - 1
            ' Redundancy number of each observation: (1/p − cyl²/skap22)·p. For example, p = 4 and
            ' cyl²/skap22 = 0.1 give 0.25 − 0.1 = 0.15, and times 4 that is 0.6.
            Cx2(i) = 1 / data.resp(i, i) - ((cyl(i) ^ 2) / skap22)
        Next
        Dim objects(0 To data.respar - 1)
        For i = 0 To data.respar - 1
            objects(i) = Cx2(i) * data.resp(i, i)
        Next
        For i = 0 To data.respar - 1
            predres(i) = objects(i)
        Next
        Dim v2 As New Vector(data.respar - 1)
        ' v2 = vᵀP, so summing v2(i)·v1(i) over a group gives that group's share of vᵀPv. This
        ' holds even when P is not diagonal.
        v2 = v1.Transpose * Pp
        ''''''Start preparetions'''''''''''''''''''''


        Dim b1, b2, b3, arA1, arA2, arA3 As Double

        '1 prepairations only for the triangulation points
        If data.respar1 > 0 Then
            ' Observations lie in three consecutive groups of sizes respar1, respartri and
            ' respargps. Each group's variance factor is its share of vᵀPv divided by the sum of
            ' its redundancy numbers, for example 2.4 / 3.0 = 0.8.
            For i = 0 To data.respar1 - 1
                arA1 = arA1 + (v2.Element(i) * v1.Element(i))
                b1 = predres(i) + b1
            Next
            b1 = arA1 / b1
            data.resso1 = b1
        End If

        '2 prepairation only for the levelling points
        If data.respartri > 0 Then
            For i = 0 To data.respartri - 1
                ' Indices are offset by respar1 to reach the second group.
                arA2 = arA2 + (v2.Element(i + data.respar1) * v1.Element(i + data.respar1))
                b2 = predres(i + data.respar1) + b2
            Next
            b2 = arA2 / b2
            data.resso2 = b2
        End If

        '3 prepairation only for the GNSS levelling observations
        If data.respargps > 0 Then
            For i = 0 To data.respargps - 1
                ' Indices are offset by the first two group sizes to reach the third group.
                arA3 = arA3 + (v2.Element(i + data.respar1 + data.respartri) * v1.Element(i + data.respar1 + data.respartri))
                b3 = predres(i + data.respar1 + data.respartri) + b3
            Next
            b3 = arA3 / b3
            data.resso3 = b3
        End If

        ''''''''''''''Finished preparations'''''''''''''''''
        data.resgrp1 = data.resskap22
        data.resgrp2 = 0
        data.resCxobs = Cxobs
        data.resCxc = Cxc
        data.resRedud = predres
        data.resxa = X

        For i = 0 To data.respar - 1
            v1.Element(i) = vl(i)
        Next
        data.resvkapl = vl
        data.rescvl = cvl
        data.rescyl = cyl

        Try

            ' Model 0 has one parameter, TiltsOnly two and any other model three. If Dy has fewer
            ' rows than are read here, the exception ends the method before GNSS, so the final
            ' phase and results form are skipped.
            If CInt(ProjectOptions.UsedGpsLevellingModel) = 0 Then
                data.resGMODEL1 = Dy.Element(0, 0)
            ElseIf ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsOnly Then
                data.resGMODEL1 = Dy.Element(0, 0)

                data.resGMODEL2 = Dy.Element(1, 0)

            Else
                data.resGMODEL1 = Dy.Element(0, 0)

                data.resGMODEL2 = Dy.Element(1, 0)

                data.resGMODEL3 = Dy.Element(2, 0)
            End If
        Catch ex As Exception
            Exit Sub
        End Try

        GNSS()
    End Sub

    ''' <summary>
    ''' Forwards straight to AdjustLastpHase.
    ''' </summary>
    Private Sub GNSS()
        AdjustLastpHase()
    End Sub

    ''' <summary>
    ''' Calculates the the last components of the adjustment (mean observation error, h-test, Ctheta)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AdjustLastpHase()
        ' Stopping here fixes the elapsed time that is stored in data.watch at the end. The
        ' stopwatch is not restarted.
        stp.Stop()

        Dim f3(0 To data.respar - 1) As Double
        Dim t(0 To data.respar - 1) As Double
        ' The chart is created only to reach its statistical functions.
        Dim c As New DataVisualization.Charting.Chart
        Dim t0 As Double
        Dim F, FF As Double

        Try

            Dim falpha2 As Double = ProjectOptions.AdjustmentOptions.FTestAlpha / 2
            ' The value exceeded with probability alpha/2 is the upper limit FF, and the one for 1
            ' − alpha/2 is the lower limit F. Integer.MaxValue as the second degree of freedom
            ' treats the reference variance as exactly known.
            FF = c.DataManipulator.Statistics.InverseFDistribution(falpha2, data.resf, Integer.MaxValue)
            F = c.DataManipulator.Statistics.InverseFDistribution(1 - falpha2, data.resf, Integer.MaxValue)
            ' The t quantile uses resf − 1 degrees of freedom, matching the residual
            ' transformation below.
            t0 = c.DataManipulator.Statistics.InverseTDistribution(ProjectOptions.AdjustmentOptions.TTestAlpha, data.resf - 1)
        Catch ex As Exception
            ' With one degree of freedom, t0 becomes zero and the method goes on with whatever F
            ' limits were reached. Any other failure ends the method with a message and no results
            ' form.
            If data.resf = 1 Then
                t0 = 0
            Else
                MessageBox.Show("Not enough Observations to solve", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End Try

        'f-test

        If data.MultiplyAccFalse = True Then

            ' When MultiplyAccFalse is set, the variance factor is first divided by the squared
            ' LevellingAccuracy. For example, skap22 = 0.0002 with accuracy 0.01 gives 2.
            Dim ux As Double = data.resskap22 / (ProjectOptions.LevellingAccuracy ^ 2)
            ' The test passes only when the value lies between the lower limit F and the upper
            ' limit FF.
            If ux <= FF And ux >= F Then
                data.resFtest = True
            Else
                data.resFtest = False
            End If

            data.statFMiddle = ux
        Else
            If data.resskap22 <= FF And data.resskap22 >= F Then
                data.resFtest = True
            Else
                data.resFtest = False
            End If
            data.statFMiddle = data.resskap22
        End If

        data.statFLeft = F
        data.statFRight = FF

        Dim ttest(0 To data.respar - 1) As Integer

        data.statExtError = t0
        For i = 0 To data.respar - 1
            ttest(i) = 0
            ' t is the residual over its standard deviation, and f3 converts it to a Student value
            ' with resf − 1 degrees of freedom. With resf = 11 and t = 2, f3 = 2·√(10/7) ≈ 2.39,
            ' which is flagged when t0 is smaller.
            t(i) = data.resvkapl(i) / data.rescvl(i)
            f3(i) = t(i) * Math.Sqrt((data.resf - 1) / (data.resf - (t(i) ^ 2)))

            If Math.Abs(f3(i)) > t0 Then
                ttest(i) = 1
            End If
        Next
        data.resExor = f3
        data.resTtest = ttest

        Dim tstatikoi As Integer = 0

        ' For modes other than 1 and 2, the type array is recreated with every entry zero. No
        ' unknown then counts as type 2, and the three Ortho arrays end up empty with bounds 0 To
        ' −1.
        If data.residentdesm <> 1 AndAlso data.residentdesm <> 2 Then ReDim data.resdesmtype(0 To data.resunk - 1)

        For i = 0 To data.resunk - 1
            ' The first pass counts unknowns of type 2 whose resw is not exactly 0.000001, sizing
            ' the arrays. The second pass fills them in the same order.
            If data.resdesmtype(i) = 2 And Not data.resw(i) = 0.000001 Then
                tstatikoi = tstatikoi + 1
            End If
        Next
        ReDim data.resOrtho1(0 To tstatikoi - 1)
        ReDim data.resOrtho2(0 To tstatikoi - 1)
        ReDim data.resOrtho3(0 To tstatikoi - 1)
        tstatikoi = 0
        For i = 0 To data.resunk - 1
            If data.resdesmtype(i) = 2 And Not data.resw(i) = 0.000001 Then
                If ProjectOptions.AdjustmentOptions.UseAposteriori = True Then
                    data.resOrtho1(tstatikoi) = data.rescxdgv(i)
                    ' A posteriori values keep the skap22 scale, while the a priori branch divides
                    ' variances by skap22. resOrtho3 is (w² − σ²/skap22)/w² in both cases, for
                    ' example 0.75 for w² = 4 and σ²/skap22 = 1.
                    data.resOrtho2(tstatikoi) = Math.Sqrt((data.resskap22 * (data.resw(i) ^ 2)) - (data.rescxdgv(i) ^ 2))
                ElseIf ProjectOptions.AdjustmentOptions.UseAposteriori = False Then
                    'apriori case
                    data.resOrtho1(tstatikoi) = Math.Sqrt((data.rescxdgv(i) ^ 2) / data.resskap22)
                    data.resOrtho2(tstatikoi) = Math.Sqrt((data.resw(i) ^ 2) - ((data.rescxdgv(i) ^ 2) / data.resskap22))
                End If
                data.resOrtho3(tstatikoi) = (((data.resw(i) ^ 2) - (data.rescxdgv(i) ^ 2) / data.resskap22) * (1 / (data.resw(i) ^ 2)))
                tstatikoi = tstatikoi + 1
            End If
        Next
        ' For a priori output, every stored standard deviation is rescaled by dividing its square
        ' by skap22. This runs after the Ortho values, which used the unscaled rescxdgv.
        If ProjectOptions.AdjustmentOptions.UseAposteriori = False Then
            For i = 0 To data.resunk - 1
                data.rescxdgv(i) = Math.Sqrt((data.rescxdgv(i) ^ 2) / data.resskap22)
                data.resCxc(i) = Math.Sqrt((data.resCxc(i) ^ 2) / data.resskap22)
                data.resCxobs(i) = Math.Sqrt((data.resCxobs(i) ^ 2) / data.resskap22)
            Next
            For i = 0 To data.respar - 1
                data.rescyl(i) = Math.Sqrt((data.rescyl(i) ^ 2) / data.resskap22)
                data.rescvl(i) = Math.Sqrt((data.rescvl(i) ^ 2) / data.resskap22)
            Next

        End If

        ' Dividing CxFull by skap22 recovers the cofactor matrix for GetCtheta.
        Dim CxFullmatrix20 As New Matrix(data.resunk - 1, data.resunk - 1)

        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1

                CxFullmatrix20.Element(i, j) = data.CxFull(i, j) / data.resskap22
            Next
        Next
        Dim ctheta As Vector = GetCtheta(CxFullmatrix20)
        data.Ctheta = New Double(1) {}
        data.Ctheta(0) = ctheta.Element(0)
        data.Ctheta(1) = ctheta.Element(1)

        data.watch = stp.ElapsedMilliseconds

        ' The results form opens modelessly, owned by _prj, and shows the filled data object.
        Dim resultform As New AdjustmentResults(data, _prj)
        resultform.Show(_prj)
    End Sub

    ''' <summary>
    ''' Builds the cofactor matrix of the model parameters into data.Qyy. s is the variance factor
    ''' used to turn the covariance cx back into cofactors.
    ''' </summary>
    Private Sub GetQyy(ByVal s As Double, ByVal cx As Matrix, ByVal Nyy As Matrix, ByVal Nxy As Matrix)
        Dim cy As New Matrix(data.resunk - 1, data.resunk - 1)
        Dim c As Double = 1 / s
        cy = cx * c

        Dim qyy As New Matrix(CInt(ProjectOptions.UsedGpsLevellingModel), CInt(ProjectOptions.UsedGpsLevellingModel))

        Try
            ' A failed factorisation sets Gpsfailed and leaves data.Qyy as it was.
            qyy = Nyy.CholeskyDecomposition(0.0000000001).Inverse()
        Catch ex As MatrixInverseException
            Gpsfailed = True
            Exit Sub
        End Try

        ' Adds qyy·Nxyᵀ·cy·Nxy·qyy to Nyy⁻¹. Because cy is a covariance-shaped matrix, this term
        ' never lowers the diagonal below that of Nyy⁻¹.
        qyy = qyy + (qyy * Nxy.Transpose() * cy * Nxy * qyy)

        ReDim data.Qyy(0 To CInt(ProjectOptions.UsedGpsLevellingModel), 0 To CInt(ProjectOptions.UsedGpsLevellingModel))

        For i = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
            For j = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
                data.Qyy(i, j) = qyy.Element(i, j)
            Next
        Next
    End Sub


    ''' <summary>
    ''' Gets the overall accuracy of the adjustment and its antilog according to paragraph 2.9.3.5 of the hellenic cadastre technical specs.
    ''' </summary>
    ''' <param name="Qx"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCtheta(ByVal Qx As Matrix) As Vector
        Dim c As New Vector(1, CType(0, Vector.Type))
        ' tmp1 is a 2×n matrix with a row of ones and a row of provisional values respross.
        ' Inverting tmp1·Qx⁻¹·tmp1ᵀ and taking the square roots of its diagonal gives the standard
        ' deviations of an offset and a slope fitted against respross with weight Qx⁻¹.
        Dim tmp1 As New Matrix(1, data.resunk - 1)
        Dim tmp2 As New Matrix(1, 1)

        For i = 0 To data.resunk - 1
            tmp1.Element(0, i) = 1
            tmp1.Element(1, i) = data.respross(i)
        Next

        ' The tolerance is passed as a string, which Visual Basic converts implicitly to Double.
        tmp2 = tmp1 * Qx.CholeskyDecomposition("0.00000000000000000001").Inverse() * tmp1.Transpose()
        tmp2 = tmp2.CholeskyDecomposition("0.00000000000000000001").Inverse()
        c.Element(0) = Math.Sqrt(tmp2.Element(0, 0))
        c.Element(1) = Math.Sqrt(tmp2.Element(1, 1))
        Return c
    End Function
    ''' <summary>
    ''' Returns the 2 dimensional Euclidean distance.
    ''' </summary>
    ''' <param name="f1">Latitude of the first point.</param>
    ''' <param name="f2">Latitude of the second point.</param>
    ''' <param name="l1">Longitude of the first point.</param>
    ''' <param name="l2">Longitude of the second point.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EllipsoidDist(ByVal f1 As Double, ByVal f2 As Double, ByVal l1 As Double, ByVal l2 As Double)
        With ProjectOptions
            ' Ellipsoid parameters are looked up by the project's ellipsoid name in the XML data
            ' on every call.
            Dim ell As XElement = XmlNetistFiles.XmlFilesPE.GetElementDirectly(.UsedEllipsoid.EllipsoidName, XmlNetistFiles.XmlFilesPE.DataType.Ellipsoids)

            Dim a = New XmlNetistFiles.XEllipsoid(ell)
            Dim e As Ellipsoid = a.CreateEllipsoidObject()
            Dim dLat As Double = f2 - f1
            Dim dLong As Double = l2 - l1

            Dim F As Double = f1 + f2

            Dim M As Double = ((e.getM(f1) + e.getM(f2)) / 2) 'MI
            Dim N As Double = e.getN(f1) + e.getN(f2)

            ' Math trigonometric functions take radians, so all four arguments must be in radians.
            ' F is the sum of the latitudes, and N is the sum of the radii returned by getN.
            Dim tmpStar As Double = Math.Atan2(Math.Sin(F) * Math.Tan(dLong / 2), Math.Cos(dLat / 2))

            Dim tmp As Double = Math.Sin(M * dLat / N)
            Dim tmpStarStar As Double = Math.Atan2(Math.Cos(F) * Math.Tan(dLong / 2), tmp) - tmpStar

            Dim D As Double = Math.Asin(Math.Cos(F) * Math.Sin(dLong / 2) / Math.Sin(tmpStarStar + tmpStar))
            ' The result is the angle D times N. With no As clause, it is returned as Object.
            Return D * N
        End With
    End Function

    Private Function Dms2Deg(ByVal degrees As Integer, ByVal minutes As Integer, ByVal seconds As Double)
        Dim tmp As Boolean
        ' The sign comes only from degrees. For example, (−23, 30, 0) gives −(23 + 0.5) = −23.5,
        ' while zero degrees gives a positive result unless minutes or seconds are negative.
        If degrees < 0 Then tmp = True
        Dim a As Double = Math.Abs(degrees) + minutes / 60 + seconds / 3600
        If tmp = True Then a = a * -1
        Return a
    End Function

    Private Function dms2rad(ByVal deegres As Double)
        ' Multiplies by π/180, so 180 gives π.
        Return deegres * Math.PI / 180
    End Function
    Private Sub check()
        For Each p As NetistDb.Station1DRow In _prj.DatabaseData.Stations.Rows
            ' Deleted rows are skipped because their field values cannot be read. For the others,
            ' k counts child rows through the first parent relation of SpiritLevelling.
            If Not p.RowState = DataRowState.Deleted Then
                Dim k As Integer = p.GetChildRows(_prj.DatabaseData.SpiritLevelling.ParentRelations(0)).Length
            End If
        Next
    End Sub
End Class
