' Runs a height-network adjustment in which GNSS rows carry extra auxiliary parameters: a single
' column, two tilts, or two tilts plus a third column. NadiaforesGps adds design columns for these
' parameters on the GNSS rows only, then eliminates them from the normal equations. It overwrites
' data.resN and data.resu with the reduced system and stores Nyy, Nxy, uy and Ay in data.
' AdjustWithAdiaforesEleutheroPleonazouses must run after it, because it reads those stored
' arrays. It adds a two-row datum term, inverts by Cholesky, solves, recovers the auxiliary
' parameters, and computes residuals, variance factors, covariances and redundancy numbers before
' calling GNSS(); the shared Gpsfailed flag stops the chain.
Imports MatLibO

Partial Public Class LevellingAdjustment

    ''' <summary>
    ''' Reduces the normal equations by the auxiliary model parameters. On success data.resN and
    ''' data.resu hold the reduced system; on either early exit Gpsfailed is True.
    ''' </summary>
    Private Sub NadiaforesGps()

        Gpsfailed = False
        ' Equal counts mean every observation row is a GNSS row, so the adjustment is refused
        ' before any matrix is built.
        If data.respar = data.respargps Then
            MessageBox.Show("Cant adjust while GNSS parametric model is active with GNSS observations only!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Gpsfailed = True
            Exit Sub
        End If

        ' Matrix sizes are given as last indices, as the loops show (0 To data.resunk - 1). The
        ' model option also serves as the last column index of the auxiliary-parameter matrices.
        Dim Nxx As New Matrix(data.resunk - 1, data.resunk - 1)
        Dim Nxy As New Matrix(data.resunk - 1, ProjectOptions.UsedGpsLevellingModel)
        Dim Nyx As New Matrix(ProjectOptions.UsedGpsLevellingModel, data.resunk - 1)
        Dim Nyy As New Matrix(ProjectOptions.UsedGpsLevellingModel, ProjectOptions.UsedGpsLevellingModel)

        ' Aygps starts at zero, and only the GNSS rows are filled below, so levelling and other
        ' rows add nothing to Nxy or Nyy.
        Dim Axgps As New Matrix(data.respar - 1, data.resunk - 1)
        Dim Aygps As New Matrix(data.respar - 1, ProjectOptions.UsedGpsLevellingModel)
        Dim Pgps As New Matrix(data.respar - 1, data.respar - 1)

        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                Nxx.Element(i, j) = data.resN(i, j)
            Next j
        Next i

        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.resunk - 1
                Axgps.Element(i, j) = data.resa(i, j)
            Next j
        Next i

        ' Only the diagonal of data.resp goes into Pgps here, while the later method uses the full
        ' data.resp.
        For i As Integer = 0 To data.respar - 1
            Pgps.Element(i, i) = data.resp(i, i)
        Next i
        Dim eldata As XElement = XmlNetistFiles.XmlFilesPE.GetElementDirectly(ProjectOptions.UsedEllipsoid.EllipsoidName, XmlNetistFiles.XmlFilesPE.DataType.Ellipsoids)
        Dim cElipsoid As New XmlNetistFiles.XEllipsoid(eldata)
        Dim TheEllipsoid As Ellipsoid = cElipsoid.CreateEllipsoidObject()
        ' dms2rad overwrites the data arrays in place, so the raw input values are kept and
        ' written back at the end of the method.
        Dim ri1(data.respargps - 1) As Double 'fi1 from obs file to be returned after calculations
        Dim ri2(data.respargps - 1) As Double 'fi2
        Dim lami1(data.respargps - 1) As Double 'lamda 1
        Dim lami2(data.respargps - 1) As Double 'lamda 2
        Dim R As Double = 6371 'ref.sphere
        For p As Integer = 0 To data.respargps - 1
            'Storing values from obs list to be returned as is from input file without rounding from dms2rad or further
            ri1(p) = data.resfi1(p)
            ri2(p) = data.resfi2(p)
            lami1(p) = data.reslamda1(p)
            lami2(p) = data.reslamda2(p)
            'Converting values to radians
            data.resfi1(p) = dms2rad(data.resfi1(p))
            data.resfi2(p) = dms2rad(data.resfi2(p))
            data.reslamda1(p) = dms2rad(data.reslamda1(p))
            data.reslamda2(p) = dms2rad(data.reslamda2(p))
        Next

        ' Mean longitude of both endpoints of every GNSS row, in radians. For example, longitudes
        ' 0.40/0.42 and 0.41/0.43 sum to 1.66 over 4 values, giving 0.415.
        Dim lmes As Double = 0 'lamda mesimerinos 
        For p As Integer = 0 To data.respargps - 1
            lmes += data.reslamda1(p) + data.reslamda2(p)
        Next
        ' With no GNSS rows the sum stays 0 and the division is skipped.
        If data.respargps > 0 Then
            lmes = lmes / (2 * data.respargps)
        End If
        data.reslmeso = lmes 'variable to store lmeso value

        If ProjectOptions.UsedGpsLevellingModel = 0 Then
            ' GNSS rows come after the first respar1 rows and the respartri rows, so subtracting
            ' both counts maps a row index to its GNSS array index.
            For i As Integer = data.respartri + data.respar1 To data.respar - 1
                Aygps.Element(i, 0) = data.resH1gps(i - data.respartri - data.respar1) 'adding cosmos to design
            Next

        ElseIf ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsOnly Then
            For i As Integer = data.respartri + data.respar1 To data.respar - 1
                ' Column 0 is the north-south arc R·Δφ (Δφ = 0.001 rad gives 6.371). Column 1 is
                ' the east-west arc from the mean meridian, each endpoint's R·cosφ·(λ−lmes), taken
                ' as the difference between endpoints.
                Aygps.Element(i, 0) = R * (data.resfi2(i - data.respartri - data.respar1) - data.resfi1(i - data.respartri - data.respar1))
                Aygps.Element(i, 1) = R * (Math.Cos(data.resfi2(i - data.respartri - data.respar1)) * (data.reslamda2(i - data.respartri - data.respar1) - lmes) - Math.Cos(data.resfi1(i - data.respartri - data.respar1)) * (data.reslamda1(i - data.respartri - data.respar1) - lmes))
            Next

        ElseIf ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsAndScale Then
            For i As Integer = data.respartri + data.respar1 To data.respar - 1
                Aygps.Element(i, 0) = R * (data.resfi2(i - data.respartri - data.respar1) - data.resfi1(i - data.respartri - data.respar1))
                Aygps.Element(i, 1) = R * (Math.Cos(data.resfi2(i - data.respartri - data.respar1)) * (data.reslamda2(i - data.respartri - data.respar1) - lmes) - Math.Cos(data.resfi1(i - data.respartri - data.respar1)) * (data.reslamda1(i - data.respartri - data.respar1) - lmes))
                ' The third column repeats the single-column case: the GNSS height term next to
                ' the two tilts.
                Aygps.Element(i, 2) = data.resH1gps(i - data.respartri - data.respar1) 'another version

            Next
        End If


        ' Partitions of the full normal matrix: Nxy = AxᵀPAy and Nyy = AyᵀPAy.
        Nxy = Axgps.Transpose * Pgps * Aygps
        Dim Nyx2 = Aygps.Transpose * Pgps * Axgps
        Nyy = Aygps.Transpose * Pgps * Aygps

        Dim invNxxgps As New Matrix(data.resunk - 1, data.resunk - 1)
        Try
            ' The Schur complement Nxx − Nxy·Nyy⁻¹·Nxyᵀ removes the auxiliary parameters. If the
            ' Cholesky step throws, for example when Nyy is singular, the method stops before
            ' data.resN is touched.
            invNxxgps = Nxx - (Nxy * Nyy.CholeskyDecomposition(0.000000000000001).Inverse() * Nxy.Transpose())
        Catch ex As Exception
            MessageBox.Show("Nyy cant be inverted." & vbCrLf & "Try with fewer model parameters!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Gpsfailed = True
            Exit Sub
        End Try
        'Get Nxx 
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                ' data.resN now holds the reduced matrix, not the original normal matrix, and the
                ' next method reads it as such.
                data.resN(i, j) = invNxxgps.Element(i, j)
            Next
        Next

        Dim Resx As New Matrix(data.resunk - 1, 0)
        Dim Resy As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)
        Dim Resbgps As New Matrix(data.respar - 1, 0)

        For i As Integer = 0 To data.respar - 1
            Resbgps.Element(i, 0) = data.resb(i)
        Next


        Dim TotalRes1 As Matrix = Axgps.Transpose * Pgps * Resbgps
        Resy = Aygps.Transpose * Pgps * Resbgps
        Dim TotalResx As New Matrix(data.resunk - 1, 0)
        ' Matching reduction of the right-hand side: AxᵀPb − Nxy·Nyy⁻¹·AyᵀPb, which is stored in
        ' data.resu.
        TotalResx = TotalRes1 - (Nxy * Nyy.CholeskyDecomposition(0.000000000000001).Inverse() * Resy)

        For i As Integer = 0 To data.resunk - 1
            data.resu(i) = TotalResx.Element(i, 0)
        Next

        'Store into arrays for delete/reset functionality
        'NYY Matrix
        ReDim data.resNyy(ProjectOptions.UsedGpsLevellingModel, ProjectOptions.UsedGpsLevellingModel)
        For i As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
                data.resNyy(i, j) = Nyy.Element(i, j)
            Next
        Next

        'NXY Matrix
        ReDim data.resNxy(data.resunk - 1, ProjectOptions.UsedGpsLevellingModel)
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
                data.resNxy(i, j) = Nxy.Element(i, j)
            Next
        Next

        'uy Matrix
        ReDim data.resuy(ProjectOptions.UsedGpsLevellingModel)
        For i As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
            data.resuy(i) = Resy.Element(i, 0)
        Next

        'BGPS Matrix (A11gps)
        ReDim data.resBgps(data.respar - 1, ProjectOptions.UsedGpsLevellingModel)
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
                data.resBgps(i, j) = Aygps.Element(i, j)
            Next
        Next

        'REturning arrays to initial values
        For i As Integer = 0 To data.respargps - 1
            data.resfi1(i) = ri1(i)
            data.resfi2(i) = ri2(i)
            data.reslamda1(i) = lami1(i)
            data.reslamda2(i) = lami2(i)
        Next

    End Sub

    ''' <summary>
    ''' Solves the reduced system with a two-row datum term. The first method must already have
    ''' filled data.resN, data.resu and the stored Nyy, Nxy, uy and Ay arrays.
    ''' </summary>
    Private Sub AdjustWithAdiaforesEleutheroPleonazouses()
        data.reselax = Nothing
        data.resple = Nothing

        Dim c(data.resunk - 1, data.resunk - 1) As Double
        Dim Nxx As New Matrix(data.resunk - 1, data.resunk - 1)
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                Nxx.Element(i, j) = data.resN(i, j)
            Next
        Next
        '----------------------------------------------------------------
        'Step 1, Generate Qxx (N-1)
        '---------------------------------------------------------------
        'Get ADIAFORES
        Dim ADIAFORES As New Matrix(1, data.resunk - 1)
        For i As Integer = 0 To data.resunk - 1
            ADIAFORES.Element(0, i) = 1
            ADIAFORES.Element(1, i) = data.respross(i)
        Next

        'Qhhxx
        Dim Qhhxx As New Matrix(1, data.resunk - 1)
        ' The result of the inversion is 10¹²·(DDᵀ)⁻¹ for the 2×2 product DDᵀ.
        Qhhxx = ADIAFORES * 0.000000000001 * ADIAFORES.Transpose
        Qhhxx = Qhhxx.CholeskyDecomposition(0.000000000000001).Inverse

        '----------------------------------------------------------------
        'Step 2, Generate Qxx NxxStar (N-1*)
        '---------------------------------------------------------------
        'Qxx NxxStar
        Dim NxxStar As New Matrix(data.resunk - 1, data.resunk - 1)
        ' The added term equals 10¹² times the projector Dᵀ(DDᵀ)⁻¹D. It makes NxxStar invertible
        ' along the two datum directions and pushes the corrections' components along them towards
        ' zero.
        NxxStar = Nxx + (ADIAFORES.Transpose * Qhhxx * ADIAFORES)

        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                c(i, j) = NxxStar.Element(i, j)
            Next
        Next

        Dim aChol(data.resunk - 1, data.resunk - 1) As Double
        Dim sum2 As Double


        ' Column-wise Cholesky: L(j,i) = (c(j,i) − Σ L(i,k)L(j,k))/L(i,i). Pairs with j2 < i2 are
        ' computed but discarded. Example: c = [[4,2],[2,5]] gives L00 = 2, L10 = 1 and L11 =
        ' √(5−1) = 2.
        For i2 As Integer = 0 To data.resunk - 1
            For j2 As Integer = 0 To data.resunk - 1
                sum2 = c(i2, j2)
                For k As Integer = 0 To i2 - 1
                    sum2 -= aChol(i2, k) * aChol(j2, k)
                Next
                ' A non-positive pivot makes Math.Sqrt return NaN without throwing, and the NaN
                ' then flows through the later steps.
                If i2 = j2 Then
                    aChol(i2, i2) = Math.Sqrt(sum2)
                Else
                    If i2 < j2 Then
                        aChol(j2, i2) = sum2 / aChol(i2, i2)  'aChol = Lower traingle matrix (L)

                    End If
                End If
            Next j2
        Next i2

        '----------------------------------------------------------------
        'Step 3 Get cholesky inverse (L-1)
        '---------------------------------------------------------------
        Dim aC2(data.resunk - 1, data.resunk - 1) As Double
        ' Diagonal entries are replaced by their reciprocals first, because the forward
        ' substitution below uses them as the inverse diagonal.
        For i As Integer = 0 To data.resunk - 1
            aChol(i, i) = 1 / aChol(i, i)
        Next

        ' In-place forward substitution, with k and j both ascending. Linv(j,k) = −Linv(j,j)·Σ
        ' L(j,m)·Linv(m,k); entries in later columns are still L, while earlier rows of column k
        ' are already inverted. With L = [[2,0],[1,2]], this gives 0.5·1 = 0.5, then Linv(1,0) =
        ' −0.25.
        For k As Integer = 0 To data.resunk - 2
            For j As Integer = k + 1 To data.resunk - 1
                For m As Integer = k To j - 1
                    aC2(j, k) += aChol(j, m) * aChol(m, k)
                Next m
                aChol(j, k) = aC2(j, k) * (-aChol(j, j)) 'aChol = L-1 (L inverse)
            Next j
        Next k
        '--------------------------------------------------
        'Step 4 N-1*(inverse from cholesky decomposition) (Qxx NxxStar)
        'This is Qxx
        '--------------------------------------------------
        Dim aQxx(data.resunk - 1, data.resunk - 1) As Double
        Dim aQxxDisp(data.resunk - 1, data.resunk - 1) As Double
        ' Qxx = LinvᵀLinv, summing only over k ≥ i because Linv is lower triangular, and mirroring
        ' into the upper half. Continuing the example gives Q00 = 0.3125, Q10 = −0.125 and Q11 =
        ' 0.25, which is the inverse of [[4,2],[2,5]].
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To i
                For k As Integer = i To data.resunk - 1
                    aQxx(i, j) = aQxx(i, j) + aChol(k, i) * aChol(k, j)
                    aQxx(j, i) = aQxx(i, j)
                Next k
            Next j
        Next i

        ' The corrections are dx = Qxx·u, and the adjusted values are data.respross + dx.
        Dim aDx(data.resunk - 1) As Double
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                aDx(i) = aDx(i) + aQxx(i, j) * data.resu(j)
            Next
        Next

        Dim aXa(data.resunk - 1) As Double
        For i As Integer = 0 To data.resunk - 1
            aXa(i) = data.respross(i) + aDx(i)
        Next
        data.resxa = aXa

        '--------------------------------------------------
        'Get Qxx(nxxStar-1), Qxy, Qyx<----Matrices
        '--------------------------------------------------
        Dim QyyGps As New Matrix(ProjectOptions.UsedGpsLevellingModel, ProjectOptions.UsedGpsLevellingModel)
        Dim QxyGps As New Matrix(data.resunk - 1, ProjectOptions.UsedGpsLevellingModel)
        Dim Uy As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)
        Dim AygpsEl As New Matrix(data.respar - 1, ProjectOptions.UsedGpsLevellingModel)
        Dim UxGeoSum As New Matrix(ProjectOptions.UsedGpsLevellingModel, 0)

        Dim resxElgps As New Matrix(data.resunk - 1, 0)
        For i As Integer = 0 To data.resunk - 1
            resxElgps.Element(i, 0) = aDx(i)
        Next

        For i As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
                QyyGps.Element(i, j) = data.resNyy(i, j)
            Next
        Next

        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
                QxyGps.Element(i, j) = data.resNxy(i, j)
            Next
        Next

        For i As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
            Uy.Element(i, 0) = data.resuy(i)
        Next

        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To ProjectOptions.UsedGpsLevellingModel
                AygpsEl.Element(i, j) = data.resBgps(i, j)
            Next
        Next


        ' Back-substitutes the auxiliary parameters: y = Nyy⁻¹(uy − Nxyᵀ·dx). The matrix names
        ' with Q still hold the stored normal-matrix blocks.
        UxGeoSum = QyyGps.CholeskyDecomposition(0.000000000000001).Inverse * (Uy - QxyGps.Transpose * resxElgps)

        'Qvv
        Dim Qll As New Matrix(data.respar - 1, data.respar - 1)
        Dim Ip As New Matrix(data.respar - 1, data.respar - 1)
        For i As Integer = 0 To data.respar - 1
            Ip.Element(i, i) = 1
        Next

        Dim pCopy As New Matrix(data.respar - 1, data.respar - 1)

        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.respar - 1
                pCopy.Element(i, j) = data.resp(i, j)
            Next
        Next
        ' Qll = I − Ay(AyᵀPAy)⁻¹AyᵀP removes from any vector the part fitted by the auxiliary
        ' columns, using the full data.resp.
        Qll = Ip - (AygpsEl * (AygpsEl.Transpose * pCopy * AygpsEl).CholeskyDecomposition(0.000000000000001).Inverse * AygpsEl.Transpose * pCopy)

        Dim acolResl(data.respar - 1) As Double

        Dim temps As New Vector(data.respar - 1)

        ' The misclosure left after the corrections is b − A·dx; applying Qll below also removes
        ' the fitted auxiliary model.
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.resunk - 1
                acolResl(i) += data.resa(i, j) * resxElgps.Element(j, 0)
            Next
        Next
        Dim Bres(data.respar - 1) As Double
        For i As Integer = 0 To data.respar - 1
            Bres(i) = data.resb(i) - acolResl(i)
        Next

        For i As Integer = 0 To data.respar - 1
            temps.Element(i) = Bres(i)
        Next

        Dim TotalRes As New Vector(data.respar - 1)
        TotalRes = Qll * temps

        Dim Omaksum As Double
        ' Weighted sum of squares vᵀPv.
        Omaksum = TotalRes.Transpose * pCopy * TotalRes

        ' The degrees of freedom are observations − unknowns + 2 datum rows − (model + 1)
        ' auxiliary parameters. For example, 20 − 8 + 2 − 2 = 12 with model value 1.
        data.resf = data.respar - data.resunk + 2 - ProjectOptions.UsedGpsLevellingModel - 1

        ' A zero count makes this a Double division by zero, giving Infinity or NaN rather than an
        ' exception.
        Dim ssgps As Double = Omaksum / data.resf

        '---------------------------------------------------------------------------------

        Dim CxFullgps(data.resunk - 1, data.resunk - 1) As Double
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                CxFullgps(i, j) = ssgps * aQxx(i, j)
            Next j
        Next i
        'Global variable to keep values
        ReDim data.CxFull(data.resunk - 1, data.resunk - 1)
        ' Unknowns' covariance s²·Qxx, kept in data.CxFull.
        data.CxFull = CxFullgps

        Dim CxFullm As New Matrix(data.resunk - 1, data.resunk - 1)
        For i As Integer = 0 To data.resunk - 1
            For j As Integer = 0 To data.resunk - 1
                CxFullm.Element(i, j) = CxFullgps(i, j)
            Next
        Next

        ' Gpsfailed is tested right after GetQyy. When it is True the rest is skipped, while
        ' data.resxa and data.CxFull keep the values already written.
        GetQyy(ssgps, CxFullm, QyyGps, QxyGps)
        If Gpsfailed = True Then
            MessageBox.Show("Not enough GNSS levelling observations to solve help parameters", "Critical", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        'Ifoes times geamikes
        Dim cxdGpsgeamikes(data.resunk - 1) As Double
        For i As Integer = 0 To data.resunk - 1
            cxdGpsgeamikes(i) = Math.Sqrt(CxFullgps(i, i))
        Next

        data.rescxdgv = cxdGpsgeamikes

        'Redim variables
        Dim aVecGps(data.respar - 1) As Double
        Dim aVecGeoGps(data.respar - 1) As Double

        Dim acolResGps(data.respar - 1) As Double

        For i As Integer = 0 To data.respar - 1
            aVecGps(i) = CDbl(TotalRes.Element(i))
        Next

        Dim acolres1Gps = New Matrix(data.respar - 1, data.resunk - 1)
        For i As Integer = 0 To data.respar - 1
            For j As Integer = 0 To data.resunk - 1
                acolres1Gps.Element(i, j) = data.resa(i, j)
            Next
        Next

        Dim Qvvgps = New Matrix(data.respar - 1, data.respar - 1)
        ' Sum of s²·Ay(AyᵀPAy)⁻¹Ayᵀ and the unknowns' covariance propagated through A and then
        ' Qll. The square roots of its diagonal become data.rescyl.
        Qvvgps = ssgps * (AygpsEl * (AygpsEl.Transpose * pCopy * AygpsEl).CholeskyDecomposition(0.000000000000001).Inverse * AygpsEl.Transpose) + Qll * (acolres1Gps * CxFullm * acolres1Gps.Transpose) * Qll.Transpose

        For i As Integer = 0 To data.respar - 1
            acolResGps(i) = Math.Sqrt(Qvvgps.Element(i, i))
        Next

        Dim QvvL = New Matrix(data.respar - 1, data.respar - 1)
        ' Covariance of the residuals, computed as s²P⁻¹ minus the covariance above.
        QvvL = ssgps * pCopy.CholeskyDecomposition(0.000000000000001).Inverse - Qvvgps

        Dim VlL(data.respar - 1) As Double
        For i As Integer = 0 To data.respar - 1
            ' Negative diagonal values are clamped to 0 so that Math.Sqrt cannot return NaN.
            VlL(i) = Math.Max(QvvL.Element(i, i), 0.0)
            VlL(i) = Math.Sqrt(VlL(i))
        Next

        For i As Integer = 0 To data.respar - 1
            aVecGeoGps(i) = VlL(i)
        Next

        Dim fVecGps(data.respar - 1) As Double
        Dim highGps(data.resunk - 1) As Double
        Dim pximGps(data.resunk - 1) As Double

        'TOTAL VARIANCES
        For k As Integer = 0 To data.resunk - 1
            pximGps(k) = data.rescxdgv(k)
            highGps(k) = 0
            data.resskap22 = ssgps
        Next


        Dim avectaCopyGps(data.respar - 1) As Double
        For i As Integer = 0 To data.respar - 1
            ' Redundancy number r = (1/p − σ²/s²)·p. For example, p = 4, σ = 0.2 and s² = 0.25
            ' give (0.25 − 0.16)·4 = 0.36.
            avectaCopyGps(i) = 1 / (data.resp(i, i)) - ((Math.Pow(acolResGps(i), 2)) / ssgps)
        Next

        Dim stemp3(data.respar - 1) As Object
        For i As Integer = 0 To data.respar - 1
            stemp3(i) = avectaCopyGps(i) * data.resp(i, i)
        Next

        For i As Integer = 0 To data.respar - 1
            fVecGps(i) = CDbl(stemp3(i))
        Next

        Dim residualsMatrixGps As New Vector(data.respar - 1)
        ' Row vector vᵀP, whose elements are multiplied by v below to give each observation's
        ' weighted squared residual.
        residualsMatrixGps = TotalRes.Transpose * pCopy

        Dim smgps As Double
        Dim rmgps As Double

        ' Group variance factor Σ vᵢ(Pv)ᵢ / Σ rᵢ over the first respar1 rows. For example, sums of
        ' 0.9 and 3.6 give 0.25. A zero redundancy sum yields NaN or Infinity.
        If data.respar1 > 0 Then
            For i As Integer = 0 To data.respar1 - 1
                smgps = CDbl(residualsMatrixGps.Element(i) * TotalRes.Element(i)) + smgps
                rmgps = CDbl(fVecGps(i)) + rmgps
            Next
            rmgps = smgps / rmgps
            data.resso1 = rmgps
        End If

        Dim smtri As Double
        Dim rmtri As Double

        ' The respartri group starts after the respar1 rows.
        If data.respartri > 0 Then
            For i As Integer = 0 To data.respartri - 1
                smtri += CDbl(residualsMatrixGps.Element(i + data.respar1) * TotalRes.Element(i + data.respar1))
                rmtri += fVecGps(i + data.respar1)
            Next
            rmtri = smtri / rmtri
            data.resso2 = rmtri
        End If

        Dim smgnss As Double
        Dim rmgnss As Double

        ' The GNSS group occupies the last respargps rows, after both other groups.
        If data.respargps > 0 Then
            For i As Integer = 0 To data.respargps - 1
                smgnss += CDbl(residualsMatrixGps.Element(i + data.respar1 + data.respartri) * TotalRes.Element(i + data.respar1 + data.respartri))
                rmgnss += fVecGps(i + data.respar1 + data.respartri)
            Next
            rmgnss = smgnss / rmgnss
            data.resso3 = rmgnss
        End If

        'Sintelestis Omkapa h gpshwn
        data.resgrp1 = data.resskap22
        data.resgrp2 = 0

        data.resCxobs = pximGps
        data.resCxc = highGps
        data.resRedud = fVecGps
        data.resxa = aXa

        For i As Integer = 0 To data.respar - 1
            TotalRes.Element(i) = CDbl(aVecGps(i))
        Next

        data.resvkapl = aVecGps
        data.rescvl = aVecGeoGps
        data.rescyl = acolResGps

        'vectormodel param
        Try

            ' One, two or three auxiliary parameters are read according to the model option,
            ' matching the design columns built in NadiaforesGps.
            If ProjectOptions.UsedGpsLevellingModel = 0 Then
                data.resGMODEL1 = UxGeoSum.Element(0, 0)
            ElseIf ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsOnly Then
                data.resGMODEL1 = UxGeoSum.Element(0, 0)
                data.resGMODEL2 = UxGeoSum.Element(1, 0)
            Else
                data.resGMODEL1 = UxGeoSum.Element(0, 0)
                data.resGMODEL2 = UxGeoSum.Element(1, 0)
                data.resGMODEL3 = UxGeoSum.Element(2, 0)
            End If

        Catch ex As Exception
            Exit Sub
        End Try

        ' GNSS() runs last, after every result array has been stored in data.
        GNSS()

    End Sub

End Class
