' Imports survey stations and three kinds of levelling observations from an Excel workbook into a
' DodosDataSet, driving Excel through late-bound COM. Import opens the file and walks worksheets 1
' to 4 in a fixed order: stations, spirit levelling, trig levelling and GPS levelling. Every
' sheet's rows pass through the shared ExistingStations map, which links station names to ids and
' starts with the dataset's stations. Bad rows are skipped and noted in the shared ErrorLog, which
' is offered to the user at the end.
Imports NetistFull.NetistDb

Public Class DodosExcel

    ''' <summary>
    ''' Target dataset for the current Import call. It is set at the start of Import and read by
    ''' every sheet importer.
    ''' </summary>
    Private ds As DodosDataSet
    ''' <summary>
    ''' Station name to StationId map, compared case-insensitively. Every station added by this
    ''' class is also added here, so a later row that names the same station, in any letter case,
    ''' reuses its id.
    ''' </summary>
    Private ExistingStations As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Collects one line per rejected row across all four sheets. Import checks its length
    ''' afterwards to choose between the success message and the error-log prompt.
    ''' </summary>
    Private ErrorLog As System.Text.StringBuilder
    Private opts As NetistOptions

    ''' <summary>
    ''' Fields must be set before any worksheet is read, because the private importers and
    ''' GetStationIdFromObservation read them. Cancelling the dialog leaves the dataset unchanged.
    ''' </summary>
    Public Sub Import(ds As DodosDataSet, opts As NetistOptions, prj As DodosProject)
        Me.ds = ds
        Me.opts = opts
        ErrorLog = New System.Text.StringBuilder

        ' Seeded from rows not marked Deleted, because deleted rows cannot be read. Add throws if
        ' two existing names differ only in letter case, and this happens before the dialog opens.
        ExistingStations = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For Each item In (From s As Station1DRow In ds.Stations Where Not (s.RowState = DataRowState.Deleted) Select New  _
                           KeyValuePair(Of String, Integer)(s.Name, s.StationId))
            ExistingStations.Add(item.Key, item.Value)
        Next

        Using ofile As New OpenFileDialog
            ofile.Filter = "Excel(2007) files (*.xlsx)|*.xlsx|Excel files (*.xls)|*.xls"
            ' Nothing below runs unless the user confirms a file. The progress values 40, 70, 90,
            ' 95 and 100 only mark which sheet is being read.
            If ofile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                prj.ProgressBarVisible(True)
                prj.ProgressBarValue(40)
                Dim xlapp As Object = Nothing
                Dim xlwb As Object = Nothing
                Dim xlws As Object = Nothing
                Dim xlr As Object = Nothing
                Try
                    ' Late binding through CreateObject needs Excel installed but no interop
                    ' reference. The object variables are declared outside the Try so the Finally
                    ' block can release whatever was created before a failure.
                    xlapp = CreateObject("Excel.Application")
                    xlwb = xlapp.Workbooks.Open(ofile.FileName)
                    xlws = xlwb.Worksheets(1)
                    xlr = xlws.UsedRange
                    ' Formatting the used range of sheet 1 with six decimals changes the text each
                    ' cell shows. The station importers parse that displayed text, so coordinates
                    ' come through with six decimals rather than Excel's default rounding. The
                    ' other sheets keep their own formatting.
                    xlr.numberformat = "0.000000"
                    ' Stations must be imported before the observation sheets. Otherwise
                    ' observation names would create bare stations first, and the full station
                    ' rows with the same names would then be skipped by the ContainsKey check.
                    ImportStations(xlr)
                    xlws = xlwb.Worksheets(2)
                    xlr = xlws.UsedRange
                    prj.ProgressBarValue(70)
                    ImportSpiritLevelling(xlr)
                    xlws = xlwb.Worksheets(3)
                    xlr = xlws.UsedRange
                    prj.ProgressBarValue(90)
                    ImportTrigLevelling(xlr)
                    xlws = xlwb.Worksheets(4)
                    xlr = xlws.UsedRange
                    prj.ProgressBarValue(95)
                    ImportGpsLevelling(xlr)
                Catch ex As Exception
                    MessageBox.Show("Error in excel file", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                Finally
                    ' References are released from innermost to outermost. The workbook is closed
                    ' and Excel quit before their references are released, so no hidden Excel
                    ' process is left behind. Finally also hides the progress bar on both success
                    ' and failure.
                    If xlr IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(xlr) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlr)
                    If xlws IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(xlws) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlws)
                    If xlwb IsNot Nothing Then
                        xlwb.Close()
                        If Runtime.InteropServices.Marshal.IsComObject(xlwb) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlwb)
                    End If
                    If xlapp IsNot Nothing Then
                        xlapp.Quit()
                        If Runtime.InteropServices.Marshal.IsComObject(xlapp) Then Runtime.InteropServices.Marshal.ReleaseComObject(xlapp)
                    End If
                    prj.ProgressBarValue(100)
                    prj.ProgressBarVisible(False)
                End Try
                ' A nonzero Length converts to True. Any logged row therefore turns the result
                ' into the warning prompt, even if most rows were imported.
                If ErrorLog.Length Then
                    If MessageBox.Show("Import completed with errors. View errolog?", "Excel File Import",
                                  MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                        ' The error form is shown modeless, so Import returns while the log is
                        ' still open.
                        Dim R As New FileErrorResults
                        R.txtbox.AppendText(ErrorLog.ToString)
                        R.Show()
                    End If
                Else
                    MessageBox.Show("Import completed successfully", "Excel File Import",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End If
        End Using
    End Sub


    ''' <summary>
    ''' Picks the station parser by the coordinate type in the options. For any value other than
    ''' Geodetic or Projected, no stations are read, but the later sheets can still create stations
    ''' from observation names.
    ''' </summary>
    Private Sub ImportStations(range As Object)
        If opts.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
            importgeode(range)
        ElseIf opts.UsedCoordinateType = NetistOptions.CoordinateType.Projected Then
            importprojected(range)
        End If
    End Sub


    ''' <summary>
    ''' Sheet 1 columns are: 1 name, 2 "Ref" marks a known station, 3 height, 4 height sd, 5 geoid
    ''' height, 6 and 7 coordinates. Row 1 of the used range is treated as a header. Each failed
    ''' check logs the row and continues to the next row. The partly filled row R is then discarded,
    ''' because it is only added at the end.
    ''' </summary>
    Private Sub importgeode(range As Object)

        For i = 2 To range.Rows.Count
            ' A new row object is taken on every pass, including blank ones. It only reaches the
            ' table if every check passes and the name is new.
            Dim R = ds.Stations.GetNewStation1D
            If Not range.cells(i, 1).text = "" Then
                R.Name = range.Cells(i, 1).text
                ' Any text other than "Ref", in any letter case, makes the station unknown. This
                ' includes an empty cell.
                If String.Equals(range.Cells(i, 2).text, "Ref", StringComparison.OrdinalIgnoreCase) Then
                    R.Known = True
                Else
                    R.Known = False
                End If
                If range.Cells(i, 3).text = "" Then
                    R.Height = 0
                Else
                    Dim height As Double
                    If Not Double.TryParse(range.Cells(i, 3).text, height) Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.Height = height
                End If
                If range.Cells(i, 4).text = "" Then
                    ' A blank sd is left as Nothing, while blank height, geoid height and
                    ' coordinates become 0.
                    R.HeightSd = Nothing
                Else
                    Dim heightSd As Double
                    If Not Double.TryParse(range.Cells(i, 4).text, heightSd) Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    ' A zero sd is replaced with the spirit-levelling sd column's default, not a
                    ' station default. The sign test below reads the raw cell value rather than
                    ' the parsed number, so a negative entry is rejected while zero passes through
                    ' as the default.
                    If heightSd = 0 Then heightSd = ds.SpiritLevelling.ColumnLevellingSd.DefaultValue
                    If range.cells(i, 4).value < 0 Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.HeightSd = heightSd
                End If

                If range.Cells(i, 5).text = "" Then
                    R.GeoidHeight = 0
                Else
                    Dim geoid As Double
                    If Not Double.TryParse(range.Cells(i, 5).text, geoid) Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.GeoidHeight = geoid
                End If

                If range.Cells(i, 6).text = "" Then
                    R.Coordinate1 = 0
                Else
                    Dim coord1 As Double
                    If Not Double.TryParse(range.Cells(i, 6).text, coord1) Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    ' Geodetic first coordinate must lie within ±90 and the second within ±180.
                    ' For example, 91.5 is rejected, and −90 is accepted.
                    If Math.Abs(coord1) > 90 Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.Coordinate1 = coord1
                End If
                If range.Cells(i, 7).text = "" Then
                    R.Coordinate2 = 0
                Else
                    Dim coord2 As Double
                    If Not Double.TryParse(range.Cells(i, 7).text, coord2) Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    If Math.Abs(coord2) > 180 Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.Coordinate2 = coord2
                End If
                ' A name that already exists, whether from the dataset, an earlier row, or this
                ' sheet, is dropped silently. The first occurrence wins, and nothing is logged for
                ' the duplicate.
                If Not ExistingStations.ContainsKey(R.Name) Then
                    ds.Stations.Add(R)
                    ExistingStations.Add(R.Name, R.StationId)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same column layout and checks as importgeode. The one difference is the coordinate limit:
    ''' each projected coordinate may be at most 10000000000.0 in absolute value instead of the
    ''' latitude and longitude limits.
    ''' </summary>
    Private Sub importprojected(range As Object)

        For i = 2 To range.Rows.Count
            Dim R = ds.Stations.GetNewStation1D
            If Not range.cells(i, 1).text = "" Then
                R.Name = range.Cells(i, 1).text
                If String.Equals(range.Cells(i, 2).text, "Ref", StringComparison.OrdinalIgnoreCase) Then
                    R.Known = True
                Else
                    R.Known = False
                End If
                If range.Cells(i, 3).text = "" Then
                    R.Height = 0
                Else
                    Dim height As Double
                    If Not Double.TryParse(range.Cells(i, 3).text, height) Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.Height = height
                End If
                If range.Cells(i, 4).text = "" Then
                    R.HeightSd = Nothing
                Else
                    Dim heightSd As Double
                    If Not Double.TryParse(range.Cells(i, 4).text, heightSd) Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    If heightSd = 0 Then heightSd = ds.SpiritLevelling.ColumnLevellingSd.DefaultValue
                    If range.cells(i, 4).value < 0 Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.HeightSd = heightSd
                End If
                If range.Cells(i, 5).text = "" Then
                    R.GeoidHeight = 0
                Else
                    Dim geoid As Double
                    If Not Double.TryParse(range.Cells(i, 5).text, geoid) Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.GeoidHeight = geoid
                End If
                If range.Cells(i, 6).text = "" Then
                    R.Coordinate1 = 0
                Else
                    Dim coord1 As Double
                    If Not Double.TryParse(range.Cells(i, 6).text, coord1) Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    If Math.Abs(coord1) > 10000000000.0 Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.Coordinate1 = coord1
                End If
                If range.Cells(i, 7).text = "" Then
                    R.Coordinate2 = 0
                Else
                    Dim coord2 As Double
                    If Not Double.TryParse(range.Cells(i, 7).text, coord2) Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    If Math.Abs(coord2) > 10000000000.0 Then
                        ErrorLog.Append("Error in Ws(1), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.Coordinate2 = coord2
                End If
                ' As in the geodetic path, duplicates by case-insensitive name are skipped without
                ' an error-log entry.
                If Not ExistingStations.ContainsKey(R.Name) Then
                    ds.Stations.Add(R)
                    ExistingStations.Add(R.Name, R.StationId)
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Sheet 2 columns are: 1 at-station, 2 target station, 3 levelling value, 4 sd. A blank first
    ''' cell skips the row without logging. Stations named here that are not yet known are created
    ''' on the fly.
    ''' </summary>
    Private Sub ImportSpiritLevelling(range As Object)
        For i = 2 To range.Rows.Count
            Dim R = ds.SpiritLevelling.GetNewLevellingSet
            Dim stations = DirectCast(ds.Tables("Stations"), NetistDb.Stations1DTable)
            If Not range.cells(i, 1).text = "" Then
                ' Resolving the name may add a new station immediately. That station stays in the
                ' dataset even if a later check on this row rejects the observation.
                R.atStationId = GetStationIdFromObservation(range.cells(i, 1).text)
                If range.Cells(i, 2).text = "" Then
                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    R.TargetStationId = GetStationIdFromObservation(range.cells(i, 2).text)
                End If
                ' An observation from a station to itself is rejected. Because the lookup ignores
                ' case, "a" and "A" count as the same station.
                If R.AtStationId = R.TargetStationId Then
                    ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                End If
                If range.Cells(i, 3).text = "" Then
                    R.LevellingValue = 0
                Else
                    Dim value As Double
                    If Not Double.TryParse(range.Cells(i, 3).text, value) Then
                        ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.LevellingValue = value

                End If
                If range.Cells(i, 4).text = "" Then
                    ' A blank or zero sd takes the column's default. Only an explicitly negative
                    ' parsed sd is logged as an error.
                    R.LevellingSd = ds.SpiritLevelling.ColumnLevellingSd.DefaultValue
                Else
                    Dim sd As Double
                    If Not Double.TryParse(range.Cells(i, 4).text, sd) Then
                        ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    If sd = 0 Then sd = ds.SpiritLevelling.ColumnLevellingSd.DefaultValue
                    If sd < 0 Then
                        ErrorLog.Append("Error in Ws(2), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.LevellingSd = sd
                End If
                ' A ConstraintException raised by the table when adding the row is swallowed. Such
                ' an observation is dropped without being counted in ErrorLog, so the import can
                ' still report success.
                Try
                    ds.SpiritLevelling.Add(R)
                Catch ex As ConstraintException
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sheet 3 columns are: 1 at-station, 2 target, 3 instrument height, 4 target height, 5
    ''' distance (required), 6 distance sd, 7 zenith, 8 zenith sd. Blank heights and a blank zenith
    ''' become 0, and blank sds take their column defaults.
    ''' </summary>
    Private Sub ImportTrigLevelling(range As Object)
        For i = 2 To range.Rows.Count
            Dim R = ds.TrigLevelling.GetNewTotalStationSetRow
            Dim stations = DirectCast(ds.Tables("Stations"), NetistDb.Stations1DTable)
            If Not range.cells(i, 1).text = "" Then
                ' Station names resolve and may create stations before the rest of the row is
                ' validated, exactly as on the spirit-levelling sheet.
                R.AtStationId = GetStationIdFromObservation(range.cells(i, 1).text)
                If range.Cells(i, 2).text = "" Then
                    ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    R.TargetStationId = GetStationIdFromObservation(range.cells(i, 2).text)
                End If
                If R.AtStationId = R.TargetStationId Then
                    ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                End If
                If range.Cells(i, 3).text = "" Then
                    R.InstrumentHeight = 0
                Else
                    Dim value As Double
                    If Not Double.TryParse(range.Cells(i, 3).text, value) Then
                        ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.InstrumentHeight = value
                End If
                If range.Cells(i, 4).text = "" Then
                    R.TargetHeight = 0
                Else
                    Dim value As Double
                    If Not Double.TryParse(range.Cells(i, 4).text, value) Then
                        ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.TargetHeight = value
                End If
                ' Distance is the only required numeric column on any sheet. A blank, unparsable,
                ' zero or negative distance rejects the row.
                If range.Cells(i, 5).text = "" Then
                    ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                End If

                Dim value2 As Double
                If Not Double.TryParse(range.Cells(i, 5).text, value2) Then
                    ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                End If
                ' The positivity test uses the raw cell value, while the stored distance is the
                ' parsed display text. Both come from the same cell.
                If range.cells(i, 5).value <= 0 Then
                    ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                End If
                R.DistanceValue = value2
                If range.Cells(i, 6).text = "" Then
                    R.DistanceSd = ds.TrigLevelling.ColumnDistanceSd.DefaultValue
                Else
                    Dim sd As Double
                    If Not Double.TryParse(range.Cells(i, 6).text, sd) Then
                        ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    If sd = 0 Then sd = ds.TrigLevelling.ColumnDistanceSd.DefaultValue
                    If range.cells(i, 6).value < 0 Then
                        ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.DistanceSd = sd
                End If
                If range.Cells(i, 7).text = "" Then
                    R.ZenithValue = 0
                Else
                    Dim zen As Double
                    If Not Double.TryParse(range.Cells(i, 7).text, zen) Then
                        ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    ElseIf Math.Abs(zen) > 400 Then
                        ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    Else
                        R.ZenithValue = zen
                    End If
                End If
                If range.Cells(i, 8).text = "" Then
                    R.ZenithSd = ds.TrigLevelling.ColumnZenithSd.DefaultValue
                Else
                    Dim zensd As Double
                    If Not Double.TryParse(range.Cells(i, 8).text, zensd) Then
                        ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    If zensd = 0 Then zensd = ds.TrigLevelling.ColumnZenithSd.DefaultValue
                    ' A zero zenith sd is replaced by the column default first. The negative check
                    ' then reads the raw cell, so only truly negative entries are logged.
                    If range.Cells(i, 8).value < 0 Then
                        ErrorLog.Append("Error in Ws(3), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    Else
                        R.ZenithSd = zensd
                    End If
                End If
                ' Constraint violations raised on add are ignored, as on sheet 2. The row is
                ' dropped without a log entry.
                Try
                    ds.TrigLevelling.Add(R)
                Catch ex As ConstraintException
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sheet 4 columns are: 1 at-station, 2 target, 3 height difference value, 4 its sd, 5 DN sd. A
    ''' blank value becomes 0. A blank or zero sd takes the matching GpsLevelling column default,
    ''' and a negative cell is logged.
    ''' </summary>
    Private Sub ImportGpsLevelling(range As Object)
        For i = 2 To range.Rows.Count
            Dim R = ds.GpsLevelling.GetNewGpsLevellingSet
            Dim stations = DirectCast(ds.Tables("Stations"), NetistDb.Stations1DTable)
            If Not range.cells(i, 1).text = "" Then
                ' Unknown station names are created here too, even if the row is rejected
                ' afterwards.
                R.atStationId = GetStationIdFromObservation(range.cells(i, 1).text)
                If range.Cells(i, 2).text = "" Then
                    ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                Else
                    R.targetStationId = GetStationIdFromObservation(range.cells(i, 2).text)
                End If
                If R.AtStationId = R.TargetStationId Then
                    ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                    ErrorLog.AppendLine("")
                    Continue For
                End If
                If range.Cells(i, 3).text = "" Then
                    R.DhValue = 0
                Else
                    Dim value As Double
                    If Not Double.TryParse(range.Cells(i, 3).text, value) Then
                        ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.dhValue = value
                End If
                If range.Cells(i, 4).text = "" Then
                    R.DhSd = ds.GpsLevelling.ColumnDhSd.DefaultValue
                Else
                    Dim sd As Double
                    If Not Double.TryParse(range.Cells(i, 4).text, sd) Then
                        ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    If sd = 0 Then sd = ds.GpsLevelling.ColumnDhSd.DefaultValue
                    If range.cells(i, 4).value < 0 Then
                        ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.dhSd = sd
                End If
                If range.Cells(i, 5).text = "" Then
                    R.DNSd = ds.GpsLevelling.ColumnDNSd.DefaultValue
                Else
                    Dim sd As Double
                    If Not Double.TryParse(range.Cells(i, 5).text, sd) Then
                        ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    If sd = 0 Then sd = ds.GpsLevelling.ColumnDNSd.DefaultValue
                    If range.cells(i, 5).value < 0 Then
                        ErrorLog.Append("Error in Ws(4), Excel line " & i + 1 & ".")
                        ErrorLog.AppendLine("")
                        Continue For
                    End If
                    R.DNSd = sd
                End If
                ' Rows the table refuses with a ConstraintException are discarded silently.
                Try
                    ds.GpsLevelling.Add(R)
                Catch ex As ConstraintException
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the id for a station name, creating the station if the name is not in
    ''' ExistingStations. The lookup is case-insensitive, so "st1" finds an existing "ST1". A newly
    ''' created station carries only its name, and its other fields keep whatever GetNewStation1D
    ''' gave them.
    ''' </summary>
    Private Function GetStationIdFromObservation(name As String) As Integer
        If ExistingStations.ContainsKey(name) Then
            GetStationIdFromObservation = ExistingStations(name)
        Else
            Dim station As NetistDb.Station1DRow = ds.Stations.GetNewStation1D
            station.Name = name
            ' The id is read from the new row before it is added to the table, so it is the id the
            ' row already carries. That same id is stored in ExistingStations, so later rows that
            ' name this station resolve to it without creating another.
            GetStationIdFromObservation = station.StationId
            ds.Stations.Add(station)
            ExistingStations.Add(station.Name, station.StationId)
        End If
    End Function

End Class
