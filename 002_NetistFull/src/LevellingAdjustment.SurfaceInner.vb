' Runs a levelling adjustment that also solves the GNSS/levelling model parameters, after a modal
' Inner dialog whose outcome, read from data.innercanceled and data.scale, can end it or pass it
' to AdjustWithAdiaforesEleutheroPleonazouses. The normal matrix data.resN is made invertible by
' adding a large constant to every element, then inverted through a hand-written Cholesky
' factorisation to get the corrections dx and adjusted values x. The model parameters are
' recovered from the partitioned blocks Nyy and Nxy. Residuals are projected free of the model
' columns Bgps, and the a posteriori variance factor scales every covariance. Redundancy numbers
' and per-block variance factors are written into data before GetQyy and GNSS finish.
Imports MatLibO


Partial Public Class LevellingAdjustment

    'Phase I the observations are adjusted without giving any attention
    'to observed scale and orientation or increments
    Private Sub AdjustWithAdiaforesEleuthero()


        ' stp is halted while the modal dialog is open and restarted afterwards, and the form is
        ' disposed once ShowDialog returns.
        stp.Stop()
        Dim inner As New Inner(Me)
        inner.StartPosition = FormStartPosition.CenterParent
        inner.ShowDialog(_prj)
        inner.Dispose()
        stp.Start()

        ' A cancel ends the adjustment here, and a scale request hands all remaining work to the
        ' scale-aware routine.
        If data.innercanceled = True Then Exit Sub
        If data.scale Then
            AdjustWithAdiaforesEleutheroPleonazouses()
            Exit Sub
        End If

        ' Clearing reselax and resple keeps values from a previous run from sitting beside this
        ' run's results.
        data.reselax = Nothing
        data.resple = Nothing
        ' Adding 10^12 to every entry adds the rank-one term c·1·1ᵀ, which heavily penalises any
        ' nonzero sum of the unknowns and removes a common shift of all of them. That shift would
        ' otherwise leave the matrix singular, and the Cholesky step below needs positive pivots.
        Dim NN(data.resunk - 1, data.resunk - 1) As Double
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                NN(i, j) = data.resN(i, j) + (10 ^ 12)
            Next
        Next

        Dim SS(data.resunk - 1, data.resunk - 1) As Double
        Dim s As Double
        Dim m As Integer
        ' Column-wise Cholesky: s is NN(i,j) minus the dot product of rows i and j over the first
        ' i columns. The diagonal takes its square root and entries below it (j>i) are divided by
        ' the pivot, so SS becomes lower-triangular L with L·Lᵀ = NN. A non-positive pivot gives
        ' NaN that spreads to all later results.
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                s = NN(i, j)
                For m = 0 To i - 1
                    s = s - SS(i, m) * SS(j, m)
                Next
                If i = j Then
                    SS(i, i) = System.Math.Sqrt(s)
                Else
                    If (i < j) Then SS(j, i) = s / SS(i, i)
                End If
            Next
        Next
        ''SS44 CHOLESKY DEKOMPOSH E ANOTERHS*ANOTERHS DHLADH SS=N
        Dim SS44(,) As Double
        ReDim SS44(data.resunk - 1, data.resunk - 1)
        ' Inverting the diagonal first lets the next loop multiply by minus the inverted pivot
        ' instead of dividing.
        For i As Integer = 0 To data.resunk - 1
            SS(i, i) = 1 / (SS(i, i))
        Next
        ' Forward substitution overwrites SS column by column with L⁻¹. For row L2 it sums
        ' original L(L2,L3) times already-inverted entries of column L1; because L2 ascends, those
        ' entries were filled earlier in the same column, while columns right of L1 still hold L.
        ' Example: L=[[2,0],[1,4]] gives diagonals 0.5 and 0.25, then SS(1,0) = -(1·0.5)·0.25 =
        ' -0.125.
        For L1 As Integer = 0 To data.resunk - 2
            For L2 As Integer = L1 + 1 To data.resunk - 1
                For L3 As Integer = L1 To L2 - 1
                    SS44(L2, L1) = SS44(L2, L1) + SS(L2, L3) * SS(L3, L1)
                Next
                SS(L2, L1) = SS44(L2, L1) * (-SS(L2, L2))
            Next
        Next
        Dim Nanantistrofos(,) As Double
        ReDim Nanantistrofos(data.resunk - 1, data.resunk - 1)
        Dim WWW(,) As Double
        ReDim WWW(data.resunk - 1, data.resunk - 1)
        ' N⁻¹ = L⁻ᵀ·L⁻¹. Since L⁻¹ is lower-triangular, entry (L1,L2) with L2≤L1 needs only rows
        ' from L1 down, and the upper triangle is mirrored.
        For L1 As Integer = 0 To data.resunk - 1
            For L2 As Integer = 0 To L1
                For L3 As Integer = L1 To data.resunk - 1
                    Nanantistrofos(L1, L2) = Nanantistrofos(L1, L2) + SS(L3, L1) * SS(L3, L2)
                    Nanantistrofos(L2, L1) = Nanantistrofos(L1, L2)
                Next
            Next
        Next

        ' dx solves NN·dx = resu, and x adds it to the provisional values in respross.
        Dim dx(data.resunk - 1) As Double
        For k1 As Integer = 0 To data.resunk - 1
            For k2 As Integer = 0 To data.resunk - 1
                dx(k1) = dx(k1) + Nanantistrofos(k1, k2) * data.resu(k2)
            Next
        Next
        Dim x(data.resunk - 1) As Double
        For i As Integer = 0 To data.resunk - 1
            x(i) = data.respross(i) + dx(i)
        Next
        data.resxa = x
        ' The fill loops below run from 0 through each bound passed to the constructor, so the
        ' model block has UsedGpsLevellingModel+1 entries.
        Dim Nyy As New Matrix(ProjectOptions.UsedGpsLevellingModel, ProjectOptions.UsedGpsLevellingModel)
        Dim Nxy As New Matrix(data.resunk - 1, ProjectOptions.UsedGpsLevellingModel)
        Dim uy As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)
        Dim Bgps As New Matrix(data.respar - 1, ProjectOptions.UsedGpsLevellingModel)
        Dim Qyy As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)
        Dim ux As New Matrix(data.resunk - 1, 0)
        For i As Integer = 0 To data.resunk - 1
            ux.Element(i, 0) = dx(i)
        Next
        For i As Integer = 0 To ProjectOptions.UsedGpsLevellingModel Step 1
            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel Step 1
                Nyy.Element(i, j) = data.resNyy(i, j)
            Next
        Next
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel Step 1
                Nxy.Element(i, j) = data.resNxy(i, j)
            Next
        Next

        For i As Integer = 0 To ProjectOptions.UsedGpsLevellingModel Step 1
            uy.Element(i, 0) = data.resuy(i)
        Next
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel Step 1
                Bgps.Element(i, j) = data.resBgps(i, j)
            Next
        Next
        ' With dx known, the model parameters follow by back-substitution from Nyy·y = uy −
        ' Nxyᵀ·dx.
        Qyy = Nyy.CholeskyDecomposition(1D / (10 ^ 15)).Inverse * (uy - Nxy.Transpose * ux)


