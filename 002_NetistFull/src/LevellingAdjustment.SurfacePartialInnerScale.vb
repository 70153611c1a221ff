' Solves a levelling network together with a GNSS-levelling model, fixing the datum by heavily
' weighted constraints on a chosen set of points, and then derives precision and reliability
' figures. The normal matrix from data gets two constraint rows added. It is then inverted through
' a hand-written Cholesky factor and multiplied with the right-hand side to give corrections to
' the approximate values. Those corrections feed the reduced normal equations for the model
' parameters, the residuals are projected free of that model, and the unit-weight variance scales
' the covariances. Results are written back into data fields before GNSS() is called at the end,
' so the inputs in data must already be filled and consistently sized.
Imports MatLibO
Imports System.Math

Partial Public Class LevellingAdjustment
#Region "class variables pleonazouses version"
#End Region
#Region "Adjust with adiaforeMerikesPleonazouses"
    Private Sub AdjustWithAdiaforesMerikesPleonazouses()
        Dim clspleyy(data.resunk - 1, data.resunk - 1) As Double
        Dim clscleyy As New Matrix(data.resunk - 1, data.resunk - 1) 'Ψ υψ      ΕΙΝΑΙ UNITY WEIGHT
        ' Copies the normal matrix resN, so the constraint term can be added to the copy without
        ' changing data. Matrix objects here are indexed from 0 up to the bounds given to the
        ' constructor, inclusive, as the loops show.
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                clscleyy.Element(i, j) = data.resN(i, j)
            Next
        Next
        ' Maps each constrained point in resmereswt to its unknown index by matching it against
        ' respoints. The array has resunk slots, so resmereswt must not be longer than that.
        Dim resmerepsunk(data.resunk - 1) As Integer
        For i = 0 To data.resmereswt.Length - 1
            For j = 0 To data.resunk - 1
                If data.resmereswt(i) = data.respoints(j) Then
                    resmerepsunk(i) = j
                End If
            Next
        Next
        ' Builds two constraint rows over the unknowns of the constrained points. Row 0 holds 1
        ' and row 1 holds the point's approximate value respross, and every other column stays
        ' zero. Together they hold the plain sum and the approximate-value-weighted sum of the
        ' corrections at zero.
        Dim clsc2 As New Matrix(1, data.resunk - 1)
        For i = 0 To data.resunk - 1
            For j = 0 To data.resmereswt.Length - 1
                If i = resmerepsunk(j) Then
                    clsc2.Element(0, i) = 1
                    clsc2.Element(1, i) = data.respross(i)
                    Exit For
                End If
            Next
        Next
        Dim cx1inv As New Matrix(1, data.resunk - 1)
        ' Scaling C·Cᵀ by 10^-12 before inverting gives a weight of 10^12·(C·Cᵀ)⁻¹. Adding Cᵀ·W·C
        ' to N then enforces the constraints almost exactly, without bordering the normal matrix.
        cx1inv = clsc2 * (10 ^ -12) * clsc2.Transpose
        cx1inv = cx1inv.CholeskyDecomposition(0.000000000000001).Inverse
        Dim ctc As New Matrix(data.resunk - 1, data.resunk - 1)
        ctc = clscleyy + clsc2.Transpose * cx1inv * clsc2
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                clspleyy(i, j) = ctc.Element(i, j)
            Next
        Next
        ' Cholesky factorisation: pin1 becomes the lower triangular L with L·Lᵀ = ctc. For each i,
        ' the diagonal entry (j = i) is computed before the j > i entries that divide by it. A
        ' non-positive pivot makes Sqrt return NaN, which then spreads into every later result.
        Dim pin1(data.resunk - 1, data.resunk - 1) As Double
        Dim aa As Double
        ReDim pin1(data.resunk - 1, data.resunk - 1)
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                aa = clspleyy(i, j)
                For k = 0 To i - 1
                    aa = aa - pin1(i, k) * pin1(j, k)
                Next
                If i = j Then
                    pin1(i, i) = Sqrt(aa)
                ElseIf i < j Then
                    pin1(j, i) = aa / pin1(i, i)
                End If
            Next
        Next
        For i = 0 To data.resunk - 1
        Next
        Dim pin2(data.resunk - 1, data.resunk - 1) As Double
        ReDim pin2(data.resunk - 1, data.resunk - 1)
        ' Inverts L in place by forward substitution, column by column. Entries of column i
        ' already replaced are inverse values, while row j to the right of column i still holds
        ' the original L, so the loop order matters. Example: for L = [[2,0],[1,4]], the diagonal
        ' becomes 0.5 and 0.25, pin2(1,0) = 1·0.5, and L⁻¹(1,0) = -0.5·0.25 = -0.125.
        For j = 0 To data.resunk - 1
            pin1(j, j) = 1 / pin1(j, j)
        Next
        For i = 0 To data.resunk - 2
            For j = i + 1 To data.resunk - 1
                For k = i To j - 1
                    pin2(j, i) = pin2(j, i) + pin1(j, k) * pin1(k, i)
                Next
                pin1(j, i) = pin2(j, i) * (-pin1(j, j))
            Next
        Next
        Dim c(data.resunk - 1, data.resunk - 1) As Double
        Dim c1(data.resunk - 1, data.resunk - 1) As Double
        ReDim c(data.resunk - 1, data.resunk - 1)
        ReDim c1(data.resunk - 1, data.resunk - 1)
        ' c = L⁻ᵀ·L⁻¹, the inverse of the constrained normal matrix. Because L⁻¹ is lower
        ' triangular, summing k from i covers every nonzero product for j ≤ i, and the mirrored
        ' assignment fills the upper half.
        For i = 0 To data.resunk - 1
            For j = 0 To i
                For k = i To data.resunk - 1
                    c(i, j) = c(i, j) + pin1(k, i) * pin1(k, j)
                    c(j, i) = c(i, j)
                Next
            Next
        Next
        Dim sb(data.resunk - 1) As Double
        ReDim sb(data.resunk - 1)
        ' sb = c·resu gives the corrections to the approximate values, and xkap adds them to
        ' respross to give the adjusted unknowns.
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                sb(i) = sb(i) + c(i, j) * data.resu(j)
            Next
        Next
        Dim xkap(data.resunk - 1) As Double
        ReDim xkap(data.resunk - 1)
        For i = 0 To data.resunk - 1
            xkap(i) = data.respross(i) + sb(i)
        Next
        data.resxa = xkap
        ' The GNSS model matrices have UsedGpsLevellingModel + 1 rows or columns, because the
        ' option value serves as the upper bound.
        Dim clspey As New Matrix(ProjectOptions.UsedGpsLevellingModel, ProjectOptions.UsedGpsLevellingModel) 'PSI YY
        Dim clspeyx As New Matrix(data.resunk - 1, ProjectOptions.UsedGpsLevellingModel) 'PSI YX
        Dim clsh As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0) 'CLSH
        Dim clscep As New Matrix(data.respar - 1, ProjectOptions.UsedGpsLevellingModel) 'Cε
        Dim cleps As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0) 'CLSEPS
        Dim w As New Matrix(data.resunk - 1, 0)
        For i = 0 To data.resunk - 1
            w.Element(i, 0) = sb(i)
        Next
        For i = 0 To ProjectOptions.UsedGpsLevellingModel
            For j = 0 To ProjectOptions.UsedGpsLevellingModel
                clspey.Element(i, j) = data.resNyy(i, j)
            Next
        Next
        For i = 0 To data.resunk - 1
            For j = 0 To ProjectOptions.UsedGpsLevellingModel
                clspeyx.Element(i, j) = data.resNxy(i, j)
            Next
        Next
        For i = 0 To ProjectOptions.UsedGpsLevellingModel
            clsh.Element(i, 0) = data.resuy(i)
        Next
        For i = 0 To data.respar - 1
            For j = 0 To ProjectOptions.UsedGpsLevellingModel
                clscep.Element(i, j) = data.resBgps(i, j)
            Next
        Next
        ' Solves the reduced normal equations for the model parameters, with the unknowns'
        ' corrections held fixed: ε = Nyy⁻¹(uy − Nxyᵀ·sb).
        cleps = clspey.CholeskyDecomposition(0.000000000000001).Inverse * (clsh - clspeyx.Transpose * w)
        'το μ
        Dim clsqv As New Matrix(data.respar - 1, data.respar - 1) 'qv
        Dim clsqv1 As New Matrix(data.respar - 1, data.respar - 1) 'qv'
        For i = 0 To data.respar - 1
            clsqv1.Element(i, i) = 1
        Next
        Dim cley As New Matrix(data.respar - 1, data.respar - 1)
        For i = 0 To data.respar - 1
            For j = 0 To data.respar - 1
                cley.Element(i, j) = data.resp(i, j)
            Next
        Next
        ' Qv = I − B(BᵀPB)⁻¹BᵀP removes the part of a vector explained by the model columns
        ' resBgps, with the weight matrix P taken from data.resp.
        clsqv = clsqv1 - clscep * (clscep.Transpose * cley * clscep).CholeskyDecomposition(0.000000000000001).Inverse * clscep.Transpose * cley
        Dim cladx As New Vector(data.respar - 1)
        Dim clslb(data.respar - 1) As Double
        Dim clsal(data.respar - 1) As Double
        ReDim clsal(data.respar - 1)
        ' The misclosures b − A·sb are projected through Qv to give the residuals clsb.
        For i = 0 To data.respar - 1
            For j = 0 To data.resunk - 1
                clsal(i) = clsal(i) + data.resa(i, j) * sb(j)
            Next
        Next
        ReDim clslb(data.respar - 1)
        For i = 0 To data.respar - 1
            clslb(i) = data.resb(i) - clsal(i)
        Next
        For i = 0 To data.respar - 1
            cladx.Element(i) = clslb(i)
        Next
        Dim clsb As New Vector(data.respar - 1)
        clsb = clsqv * cladx
        Dim sig02 As Double
        Dim f As Integer
        sig02 = CDbl(clsb.Transpose * cley * clsb)
        ' Degrees of freedom are the observations minus the unknowns, plus the two datum
        ' constraints, minus the UsedGpsLevellingModel + 1 model parameters. For 20 observations,
        ' 10 unknowns and option 0, f = 20 − 10 + 2 − 0 − 1 = 11. If f is 0, the Double division
        ' gives Infinity or NaN.
        f = data.respar - data.resunk + 2 - ProjectOptions.UsedGpsLevellingModel - 1
        data.resf = f
        sig02 = sig02 / (f)
        Dim cxa11(data.resunk - 1, data.resunk - 1) As Double
        ReDim cxa11(data.resunk - 1, data.resunk - 1)
        ' Scales the cofactor matrix c by the unit-weight variance; CxFull is then set to this
        ' same array.
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                cxa11(i, j) = sig02 * c(i, j)
            Next
        Next
        data.CxFull = New Double(data.resunk - 1, data.resunk - 1) {}
        data.CxFull = cxa11
        Dim cxa2 As Matrix = New Matrix(data.resunk - 1, data.resunk - 1)
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                cxa2.Element(i, j) = cxa11(i, j)
            Next
        Next
        ' Gpsfailed is checked after GetQyy. On failure the method stops with resxa, resf and
        ' CxFull already written, storing no further results and not calling GNSS().
        GetQyy(sig02, cxa2, clspey, clspeyx)
        If Gpsfailed Then MessageBox.Show("Not enough GNSS levelling observations to solve help parameters", "Critical", MessageBoxButtons.OK, MessageBoxIcon.Error) : Exit Sub
        Dim cxdgv(data.resunk - 1) As Double
        ReDim cxdgv(data.resunk - 1)
        ' Standard deviations of the unknowns are the square roots of the covariance diagonal.
        For i = 0 To data.resunk - 1
            cxdgv(i) = Sqrt(cxa11(i, i))
        Next
        data.rescxdgv = cxdgv
        Dim cladx1(data.respar - 1) As Double
        Dim clscvl(data.respar - 1) As Double
        Dim clscxdg(data.respar - 1) As Double
        For i = 0 To data.respar - 1
            cladx1(i) = clsb.Element(i)
        Next
        Dim clscx = New Matrix(data.respar - 1, data.resunk - 1)
        For i = 0 To data.respar - 1
            For j = 0 To data.resunk - 1
                clscx.Element(i, j) = data.resa(i, j)
            Next
        Next
        Dim cxdg = New Matrix(data.respar - 1, data.respar - 1)
        ' Covariance of the adjusted observations is the model part sig02·B(BᵀPB)⁻¹Bᵀ plus the
        ' unknowns' covariance carried through A and Qv.
        cxdg = sig02 * (clscep * (clscep.Transpose * cley * clscep).CholeskyDecomposition(0.000000000000001).Inverse * clscep.Transpose) + clsqv * (clscx * cxa2 * clscx.Transpose) * clsqv.Transpose
        For i = 0 To data.respar - 1
            clscxdg(i) = Sqrt(cxdg.Element(i, i))
        Next
        Dim clscv = New Matrix(data.respar - 1, data.respar - 1)
        ' Residual covariance is σ0²P⁻¹ minus the adjusted-observation covariance. Diagonal values
        ' pushed below zero by rounding are clamped to 0 before Sqrt.
        clscv = sig02 * cley.CholeskyDecomposition(0.000000000000001).Inverse - cxdg
        Dim cvl1(data.respar - 1) As Double
        ReDim cvl1(data.respar - 1)
        For i = 0 To data.respar - 1
            cvl1(i) = Math.Max(clscv.Element(i, i), 0)
            cvl1(i) = Sqrt(cvl1(i))
        Next
        For i = 0 To data.respar - 1
            clscvl(i) = cvl1(i)
        Next
        Dim redund(data.respar - 1) As Double
        Dim coord1(data.resunk - 1) As Double
        Dim clscxdls(data.resunk - 1) As Double
        ' resskap22 receives sig02 on every pass, clscxdls repeats the unknowns' standard
        ' deviations, and coord1 stays zero.
        For i = 0 To data.resunk - 1
            clscxdls(i) = data.rescxdgv(i)  'den to ypologizw kai ta xalarwnw
            coord1(i) = 0.0
            data.resskap22 = sig02
        Next
        Dim ypoth(data.respar - 1) As Double
        ' Redundancy numbers use only the diagonal of P: r = (1/p − σ²/σ0²)·p. For p = 4, an
        ' adjusted variance of 0.1 and σ0² = 0.5, ypoth = 0.25 − 0.2 = 0.05 and r = 0.2.
        For i = 0 To data.respar - 1
            ypoth(i) = 1 / data.resp(i, i) - ((clscxdg(i) ^ 2) / sig02)
        Next
        Dim vgf1 As Object() = New Object(data.respar - 1) {}
        For i = 0 To data.respar - 1
            vgf1(i) = ypoth(i) * data.resp(i, i)
        Next
        For i = 0 To data.respar - 1
            redund(i) = vgf1(i)
        Next
        ' Variance factors per group are Σ(vᵀP)ᵢvᵢ / Σrᵢ. The observations are read in order:
        ' respar1 of the first group, then respartri, then respargps. An empty group leaves its
        ' resso field unchanged.
        Dim clsvlP As New Vector(data.respar - 1)
        clsvlP = clsb.Transpose * cley
        Dim parskap1, parsper51 As Double
        If data.respar1 > 0 Then
            For i = 0 To data.respar1 - 1
                parskap1 = clsvlP.Element(i) * clsb.Element(i) + parskap1
                parsper51 = redund(i) + parsper51
            Next
            parsper51 = parskap1 / parsper51
            data.resso1 = parsper51
        End If
        Dim parskap2, parsper52 As Double
        If data.respartri > 0 Then
            For i = 0 To data.respartri - 1
                parskap2 = clsvlP.Element(i + data.respar1) * clsb.Element(i + data.respar1) + parskap2
                parsper52 = redund(i + data.respar1) + parsper52
            Next
            parsper52 = parskap2 / parsper52
            data.resso2 = parsper52
        End If
        Dim parskap3, parsper53 As Double
        If data.respargps > 0 Then
            For i = 0 To data.respargps - 1
                parskap3 = clsvlP.Element(i + data.respar1 + data.respartri) * clsb.Element(i + data.respar1 + data.respartri) + parskap3
                parsper53 = redund(i + data.respar1 + data.respartri) + parsper53
            Next
            parsper53 = parskap3 / parsper53
            data.resso3 = parsper53
        End If
        data.resgrp1 = data.resskap22
        data.resgrp2 = 0
        data.resCxobs = clscxdls
        data.resCxc = coord1
        data.resRedud = redund
        data.resxa = xkap
        For i = 0 To data.respar - 1
            clsb.Element(i) = cladx1(i)
        Next
        data.resvkapl = cladx1
        data.rescvl = clscvl
        data.rescyl = clscxdg
        Try
            ' Copies 1, 2 or 3 model parameters depending on the option. If cleps has fewer rows
            ' than are read, the exception ends the method without calling GNSS().
            If ProjectOptions.UsedGpsLevellingModel = 0 Then
                data.resGMODEL1 = cleps.Element(0, 0)
            ElseIf ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsOnly Then
                data.resGMODEL1 = cleps.Element(0, 0)
                data.resGMODEL2 = cleps.Element(1, 0)
            Else
                data.resGMODEL1 = cleps.Element(0, 0)
                data.resGMODEL2 = cleps.Element(1, 0)
                data.resGMODEL3 = cleps.Element(2, 0)
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        GNSS()
    End Sub
#End Region
End Class
