' Imports stations and 3D network observations from a whitespace-separated text file into a
' NetistDataSet passed to InputFile. InputFile binds the dataset and shows the dialog, then
' rebuilds the name-to-id index from the existing stations and clears the error log. ImportFromTxt
' reads the lines, dispatches on each first token and, depending on the project type, skips some
' observation kinds. Each Read function takes tokens from the shared LineReader in a fixed order,
' adds its row only when its checks passed, and resolves station names through
' GetStationIdFromObservation, which creates name-only stations for unknown names. Failed lines
' are logged with keyword and line number and reported at the end.
Imports NetistFull.NetistDb
Imports System.IO
Imports System.Text

Namespace NetistTextFiles
    Public Class TextFileImporter3D

#Region "Fields"

        Private data As NetistDataSet
        ''' <summary>
        ''' Maps names to ids, ignoring case. It is rebuilt for each import and extended as stations
        ''' are read or created by observations, so a line can refer to stations declared earlier in
        ''' the same file.
        ''' </summary>
        Private exStations As Dictionary(Of String, Integer)
        Private errors As StringBuilder = New StringBuilder
        ''' <summary>
        ''' Created once in the constructor and reused for every import; each line replaces its
        ''' token array, and all Read functions consume from it in sequence.
        ''' </summary>
        Private lr As LineReader
        Private codes As Codes = New Codes

#End Region

#Region "Constructors"

        ''' <summary>
        ''' data stays unset here. InputFile must assign it before any reading, because
        ''' ImportFromTxt and every Read function use it.
        ''' </summary>
        Public Sub New()
            exStations = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            lr = New LineReader
        End Sub

#End Region

#Region "Methods"

        Public Sub InputFile(ds As NetistDataSet)
            Me.data = ds
            exStations.Clear()
            Dim path As String
            Dim dlgResult As DialogResult
            Using ofd As New OpenFileDialog
                ofd.Filter = "Text Files(*.txt)|*.txt"
                dlgResult = ofd.ShowDialog()
                path = ofd.FileName
            End Using

            If dlgResult <> DialogResult.Cancel Then
                exStations.Clear()
                errors.Clear()
                ' Deleted rows are skipped so their names can be used again. Dictionary.Add throws
                ' if two remaining rows have names that differ only in case.
                For Each row As StationRow In ds.Stations.Rows
                    If row.RowState <> DataRowState.Deleted Then
                        exStations.Add(row.Name, row.StationId)
                    End If
                Next
                ImportFromTxt(path)
                ' A non-zero length converts to True, so any logged line counts as an error and
                ' offers the log to the user.
                If errors.Length Then
                    If MessageBox.Show("Import completed with errors. View errolog?", "Text File Import", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                        Dim FileErrors As New FileErrorResults
                        FileErrors.txtbox.AppendText(errors.ToString)
                        FileErrors.Show()
                    End If
                Else
                    MessageBox.Show("Import completed successfully", "Text File Import", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
            End If
        End Sub

        Private Sub ImportFromTxt(filePath As String)
            Using tfp As New Microsoft.VisualBasic.FileIO.TextFieldParser(filePath)
                Dim lineNumber As Integer = 0
                Dim keyWord As String = ""
                ' The project type is read once per file and decides below which observation kinds
                ' are imported.
                Dim projectType As NetistOptions.ProjectType = data.NetistOptions.NetistProjectType

                While Not tfp.EndOfData
                    ' The counter rises before blank and # lines are skipped, so reported numbers
                    ' match the physical lines of the file.
                    lineNumber += 1

                    Dim line As String = tfp.ReadLine.Trim

                    If String.IsNullOrWhiteSpace(line) OrElse line.StartsWith("#") Then Continue While

                    ' Splitting on spaces and tabs with empty entries dropped turns "a \t b  c"
                    ' into the three tokens a, b and c.
                    Dim lineItems As String() = line.Split({" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)

                    lr.LineToRead = lineItems

                    lr.TryReadNextString(keyWord)

                    Dim readComplete As Boolean
                    Select Case keyWord
                        Case codes.Station
                            readComplete = ReadStation(lineItems)

                        Case codes.TotalStation
                            ' A total station line goes to the horizontal angle reader when
                            ' LineContains finds the horizontal angle code. Otherwise it goes to
                            ' the direction reader. The two readers expect different station
                            ' layouts.
                            If lr.LineContains(codes.HorizontalAngle) Then
                                readComplete = ReadTSHorizontalAngleSetV2()
                            Else
                                readComplete = ReadTSDirectionSetV2()
                            End If

                        Case codes.GNSSBaseline
                            ' Baselines are read only in geodetic projects. In other projects the
                            ' line is skipped through Continue While and is not logged.
                            If projectType <> NetistOptions.ProjectType.Geodetic Then Continue While
                            readComplete = ReadGNSSBaseline()

                        Case codes.SpiritLevelling
                            ' Spirit levelling lines are skipped without a log entry in horizontal
                            ' projects and read in all others.
                            If projectType = NetistOptions.ProjectType.Horizontal Then Continue While
                            readComplete = ReadSpiritLevelling()

                        Case codes.Azimuth
                            readComplete = ReadAzimuth()

                        Case Else
                            ' 1 = 1 is a comparison that yields True, so a line with an unknown
                            ' keyword is ignored without an error entry.
                            readComplete = 1 = 1

                    End Select

                    If readComplete = False Then
                        errors.AppendLine(String.Format("Error in {0}, at line number {1}", keyWord, lineNumber))
                    End If

                End While

            End Using
        End Sub

        ''' <summary>
        ''' Layout: name, known flag, coordinate code with values, then optional variance and geoid
        ''' groups. The station row is added before the optional groups are read. Failures inside
        ''' those groups never reject the line; missing or non-positive values simply stay unset.
        ''' </summary>
        Private Function ReadStation(line As String()) As Boolean
            Dim rowStation As StationRow = data.Stations.GetNewStation
            Dim coordType As NetistOptions.CoordinateType = data.NetistOptions.UsedCoordinateType

            Dim HasError As Boolean

            'Read name and check for errors
            Dim name As String = ""
            If Not lr.TryReadNextString(name) Then
                HasError = True
            Else
                rowStation.Name = name
            End If
            'Check for duplicate station
            If exStations.ContainsKey(name) Then
                HasError = True
            End If

            'Read known
            Dim knoStr As String = ""
            If Not lr.TryReadNextString(knoStr) Then
                HasError = True
            End If
            ' Only the token "Ref", in any case, marks the station as known.
            If String.Equals(knoStr, "Ref", StringComparison.OrdinalIgnoreCase) Then
                rowStation.Known = True
            Else
                rowStation.Known = False
            End If

            'Read coords
            Dim readValue As Double
            ' Geodetic values need |first| < 90 and |second| < 180, so 45.2 passes and 200 fails
            ' the second check. A missing third value becomes 0. And evaluates both sides.
            If lr.NextStringIs(codes.GeodeticCoords, True) And coordType = NetistOptions.CoordinateType.Geodetic Then
                If lr.TryReadNextDouble(readValue) AndAlso Math.Abs(readValue) < 90 Then
                    rowStation.Coordinate1 = readValue
                Else
                    HasError = True
                End If
                If lr.TryReadNextDouble(readValue) AndAlso Math.Abs(readValue) < 180 Then
                    rowStation.Coordinate2 = readValue
                Else
                    HasError = True
                End If
                If lr.TryReadNextDouble(readValue) Then
                    rowStation.Coordinate3 = readValue
                Else
                    rowStation.Coordinate3 = 0
                End If
            ElseIf lr.NextStringIs(codes.ProjectedCoords, True) And coordType = NetistOptions.CoordinateType.Projected Then
                ' Projected values are bounded by |v| < 10^10. The first value is stored in
                ' Coordinate2 and the second in Coordinate1, and a missing third value becomes 0.
                If lr.TryReadNextDouble(readValue) AndAlso Math.Abs(readValue) < 10 ^ 10 Then
                    rowStation.Coordinate2 = readValue
                Else
                    HasError = True
                End If
                If lr.TryReadNextDouble(readValue) AndAlso Math.Abs(readValue) < 10 ^ 10 Then
                    rowStation.Coordinate1 = readValue
                Else
                    HasError = True
                End If
                If lr.TryReadNextDouble(readValue) Then
                    rowStation.Coordinate3 = readValue
                Else
                    rowStation.Coordinate3 = 0
                End If
            Else
                ' A missing coordinate code, or one that does not match the project's coordinate
                ' type, rejects the station.
                HasError = True
            End If

            If Not HasError Then
                data.Stations.Add(rowStation)
                ' The row's name is registered so that later observations reuse this id instead of
                ' creating a new station.
                exStations.Add(rowStation.Name, rowStation.StationId)
            End If

            'Read std.dev and variance
            Dim varRow As StationVarianceRow
            Dim readSD As Double
            ' The group is read only for an accepted station. VarianceId takes the station's id,
            ' and up to three positive values fill SdEast, SdNorth and SdUp in that order.
            If Not HasError And lr.NextStringIs(codes.StationSd, True) Then
                varRow = data.StationVariances.GetNewStationVarianceData
                varRow.VarianceId = rowStation.StationId
                If lr.TryReadNextDouble(readSD) AndAlso readSD > 0 Then
                    varRow.SdEast = readSD
                End If
                If lr.TryReadNextDouble(readSD) AndAlso readSD > 0 Then
                    varRow.SdNorth = readSD
                End If
                If lr.TryReadNextDouble(readSD) AndAlso readSD > 0 Then
                    varRow.SdUp = readSD
                End If
                ' The variance row is added whenever the code was present, even if none of the
                ' three values was read or positive.
                data.StationVariances.Add(varRow)
            End If

            'potential read geoid
            Dim geoVal As Double
            ' Reads up to three numbers: the geoid height, then the two deflection components.
            ' Each missing value is left unset on the row, which is already in the table.
            If Not HasError And lr.NextStringIs(codes.Geoid, True) Then
                If lr.TryReadNextDouble(geoVal) Then
                    rowStation.GeoidHeight = geoVal
                End If
                If lr.TryReadNextDouble(geoVal) Then
                    rowStation.DeflectionXi = geoVal
                End If
                If lr.TryReadNextDouble(geoVal) Then
                    rowStation.DeflectionEta = geoVal
                End If
            End If

            Return Not HasError

        End Function

        ''' <summary>
        ''' Layout: keyword, from-station, to-station, instrument height, target height, then groups
        ''' for direction, distance and zenith angle. The heights are read without checks, so a
        ''' missing height is never reported as an error.
        ''' </summary>
        Private Function ReadTSDirectionSetV2() As Boolean
            Dim rowSet As TSDirectionSetRow = data.TSDirectionSets.GetNewTotalStationSetRow
            Dim HasError As Boolean = Not ConnectObservationToPoints(rowSet)

            'read instrument and target heights
            lr.TryReadNextDouble(rowSet.InstrumentHeight)
            lr.TryReadNextDouble(rowSet.TargetHeight)

            'TS observations
            Dim KeyWord As String
            KeyWord = ""
            ' Every remaining token must open a group. An unknown code or a stray number sets the
            ' error, but the loop keeps reading to the end of the line.
            While lr.TryReadNextString(KeyWord)
                Select Case KeyWord
                    Case codes.Direction

                        Dim dirNr As Integer
                        ' The set number must be an integer from 1 to 10, so 0 and 11 both fail.
                        ' The reading must then pass CheckGonValue, and its deviation must be
                        ' above 0.
                        If lr.TryReadNextInt(dirNr) AndAlso dirNr > 0 And dirNr <= 10 Then
                            rowSet.DirectionSetNumber = dirNr
                        Else
                            HasError = True
                        End If

                        Dim dirReading As Double
                        If lr.TryReadNextDouble(dirReading) AndAlso lr.CheckGonValue(dirReading) Then
                            rowSet.DirectionValue = dirReading
                        Else
                            HasError = True
                        End If

                        Dim dirSd As Double
                        If lr.TryReadNextDouble(dirSd) AndAlso dirSd > 0 Then
                            rowSet.DirectionSd = dirSd
                        Else
                            HasError = True
                        End If

                    Case codes.Distance
                        Dim disReading As Double
                        If lr.TryReadNextDouble(disReading) AndAlso disReading > 0 Then
                            rowSet.DistanceValue = disReading
                        Else
                            HasError = True
                        End If

                        Dim disSd As Double
                        If lr.TryReadNextDouble(disSd) AndAlso disSd > 0 Then
                            rowSet.DistanceSd = disSd
                        Else
                            HasError = True
                        End If

                    Case codes.ZenithAngle

                        Dim zenReading As Double
                        If lr.TryReadNextDouble(zenReading) AndAlso lr.CheckGonValue(zenReading) Then
                            rowSet.ZenithValue = zenReading
                        Else
                            HasError = True
                        End If

                        Dim zenSd As Double
                        If lr.TryReadNextDouble(zenSd) AndAlso zenSd > 0 Then
                            rowSet.ZenithSd = zenSd
                        Else
                            HasError = True
                        End If

                    Case Else
                        HasError = True
                End Select
            End While
            If Not HasError Then
                data.TSDirectionSets.Add(rowSet)
            End If

            Return Not HasError
        End Function

        ''' <summary>
        ''' Layout: keyword, at-station, backsight, target, instrument height, target height, then
        ''' groups for horizontal angle, distance and zenith angle. The backsight comes before the
        ''' target. The three stations must all differ, so "A B A" fails because the target equals
        ''' the at-station.
        ''' </summary>
        Private Function ReadTSHorizontalAngleSetV2() As Boolean
            Dim rowset As TSHorizontalAngleSetRow = data.TSHorizontalAngleSets.GetNewTSHorizontalAngleSet
            Dim atStation As String = ""
            Dim targStation As String = ""
            Dim backStation As String = ""

            Dim HasError As Boolean
            ' And performs both reads even when the first one fails.
            If lr.TryReadNextString(atStation) And lr.TryReadNextString(backStation) Then
                rowset.AtStationId = GetStationIdFromObservation(atStation)
                rowset.BackSightStationId = GetStationIdFromObservation(backStation)
            Else
                HasError = True
            End If

            If rowset.AtStationId = rowset.BackSightStationId Then
                HasError = True
            End If

            If lr.TryReadNextString(targStation) Then
                rowset.TargetStationId = GetStationIdFromObservation(targStation)
                ' Or evaluates both comparisons; a target equal to either of the other stations
                ' rejects the set.
                If rowset.TargetStationId = rowset.BackSightStationId Or rowset.TargetStationId = rowset.AtStationId Then HasError = True
            Else
                HasError = True
            End If

            'read instrument and target heights
            lr.TryReadNextDouble(rowset.InstrumentHeight)
            lr.TryReadNextDouble(rowset.TargetHeight)


            Dim KeyWord As String
            KeyWord = ""
            Dim hzVal As Double
            While lr.TryReadNextString(KeyWord)
                Select Case KeyWord
                    Case codes.HorizontalAngle
                        If lr.TryReadNextDouble(hzVal) AndAlso lr.CheckGonValue(hzVal) Then
                            rowset.HorizontalAngleValue = hzVal
                        Else
                            HasError = True
                        End If

                        Dim dirSd As Double
                        If lr.TryReadNextDouble(dirSd) AndAlso dirSd > 0 Then
                            rowset.HorizontalAngleSd = dirSd
                        Else
                            HasError = True
                        End If

                    Case codes.Distance
                        Dim disReading As Double
                        If lr.TryReadNextDouble(disReading) AndAlso disReading > 0 Then
                            rowset.DistanceValue = disReading
                        Else
                            HasError = True
                        End If

                        Dim disSd As Double
                        If lr.TryReadNextDouble(disSd) AndAlso disSd > 0 Then
                            rowset.DistanceSd = disSd
                        Else
                            HasError = True
                        End If

                    Case codes.ZenithAngle

                        Dim zenReading As Double
                        If lr.TryReadNextDouble(zenReading) AndAlso lr.CheckGonValue(zenReading) Then
                            rowset.ZenithValue = zenReading
                        Else
                            HasError = True
                        End If

                        Dim zenSd As Double
                        If lr.TryReadNextDouble(zenSd) AndAlso zenSd > 0 Then
                            rowset.ZenithSd = zenSd
                        Else
                            HasError = True
                        End If


                    Case Else
                        HasError = True
                End Select
            End While

            If Not HasError Then
                data.TSHorizontalAngleSets.Add(rowset)
            End If

            Return Not HasError
        End Function

        ''' <summary>
        ''' Layout: two station names, a height difference of any sign, then a strictly positive
        ''' standard deviation. The row is added only when every read succeeded.
        ''' </summary>
        Private Function ReadSpiritLevelling() As Boolean
            Dim rowSet As LevellingSetRow = data.LevellingSets.GetNewLevellingSet

            Dim HasError As Boolean = Not ConnectObservationToPoints(rowSet)
            'read spirit Leveling data
            If Not lr.TryReadNextDouble(rowSet.LevellingValue) Then HasError = True
            If Not lr.TryReadNextDouble(rowSet.LevellingSd) OrElse rowSet.LevellingSd <= 0 Then HasError = True

            If Not HasError Then data.LevellingSets.Add(rowSet)

            Return Not HasError

        End Function

        ''' <summary>
        ''' Layout: two station names, an azimuth that passes CheckGonValue, and a standard
        ''' deviation above 0.
        ''' </summary>
        Private Function ReadAzimuth() As Boolean
            Dim rowset As AzimuthSetRow = data.AzimuthSets.GetNewAzimuthSet
            Dim HasError As Boolean = Not ConnectObservationToPoints(rowset)

            ' OrElse skips CheckGonValue when the read failed. The value is read straight into
            ' AzimuthValue through a ByRef argument.
            If Not lr.TryReadNextDouble(rowset.AzimuthValue) OrElse Not lr.CheckGonValue(rowset.AzimuthValue) Then HasError = True
            If Not lr.TryReadNextDouble(rowset.AzimuthSd) OrElse rowset.AzimuthSd <= 0 Then HasError = True

            If Not HasError Then
                data.AzimuthSets.Add(rowset)
            End If
            Return Not HasError
        End Function

        ''' <summary>
        ''' Layout: two station names, three vector components, then the six distinct covariance
        ''' entries in row order Qxx, Qxy, Qxz, Qyy, Qyz, Qzz. Diagonal entries must be positive,
        ''' while off-diagonal entries may have any sign or be zero. Every read runs even after an
        ''' error.
        ''' </summary>
        Private Function ReadGNSSBaseline() As Boolean
            Dim rowset As GpsBaselineSetRow = data.GpsBaselineSets.GetNewGpsBaselineSet
            Dim HasError As Boolean = Not ConnectObservationToPoints(rowset)

            Dim readValue As Double
            'read the baseline vector
            If Not lr.TryReadNextDouble(readValue) Then
                HasError = True
            Else
                rowset.Vector.DeltaX = readValue
            End If
            If Not lr.TryReadNextDouble(readValue) Then
                HasError = True
            Else
                rowset.Vector.DeltaY = readValue
            End If
            If Not lr.TryReadNextDouble(readValue) Then
                HasError = True
            Else
                rowset.Vector.DeltaZ = readValue
            End If

            'read the variance values
            If lr.TryReadNextDouble(readValue) And readValue > 0 Then
                rowset.Variance.Qxx = readValue
            Else
                HasError = True
            End If
            If lr.TryReadNextDouble(readValue) Then
                rowset.Variance.Qxy = readValue
            Else
                HasError = True
            End If
            If lr.TryReadNextDouble(readValue) Then
                rowset.Variance.Qxz = readValue
            Else
                HasError = True
            End If
            If lr.TryReadNextDouble(readValue) And readValue > 0 Then
                rowset.Variance.Qyy = readValue
            Else
                HasError = True
            End If
            If lr.TryReadNextDouble(readValue) Then
                rowset.Variance.Qyz = readValue
            Else
                HasError = True
            End If
            If lr.TryReadNextDouble(readValue) And readValue > 0 Then
                rowset.Variance.Qzz = readValue
            Else
                HasError = True
            End If

            ' Stations created while connecting the two names stay in the dataset even when the
            ' baseline is rejected.
            If Not HasError Then data.GpsBaselineSets.Add(rowset)
            Return Not HasError
        End Function

        ''' <summary>
        ''' Returns the cached id for a name. For a new name it adds a station row carrying only
        ''' that name and caches the id read after Add. Observation lines may therefore name
        ''' stations never declared in a station line.
        ''' </summary>
        Private Function GetStationIdFromObservation(ByVal name As String) As Integer
            If exStations.ContainsKey(name) Then
                Return exStations(name)
            Else
                Dim NewStation As StationRow = data.Stations.GetNewStation
                NewStation.Name = name
                data.Stations.Add(NewStation)
                exStations.Add(name, NewStation.StationId)
                Return NewStation.StationId
            End If
        End Function

        Private Function ConnectObservationToPoints(obs As ObservationSetRow) As Boolean
            'try read stations. if both stations are available add points to them.
            Dim at As String = ""
            Dim targ As String = ""
            Dim HasError As Boolean
            ' And, unlike AndAlso, performs both reads even when the first one fails.
            If lr.TryReadNextString(at) And lr.TryReadNextString(targ) Then
                obs.AtStationId = GetStationIdFromObservation(at)
                obs.TargetStationId = GetStationIdFromObservation(targ)
            Else
                HasError = True
            End If
            ' Because lookups ignore case, "p1" and "P1" resolve to the same id, and the
            ' observation is rejected as pointing from a station to itself.
            If obs.AtStationId = obs.TargetStationId Then HasError = True
            Return Not HasError
        End Function

        Private Sub AddErrorLine(line As String())
            errors.Append("Error in line: ")
            For Each pp As String In line.ToList
                errors.Append(pp & vbTab)
            Next
            errors.AppendLine("")
        End Sub

#End Region

    End Class

End Namespace
