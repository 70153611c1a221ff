' Runs the constrained least-squares levelling adjustment after the user confirms options in a
' modal dialog, then passes control to AdjustLastpHase. It starts from the normal matrix resN and
' right-hand side resu already held in data. It adds large diagonal weights for one reference
' point (mode 1) or for a list of points (mode 2). It inverts the augmented matrix through a
' Cholesky factor and the inverse of that factor, then derives corrections, adjusted values,
' residuals, the variance factor, point and observation standard deviations, redundancy numbers
' and per-group variance factors, and writes them back into data fields. Both modes repeat one
' numeric pipeline and differ in which diagonals are augmented, in the degrees of freedom and in
' how the constraint part is scored.
Imports MatLibO
Imports System.Math
Imports System.Security.AccessControl
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Diagnostics
Partial Public Class LevellingAdjustment

#Region "Adjustment"
    ''' <summary>
    ''' Everything below reads data after the dialog closes. A residentdesm other than 1 or 2 skips
    ''' all work, including AdjustLastpHase, and mode 1 also returns early when reselax is empty.
    ''' </summary>
    Private Sub AdjustPhaseNormal()
        ' stp is halted before the modal dialog and resumed after it, so whatever span it measures
        ' leaves out the time the dialog is open.
        stp.Stop()
        Dim choice As New NormalC(Me) With {.StartPosition = FormStartPosition.CenterParent}
        choice.ShowDialog(_prj)
        ' A form shown with ShowDialog is hidden, not disposed, when it closes, so it is released
        ' explicitly here.
        choice.Dispose()
        stp.Start()
        If data.residentdesm = 1 Or data.residentdesm = 2 Then
            If data.residentdesm = 1 Then
                Dim pospoint As Double
                Dim Q(data.resunk - 1, data.resunk - 1) As Double
                ' An empty reference name leaves nothing to constrain, and Exit Sub returns before
                ' AdjustLastpHase is reached.
                If data.reselax = "" Then
                    Exit Sub
                End If
                '--------------------------------------------------------------------------------------------------
                'Εύρεση δείκτη που αντιστοιχεί στο σημείο αναφοράς
                For i = 0 To data.resunk - 1
                    ' Linear search by name. With duplicate names the last match wins, and with no
                    ' match pospoint stays 0, so the first unknown receives the constraint.
                    If data.reselax = data.respoints(i) Then
                        pospoint = i
                    End If
                Next
                '--------------------------------------------------------------------------------------------------
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        ' Q is a working copy, so resN stays unaugmented for the observation-only
                        ' covariance CxV computed further down.
                        Q(i, j) = data.resN(i, j)
                    Next
                Next

                '--------------------------------------------------------------------------------------------------
                For i = 0 To data.resunk - 1
                    ' Each unknown whose type is 1 or 2 adds one term, always on the reference
                    ' diagonal. Type 1 forces resw to 1e-6, so it adds 1e12 and pins the height.
                    ' Type 2 uses the stored sigma, so resw 0.005 adds 1/0.000025 = 40000.
                    If data.resdesmtype(i) = 1 Then
                        data.resw(pospoint) = Math.Pow(10, -6)
                        Q(pospoint, pospoint) = Q(pospoint, pospoint) + 1 / (data.resw(pospoint) ^ 2)
                    ElseIf data.resdesmtype(i) = 2 Then
                        Q(pospoint, pospoint) = Q(pospoint, pospoint) + 1 / (data.resw(pospoint) ^ 2)
                    End If
                Next
                Dim L(data.resunk - 1, data.resunk - 1) As Double
                Dim S As Double
                '--------------------------------------------------------------------------------------------------
                'ΔΙΑΣΠΑΣΗ vash
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        S = Q(i, j)
                        For k = 0 To i - 1
                            S = S - L(i, k) * L(j, k)
                        Next
                        If i = j Then
                            L(i, i) = Math.Sqrt(S)
                        ElseIf i < j Then
                            L(j, i) = S / L(i, i)
                        End If
                    Next
                Next
                '------------------------------------------------------
                '------------------------------------------------------
                'ΔΙΑΣΠΑΣΗ jacobi
                Dim G(data.resunk - 1, data.resunk - 1) As Double
                ' The diagonal is replaced by its reciprocals first, because the off-diagonal step
                ' below reads L(i,i) and L(j,j) as already inverted.
                For i = 0 To data.resunk - 1
                    L(i, i) = 1 / L(i, i)
                Next
                ' Inverts L in place, column by column. For column i, the rows j run in increasing
                ' order, and G(j,i) sums the still-original L(j,k) times the already-inverted
                ' L(k,i). The product with -1/L(j,j) then gives the inverse entry. Example: G(1,0)
                ' = 1·0.5 = 0.5, so L(1,0) = -0.25 and the inverse factor is
                ' [[0.5,0],[-0.25,0.5]].
                For i = 0 To data.resunk - 2
                    For j = i + 1 To data.resunk - 1
                        For k = i To j - 1
                            G(j, i) = G(j, i) + L(j, k) * L(k, i)
                        Next
                        L(j, i) = G(j, i) * (-L(j, j))
                    Next
                Next
                Dim C(data.resunk - 1, data.resunk - 1) As Double
                Dim M(data.resunk - 1, data.resunk - 1) As Double
                '--------------------------------------------------------------------------------------------------
                'Μήτρα Συμμεταβλητότητας Παραμέτρων Όγκου C (Full)
                For i = 0 To data.resunk - 1
                    ' C = Linv^T·Linv, which is the inverse of Q. k starts at i because Linv(k,i)
                    ' is zero for k < i, and only the lower half is summed and then mirrored.
                    ' Example: C(0,0) = 0.25+0.0625 = 0.3125, C(1,0) = 0.5·(-0.25) = -0.125 and
                    ' C(1,1) = 0.25, which is exactly the inverse of [[4,2],[2,5]].
                    For j = 0 To i
                        For k = i To data.resunk - 1
                            C(i, j) = C(i, j) + L(k, i) * L(k, j)
                            C(j, i) = C(i, j)
                        Next
                    Next
                Next
                '-------------------------------------------------------------------------------------------------
                'Υπολογισμός Δεσμευμένων Παραματέρων Φ όπου Ν.Α. Ν. *Ε. Ν=0
                Dim phi(data.resunk - 1) As Double
                ' phi = C·resu gives the parameter corrections from the augmented normal
                ' equations.
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        phi(i) = phi(i) + C(i, j) * data.resu(j)
                    Next
                Next
                '------------------------------------------------------------------
                'Υπολογισμός Μεγεθών Ομαλοποίησης s~ Όγκου Ν.Α. Ν. *Ε. Ν=0
                Dim s1(data.resunk - 1) As Double
                ' Adjusted values are the approximate values respross plus their corrections. The
                ' degrees of freedom set just below are observations minus unknowns plus the one
                ' constraint: 10 observations and 6 unknowns give 5.
                For i = 0 To data.resunk - 1
                    s1(i) = data.respross(i) + phi(i)
                Next
                '------------------------------------------------------------------
                'Βαθμοί Ελευθερίας Ν=0

                data.resf = data.respar - data.resunk + 1

                '------------------------------------------------------------------
                'Υπολογισμός Αποκλίσεων Συστήματος Συνθηκών d~ Όγκου Ν.Α. Ν. *Ε. Ν=0
                Dim aphi(data.respar - 1) As Double
                ' aphi = A·phi. Each residual below is then resb minus that product, so its sign
                ' is observed minus computed.
                For i = 0 To data.respar - 1
                    For j = 0 To data.resunk - 1
                        aphi(i) = aphi(i) + data.resa(i, j) * phi(j)
                    Next
                Next

                Dim d(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    d(i) = data.resb(i) - aphi(i)
                Next

                Dim D1(data.respar - 1) As Double
                ' Only the diagonal of resp is used, so any off-diagonal weights are ignored.
                ' nparisq accumulates d^T·P·d.
                For i = 0 To data.respar - 1
                    D1(i) = d(i) * data.resp(i, i)
                Next
                Dim nparisq As Double
                For i = 0 To data.respar - 1
                    nparisq = nparisq + D1(i) * d(i)
                Next
                '-----------------------------------------------------------------
                'Υπολογισμός Συντελεστή Απόλυτης Διακύμανσης s0^2<--SKAPA22 Όγκου Ν.Α. Ν. *Ε. Ν=0
                Dim skap22 As Double
                ' Variance factor = weighted residual sum over degrees of freedom. For example,
                ' 0.0025/5 = 0.0005. With resf = 0, floating-point division yields Infinity or NaN
                ' instead of raising an error.
                skap22 = nparisq / (data.resf)
                data.resskap22 = skap22
                '-----------------------------------------------------------------Έλεγχος (ΧΙ-ΤΕΤΡΑΓΩΝΟ) από παρακάτω
                '-----------------------------------------------------------------
                'Υπολογισμός Απόλυτων Ομαλοποιημένων Παραμέτρων xa-> Όγκου Ν.Α. Ν. *Ε. Ν=0
                'Υπολογισμός Μήτρας Συμμεταβλητότητας Ομαλοποιημένων Παραμέτρων CX Όγκου Ν.Α. Ν. *Ε. Ν=0
                Dim Cx(data.resunk - 1, data.resunk - 1) As Double
                ' Cx scales the cofactor matrix by the variance factor, and Cxd holds the square
                ' roots of its diagonal, which are the point standard deviations.
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        Cx(i, j) = skap22 * C(i, j)
                    Next
                Next
                Dim Cxd(data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    Cxd(i) = Math.Sqrt(Cx(i, i))
                Next
                '-----------------------------------------------------------------
                'CxFULL
                data.CxFull = New Double(data.resunk - 1, data.resunk - 1) {}
                ' After this assignment CxFull refers to the Cx array itself, and the array
                ' allocated just above is replaced.
                data.CxFull = Cx
                data.rescxdgv = Cxd

                '----------------------------------------------------------------

                '----------------------------------------------------------------
                'ΠΑΡΑΤΗΡΗΣΕΙΣ ΓΙΑ ΛΗΦΘΕΝΤΑ ΔΕΔΟΜΕΙΝΑ
                Dim CxV As New Matrix(data.resunk - 1, data.resunk - 1), CxV2 As New Matrix(data.resunk - 1, data.resunk - 1)
                Dim CT_CXT As New Matrix(data.resunk - 1, data.resunk - 1)
                ' C is copied into a Matrix so that the library's matrix multiplication operator
                ' can be applied.
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        CT_CXT.Element(i, j) = C(i, j)
                    Next
                Next

                Dim wn As New Matrix(data.resunk - 1, data.resunk - 1)
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        wn.Element(i, j) = data.resN(i, j)
                    Next
                Next
                ' CxV = s0²·C·N·C uses the unaugmented resN, so it is the part of the covariance
                ' carried by the observations. CxV2 below repeats the product with only the
                ' constraint weight. When that weight went into Q exactly once, the two add up to
                ' Cx, because C·(N+W)·C = C.
                CxV = CT_CXT * wn * CT_CXT
                CxV = skap22 * CxV

                Dim weights As New Matrix(data.resunk - 1, data.resunk - 1)
                ' The weight uses resw as it stands after the type-1 reset above, so a fixed point
                ' contributes 1e12 here as it did in Q.
                weights.Element(pospoint, pospoint) = 1 / ((data.resw(pospoint)) ^ 2)

                CxV2 = CT_CXT * weights * CT_CXT
                CxV2 = skap22 * CxV2
                Dim CxVd(data.resunk - 1) As Double
                Dim Qyyd(data.resunk - 1) As Double


                ' Diagonals are clamped at zero before Sqrt, so a tiny negative value from
                ' rounding gives 0 instead of NaN. The results are rounded to 4 decimals for
                ' display.
                For i = 0 To data.resunk - 1
                    CxV.Element(i, i) = Math.Max(CxV.Element(i, i), 0)
                    CxV2.Element(i, i) = Math.Max(CxV2.Element(i, i), 0)
                    CxVd(i) = Math.Round(Math.Sqrt(CxV.Element(i, i)), 4)
                    Qyyd(i) = Math.Round(Math.Sqrt(CxV2.Element(i, i)), 4)
                Next
                '------------------------------------------------------------------
                '------------------------------------------------------------------
                'Στατιστικοί Έλεγχοι Όγκου Ν.Α. Ν. *Ε. Ν=0 (ΧΙ-ΤΕΤΟΡΑΓΩΝΟ ΚΑΙ t)
                'Υπολογισμός κριτηρίων ελέγχων υπερείδουσας και πλεονάζουσας ομάδος (i.E. όπου P.A.R i & ii) από τον πίνακα data.respamm1 (Όγκου)
                Dim i21(data.respar - 1) As Double
                Dim i31(data.respar - 1) As Double
                Dim j1(data.respar - 1) As Double
                Dim j2(data.respar - 1) As Double
                Dim jpinakas(data.respar - 1) As Double
                Dim vik2(data.respar - 1) As Double
                ' Maps the two end points of each observation (ress1, ress2) to unknown indices. A
                ' name that is not found leaves index 0 and variance 0 for that end.
                For i = 0 To data.respar - 1
                    For j = 0 To data.resunk - 1
                        If data.ress1(i) = data.respoints(j) Then
                            i21(i) = Cx(j, j)
                            j1(i) = j
                        End If
                        If data.ress2(i) = data.respoints(j) Then
                            i31(i) = Cx(j, j)
                            j2(i) = j
                        End If
                    Next
                Next
                ' Standard deviation of the adjusted height difference, from var(x2−x1) = var1 +
                ' var2 − 2·cov. For example, 0.0004 + 0.0009 − 2·0.0002 = 0.0009 gives 0.03.
                For i = 0 To data.respar - 1
                    jpinakas(i) = Cx(j1(i), j2(i))
                    vik2(i) = Math.Sqrt(i21(i) + i31(i) - 2 * jpinakas(i))
                Next
                Dim s_bs(data.respar - 1) As Double
                ' Residual standard deviation: the observation variance s0²/p minus the variance
                ' of the adjusted difference, clamped at zero. With s0² = 1, p = 4 and vik2 = 0.3,
                ' this is Sqrt(0.25 − 0.09) = 0.4.
                For i = 0 To data.respar - 1
                    s_bs(i) = Math.Max(((skap22 * 1 / data.resp(i, i)) - (vik2(i) ^ 2)), 0)
                    s_bs(i) = Math.Sqrt(s_bs(i))
                Next
                Dim s_kl(data.respar - 1) As Double
                ' s_kl is the residual cofactor 1/p − vik2²/s0², and head multiplies it by p to
                ' give the redundancy number 1 − p·vik2²/s0². The same numbers give 0.16·4 = 0.64.
                ' No clamp is applied here, so rounding can push a value outside 0 to 1.
                For i = 0 To data.respar - 1
                    s_kl(i) = (1 / data.resp(i, i)) - ((vik2(i) ^ 2) / skap22)
                Next
                'κεφαλίδα σύγκρισης
                Dim head(data.respar - 1) As Object
                For i = 0 To data.respar - 1
                    head(i) = s_kl(i) * data.resp(i, i)
                Next

                Dim ERR(data.respar - 1) As Double
                Dim S_b1(data.respar - 1) As Double
                Dim s_bugo(data.respar - 1) As Double
                Dim REDUD(data.respar - 1) As Double
                ' These arrays only repackage the residuals, residual sigmas, adjusted-difference
                ' sigmas and redundancy numbers for the output fields.
                For i = 0 To data.respar - 1
                    ERR(i) = d(i)
                    S_b1(i) = Math.Max(s_bs(i), 0)
                    s_bugo(i) = vik2(i)
                    REDUD(i) = head(i)
                Next

                '---GROUPS---
                '---1---
                Dim grup1 As Double
                Dim grupd1 As Double
                Dim sol1 As Double

                ' Observations are laid out as respar1 entries, then respartri, then respargps,
                ' and the three counts must fit within respar. Each group factor is the sum of
                ' p·d² over the sum of redundancy numbers. For example, d = 0.01 and −0.02 with p
                ' = 100 each give 0.05/(0.5+0.5) = 0.05. An empty group leaves its resso field
                ' unchanged.
                If data.respar1 > 0 Then
                    For i = 0 To data.respar1 - 1
                        grup1 = D1(i) * d(i) + grup1
                        grupd1 = REDUD(i) + grupd1
                    Next
                    sol1 = grup1 / grupd1

                    data.resso1 = sol1
                End If

                '---2---
                Dim grup2 As Double
                Dim grupd2 As Double
                Dim sol2 As Double

                ' The second group starts right after the first, at offset respar1.
                If data.respartri > 0 Then
                    For i = 0 To data.respartri - 1
                        grup2 = D1(i + data.respar1) * d(i + data.respar1) + grup2
                        grupd2 = REDUD(i + data.respar1) + grupd2
                    Next
                    sol2 = grup2 / grupd2

                    data.resso2 = sol2
                End If

                '---3---
                Dim grup3 As Double
                Dim grupd3 As Double
                Dim sol3 As Double

                ' The third group starts at offset respar1 + respartri.
                If data.respargps > 0 Then
                    For i = 0 To data.respargps - 1
                        grup3 = D1(i + data.respar1 + data.respartri) * d(i + data.respar1 + data.respartri) + grup3
                        grupd3 = REDUD(i + data.respar1 + data.respartri) + grupd3
                    Next
                    sol3 = grup3 / grupd3

                    data.resso3 = sol3
                End If

                ' Mode 1 has no separate constraint group, so the overall factor stands for group
                ' 1 and group 2 is reported as 0.
                data.resgrp1 = data.resskap22
                data.resgrp2 = 0

                ' resCxobs receives the observation-driven point sigmas, and resCxc receives the
                ' constraint-driven ones.
                data.resCxobs = CxVd
                data.resCxc = Qyyd
                data.resRedud = REDUD
                data.resxa = s1
                data.resvkapl = ERR
                data.rescvl = S_b1
                data.rescyl = s_bugo
                '...............................................................................
                'TELOS EPANALIPTIKOO YPOLOGISMOU
                '...............................................................................


                '
            ElseIf data.residentdesm = 2 Then
                ' Mode 2 constrains every point named in resple. pos has resunk slots, so resple
                ' cannot hold more names than there are unknowns, and an unmatched name maps to
                ' index 0.
                Dim pos(data.resunk - 1) As Double
                Dim Q(data.resunk - 1, data.resunk - 1) As Double
                For i = 0 To data.resple.Length - 1
                    For j = 0 To data.resunk - 1
                        If data.resple(i) = data.respoints(j) Then
                            pos(i) = j
                        End If
                    Next
                Next

                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        Q(i, j) = data.resN(i, j)
                    Next
                Next

                '--------------------------------------------------------------------------------------------------
                Dim weights As New Matrix(data.resunk - 1, data.resunk - 1)
                ' For each unknown, every listed point sitting at that index adds its weight. Type
                ' 1 resets resw to 1e-6 (a weight of 1e12), and type 2 keeps its own sigma.
                ' weights records the same diagonals, so that C·W·C below isolates the constraint
                ' share. A name repeated in resple adds to Q twice, but weights still holds a
                ' single value.
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resple.Length - 1
                        If data.resdesmtype(i) = 1 And pos(j) = i Then
                            data.resw(pos(j)) = Math.Pow(10, -6)
                            Q(pos(j), pos(j)) = Q(pos(j), pos(j)) + 1 / (data.resw(pos(j)) ^ 2)
                            weights.Element(pos(j), pos(j)) = 1 / ((data.resw(pos(j))) ^ 2)
                        ElseIf data.resdesmtype(i) = 2 And pos(j) = i Then
                            Q(pos(j), pos(j)) = Q(pos(j), pos(j)) + 1 / (data.resw(pos(j)) ^ 2)
                            weights.Element(pos(j), pos(j)) = 1 / ((data.resw(pos(j))) ^ 2)
                        End If
                    Next
                Next
                '--------------------------------------------------------------------------------------------------
                Dim L(data.resunk - 1, data.resunk - 1) As Double
                Dim S As Double
                '--------------------------------------------------------------------------------------------------
                'ΔΙΑΣΠΑΣΗ vash
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        S = Q(i, j)
                        For k = 0 To i - 1
                            S = S - L(i, k) * L(j, k)
                        Next
                        If i = j Then
                            L(i, i) = Math.Sqrt(S)
                        ElseIf i < j Then
                            L(j, i) = S / L(i, i)
                        End If
                    Next
                Next
                '------------------------------------------------------
                '------------------------------------------------------
                'ΔΙΑΣΠΑΣΗ jacobi
                Dim G(data.resunk - 1, data.resunk - 1) As Double
                ' Diagonal reciprocals come first, as in mode 1, because the inversion loop below
                ' reads them.
                For i = 0 To data.resunk - 1
                    L(i, i) = 1 / L(i, i)
                Next
                For i = 0 To data.resunk - 2
                    For j = i + 1 To data.resunk - 1
                        For k = i To j - 1
                            G(j, i) = G(j, i) + L(j, k) * L(k, i)
                        Next
                        L(j, i) = G(j, i) * (-L(j, j))
                    Next
                Next
                Dim C(data.resunk - 1, data.resunk - 1) As Double
                '--------------------------------------------------------------------------------------------------
                'Μήτρα Συμμεταβλητότητας Παραμέτρων Όγκου C (Full)
                For i = 0 To data.resunk - 1
                    For j = 0 To i
                        For k = i To data.resunk - 1
                            C(i, j) = C(i, j) + L(k, i) * L(k, j)
                            C(j, i) = C(i, j)
                        Next
                    Next
                Next
                '-----------------------------------------------------------------------------------------------
                'Υπολογισμός Δεσμευμένων Παραματέρων Φ όπου Ν.Α. Ν. *Ε. Ν=0
                Dim phi(data.resunk - 1) As Double
                ' Corrections, and then adjusted values, follow the same route as in mode 1.
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        phi(i) = phi(i) + C(i, j) * data.resu(j)
                    Next
                Next
                '------------------------------------------------------------------
                'Υπολογισμός Μεγεθών Ομαλοποίησης s~ Όγκου Ν.Α. Ν. *Ε. Ν=0
                Dim s1(data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    s1(i) = data.respross(i) + phi(i)
                Next
                '------------------------------------------------------------------
                'Βαθμοί Ελευθερίας Ν=0

                data.resf = data.respar - data.resunk + data.resple.Length

                '------------------------------------------------------------------
                'Υπολογισμός Αποκλίσεων Συστήματος Συνθηκών d~ Όγκου Ν.Α. Ν. *Ε. Ν=0
                Dim aphi(data.respar - 1) As Double
                ' The degrees of freedom set just above add one per constrained point: 12
                ' observations, 8 unknowns and 3 constrained points give 7.
                For i = 0 To data.respar - 1
                    For j = 0 To data.resunk - 1
                        aphi(i) = aphi(i) + data.resa(i, j) * phi(j)
                    Next
                Next

                Dim d(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    d(i) = data.resb(i) - aphi(i)
                Next

                Dim D1(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    D1(i) = d(i) * data.resp(i, i)
                Next
                Dim nparisq As Double
                For i = 0 To data.respar - 1
                    nparisq = nparisq + D1(i) * d(i)
                Next
                '-----------------------------------------------------------------
                'Υπολογισμός Συντελεστή Απόλυτης Διακύμανσης s0^2<--SKAPA22 Όγκου Ν.Α. Ν. *Ε. Ν=0
                Dim skap22 As Double
                ' Variance factor over the larger degrees of freedom, which here include the
                ' constraints.
                skap22 = nparisq / (data.resf)
                data.resskap22 = skap22
                '-----------------------------------------------------------------Έλεγχος (ΧΙ-ΤΕΤΡΑΓΩΝΟ) από παρακάτω
                '-----------------------------------------------------------------
                'Υπολογισμός Απόλυτων Ομαλοποιημένων Παραμέτρων xa-> Όγκου Ν.Α. Ν. *Ε. Ν=0
                'Υπολογισμός Μήτρας Συμμεταβλητότητας Ομαλοποιημένων Παραμέτρων CX Όγκου Ν.Α. Ν. *Ε. Ν=0
                Dim Cx(data.resunk - 1, data.resunk - 1) As Double
                ' Scaled covariance and point standard deviations, as in mode 1.
                For i = 0 To data.resunk - 1
                    For j = 0 To data.resunk - 1
                        Cx(i, j) = skap22 * C(i, j)
                    Next
                Next
                Dim Cxd(data.resunk - 1) As Double
                For i = 0 To data.resunk - 1
                    Cxd(i) = Math.Sqrt(Cx(i, i))
                Next
                '-----------------------------------------------------------------
                'CxFULL
                data.CxFull = New Double(data.resunk - 1, data.resunk - 1) {}
                ' CxFull again ends up referring to Cx itself.
                data.CxFull = Cx
                data.rescxdgv = Cxd

                '------------------------------------------------------------------
                '------------------------------------------------------------------
                'Στατιστικοί Έλεγχοι Όγκου Ν.Α. Ν. *Ε. Ν=0 (ΧΙ-ΤΕΤΟΡΑΓΩΝΟ ΚΑΙ t)
                'Υπολογισμός κριτηρίων ελέγχων υπερείδουσας και πλεονάζουσας ομάδος (i.E. όπου P.A.R i & ii) από τον πίνακα data.respamm1 (Όγκου)
                Dim i21(data.respar - 1) As Double
                Dim i31(data.respar - 1) As Double
                Dim j1(data.respar - 1) As Double
                Dim j2(data.respar - 1) As Double
                Dim jpinakas(data.respar - 1) As Double
                Dim vik2(data.respar - 1) As Double
                ' End-point lookup per observation. An unmatched name again defaults to index 0
                ' with zero variance.
                For i = 0 To data.respar - 1
                    For j = 0 To data.resunk - 1
                        If data.ress1(i) = data.respoints(j) Then
                            i21(i) = Cx(j, j)
                            j1(i) = j
                        End If
                        If data.ress2(i) = data.respoints(j) Then
                            i31(i) = Cx(j, j)
                            j2(i) = j
                        End If
                    Next
                Next

                ' Adjusted-difference sigma from both variances and their covariance, identical to
                ' mode 1.
                For i = 0 To data.respar - 1
                    jpinakas(i) = Cx(j1(i), j2(i))
                    vik2(i) = Math.Sqrt(i21(i) + i31(i) - 2 * jpinakas(i))
                Next
                Dim s_bs(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    s_bs(i) = Math.Max(((skap22 * 1 / data.resp(i, i)) - (vik2(i) ^ 2)), 0)
                    s_bs(i) = Math.Sqrt(s_bs(i))
                Next

                Dim ERR(data.respar - 1) As Double
                Dim S_b1(data.respar - 1) As Double
                Dim s_bugo(data.respar - 1) As Double
                For i = 0 To data.respar - 1
                    ERR(i) = d(i)
                    S_b1(i) = Math.Max(s_bs(i), 0)
                    s_bugo(i) = vik2(i)
                Next

                Dim REDUD(data.respar - 1) As Double
                Dim s_kl(data.respar - 1) As Double
                ' Redundancy numbers are computed as in mode 1 and are needed before vTPv can be
                ' summed.
                For i = 0 To data.respar - 1
                    s_kl(i) = (1 / data.resp(i, i)) - ((vik2(i) ^ 2) / skap22)
                Next
                'κεφαλίδα σύγκρισης
                Dim head(data.respar - 1) As Object
                For i = 0 To data.respar - 1
                    head(i) = s_kl(i) * data.resp(i, i)
                    REDUD(i) = head(i)
                Next

                ' vTPv sums the observation redundancy numbers, so resf − vTPv is the redundancy
                ' left with the constraints.
                Dim vTPv As Double
                For i = 0 To data.respar - 1
                    vTPv = vTPv + REDUD(i)
                Next

                '---GROUPS---
                '---1---
                Dim grup1 As Double
                Dim grupd1 As Double
                Dim sol1 As Double

                ' Per-group variance factors are computed as in mode 1, with the same offsets and
                ' the same rule that an empty group is left unchanged.
                If data.respar1 > 0 Then
                    For i = 0 To data.respar1 - 1
                        grup1 = D1(i) * d(i) + grup1
                        grupd1 = REDUD(i) + grupd1
                    Next
                    sol1 = grup1 / grupd1

                    data.resso1 = sol1
                End If

                '---2---
                Dim grup2 As Double
                Dim grupd2 As Double
                Dim sol2 As Double

                If data.respartri > 0 Then
                    For i = 0 To data.respartri - 1
                        grup2 = D1(i + data.respar1) * d(i + data.respar1) + grup2
                        grupd2 = REDUD(i + data.respar1) + grupd2
                    Next
                    sol2 = grup2 / grupd2

                    data.resso2 = sol2
                End If

                '---3---
                Dim grup3 As Double
                Dim grupd3 As Double
                Dim sol3 As Double

                If data.respargps > 0 Then
                    For i = 0 To data.respargps - 1
                        grup3 = D1(i + data.respar1 + data.respartri) * d(i + data.respar1 + data.respartri) + grup3
                        grupd3 = REDUD(i + data.respar1 + data.respartri) + grupd3
                    Next
                    sol3 = grup3 / grupd3

                    data.resso3 = sol3
                End If

                '----------------------------------------------------------------
                'ΠΑΡΑΤΗΡΗΣΕΙΣ ΓΙΑ ΛΗΦΘΕΝΤΑ ΔΕΔΟΜΕΙΝΑ
                'CxV-->Συμμεταβλητότητα Σφαλμάτων Παραμέτρων Όγκου
                'Qobs-->Συμμεταβλητότητα Παρατηρήσεων Όγκου
                Dim CxV As New Matrix(data.resunk - 1, data.resunk - 1)
                Dim Qobs As New Matrix(data.resunk - 1, data.resunk - 1)
                Dim CT_CXT As New Matrix(data.resunk - 1, data.resunk - 1)
                Dim wn As New Matrix(data.resunk - 1, data.resunk - 1)
                'Redundacies of residuals method 2
                If data.resf - vTPv = 0 Then
                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            CT_CXT.Element(i, j) = C(i, j)
                        Next
                    Next
                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            wn.Element(i, j) = data.resN(i, j)
                        Next
                    Next
                    ' CxV is the observation share and Qobs the constraint share. When no point
                    ' was weighted twice, they sum to Cx, as in mode 1.
                    CxV = CT_CXT * wn * CT_CXT
                    CxV = skap22 * CxV

                    Qobs = CT_CXT * weights * CT_CXT
                    Qobs = skap22 * Qobs

                    Dim Qzz(data.resunk - 1) As Double
                    Dim Cxyy(data.resunk - 1) As Double
                    For i = 0 To data.resunk - 1
                        CxV.Element(i, i) = Math.Max(CxV.Element(i, i), 0)
                        Qobs.Element(i, i) = Math.Max(Qobs.Element(i, i), 0)
                        Qzz(i) = Math.Round(Math.Sqrt(CxV.Element(i, i)), 4)
                        Cxyy(i) = Math.Round(Math.Sqrt(Qobs.Element(i, i)), 4)
                    Next


                    data.resCxobs = Qzz
                    data.resCxc = Cxyy
                Else
                    ' grup22 divides the weighted residual sum by the observation redundancy
                    ' alone, not by resf.
                    Dim grup22 As Double = nparisq / vTPv
                    Dim cyy As Double
                    Dim grups As Object

                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            CT_CXT.Element(i, j) = C(i, j)
                        Next
                    Next
                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            wn.Element(i, j) = data.resN(i, j)
                        Next
                    Next
                    CxV = CT_CXT * wn * CT_CXT
                    CxV = skap22 * CxV

                    ' cyy sums the squared shift of each type-2 point from its approximate value,
                    ' weighted by 1/resw². For example, a 0.004 shift with resw 0.002 gives
                    ' 0.000016·250000 = 4. A sigma of 0.001 or less is skipped, which excludes the
                    ' 1e-6 set for type 1.
                    For i = 0 To data.resunk - 1
                        If data.resdesmtype(i) = 2 And data.resw(i) > 0.001 Then
                            cyy = cyy + (data.respross(i) - s1(i)) * (1 / (data.resw(i) ^ 2)) * (data.respross(i) - s1(i))
                        End If
                    Next

                    ' The constraint-group factor divides cyy by the redundancy left to the
                    ' constraints. grups is an Object holding the boxed Double passed on to
                    ' resgrp2.
                    grups = cyy / (data.resf - vTPv)

                    Qobs = CT_CXT * weights * CT_CXT
                    Qobs = skap22 * Qobs

                    Dim Qzz(data.resunk - 1) As Double
                    Dim Qzzkin(data.resunk - 1) As Double

                    For i = 0 To data.resunk - 1
                        CxV.Element(i, i) = Math.Max(CxV.Element(i, i), 0)
                        Qobs.Element(i, i) = Math.Max(Qobs.Element(i, i), 0)
                        Qzz(i) = Math.Round(Math.Sqrt(CxV.Element(i, i)), 4)
                        Qzzkin(i) = Math.Round(Math.Sqrt(Qobs.Element(i, i)), 4)
                    Next

                    ' In this branch both the observation-only factor and the constraint factor
                    ' are reported through resgrp1 and resgrp2.
                    data.resCxobs = Qzz
                    data.resCxc = Qzzkin
                    data.resgrp1 = grup22
                    data.resgrp2 = grups
                End If


                ' These outputs are shared by both branches and are written once after the If.
                data.resRedud = REDUD
                data.resxa = s1
                data.resvkapl = ERR
                data.rescvl = S_b1
                data.rescyl = s_bugo

                '<----ΤΕΛΟΣ ΑΠΛΟΥ ΧΩΡΙΣ ΚΟΜΜΑΤΩΜΕΝΕΣ ΤΥΠΟΥ------------>

            End If

            ' Reached after either mode completes, but not after the early Exit Sub for an empty
            ' reference name.
            AdjustLastpHase()
        End If
    End Sub


#End Region

End Class
