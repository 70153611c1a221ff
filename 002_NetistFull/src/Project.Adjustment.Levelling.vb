' Adjusts a one-dimensional height network for a project and, on request, estimates a separate
' variance component for each of three observation groups: spirit levelling, trigonometric
' levelling and GNSS levelling. The constructor loads stations and the observation groups into the
' shared Projdata held in data and checks the counts. It then starts either the plain adjustment
' or the iterative estimation. The estimation stacks the groups in a fixed order (spirit,
' trigonometric, GNSS), so later offsets are always respar1, then respar1 + respartri. It
' repeatedly solves a free-network least-squares problem and rescales each group's weights by its
' new variance estimate. Finally it writes the resulting factors back to the project options and
' shows them in a dialog.
Partial Public Class LevellingAdjustment
    ''' <summary>
    ''' Set only by checkingDB. When True, the constructor skips both the adjustment and the
    ''' variance estimation.
    ''' </summary>
    Private adjfailed As Boolean = False

    ''' <summary>
    ''' Συμπεριλαμβάνει όλα τα αποτελέσματα του ελέγχου
    ''' </summary>
    Public ReadOnly Property AdjustmentData() As Projdata
        Get
            Return Me.data
        End Get
    End Property
    ''' <summary>
    ''' The type selects the residentdesm code stored in data: Inner gives 3, Normal gives 1 and
    ''' SemiInner gives 4. Any other value leaves the Projdata default. The vce flag chooses between
    ''' the plain adjustment and VarianceComponent.
    ''' </summary>
    Public Sub New(project As DodosProject, type As INetistProject.AdjustmentType, vce As Boolean)
        _prj = project
        data = New Projdata
        If type = INetistProject.AdjustmentType.Inner Then
            data.residentdesm = 3
        ElseIf type = INetistProject.AdjustmentType.Normal Then
            data.residentdesm = 1
        ElseIf type = INetistProject.AdjustmentType.SemiInner Then
            data.residentdesm = 4
        End If
        ProjectOptions = _prj.ProjectOptions
        ' The Fill calls must run before checkingDB, because it reads the counts they leave in
        ' data (respar1, respartri, respargps, resunk).
        FillStations()
        FillSpiritLevelling()
        FillTrigonometricLevelling()
        FillGpsLevelling()
        checkingDB()
        If Not adjfailed Then
            stp = New Stopwatch
            ' Stops before any computation when GNSS data was loaded (gpfill) and the options name
            ' no reference ellipsoid.
            If gpfill And ProjectOptions.UsedEllipsoid.EllipsoidName = "None" Then
                MessageBox.Show("Cant proceed while GNSS observations exist, GNSS parametric model is not 'None' and reference ellipsoid is 'None'!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Return
            End If
            If vce = False Then
                AdjustPhase1()
            Else
                VarianceComponent()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Flags failure when there are no unknown stations and any one observation group is empty.
    ''' Each test exits after its own message, so at most one message appears.
    ''' </summary>
    Private Sub checkingDB()
        If data.respar1 = 0 And data.resunk = 0 Then
            MessageBox.Show("Insert enough data to continue!", "Error " & _prj.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            adjfailed = True
            Exit Sub
        End If
        If data.respartri = 0 And data.resunk = 0 Then
            MessageBox.Show("Insert enough data to continue!", "Error " & _prj.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            adjfailed = True
            Exit Sub
        End If
        If data.respargps = 0 And data.resunk = 0 Then
            MessageBox.Show("Insert enough data to continue!", "Error " & _prj.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            adjfailed = True
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' With a GNSS levelling model in use and GNSS data loaded, VcEWIthGPS handles everything.
    ''' Otherwise GNSS observations enter below as plain height differences, like the other two
    ''' groups.
    ''' </summary>
    Private Sub VarianceComponent()
        If ProjectOptions.UsedGpsLevellingModel <> NetistOptions.GpsLevellingModelType.None AndAlso gpfill Then
            VcEWIthGPS()
            Return
        End If
        'Αποτελέσματα διόρθωσης
        Dim cofactl(data.respar1 - 1, data.respar1 - 1) As Double
        ' Spirit levelling weights. With Length weighting, p = 1/(accuracy² · resL): accuracy
        ' 0.002 and resL 4 give 1/0.000016 = 62500. With StandardDeviation weighting, resL is read
        ' as a standard deviation and p = 1/resL².
        If ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length Then
            For i As Integer = 0 To data.respar1 - 1
                cofactl(i, i) = 1 / (System.Math.Pow(ProjectOptions.LevellingAccuracy, 2) * data.resL(i))
            Next
        ElseIf ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.StandardDeviation Then
            For i As Integer = 0 To data.respar1 - 1
                cofactl(i, i) = 1 / (System.Math.Pow(data.resL(i), 2))
            Next
        End If
        Dim cofacttri(data.respartri - 1, data.respartri - 1) As Double
        For i As Integer = 0 To data.respartri - 1
            For j As Integer = 0 To data.respartri - 1
                cofacttri(i, j) = 0
            Next
        Next
        For i As Integer = 0 To data.respartri - 1
            ' Each trigonometric observation weighs 1/resstdtri, so 0.5 gives 2. Each GNSS
            ' observation below weighs 1/resstdgps².
            cofacttri(i, i) = 1 / (data.resstdtri(i))
        Next
        Dim cofactgps(data.respargps - 1, data.respargps - 1) As Double
        For i As Integer = 0 To data.respargps - 1
            cofactgps(i, i) = 1 / (System.Math.Pow(data.resstdgps(i), 2))
        Next
        ' resapoluta is the diagonal weight matrix of all observations, stacked spirit,
        ' trigonometric, GNSS. The same block order is used for sta1, sta2 and resyall, and all
        ' later index arithmetic relies on it.
        data.respar = data.respartri + data.respar1 + data.respargps
        Dim resapoluta(data.respar - 1, data.respar - 1) As Double
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.respar - 1
                resapoluta(i, j) = 0
            Next
        Next
        For i As Integer = 0 To data.respar1 - 1
            resapoluta(i, i) = cofactl(i, i)
        Next
        For i As Integer = 0 To data.respartri - 1
            resapoluta(i + data.respar1, i + data.respar1) = cofacttri(i, i)
        Next
        For i As Integer = 0 To data.respargps - 1
            resapoluta(i + data.respartri + data.respar1, i + data.respartri + data.respar1) = cofactgps(i, i)
        Next
        'Συνολικοί πίνακες με όλες τις επιμέρους παρατηρήσεις
        Dim sta1(data.respar - 1) As String
        Dim sta2(data.respar - 1) As String
        For i As Integer = 0 To data.respar1 - 1
            sta1(i) = data.ress12(i)
            sta2(i) = data.ress21(i)
        Next
        For i As Integer = 0 To data.respartri - 1
            sta1(i + data.respar1) = data.ress11(i)
            sta2(i + data.respar1) = data.ress22(i)
        Next
        For i As Integer = 0 To data.respargps - 1
            sta1(i + data.respar1 + data.respartri) = data.resS1gps(i)
            sta2(i + data.respar1 + data.respartri) = data.resS2gps(i)
        Next
        ' Observed differences are stacked in the same block order. resy, ress1, ress2 and resp
        ' are published so that the shared Projdata holds the combined set.
        Dim resyall(data.respar - 1) As Double
        For i As Integer = 0 To data.respar1 - 1
            resyall(i) = data.resy1(i)
        Next
        For i As Integer = 0 To data.respartri - 1
            resyall(i + data.respar1) = data.resytri(i)
        Next
        For i As Integer = 0 To data.respargps - 1
            resyall(i + data.respartri + data.respar1) = data.resygps(i)
        Next
        data.resy = resyall
        data.ress1 = sta1
        data.ress2 = sta2
        data.resp = resapoluta
        'Πίνακας Α-Β
        Dim check(data.resunk - 1) As Boolean
        ' Every station must be the start or end of at least one observation. The first
        ' unconnected station shows a message, and the routine returns without results or dialog.
        For i As Integer = 0 To data.resunk - 1
            check(i) = False
            For j As Integer = 0 To data.respar - 1
                If data.respoints(i) = data.ress1(j) Or data.respoints(i) = data.ress2(j) Then
                    check(i) = True
                    Exit For
                End If
            Next
            If Not check(i) Then
                MessageBox.Show("Station with name " & data.respoints(i) & " is not related to any observation." & vbCrLf & _
                                "Remove or make sure its connected to an observation.", "Critical", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Next
        ' dH is each observation's height difference computed from the approximate heights in
        ' respross. A station name that is not found counts as height 0.
        Dim dH(data.respar - 1) As Double
        Dim from(data.respar - 1) As Double
        Dim toster(data.respar - 1) As Double
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.resunk - 1
                If sta1(i) = data.respoints(j) Then : from(i) = data.respross(j) : End If
                If sta2(i) = data.respoints(j) Then : toster(i) = data.respross(j) : End If
                dH(i) = toster(i) - from(i)
            Next
        Next
        ' oy is observed minus computed, i.e. the reduced observation vector b of the linearised
        ' model.
        Dim oy(data.respar - 1) As Double
        For i As Integer = 0 To data.respar - 1
            oy(i) = resyall(i) - dH(i)
            oy(i) = oy(i)
        Next
        ' Each design matrix row has -1 at the observation's start station, +1 at its end station
        ' and 0 elsewhere. Every row therefore sums to zero, and N is singular by one, because
        ' heights are fixed only up to a common shift.
        Dim A(data.respar - 1, data.resunk - 1) As Double
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.resunk - 1
                If data.respoints(j) = sta1(i) Then
                    A(i, j) = -1
                ElseIf data.respoints(j) = sta2(i) Then
                    A(i, j) = 1
                Else
                    A(i, j) = 0
                End If
            Next
        Next
        'Πίνακας P
        Dim n(data.respar - 1, data.respar - 1) As Double
        For i As Integer = 0 To data.respar - 1
            n(i, i) = resapoluta(i, i)
        Next
        'Εστίαση μεθόδου VCE
        Dim lvar, trivar, gpsvar As Double
        lvar = ProjectOptions.AprioriVariances.LevellingVariance
        trivar = ProjectOptions.AprioriVariances.TrigonometricVariance
        gpsvar = ProjectOptions.AprioriVariances.GpsLevellingVariance

        Dim lvkainourgia, tkainourgia, sdgps As Double
        lvkainourgia = 1
        tkainourgia = 1
        sdgps = 1

        ' Per-group weights divided by the a priori variances from the options. These arrays carry
        ' the weights from one pass to the next.
        Dim cofactl1(data.respar1 - 1, data.respar1 - 1) As Double
        Dim cofactl2(data.respartri - 1, data.respartri - 1) As Double
        Dim cofactl3(data.respargps - 1, data.respargps - 1) As Double
        For i As Integer = 0 To data.respar1 - 1
            cofactl1(i, i) = resapoluta(i, i) / ProjectOptions.AprioriVariances.LevellingVariance
        Next

        For i As Integer = 0 To data.respartri - 1
            cofactl2(i, i) = resapoluta(i + data.respar1, i + data.respar1) / ProjectOptions.AprioriVariances.TrigonometricVariance
        Next

        For i As Integer = 0 To data.respargps - 1
            cofactl3(i, i) = resapoluta(i + data.respar1 + data.respartri, i + data.respar1 + data.respartri) / ProjectOptions.AprioriVariances.GpsLevellingVariance
        Next
        Dim z As Integer = 0
        ' Each pass divides every group's weights by its latest variance estimate (1 on the first
        ' pass), solves the adjustment and estimates a new variance per group. At most 16 passes
        ' run, with z going from 0 to 15.
        Do
            For i As Integer = 0 To data.respar1 - 1
                cofactl1(i, i) = cofactl1(i, i) * 1 / lvkainourgia
            Next

            For i As Integer = 0 To data.respartri - 1
                cofactl2(i, i) = cofactl2(i, i) * 1 / tkainourgia
            Next

            For i As Integer = 0 To data.respargps - 1
                cofactl3(i, i) = cofactl3(i, i) * 1 / sdgps
            Next

            ' Rebuilt each pass from the rescaled group weights and published as data.resp. After
            ' the loop it holds the weights used in the last pass.
            resapoluta = New Double(data.respar - 1, data.respar - 1) {}
            For i As Integer = 0 To data.respar - 1
                For j As Integer = 0 To data.respar - 1
                    resapoluta(i, j) = 0
                Next
            Next
            For i As Integer = 0 To data.respar1 - 1
                resapoluta(i, i) = cofactl1(i, i)
            Next
            For i As Integer = 0 To data.respartri - 1
                resapoluta(i + data.respar1, i + data.respar1) = cofactl2(i, i)
            Next
            For i As Integer = 0 To data.respargps - 1
                resapoluta(i + data.respartri + data.respar1, i + data.respartri + data.respar1) = cofactl3(i, i)
            Next
            data.resp = resapoluta

            Dim apa(data.respar - 1, data.resunk - 1) As Double
            Dim na(data.resunk - 1, data.resunk - 1) As Double

            ' N = AᵀPA is built from the diagonal P. Diagonal terms sum A²p; upper off-diagonal
            ' terms sum A(i,j)·p·A(i,k) and are mirrored, so na is symmetric.
            For i As Integer = 0 To data.respar - 1
                For j As Integer = 0 To data.resunk - 1
                    apa(i, j) = A(i, j) ^ 2 * resapoluta(i, i)
                Next
            Next
            'ΑtPA=N
            For i As Integer = 0 To data.respar - 1
                For j As Integer = 0 To data.resunk - 1
                    na(j, j) = na(j, j) + apa(i, j)
                Next
            Next

            Dim atpa(data.respar - 1, data.resunk - 2, data.resunk - 1) As Double
            For i As Integer = 0 To data.respar - 1
                For j As Integer = 0 To data.resunk - 2
                    For k As Integer = j + 1 To data.resunk - 1
                        atpa(i, j, k) = A(i, j) * resapoluta(i, i) * A(i, k)
                    Next
                Next
            Next

            For i As Integer = 0 To data.respar - 1
                For j As Integer = 0 To data.resunk - 2
                    For k As Integer = j + 1 To data.resunk - 1
                        na(j, k) = na(j, k) + atpa(i, j, k)
                        na(k, j) = na(j, k)
                    Next
                Next
            Next
            'Πίνακας u
            Dim u(data.respar - 1, data.resunk - 1) As Double
            For i As Integer = 0 To data.respar - 1
                For j As Integer = 0 To data.resunk - 1
                    u(i, j) = A(i, j) * resapoluta(i, i) * oy(i)
                Next
            Next
            Dim un(data.resunk - 1) As Double
            For i As Integer = 0 To data.respar - 1
                For j As Integer = 0 To data.resunk - 1
                    un(j) = un(j) + u(i, j)
                Next
            Next

            'Προσαρμογή αποτελεσμάτων διόρθωσης
            data.resb = oy
            data.resa = A
            data.resN = na
            data.resu = un
            ' Sets code 3, the value the constructor uses for the Inner type, to match the
            ' free-network solution computed below. reselax and resple are cleared.
            data.residentdesm = 3
            data.reselax = Nothing
            data.resple = Nothing
            ' Adds 1 to every element of N, giving N + eeᵀ with e a vector of ones. This removes
            ' the one-dimensional datum defect so the matrix can be factorised. The 1/m² term
            ' subtracted further down completes the inner-constraint cofactor matrix.
            Dim qxx(data.resunk - 1, data.resunk - 1) As Double
            For i As Integer = 0 To data.resunk - 1
                For j As Integer = 0 To data.resunk - 1
                    qxx(i, j) = na(i, j) + 1
                Next
            Next

            ' Cholesky factorisation qxx = a1·a1ᵀ, built column by column. Only pairs with i ≤ j
            ' are written, so a1 holds the lower factor L. A negative pivot makes Math.Sqrt return
            ' NaN, which then spreads through every later result.
            Dim a1(qxx.GetLength(0) - 1, qxx.GetLength(0) - 1) As Double
            For i = 0 To qxx.GetLength(0) - 1
                For j = 0 To qxx.GetLength(0) - 1
                    Dim sum = qxx(i, j)
                    For p = 0 To i - 1
                        sum -= a1(i, p) * a1(j, p)
                    Next
                    If i = j Then
                        a1(i, i) = System.Math.Sqrt(sum)
                    ElseIf i < j Then
                        a1(j, i) = sum / a1(i, i)
                    End If
                Next
            Next

            ' Inverts L in place. Diagonals are reciprocated first, then each column i is filled
            ' downwards. Entries a1(j,p) with p > i are still the original L when read, because
            ' their columns are processed later; a2 accumulates the sums.
            Dim a2(a1.GetLength(0) - 1, a1.GetLength(0) - 1) As Double
            For i = 0 To a1.GetLength(0) - 1
                a1(i, i) = 1 / a1(i, i)
            Next

            For i = 0 To a1.GetLength(0) - 2
                For j = i + 1 To a1.GetLength(0) - 1
                    For p = i To j - 1
                        a2(j, i) = a2(j, i) + a1(j, p) * a1(p, i)
                    Next
                    a1(j, i) = -a2(j, i) * a1(j, j)
                Next
            Next

            ' qxh = L⁻ᵀL⁻¹ = (N + eeᵀ)⁻¹. The sum runs only over p ≥ i because L⁻¹ is lower
            ' triangular.
            Dim qxh(a1.GetLength(0) - 1, a1.GetLength(0) - 1) As Double
            Dim qxx1(a1.GetLength(0) - 1, a1.GetLength(0) - 1) As Double
            For i = 0 To a1.GetLength(0) - 1
                For j = 0 To i
                    For p = i To a1.GetLength(0) - 1
                        qxh(i, j) = qxh(i, j) + a1(p, i) * a1(p, j)
                        qxh(j, i) = qxh(i, j)
                    Next
                Next
            Next
            'Νεο διάνυσμα
            Dim dx(a1.GetLength(0) - 1) As Double
            For i = 0 To a1.GetLength(0) - 1
                For k = 0 To a1.GetLength(0) - 1
                    dx(i) = dx(i) + qxh(i, k) * un(k)
                Next
            Next
            Dim dxsolution(dx.Length - 1) As Double
            For i As Integer = 0 To dxsolution.Length - 1
                dxsolution(i) = data.respross(i) + dx(i)
            Next
            data.resxa = dxsolution

            ' Degrees of freedom are observations minus unknowns plus one, the one covering the
            ' datum defect. For example, 10 observations and 5 stations give 6.
            data.resf = data.respar - data.resunk + 1

            Dim ea(data.respar - 1) As Double
            For i As Integer = 0 To data.respar - 1
                For k As Integer = 0 To data.resunk - 1
                    ea(i) = ea(i) + A(i, k) * dx(k)
                Next
            Next


            ' v = b − A·dx. Only its squares enter vᵀPv, so its sign affects neither sigma0 nor
            ' the variance estimates.
            Dim v(data.respar - 1) As Double
            For i As Integer = 0 To data.respar - 1
                v(i) = data.resb(i) - ea(i)
            Next
            Dim s As Double = 0
            Dim vp(data.respar - 1) As Double
            For i As Integer = 0 To data.respar - 1
                vp(i) = v(i) * resapoluta(i, i)
            Next
            For i As Integer = 0 To data.respar - 1
                s = s + vp(i) * v(i)
            Next
            Dim sigma0 = s / data.resf
            ' The inner-constraint cofactor matrix of the heights is (N + eeᵀ)⁻¹ − eeᵀ/m², with m
            ' the station count; sigma0 scales it into a covariance. Rounded square roots of its
            ' diagonal become the a posteriori standard deviations stored in rescxdgv.
            Dim cofq(data.resunk - 1, data.resunk - 1) As Double
            Dim onem = 1 / (data.respoints.Length) ^ 2
            Dim q0(data.resunk - 1, data.resunk - 1) As Double
            For i As Integer = 0 To data.resunk - 1
                For j As Integer = 0 To data.resunk - 1
                    q0(i, j) = onem
                Next
            Next

            For i As Integer = 0 To data.resunk - 1
                For j As Integer = 0 To data.resunk - 1
                    cofq(i, j) = sigma0 * (qxh(i, j) - q0(i, j))
                Next
            Next
            Dim stdaposteriori(data.resunk - 1) As Double
            For i As Integer = 0 To data.resunk - 1
                stdaposteriori(i) = Math.Round(Math.Sqrt(cofq(i, i)), 4)
            Next
            data.rescxdgv = stdaposteriori
            Dim qxxfrom(data.respar - 1) As Double
            Dim qxxz(data.respar - 1) As Double
            Dim posterfrom(data.respar - 1) As Integer
            Dim posterz(data.respar - 1) As Integer
            Dim qxxab(data.respar - 1) As Double
            Dim sd(data.respar - 1) As Double

            ' Finds each observation's start and end station indices; an unmatched name keeps
            ' index 0. sd is the standard deviation of the adjusted height difference, sqrt(σ²from
            ' + σ²to − 2σfrom,to).
            For i As Integer = 0 To data.respar - 1
                For j As Integer = 0 To data.resunk - 1
                    If sta1(i) = data.respoints(j) Then
                        qxxfrom(i) = cofq(j, j)
                        posterfrom(i) = j
                    End If
                    If sta2(i) = data.respoints(j) Then
                        qxxz(i) = cofq(j, j)
                        posterz(i) = j
                    End If
                Next
            Next
            For i As Integer = 0 To data.respar - 1
                qxxab(i) = cofq(posterfrom(i), posterz(i))
                sd(i) = System.Math.Sqrt(qxxfrom(i) + qxxz(i) - 2 * qxxab(i))
            Next

            'Διόρθωση βαρών
            Dim cofact1a(data.respar - 1) As Double
            Dim validlev(data.respar - 1) As Double
            For i As Integer = 0 To data.respar - 1
                validlev(i) = 1 / resapoluta(i, i) - (sd(i) ^ 2 / sigma0)
            Next
            Dim validlev1(data.respar - 1) As Double
            For i As Integer = 0 To data.respar - 1
                validlev1(i) = validlev(i) * resapoluta(i, i)
            Next
            For i As Integer = 0 To data.respar - 1
                cofact1a(i) = validlev1(i)
            Next
            ' Each group's variance estimate is the sum of v·p·v over its observations divided by
            ' the sum of their redundancy numbers; 0.8 over a redundancy of 2 gives 0.4. An empty
            ' group leaves its option value unchanged, and that value still enters the convergence
            ' test.
            If data.respar1 > 0 Then
                Dim nvpl As Double = 0
                Dim trSNl As Double = 0
                For i As Integer = 0 To data.respar1 - 1
                    nvpl = v(i) * vp(i) + nvpl
                    trSNl = trSNl + cofact1a(i)
                Next
                trSNl = nvpl / trSNl
                ProjectOptions.AprioriVariances.LevellingVariance = trSNl
            End If
            If data.respartri > 0 Then
                Dim nvplbearing As Double = 0
                Dim trSNlbear As Double = 0
                For i As Integer = 0 To data.respartri - 1
                    nvplbearing = v(i + data.respar1) * vp(i + data.respar1) + nvplbearing
                    trSNlbear = trSNlbear + cofact1a(i + data.respar1)
                Next
                trSNlbear = nvplbearing / trSNlbear
                ProjectOptions.AprioriVariances.TrigonometricVariance = trSNlbear
            End If
            If data.respargps > 0 Then
                Dim nvpldg As Double = 0
                Dim trSNld As Double = 0
                For i As Integer = 0 To data.respargps - 1
                    nvpldg = v(i + data.respar1 + data.respartri) * vp(i + data.respar1 + data.respartri) + nvpldg
                    trSNld = trSNld + cofact1a(i + data.respar1 + data.respartri)
                Next
                trSNld = nvpldg / trSNld
                ProjectOptions.AprioriVariances.GpsLevellingVariance = trSNld
            End If
            ' The new estimates become the next pass's divisors. The loop stops once all three
            ' agree when rounded to three decimals. iter holds the zero-based index of the last
            ' pass, or 15 if they never agree.
            lvkainourgia = ProjectOptions.AprioriVariances.LevellingVariance
            tkainourgia = ProjectOptions.AprioriVariances.TrigonometricVariance
            sdgps = ProjectOptions.AprioriVariances.GpsLevellingVariance
            Dim lvkainold As Double = Math.Round(lvkainourgia, 3)
            Dim dvkainold As Double = Math.Round(tkainourgia, 3)
            Dim sdgpsold As Double = Math.Round(sdgps, 3)
            iter = z
            If lvkainold = dvkainold And dvkainold = sdgpsold And lvkainold = sdgpsold Then
                Exit Do
            End If
            z = z + 1
        Loop Until z > 15

        'Ratio of the initial to the final weights
        Dim posteriorcofactors(data.respar - 1) As Double
        For i As Integer = 0 To data.respar - 1
            posteriorcofactors(i) = n(i, i) / resapoluta(i, i)
        Next

        'return the values
        If data.respar1 = 0 Then
            lvkainourgia = 0
        Else
            lvkainourgia = posteriorcofactors(data.respar1 - 1)
        End If
        If data.respartri = 0 Then
            tkainourgia = 0
        Else
            tkainourgia = posteriorcofactors(data.respar1)
        End If
        If data.respargps = 0 Then
            sdgps = 0
        Else
            sdgps = posteriorcofactors(data.respartri + data.respar1)
        End If
        ' Replaces the project's variances with these factors. The values read at the start are
        ' passed to the dialog alongside them.
        ProjectOptions.AprioriVariances.LevellingVariance = lvkainourgia
        ProjectOptions.AprioriVariances.TrigonometricVariance = tkainourgia
        ProjectOptions.AprioriVariances.GpsLevellingVariance = sdgps
        ' When nothing changed, the iteration count shown is 1; a count of zero is also shown as
        ' 1.
        If lvar = lvkainourgia And trivar = tkainourgia And gpsvar = sdgps Then
            iter = 1
        End If
        If iter = 0 Then iter = 1
        ' Shows the results in a modal dialog owned by the project window and centred on it.
        Dim info As New VcEResults(Me, _prj, lvar, trivar, gpsvar, iter)
        info.StartPosition = FormStartPosition.CenterParent
        info.ShowDialog(_prj)
    End Sub
End Class
