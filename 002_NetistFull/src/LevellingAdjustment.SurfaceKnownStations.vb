' Pauses stp while the NormalC dialog runs modally. Then, when data.residentdesm is 1 (one point
' named by reselax) or 2 (the points listed in resple), it adds constraint weights to the normal
' matrix held in data, inverts it with a hand-written Cholesky factorisation and solves for
' adjusted point values. It next solves the GNSS levelling model parameters and projects the
' observation misclosures off the model columns, which yields the a posteriori variance factor,
' covariances of unknowns and observations, redundancy numbers and per-group variance factors. All
' results go back into fields of data, which serves as both input and output. GetQyy must run on
' the scaled covariance before any standard deviations are produced; if Gpsfailed is set after it
' the method stops with a message, otherwise GNSS() runs last.
Imports System.Math
Imports MatLibO
Imports MatLibO.Matrix
Imports MatLibO.Vector
Imports System.Data.SQLite
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class LevellingAdjustment

#Region "Estimation Methods"

#Region "Adjusments-estimations"


    ''' <summary>
    ''' Reads its inputs from data (resN, resu, respross, resa, resb, resp, resNyy, resNxy, resuy,
    ''' resBgps, resw, resdesmtype) and the model order from ProjectOptions.UsedGpsLevellingModel,
    ''' so these must be filled before the call. Only the dialog and timer handling run when
    ''' residentdesm is neither 1 nor 2.
    ''' </summary>
    Private Sub AdjustWithAdiaforesNormal()
        ' The timer is stopped so the time the user spends in the modal dialog is not counted,
        ' then restarted once the dialog is disposed.
        stp.[Stop]()
        Dim nrm As New NormalC(Me) With {
            .StartPosition = FormStartPosition.CenterParent
        }
        nrm.ShowDialog(_prj)
        nrm.Dispose()
        stp.Start()

        ' The outer test lets both branches share the final GNSS() call, which runs only when one
        ' of the two branches finishes without returning early.
        If data.residentdesm = 1 Or data.residentdesm = 2 Then

            If data.residentdesm = 1 Then
                Dim N11(data.resunk - 1, data.resunk - 1) As Double
                Dim b1, n As Double
                ' With no constraint point named there is nothing to fix, so the method leaves
                ' before touching data or calling GNSS().
                If data.reselax = "" Then Exit Sub

                ' n becomes the index of the constraint point among the unknowns. If the name
                ' appears twice the last match wins, and if it is absent n stays 0.
                For j = 0 To data.resunk - 1
                    If data.reselax = data.respoints(j) Then n = j
                Next
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        N11(i, j) = data.resN(i, j)
                    Next
                Next
                ' The constraint enters as a weighted pseudo-observation on the diagonal at n, and
                ' the term is added once for every i whose type is 1 or 2. Type 1 forces w to
                ' 1e-6, so the term is 1/(1e-6)^2 = 1e12, which in practice pins the point. Type 2
                ' uses whatever weight is already stored in resw(n).
                For i = 0 To data.resunk - 1
                    If data.resdesmtype(i) = 1 Then
                        data.resw(n) = 0.000001
                        N11(n, n) = CDbl(N11(n, n)) + 1 / (data.resw(n) ^ 2)
                    ElseIf data.resdesmtype(i) = 2 Then
                        N11(n, n) = CDbl(N11(n, n)) + 1 / (data.resw(n) ^ 2)
                    End If
                Next

                ' Cholesky factorisation N11 = L·L^T, with L kept in the lower triangle of b. For
                ' i = j the diagonal is the square root of what is left after subtracting earlier
                ' columns. For i < j the entry below it is divided by b(i,i), which is already set
                ' because j runs upward from 0. A non-positive pivot gives NaN here, because Sqrt
                ' of a negative number is NaN.
                Dim b(data.resunk - 1, data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        b1 = N11(i, j)
                        For k = 0 To i - 1
                            b1 = b1 - b(i, k) * b(j, k)
                        Next
                        If i = j Then
                            b(i, i) = Sqrt(b1)
                        ElseIf i < j Then
                            b(j, i) = b1 / b(i, i)
                        End If
                    Next
                Next

                ' The diagonal is replaced by reciprocals first, because the forward-substitution
                ' loop below multiplies by b(j,j) and expects 1/L(j,j).
                Dim e1(data.resunk - 1, data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    b(i, i) = 1 / b(i, i)
                Next
                ' Overwrites b with L^-1 column by column: Linv(j,i) = -(1/L(j,j)) · Σ_{k=i..j-1}
                ' L(j,k)·Linv(k,i). Rows of column i already visited hold inverse entries, while
                ' columns to the right still hold L, so the loop order must stay as it is.
                For i = 0 To data.resunk - 2
                    For j = i + 1 To data.resunk - 1
                        For k = i To j - 1
                            e1(j, i) = e1(j, i) + b(j, k) * b(k, i)
                        Next
                        b(j, i) = e1(j, i) * -b(j, j)
                    Next
                Next

                ' payl = L^-T·L^-1 = N11^-1. Only j ≤ i is summed and mirrored, and k starts at i
                ' because Linv(k,i) is zero above the diagonal.
                Dim payl(data.resunk - 1, data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    For j = 0 To i
                        For k = i To data.resunk - 1
                            payl(i, j) = payl(i, j) + b(k, i) * b(k, j)
                            payl(j, i) = payl(i, j)
                        Next
                    Next
                Next

                ' The corrections are healpd = N11^-1·resu, and the adjusted values xaprox are the
                ' approximate values respross plus these corrections.
                Dim healpd(data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        healpd(i) = healpd(i) + (payl(i, j) * data.resu(j))
                    Next
                Next
                Dim xaprox(data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    xaprox(i) = data.respross(i) + healpd(i)
                Next
                data.resxa = xaprox

                ' The fill loops index up to the value passed, so each size argument acts as a
                ' highest index, as in VB arrays. The GNSS model therefore has
                ' UsedGpsLevellingModel + 1 parameters.
                Dim Nyy As New Matrix(ProjectOptions.UsedGpsLevellingModel, ProjectOptions.UsedGpsLevellingModel)
                Dim Nxy As New Matrix(data.resunk - 1, ProjectOptions.UsedGpsLevellingModel)
                Dim uy As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)
                Dim Bgps As New Matrix(data.respar - 1, ProjectOptions.UsedGpsLevellingModel)
                Dim vy As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)
                Dim healpd_v As New Matrix(data.resunk - 1, 0)

                For i = 0 To data.resunk - 1
                    healpd_v.Element(i, 0) = healpd(i)
                Next
                For i = 0 To ProjectOptions.UsedGpsLevellingModel
                    For j = 0 To ProjectOptions.UsedGpsLevellingModel
                        Nyy.Element(i, j) = data.resNyy(i, j)
                    Next
                Next
                For i = 0 To data.resunk - 1
                    For j = 0 To ProjectOptions.UsedGpsLevellingModel
                        Nxy.Element(i, j) = data.resNxy(i, j)
                    Next
                Next
                For i = 0 To ProjectOptions.UsedGpsLevellingModel
                    uy.Element(i, 0) = data.resuy(i)
                Next
                For i = 0 To data.respar - 1
                    For j = 0 To ProjectOptions.UsedGpsLevellingModel
                        Bgps.Element(i, j) = data.resBgps(i, j)
                    Next
                Next

                ' The auxiliary model parameters are solved from their own normal block after
                ' removing the coupling with the corrections: vy = Nyy^-1·(uy − Nxy^T·healpd). The
                ' inverse comes from the library's Cholesky decomposition with tolerance 1e-15.
                vy = (Nyy.CholeskyDecomposition(0.000000000000001).Inverse * (uy - (Nxy.transpose * healpd_v)))

                Dim QuuGps As New Matrix(data.respar - 1, data.respar - 1)
                Dim Identity As New Matrix(data.respar - 1, data.respar - 1)
                For i = 0 To data.respar - 1
                    Identity.Element(i, i) = 1
                Next
                Dim PGPS As New Matrix(data.respar - 1, data.respar - 1)
                For i = 0 To data.respar - 1
                    For j = 0 To data.respar - 1
                        PGPS.Element(i, j) = data.resp(i, j)
                    Next
                Next
                ' QuuGps = I − B(B^T·P·B)^-1·B^T·P is the projector that removes from an
                ' observation vector whatever the GNSS model columns Bgps can explain in the P
                ' metric.
                QuuGps = Identity - (Bgps * (((Bgps.transpose * PGPS) * Bgps).CholeskyDecomposition(0.000000000000001).Inverse) * Bgps.transpose * PGPS)

                Dim vkap0 As New Vector(data.respar - 1)
                Dim Bxs(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    For j = 0 To data.resunk - 1
                        Bxs(i) = Bxs(i) + data.resa(i, j) * healpd(j)
                    Next
                Next

                ' lg is the misclosure left after applying the corrections (resb − resa·healpd).
                ' Projecting it through QuuGps gives the residual vector vkap.
                Dim lg(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    lg(i) = data.resb(i) - Bxs(i)
                Next
                For i = 0 To data.respar - 1
                    vkap0.Element(i) = lg(i)
                Next

                Dim vkap As New Vector(data.respar - 1)
                vkap = QuuGps * vkap0

                ' a1 is the weighted sum of squared residuals v^T·P·v.
                Dim a1 As Double = vkap.Transpose * PGPS * vkap
                ' Degrees of freedom are observations minus unknowns, plus one constraint, minus
                ' the model parameters. For example, respar 20, resunk 10 and model 2 give 20 − 10
                ' + 1 − 2 − 1 = 8. A result of 0 makes the division below non-finite.
                data.resf = data.respar - data.resunk + 1 - ProjectOptions.UsedGpsLevellingModel - 1
                Dim So22kap As Double = a1 / data.resf
                data.resskap22 = So22kap

                ' CxFull is the covariance of the unknowns, So² · N11^-1. It is stored in data,
                ' and a Matrix copy is passed to GetQyy.
                Dim CxFull(data.resunk - 1, data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        CxFull(i, j) = So22kap * payl(i, j)
                    Next
                Next
                data.CxFull = New Double(data.resunk - 1, data.resunk - 1) {}
                data.CxFull = CxFull


                Dim CxFullm As New Matrix(data.resunk - 1, data.resunk - 1)
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        CxFullm.Element(i, j) = CxFull(i, j)
                    Next
                Next
                ' Gpsfailed is checked right after GetQyy. When it is set the method returns here,
                ' so standard deviations, redundancy numbers and GNSS() are skipped, while resxa,
                ' resf, resskap22 and CxFull are already written.
                GetQyy(So22kap, CxFullm, Nyy, Nxy)
                If (Gpsfailed) Then
                    MessageBox.Show("Not enough GNSS levelling observations to solve help parameters", "Critical", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
                ' The standard deviation of each unknown is the square root of the covariance
                ' diagonal.
                Dim Cxd(data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    Cxd(i) = (Sqrt(CxFull(i, i)))
                Next
                data.rescxdgv = Cxd

                ' The covariance is split into the part propagated from the observations,
                ' Q·resN·Q, and the part propagated from the constraint, Q·bkap·Q. resN holds the
                ' observation normals without the added term, and bkap holds only the constraint
                ' weight at (n,n).
                Dim Cxcy As New Matrix(data.resunk - 1, data.resunk - 1)
                Dim Cxc As New Matrix(data.resunk - 1, data.resunk - 1)
                Dim Cpayl As New Matrix(data.resunk - 1, data.resunk - 1)
                Dim Cxobs As New Matrix(data.resunk - 1, data.resunk - 1)
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        Cpayl.Element(i, j) = payl(i, j)
                    Next
                Next
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        Cxobs.Element(i, j) = data.resN(i, j)
                    Next
                Next
                Cxcy = Cpayl * Cxobs * Cpayl
                Cxcy = So22kap * Cxcy
                Dim bkap As New Matrix(data.resunk - 1, data.resunk - 1)
                bkap.Element(n, n) = 1 / (data.resw(n) ^ 2)
                Cxc = Cpayl * bkap * Cpayl
                Cxc = So22kap * Cxc
                Dim Cxcydiagon(data.resunk - 1), Cxcdiagon(data.resunk - 1) As Double
                ' Negative diagonals from rounding are clipped to 0 so Sqrt stays real. The
                ' results are rounded to 4 decimals.
                For i = 0 To data.resunk - 1
                    Cxcy.Element(i, i) = Max(Cxcy.Element(i, i), 0)
                    Cxc.Element(i, i) = Max(Cxc.Element(i, i), 0)
                    Cxcydiagon(i) = Round(Sqrt(CDbl(Cxcy.Element(i, i))), 4)
                    Cxcdiagon(i) = Round(Sqrt(CDbl(Cxc.Element(i, i))), 4)
                Next

                Dim vkapl(data.respar - 1), rescvl(data.respar - 1), rescyl(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    vkapl(i) = vkap.Element(i)
                Next
                Dim AM As New Matrix(data.respar - 1, data.resunk - 1)
                For i = 0 To data.respar - 1
                    For j = 0 To data.resunk - 1
                        AM.Element(i, j) = data.resa(i, j)
                    Next
                Next
                Dim Cxslust As New Matrix(data.respar - 1, data.respar - 1)
                ' The covariance of the adjusted observations is the GNSS model part
                ' So²·B(B^T·P·B)^-1·B^T plus the unknowns' covariance mapped through A and
                ' projected by QuuGps on both sides.
                Cxslust = (So22kap * (Bgps * (((Bgps.transpose * PGPS) * Bgps).CholeskyDecomposition(0.000000000000001).Inverse) * Bgps.transpose) + (QuuGps * (AM * CxFullm * AM.transpose) * QuuGps.transpose))

                For i = 0 To data.respar - 1
                    rescyl(i) = Sqrt(CDbl(Cxslust.Element(i, i)))
                Next

                Dim Cvslust As New Matrix(data.respar - 1, data.respar - 1)
                ' The residual covariance is the observation covariance So²·P^-1 minus the
                ' adjusted-observation covariance. Its diagonal is clipped at 0 before the square
                ' root.
                Cvslust = So22kap * PGPS.CholeskyDecomposition(0.000000000000001).Inverse - Cxslust

                Dim CVDOsl(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    CVDOsl(i) = Max(Cvslust.Element(i, i), 0)
                    CVDOsl(i) = Sqrt(CVDOsl(i))
                Next

                For i = 0 To data.respar - 1
                    rescvl(i) = CVDOsl(i)
                Next

                Dim resVD(data.respar - 1), qisl(data.respar - 1) As Double
                Dim meo() As Object
                ' The redundancy number is r_i = p_ii·(1/p_ii − σ²_adj,i/So²) = 1 −
                ' p_ii·σ²_adj,i/So². For example, p = 4 and σ²/So² = 0.1 give (0.25 − 0.1)·4 =
                ' 0.6.
                For i = 0 To data.respar - 1
                    qisl(i) = (1 / data.resp(i, i)) - ((rescyl(i) ^ 2) / So22kap)
                Next

                ReDim meo(data.respar - 1)

                For i = 0 To data.respar - 1
                    meo(i) = qisl(i) * data.resp(i, i) 'Forma 8 sel 325
                Next
                For i = 0 To data.respar - 1
                    resVD(i) = meo(i) 'Forma 8 sel 325
                Next

                ' aq = v^T·P, so aq(i)·v(i) summed over a group is that group's share of v^T·P·v.
                Dim aq As New Vector(data.respar - 1)
                aq = vkap.Transpose * PGPS
                Dim vpa, paa, vpp, ppp, vppp, ppaa As New Double

                ' Observations are ordered as respar1 entries, then respartri, then respargps, and
                ' the offsets below follow this order. Each group's variance factor is its
                ' weighted residual sum over its redundancy sum, so for example 3.2 / 4 = 0.8. An
                ' empty group leaves its resso field unchanged.
                If data.respar1 > 0 Then
                    For i = 0 To data.respar1 - 1
                        vppp = (aq.Element(i) * vkap.Element(i)) + vppp
                        ppaa = resVD(i) + ppaa
                    Next
                    ppaa = vppp / ppaa
                    data.resso1 = ppaa
                End If

                If data.respartri > 0 Then
                    For i = 0 To data.respartri - 1
                        vpa += aq.Element(i + data.respar1) * vkap.Element(i + data.respar1)
                        paa += resVD(i + data.respar1)
                    Next
                    paa = vpa / paa
                    data.resso2 = paa
                End If

                If data.respargps > 0 Then
                    For i = 0 To data.respargps - 1
                        vpp += aq.Element(i + data.respar1 + data.respartri) * vkap.Element(i + data.respar1 + data.respartri)
                        ppp += resVD(i + data.respar1 + data.respartri)
                    Next
                    ppp = vpp / ppp
                    data.resso3 = ppp
                End If

                ' With a single constraint no separate constraint variance factor is estimated, so
                ' group 1 takes the overall factor and group 2 is set to 0.
                data.resgrp1 = data.resskap22
                data.resgrp2 = 0
                data.resCxobs = Cxcydiagon
                data.resCxc = Cxcdiagon
                data.resRedud = resVD
                data.resxa = xaprox


                For i = 0 To data.respar - 1
                    vkap.Element(i) = vkapl(i)
                Next

                data.resvkapl = vkapl
                data.rescvl = rescvl
                data.rescyl = rescyl

                ' The number of values stored follows the model order: one for 0, two for
                ' TiltsOnly, and three otherwise.
                Try
                    If ProjectOptions.UsedGpsLevellingModel = 0 Then
                        data.resGMODEL1 = vy.Element(0, 0)
                    ElseIf ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsOnly Then
                        data.resGMODEL1 = vy.Element(0, 0)
                        data.resGMODEL2 = vy.Element(1, 0)
                    Else
                        data.resGMODEL1 = vy.Element(0, 0)
                        data.resGMODEL2 = vy.Element(1, 0)
                        data.resGMODEL3 = vy.Element(2, 0)
                    End If
                Catch ex As Exception
                    ' If vy has fewer rows than the model expects, the method returns here and
                    ' GNSS() is not called.
                    Return
                End Try
            ElseIf data.residentdesm = 2 Then
                ' Multi-point branch. ariht maps each constrained point in resple to its index
                ' among respoints. A name not found leaves its entry at 0.
                Dim ariht(data.resunk - 1), nn(data.resunk - 1, data.resunk - 1), b12 As Double
                For i = 0 To data.resple.Length - 1
                    For j = 0 To data.resunk - 1
                        If data.resple(i) = data.respoints(j) Then ariht(i) = j
                    Next
                Next
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        nn(i, j) = data.resN(i, j)
                    Next
                Next
                ' For each unknown that a constrained point maps to, the weight term is added to
                ' nn and also recorded on the diagonal of bkap0, which later gives the constraint
                ' share of the covariance. Type 1 forces w = 1e-6 and type 2 uses the stored
                ' weight, as in the single-point branch.
                Dim bkap0 As New Matrix(data.resunk - 1, data.resunk - 1)
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resple.Length - 1
                        If data.resdesmtype(i) = 1 And ariht(j) = i Then
                            data.resw(ariht(j)) = 0.000001
                            nn(ariht(j), ariht(j)) = CDbl(nn(ariht(j), ariht(j))) + 1 / (data.resw(ariht(j)) ^ 2)
                            bkap0.Element(CInt(ariht(j)), CInt(ariht(j))) = 1 / (data.resw(ariht(j)) ^ 2)
                        ElseIf data.resdesmtype(i) = 2 And ariht(j) = i Then
                            nn(ariht(j), ariht(j)) = CDbl(nn(ariht(j), ariht(j))) + 1 / (data.resw(ariht(j)) ^ 2)
                            bkap0.Element(CInt(ariht(j)), CInt(ariht(j))) = 1 / (data.resw(ariht(j)) ^ 2)
                        End If
                    Next
                Next
                ' This is the same factorisation, inversion and N^-1 product as in the
                ' single-point branch, applied to nn.
                Dim b(data.resunk - 1, data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        b12 = nn(i, j)
                        For k = 0 To i - 1
                            b12 = b12 - b(i, k) * b(j, k)
                        Next
                        If i = j Then
                            b(i, i) = Sqrt(b12)
                        ElseIf i < j Then
                            b(j, i) = b12 / b(i, i)
                        End If
                    Next
                Next

                Dim e(data.resunk - 1, data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    b(i, i) = 1 / b(i, i)
                Next
                For i = 0 To data.resunk - 2
                    For j = i + 1 To data.resunk - 1
                        For k = i To j - 1
                            e(j, i) = e(j, i) + b(j, k) * b(k, i)
                        Next
                        b(j, i) = e(j, i) * -b(j, j)
                    Next
                Next

                Dim payl(data.resunk - 1, data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    For j = 0 To i
                        For k = i To data.resunk - 1
                            payl(i, j) = payl(i, j) + b(k, i) * b(k, j)
                            payl(j, i) = payl(i, j)
                        Next
                    Next
                Next

                ' Corrections and adjusted values are formed as before, from N^-1·resu and
                ' respross.
                Dim healpd(data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        healpd(i) = healpd(i) + (payl(i, j) * data.resu(j))
                    Next
                Next
                Dim xaprox(data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    xaprox(i) = data.respross(i) + healpd(i)
                Next
                data.resxa = xaprox

                ' The model parameters are solved as in the single-point branch.
                Dim Nyy As New Matrix(ProjectOptions.UsedGpsLevellingModel, ProjectOptions.UsedGpsLevellingModel)
                Dim Nxy As New Matrix(data.resunk - 1, ProjectOptions.UsedGpsLevellingModel)
                Dim uy As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)
                Dim Bgps As New Matrix(data.respar - 1, ProjectOptions.UsedGpsLevellingModel)
                Dim vy As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)
                Dim healpd_v As New Matrix(data.resunk - 1, 0)

                For i = 0 To data.resunk - 1
                    healpd_v.Element(i, 0) = healpd(i)
                Next
                For i = 0 To ProjectOptions.UsedGpsLevellingModel
                    For j = 0 To ProjectOptions.UsedGpsLevellingModel
                        Nyy.Element(i, j) = data.resNyy(i, j)
                    Next
                Next
                For i = 0 To data.resunk - 1
                    For j = 0 To ProjectOptions.UsedGpsLevellingModel
                        Nxy.Element(i, j) = data.resNxy(i, j)
                    Next
                Next
                For i = 0 To ProjectOptions.UsedGpsLevellingModel
                    uy.Element(i, 0) = data.resuy(i)
                Next
                For i = 0 To data.respar - 1
                    For j = 0 To ProjectOptions.UsedGpsLevellingModel
                        Bgps.Element(i, j) = data.resBgps(i, j)
                    Next
                Next

                vy = (Nyy.CholeskyDecomposition(0.000000000000001).Inverse * (uy - (Nxy.transpose * healpd_v)))

                Dim QuuGps As New Matrix(data.respar - 1, data.respar - 1)
                Dim Identity As New Matrix(data.respar - 1, data.respar - 1)
                For i = 0 To data.respar - 1
                    Identity.Element(i, i) = 1
                Next
                Dim PGPS As New Matrix(data.respar - 1, data.respar - 1)
                For i = 0 To data.respar - 1
                    For j = 0 To data.respar - 1
                        PGPS.Element(i, j) = data.resp(i, j)
                    Next
                Next
                ' The projector and residuals are built as in the single-point branch.
                QuuGps = Identity - (Bgps * (((Bgps.transpose * PGPS) * Bgps).CholeskyDecomposition(0.000000000000001).Inverse) * Bgps.transpose * PGPS)

                Dim vkap0 As New Vector(data.respar - 1)
                Dim Bxs(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    For j = 0 To data.resunk - 1
                        Bxs(i) = Bxs(i) + data.resa(i, j) * healpd(j)
                    Next
                Next

                Dim lg(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    lg(i) = data.resb(i) - Bxs(i)
                Next
                For i = 0 To data.respar - 1
                    vkap0.Element(i) = lg(i)
                Next

                Dim vkap As New Vector(data.respar - 1)
                vkap = QuuGps * vkap0

                Dim a1 As Double = vkap.Transpose * PGPS * vkap
                ' Each constrained point adds one degree of freedom. For example, respar 20,
                ' resunk 10, 3 constraints and model 2 give 20 − 10 + 3 − 2 − 1 = 10.
                data.resf = data.respar - data.resunk + data.resple.Length - ProjectOptions.UsedGpsLevellingModel - 1
                Dim So22kap As Double = a1 / data.resf
                data.resskap22 = So22kap

                Dim CxFull(data.resunk - 1, data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        CxFull(i, j) = So22kap * payl(i, j)
                    Next
                Next
                Dim CxFullm As New Matrix(data.resunk - 1, data.resunk - 1)
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        CxFullm.Element(i, j) = CxFull(i, j)
                    Next
                Next
                data.CxFull = New Double(data.resunk - 1, data.resunk - 1) {}
                data.CxFull = CxFull

                ' Same early exit as in the single-point branch if Gpsfailed is set after GetQyy.
                GetQyy(So22kap, CxFullm, Nyy, Nxy)
                If (Gpsfailed) Then
                    MessageBox.Show("Not enough GNSS levelling observations to solve help parameters", "Critical", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If

                Dim Cxd(data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    Cxd(i) = (Sqrt(CxFull(i, i)))
                Next
                data.rescxdgv = Cxd

                Dim vkapl(data.respar - 1), rescvl(data.respar - 1), rescyl(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    vkapl(i) = vkap.Element(i)
                Next
                Dim AM As New Matrix(data.respar - 1, data.resunk - 1)
                For i = 0 To data.respar - 1
                    For j = 0 To data.resunk - 1
                        AM.Element(i, j) = data.resa(i, j)
                    Next
                Next
                Dim Cxslust As New Matrix(data.respar - 1, data.respar - 1)
                Cxslust = (So22kap * (Bgps * (((Bgps.transpose * PGPS) * Bgps).CholeskyDecomposition(0.000000000000001).Inverse) * Bgps.transpose) + (QuuGps * (AM * CxFullm * AM.transpose) * QuuGps.transpose))  'Sxsl formula (8)

                For i = 0 To data.respar - 1
                    rescyl(i) = Sqrt(CDbl(Cxslust.Element(i, i)))
                Next
                Dim Cvslust As New Matrix(data.respar - 1, data.respar - 1)
                Cvslust = So22kap * PGPS.CholeskyDecomposition(0.000000000000001).Inverse - Cxslust

                Dim CVDOsl(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    CVDOsl(i) = Max(Cvslust.Element(i, i), 0)
                    CVDOsl(i) = Sqrt(CVDOsl(i))
                Next

                For i = 0 To data.respar - 1
                    rescvl(i) = CVDOsl(i)
                Next

                Dim resVD(data.respar - 1), qisl(data.respar - 1) As Double
                Dim meo() As Object
                ' Redundancy numbers are computed as in the single-point branch. Their total,
                ' pisvisl, is the redundancy carried by the observations.
                For i = 0 To data.respar - 1
                    qisl(i) = (1 / data.resp(i, i)) - ((rescyl(i) ^ 2) / So22kap)
                Next
                ReDim meo(data.respar - 1)
                For i = 0 To data.respar - 1
                    meo(i) = qisl(i) * data.resp(i, i) 'Forma 8 sel 325
                Next
                For i = 0 To data.respar - 1
                    resVD(i) = meo(i) 'Forma 8 sel 325
                Next
                ' pisvisl is the total observation redundancy. resf − pisvisl is the redundancy
                ' left to the constraints and decides below whether a constraint variance factor
                ' can be estimated.
                Dim pisvisl As Double
                For i = 0 To data.respar - 1
                    pisvisl = resVD(i) + pisvisl
                Next

                Dim aq As New Vector(data.respar - 1)
                aq = vkap.Transpose * PGPS

                Dim vpa, paa, vpp, ppp, vppp, ppaa As New Double

                If data.respar1 > 0 Then
                    For i = 0 To data.respar1 - 1
                        vppp = (aq.Element(i) * vkap.Element(i)) + vppp
                        ppaa = resVD(i) + ppaa
                    Next
                    ppaa = vppp / ppaa
                    data.resso1 = ppaa
                End If

                If data.respartri > 0 Then
                    For i = 0 To data.respartri - 1
                        vpa += aq.Element(i + data.respar1) * vkap.Element(i + data.respar1)
                        paa += resVD(i + data.respar1)
                    Next
                    paa = vpa / paa
                    data.resso2 = paa
                End If

                If data.respargps > 0 Then
                    For i = 0 To data.respargps - 1
                        vpp += aq.Element(i + data.respar1 + data.respartri) * vkap.Element(i + data.respar1 + data.respartri)
                        ppp += resVD(i + data.respar1 + data.respartri)
                    Next
                    ppp = vpp / ppp
                    data.resso3 = ppp
                End If

                Dim Cxcy, Cxc, Cxcd, b20 As New Matrix(data.resunk - 1, data.resunk - 1)

                ' With an exact zero left for the constraints only the covariance shares are
                ' produced, and resgrp1 and resgrp2 keep their earlier values. The test is an
                ' exact floating-point comparison.
                If (data.resf - pisvisl) = 0 Then

                    Dim Cxcydiagon(data.resunk - 1), Cxcdiagon(data.resunk - 1) As Double

                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            Cxcd.Element(i, j) = payl(i, j)
                        Next
                    Next
                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            b20.Element(i, j) = data.resN(i, j)
                        Next
                    Next
                    Cxcy = (Cxcd * b20 * Cxcd)
                    Cxcy = So22kap * Cxcy
                    Cxc = (Cxcd * bkap0 * Cxcd)
                    Cxc = So22kap * Cxc

                    For i = 0 To data.resunk - 1
                        Cxcy.Element(i, i) = Max(Cxcy.Element(i, i), 0)
                        Cxc.Element(i, i) = Max(Cxc.Element(i, i), 0)
                        Cxcydiagon(i) = Round(Sqrt(CDbl(Cxcy.Element(i, i))), 4)
                        Cxcdiagon(i) = Round(Sqrt(CDbl(Cxc.Element(i, i))), 4)
                    Next

                    data.resCxobs = Cxcydiagon
                    data.resCxc = Cxcdiagon

                Else

                    ' Otherwise two variance components are formed: grp1 is the observations'
                    ' v^T·P·v over their redundancy.
                    Dim grp1 As Double = a1 / pisvisl
                    Dim absterm As New Double

                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            Cxcd.Element(i, j) = payl(i, j)
                        Next
                    Next
                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            b20.Element(i, j) = data.resN(i, j)
                        Next
                    Next

                    Cxcy = Cxcd * b20 * Cxcd
                    Cxcy = So22kap * Cxcy

                    ' absterm sums the weighted squared shifts of the adjusted values from the
                    ' given values, but only over type 2 points with w > 0.001. The 1e-6 weight
                    ' forced on type 1 points always falls below that threshold, so those points
                    ' are left out.
                    For i = 0 To data.resunk - 1
                        If data.resdesmtype(i) = 2 And data.resw(i) > 0.001 Then
                            absterm = absterm + ((data.respross(i) - xaprox(i)) * (1 / (data.resw(i) ^ 2)) * (data.respross(i) - xaprox(i)))
                        End If
                    Next
                    ' The constraint variance factor is absterm over the constraint redundancy.
                    ' For example, resf 10 and pisvisl 8.5 leave 1.5, and absterm 3 gives grp2 =
                    ' 2.
                    Dim grp2 As Object = absterm / (data.resf - pisvisl)
                    Cxc = Cxcd * bkap0 * Cxcd
                    Cxc = So22kap * Cxc
                    Dim Cxcydiagon(data.resunk - 1), Cxcdiagon(data.resunk - 1) As Double
                    For i = 0 To data.resunk - 1
                        Cxcy.Element(i, i) = Max(Cxcy.Element(i, i), 0)
                        Cxc.Element(i, i) = Max(Cxc.Element(i, i), 0)
                        Cxcydiagon(i) = Round(Sqrt(CDbl(Cxcy.Element(i, i))), 4)
                        Cxcdiagon(i) = Round(Sqrt(CDbl(Cxc.Element(i, i))), 4)
                    Next
                    data.resCxobs = Cxcydiagon
                    data.resCxc = Cxcdiagon
                    data.resgrp1 = grp1
                    data.resgrp2 = grp2
                End If

                data.resRedud = resVD
                data.resxa = xaprox

                For i = 0 To data.respar - 1
                    vkap.Element(i) = vkapl(i)
                Next

                data.resvkapl = vkapl
                data.rescvl = rescvl
                data.rescyl = rescyl
                ' The model parameters are stored as in the single-point branch, with the same
                ' early return if vy is too short.
                Try
                    If ProjectOptions.UsedGpsLevellingModel = 0 Then
                        data.resGMODEL1 = vy.Element(0, 0)
                    ElseIf ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsOnly Then
                        data.resGMODEL1 = vy.Element(0, 0)
                        data.resGMODEL2 = vy.Element(1, 0)
                    Else
                        data.resGMODEL1 = vy.Element(0, 0)
                        data.resGMODEL2 = vy.Element(1, 0)
                        data.resGMODEL3 = vy.Element(2, 0)
                    End If
                Catch ex As Exception
                    Return
                End Try
            End If
            ' Runs the GNSS step only after both branches have stored their results in data.
            GNSS()
        End If

    End Sub

#End Region

#End Region

End Class
