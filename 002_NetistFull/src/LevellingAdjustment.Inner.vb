' Runs the final stage of a free-network levelling adjustment after a dialog step.
' AdjustPhaseEleuthero pauses stp, shows the Inner dialog modally and stops if data.innercanceled
' is set. It then either calls AdjustPhaseEleutheroPleonazouses (when data.scale is True) or runs
' a single-constraint variant inline. Both paths read the normal matrix resN, right-hand side
' resu, approximate values respross, design matrix resa, observations resb and weights resp from
' data, and add datum constraints to the normal matrix. They invert it with a hand-written
' Cholesky factorisation, write adjusted values, variance factor, covariances, residual
' statistics, redundancy numbers and per-group variance estimates back into data, and finish by
' calling AdjustLastpHase.
Imports MatLibO
Imports System.Data.SQLite
Imports System.Math

Partial Public Class LevellingAdjustment
    ' Global variable

#Region "Third phase"
    'Will be executed after the 2nd phase(free adjustment)
    Private Sub AdjustPhaseEleutheroPleonazouses()

        'In order Unknowns being more than Parameters to run the 3rd phase t will be executed as to adjustment of pleonazouses
        data.reselax = Nothing
        ' reselax and resple are cleared before results are recomputed, and neither is set again
        ' in this method.
        data.resple = Nothing

        Dim i, j As Integer
        Dim resBa(data.resunk - 1, data.resunk - 1) As Double
        Dim res1b(data.respar - 1), res111(data.respar - 1), res11(data.resunk - 1), res11a(data.respar - 1) As Double
        Dim sum7, D, sum, resXA(data.resunk - 1) As Double
        Dim m, n, O As Integer

        ' qqq is a MatLibO copy of the resunk by resunk normal matrix, so the constraint term can
        ' be added with matrix operators.
        Dim qqq As New MatLibO.Matrix(data.resunk - 1, data.resunk - 1)

        Dim resinop(data.respar - 1) As Double
        Dim redvar(data.respar - 1) As Double

        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                qqq.Element(i, j) = data.resN(i, j)
            Next
        Next

        ' A has a row of ones and a row of the approximate values respross, with one column per
        ' unknown in resN's order; these two rows define the datum conditions of the scaled path.
        Dim A As New MatLibO.Matrix(1, data.resunk - 1)
        For m = 0 To data.resunk - 1

            A.Element(0, m) = 1.0
            A.Element(1, m) = data.respross(m)
        Next

        Dim U2 As New MatLibO.Matrix(1, data.resunk - 1)
        ' U2 is the 2 by 2 product of A and its transpose, scaled by 1e-12 before decomposition
        ' and inversion, so the inverse carries a large factor into the term A^T·U2·A added to the
        ' normal matrix.
        U2 = A * 0.000000000001 * A.Transpose
        U2 = U2.CholeskyDecomposition(0.000000000000001).Inverse()

        Dim G As New MatLibO.Matrix(data.resunk - 1, data.resunk - 1)
        ' G is the constrained normal matrix; everything below works on its element copy resBa
        ' rather than on MatLibO objects.
        G = qqq + A.Transpose * U2 * A


        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                resBa(i, j) = G.Element(i, j)
            Next
        Next

        Dim b2(data.resunk - 1, data.resunk - 1) As Double

        ' In-place Cholesky: b2 receives the lower factor L with G = L·L^T, filling column m from
        ' its diagonal downward while entries above the diagonal stay zero. A non-positive pivot
        ' makes Sqrt return NaN, which then flows into every later result without raising an
        ' error.
        For m = 0 To data.resunk - 1
            For n = 0 To data.resunk - 1
                sum = resBa(m, n)
                For i = 0 To m - 1
                    sum = sum - b2(m, i) * b2(n, i)
                Next
                If m = n Then
                    b2(m, m) = Sqrt(sum)
                Else
                    If m < n Then
                        b2(n, m) = sum / b2(m, m)
                    End If
                End If
            Next
        Next

        Dim bcholtr1(data.resunk - 1, data.resunk - 1) As Double


        ' L is inverted in place. Diagonals become reciprocals first, because the next loop reads
        ' b2(n,n) as 1/L(n,n). In that loop b2(n,i) still holds L's entries, since columns after m
        ' are untouched, while b2(i,m) for i below n already holds inverse entries.
        For m = 0 To data.resunk - 1
            b2(m, m) = 1.0 / b2(m, m)
        Next

        For m = 0 To data.resunk - 2
            For n = m + 1 To data.resunk - 1
                For i = m To n - 1
                    bcholtr1(n, m) = bcholtr1(n, m) + b2(n, i) * b2(i, m)
                Next
                b2(n, m) = -b2(n, n) * bcholtr1(n, m)
            Next
        Next


        Dim bcholinv(data.resunk - 1, data.resunk - 1), cxblock(data.resunk - 1, data.resunk - 1) As Double
        ' bcholinv = (L^-1)^T·L^-1 = G^-1; because L^-1 is lower triangular, element (m,n) with n
        ' ≤ m only sums rows i ≥ m, and each value is mirrored to keep the result symmetric.
        For m = 0 To data.resunk - 1
            For n = 0 To m
                For i = m To data.resunk - 1
                    bcholinv(m, n) = bcholinv(m, n) + b2(i, m) * b2(i, n)
                    bcholinv(n, m) = bcholinv(m, n)
                Next
            Next
        Next
        ' res11 = G^-1·resu gives the corrections to the approximate values, and adding them to
        ' respross gives the adjusted unknowns resXA.
        For m = 0 To data.resunk - 1
            For n = 0 To data.resunk - 1
                res11(m) = res11(m) + bcholinv(m, n) * data.resu(n)
            Next
        Next
        For m = 0 To data.resunk - 1
            resXA(m) = data.respross(m) + res11(m)
        Next

        data.resxa = resXA


        ' The redundancy allows for the two datum constraints; for example, 10 observations and 6
        ' unknowns give resf = 6.
        data.resf = data.respar - data.resunk + 2

        ' res11a = resb minus resa·corrections is the residual vector v; res111 weights it using
        ' only the diagonal of resp, and sum7 becomes v^T·P·v.
        For n = 0 To data.respar - 1
            For O = 0 To data.resunk - 1
                res1b(n) = res1b(n) + data.resa(n, O) * res11(O)
            Next
        Next
        For n = 0 To data.respar - 1
            res11a(n) = data.resb(n) - res1b(n)
        Next
        For n = 0 To data.respar - 1
            res111(n) = res11a(n) * data.resp(n, n)
        Next
        For n = 0 To data.respar - 1
            sum7 = sum7 + res111(n) * res11a(n)
        Next

        ' D is the a-posteriori variance factor; scaling G^-1 by it gives the covariance of the
        ' unknowns stored in CxFull, with their standard deviations in rescxdgv.
        D = sum7 / data.resf
        data.resskap22 = D
        For m = 0 To data.resunk - 1
            For n = 0 To data.resunk - 1
                cxblock(m, n) = D * bcholinv(m, n)
            Next
        Next
        ReDim data.CxFull(data.resunk - 1, data.resunk - 1)
        data.CxFull = cxblock
        Dim cov(data.resunk - 1) As Double
        For n = 0 To data.resunk - 1
            cov(n) = Sqrt(cxblock(n, n))
        Next
        data.rescxdgv = cov

        Dim v1(data.respar - 1), v2(data.respar - 1) As Double
        Dim resmpar7(data.respar - 1), resmpar8(data.respar - 1) As Integer
        Dim resmx1(data.respar - 1), resmx2(data.respar - 1) As Double

        ' For each observation, the indices of its endpoints ress1 and ress2 are looked up in
        ' respoints. When a name matches more than once the last index wins, and an unmatched name
        ' leaves index 0 with variance 0.
        For n = 0 To data.respar - 1
            For O = 0 To data.resunk - 1
                If data.ress1(n) = data.respoints(O) Then
                    v1(n) = cxblock(O, O)
                    resmpar7(n) = O
                End If
                If data.ress2(n) = data.respoints(O) Then
                    v2(n) = cxblock(O, O)
                    resmpar8(n) = O
                End If
            Next
        Next

        ' resmx2 is the standard deviation of the adjusted difference between the two points, var1
        ' + var2 − 2·cov; for example, 4e-6 + 9e-6 − 2·1e-6 gives sqrt(1.1e-5) ≈ 0.00332.
        For n = 0 To data.respar - 1
            resmx1(n) = cxblock(resmpar7(n), resmpar8(n))
            resmx2(n) = Sqrt(v1(n) + v2(n) - 2.0 * resmx1(n))
        Next
        Dim vl(data.respar - 1) As Double
        For n = 0 To data.respar - 1
            ' vl is the residual standard deviation: D/p minus the adjusted-difference variance,
            ' clamped at zero so Sqrt cannot return NaN from rounding. With D = 1, p = 1e4 and the
            ' figures above it is sqrt(8.9e-5) ≈ 0.00943.
            vl(n) = Max(D * 1.0 / data.resp(n, n) - resmx2(n) ^ 2.0, 0.0)
            vl(n) = Sqrt(vl(n))
        Next
        Dim resvkapl(data.respar - 1), rescvl(data.respar - 1), rescyl(data.respar - 1) As Double
        For n = 0 To data.respar - 1
            resvkapl(n) = res11a(n)
            rescvl(n) = Max(vl(n), 0.0)
            rescyl(n) = resmx2(n)
        Next
        ' rescxdgv copies the unknown standard deviations just stored in data.rescxdgv, and Cxc2
        ' is a zero vector of the same length; both are published at the end.
        Dim Cxc2(data.resunk - 1), rescxdgv(data.resunk - 1) As Double

        For O = 0 To data.resunk - 1
            rescxdgv(O) = data.rescxdgv(O)
        Next
        For O = 0 To data.resunk - 1
            Cxc2(O) = 0.0
        Next

        For n = 0 To data.respar - 1

            ' The redundancy number per observation is (1/p − σ²/D)·p; with the example figures,
            ' (1e-4 − 1.1e-5)·1e4 = 0.89. resscore is an Object array, so the values are boxed,
            ' then unboxed when copied into redvar.
            resinop(n) = 1.0 / data.resp(n, n) - (resmx2(n) ^ 2.0 / D)
        Next
        Dim resscore(data.respar - 1) As Object
        For n = 0 To data.respar - 1
            resscore(n) = resinop(n) * data.resp(n, n)
        Next
        For n = 0 To data.respar - 1
            redvar(n) = resscore(n)
        Next
        Dim redultimate1, redultimate11 As Double
        ' Observations are read as three consecutive groups of respar1, respartri and respargps
        ' entries; for example, 4, 3 and 2 give index ranges 0–3, 4–6 and 7–8. Each group's
        ' variance estimate is its share of v^T·P·v divided by its summed redundancy numbers.
        ' redultimate11 first accumulates that sum and is then overwritten by the ratio.
        If data.respar1 > 0 Then
            For n = 0 To data.respar1 - 1
                redultimate1 = res111(n) * res11a(n) + redultimate1
                redultimate11 = redvar(n) + redultimate11
            Next

            redultimate11 = redultimate1 / redultimate11
            data.resso1 = redultimate11
        End If
        Dim redultimate2, redultimate22 As Double
        If data.respartri > 0 Then
            For n = 0 To data.respartri - 1
                redultimate2 = res111(n + data.respar1) * res11a(n + data.respar1) + redultimate2
                redultimate22 = redvar(n + data.respar1) + redultimate22
            Next
            redultimate22 = redultimate2 / redultimate22
            data.resso2 = redultimate22
        End If
        Dim redultimate3, redultimate33 As Double
        If data.respargps > 0 Then
            For n = 0 To data.respargps - 1
                redultimate3 = res111(n + data.respar1 + data.respartri) * res11a(n + data.respar1 + data.respartri) + redultimate3
                redultimate33 = redvar(n + data.respar1 + data.respartri) + redultimate33
            Next
            redultimate33 = redultimate3 / redultimate33
            data.resso3 = redultimate33
        End If

        ' resgrp1 repeats the overall variance factor, and resgrp2 is fixed at zero.
        data.resgrp1 = data.resskap22
        data.resgrp2 = 0.0
        data.resCxobs = rescxdgv
        data.resCxc = Cxc2
        data.resRedud = redvar
        data.resxa = resXA
        data.resvkapl = resvkapl
        data.rescvl = rescvl
        data.rescyl = rescyl
        ' AdjustLastpHase runs only after every result field above has been set.
        AdjustLastpHase()
    End Sub
    Private Sub AdjustPhaseEleuthero()

        ' stp is paused while the modal Inner dialog, owned by _prj, is open and restarted after
        ' it closes. The form is disposed explicitly because a form shown with ShowDialog is not
        ' disposed when it closes.
        stp.Stop()
        Dim innerForm As New Inner(Me)
        innerForm.StartPosition = FormStartPosition.CenterParent
        innerForm.ShowDialog(_prj)
        innerForm.Dispose()
        stp.Start()
        ' If the dialog set innercanceled, the method ends here without changing results or
        ' calling AdjustLastpHase.
        If data.innercanceled = True Then
            Exit Sub

        End If

        ' data.scale selects the two-constraint solution; otherwise a single-constraint version of
        ' the same computation runs inline.
        If data.scale = True Then
            AdjustPhaseEleutheroPleonazouses()
        Else
            'In order Unknowns being more than Parameters to run the 3rd phase t will be executed as to adjustment of pleonazouses
            data.reselax = Nothing
            data.resple = Nothing

            Dim i, j As Integer
            Dim sum7, D, sum As Double
            Dim m, n, O As Integer

            Dim resBa(data.resunk - 1, data.resunk - 1) As Double

            For i = 0 To data.resunk - 1
                For j = 0 To data.resunk - 1
                    ' Adding the same 1e12 to every element equals adding 1e12 times the all-ones
                    ' outer product. This heavily penalises a common shift of all unknowns, and
                    ' makes the matrix invertible when such a shift is its only singular
                    ' direction.
                    resBa(i, j) = data.resN(i, j) + 1000000000000.0

                Next
            Next

            Dim b2(data.resunk - 1, data.resunk - 1) As Double

            ' The Cholesky factorisation, triangular inversion and G^-1 assembly below match the
            ' scaled path step for step.
            For m = 0 To data.resunk - 1
                For n = 0 To data.resunk - 1
                    sum = resBa(m, n)
                    For i = 0 To m - 1
                        sum = sum - b2(m, i) * b2(n, i)
                    Next
                    If m = n Then
                        b2(m, m) = Sqrt(sum)
                    Else
                        If m < n Then
                            b2(n, m) = sum / b2(m, m)
                        End If
                    End If
                Next
            Next

            Dim bcholtr1(data.resunk - 1, data.resunk - 1) As Double

            For m = 0 To data.resunk - 1
                b2(m, m) = 1.0 / b2(m, m)
            Next

            For m = 0 To data.resunk - 2
                For n = m + 1 To data.resunk - 1
                    For i = m To n - 1
                        bcholtr1(n, m) = bcholtr1(n, m) + b2(n, i) * b2(i, m)
                    Next
                    b2(n, m) = -b2(n, n) * bcholtr1(n, m)
                Next
            Next


            Dim bcholinv(data.resunk - 1, data.resunk - 1), cxblock(data.resunk - 1, data.resunk - 1) As Double
            For m = 0 To data.resunk - 1
                For n = 0 To m
                    For i = m To data.resunk - 1
                        bcholinv(m, n) = bcholinv(m, n) + b2(i, m) * b2(i, n)
                        bcholinv(n, m) = bcholinv(m, n)
                    Next
                Next
            Next
            Dim res11(data.resunk - 1) As Double
            For m = 0 To data.resunk - 1
                For n = 0 To data.resunk - 1
                    res11(m) = res11(m) + bcholinv(m, n) * data.resu(n)
                Next
            Next
            Dim resXA(data.resunk - 1) As Double
            For m = 0 To data.resunk - 1
                resXA(m) = data.respross(m) + res11(m)
            Next

            data.resxa = resXA


            ' Only one datum constraint applies here, so 10 observations and 6 unknowns give resf
            ' = 5.
            data.resf = data.respar - data.resunk + 1

            Dim res1b(data.respar - 1) As Double
            For n = 0 To data.respar - 1
                For O = 0 To data.resunk - 1
                    res1b(n) = res1b(n) + data.resa(n, O) * res11(O)
                Next
            Next
            Dim res11a(data.respar - 1) As Double
            For n = 0 To data.respar - 1
                res11a(n) = data.resb(n) - res1b(n)
            Next
            Dim res111(data.respar - 1) As Double
            For n = 0 To data.respar - 1
                res111(n) = res11a(n) * data.resp(n, n)
            Next
            For n = 0 To data.respar - 1
                sum7 = sum7 + res111(n) * res11a(n)
            Next

            D = sum7 / data.resf
            data.resskap22 = D
            ' ReDim gives cxblock fresh zeroed storage before it is filled from D·G^-1.
            ReDim cxblock(data.resunk - 1, data.resunk - 1)
            For m = 0 To data.resunk - 1
                For n = 0 To data.resunk - 1
                    cxblock(m, n) = D * bcholinv(m, n)
                Next
            Next
            ReDim data.CxFull(data.resunk - 1, data.resunk - 1)
            data.CxFull = cxblock
            Dim cov(data.resunk - 1) As Double
            For n = 0 To data.resunk - 1
                cov(n) = Sqrt(cxblock(n, n))
            Next
            data.rescxdgv = cov

            Dim v1(data.respar - 1), v2(data.respar - 1) As Double
            Dim resmpar7(data.respar - 1), resmpar8(data.respar - 1) As Integer
            Dim resmx1(data.respar - 1), resmx2(data.respar - 1) As Double

            For n = 0 To data.respar - 1
                For O = 0 To data.resunk - 1
                    If data.ress1(n) = data.respoints(O) Then
                        v1(n) = cxblock(O, O)
                        resmpar7(n) = O
                    End If
                    If data.ress2(n) = data.respoints(O) Then
                        v2(n) = cxblock(O, O)
                        resmpar8(n) = O
                    End If
                Next
            Next

            For n = 0 To data.respar - 1
                resmx1(n) = cxblock(resmpar7(n), resmpar8(n))
                resmx2(n) = Sqrt(v1(n) + v2(n) - 2.0 * resmx1(n))
            Next
            Dim vl(data.respar - 1) As Double
            For n = 0 To data.respar - 1
                vl(n) = Max(D * 1.0 / data.resp(n, n) - resmx2(n) ^ 2.0, 0.0)
                vl(n) = Sqrt(vl(n))
            Next
            Dim resvkapl(data.respar - 1), rescvl(data.respar - 1), rescyl(data.respar - 1) As Double
            For n = 0 To data.respar - 1
                resvkapl(n) = res11a(n)
                rescvl(n) = Max(vl(n), 0.0)
                rescyl(n) = resmx2(n)
            Next
            Dim redvar(data.respar - 1) As Double
            Dim Cxc2(data.resunk - 1), rescxdgv(data.resunk - 1) As Double

            ' The copy and the zeroing share one loop here, and give the same values as the two
            ' loops of the scaled path.
            For O = 0 To data.resunk - 1
                rescxdgv(O) = data.rescxdgv(O)
                Cxc2(O) = 0.0
            Next

            Dim resinop(data.respar - 1) As Double
            For n = 0 To data.respar - 1

                resinop(n) = 1.0 / data.resp(n, n) - (resmx2(n) ^ 2.0 / D)
            Next
            Dim resscore(data.respar - 1) As Object
            For n = 0 To data.respar - 1
                resscore(n) = resinop(n) * data.resp(n, n)
            Next
            For n = 0 To data.respar - 1
                redvar(n) = resscore(n)
            Next
            ' Group variance estimates use the same consecutive grouping and ratio as the scaled
            ' path.
            Dim redultimate1, redultimate11 As Double
            If data.respar1 > 0 Then
                For n = 0 To data.respar1 - 1
                    redultimate1 = res111(n) * res11a(n) + redultimate1
                    redultimate11 = redvar(n) + redultimate11
                Next

                redultimate11 = redultimate1 / redultimate11
                data.resso1 = redultimate11
            End If
            Dim redultimate2, redultimate22 As Double
            If data.respartri > 0 Then
                For n = 0 To data.respartri - 1
                    redultimate2 = res111(n + data.respar1) * res11a(n + data.respar1) + redultimate2
                    redultimate22 = redvar(n + data.respar1) + redultimate22
                Next
                redultimate22 = redultimate2 / redultimate22
                data.resso2 = redultimate22
            End If
            Dim redultimate3, redultimate33 As Double
            If data.respargps > 0 Then
                For n = 0 To data.respargps - 1
                    redultimate3 = res111(n + data.respar1 + data.respartri) * res11a(n + data.respar1 + data.respartri) + redultimate3
                    redultimate33 = redvar(n + data.respar1 + data.respartri) + redultimate33
                Next
                redultimate33 = redultimate3 / redultimate33
                data.resso3 = redultimate33
            End If

            ' Results are published to the same fields as the scaled path before AdjustLastpHase
            ' runs.
            data.resgrp1 = data.resskap22
            data.resgrp2 = 0.0
            data.resCxobs = rescxdgv
            data.resCxc = Cxc2
            data.resRedud = redvar
            data.resxa = resXA
            data.resvkapl = resvkapl
            data.rescvl = rescvl
            data.rescyl = rescyl
            AdjustLastpHase()
        End If
    End Sub

#End Region
End Class
