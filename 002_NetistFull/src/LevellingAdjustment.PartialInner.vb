' Runs a least-squares adjustment in which a chosen subset of points is held by heavily weighted
' constraint pseudo-observations added to the normal matrix data.resN. AdjustPhaseMerikes is the
' entry point. It shows the PartialInner dialog, then acts only when residentdesm is 4 and
' resmereswt is set. When scale is True it delegates to AdjustPhaseMerikesPleonazouses, which uses
' two constraint rows. Otherwise it applies one constraint inline. Both paths share the same
' sequence: Cholesky inversion, corrections, residuals, variance factor, covariances,
' per-observation precisions, redundancy numbers and three group variance components. Each path
' writes its results into the shared data object and then calls AdjustLastpHase.
Imports System.Math
Imports MatLibO

Partial Public Class LevellingAdjustment


    ''' <summary>
    ''' Merikes se sxeseis - eksisoseis megistou varous (diastasia=1)
    ''' </summary>
    Private Sub AdjustPhaseMerikesPleonazouses()
        'Convert weight                      w=qpq
        'convert matrix contains k.         [pk|Q]
        ' qK            0            qH        | 0
        'H'q            0            0         | b
        ' 0             0           -p         | a(T)

        Dim N(data.resunk - 1, data.resunk - 1) As Double
        ' Xa receives a copy of data.resN so the constraint term can be added with the library's
        ' Matrix operators instead of loops.
        Dim Xa As New Matrix(data.resunk - 1, data.resunk - 1)
        Dim k As Integer

        'Create normal matrix lamda[a]=U
        For a = 0 To data.resunk - 1
            For b = 0 To data.resunk - 1
                Xa.Element(a, b) = data.resN(a, b)
            Next
        Next

        'Create the constrains matrix which includes merikes sxeseoses

        Dim ite(data.resunk - 1) As Integer

        ' For each listed point in resmereswt, ite records the index of the unknown whose
        ' respoints entry equals it. A point with no match leaves its slot at the default 0.
        ' Because ite has resunk slots, resmereswt must not be longer than resunk.
        For i = 0 To data.resmereswt.Length - 1
            For j = 0 To data.resunk - 1
                If data.resmereswt(i) = data.respoints(j) Then
                    ite(i) = j
                End If
            Next
        Next


        ' h is filled through rows 0 and 1. Row 0 puts 1 at each constrained unknown, and row 1
        ' puts that unknown's approximate value respross(a); other columns stay 0. With a zero
        ' right-hand side, the two rows ask that the plain sum and the respross-weighted sum of
        ' the listed corrections both be zero.
        Dim h As New Matrix(1, data.resunk - 1) 'constrains coeff
        For a = 0 To data.resunk - 1
            For ii = 0 To data.resmereswt.Length - 1
                If a = ite(ii) Then
                    h.Element(0, a) = 1
                    h.Element(1, a) = data.respross(a)
                    Exit For
                End If
            Next
        Next

        Dim P As New Matrix(1, data.resunk - 1)
        ' The product h·1e-12·hᵀ is passed through the library's CholeskyDecomposition (tolerance
        ' 1e-15) and Inverse to give the constraint weight P, of order 1e12. That matches the
        ' penalty size in AdjustPhaseMerikes. The product is singular when the two rows of h are
        ' proportional, for example when all listed points share one respross value.
        P = h * 0.000000000001 * h.Transpose 'must be weigh^-1
        P = P.CholeskyDecomposition(0.000000000000001).Inverse

        Dim s As New Matrix(data.resunk - 1, data.resunk - 1)

        ' Only the normal matrix gets hᵀ·P·h; resu is left untouched, so the pseudo-observations
        ' have observed value zero.
        s = Xa + h.Transpose * P * h

        ' The result is copied into a plain array because the factorisation below works on arrays,
        ' not Matrix objects.
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                N(i, j) = s.Element(i, j)
            Next
        Next

        'Ananogixmenos polaplasiasmos toy michanografikou pinaka lng=vxob
        '         dimensions nam = nep
        'Oi parakato syntelestes einai aytoi poy y pologizei o proigoymenos ananogixmenos polaplasiasmos
    
        Dim epi As Double
        Dim L(data.resunk - 1, data.resunk - 1) As Double

        ' Cholesky factorisation N = L·Lᵀ, column by column. For each i, the j = i pass sets the
        ' diagonal before the j > i passes divide by it, and j < i is skipped. A non-positive
        ' pivot makes Sqrt return NaN, which spreads everywhere below, so N must be positive
        ' definite. Example: N = [[4,2],[2,5]] gives L(0,0)=2, L(1,0)=1, L(1,1)=Sqrt(5−1)=2.
        For i = 0 To data.resunk - 1
            For j = 0 To data.resunk - 1
                epi = N(i, j)
                For k = 0 To i - 1
                    epi = epi - L(i, k) * L(j, k)
                Next
                If i = j Then
                    L(i, i) = Sqrt(epi)
                ElseIf i < j Then
                    L(j, i) = epi / L(i, i)
                End If
            Next
        Next

        Dim LI(data.resunk - 1, data.resunk - 1) As Double

        For i = 0 To data.resunk - 1
            ' L is inverted in place. Diagonals first become reciprocals; then each column i is
            ' solved downward with Linv(j,i) = −Linv(j,j)·Σ_{k=i..j−1} L(j,k)·Linv(k,i). The order
            ' matters: rows above j in column i are already inverted, while columns k > i still
            ' hold the original factor. Example: [[2,0],[1,2]] becomes [[0.5,0],[−0.25,0.5]].
            L(i, i) = 1 / L(i, i)
        Next
        For i = 0 To data.resunk - 2
            For j = i + 1 To data.resunk - 1
                For k = i To j - 1
                    LI(j, i) += L(j, k) * L(k, i)
                Next
                L(j, i) = LI(j, i) * -L(j, j)
            Next
        Next

        Dim IL(data.resunk - 1, data.resunk - 1), ILt(data.resunk - 1, data.resunk - 1) As Double

        ' IL = Linvᵀ·Linv = N⁻¹, the cofactor matrix of the unknowns. k starts at j because Linv
        ' is lower triangular, and each entry is mirrored so IL stays symmetric. Example:
        ' IL(0,0)=0.25+0.0625=0.3125, IL(1,0)=−0.125, IL(1,1)=0.25, which is the inverse of
        ' [[4,2],[2,5]].
        For j = 0 To data.resunk - 1
            For i = 0 To j
                For k = j To data.resunk - 1
                    IL(j, i) += L(k, j) * L(k, i)
                    IL(i, j) = IL(j, i)
                Next
            Next
        Next


        Dim velos(data.resunk - 1) As Double

        ' velos = N⁻¹·resu, the corrections to the approximate values.
        For i = 0 To data.resunk - 1
            For jj = 0 To data.resunk - 1
                velos(i) = velos(i) + IL(i, jj) * data.resu(jj)
            Next
        Next


        ' Adjusted values are the approximate values respross plus the corrections; they are
        ' stored in resxa here and again at the end.
        Dim lng(data.resunk - 1) As Double
        For m = 0 To data.resunk - 1
            lng(m) = data.respross(m) + velos(m)
        Next
        data.resxa = lng
        ' Degrees of freedom are observations minus unknowns plus 2, one per constraint row of h.
        ' For example, 20 observations and 12 unknowns give 10.
        data.resf = data.respar - data.resunk + 2

        'Calculate vres = [Axa-vxob]
        Dim vres(data.respar - 1) As Double

        'Calculate the OBS. VELOCITIES RESIDUALS
        Dim reda(data.respar - 1) As Double
        ' Residuals are v = resb − resa·velos, the reduced observations minus their values
        ' computed from the corrections.
        For q = 0 To data.respar - 1
            For r = 0 To data.resunk - 1
                reda(q) = reda(q) + data.resa(q, r) * velos(r)
            Next
        Next
        For t = 0 To data.respar - 1
            vres(t) = data.resb(t) - reda(t)
        Next
        Dim wab(data.respar - 1) As Double

        ' Only the diagonal of resp is read, so observations are weighted as uncorrelated; wab
        ' holds p·v.
        For t = 0 To data.respar - 1
            wab(t) = vres(t) * data.resp(t, t)
        Next

        Dim va As Double
        For t = 0 To data.respar - 1
            va = va + wab(t) * vres(t)
        Next

        ' vaf = vᵀPv / resf is the a posteriori variance factor. If resf is 0, Double division
        ' yields Infinity or NaN rather than raising an error.
        Dim vaf As Double
        vaf = va / data.resf

        'PAR. THES plaisiou
        Dim TE(data.resunk - 1, data.resunk - 1) As Double
        ' Scaling the cofactors by vaf gives the covariance matrix of the unknowns. CxFull is set
        ' to reference this same array.
        For t = 0 To data.resunk - 1
            For tt = 0 To data.resunk - 1
                TE(t, tt) = vaf * IL(t, tt)
            Next
        Next

        '' ultimately we need only Txx main diagonal
        data.CxFull = New Double(data.resunk - 1, data.resunk - 1) {}
        data.CxFull = TE


        'main diagonal (needs for errorellipses)
        Dim Txx(data.resunk - 1) As Double
        ' Square roots of the covariance diagonal are the standard deviations of the unknowns.
        For i = 0 To data.resunk - 1
            Txx(i) = Sqrt(TE(i, i))
        Next
        data.rescxdgv = Txx

        'Compute elements of covariance matrix '
        Dim Taa1(data.respar - 1), Taa2(data.respar - 1) As Double
        Dim stoixeio1(data.respar - 1), stoixeio2(data.respar - 1) As Integer

        ' For each observation, finds the unknown indexes of its two endpoints ress1 and ress2. An
        ' endpoint not in respoints leaves index 0 and variance 0.
        For i = 0 To data.respar - 1
            For j = 0 To data.resunk - 1
                If data.ress1(i) = data.respoints(j) Then
                    Taa1(i) = TE(j, j)
                    stoixeio1(i) = j
                End If
                If data.ress2(i) = data.respoints(j) Then
                    Taa2(i) = TE(j, j)
                    stoixeio2(i) = j
                End If
            Next
        Next

        Dim Taa1a2(data.respar - 1), s_apo(data.respar - 1) As Double
        ' var(x2 − x1) = var1 + var2 − 2·cov gives the variance of the adjusted difference; it is
        ' clamped at 0 so rounding cannot send a negative value into Sqrt. Example: 4e-6 + 5e-6 −
        ' 2·2e-6 = 5e-6.
        For i = 0 To data.respar - 1
            Taa1a2(i) = TE(stoixeio1(i), stoixeio2(i))
            s_apo(i) = Taa1(i) + Taa2(i) - 2.0 * Taa1a2(i)
            If s_apo(i) < 0 Then
                s_apo(i) = 0
            End If
            s_apo(i) = Sqrt(s_apo(i))
        Next

        Dim siggm(data.respar - 1) As Double
        Dim gmax As Double
        ' Residual standard deviation is Sqrt(vaf/p − s_apo²), clamped at zero. With vaf = 1e-6, p
        ' = 0.5 and s_apo² = 5e-7, the value is Sqrt(1.5e-6).
        For i = 0 To data.respar - 1
            gmax = vaf * 1.0 / (data.resp(i, i)) - Pow(s_apo(i), 2)
            If gmax <= 0 Then
                gmax = 0.0
            End If
            gmax = Sqrt(gmax)
            siggm(i) = gmax
        Next

        'Save the standard  ??????????? errors for the initial observations
        'Save the standard  ???????????? obs. for the initial velocities
        'Save the standard deviations of reducted obs and corrected velocity cxa    
        Dim vkapl(data.respar - 1) As Double
        Dim cvl(data.respar - 1) As Double
        Dim cyl(data.respar - 1) As Double
        For i = 0 To data.respar - 1
            vkapl(i) = vres(i)
            cvl(i) = Max(siggm(i), 0.0)
            cyl(i) = s_apo(i)
        Next

        Dim ob(data.respar - 1), Cxc(data.resunk - 1), Cxa(data.resunk - 1) As Double

        ' resskap22 is assigned inside the loop, so it is left unchanged when resunk is 0.
        For i = 0 To data.resunk - 1
            Cxa(i) = data.rescxdgv(i)
            Cxc(i) = 0
            data.resskap22 = vaf
        Next

        Dim Tll(data.respar - 1) As Double
        ' Tll is the residual cofactor 1/p − s_apo²/vaf. Multiplying by p gives the redundancy
        ' number 1 − p·s_apo²/vaf; for example, p = 1 and s_apo²/vaf = 0.3 give 0.7. Qvv is an
        ' Object array, and its values convert back to Double when copied into ob.
        For i = 0 To data.respar - 1
            Tll(i) = 1 / (data.resp(i, i)) - (Pow(s_apo(i), 2) / vaf)
        Next

        Dim Qvv = New Object(data.respar - 1) {}
        For i = 0 To data.respar - 1
            Qvv(i) = Tll(i) * data.resp(i, i)
        Next

        For i = 0 To data.respar - 1
            ob(i) = Qvv(i)
        Next

        Dim y1, y2 As Double
        Dim vas As Double

        '' compute vas
        vas = 0
        y1 = 0
        y2 = 0

        'ΠΡΩΤΟΣΤΟΧΟΣ ΓΙΑ y1
        If (data.respar1 > 0) Then
            vas = 0
            y1 = 0
            For i = 0 To data.respar1 - 1
                vas = wab(i) * vres(i) + vas
                y1 = ob(i) + y1
            Next
            y1 = vas / y1
            data.resso1 = y1
        End If
        'ΔΕΥΤΕΡΟΣΤΟΧΟΣ ΓΙΑ y2
        If (data.respartri > 0) Then
            vas = 0
            y2 = 0
            For i = 0 To data.respartri - 1
                vas = vas + wab(i + data.respar1) * vres(i + data.respar1)
                y2 = y2 + ob(i + data.respar1)
            Next
            y2 = vas / y2
            data.resso2 = y2
        End If
        'ΤΡΙΤΟΣΤΟΧΟΣ ΓΙΑ y3
        Dim y3, vas1 As Double
        vas1 = 0
        y3 = 0
        ' The third group starts at offset respar1 + respartri and uses its own accumulators vas1
        ' and y3.
        If data.respargps > 0 Then
            For i = 0 To data.respargps - 1
                vas1 = vas1 + wab(i + data.respar1 + data.respartri) * vres(i + data.respar1 + data.respartri)
                y3 = y3 + ob(i + data.respar1 + data.respartri)
            Next
            y3 = vas1 / y3
            data.resso3 = y3
        End If

        ' Results are published to data; resgrp2 and every Cxc entry are written as zero.
        data.resgrp1 = data.resskap22
        data.resgrp2 = 0
        data.resCxobs = Cxa
        data.resCxc = Cxc
        data.resRedud = ob
        data.resxa = lng
        data.resvkapl = vkapl
        data.rescvl = cvl
        data.rescyl = cyl
        ' AdjustLastpHase is called only after every result field of this run has been assigned.
        AdjustLastpHase()

    End Sub

    ''' <summary>
    ''' Merikes se sxeseis - oxi pleonazouses
    ''' </summary>
    Private Sub AdjustPhaseMerikes()

        ' reselax and resple are cleared before the dialog, whichever branch follows.
        data.reselax = Nothing
        data.resple = Nothing
        ' stp is stopped while the modal PartialInner dialog is open and started again after it is
        ' disposed. The dialog receives this instance, and residentdesm, resmereswt and scale are
        ' read only after it closes.
        stp.Stop()

        Dim gfl As New PartialInner(Me)
        gfl.StartPosition = FormStartPosition.CenterParent
        gfl.ShowDialog(_prj)
        gfl.Dispose()
        stp.Start()


        Dim vas, vas1, y1, y2, y3 As Double

        ' Nothing is computed unless residentdesm is 4 and resmereswt is set. scale True hands the
        ' work to the two-constraint routine and returns; otherwise a single constraint is built
        ' inline.
        If data.residentdesm = 4 Then
            If data.resmereswt IsNot Nothing Then
                If data.scale = True Then
                    AdjustPhaseMerikesPleonazouses()
                    Exit Sub
                Else

                    'Mn pleonazousa merikes me vari w
                    'converted matrix contains k.
                    ' qK 	  0 		 qH 		 | 0
                    ' H'q     0 		  0 		 | b
                    Dim N(data.resunk - 1, data.resunk - 1) As Double
                    Dim A(data.resunk - 1, data.resunk - 1) As Double
                    Dim k As Integer

                    'Create normal matrix lamda[a]=U
                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            N(i, j) = data.resN(i, j)
                        Next
                    Next

                    Dim Xa As New Matrix(data.resunk - 1, data.resunk - 1)
                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            Xa.Element(i, j) = N(i, j)
                        Next
                    Next

                    'Create the constrains matrix which includes merikes sxeseoses

                    Dim ite(data.resunk - 1) As Integer

                    ' A becomes c·cᵀ, where c has 1 at each listed unknown: diagonals are set here
                    ' and pairs below. Example: listed unknowns 2 and 5 give A(2,2), A(5,5),
                    ' A(2,5) and A(5,2) all equal to 1.
                    For i = 0 To data.resmereswt.Length - 1
                        For j = 0 To data.resunk - 1
                            If data.resmereswt(i) = data.respoints(j) Then
                                ite(i) = j
                                A(j, j) = 1
                            End If
                        Next
                    Next

                    For a1i = 0 To data.resmereswt.Length - 2
                        For a2i = a1i + 1 To data.resmereswt.Length - 1
                            A(ite(a1i), ite(a2i)) = 1
                            A(ite(a2i), ite(a1i)) = 1
                        Next
                    Next

                    'initial matrix plus constrains
                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            ' Adding m·1e12·A (m = number of listed points) acts as one heavily
                            ' weighted pseudo-observation that the listed corrections sum to zero.
                            ' For example, three points add 3e12 to each of the nine affected
                            ' entries.
                            N(i, j) = N(i, j) + data.resmereswt.Length * 1000000000000.0 * A(i, j)
                        Next
                    Next

                    'initial matrix plus constrains
                    Dim s As New Matrix(data.resunk - 1, data.resunk - 1)

                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            s.Element(i, j) = N(i, j)
                        Next
                    Next



                    'Ananogixmenos polaplasiasmos toy michanografikou pinaka lng=vxob
                    'dimensions nam = nep
                    'Oi parakato syntelestes einai aytoi poy y pologizei o proigoymenos ananogixmenos polaplasiasmos
                    Dim epi As Double
                    Dim L(data.resunk - 1, data.resunk - 1) As Double

                    ' The same column-by-column Cholesky factorisation as in
                    ' AdjustPhaseMerikesPleonazouses; the penalty keeps N positive definite only
                    ' if it removes the datum defect.
                    For i = 0 To data.resunk - 1
                        For j = 0 To data.resunk - 1
                            epi = N(i, j)
                            For k = 0 To i - 1
                                epi = epi - L(i, k) * L(j, k)
                            Next
                            If i = j Then
                                L(i, i) = Sqrt(epi)
                            ElseIf i < j Then
                                L(j, i) = epi / L(i, i)
                            End If
                        Next
                    Next

                    Dim LI(data.resunk - 1, data.resunk - 1) As Double

                    For i = 0 To data.resunk - 1
                        ' The same in-place inversion of L: reciprocal diagonals first, then each
                        ' column solved top to bottom.
                        L(i, i) = 1 / L(i, i)
                    Next
                    For i = 0 To data.resunk - 2
                        For j = i + 1 To data.resunk - 1
                            For k = i To j - 1
                                LI(j, i) += L(j, k) * L(k, i)
                            Next
                            L(j, i) = LI(j, i) * -L(j, j)
                        Next
                    Next

                    Dim IL(data.resunk - 1, data.resunk - 1), ILt(data.resunk - 1, data.resunk - 1) As Double

                    ' IL = Linvᵀ·Linv = N⁻¹, mirrored to keep it symmetric.
                    For j = 0 To data.resunk - 1
                        For i = 0 To j
                            For k = j To data.resunk - 1
                                IL(j, i) += L(k, j) * L(k, i)
                                IL(i, j) = IL(j, i)
                            Next
                        Next
                    Next

                    Dim velos(data.resunk - 1) As Double

                    ' Corrections are N⁻¹·resu; adjusted values follow as respross plus
                    ' corrections.
                    For i = 0 To data.resunk - 1
                        For jj = 0 To data.resunk - 1
                            velos(i) = velos(i) + IL(i, jj) * data.resu(jj)
                        Next
                    Next


                    Dim lng(data.resunk - 1) As Double
                    For m = 0 To data.resunk - 1
                        lng(m) = data.respross(m) + velos(m)
                    Next
                    data.resxa = lng
                    ' Plus 1 for the single constraint, so 20 observations and 12 unknowns give 9
                    ' degrees of freedom.
                    data.resf = data.respar - data.resunk + 1   '+c


                    'Calculate vres = [Axa-vxob]

                    Dim vres(data.respar - 1) As Double
                    'Calculate the OBS. VELOCITIES RESIDUALS
                    Dim reda(data.respar - 1) As Double
                    ' Residuals, weighted residuals and the variance factor follow the same steps
                    ' as in the two-constraint routine.
                    For q = 0 To data.respar - 1
                        For r = 0 To data.resunk - 1
                            reda(q) = reda(q) + data.resa(q, r) * velos(r)
                        Next
                    Next
                    For t = 0 To data.respar - 1
                        vres(t) = data.resb(t) - reda(t)
                    Next
                    Dim wab(data.respar - 1) As Double

                    For t = 0 To data.respar - 1
                        wab(t) = vres(t) * data.resp(t, t)
                    Next

                    Dim va As Double

                    For t = 0 To data.respar - 1
                        va = va + wab(t) * vres(t)
                    Next

                    Dim vaf As Double
                    vaf = va / data.resf

                    'PAR. THES plaisiou
                    Dim TE(data.resunk - 1, data.resunk - 1) As Double
                    ' Covariance of the unknowns is vaf·N⁻¹; CxFull references this same array.
                    For t = 0 To data.resunk - 1
                        For tt = 0 To data.resunk - 1
                            TE(t, tt) = vaf * IL(t, tt)
                        Next
                    Next
                    data.CxFull = New Double(data.resunk - 1, data.resunk - 1) {}
                    data.CxFull = TE


                    'main diagonal (needs for errorellipses)
                    Dim Txx(data.resunk - 1) As Double
                    For i = 0 To data.resunk - 1
                        Txx(i) = Sqrt(TE(i, i))
                    Next
                    data.rescxdgv = Txx

                    'Compute elements of covariance matrix '
                    Dim Taa1(data.respar - 1), Taa2(data.respar - 1) As Double
                    Dim stoixeio1(data.respar - 1), stoixeio2(data.respar - 1) As Integer

                    ' Endpoint indexes for each observation; unmatched endpoints fall back to
                    ' index 0 with variance 0.
                    For i = 0 To data.respar - 1
                        For j = 0 To data.resunk - 1
                            If data.ress1(i) = data.respoints(j) Then
                                Taa1(i) = TE(j, j)
                                stoixeio1(i) = j
                            End If
                            If data.ress2(i) = data.respoints(j) Then
                                Taa2(i) = TE(j, j)
                                stoixeio2(i) = j
                            End If
                        Next
                    Next

                    'Calculate the Variances (St2) and the standard deviation (S) 
                    Dim Taa1a2(data.respar - 1), s_apo(data.respar - 1) As Double
                    ' Standard deviation of each adjusted difference, clamped at zero before Sqrt.
                    For i = 0 To data.respar - 1
                        Taa1a2(i) = TE(stoixeio1(i), stoixeio2(i))
                        s_apo(i) = Taa1(i) + Taa2(i) - 2.0 * Taa1a2(i)
                        If s_apo(i) < 0 Then
                            s_apo(i) = 0
                        End If
                        s_apo(i) = Sqrt(s_apo(i))
                    Next

                    'Calculate the standard  ??????????? errors for the initial observations
                    Dim siggm(data.respar - 1) As Double
                    Dim gmax As Double
                    For i = 0 To data.respar - 1
                        ' Residual standard deviation Sqrt(vaf/p − s_apo²), clamped at zero.
                        gmax = vaf * 1.0 / (data.resp(i, i)) - Pow(s_apo(i), 2)
                        If gmax <= 0 Then
                            gmax = 0.0
                        End If
                        gmax = Sqrt(gmax)
                        siggm(i) = gmax
                    Next

                    'Save the standard  ??????????? errors for the initial observations
                    'Save the standard  ???????????? obs. for the initial velocities
                    'Save the standard deviations of reducted obs and corrected velocity cxa    
                    Dim vkapl(data.respar - 1) As Double
                    Dim cvl(data.respar - 1) As Double
                    Dim cyl(data.respar - 1) As Double
                    For i = 0 To data.respar - 1
                        vkapl(i) = vres(i)
                        cvl(i) = Max(siggm(i), 0.0)
                        cyl(i) = s_apo(i)
                    Next

                    Dim ob(data.respar - 1), Cxc(data.resunk - 1), Cxa(data.resunk - 1) As Double

                    For i = 0 To data.resunk - 1
                        Cxa(i) = data.rescxdgv(i)
                        Cxc(i) = 0
                        data.resskap22 = vaf
                    Next

                    Dim Tll(data.respar - 1) As Double
                    ' Redundancy numbers 1 − p·s_apo²/vaf, one per observation, feed the group
                    ' variance components.
                    For i = 0 To data.respar - 1
                        Tll(i) = 1 / (data.resp(i, i)) - (Pow(s_apo(i), 2) / vaf)
                    Next

                    Dim Qvv = New Object(data.respar - 1) {}
                    For i = 0 To data.respar - 1
                        Qvv(i) = Tll(i) * data.resp(i, i)
                    Next

                    For i = 0 To data.respar - 1
                        ob(i) = Qvv(i)
                    Next


                    '' compute vas
                    vas = 0
                    y1 = 0
                    y2 = 0

                    'ΠΡΩΤΟΣΤΟΧΟΣ ΓΙΑ y1
                    If (data.respar1 > 0) Then
                        vas = 0
                        y1 = 0
                        For i = 0 To data.respar1 - 1
                            vas = wab(i) * vres(i) + vas
                            y1 = ob(i) + y1
                        Next
                        y1 = vas / y1
                        data.resso1 = y1
                    End If
                    'ΔΕΥΤΕΡΟΣΤΟΧΟΣ ΓΙΑ y2
                    If (data.respartri > 0) Then
                        vas = 0
                        y2 = 0
                        For i = 0 To data.respartri - 1
                            vas = vas + wab(i + data.respar1) * vres(i + data.respar1)
                            y2 = y2 + ob(i + data.respar1)
                        Next
                        y2 = vas / y2
                        data.resso2 = y2
                    End If
                    'ΤΡΙΤΟΣΤΟΧΟΣ ΓΙΑ y3
                    vas1 = 0
                    y3 = 0
                    If data.respargps > 0 Then
                        For i = 0 To data.respargps - 1
                            vas1 = vas1 + wab(i + data.respar1 + data.respartri) * vres(i + data.respar1 + data.respartri)
                            y3 = y3 + ob(i + data.respar1 + data.respartri)
                        Next
                        y3 = vas1 / y3
                        data.resso3 = y3
                    End If

                    ' Results are published to data before AdjustLastpHase is called; resgrp2 and
                    ' Cxc are zero.
                    data.resgrp1 = data.resskap22
                    data.resgrp2 = 0
                    data.resCxobs = Cxa
                    data.resCxc = Cxc
                    data.resRedud = ob
                    data.resxa = lng
                    data.resvkapl = vkapl
                    data.rescvl = cvl
                    data.rescyl = cyl

                    AdjustLastpHase()
                End If
            End If
        End If

    End Sub

    
End Class
