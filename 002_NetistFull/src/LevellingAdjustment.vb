' Estimates separate variance factors for levelling, trigonometric and GPS-levelling height
' observations by repeating a free-network least-squares solution, then shows the estimates in a
' results dialog. VcEWIthGPS stacks the three groups into one observation list in that fixed
' order, builds weights, design matrix and misclosures, and runs up to sixteen passes. Each pass
' relies on NadiaforesGps to set Gpsfailed and fill the resNyy, resNxy, resuy and resBgps blocks
' in data. Each pass also divides every group's weights by the variance factor that the previous
' pass estimated. Results go both into data and into ProjectOptions.AprioriVariances.
Option Strict Off
Imports System.Math
Imports MatLibO
Imports System.Windows.Forms

Partial Public Class LevellingAdjustment
    ''' <summary>
    ''' _prj is passed to the results form and owns that dialog; data supplies every input vector
    ''' and receives the intermediate matrices and results.
    ''' </summary>
    Dim _prj As DodosProject
    Dim data As Projdata
    ''' <summary>
    ''' Its AprioriVariances are overwritten inside the loop and again at the end, so after
    ''' VcEWIthGPS they hold the estimated values, not the user's.
    ''' </summary>
    Dim ProjectOptions As NetistOptions

    ''' <summary>
    ''' Read right after NadiaforesGps in each pass; when True the loop stops and the weights of
    ''' that pass are used for the final ratios.
    ''' </summary>
    Private Gpsfailed As Boolean

    ''' <summary>
    ''' Holds the 0-based index of the last completed pass; it is raised to at least 1 before it is
    ''' shown.
    ''' </summary>
    Private iter As Integer

    ''' <summary>
    ''' Returns early, showing only a warning, if some station takes part in no observation.
    ''' </summary>
    Private Sub VcEWIthGPS()
        Dim aVcEb(data.respar1 - 1, data.respar1 - 1) As Double
        ' Length weighting gives 1/(accuracy²·L): for example accuracy 2 and L = 0.5 give
        ' 1/(4·0.5) = 0.5. With standard deviations, resL holds σ and the weight is 1/σ². Any
        ' other setting leaves the levelling weights at 0.
        If ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length Then
            For i As Integer = 0 To data.respar1 - 1
                aVcEb(i, i) = 1 / ((ProjectOptions.LevellingAccuracy ^ 2) * data.resL(i))
            Next
        ElseIf ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.StandardDeviation Then
            For i As Integer = 0 To data.respar1 - 1
                aVcEb(i, i) = 1 / (data.resL(i) ^ 2)
            Next
        End If
        Dim aVcEtri(data.respartri - 1, data.respartri - 1) As Double
        For i As Integer = 0 To data.respartri - 1
            For j As Integer = 0 To data.respartri - 1
                aVcEtri(i, j) = 0
            Next
        Next
        For i As Integer = 0 To data.respartri - 1
            ' The trigonometric weight is 1 divided by the resstdtri value as stored.
            aVcEtri(i, i) = 1 / (data.resstdtri(i))
        Next

        Dim aVcEgps(data.respargps - 1, data.respargps - 1) As Double
        For i As Integer = 0 To data.respargps - 1
            aVcEgps(i, i) = 1.0 / (data.resstdgps(i) ^ 2)
        Next


        ' From here on, rows 0 to respar1-1 are levelling, the next respartri rows are
        ' trigonometric and the last respargps rows are GPS. Every later array indexed by
        ' observation follows this layout.
        data.respar = data.respartri + data.respar1 + data.respargps
        Dim aVcE(data.respar - 1, data.respar - 1) As Double
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.respar - 1
                aVcE(i, j) = 0.0
            Next
        Next
        For i = 0 To data.respar1 - 1
            aVcE(i, i) = aVcEb(i, i)
        Next
        For i = 0 To data.respartri - 1
            aVcE(i + data.respar1, i + data.respar1) = aVcEtri(i, i)
        Next
        For i = 0 To data.respargps - 1
            aVcE(i + data.respartri + data.respar1, i + data.respartri + data.respar1) = aVcEgps(i, i)
        Next
        ' ress1/ress2 hold the from and to station of each stacked row; their order must match
        ' aVcE and resy.
        Dim ress1(data.respar - 1) As String
        Dim ress2(data.respar - 1) As String
        'Filling the s1-s2 lines
        For i As Integer = 0 To data.respar1 - 1
            ress1(i) = data.ress12(i)
            ress2(i) = data.ress21(i)
        Next

        For i As Integer = 0 To data.respartri - 1
            ress1(i + data.respar1) = data.ress11(i)
            ress2(i + data.respar1) = data.ress22(i)
        Next

        For i As Integer = 0 To data.respargps - 1
            ress1(i + data.respar1 + data.respartri) = data.resS1gps(i)
            ress2(i + data.respar1 + data.respartri) = data.resS2gps(i)
        Next


        'Fill the y vector
        Dim resy(data.respar - 1) As Double
        For i As Integer = 0 To data.respar1 - 1
            resy(i) = data.resy1(i)
        Next

        For i As Integer = 0 To data.respartri - 1
            resy(i + data.respar1) = data.resytri(i)
        Next

        For i As Integer = 0 To data.respargps - 1
            resy(i + data.respartri + data.respar1) = data.resygps(i)
        Next

        ' data.resp first holds the unscaled weights; it is replaced in every pass.
        data.resy = resy
        data.ress1 = ress1
        data.ress2 = ress2

        'Constructing the aVcE matrix
        data.resp = aVcE

        'Definine if a point is plano-sublined
        Dim psub(data.resunk - 1) As Boolean
        ' A station absent from every row would have an all-zero column in A and make the normal
        ' matrix singular there. So the method warns and stops before any solution is attempted.
        For i As Integer = 0 To data.resunk - 1
            psub(i) = False
            For j As Integer = 0 To data.respar - 1
                If (data.respoints(i) = data.ress1(j)) Or (data.respoints(i) = data.ress2(j)) Then
                    psub(i) = True
                    Exit For
                End If
            Next
            If psub(i) = False Then
                MessageBox.Show("Station with name " & data.respoints(i) & " is not related to any observation." & vbNewLine & "Remove or make sure its connected to an observation.", "Critical", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
        Next


        'Defining the tt vector
        Dim T1(data.respar - 1) As Double
        Dim T2(data.respar - 1) As Double
        Dim tt(data.respar - 1) As Double

        ' T1/T2 are the approximate heights (respross) of each row's from and to station; a name
        ' not found in respoints leaves 0.
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.resunk - 1
                If ress1(i) = data.respoints(j) Then T1(i) = data.respross(j)
                If ress2(i) = data.respoints(j) Then T2(i) = data.respross(j)
                tt(i) = (T2(i) - T1(i))
            Next
        Next

        'Constructing the vector b
        Dim vecb(data.respar - 1) As Double
        ' Misclosure equals observed difference minus approximate difference: observed 1.250 with
        ' approximate heights 10.000 and 11.200 gives 0.050.
        For i As Integer = 0 To data.respar - 1
            vecb(i) = resy(i) - tt(i)
            vecb(i) = vecb(i)
        Next


        data.resb = vecb


        'constructing AxN aVcE
        Dim ArrA(data.respar - 1, data.resunk - 1) As Double
        ' Each row gets -1 in the from-station column and +1 in the to-station column, so A·x is
        ' the difference of the corrections. A row naming the same station at both ends gets only
        ' the -1.
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.resunk - 1
                If data.respoints(j) = ress1(i) Then
                    ArrA(i, j) = -1
                ElseIf data.respoints(j) = ress2(i) Then
                    ArrA(i, j) = 1
                Else
                    ArrA(i, j) = 0
                End If
            Next
        Next
        data.resa = ArrA

        'Construct Na
        Dim ArrayWP(data.respar - 1, data.respar - 1) As Double
        ' ArrayWP keeps the initial weights unchanged; after the loop, each group's final variance
        ' is the ratio of these to the last pass's weights.
        For i As Integer = 0 To data.respar - 1
            ArrayWP(i, i) = aVcE(i, i)
        Next

        ' The initial a priori variances are kept to pass to the results dialog and to test
        ' whether the estimation changed anything.
        Dim ApLev As Double = ProjectOptions.AprioriVariances.LevellingVariance
        Dim ApTri As Double = ProjectOptions.AprioriVariances.TrigonometricVariance
        Dim ApGPS As Double = ProjectOptions.AprioriVariances.GpsLevellingVariance
        'We times a factor to ASDlev and ASDtri.In order to control the iterations
        Dim FactorApLev As Double = 1
        Dim FactorApTri As Double = 1
        Dim FactorApGps As Double = 1


        ' Per-group weights divided by the group's a priori variance. Every pass divides them
        ' again by that group's previous factor, so they accumulate the product of all factors
        ' applied.
        Dim aPApriori(data.respar1 - 1, data.respar1 - 1) As Double
        Dim qPApriori(data.respartri - 1, data.respartri - 1) As Double
        Dim zWpApriori(data.respargps - 1, data.respargps - 1) As Double


        For i As Integer = 0 To data.respar1 - 1
            aPApriori(i, i) = aVcE(i, i) / ProjectOptions.AprioriVariances.LevellingVariance
        Next

        For i As Integer = 0 To data.respartri - 1
            qPApriori(i, i) = aVcE(i + data.respar1, i + data.respar1) / ProjectOptions.AprioriVariances.TrigonometricVariance
        Next

        For i As Integer = 0 To data.respargps - 1
            zWpApriori(i, i) = aVcE(i + data.respar1 + data.respartri, i + data.respar1 + data.respartri) / ProjectOptions.AprioriVariances.GpsLevellingVariance
        Next

        ' At most 16 passes; a pass ends the loop early on GPS failure or when the three rounded
        ' factors agree.
        For cycle As Integer = 0 To 15


            'Επιλύουμε με το Collins
            'Constructing the aVcE matrix
            For l As Integer = 0 To data.respar1 - 1
                ' In the first pass all factors are 1, so the weights are unchanged.
                aPApriori(l, l) = aPApriori(l, l) * 1 / FactorApLev
            Next

            For l As Integer = 0 To data.respartri - 1
                qPApriori(l, l) = qPApriori(l, l) * 1 / FactorApTri
            Next

            For l As Integer = 0 To data.respargps - 1
                zWpApriori(l, l) = zWpApriori(l, l) * 1 / FactorApGps
            Next

            ' ReDim discards the previous pass's matrix; all weights are then written again from
            ' the scaled group arrays.
            ReDim aVcE(data.respar - 1, data.respar - 1)
            For j As Integer = 0 To data.respar - 1
                For k As Integer = 0 To data.respar - 1
                    aVcE(j, k) = 0.0
                Next
            Next
            For l As Integer = 0 To data.respar1 - 1
                aVcE(l, l) = aPApriori(l, l)
            Next

            For l As Integer = 0 To data.respartri - 1
                aVcE(l + data.respar1, l + data.respar1) = qPApriori(l, l)
            Next

            For l As Integer = 0 To data.respargps - 1
                aVcE(l + data.respartri + data.respar1, l + data.respartri + data.respar1) = zWpApriori(l, l)
            Next

            ' From here on, data.resp carries this pass's weights; P, the residual covariance and
            ' the redundancy numbers below read it.
            data.resp = aVcE
            'Constructing the Fisher matrix
            Dim aF(data.respar - 1, data.resunk - 1) As Double
            Dim FA(data.resunk - 1, data.resunk - 1) As Double

            ' N = AᵀPA is built without a full product. Because P is diagonal, N(m,m) is the sum
            ' of A(j,m)²·p_j and N(m,u) is the sum of A(j,m)·p_j·A(j,u).
            For j As Integer = 0 To data.respar - 1
                For k As Integer = 0 To data.resunk - 1
                    aF(j, k) = (ArrA(j, k) ^ 2) * aVcE(j, j)
                Next
            Next
            'NA is the summation over the rows of  aF
            For k As Integer = 0 To data.respar - 1
                For m As Integer = 0 To data.resunk - 1
                    FA(m, m) = FA(m, m) + aF(k, m)
                Next
            Next

            ' Off-diagonal terms per observation, only for u > k; they are summed and mirrored so
            ' that N stays symmetric.
            Dim NAh(data.respar - 1, data.resunk - 2, data.resunk - 1) As Double
            For j As Integer = 0 To data.respar - 1
                For k As Integer = 0 To data.resunk - 2
                    For u As Integer = k + 1 To data.resunk - 1
                        NAh(j, k, u) = ArrA(j, k) * aVcE(j, j) * ArrA(j, u)
                    Next
                Next
            Next

            For k As Integer = 0 To data.respar - 1
                For m As Integer = 0 To data.resunk - 2
                    For u As Integer = m + 1 To data.resunk - 1
                        FA(m, u) = FA(m, u) + NAh(k, m, u)
                        FA(u, m) = FA(m, u)
                    Next
                Next
            Next

            'Constructing the vector Na
            Dim ArrNA(data.respar - 1, data.resunk - 1) As Double
            ' Right-hand side u = AᵀPb, accumulated row by row.
            For j As Integer = 0 To data.respar - 1
                For k As Integer = 0 To data.resunk - 1
                    ArrNA(j, k) = ArrA(j, k) * aVcE(j, j) * data.resb(j)
                Next
            Next
            Dim nNA(data.resunk - 1) As Double
            For m As Integer = 0 To data.respar - 1
                For k As Integer = 0 To data.resunk - 1
                    nNA(k) = nNA(k) + ArrNA(m, k)
                Next
            Next

            data.resa = ArrA
            data.resN = FA
            data.resu = nNA

            ' This pass needs this call for Gpsfailed and for resNyy, resNxy, resuy and resBgps,
            ' which are read further down.
            NadiaforesGps()


            ' The factor values set here are not read again, since they are overwritten from the
            ' weight ratios after the loop.
            If Gpsfailed = True Then
                FactorApLev = ProjectOptions.LevellingAccuracy
                FactorApTri = ProjectOptions.AprioriVariances.TrigonometricVariance
                FactorApGps = ProjectOptions.AprioriVariances.GpsLevellingVariance
                Exit For
            End If
            data.reselax = Nothing
            data.resple = Nothing

            ' A row holding one -1 and one +1 sums to zero, so N·1 = 0 and heights have no datum.
            ' Adding 1 to every element adds the all-ones matrix, which makes a connected
            ' network's matrix positive definite for the Cholesky step.
            Dim tempN2(data.resunk - 1, data.resunk - 1) As Double
            For k As Integer = 0 To data.resunk - 1
                For u As Integer = 0 To data.resunk - 1
                    tempN2(k, u) = (data.resN(k, u) + 1)
                Next
            Next

            Dim resLfin(data.resunk - 1, data.resunk - 1) As Double
            Dim temp As Double
            ' Column-wise Cholesky: the lower triangle of resLfin becomes L with L·Lᵀ = N + 1.
            ' Each L(k,j) for k > j uses only columns already finished. A non-positive pivot
            ' yields NaN through Sqrt.
            For j As Integer = 0 To data.resunk - 1
                For k As Integer = 0 To data.resunk - 1
                    temp = tempN2(j, k)
                    For m As Integer = 0 To j - 1
                        temp = temp - resLfin(j, m) * resLfin(k, m)
                    Next
                    If j = k Then
                        resLfin(j, j) = Sqrt(temp)
                    ElseIf j < k Then
                        resLfin(k, j) = temp / resLfin(j, j)
                    End If
                Next
            Next

            For j As Integer = 0 To data.resunk - 1

            Next


            Dim resLfin1(data.resunk - 1, data.resunk - 1) As Double

            ' L is inverted in place. The diagonal first becomes 1/L(j,j); each entry below it
            ' becomes −(1/L(k,k))·Σ L(k,m)·L⁻¹(m,j). Here L(k,m) for m > j still holds the
            ' original value, and L⁻¹(m,j) for m < k was already replaced in this column. resLfin1
            ' only accumulates these sums.
            For j As Integer = 0 To data.resunk - 1
                resLfin(j, j) = 1.0 / (resLfin(j, j))
            Next
            For j As Integer = 0 To data.resunk - 2
                For k As Integer = j + 1 To data.resunk - 1
                    For m As Integer = j To k - 1
                        resLfin1(k, j) = resLfin1(k, j) + resLfin(k, m) * resLfin(m, j)
                    Next
                    resLfin(k, j) = resLfin1(k, j) * (-resLfin(k, k))
                Next
            Next

            Dim resLfin3(data.resunk - 1, data.resunk - 1) As Double
            Dim resLfin4(data.resunk - 1, data.resunk - 1) As Double
            ' resLfin3 = L⁻ᵀ·L⁻¹ = (N + 1)⁻¹. Because L⁻¹ is lower triangular, only rows m ≥ j
            ' contribute, and each entry is mirrored.
            For j As Integer = 0 To data.resunk - 1
                For k As Integer = j To 0 Step -1
                    For m As Integer = j To data.resunk - 1
                        resLfin3(j, k) = resLfin3(j, k) + resLfin(m, j) * resLfin(m, k)
                        resLfin3(k, j) = resLfin3(j, k)

                    Next
                Next
            Next

            Dim resxa(data.resunk - 1) As Double
            ' Corrections dx = (N + 1)⁻¹·u are added to the approximate heights.
            For j As Integer = 0 To data.resunk - 1
                For k As Integer = 0 To data.resunk - 1
                    resxa(j) = resxa(j) + resLfin3(j, k) * data.resu(k)
                Next
            Next


            Dim xa(data.resunk - 1) As Double
            For i As Integer = 0 To data.resunk - 1
                xa(i) = data.respross(i) + resxa(i)
            Next
            data.resxa = xa


            'Να υπολογίσουμε την aVcExa
            Dim aN As New Matrix(ProjectOptions.UsedGpsLevellingModel, ProjectOptions.UsedGpsLevellingModel)
            Dim Nxy As New Matrix(data.resunk - 1, ProjectOptions.UsedGpsLevellingModel)
            Dim Uy As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)

            Dim aNacountedIonos As New Matrix(data.respar - 1, ProjectOptions.UsedGpsLevellingModel)
            Dim Nxya As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)
            Dim Uxa As New Matrix(data.resunk - 1, 0)

            For j As Integer = 0 To data.resunk - 1
                Uxa.Element(j, 0) = resxa(j)
            Next

            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
                For k As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
                    aN.Element(j, k) = data.resNyy(j, k)
                Next
            Next

            For j = 0 To data.resunk - 1
                For k = 0 To ProjectOptions.UsedGpsLevellingModel
                    Nxy.Element(j, k) = data.resNxy(j, k)
                Next
            Next

            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
                Uy.Element(j, 0) = data.resuy(j)
            Next

            For j As Integer = 0 To data.respar - 1
                For k As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
                    aNacountedIonos.Element(j, k) = data.resBgps(j, k)
                Next
            Next


            ' Solves Nyy·y = uy − Nxyᵀ·dx with the height corrections held fixed.
            Dim y As Matrix = aN.CholeskyDecomposition(0.0000000001).Inverse * (Uy - (Nxy.Transpose * Uxa))

            Dim Q As New Matrix(data.respar - 1, data.respar - 1)
            Dim IdentityMatrix As New Matrix(data.respar - 1, data.respar - 1)

            For k As Integer = 0 To data.respar - 1
                IdentityMatrix.Element(k, k) = 1

            Next
            Dim aP As New Matrix(data.respar - 1, data.respar - 1)
            For k As Integer = 0 To data.respar - 1
                For mm As Integer = 0 To data.respar - 1
                    aP.Element(k, mm) = data.resp(k, mm)
                Next
            Next
            ' Q = I − B(BᵀPB)⁻¹BᵀP with B from resBgps. Applied to a vector, it removes the part
            ' explained by a weighted fit of B's columns, so vecMuGps holds the residuals left
            ' after that fit.
            Q = IdentityMatrix - (aNacountedIonos * (aNacountedIonos.Transpose * aP * aNacountedIonos).CholeskyDecomposition(0.0000000001).Inverse) * aNacountedIonos.Transpose * aP

            'TL tis xa = (sb - sa) tha einai to substracted


            Dim vectorT As New Vector(data.respar - 1)
            Dim vectorA(data.respar - 1) As Double

            ' vectorT = b − A·dx, the misclosure that remains after the height corrections.
            For k As Integer = 0 To data.respar - 1
                For m As Integer = 0 To data.resunk - 1
                    vectorA(k) = vectorA(k) + data.resa(k, m) * resxa(m) 'Βasus einai to (sb-SA)
                Next
            Next
            Dim vectorT2(data.respar - 1) As Double
            For m As Integer = 0 To data.respar - 1
                vectorT2(m) = data.resb(m) - vectorA(m)
            Next

            For k As Integer = 0 To data.respar - 1
                vectorT.Element(k) = vectorT2(k)
            Next

            Dim vecMuGps As New Vector(data.respar - 1)
            vecMuGps = Q * vectorT

            ' Weighted residual sum vᵀPv.
            Dim RiskGps As Double = CDbl(vecMuGps.Transpose * aP * vecMuGps)

            'Calculate the apriori variance
            data.resf = data.respar - data.resunk + 1
            Dim Skap As Double = RiskGps / (data.resf)

            'Calculate the aVcExa
            Dim aVcEm1(data.resunk - 1, data.resunk - 1) As Double
            ' With n = respoints.Length stations and N·1 = 0, (N + 1)⁻¹ equals the pseudo-inverse
            ' of N plus 1/n² in every element. Subtracting Vmap therefore leaves the free-network
            ' cofactors, which Skap scales into the height covariance. For example, n = 4 gives
            ' Vmap = 0.0625.
            Dim Vmap As Double = 1 / (data.respoints.Length ^ 2)

            Dim aVcENpl(data.resunk - 1, data.resunk - 1) As Double
            For j As Integer = 0 To data.resunk - 1
                For k As Integer = 0 To data.resunk - 1
                    aVcENpl(j, k) = Vmap
                Next
            Next
            For j As Integer = 0 To data.resunk - 1
                For k As Integer = 0 To data.resunk - 1
                    aVcEm1(j, k) = (Skap * (resLfin3(j, k) - aVcENpl(j, k)))
                Next
            Next
            Dim TestM1 As New Matrix(data.resunk - 1, data.resunk - 1)
            For J As Integer = 0 To data.resunk - 1
                For K As Integer = 0 To data.resunk - 1
                    TestM1.Element(J, K) = aVcEm1(J, K)
                Next
            Next


            Dim aVcErrx(data.resunk - 1) As Double
            For j As Integer = 0 To data.resunk - 1
                ' A slightly negative diagonal from rounding would give NaN here.
                aVcErrx(j) = Sqrt(aVcEm1(j, j))
            Next
            data.rescxdgv = aVcErrx


            'Variance of unknowns(tensors)

            Dim Ang(data.respar - 1) As Double
            Dim arayka(data.respar - 1) As Double
            Dim aI(data.respar - 1) As Double

            For i = 0 To data.respar - 1
                Ang(i) = vecMuGps.Element(i)
            Next


            Dim Ta As New Matrix(data.respar - 1, data.resunk - 1)
            For i = 0 To data.respar - 1
                For j = 0 To data.resunk - 1
                    Ta.Element(i, j) = data.resa(i, j)
                Next
            Next


            Dim SAna As New Matrix(data.respar - 1, data.respar1 - 1)

            ' Covariance propagated to the observations: the B-fit part Skap·B(BᵀPB)⁻¹Bᵀ plus the
            ' height part Q·A·Cx·Aᵀ·Qᵀ. aI keeps the square roots of its diagonal.
            SAna = Skap * (aNacountedIonos * (aNacountedIonos.Transpose * aP * aNacountedIonos).CholeskyDecomposition(0.0000000001).Inverse * aNacountedIonos.Transpose) + Q * (Ta * TestM1 * Ta.Transpose) * Q.Transpose

            For i = 0 To data.respar - 1
                aI(i) = Sqrt(SAna.Element(i, i))
            Next

            Dim Sigmavi As New Matrix(data.respar - 1, data.respar - 1)
            ' Residual covariance Skap·P⁻¹ − SAna; negative diagonals are clipped to 0 before Sqrt
            ' so no NaN appears.
            Sigmavi = Skap * (aP.CholeskyDecomposition(0.0000000001).Inverse) - SAna

            Dim SigmaVBuffer(data.respar - 1) As Double
            For i As Integer = 0 To data.respar - 1
                SigmaVBuffer(i) = Sigmavi.Element(i, i)
                SigmaVBuffer(i) = Max(SigmaVBuffer(i), 0)
                SigmaVBuffer(i) = Sqrt(SigmaVBuffer(i))

            Next
            For i = 0 To data.respar - 1
                arayka(i) = SigmaVBuffer(i)
            Next

            Dim umass(data.respar - 1), m2(data.resunk - 1), Cxdgva(data.resunk - 1) As Double

            For i = 0 To data.resunk - 1
                Cxdgva(i) = data.rescxdgv(i)
                m2(i) = 0
                data.resskap22 = Skap

            Next

            ' Redundancy numbers r_i = (1/p_i − aI_i²/Skap)·p_i = 1 − p_i·aI_i²/Skap. For example,
            ' p = 4, aI² = 0.05 and Skap = 0.5 give 1 − 0.4 = 0.6.
            Dim ee(data.respar - 1) As Double
            For i = 0 To data.respar - 1
                ee(i) = 1 / data.resp(i, i) - ((aI(i) ^ 2) / Skap)
            Next
            Dim Castor(data.respar - 1) As Object
            For i = 0 To data.respar - 1
                Castor(i) = ee(i) * data.resp(i, i)
            Next
            For i = 0 To data.respar - 1
                umass(i) = Castor(i)
            Next

            Dim VIMA As New Vector(data.respar - 1)

            VIMA = vecMuGps.Transpose * aP

            ' Each group's factor is its own vᵀPv divided by the sum of its redundancy numbers. It
            ' is written into ProjectOptions and divides that group's weights in the next pass. A
            ' group with no rows keeps its previous value.
            If data.respar1 > 0 Then
                Dim RiskEtanGps1 As Double = 0
                Dim SkapEtrifGps1 As Double = 0

                For i As Integer = 0 To data.respar1 - 1

                    RiskEtanGps1 = ((VIMA.Element(i)) * (vecMuGps.Element(i))) + RiskEtanGps1
                    SkapEtrifGps1 = umass(i) + SkapEtrifGps1

                Next
                SkapEtrifGps1 = RiskEtanGps1 / SkapEtrifGps1
                ProjectOptions.AprioriVariances.LevellingVariance = SkapEtrifGps1

            End If
            If data.respartri > 0 Then

                Dim RiskEtanGps2 As Double = 0
                Dim SkapEtrifGps2 As Double = 0

                For i As Integer = 0 To data.respartri - 1
                    RiskEtanGps2 = RiskEtanGps2 + ((VIMA.Element(i + data.respar1)) * (vecMuGps.Element(i + data.respar1)))
                    SkapEtrifGps2 = SkapEtrifGps2 + umass(i + data.respar1)
                Next
                SkapEtrifGps2 = RiskEtanGps2 / SkapEtrifGps2
                ProjectOptions.AprioriVariances.TrigonometricVariance = SkapEtrifGps2
            End If

            If data.respargps > 0 Then
                Dim RiskEtanGps3 As Double = 0
                Dim SkapEtrifGps3 As Double = 0

                For i As Integer = 0 To data.respargps - 1
                    RiskEtanGps3 = RiskEtanGps3 + ((VIMA.Element(i + data.respar1 + data.respartri)) * (vecMuGps.Element(i + data.respar1 + data.respartri)))
                    SkapEtrifGps3 = SkapEtrifGps3 + umass(i + data.respar1 + data.respartri)
                Next
                SkapEtrifGps3 = RiskEtanGps3 / SkapEtrifGps3
                ProjectOptions.AprioriVariances.GpsLevellingVariance = SkapEtrifGps3
            End If


            'Calculating the control
            FactorApLev = ProjectOptions.AprioriVariances.LevellingVariance
            FactorApTri = ProjectOptions.AprioriVariances.TrigonometricVariance
            FactorApGps = ProjectOptions.AprioriVariances.GpsLevellingVariance


            ' The loop stops once the three factors agree to three decimals. A group without
            ' observations keeps its a priori value unchanged, and that value then also has to
            ' match.
            Dim CC1 As Double = Math.Round(FactorApLev, 3)
            Dim CC2 As Double = Math.Round(FactorApTri, 3)
            Dim CC3 As Double = Math.Round(FactorApGps, 3)
            iter = cycle

            If CC1 = CC2 And CC2 = CC3 And CC1 = CC3 Then
                Exit For
            End If

        Next


        Dim temp1(data.respar - 1) As Double


        ' The ratio of initial to final weight equals the group's a priori variance times all
        ' factors applied, so it is the group's total variance. Every row of a group has the same
        ' ratio, so one row is read per group: the last levelling row, the first trigonometric row
        ' and the first GPS row. For example, initial weight 4 and final weight 2 give 2.
        For i = 0 To data.respar - 1
            temp1(i) = ArrayWP(i, i) / aVcE(i, i)
        Next

        ' A group without observations reports 0.
        If data.respar1 = 0 Then
            FactorApLev = 0
        Else
            FactorApLev = temp1(data.respar1 - 1)
        End If
        If data.respartri = 0 Then
            FactorApTri = 0
        Else
            FactorApTri = temp1(data.respar1)
        End If
        If data.respargps = 0 Then
            FactorApGps = 0
        Else
            FactorApGps = temp1(data.respartri + data.respar1)
        End If

        ProjectOptions.AprioriVariances.LevellingVariance = FactorApLev
        ProjectOptions.AprioriVariances.TrigonometricVariance = FactorApTri
        ProjectOptions.AprioriVariances.GpsLevellingVariance = FactorApGps

        ' If the result reproduces the initial variances exactly, the count shown is 1; an exit in
        ' cycle 0 is also shown as 1.
        If (ApLev = FactorApLev) And (ApTri = FactorApTri) And (ApGPS = FactorApGps) Then
            iter = 1
        End If
        If iter = 0 Then iter = 1

        ' The dialog receives the initial variances and the pass count; the estimated variances
        ' were already written to ProjectOptions above.
        Dim VCRes As New VcEResults(Me, _prj, ApLev, ApTri, ApGPS, iter)
        VCRes.StartPosition = FormStartPosition.CenterParent
        ' Shown modally with _prj as owner.
        VCRes.ShowDialog(_prj)

    End Sub

End Class
