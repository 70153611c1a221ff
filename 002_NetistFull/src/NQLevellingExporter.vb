' Collects a project's stations and its selected spirit, trigonometric and GPS levelling
' observations into one shared Projdata record, forms the weighted normal equations of a height
' network from them, and writes the normal matrix N (lower triangle) and the right-hand vector u
' to an Excel workbook or a text file. The constructor fills the record once, and later methods
' read only the record, not the database. AdjustPhase1 stacks the three observation groups in a
' fixed order: spirit, then trigonometric, then GPS. It builds weights, misclosures, the design
' matrix, N and u, and when a GPS levelling model is chosen it eliminates that model's parameters
' from N and u. Both export methods read resN and resu, so AdjustPhase1 must run first.
Imports Netist
Imports System.IO
Imports System.Runtime.InteropServices
Imports MatLibO
''' <summary>
''' Every method communicates through the data record, so the arrays filled here must keep their
''' station and observation order between the fill, adjust and export steps.
''' </summary>
Public Class NQLevellingExporter
    '
    'This object is used to export the relevant data from the networks to the munich software of 
    'FIG working group 7.1 and the NQS alternative.
    Private _prj As DodosProject
    ''' <summary>
    ''' Shared record holding the station list, the per-group observation arrays and, after
    ''' AdjustPhase1, the design matrix, weights, misclosures, N and u.
    ''' </summary>
    Private data As Projdata
    Private ProjectOptions As NetistOptions
    ''' <summary>
    ''' Set False when NadiaforesGps starts and True when Nyy cannot be inverted there.
    ''' </summary>
    Private Gpsfailed As Boolean
    Private gpfill As Boolean
    Private adjfailed As Boolean = False
    ''' <summary>
    ''' FillStations runs first because it sets resunk, the station count the later steps size their
    ''' matrices by. The three observation fills do not depend on each other.
    ''' </summary>
    Sub New(ByVal project As DodosProject)
        _prj = project
        data = New Projdata
        ProjectOptions = _prj.ProjectOptions
        Call FillStations()
        Call FillSpiritLevelling()
        Call FillTrigonometricLevelling()
        Call FillGpsLevelling()

    End Sub
    ''' <summary>
    ''' Each check fails only when that observation group is empty and there are also no stations.
    ''' With zero stations, the first empty group shows the warning, sets adjfailed and returns
    ''' False. With at least one station, the method returns True even when every group is empty.
    ''' </summary>
    Public Function checkingDB() As Boolean
        If data.respar1 = 0 And data.resunk = 0 Then
            MessageBox.Show("Insert enough data to continue!", "Error " + _prj.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            adjfailed = True
            Return False
        End If
        If data.respartri = 0 And data.resunk = 0 Then
            MessageBox.Show("Insert enough data to continue!", "Error " + _prj.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            adjfailed = True
            Return False
        End If
        If data.respargps = 0 And data.resunk = 0 Then
            MessageBox.Show("Insert enough data to continue!", "Error " + _prj.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            adjfailed = True
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies every non-deleted station into parallel arrays indexed alike: names, heights, weights
    ''' and a 1/0 known flag. This index becomes the column of the station in the design matrix and
    ''' the row of N and u.
    ''' </summary>
    Private Sub FillStations()
        Dim stationcount As Integer
        ' The first pass only counts live rows so the arrays can be sized exactly. With zero
        ' stations, ReDim to -1 gives empty arrays and resunk becomes 0.
        For Each sta As NetistDb.Station1DRow In _prj.DatabaseData.Stations.Rows
            If sta.RowState <> DataRowState.Deleted Then
                stationcount += 1
            End If
        Next
        Dim stationCounter As Integer = 0
        ReDim data.respoints(stationcount - 1)
        ReDim data.respross(stationcount - 1)
        ReDim data.resw(stationcount - 1)
        ReDim data.resref(stationcount - 1)
        data.resunk = stationcount
        For Each sta As NetistDb.Station1DRow In _prj.DatabaseData.Stations.Rows
            If sta.RowState <> DataRowState.Deleted Then
                data.respoints(stationCounter) = sta.Name
                data.respross(stationCounter) = sta.Height
                Dim heightSd As Double? = sta.HeightSd
                ' A known station without a height sd gets 0.000001, a known station with one gets
                ' that sd, and an unknown station gets 0, whatever its sd.
                If Not heightSd.HasValue And sta.Known = True Then
                    data.resw(stationCounter) = 0.000001
                ElseIf heightSd.HasValue And sta.Known = True Then
                    data.resw(stationCounter) = heightSd.Value
                Else
                    data.resw(stationCounter) = 0
                End If
                If sta.Known = True Then
                    data.resref(stationCounter) = 1
                Else
                    data.resref(stationCounter) = 0
                End If
                stationCounter += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores, for each selected spirit levelling row, the from and to station names, the measured
    ''' height difference and the LevellingSd value in four arrays that share one index.
    ''' </summary>
    Private Sub FillSpiritLevelling()
        Dim slTab As NetistDb.LevellingSetTable = _prj.DatabaseData.SpiritLevelling
        Dim stationTab As NetistDb.Stations1DTable = _prj.DatabaseData.Stations
        ' Only current (not deleted) rows whose Selected column equals 1 are exported, and respar1
        ' counts just those rows.
        Dim slRows As ICollection(Of NetistDb.LevellingSetRow) = slTab.Select(slTab.ColumnSelected.ColumnName + "=1", "", DataViewRowState.CurrentRows)
        data.respar1 = slRows.Count
        ReDim data.ress12(slRows.Count - 1)
        ReDim data.ress21(slRows.Count - 1)
        ReDim data.resy1(slRows.Count - 1)
        ReDim data.resL(slRows.Count - 1)
        For i = 0 To slRows.Count - 1
            Dim tmp1 As NetistDb.Station1DRow = slRows.ElementAtOrDefault(i).AtStation
            Dim tmp2 As NetistDb.Station1DRow = slRows.ElementAtOrDefault(i).TargetStation
            data.ress12(i) = tmp1.Name
            data.ress21(i) = tmp2.Name
            data.resy1(i) = slRows.ElementAtOrDefault(i).LevellingValue
            ' AdjustPhase1 reads this value either as a standard deviation or as the factor
            ' multiplied by the accuracy squared, depending on the levelling weight type.
            data.resL(i) = slRows.ElementAtOrDefault(i).LevellingSd
        Next

    End Sub
    ''' <summary>
    ''' Turns each selected trigonometric row into a height difference and its variance, using
    ''' CreateTrigonometricDifference, and stores them with the station names.
    ''' </summary>
    Private Sub FillTrigonometricLevelling()
        Dim tlTab As NetistDb.TotalStationSetTable = _prj.DatabaseData.TrigLevelling
        Dim stationTab As NetistDb.Stations1DTable = _prj.DatabaseData.Stations
        Dim tlRows As ICollection(Of NetistDb.TotalStationSetRow) = tlTab.Select(tlTab.ColumnSelected.ColumnName + "=1", "", DataViewRowState.CurrentRows)
        data.respartri = tlRows.Count
        ReDim data.ress11(tlRows.Count - 1)
        ReDim data.ress22(tlRows.Count - 1)
        ReDim data.resytri(tlRows.Count - 1)
        ReDim data.resstdtri(tlRows.Count - 1)

        For i = 0 To tlRows.Count - 1
            Dim tmp1 As NetistDb.Station1DRow = tlRows.ElementAtOrDefault(i).AtStation
            Dim tmp2 As NetistDb.Station1DRow = tlRows.ElementAtOrDefault(i).TargetStation
            data.ress11(i) = tmp1.Name
            data.ress22(i) = tmp2.Name
            With tlRows.ElementAtOrDefault(i)
                ' The distance, the zenith and their sds are read through .Value, so every
                ' selected row must have all four set.
                Dim tmp As Double() = CreateTrigonometricDifference(.DistanceValue.Value, .DistanceSd.Value, .ZenithValue.Value, .ZenithSd.Value, .InstrumentHeight, .TargetHeight)
                data.resytri(i) = tmp(0)
                data.resstdtri(i) = tmp(1)
            End With
        Next
    End Sub
    ''' <summary>
    ''' For each selected GPS levelling row, stores the station names, an observed height difference
    ''' and its sd, and the latitude and longitude of both ends in degrees.
    ''' </summary>
    Private Sub FillGpsLevelling()
        Dim glTab As NetistDb.GpsLevellingSetTable = _prj.DatabaseData.GpsLevelling
        Dim stationTab As NetistDb.Stations1DTable = _prj.DatabaseData.Stations
        Dim glRows As ICollection(Of NetistDb.GpsLevellingSetRow) = glTab.Select(glTab.ColumnSelected.ColumnName + "=1", "", DataViewRowState.CurrentRows)
        data.respargps = glRows.Count
        ReDim data.resS1gps(glRows.Count - 1)
        ReDim data.resS2gps(glRows.Count - 1)
        ReDim data.resygps(glRows.Count - 1)
        ReDim data.resstdgps(glRows.Count - 1)
        ReDim data.resfi1(glRows.Count - 1)
        ReDim data.resfi2(glRows.Count - 1)
        ReDim data.reslamda1(glRows.Count - 1)
        ReDim data.reslamda2(glRows.Count - 1)
        ReDim data.resH1gps(glRows.Count - 1)


        Dim options As NetistOptions = _prj.ProjectOptions
        ' The projection formula is built from the project's ellipsoid. It is used only when
        ' coordinates are projected.
        Dim ProjectionFormula As ProjectionFormulas.ProjectionFormula = options.UsedProjection.GetProjectionFormula(options.UsedEllipsoid.CreateEllipsoidObject)
        Dim IsProjected As Boolean = options.UsedCoordinateType = NetistOptions.CoordinateType.Projected
        Dim rho As Double = 180 / Math.PI


        Dim tmp1 As NetistDb.Station1DRow
        Dim tmp2 As NetistDb.Station1DRow
        For i = 0 To glRows.Count - 1
            tmp1 = glRows.ElementAtOrDefault(i).AtStation
            tmp2 = glRows.ElementAtOrDefault(i).TargetStation
            data.resS1gps(i) = tmp1.Name
            data.resS2gps(i) = tmp2.Name
            ' The observation is the ellipsoidal height difference minus the geoid difference
            ' (DhValue minus DNValue).
            data.resygps(i) = glRows.ElementAtOrDefault(i).DhValue - glRows.ElementAtOrDefault(i).DNValue
            ' Root sum of squares of the two sds. For example, 0.003 and 0.004 give 0.005.
            data.resstdgps(i) = Math.Sqrt((glRows.ElementAtOrDefault(i).DhSd) ^ 2 + (glRows.ElementAtOrDefault(i).DNSd) ^ 2)
            ' Assigns the array reference itself, so resH1gps and resygps are the same array, and
            ' NadiaforesGps reads GPS height differences through it.
            data.resH1gps = data.resygps
            If IsProjected Then
                ' Coordinate2 is passed as the easting first. The reverse projection returns
                ' latitude and longitude in radians, which rho turns into degrees.
                Dim geocentric As Double() = ProjectionFormula.ReverseFunction(tmp1.Coordinate2, tmp1.Coordinate1) 'X is Easting
                data.resfi1(i) = geocentric(0) * rho
                data.reslamda1(i) = geocentric(1) * rho
                geocentric = ProjectionFormula.ReverseFunction(tmp2.Coordinate2, tmp2.Coordinate1)
                data.resfi2(i) = geocentric(0) * rho
                data.reslamda2(i) = geocentric(1) * rho
            Else
                ' For geographic coordinates, Coordinate1 is taken as latitude and Coordinate2 as
                ' longitude, unchanged.
                data.resfi1(i) = tmp1.Coordinate1
                data.reslamda1(i) = tmp1.Coordinate2
                data.resfi2(i) = tmp2.Coordinate1
                data.reslamda2(i) = tmp2.Coordinate2
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns a two-element array: index 0 is the height difference including instrument and
    ''' target heights, and index 1 is its variance, not its sd.
    ''' </summary>
    Private Function CreateTrigonometricDifference(ByVal distance As Double, ByVal distanceSd As Double, ByVal zenith As Double, ByVal zenithSd As Double, ByVal ih As Double, ByVal th As Double) As Double()
        Dim tmp As Double() = New Double(1) {}

        ' Zenith and its sd are in gon (400 per circle). The earth curvature term is the one the
        ' adjustment uses (LevellingAdjustment.Phase1.vb), so the exported equations are those solved.
        zenith *= Math.PI / 200
        zenithSd *= Math.PI / 200
        ' k is the curvature angle over a mean earth radius of 6371000 m. For a 1000 m distance at
        ' 100 gon (horizontal), k = 1000/12742000 ≈ 7.85e-5 rad, so the height difference is about
        ' 1000·sin(k) ≈ 0.0785 m plus ih − th.
        Dim k As Double = distance * Math.Sin(zenith) / (2 * 6371000)
        tmp(0) = distance * Math.Cos(zenith - k) / Math.Cos(k) + (ih - th)
        ' Variance propagation with the zenith sd in radians: σd²·cos²z + σz²·sin²z·d². At 100 gon
        ' the first term vanishes, so only the zenith term remains. Because the result is already
        ' squared, AdjustPhase1 divides by it without squaring.
        tmp(1) = distanceSd ^ 2 * (Math.Cos(zenith)) ^ 2 + zenithSd ^ 2 * (Math.Sin(zenith)) ^ 2 * distance ^ 2
        Return tmp
    End Function

    ''' <summary>
    ''' Builds the weighted least-squares system for station heights: weights P, misclosures b,
    ''' design matrix A, N = AᵀPA and u = AᵀPb. Observation rows run spirit first, then
    ''' trigonometric, then GPS.
    ''' </summary>
    Public Sub AdjustPhase1()

        Dim cpfmat1(data.respar1 - 1, data.respar1 - 1) As Double
        ' In StandardDeviation mode the weight is 1/(sd²·variance). Otherwise it is
        ' 1/(accuracy²·resL·variance). For example, an accuracy of 0.001, a resL of 2 and a
        ' variance of 1 give 1/(2e-6) = 500000.
        If ProjectOptions.UsedLevellingSdType = NetistOptions.LevellingWeightType.StandardDeviation Then
            For i = 0 To data.respar1 - 1
                cpfmat1(i, i) = 1 / (data.resL(i) ^ 2 * ProjectOptions.AprioriVariances.LevellingVariance)
            Next
        Else
            For i = 0 To data.respar1 - 1
                cpfmat1(i, i) = 1 / (ProjectOptions.LevellingAccuracy ^ 2 * data.resL(i) * ProjectOptions.AprioriVariances.LevellingVariance)
            Next
        End If

        Dim cpfmat2(data.respartri - 1, data.respartri - 1) As Double
        For i = 0 To data.respartri - 1
            For J = 0 To data.respartri - 1
                cpfmat2(i, J) = 0.0
            Next
        Next

        For i = 0 To data.respartri - 1
            ' resstdtri already holds a variance, so it is not squared here, unlike the spirit and
            ' GPS weights.
            cpfmat2(i, i) = 1 / (ProjectOptions.AprioriVariances.TrigonometricVariance * data.resstdtri(i))
        Next
        If data.respargps = 0 Then
            gpfill = False
        Else
            gpfill = True
        End If
        Dim cpfmat3(data.respargps - 1, data.respargps - 1) As Double
        For i = 0 To data.respargps - 1
            cpfmat3(i, i) = 1 / (ProjectOptions.AprioriVariances.GpsLevellingVariance * (data.resstdgps(i)) ^ 2)
        Next

        ' Block offsets into the stacked system. With 3 spirit, 2 trigonometric and 1 GPS
        ' observation, the rows are 0–2, 3–4 and 5, and P is a 6×6 diagonal.
        data.respar = data.respartri + data.respar1 + data.respargps
        Dim cpfMatRes(data.respar - 1, data.respar - 1) As Double
        For i = 0 To data.respar - 1
            For J = 0 To data.respar - 1
                cpfMatRes(i, J) = 0.0
            Next
        Next
        For i = 0 To data.respar1 - 1
            cpfMatRes(i, i) = cpfmat1(i, i)
        Next

        For i = 0 To data.respartri - 1
            cpfMatRes(i + data.respar1, i + data.respar1) = cpfmat2(i, i)
        Next
        For i = 0 To data.respargps - 1
            cpfMatRes(i + data.respartri + data.respar1, i + data.respartri + data.respar1) = cpfmat3(i, i)
        Next

        ' The from and to names are stacked in the same row order as the weights, so row i of
        ' every later array refers to the same observation.
        Dim ress1(data.respar - 1) As String
        Dim ress2(data.respar - 1) As String

        For i = 0 To data.respar1 - 1
            ress1(i) = data.ress12(i)
            ress2(i) = data.ress21(i)
        Next

        For i = 0 To data.respartri - 1
            ress1(i + data.respar1) = data.ress11(i)
            ress2(i + data.respar1) = data.ress22(i)
        Next
        For i = 0 To data.respargps - 1
            ress1(i + data.respar1 + data.respartri) = data.resS1gps(i)
            ress2(i + data.respar1 + data.respartri) = data.resS2gps(i)
        Next

        Dim resy(data.respar - 1) As Double
        For i = 0 To data.respar1 - 1
            resy(i) = data.resy1(i)
        Next
        For i = 0 To data.respartri - 1
            resy(i + data.respar1) = data.resytri(i)
        Next
        For i = 0 To data.respargps - 1
            resy(i + data.respartri + data.respar1) = data.resygps(i)
        Next
        data.resy = resy
        data.ress1 = ress1
        data.ress2 = ress2
        data.resp = cpfMatRes

        ' Every station must appear as the from or to end of some observation. Otherwise a warning
        ' is shown and the method returns before resb, resa, resN and resu are set by this call.
        Dim CheckVct As Boolean()
        ReDim CheckVct(data.resunk - 1)
        For i = 0 To data.resunk - 1
            CheckVct(i) = False
            For J = 0 To data.respar - 1
                If data.respoints(i) = data.ress1(J) Or data.respoints(i) = data.ress2(J) Then
                    CheckVct(i) = True
                    Exit For
                End If
            Next
            If CheckVct(i) = False Then
                MessageBox.Show("Station with name " + data.respoints(i) + " is not related to any observation." + ControlChars.NewLine + "Remove or make sure its connected to an observation.", "Critcal", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Next

        ' Computes the height difference implied by the current station heights for each
        ' observation. A name with no matching station leaves its height at 0. With duplicate
        ' names, the last match wins.
        Dim resH As Double() = New Double(data.respar - 1) {}
        Dim Y1 As Double() = New Double(data.respar - 1) {}
        Dim Y2 As Double() = New Double(data.respar - 1) {}
        For i = 0 To data.respar - 1
            For J = 0 To data.resunk - 1
                If data.ress1(i) = data.respoints(J) Then
                    Y1(i) = data.respross(J)
                End If
                If data.ress2(i) = data.respoints(J) Then
                    Y2(i) = data.respross(J)
                End If
                resH(i) = Y2(i) - Y1(i)
            Next
        Next
        ' Misclosure b = observed − computed. For example, an observed 1.250 against station
        ' heights that differ by 1.243 gives b = 0.007.
        Dim b As Double() = New Double(data.respar - 1) {}
        For i = 0 To data.respar - 1
            b(i) = data.resy(i) - resH(i)
            b(i) = b(i)
        Next

        ' Each row has −1 in the from station's column and +1 in the to station's column. Because
        ' of the ElseIf, a station that is both the from and the to end gets only −1.
        Dim a(data.respar - 1, data.resunk - 1) As Double

        For i = 0 To data.respar - 1
            For J = 0 To data.resunk - 1
                If data.respoints(J) = data.ress1(i) Then
                    a(i, J) = -1
                ElseIf data.respoints(J) = data.ress2(i) Then
                    a(i, J) = 1
                Else
                    a(i, J) = 0
                End If

            Next
        Next
        Dim coef2(data.respar - 1, data.resunk - 1) As Double
        Dim ResN(data.resunk - 1, data.resunk - 1) As Double

        ' The diagonal of N adds a²·p over all rows. For a single observation A→B with p = 4, N
        ' becomes [[4, −4], [−4, 4]].
        For i = 0 To data.respar - 1
            For J = 0 To data.resunk - 1
                coef2(i, J) = a(i, J) ^ 2 * data.resp(i, i)
            Next
        Next

        For i = 0 To data.respar - 1
            For J = 0 To data.resunk - 1
                ResN(J, J) = ResN(J, J) + coef2(i, J)
            Next
        Next

        ' The upper off-diagonal products are summed and mirrored into the lower triangle, so N
        ' stays symmetric. With one station, the range resunk − 2 is −1 and these loops do
        ' nothing.
        Dim coef3(data.respar - 1, data.resunk - 2, data.resunk - 1) As Double
        For i = 0 To data.respar - 1
            For J = 0 To data.resunk - 2
                For K = J + 1 To data.resunk - 1
                    coef3(i, J, K) = a(i, J) * data.resp(i, i) * a(i, K)
                Next
            Next
        Next
        For i = 0 To data.respar - 1
            For J = 0 To data.resunk - 2
                For K = J + 1 To data.resunk - 1
                    ResN(J, K) = ResN(J, K) + coef3(i, J, K)
                    ResN(K, J) = ResN(J, K)
                Next
            Next
        Next

        ' u = AᵀPb. In the A→B example with b = 0.01, u = [−0.04, 0.04].
        Dim up(data.respar - 1, data.resunk - 1) As Double
        For i = 0 To data.respar - 1
            For J = 0 To data.resunk - 1
                up(i, J) = a(i, J) * data.resp(i, i) * b(i)
            Next
        Next
        Dim u(data.resunk - 1) As Double
        For i = 0 To data.respar - 1
            For J = 0 To data.resunk - 1
                u(J) = u(J) + up(i, J)
            Next
        Next

        data.resb = b
        data.resa = a
        data.resN = ResN
        data.resu = u
        ' The GPS model reduction runs only when GPS observations exist and a model other than
        ' None is chosen. Otherwise N and u stay as computed above.
        If data.respargps > 0 And ProjectOptions.UsedGpsLevellingModel <> NetistOptions.GpsLevellingModelType.None Then
            NadiaforesGps()
        End If
    End Sub
    ''' <summary>
    ''' Writes N's lower triangle and u into a new workbook through late-bound COM automation and
    ''' saves it under Filename. If Excel cannot be started, a warning is shown and no file is
    ''' written.
    ''' </summary>
    Public Sub ExportNqsExcel(ByVal Filename As String)
        Dim oExcel As Object
        Dim oBook As Object
        Dim oSheet As Object
        Try
            oExcel = CreateObject("Excel.Application")
        Catch ex As Exception
            MessageBox.Show("No excel application detected", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub

        End Try
        Dim oSheets As Object
        oBook = oExcel.Workbooks.Add
        oSheets = oBook.Worksheets(1)
        ' Station names go in column 1 from row 4. Row i of N fills columns 3 through i + 3, so
        ' only the lower triangle including the diagonal is written, as text.
        oSheets.name = "Lower N matrix"
        oSheets.cells(1, 1) = "Units: m^2"
        oSheets.cells(2, 1) = "Coordinates: dH"
        oSheets.cells(3, 1) = "Name"
        For i = 0 To data.resunk - 1
            oSheets.cells(i + 4, 1) = data.respoints(i)
            For j = 0 To i
                oSheets.Cells(i + 4, j + 3) = data.resN(i, j).ToString
            Next j
        Next i
        ' u goes on a second sheet with the same station rows, with values in column 3.
        oSheet = oBook.worksheets.add
        oSheet.name = "U matrix"
        oSheet.cells(1, 1) = "Units: m"
        oSheet.cells(2, 1) = "Coordinates: dH"
        oSheet.cells(3, 1) = "Name"

        For I = 0 To data.resunk - 1
            oSheet.cells(I + 4, 1) = data.respoints(I)
            oSheet.cells(I + 4, 3) = data.resu(I)
        Next
        ' The objects are released after saving, so Excel closes without leaving a process behind.
        oBook.SaveAs(Filename)
        If Marshal.IsComObject(oSheets) Then Marshal.ReleaseComObject(oSheets)
        oBook.Close()
        If Marshal.IsComObject(oBook) Then Marshal.ReleaseComObject(oBook)
        oExcel.Quit()
        If Marshal.IsComObject(oExcel) Then Marshal.ReleaseComObject(oExcel)

    End Sub

    ''' <summary>
    ''' Writes three blocks to a plain text file: stations with their 1-based row index, u, and N's
    ''' lower triangle. The station names are padded to 30 characters and the indices to 10.
    ''' </summary>
    Public Sub ExportNqsText(ByVal Filename As String)
        Dim spaces As Integer = 30
        Dim spaces2 As Integer = 10
        Using writer As StreamWriter = New StreamWriter(Filename)
            'Inserting same comments as the munich software.
            writer.WriteLine("Units: m")
            writer.WriteLine("Coordinates: dH")
            writer.WriteLine()
            writer.WriteLine()
            writer.WriteLine("".PadRight(40, "="c) + "Stations" + "".PadRight(40, "="c))
            writer.WriteLine()
            writer.WriteLine("Name".PadRight(spaces) + "RowIndex".PadRight(spaces))
            For i = 0 To data.resunk - 1
                writer.WriteLine(data.respoints(i).ToString.PadRight(spaces) + (i + 1).ToString.PadRight(spaces))
            Next
            writer.WriteLine()
            writer.WriteLine()
            writer.WriteLine("".PadRight(40, "="c) + "U Matrix" + "".PadRight(40, "="c))
            writer.WriteLine()
            writer.WriteLine("RowIndex".PadRight(spaces2) + "Value".PadRight(spaces))
            For i = 0 To data.resunk - 1
                writer.Write((i + 1).ToString.PadRight(spaces2) + (data.resu(i)).ToString.PadRight(spaces))
                writer.WriteLine()
            Next
            writer.WriteLine()
            writer.WriteLine()
            writer.WriteLine("".PadRight(40, "="c) + "Lower N Matrix" + "".PadRight(40, "="c))
            writer.WriteLine()
            writer.WriteLine("RowIndex".PadRight(spaces2) + "ColIndex".PadRight(spaces2) + "Col(i)".PadRight(spaces) + "Col(i+1)".PadRight(spaces) + "Col(i+2)".PadRight(spaces))
            Dim rowindexwritten As Boolean = True
            Dim cur_col_index As Integer
            ' Each row's entries are wrapped at three per line, and each line starts with the row
            ' index and the first column index on that line. Row 4 prints "4 1" with N(4,1),
            ' N(4,2) and N(4,3), then "4 4" with N(4,4).
            For i = 0 To data.resunk - 1
                For j = 0 To i
                    If rowindexwritten = True Then
                        writer.Write((i + 1).ToString.PadRight(spaces2))
                        writer.Write((j + 1).ToString.PadRight(spaces2))
                        rowindexwritten = False
                    End If
                    ' The "R" format writes the Double so it reads back to the same value.
                    writer.Write((data.resN(i, j)).ToString("R").PadRight(spaces))
                    cur_col_index = cur_col_index + 1
                    ' The line ends either at the diagonal or after the third value. cur_col_index
                    ' is reset in both cases, so each new row starts a fresh count.
                    If j = i Or cur_col_index = 3 Then
                        rowindexwritten = True
                        writer.WriteLine()
                        cur_col_index = 0
                    End If
                Next
            Next

        End Using
    End Sub
    ''' <summary>
    ''' Adds GPS model parameters (a scale, two tilts, or both) as extra unknowns and eliminates
    ''' them. N becomes Nxx − Nxy·Nyy⁻¹·Nxyᵀ and u becomes AᵀPb − Nxy·Nyy⁻¹·uy. Nyy, Nxy, uy and the
    ''' model matrix are kept in the data record.
    ''' </summary>
    Private Sub NadiaforesGps()
        Gpsfailed = False
        ' The dimensions come from the values passed to Matrix, and the model's width comes from
        ' the integer value of UsedGpsLevellingModel.
        Dim Nxx As New Matrix(data.resunk - 1, data.resunk - 1)
        Dim Nxy As New Matrix(data.resunk - 1, CInt(ProjectOptions.UsedGpsLevellingModel))
        Dim Nyx As New Matrix(CInt(ProjectOptions.UsedGpsLevellingModel), data.resunk - 1)
        Dim Nyy As New Matrix(CInt(ProjectOptions.UsedGpsLevellingModel), CInt(ProjectOptions.UsedGpsLevellingModel))
        Dim Bx As New Matrix(data.respar - 1, data.resunk - 1)
        Dim By As New Matrix(data.respar - 1, CInt(ProjectOptions.UsedGpsLevellingModel))
        Dim Kpp As New Matrix(data.respar - 1, data.respar - 1)

        ' Nxx, Bx and Kpp are copies of N, A and the diagonal of P from AdjustPhase1.
        For x = 0 To data.resunk - 1
            For y = 0 To data.resunk - 1
                Nxx(x, y) = data.resN(x, y)
            Next
        Next
        For x = 0 To data.respar - 1
            For y = 0 To data.resunk - 1
                Bx(x, y) = data.resa(x, y)
            Next
        Next
        For x = 0 To data.respar - 1
            Kpp(x, x) = data.resp(x, x)
        Next
        ' The ellipsoid is looked up by name in the XML definitions to get the M and N curvature
        ' radii.
        Dim a As System.Xml.Linq.XElement = XmlNetistFiles.XmlFilesPE.GetElementDirectly(ProjectOptions.UsedEllipsoid.EllipsoidName, XmlNetistFiles.XmlFilesPE.DataType.Ellipsoids)
        Dim CurEll As Ellipsoid = New XmlNetistFiles.XEllipsoid(a).CreateEllipsoidObject()
        Dim fi1gpsdeg(data.respargps - 1) As Double
        Dim fi2gpsdeg(data.respargps - 1) As Double
        Dim lamda1gpsdeg(data.respargps - 1) As Double
        Dim lamda2gpsdeg(data.respargps - 1) As Double
        Dim raminv1(data.respargps - 1) As Double
        Dim raminv2(data.respargps - 1) As Double
        Dim raminv(data.respargps - 1) As Double
        ' The degree values are saved first and restored at the end, so the data record keeps
        ' degrees after a successful run.
        For i = 0 To data.respargps - 1
            fi1gpsdeg(i) = data.resfi1(i)
            fi2gpsdeg(i) = data.resfi2(i)
            lamda1gpsdeg(i) = data.reslamda1(i)
            lamda2gpsdeg(i) = data.reslamda2(i)
            data.resfi1(i) = dms2rad(data.resfi1(i))
            data.resfi2(i) = dms2rad(data.resfi2(i))
            data.reslamda1(i) = dms2rad(data.reslamda1(i))
            data.reslamda2(i) = dms2rad(data.reslamda2(i))
            ' raminv is the mean of √(M·N) at both ends divided by 1000. For example, radii of
            ' 6380000 and 6382000 give 6381.
            raminv1(i) = Math.Sqrt(CurEll.getM(data.resfi1(i)) * CurEll.getN(data.resfi1(i)))
            raminv2(i) = Math.Sqrt(CurEll.getM(data.resfi2(i)) * CurEll.getN(data.resfi2(i)))
            raminv(i) = (raminv1(i) + raminv2(i)) / 2000
        Next
        ' lp is the mean longitude, in radians, over both ends of all GPS observations. It is the
        ' reference for the east–west tilt term.
        Dim lp As Double = 0
        For i = 0 To data.respargps - 1
            lp = lp + data.reslamda1(i) + data.reslamda2(i)
        Next
        lp = lp / (2 * data.respargps)
        ' Only GPS rows get nonzero model coefficients. Row i maps back to GPS observation i −
        ' respartri − respar1, and the spirit and trigonometric rows stay 0.
        If ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.ScaleOnly Then
            For i = data.respartri + data.respar1 To data.respar - 1
                By(i, 0) = data.resH1gps(i - data.respartri - data.respar1)
            Next
        ElseIf ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsOnly Then
            For i = data.respartri + data.respar1 To data.respar - 1
                By(i, 0) = raminv(i - data.respartri - data.respar1) * (data.resfi2(i - data.respartri - data.respar1) - data.resfi1(i - data.respartri - data.respar1))
                By(i, 1) = raminv(i - data.respartri - data.respar1) * (Math.Cos(data.resfi2(i - data.respartri - data.respar1)) * (data.reslamda2(i - data.respartri - data.respar1) - lp) -
                                           Math.Cos(data.resfi1(i - data.respartri - data.respar1)) * (data.reslamda1(i - data.respartri - data.respar1) - lp))
            Next
        ElseIf ProjectOptions.UsedGpsLevellingModel = NetistOptions.GpsLevellingModelType.TiltsAndScale Then
            For i = data.respartri + data.respar1 To data.respar - 1
                By(i, 0) = raminv(i - data.respartri - data.respar1) * (data.resfi2(i - data.respartri - data.respar1) - data.resfi1(i - data.respartri - data.respar1))
                By(i, 1) = raminv(i - data.respartri - data.respar1) * (Math.Cos(data.resfi2(i - data.respartri - data.respar1)) * (data.reslamda2(i - data.respartri - data.respar1) - lp) -
                                           Math.Cos(data.resfi1(i - data.respartri - data.respar1)) * (data.reslamda1(i - data.respartri - data.respar1) - lp))
                By(i, 2) = data.resH1gps(i - data.respartri - data.respar1)
            Next
        End If
        ' These are the cross and model blocks of the extended normal matrix, built with the same
        ' weights Kpp.
        Nxy = (Bx.Transpose * Kpp) * By
        Dim Nyx2 As Matrix = (By.Transpose * Kpp) * Bx
        Nyy = (By.Transpose * Kpp) * By
        Dim Nend As New Matrix(data.resunk - 1, data.resunk - 1)
        Try
            ' Nyy is inverted through a Cholesky decomposition with a tolerance of 1e-15. If that
            ' throws, a warning is shown, Gpsfailed is set, and N and u are left as AdjustPhase1
            ' made them.
            Nend = Nxx - (Nxy * Nyy.CholeskyDecomposition(0.000000000000001).Inverse() * Nxy.Transpose)
        Catch ex As Exception
            MessageBox.Show("Nyy cant be inverted." + ControlChars.NewLine + "Try with fewer model parameters!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Gpsfailed = True
            Exit Sub
        End Try
        ' The reduced N replaces the stored one, so the exports write the system with the model
        ' parameters eliminated.
        For x = 0 To data.resunk - 1
            For y = 0 To data.resunk - 1
                data.resN(x, y) = Nend(x, y)
            Next
        Next
        Dim ux As New Matrix(data.resunk - 1, 0)
        Dim uy As New Matrix(CInt(ProjectOptions.UsedGpsLevellingModel), 0)
        Dim v As New Matrix(data.respar - 1, 0)
        For i = 0 To data.respar - 1
            v(i, 0) = data.resb(i)
        Next
        ' Nyy is decomposed and inverted a second time for u, with the same tolerance.
        Dim f1 As Matrix = (Bx.Transpose * Kpp) * v
        uy = (By.Transpose * Kpp) * v
        Dim uend As New Matrix(data.resunk - 1, 0)
        uend = f1 - (Nxy * Nyy.CholeskyDecomposition(0.000000000000001).Inverse() * uy)
        For i = 0 To data.resunk - 1
            data.resu(i) = uend(i, 0)
        Next

        ' Columns 0 through CInt(UsedGpsLevellingModel) are copied, so the stored arrays have one
        ' more column than that integer.
        ReDim data.resNyy(CInt(ProjectOptions.UsedGpsLevellingModel), CInt(ProjectOptions.UsedGpsLevellingModel))
        For i = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
            For j = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
                data.resNyy(i, j) = Nyy(i, j)
            Next
        Next
        ReDim data.resNxy(data.resunk - 1, CInt(ProjectOptions.UsedGpsLevellingModel))
        For i = 0 To data.resunk - 1
            For j = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
                data.resNxy(i, j) = Nxy(i, j)
            Next
        Next
        ReDim data.resuy(CInt(ProjectOptions.UsedGpsLevellingModel))
        For i = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
            data.resuy(i) = uy(i, 0)
        Next
        ReDim data.resBgps(data.respar - 1, CInt(ProjectOptions.UsedGpsLevellingModel))
        For i = 0 To data.respar - 1
            For j = 0 To CInt(ProjectOptions.UsedGpsLevellingModel)
                data.resBgps(i, j) = By(i, j)
            Next
        Next
        ' The latitudes and longitudes are restored to their degree values, undoing the in-place
        ' radian conversion above.
        For i = 0 To data.respargps - 1
            data.resfi1(i) = fi1gpsdeg(i)
            data.resfi2(i) = fi2gpsdeg(i)
            data.reslamda1(i) = lamda1gpsdeg(i)
            data.reslamda2(i) = lamda2gpsdeg(i)
        Next

    End Sub
    ''' <summary>
    ''' Multiplies the value by π/180 and does nothing else. For example, 90 gives π/2.
    ''' </summary>
    Private Function dms2rad(ByVal deegres As Double)
        dms2rad = deegres * Math.PI / 180
    End Function


End Class
