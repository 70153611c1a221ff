' Imports surveying data from an Excel workbook into a NetistDataSet. It reads stations,
' total-station directions, horizontal angles, GPS baselines, levelling and azimuths from fixed
' sheet positions 1 to 6, and each sheet has its own row importer. Import sets the shared state
' (dataset, options, a case-insensitive name-to-id map and an error log) before any importer runs,
' so the importers must only be called from within it. Stations are read first so that observation
' rows can resolve their station names to ids. Any name not yet known is created as a new station
' on the fly. Rows that fail validation are skipped and logged by sheet and line, and the log is
' offered to the user at the end.
Imports System.Runtime.InteropServices
Imports NetistFull.NetistDb

Public Class SelledorExcel

    ''' <summary>
    ''' Target dataset. Import assigns it on each call, and every importer and
    ''' GetStationIdFromObservation read it to create and add rows.
    ''' </summary>
    Private ds As NetistDb.NetistDataSet
    ''' <summary>
    ''' Maps station name to StationId, ignoring case, for the dataset being imported. Import
    ''' rebuilds it on each call. Both the station importers and GetStationIdFromObservation add to
    ''' it, so a name seen anywhere earlier in the run resolves to the same id later.
    ''' </summary>
    Private ExistingStations As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Accumulates one line per rejected row during a single Import call. Import creates it fresh,
    ''' so its length afterwards tells whether any row failed.
    ''' </summary>
    Private ErrorLog As System.Text.StringBuilder
    ''' <summary>
    ''' Project options taken from the dataset. They decide which station importer runs and whether
    ''' sheets 4 and 5 are read.
    ''' </summary>
    Private opts As NetistOptions

    ''' <summary>
    ''' Holds no setup. All state is assigned at the start of Import, so one instance can be reused
    ''' and each call starts with an empty log and a freshly built name map.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub Import(ByVal ds As NetistDb.NetistDataSet)

        Me.ds = ds
        ' Options must be read before the workbook is opened, because they choose which sheets and
        ' which coordinate layout are imported.
        opts = ds.NetistOptions
        ErrorLog = New System.Text.StringBuilder
        ' The map ignores case, so "P1" and "p1" count as the same station across the workbook and
        ' the existing data.
        ExistingStations = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        ' Dictionary.Add throws on a repeated key. Existing station names must therefore be unique
        ' regardless of case, or Import fails here before the file dialog opens.
        For Each s As NetistDb.StationRow In ds.Stations.Rows
            ExistingStations.Add(s.Name, s.StationId)
        Next

        ' The Using block disposes the dialog whether or not the user picks a file.
        Using ofd As OpenFileDialog = New OpenFileDialog
            ofd.Filter = "Excel(2007) files (*.xlsx)|*.xlsx|Excel files (*.xls)|*.xls"

            ' If the user cancels, nothing is opened and no message is shown. The name map built
            ' above is simply left unused.
            If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' These are declared as Object and used late bound, so every Excel member below is
                ' resolved at run time through COM rather than checked at compile time.
                Dim app As Object
                Dim book As Object
                Dim sht As Object
                Dim rng As Object

                Try
                    ' Starts a new Excel process through COM automation. If Excel is not
                    ' installed, this raises an error that the Catch below turns into the generic
                    ' message.
                    app = CreateObject("Excel.Application")
                    book = app.Workbooks.Open(ofd.FileName)

                    'stations
                    sht = book.Worksheets(1)
                    ' Worksheets is 1-based and indexed by position, not by name. The workbook
                    ' must keep the sheets in this order, and an index beyond the sheet count
                    ' raises an error that aborts the rest of the import. UsedRange limits each
                    ' importer to the filled area of its sheet.
                    rng = sht.UsedRange
                    ' Only the Geodetic and Projected coordinate types import sheet 1. For any
                    ' other value, stations are created only as bare names referenced by the
                    ' observation sheets.
                    If opts.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
                        ImportStationsG(rng)
                    Else
                        If opts.UsedCoordinateType = NetistOptions.CoordinateType.Projected Then
                            ImportStationsP(rng)
                        End If
                    End If

                    'total station directions
                    sht = book.worksheets(2)
                    rng = sht.usedrange
                    ' Directions run after the stations so that names defined on sheet 1, with
                    ' their coordinates, are already in the map. Otherwise an observation would
                    ' create a bare station and the later sheet 1 row would be skipped as a
                    ' duplicate.
                    ImportTotalStationDir(rng)

                    'total station horizontal angles
                    sht = book.worksheets(3)
                    rng = sht.usedrange
                    ImportTotalStationHA(rng)

                    ' Sheet 4 is read only for Geodetic projects. For other project types it is
                    ' never accessed, so it may be absent as long as sheets 5 and 6 still exist at
                    ' their positions.
                    If opts.NetistProjectType = NetistOptions.ProjectType.Geodetic Then

                        'gpsbaselines
                        sht = book.worksheets(4)
                        rng = sht.usedrange
                        ImportGpsBaseline(rng)

                    End If

                    ' Levelling on sheet 5 is read for both Geodetic and Local3d projects. Both
                    ' comparisons are always evaluated because Or does not short-circuit, which is
                    ' harmless here.
                    If opts.NetistProjectType = NetistOptions.ProjectType.Geodetic Or opts.NetistProjectType = NetistOptions.ProjectType.Local3d Then

                        'levelling
                        sht = book.worksheets(5)
                        rng = sht.usedrange
                        ImportSpiritLevelling(rng)

                    End If

                    'azimuth
                    sht = book.Worksheets(6)
                    ' Sheet 6 is read for every project type, so a workbook with fewer than six
                    ' sheets always ends in the error branch.
                    rng = sht.UsedRange
                    ImportAzimuth(rng)

                Catch ex As Exception
                    ' Any exception in opening or reading ends the import with this message. Rows
                    ' already added by earlier sheets stay in the dataset, and because of the
                    ' Return the error log summary below is not shown.
                    MessageBox.Show("Error in excel file", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                Finally
                    ' Inner COM objects are released before their parents (range, sheet, workbook,
                    ' application). Only the references last assigned to rng and sht are released
                    ' here.
                    If rng IsNot Nothing AndAlso Marshal.IsComObject(rng) Then Marshal.ReleaseComObject(rng)
                    If sht IsNot Nothing AndAlso Marshal.IsComObject(sht) Then Marshal.ReleaseComObject(sht)
                    ' The workbook is closed before its COM reference is released, and Excel is
                    ' quit before the application reference is released. A later call on an
                    ' already released reference would fail.
                    If book IsNot Nothing Then book.Close()
                    If book IsNot Nothing AndAlso Marshal.IsComObject(book) Then Marshal.ReleaseComObject(book)
                    If app IsNot Nothing Then app.Quit()
                    If app IsNot Nothing AndAlso Marshal.IsComObject(app) Then Marshal.ReleaseComObject(app)
                End Try

                ' Length is an Integer used as a condition, so any logged character counts as
                ' True. That happens whenever at least one row was rejected.
                If ErrorLog.Length Then

                    If MessageBox.Show("Import completed with errors. View errorlog?", "Excel File Import", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                        ' The log is shown in a separate form opened with Show, so it does not
                        ' block the caller.
                        Dim fe As New FileErrorResults
                        fe.txtbox.AppendText(ErrorLog.ToString)
                        fe.Show()
                    End If

                Else
                    ' This is reached only when no row was rejected. Rows silently skipped, such
                    ' as blank names or duplicate stations, do not count as errors.
                    MessageBox.Show("Import completed successfully", "Excel File Import", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Imports sheet 1 when coordinates are geodetic. Column 1 is the name and column 2 the "Ref"
    ''' marker. Columns 3, 4 and 5 go to Coordinate1 to 3 and column 9 to GeoidHeight, while columns
    ''' 6 to 8 are left to ImportVariance. A row with any invalid field is logged and skipped as a
    ''' whole.
    ''' </summary>
    Private Sub ImportStationsG(ByVal range As Object)

        ' Row 1 of the used range is treated as a header. A range holding only the header makes
        ' the loop run zero times.
        For i = 2 To range.rows.count

            ' A new row object is taken on every pass, even for blank names. It reaches the table
            ' only if every check passes and the name is new.
            Dim o As StationRow = ds.Stations.GetNewStation()

            If range.cells(i, 1).text <> "" Then '-> skip, as every value is assumed to be missing if name is missing

                ' Values are read through Text, the cell's displayed string. The cell's number
                ' format therefore decides what is parsed, and Double.TryParse reads it with the
                ' current culture's separators.
                o.Name = range.Cells(i, 1).text

                ' The comparison ignores case, so "ref" or "REF" also marks the station as known.
                ' Any other text, including an empty cell, leaves it unknown.
                If String.Equals(range.cells(i, 2).text, "Ref", StringComparison.OrdinalIgnoreCase) Then
                    o.Known = True
                Else
                    o.Known = False
                End If

                Dim c1 As Double
                ' A blank coordinate is stored as 0 rather than rejected. Only non-numeric text or
                ' an out-of-range value logs an error.
                If range.Cells(i, 3).text = "" Then
                    o.Coordinate1 = 0
                ElseIf Not Double.TryParse(range.Cells(i, 3).text, c1) Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                ElseIf Math.Abs(c1) > 90 Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    o.Coordinate1 = c1
                End If

                Dim c2 As Double
                If range.Cells(i, 4).text = "" Then
                    o.Coordinate2 = 0
                ElseIf Not Double.TryParse(range.Cells(i, 4).text, c2) Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                ElseIf Math.Abs(c2) > 180 Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    o.Coordinate2 = c2
                End If

                Dim c3 As Double
                ' The third coordinate has no range check: any number, including a negative one,
                ' is accepted.
                If range.Cells(i, 5).text = "" Then
                    o.Coordinate3 = 0
                ElseIf Not Double.TryParse(range.Cells(i, 5).text, c3) Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    o.Coordinate3 = c3
                End If

                Dim c9 As Double
                ' Column 9 follows the variance columns 6 to 8. A blank geoid height is stored as
                ' 0.
                If range.Cells(i, 9).text = "" Then
                    o.GeoidHeight = 0
                ElseIf Not Double.TryParse(range.Cells(i, 9).text, c9) Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    o.GeoidHeight = c9
                End If

                ' A name already in the map is skipped without logging, and its variance columns
                ' are not read. The name may come from the dataset, from an earlier row on this
                ' sheet, or from a station created by an observation lookup.
                If Not ExistingStations.ContainsKey(o.Name) Then
                    ds.Stations.Add(o)
                    ExistingStations.Add(o.Name, o.StationId)
                    ' The variance is imported only after the station is added and mapped, so it
                    ' is linked by the id just recorded. A variance error cannot undo the station,
                    ' which stays in the dataset.
                    ImportVariance(range, o.StationId, i)
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Imports sheet 1 when coordinates are projected. The layout matches ImportStationsG, except
    ''' that column 3 goes to Coordinate2 and column 4 to Coordinate1, and both use a loose 1E10
    ''' magnitude limit instead of 90 and 180.
    ''' </summary>
    Private Sub ImportStationsP(ByVal range As Object)

        For i = 2 To range.rows.count

            Dim o As StationRow = ds.Stations.GetNewStation()

            If range.cells(i, 1).text <> "" Then '-> skip, as every value is assumed to be missing if name is missing

                o.Name = range.Cells(i, 1).text

                If String.Equals(range.cells(i, 2).text, "Ref", StringComparison.OrdinalIgnoreCase) Then
                    o.Known = True
                Else
                    o.Known = False
                End If

                ' Unlike the geodetic importer, column 3 fills Coordinate2 here, including the
                ' blank-to-0 case.
                Dim c1 As Double
                If range.Cells(i, 3).text = "" Then
                    o.Coordinate2 = 0
                ElseIf Not Double.TryParse(range.Cells(i, 3).text, c1) Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                ElseIf Math.Abs(c1) > 1E10 Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    o.Coordinate2 = c1
                End If

                ' Column 4 fills Coordinate1, mirroring the swap above.
                Dim c2 As Double
                If range.Cells(i, 4).text = "" Then
                    o.Coordinate1 = 0
                ElseIf Not Double.TryParse(range.Cells(i, 4).text, c2) Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                ElseIf Math.Abs(c2) > 1E10 Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    o.Coordinate1 = c2
                End If

                Dim c3 As Double
                ' Height and geoid height, in columns 5 and 9, are handled exactly as in the
                ' geodetic importer.
                If range.Cells(i, 5).text = "" Then
                    o.Coordinate3 = 0
                ElseIf Not Double.TryParse(range.Cells(i, 5).text, c3) Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    o.Coordinate3 = c3
                End If

                Dim c9 As Double
                If range.Cells(i, 9).text = "" Then
                    o.GeoidHeight = 0
                ElseIf Not Double.TryParse(range.Cells(i, 9).text, c9) Then
                    ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    o.GeoidHeight = c9
                End If

                ' Duplicate handling matches ImportStationsG: existing names are skipped without a
                ' log entry.
                If Not ExistingStations.ContainsKey(o.Name) Then
                    ds.Stations.Add(o)
                    ExistingStations.Add(o.Name, o.StationId)
                    ImportVariance(range, o.StationId, i)
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Reads the standard deviations in columns 6, 7 and 8 of sheet 1 row i for the station just
    ''' added. When all three are blank, no variance row is created. Otherwise blanks take the
    ''' table's column defaults, and any invalid entry logs the line and abandons the variance row.
    ''' </summary>
    Private Sub ImportVariance(ByVal range As Object, ByVal stationId As Integer, ByVal i As Integer)

        ' The all-blank test treats whitespace as blank. The checks below test only for "", so a
        ' row mixing a whitespace-only cell with a real value fails the parse and is logged.
        If String.IsNullOrWhiteSpace(range.Cells(i, 6).text) _
          And String.IsNullOrWhiteSpace(range.Cells(i, 7).text) _
          And String.IsNullOrWhiteSpace(range.Cells(i, 8).text) Then Return

        Dim o As StationVarianceRow = ds.StationVariances.GetNewStationVarianceData()
        ' The variance is linked to its station by storing the station id as VarianceId.
        o.VarianceId = stationId

        Dim sdx As Double
        If range.Cells(i, 6).text = "" Then
            ' A blank entry falls back to the DataColumn's DefaultValue, not to 0, so the table
            ' schema decides the default spread.
            o.SdEast = ds.StationVariances.ColumnSdEast.DefaultValue
        ElseIf Not Double.TryParse(range.Cells(i, 6).text, sdx) Then
            ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
            ErrorLog.AppendLine("")
            ' Exit Sub leaves without adding the variance. The station itself was already added by
            ' the caller and remains.
            Exit Sub
        ElseIf range.Cells(i, 6).value <= 0 Then
            ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
            ErrorLog.AppendLine("")
            Exit Sub
        Else
            o.SdEast = sdx
        End If

        Dim sdy As Double
        If range.Cells(i, 7).text = "" Then
            o.SdNorth = ds.StationVariances.ColumnSdNorth.DefaultValue
        ElseIf Not Double.TryParse(range.Cells(i, 7).text, sdy) Then
            ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
            ErrorLog.AppendLine("")
            Exit Sub
        ElseIf range.Cells(i, 7).value <= 0 Then
            ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
            ErrorLog.AppendLine("")
            Exit Sub
        Else
            o.SdNorth = sdy
        End If

        Dim sdz As Double
        If range.Cells(i, 8).text = "" Then
            o.SdUp = ds.StationVariances.ColumnSdUp.DefaultValue
        ElseIf Not Double.TryParse(range.Cells(i, 8).text, sdz) Then
            ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
            ErrorLog.AppendLine("")
            Exit Sub
        ElseIf range.Cells(i, 8).value <= 0 Then
            ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
            ErrorLog.AppendLine("")
            Exit Sub
        Else
            o.SdUp = sdz
        End If

        ' The row is added only after all three columns pass.
        ds.StationVariances.Add(o)

    End Sub

    ''' <summary>
    ''' Imports sheet 2, one direction set per row. Column 1 is the at station, 2 the target, 3 and
    ''' 4 the instrument and target heights, and 5 the set number. The pairs 6–7, 8–9 and 10–11 are
    ''' direction, distance and zenith, each followed by its deviation. At least one of the three
    ''' observations must be given.
    ''' </summary>
    Private Sub ImportTotalStationDir(ByVal range As Object)

        For i = 2 To range.rows.count

            Dim o As TSDirectionSetRow = ds.TSDirectionSets.GetNewTSDirectionSet()

            ' Rows with a blank at-station name are skipped silently, like blank station names on
            ' sheet 1.
            If range.cells(i, 1).text <> "" Then

                ' The lookup runs before the target is checked. A row later rejected can still
                ' have created a new at-station by name.
                o.AtStationId = GetStationIdFromObservation(range.cells(i, 1).text)

                ' A missing target logs the line. The loop has nothing after this If, so the row
                ' is dropped without a Continue For.
                If range.Cells(i, 2).text = "" Then
                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                Else

                    o.TargetStationId = GetStationIdFromObservation(range.cells(i, 2).text)

                    ' Ids are compared after the case-insensitive lookup, so "A" observed to "a"
                    ' is rejected as the same station.
                    If o.AtStationId = o.TargetStationId Then
                        ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                    Else

                        ' A blank set number defaults to 1.
                        If range.Cells(i, 5).text = "" Then
                            o.DirectionSetNumber = 1
                        Else
                            Dim n4 As Integer
                            If Not Integer.TryParse(range.Cells(i, 5).text, n4) Then
                                ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                ErrorLog.AppendLine("")
                                Continue For
                            ElseIf range.cells(i, 5).value > 10 Then
                                ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                ErrorLog.AppendLine("")
                                Continue For
                            Else
                                o.DirectionSetNumber = n4
                            End If
                        End If

                        ' The row must carry at least one of direction (column 6), distance
                        ' (column 8) or zenith (column 10). Otherwise it is logged and dropped.
                        If range.Cells(i, 6).text = "" And range.Cells(i, 8).text = "" And range.Cells(i, 10).text = "" Then
                            ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                            ErrorLog.AppendLine("")
                        Else

                            ' Blank heights default to 0. A negative height, checked on the cell
                            ' Value, rejects the row.
                            If range.Cells(i, 3).text = "" Then
                                o.InstrumentHeight = 0
                            Else
                                Dim n3 As Double
                                If Not Double.TryParse(range.Cells(i, 3).text, n3) Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                ElseIf range.cells(i, 3).value < 0 Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                Else
                                    o.InstrumentHeight = n3
                                End If
                            End If

                            If range.Cells(i, 4).text = "" Then
                                o.TargetHeight = 0
                            Else
                                Dim n4 As Double
                                If Not Double.TryParse(range.Cells(i, 4).text, n4) Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                ElseIf range.cells(i, 4).value < 0 Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                Else
                                    o.TargetHeight = n4
                                End If
                            End If

                            If range.Cells(i, 6).text = "" Then
                                ' A blank direction stays empty rather than becoming 0, and that
                                ' emptiness decides below whether a deviation is required.
                                o.DirectionValue = Nothing
                            Else
                                Dim n6 As Double
                                If Not Double.TryParse(range.Cells(i, 6).text, n6) Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                ElseIf Math.Abs(n6) > 400 Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                Else
                                    o.DirectionValue = n6
                                End If
                            End If

                            ' A deviation in column 7 is required only when a direction was given.
                            ' A blank cell fails TryParse, so a direction with no deviation
                            ' rejects the row. Zero is allowed, since only negative values are
                            ' refused.
                            If o.DirectionValue IsNot Nothing Then
                                Dim n7 As Double
                                If Not Double.TryParse(range.Cells(i, 7).text, n7) Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                ElseIf range.cells(i, 7).value < 0 Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                Else
                                    o.DirectionSd = n7
                                End If
                            End If

                            If range.Cells(i, 8).text = "" Then
                                ' A blank distance stays empty. A given distance must be strictly
                                ' positive, so 0 is rejected.
                                o.DistanceValue = Nothing
                            Else
                                Dim n8 As Double
                                If Not Double.TryParse(range.Cells(i, 8).text, n8) Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                ElseIf range.cells(i, 8).value <= 0 Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                Else
                                    o.DistanceValue = n8
                                End If
                            End If

                            ' As with the direction, a distance requires a non-negative deviation
                            ' in column 9.
                            If o.DistanceValue IsNot Nothing Then
                                Dim n9 As Double
                                If Not Double.TryParse(range.Cells(i, 9).text, n9) Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                ElseIf range.cells(i, 9).value < 0 Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                Else
                                    o.DistanceSd = n9
                                End If
                            End If

                            If range.Cells(i, 10).text = "" Then
                                ' The zenith follows the direction rules: it stays empty when
                                ' blank, must not exceed 400 in magnitude, and requires a
                                ' non-negative deviation in column 11 when present.
                                o.ZenithValue = Nothing
                            Else
                                Dim n10 As Double
                                If Not Double.TryParse(range.Cells(i, 10).text, n10) Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                ElseIf Math.Abs(n10) > 400 Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                Else
                                    o.ZenithValue = n10
                                End If
                            End If

                            If o.ZenithValue IsNot Nothing Then
                                Dim n11 As Double
                                If Not Double.TryParse(range.Cells(i, 11).text, n11) Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                ElseIf range.cells(i, 11).value < 0 Then
                                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                    Continue For
                                Else
                                    o.ZenithSd = n11
                                End If
                            End If

                            ' The row is added only after every present observation and deviation
                            ' has passed. The first failure skips the row through Continue For.
                            ds.TSDirectionSets.Add(o)

                        End If

                    End If

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Imports sheet 3, horizontal angle sets. Column 1 is the at station, 2 the optional backsight
    ''' and 3 the target. Columns 4 and 5 are the heights, then angle, distance and zenith with
    ''' their deviations in columns 6 to 11. The checks follow ImportTotalStationDir, plus rules
    ''' tying the angle to the backsight.
    ''' </summary>
    Private Sub ImportTotalStationHA(ByVal range As Object)

        For i = 2 To range.rows.count

            Dim c As TSHorizontalAngleSetRow = ds.TSHorizontalAngleSets.GetNewTSHorizontalAngleSet()

            If range.cells(i, 1).text <> "" Then

                c.AtStationId = GetStationIdFromObservation(range.cells(i, 1).text)

                ' The target is in column 3 on this sheet, not column 2, because column 2 holds
                ' the backsight.
                If range.Cells(i, 3).text = "" Then
                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                Else

                    c.TargetStationId = GetStationIdFromObservation(range.cells(i, 3).text)

                    If c.AtStationId = c.TargetStationId Then
                        ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                    Else

                        ' Without a backsight, no horizontal angle may be given. A row with column
                        ' 6 filled and column 2 blank is rejected. A row with neither keeps an
                        ' empty backsight.
                        If range.Cells(i, 2).text = "" Then
                            If Not range.Cells(i, 6).text = "" Then
                                ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                Continue For
                            Else
                                c.BackSightStationId = Nothing
                            End If
                        Else
                            c.BackSightStationId = GetStationIdFromObservation(range.cells(i, 2).text)
                            ' The backsight must differ from both the at station and the target.
                            ' Or evaluates both comparisons, which is harmless here.
                            If c.BackSightStationId = c.AtStationId Or c.BackSightStationId = c.TargetStationId Then
                                ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                Continue For
                            End If
                        End If

                        ' As on sheet 2, at least one of angle, distance or zenith must be
                        ' present.
                        If range.Cells(i, 6).text = "" And range.Cells(i, 8).text = "" And range.Cells(i, 10).text = "" Then
                            ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                        Else

                            If range.Cells(i, 4).text = "" Then
                                c.InstrumentHeight = 0
                            Else
                                Dim n0 As Double
                                If Not Double.TryParse(range.Cells(i, 4).text, n0) Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                ElseIf range.Cells(i, 4).value < 0 Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                Else
                                    c.InstrumentHeight = n0
                                End If
                            End If

                            If range.Cells(i, 5).text = "" Then
                                c.TargetHeight = 0
                            Else
                                Dim n1 As Double
                                If Not Double.TryParse(range.Cells(i, 5).text, n1) Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                ElseIf range.Cells(i, 5).value < 0 Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                Else
                                    c.TargetHeight = n1
                                End If
                            End If

                            If range.Cells(i, 6).text = "" Then
                                c.HorizontalAngleValue = Nothing
                            Else
                                Dim n2 As Double
                                If Not Double.TryParse(range.Cells(i, 6).text, n2) Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                ElseIf range.Cells(i, 6).value < 0 Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                ElseIf Math.Abs(n2) > 400 Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                Else
                                    c.HorizontalAngleValue = n2
                                End If
                            End If

                            ' An angle requires a non-negative deviation in column 7. A blank cell
                            ' fails the parse and rejects the row.
                            If c.HorizontalAngleValue IsNot Nothing Then
                                Dim n3 As Double
                                If Not Double.TryParse(range.Cells(i, 7).text, n3) Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                ElseIf range.Cells(i, 7).value < 0 Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                Else
                                    c.HorizontalAngleSd = n3
                                End If
                            End If

                            If range.Cells(i, 8).text = "" Then
                                c.DistanceValue = Nothing
                            Else
                                Dim n4 As Double
                                If Not Double.TryParse(range.Cells(i, 8).text, n4) Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                ElseIf range.Cells(i, 8).value <= 0 Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                Else
                                    c.DistanceValue = n4
                                End If
                            End If

                            If c.DistanceValue IsNot Nothing Then
                                Dim n5 As Double
                                If Not Double.TryParse(range.Cells(i, 9).text, n5) Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                ElseIf range.Cells(i, 9).value < 0 Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                Else
                                    c.DistanceSd = n5
                                End If
                            End If

                            If range.Cells(i, 10).text = "" Then
                                c.ZenithValue = Nothing
                            Else
                                Dim n6 As Double
                                If Not Double.TryParse(range.Cells(i, 10).text, n6) Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                ElseIf Math.Abs(n6) > 400 Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                Else
                                    c.ZenithValue = n6
                                End If
                            End If

                            If c.ZenithValue IsNot Nothing Then
                                Dim n7 As Double
                                If Not Double.TryParse(range.Cells(i, 11).text, n7) Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                ElseIf range.Cells(i, 11).value < 0 Then
                                    ErrorLog.AppendLine("Error in Ws(3), Excel line " & i + 1 & ".")
                                    Continue For
                                Else
                                    c.ZenithSd = n7
                                End If
                            End If

                            ' The row is added only after every present value and its deviation
                            ' pass.
                            ds.TSHorizontalAngleSets.Add(c)

                        End If
                    End If
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Imports sheet 4, GPS baselines. Column 1 is the at station and column 2 the target. Columns
    ''' 3 to 5 hold the vector components, and columns 6 to 11 the variance terms Qxx, Qxy, Qxz,
    ''' Qyy, Qyz and Qzz. Every column is mandatory, and the nested checks add the row only when all
    ''' of them pass.
    ''' </summary>
    Private Sub ImportGpsBaseline(ByVal range As Object)
        For i = 2 To range.rows.count

            Dim c As GpsBaselineSetRow = ds.GpsBaselineSets.GetNewGpsBaselineSet

            If range.cells(i, 1).text <> "" Then

                c.AtStationId = GetStationIdFromObservation(range.cells(i, 1).text)

                If range.Cells(i, 2).text = "" Then
                    ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                Else

                    c.TargetStationId = GetStationIdFromObservation(range.cells(i, 2).text)

                    If c.AtStationId = c.TargetStationId Then
                        ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                    Else

                        ' There are no blank defaults on this sheet. An empty cell fails TryParse
                        ' and rejects the row, logging its line.
                        Dim n3 As Double
                        If Not Double.TryParse(range.Cells(i, 3).text, n3) Then
                            ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                            ErrorLog.AppendLine("")
                        Else

                            ' Values are written to the row as each check passes. The row is
                            ' discarded unadded if a later column fails, so partial values never
                            ' reach the table.
                            c.Vector.DeltaX = n3

                            Dim n4 As Double
                            If Not Double.TryParse(range.Cells(i, 4).text, n4) Then
                                ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                ErrorLog.AppendLine("")
                            Else
                                c.Vector.DeltaY = n4

                                Dim n5 As Double
                                If Not Double.TryParse(range.Cells(i, 5).text, n5) Then
                                    ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                    ErrorLog.AppendLine("")
                                Else
                                    c.Vector.DeltaZ = n5

                                    Dim n6 As Double
                                    If Not Double.TryParse(range.Cells(i, 6).text, n6) Then
                                        ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                        ErrorLog.AppendLine("")
                                    ElseIf n6 <= 0 Then
                                        ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                        ErrorLog.AppendLine("")
                                    Else
                                        c.Variance.Qxx = n6

                                        Dim n7 As Double
                                        If Not Double.TryParse(range.Cells(i, 7).text, n7) Then
                                            ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                            ErrorLog.AppendLine("")
                                        Else
                                            c.Variance.Qxy = n7

                                            Dim n8 As Double
                                            If Not Double.TryParse(range.Cells(i, 8).text, n8) Then
                                                ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                                ErrorLog.AppendLine("")
                                            Else
                                                c.Variance.Qxz = n8

                                                Dim n9 As Double
                                                If Not Double.TryParse(range.Cells(i, 9).text, n9) Then
                                                    ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                                    ErrorLog.AppendLine("")
                                                ElseIf n9 <= 0 Then
                                                    ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                                    ErrorLog.AppendLine("")
                                                Else
                                                    c.Variance.Qyy = n9

                                                    Dim n10 As Double
                                                    If Not Double.TryParse(range.Cells(i, 10).text, n10) Then
                                                        ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                                        ErrorLog.AppendLine("")
                                                    Else
                                                        c.Variance.Qyz = n10

                                                        Dim n11 As Double
                                                        If Not Double.TryParse(range.Cells(i, 11).text, n11) Then
                                                            ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                                            ErrorLog.AppendLine("")
                                                        ElseIf n11 <= 0 Then
                                                            ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                                                            ErrorLog.AppendLine("")
                                                        Else
                                                            c.Variance.Qzz = n11
                                                            ' Reached only when all nine numeric columns are
                                                            ' valid.
                                                            ds.GpsBaselineSets.Add(c)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Imports sheet 5, levelling. Column 1 is the at station and column 2 the target. Column 3 is
    ''' the levelling value, which may take any sign, and column 4 its deviation, which must be
    ''' non-negative.
    ''' </summary>
    Private Sub ImportSpiritLevelling(ByVal range As Object)
        For i = 2 To range.rows.count

            Dim c As LevellingSetRow = ds.LevellingSets.GetNewLevellingSet()

            If range.cells(i, 1).text <> "" Then

                c.AtStationId = GetStationIdFromObservation(range.cells(i, 1).text)

                If range.Cells(i, 2).text = "" Then
                    ErrorLog.Append("Error in Ws(5), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                Else

                    c.TargetStationId = GetStationIdFromObservation(range.cells(i, 2).text)

                    If c.AtStationId = c.TargetStationId Then
                        ErrorLog.Append("Error in Ws(5), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                    Else
                        Dim n3 As Double
                        ' The levelling value has no range limit. For example, -1.2345 is
                        ' accepted, but a blank cell fails the parse and rejects the row.
                        If Not Double.TryParse(range.Cells(i, 3).text, n3) Then
                            ErrorLog.Append("Error in Ws(5), Excel line " & i + 1 & ".")
                            ErrorLog.AppendLine("")
                        Else
                            c.LevellingValue = n3

                            Dim n4 As Double
                            If Not Double.TryParse(range.Cells(i, 4).text, n4) Then
                                ErrorLog.Append("Error in Ws(5), Excel line " & i + 1 & ".")
                                ErrorLog.AppendLine("")
                            ElseIf range.cells(i, 4).value < 0 Then
                                ErrorLog.Append("Error in Ws(5), Excel line " & i + 1 & ".")
                                ErrorLog.AppendLine("")
                            Else
                                c.LevellingSd = n4
                                ' The row is added only after both columns pass.
                                ds.LevellingSets.Add(c)
                            End If

                        End If

                    End If

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Imports sheet 6, azimuths. Column 1 is the at station, 2 the target, 3 the azimuth and 4 its
    ''' deviation. Both numbers are required.
    ''' </summary>
    Private Sub ImportAzimuth(ByVal range As Object)

        For i = 2 To range.rows.count

            Dim c As AzimuthSetRow = ds.AzimuthSets.GetNewAzimuthSet()

            If range.cells(i, 1).text <> "" Then

                c.AtStationId = GetStationIdFromObservation(range.cells(i, 1).text)

                If range.Cells(i, 2).text = "" Then
                    ErrorLog.Append("Error in Ws(6), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                Else

                    c.TargetStationId = GetStationIdFromObservation(range.cells(i, 2).text)

                    If c.AtStationId = c.TargetStationId Then
                        ErrorLog.Append("Error in Ws(6), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                    Else

                        Dim n3 As Double
                        ' Parsing and range are tested together. For example, "250.5" passes,
                        ' while "401" or an empty cell logs the line and skips the row.
                        If Double.TryParse(range.Cells(i, 3).text, n3) AndAlso Math.Abs(n3) <= 400 Then
                            c.AzimuthValue = n3
                        Else
                            ErrorLog.Append("Error in Ws(6), Excel line " & i + 1 & ".")
                            ErrorLog.AppendLine("")
                            Continue For
                        End If

                        Dim n4 As Double
                        ' Unlike the other sheets, the azimuth deviation must be strictly
                        ' positive, so 0 is rejected.
                        If Double.TryParse(range.Cells(i, 4).text, n4) AndAlso n4 > 0 Then
                            c.AzimuthSd = n4
                        Else
                            ErrorLog.Append("Error in Ws(6), Excel line " & i + 1 & ".")
                            ErrorLog.AppendLine("")
                            Continue For
                        End If

                        ' The row is added only after both values pass.
                        ds.AzimuthSets.Add(c)

                    End If

                End If

            End If

        Next

    End Sub


    ''' <summary>
    ''' Resolves an observation's station name to an id, ignoring case. An unknown name creates a
    ''' new station row holding just that name and adds it to both the dataset and the map. A
    ''' repeated unknown name therefore yields the same id every time rather than a second station.
    ''' </summary>
    Private Function GetStationIdFromObservation(ByVal name As String) As Integer

        If ExistingStations.ContainsKey(name) Then
            ' Known names come from existing stations, sheet 1 rows, or stations created by an
            ' earlier call to this function.
            Return ExistingStations(name)
        Else
            Dim s As StationRow = ds.Stations.GetNewStation
            s.Name = name
            ' The result is set through the function name before the row is added. The id read
            ' here is the one stored in the map two lines below, so both stay the same.
            GetStationIdFromObservation = s.StationId
            ds.Stations.Add(s)
            ' Recording the new name lets later rows, and a later sheet 1 row with the same name,
            ' see it as existing. Such a sheet 1 row is then skipped as a duplicate.
            ExistingStations.Add(s.Name, s.StationId)
        End If

    End Function

End Class
