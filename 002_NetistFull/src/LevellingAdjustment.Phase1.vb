' Loads stations and three kinds of height-difference observations (spirit levelling,
' trigonometric levelling and GPS levelling) from the project tables into the shared data arrays.
' It then builds a weighted least-squares system for the station heights. The Fill routines must
' run before AdjustPhase1, which reads the counts and arrays they set. AdjustPhase1 stacks the
' observations in a fixed order (spirit, then trigonometric, then GPS) into one weight matrix, one
' pair of station-name lists and one observation vector. It forms the design matrix, the normal
' matrix and the right-hand vector, then passes control to a later routine chosen by
' data.residentdesm and the GPS levelling model option.
Imports System.Math
Imports MatLibO
Partial Public Class LevellingAdjustment

    'Dodos and netist options

    Dim gpfill As Boolean

    ''' <summary>
    ''' Timer that AdjustPhase1 starts and stops around its matrix-building steps, so the
    ''' MultiplyAccFalse decision between them is not timed.
    ''' </summary>
    Dim stp As System.Diagnostics.Stopwatch

    ''' <summary>
    ''' Copies every non-deleted station into parallel arrays indexed alike: name, current height,
    ''' weight value and known flag.
    ''' </summary>
    Private Sub FillStations()

        ' Counts the rows first because the arrays are sized before filling. Both loops skip
        ' deleted rows, so index h stays aligned with the count. With no stations, ReDim to -1
        ' gives empty arrays.
        Dim ncount As Integer
        For Each rws As NetistDb.Station1DRow In _prj.DatabaseData.Stations.Rows
            If rws.RowState <> DataRowState.Deleted Then
                ncount += 1
            End If

        Next

        Dim h As Integer = 0
        ReDim data.respoints(ncount - 1)
        ReDim data.respross(ncount - 1)
        ReDim data.resw(ncount - 1)
        ReDim data.resref(ncount - 1)
        data.resunk = ncount
        For Each h2a As NetistDb.Station1DRow In _prj.DatabaseData.Stations.Rows
            If h2a.RowState = DataRowState.Deleted Then
                Continue For
            End If
            data.respoints(h) = h2a.Name
            data.respross(h) = h2a.Height
            ' A known station without a standard deviation gets 0.000001, a known one with a value
            ' gets that value, and an unknown station gets 0.
            If h2a.HeightSd Is Nothing And h2a.Known Then
                data.resw(h) = 0.000001
            ElseIf h2a.HeightSd IsNot Nothing And h2a.Known Then
                data.resw(h) = h2a.HeightSd
            Else
                data.resw(h) = 0.0
            End If
            ' resref is 1 for known stations and 0 for the rest.
            data.resref(h) = If(h2a.Known = True, 1, 0)
            h += 1
        Next

    End Sub
    ''' <summary>
    ''' Fills the spirit levelling arrays from the selected rows only. Each observation stores its
    ''' from and to station names, its value and its LevellingSd.
    ''' </summary>
    Private Sub FillSpiritLevelling()

        Dim b As NetistDb.LevellingSetTable = _prj.DatabaseData.SpiritLevelling
        Dim h1 As NetistDb.Stations1DTable = _prj.DatabaseData.Stations

        ' The filter "column=1" keeps rows flagged as selected, and CurrentRows leaves out deleted
        ' rows.
        Dim selector As String = b.ColumnSelected.ColumnName + "=1"

        Dim Selection As ICollection(Of NetistDb.LevellingSetRow) = b.Select(selector, "", DataViewRowState.CurrentRows)
        data.respar1 = Selection.Count

        ReDim data.ress12(Selection.Count - 1)
        ReDim data.ress21(Selection.Count - 1)

        ReDim data.resy1(Selection.Count - 1)

        ReDim data.resL(Selection.Count - 1)

        For h2 = 0 To Selection.Count - 1

            Dim index1 As NetistDb.Station1DRow = Selection(h2).AtStation
            Dim index2 As NetistDb.Station1DRow = Selection(h2).TargetStation

            data.ress12(h2) = index1.Name
            data.ress21(h2) = index2.Name

            data.resy1(h2) = Selection(h2).LevellingValue

            ' resL is read in AdjustPhase1 either as a standard deviation or as a length factor,
            ' depending on UsedLevellingSdType.
            data.resL(h2) = Selection(h2).LevellingSd

        Next

    End Sub

    ''' <summary>
    ''' Fills the trigonometric levelling arrays from the selected rows. Each row's distance, zenith
    ''' and heights are reduced to one height difference and its variance.
    ''' </summary>
    Private Sub FillTrigonometricLevelling()


        Dim b As NetistDb.TotalStationSetTable = _prj.DatabaseData.TrigLevelling
        Dim h1 As NetistDb.Stations1DTable = _prj.DatabaseData.Stations

        Dim selector As String = b.ColumnSelected.ColumnName + "=1"

        Dim Selection As ICollection(Of NetistDb.TotalStationSetRow) = b.Select(selector, "", DataViewRowState.CurrentRows)
        data.respartri = Selection.Count

        ReDim data.ress11(Selection.Count - 1)
        ReDim data.ress22(Selection.Count - 1)

        ReDim data.resytri(Selection.Count - 1)

        ReDim data.resstdtri(Selection.Count - 1)

        For h3 = 0 To Selection.Count - 1

            Dim index1 As NetistDb.Station1DRow = Selection(h3).AtStation
            Dim index2 As NetistDb.Station1DRow = Selection(h3).TargetStation

            data.ress11(h3) = index1.Name
            data.ress22(h3) = index2.Name

            With Selection(h3)


                ' dif1(0) is the height difference and dif1(1) its variance (not a standard
                ' deviation). AdjustPhase1 weights with it directly.
                Dim dif1 As Double() = CreateTrigonometricDifference(.DistanceValue.Value, .DistanceSd.Value, .ZenithValue.Value, .ZenithSd.Value, .InstrumentHeight, .TargetHeight)

                data.resytri(h3) = dif1(0)
                data.resstdtri(h3) = dif1(1)

            End With

        Next

    End Sub


    ''' <summary>
    ''' Fills the GPS levelling arrays. Each height difference is DhValue minus DNValue. The
    ''' positions of both end stations are also stored in degrees, either converted through the
    ''' project projection or read straight from the coordinates.
    ''' </summary>
    Private Sub FillGpsLevelling()


        Dim b As NetistDb.GpsLevellingSetTable = _prj.DatabaseData.GpsLevelling
        Dim h1 As NetistDb.Stations1DTable = _prj.DatabaseData.Stations

        Dim selector As String = b.ColumnSelected.ColumnName + "=1"

        Dim Selection As ICollection(Of NetistDb.GpsLevellingSetRow) = b.Select(selector, "", DataViewRowState.CurrentRows)
        data.respargps = Selection.Count

        ReDim data.resS1gps(Selection.Count - 1)
        ReDim data.resS2gps(Selection.Count - 1)

        ReDim data.resygps(Selection.Count - 1)
        ReDim data.resstdgps(Selection.Count - 1)

        ReDim data.resfi1(Selection.Count - 1)
        ReDim data.resfi2(Selection.Count - 1)
        ReDim data.reslamda1(Selection.Count - 1)
        ReDim data.reslamda2(Selection.Count - 1)
        ReDim data.resH1gps(Selection.Count - 1)

        Dim ProjectOptions1 As NetistOptions = _prj.ProjectOptions
        Dim proj As ProjectionFormulas.ProjectionFormula = ProjectOptions1.UsedProjection.GetProjectionFormula(ProjectOptions1.UsedEllipsoid.CreateEllipsoidObject)

        Dim Projected As Boolean = (ProjectOptions1.UsedCoordinateType = NetistOptions.CoordinateType.Projected)

        ' Radians-to-degrees factor for the projection results.
        Dim tde As Double = 180 / PI

        For h4 = 0 To Selection.Count - 1

            Dim index1 As NetistDb.Station1DRow = Selection(h4).AtStation
            Dim index2 As NetistDb.Station1DRow = Selection(h4).TargetStation

            data.resS1gps(h4) = index1.Name
            data.resS2gps(h4) = index2.Name

            data.resygps(h4) = (Selection(h4).DhValue - Selection(h4).DNValue)
            ' Combines both standard deviations as a root sum of squares, treating them as
            ' independent. For example, 0.03 and 0.04 give 0.05.
            data.resstdgps(h4) = Sqrt(Selection(h4).DhSd ^ 2 + Selection(h4).DNSd ^ 2)

            data.resH1gps = data.resygps


            ' For projected coordinates the reverse projection is given Coordinate2 then
            ' Coordinate1, and its two results are scaled to degrees. Otherwise Coordinate1 and
            ' Coordinate2 are stored unchanged.
            If Projected = True Then
                Dim arr1 As Double() = proj.ReverseFunction(index1.Coordinate2, index1.Coordinate1)

                data.resfi1(h4) = arr1(0) * tde
                data.reslamda1(h4) = arr1(1) * tde

                arr1 = proj.ReverseFunction(index2.Coordinate2, index2.Coordinate1)

                data.resfi2(h4) = arr1(0) * tde
                data.reslamda2(h4) = arr1(1) * tde

            Else

                data.resfi1(h4) = index1.Coordinate1
                data.reslamda1(h4) = index1.Coordinate2
                data.resfi2(h4) = index2.Coordinate1
                data.reslamda2(h4) = index2.Coordinate2

            End If

            ' gpfill becomes True only when rows exist and a GPS levelling model is chosen;
            ' AdjustPhase1 resets it from the count anyway.
            If Selection.Count > 0 And ProjectOptions.UsedGpsLevellingModel <> NetistOptions.GpsLevellingModelType.None Then
                gpfill = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reduces a slope distance and zenith angle in gon to a height difference corrected with a
    ''' spherical angle. It also returns the propagated variance.
    ''' </summary>
    Private Function CreateTrigonometricDifference(ByVal distance As Double, ByVal distanceSd As Double, ByVal zenith As Double, ByVal zenithSd As Double, ByVal ih As Double, ByVal th As Double) As Double()

        Dim erg(1) As Double

        ' Gon to radians: 200 gon is pi, so 100 gon becomes pi/2.
        zenith = zenith * PI / 200
        zenithSd = zenithSd * PI / 200

        ' Kampula is half the central angle that the horizontal distance subtends on a sphere of
        ' radius 6371000.
        Dim Kampula As Double = distance * Sin(zenith) / (2 * 6371000)

        ' Example: distance 100, zenith 100 gon, ih 1.5, th 1.3. Kampula is about 7.85e-6, the
        ' cosine term gives about 7.85e-6, and erg(0) is about 0.2000078.
        erg(0) = distance * Cos(zenith - Kampula) / Cos(Kampula) + (ih - th)
        ' Variance from the distance and zenith terms; the zenith standard deviation is already in
        ' radians here.
        erg(1) = (distanceSd ^ 2 * Cos(zenith) ^ 2) + zenithSd ^ 2 * Sin(zenith) ^ 2 * (distance ^ 2)

        Return erg

    End Function

    ''' <summary>
    ''' Builds the combined weighted system for all observation types, checks that every station is
    ''' observed, forms the normal equations and dispatches to the selected adjustment routine.
    ''' </summary>
    Private Sub AdjustPhase1()

        stp.Start()

        'Spirit levelling equations

        Dim weights(data.respar1 - 1, data.respar1 - 1) As Double

        ' StandardDeviation weighting uses 1/(sd²·variance). Otherwise resL acts as a length
        ' factor: with accuracy 0.002, resL 4 and variance 1, the weight is 1/(0.000004·4) =
        ' 62500.
        If ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.StandardDeviation Then
            For i10 = 0 To data.respar1 - 1
                weights(i10, i10) = 1 / (data.resL(i10) ^ 2 * ProjectOptions.AprioriVariances.LevellingVariance)
            Next
        Else
            For i10 = 0 To data.respar1 - 1
                weights(i10, i10) = 1 / (ProjectOptions.LevellingAccuracy ^ 2 * (data.resL(i10)) * ProjectOptions.AprioriVariances.LevellingVariance)
            Next

        End If

        'Trigonometric height difference condition equation

        Dim weights1(data.respartri - 1, data.respartri - 1) As Double
        For i5 = 0 To data.respartri - 1
            For i6 = 0 To data.respartri - 1
                weights1(i5, i6) = 0.0
            Next
        Next

        For i8 = 0 To data.respartri - 1
            ' resstdtri already holds a variance, so it is not squared here, unlike the GPS
            ' weights.
            weights1(i8, i8) = 1 / (ProjectOptions.AprioriVariances.TrigonometricVariance * data.resstdtri(i8))
        Next

        'GpsLevelling condition equation

        If data.respargps = 0 Then
            ' gpfill is reset here from the GPS count alone, overriding the value set in
            ' FillGpsLevelling.
            gpfill = False
        Else
            gpfill = True
        End If

        Dim weights2(data.respargps - 1, data.respargps - 1) As Double

        For i11 = 0 To data.respargps - 1
            ' GPS weights are 1/(variance·sd²).
            weights2(i11, i11) = 1 / (ProjectOptions.AprioriVariances.GpsLevellingVariance * (data.resstdgps(i11)) ^ 2)
        Next


        ' Total observations, laid out as spirit rows 0..respar1-1, then trigonometric rows, then
        ' GPS rows. resp, ress1, ress2 and resy all follow this layout.
        data.respar = data.respartri + data.respar1 + data.respargps

        Dim resp(data.respar - 1, data.respar - 1) As Double

        For i1 = 0 To data.respar - 1
            For i2 = 0 To data.respar - 1
                resp(i1, i2) = 0.0
            Next
        Next


        ' resp is diagonal, so each block's weights go on its own stretch of the diagonal.
        For i14 = 0 To data.respar1 - 1
            resp(i14, i14) = weights(i14, i14)
        Next

        For i16 = 0 To data.respartri - 1
            resp(i16 + data.respar1, i16 + data.respar1) = weights1(i16, i16)
        Next

        For i45 = 0 To data.respargps - 1
            resp(i45 + data.respartri + data.respar1, i45 + data.respartri + data.respar1) = weights2(i45, i45)
        Next

        Dim ress1(data.respar - 1) As String
        Dim ress2(data.respar - 1) As String

        For i17 = 0 To data.respar1 - 1
            ress1(i17) = data.ress12(i17)
            ress2(i17) = data.ress21(i17)
        Next
        For i18 = 0 To data.respartri - 1
            ress1(i18 + data.respar1) = data.ress11(i18)
            ress2(i18 + data.respar1) = data.ress22(i18)
        Next

        For i46 = 0 To data.respargps - 1
            ress1(i46 + data.respar1 + data.respartri) = data.resS1gps(i46)
            ress2(i46 + data.respar1 + data.respartri) = data.resS2gps(i46)
        Next


        Dim resy(data.respar - 1) As Double
        For i19 = 0 To data.respar1 - 1
            resy(i19) = data.resy1(i19)
        Next
        For i21 = 0 To data.respartri - 1
            resy(i21 + data.respar1) = data.resytri(i21)
        Next
        For i49 = 0 To data.respargps - 1
            resy(i49 + data.respartri + data.respar1) = data.resygps(i49)
        Next

        'Return values
        data.resy = resy
        data.ress1 = ress1
        data.ress2 = ress2
        data.resp = resp


        ' Each station must appear as a from or to station in at least one observation. The first
        ' one that does not triggers a message and ends the method before the normal matrix is
        ' built; resy, ress1, ress2 and resp are already stored by then.
        Dim existarraypp(data.resunk - 1) As Boolean

        For ref1 = 0 To data.resunk - 1

            existarraypp(ref1) = False
            For ref2 = 0 To data.respar - 1
                If data.respoints(ref1) = data.ress1(ref2) Or data.respoints(ref1) = data.ress2(ref2) Then
                    existarraypp(ref1) = True
                    Exit For
                End If

            Next
            If existarraypp(ref1) = False Then
                MessageBox.Show("Station with name " + data.respoints(ref1) + " is not related to any observation." & vbCrLf & "Remove or make sure its connected to an observation.", "Critical", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

        Next

        Dim esyn1(data.respar - 1) As Double
        Dim esyn2(data.respar - 1) As Double
        Dim estim(data.respar - 1) As Double

        ' Computed height difference per observation, to-station height minus from-station height.
        ' An unmatched name leaves that height 0, and with duplicate names the last match wins.
        For iw = 0 To data.respar - 1


            For iw1 = 0 To data.resunk - 1
                If data.ress1(iw) = data.respoints(iw1) Then
                    esyn1(iw) = data.respross(iw1)
                End If

                If data.ress2(iw) = data.respoints(iw1) Then
                    esyn2(iw) = data.respross(iw1)
                End If

                estim(iw) = esyn2(iw) - esyn1(iw)
            Next
        Next

        Dim wsy(data.respar - 1) As Double

        For i22 = 0 To data.respar - 1
            ' Reduced observation: observed minus computed. It becomes data.resb.
            wsy(i22) = data.resy(i22) - estim(i22)
            wsy(i22) = wsy(i22)
        Next

        'desing matrix
        Dim resa(data.respar - 1, data.resunk - 1) As Double
        ' Each design row has -1 for the from station and +1 for the to station. Because of the
        ' ElseIf, an observation whose from and to names match gets only -1.
        For i23 = 0 To data.respar - 1
            For i24 = 0 To data.resunk - 1
                If data.respoints(i24) = data.ress1(i23) Then
                    resa(i23, i24) = -1.0
                ElseIf data.respoints(i24) = data.ress2(i23) Then
                    resa(i23, i24) = 1.0
                Else
                    resa(i23, i24) = 0.0
                End If
            Next
        Next

        stp.Stop()

        ' MultiplyAccFalse is cleared unless every observation is spirit levelling weighted by
        ' length.
        If Not (data.respar = data.respar1 And ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.Length) Then
            data.MultiplyAccFalse = False
        End If

        stp.Start()

        'Normal
        Dim resAt(data.respar - 1, data.resunk - 1) As Double

        Dim resN(data.resunk - 1, data.resunk - 1) As Double

        ' Forms N = AᵀPA using the diagonal of P. The diagonal sums a²·p. For example, one
        ' observation from station 0 to station 1 with p 4 gives N00 = N11 = 4.
        For i25 = 0 To data.respar - 1
            For i26 = 0 To data.resunk - 1
                resAt(i25, i26) = resa(i25, i26) ^ 2 * data.resp(i25, i25)
            Next
        Next

        For i27 = 0 To data.respar - 1
            For i28 = 0 To data.resunk - 1
                resN(i28, i28) = resN(i28, i28) + resAt(i27, i28)
            Next
        Next


        ' resa1 holds a·p·a for each observation and station pair j<k, so its size grows with
        ' respar·resunk².
        Dim resa1(data.respar - 1, data.resunk - 2, data.resunk - 1) As Double

        For i30 = 0 To data.respar - 1
            For i31 = 0 To data.resunk - 2
                For i32 = i31 + 1 To data.resunk - 1
                    resa1(i30, i31, i32) = resa(i30, i31) * data.resp(i30, i30) * resa(i30, i32)
                Next
            Next
        Next


        ' Off-diagonal terms are summed for j<k and mirrored to keep N symmetric. In the example
        ' above N01 = N10 = -4.
        For i33 = 0 To data.respar - 1
            For i34 = 0 To data.resunk - 2
                For i35 = i34 + 1 To data.resunk - 1
                    resN(i34, i35) = resN(i34, i35) + resa1(i33, i34, i35)
                    resN(i35, i34) = resN(i34, i35)
                Next
            Next
        Next

        'vector

        Dim resu7(data.respar - 1, data.resunk - 1) As Double
        ' Right-hand vector u = AᵀPw, built from per-observation products and then summed over
        ' observations.
        For i36 = 0 To data.respar - 1
            For i37 = 0 To data.resunk - 1
                resu7(i36, i37) = resa(i36, i37) * data.resp(i36, i36) * wsy(i36)
            Next
        Next

        Dim resu(data.resunk - 1) As Double

        For i38 = 0 To data.respar - 1
            For i39 = 0 To data.resunk - 1
                resu(i39) = resu(i39) + resu7(i38, i39)
            Next

        Next


        'Results

        data.resb = wsy
        data.resa = resa
        data.resN = resN
        data.resu = resu

        ' Chooses the next routine from residentdesm values 3, 1 and 4; any other value runs
        ' nothing further. In each case, GPS observations together with a GPS model first run
        ' NadiaforesGps, and the following adjustment runs only if Gpsfailed is False.
        If data.residentdesm = 3 Then 'eleuthero
            'eleuthero
            If gpfill = True AndAlso ProjectOptions.UsedGpsLevellingModel <> NetistOptions.GpsLevellingModelType.None Then

                NadiaforesGps()
                If Gpsfailed = False Then
                    AdjustWithAdiaforesEleuthero()
                End If
            Else
                AdjustPhaseEleuthero()
            End If

        ElseIf data.residentdesm = 1 Then
            'deigmatikes

            If gpfill = True AndAlso ProjectOptions.UsedGpsLevellingModel <> NetistOptions.GpsLevellingModelType.None Then

                NadiaforesGps()
                If Gpsfailed = False Then
                    AdjustWithAdiaforesNormal()
                End If
            Else
                AdjustPhaseNormal()

            End If


        ElseIf data.residentdesm = 4 Then 'levelgps

            If gpfill = True AndAlso ProjectOptions.UsedGpsLevellingModel <> NetistOptions.GpsLevellingModelType.None Then

                NadiaforesGps()
                If Gpsfailed = False Then
                    AdjustWithAdiaforesMerikes()
                End If

            Else
                AdjustPhaseMerikes()
            End If

        End If

    End Sub

End Class