#Region "Dield 1.12 this article corresponds to the calculation of the covariances"
        Dim N33TELIKO As New Matrix(data.respar - 1, data.respar - 1)
        Dim ident As New Matrix(data.respar - 1, data.respar - 1)
        For j As Integer = 0 To data.respar - 1
            ident.Element(j, j) = 1
        Next

        ' W33new copies the weight matrix resp. With Bgps it forms N33TELIKO = I − B(BᵀWB)⁻¹BᵀW,
        ' which removes from a vector the part that a weighted fit of the model columns would
        ' explain.
        Dim W33new As New Matrix(data.respar - 1, data.respar - 1)
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.respar - 1
                W33new.Element(i, j) = data.resp(i, j)
            Next
        Next
        ''THIS PIECE OF CODE GIVES O C NUMBER 18434
        N33TELIKO = ident - Bgps * ((Bgps.Transpose * W33new * Bgps).CholeskyDecomposition(1 / (10 ^ 15)).Inverse) * Bgps.Transpose * W33new
#End Region



        ' w is the misclosure left after the corrections, resb − A·dx. Projecting it gives the
        ' residuals v, and vᵀWv is their weighted square sum.
        Dim tempw(data.respar - 1) As Double
        Dim w(data.respar - 1) As Double
        Dim h As Vector = New Vector(data.respar - 1)
        For i As Integer = 0 To data.respar - 1
            For k As Integer = 0 To data.resunk - 1
                tempw(i) = tempw(i) + data.resa(i, k) * dx(k)
            Next
        Next
        For i As Integer = 0 To data.respar - 1
            w(i) = data.resb(i) - tempw(i)
        Next
        For i As Integer = 0 To data.respar - 1
            h.Element(i) = w(i)
        Next
        Dim v As Vector = New Vector(data.respar - 1)
        v = N33TELIKO * h ' apo dalili 1.3
        Dim vTWW18434 As Double = v.Transpose * W33new * v ' apo dialili 5.5

        ' f = respar − (resunk − 1) − (UsedGpsLevellingModel + 1). For example, 20 observations, 8
        ' unknowns and model value 1 give 20 − 7 − 2 = 11. An f of zero makes skap22 non-finite.
        data.resf = data.respar - data.resunk + 1 - ProjectOptions.UsedGpsLevellingModel - 1
        Dim skap22 As Double = vTWW18434 / data.resf ' apo dialili 5.6
        ' Scaling the inverse normal matrix by the variance factor gives the covariance of the
        ' unknowns, which is stored in CxFull.
        Dim CXX(data.resunk - 1, data.resunk - 1) As Double
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                CXX(i, j) = skap22 * Nanantistrofos(i, j)
            Next
        Next
        data.CxFull = New Double(data.resunk - 1, data.resunk - 1) {}
        data.CxFull = CXX
        Dim CxxMatrix As New Matrix(data.resunk - 1, data.resunk - 1)
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                CxxMatrix.Element(i, j) = CXX(i, j)
            Next
        Next
        ' GetQyy sets Gpsfailed. When it is set, the method stops after resxa, CxFull and resf are
        ' written but before every later result.
        GetQyy(skap22, CxxMatrix, Nyy, Nxy)
        If Gpsfailed Then
            MessageBox.Show("Not enough GNSS levelling observations to solve help parameters", "Critical", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim rescxdgv(data.resunk - 1) As Double
        For i As Integer = 0 To data.resunk - 1
            rescxdgv(i) = Math.Sqrt(CXX(i, i))
        Next
        data.rescxdgv = rescxdgv
        Dim vkapl(data.respar - 1) As Double
        Dim cvl(data.respar - 1) As Double
        Dim cyl(data.respar - 1) As Double

        For i As Integer = 0 To data.respar - 1 'fwtizei ta proanaferomena dianismata h kai v sta simeia gia oi kataxwriseis
            vkapl(i) = v.Element(i)
        Next
        Dim A32asolutetimi As New Matrix(data.respar - 1, data.resunk - 1)

        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.resunk - 1
                A32asolutetimi.Element(i, j) = data.resa(i, j)
            Next
        Next

        Dim C33asolutetimi As New Matrix(data.respar - 1, data.respar - 1)

        ' The covariance of the adjusted observations is the model part skap22·B(BᵀWB)⁻¹Bᵀ plus
        ' the unknowns' covariance propagated through A and the projector. cyl holds its standard
        ' deviations.
        C33asolutetimi = skap22 * (Bgps * (Bgps.Transpose * W33new * Bgps).CholeskyDecomposition(1 / (10 ^ 15)).Inverse * Bgps.Transpose) + N33TELIKO * (A32asolutetimi * CxxMatrix * A32asolutetimi.Transpose) * N33TELIKO.Transpose

        For i As Integer = 0 To data.respar - 1
            cyl(i) = Math.Sqrt(C33asolutetimi.Element(i, i))
        Next

        Dim C44telikoapantan As New Matrix(data.respar - 1, data.respar - 1)
        ' The residual covariance is skap22·W⁻¹ minus the adjusted-observation covariance.
        ' Rounding can leave a slightly negative diagonal, which is clamped to zero before the
        ' square root.
        C44telikoapantan = skap22 * W33new.CholeskyDecomposition(1 / (10 ^ 15)).Inverse - C33asolutetimi

        Dim cyl2(data.respar - 1) As Double
        For i As Integer = 0 To data.respar - 1
            cyl2(i) = Math.Max(C44telikoapantan.Element(i, i), 0)
            cyl2(i) = Math.Sqrt(cyl2(i))
        Next


        For i As Integer = 0 To data.respar - 1 'periexei ta cwl
            cvl(i) = cyl2(i)
        Next

        Dim redud(data.respar - 1) As Double
        Dim cxl(data.resunk - 1) As Double
        Dim cxdgv(data.resunk - 1) As Double
        For i As Integer = 0 To data.resunk - 1
            cxdgv(i) = data.rescxdgv(i)
            cxl(i) = 0 'den tis eixa kanei mhden , apla mouka mporei sthn periptwsh pou den einai mhden na mhn einai i sigxronh
            data.resskap22 = skap22
        Next
        Dim reduga(data.respar - 1) As Double
        ' The redundancy number is p·(1/p − cyl²/skap22) = 1 − p·cyl²/skap22. For example, p = 4,
        ' cyl² = 0.1 and skap22 = 1 give 4·(0.25 − 0.1) = 0.6.
        For i As Integer = 0 To data.respar - 1
            reduga(i) = (1 / (data.resp(i, i))) - ((cyl(i) ^ 2) / skap22)
        Next
        Dim temp(data.respar - 1) As Object
        For i As Integer = 0 To data.respar - 1
            temp(i) = reduga(i) * data.resp(i, i)
        Next
        For i As Integer = 0 To data.respar - 1
            redud(i) = CType(temp(i), Double)
        Next
        ' zete = vᵀW, so for symmetric W its element i equals (Wv)_i. Summing zete_i·v_i over a
        ' block gives that block's share of vᵀWv.
        Dim zete As New Vector(data.respar - 1)
        zete = v.Transpose * W33new
        Dim suv1 As Double = 0
        Dim sureduga1 As Double = 0
        Dim suv2 As Double = 0
        Dim sureduga2 As Double = 0
        Dim suv3 As Double = 0
        Dim sureduga3 As Double = 0
        ' Observations are laid out as respar1 entries, then respartri, then respargps. Each
        ' block's variance factor is its weighted residual sum over its summed redundancy. An
        ' empty block leaves its resso field unchanged.
        If data.respar1 > 0 Then
            For i = 0 To data.respar1 - 1
                suv1 = zete.Element(i) * v.Element(i) + suv1
                sureduga1 = redud(i) + sureduga1
            Next
            sureduga1 = suv1 / sureduga1
            data.resso1 = sureduga1
        End If

        If data.respartri > 0 Then
            For i = 0 To data.respartri - 1
                suv2 = suv2 + zete.Element(i + data.respar1) * v.Element(i + data.respar1)
                sureduga2 = sureduga2 + redud(i + data.respar1)
            Next
            sureduga2 = suv2 / sureduga2
            data.resso2 = sureduga2
        End If

        If data.respargps > 0 Then
            For i = 0 To data.respargps - 1
                suv3 = suv3 + zete.Element(i + data.respar1 + data.respartri) * v.Element(i + data.respar1 + data.respartri)
                sureduga3 = sureduga3 + redud(i + data.respar1 + data.respartri)
            Next
            sureduga3 = suv3 / sureduga3
            data.resso3 = sureduga3
        End If

        ' resgrp1 repeats the overall variance factor, and cxl, stored as resCxc, is all zeros.
        data.resgrp1 = data.resskap22
        data.resgrp2 = 0
        data.resCxobs = cxdgv
        data.resCxc = cxl
        data.resRedud = redud
        data.resxa = x


        For i As Integer = 0 To data.respar - 1
            v.Element(i) = vkapl(i)
        Next

        data.resvkapl = vkapl
        data.rescvl = cvl
        data.rescyl = cyl
        ' Model 0 reads one parameter, TiltsOnly reads two and any other value reads three. If Qyy
        ' has fewer rows than that, the exception ends the method without calling GNSS.
        Try
            If ProjectOptions.UsedGpsLevellingModel = 0 Then
                data.resGMODEL1 = Qyy.Element(0, 0)
            ElseIf ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsOnly Then
                data.resGMODEL1 = Qyy.Element(0, 0)
                data.resGMODEL2 = Qyy.Element(1, 0)
            Else
                data.resGMODEL1 = Qyy.Element(0, 0)
                data.resGMODEL2 = Qyy.Element(1, 0)
                data.resGMODEL3 = Qyy.Element(2, 0)
            End If
        Catch ex As Exception

            Exit Sub
        End Try


        ' GNSS runs only after all the results above have been stored in data.
        GNSS()

    End Sub

End Class
