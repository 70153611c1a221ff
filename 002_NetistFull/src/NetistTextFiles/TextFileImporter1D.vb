' Reads a user-chosen, whitespace-separated text file and turns its lines into stations and
' observation sets (spirit levelling, GNSS levelling, total station) in the project's
' DodosDataSet. The constructor indexes the names of existing stations. ImportFile runs the file
' dialog and reports the outcome, and ImportFromTxt walks the lines and dispatches on each line's
' first token. Each Read function takes further tokens from the shared LineReader in a fixed order
' and adds its row only when every check on the line passed. Failed lines go to the shared error
' log with their keyword and line number. Observations that name unknown stations create name-only
' station rows through GetStationIdFromObservation.
Imports NetistFull.NetistDb
Imports System.IO
Imports System.Text

Namespace NetistTextFiles
    Public Class TextFileImporter1D

#Region "Fields"

        Private data As DodosDataSet
        ''' <summary>
        ''' Maps station names to ids, ignoring case. It grows as station lines are read and as
        ''' observations create stations, so duplicate checks and lookups also see stations from
        ''' earlier lines of the same file.
        ''' </summary>
        Private exStations As Dictionary(Of String, Integer)
        Private errors As StringBuilder
        ''' <summary>
        ''' Cursor over the tokens of the current line, shared by every Read function. The order of
        ''' the reads inside each function therefore fixes the field order of a line.
        ''' </summary>
        Private lr As LineReader
        Private codes As Codes
        Private opts As NetistOptions

#End Region

#Region "Constructors"

        Public Sub New(ByVal project As DodosProject)
            data = project.DatabaseData
            exStations = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            ' Deleted rows are left out so their names can be used again. Dictionary.Add throws if
            ' two remaining rows have names that differ only in case.
            For Each row As Station1DRow In data.Stations.Rows
                If row.RowState <> DataRowState.Deleted Then
                    exStations.Add(row.Name, row.StationId)
                End If
            Next

            lr = New LineReader
            errors = New StringBuilder
            codes = New Codes
            opts = project.ProjectOptions
        End Sub

#End Region

#Region "Methods"

        Public Sub ImportFile()
            Dim path As String
            Dim dlgResult As DialogResult
            Using ofd As New OpenFileDialog
                ofd.Filter = "Text Files(*.txt)|*.txt"
                dlgResult = ofd.ShowDialog()
                path = ofd.FileName
            End Using

            ' Any dialog result other than Cancel goes on to import the file named in the dialog.
            If dlgResult <> DialogResult.Cancel Then
                ImportFromTxt(path)
                ' The Integer length converts to Boolean, so any logged text counts as errors and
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

        Private Sub ImportFromTxt(ByVal filepath As String)
            ' Each import starts with a fresh reader and an empty error log.
            lr = New LineReader
            errors.Clear()
            Using oParser As New Microsoft.VisualBasic.FileIO.TextFieldParser(filepath)
                Dim chrSeparator() As Char = {" "c, vbTab}
                Dim lineNum As Integer = 0
                Dim keyWord As String = ""

                While Not (oParser.EndOfData)

                    ' The counter rises before blank and # lines are skipped, so the reported
                    ' number matches the physical line in the file.
                    lineNum += 1

                    Dim line As String = oParser.ReadLine.Trim
                    If String.IsNullOrWhiteSpace(line) OrElse line.StartsWith("#") Then Continue While

                    ' Splitting on spaces and tabs with empty entries dropped turns "a  \tb c"
                    ' into the three tokens a, b and c.
                    Dim lineItems As String() = line.Split(chrSeparator, StringSplitOptions.RemoveEmptyEntries)
                    lr.LineToRead = lineItems

                    ' After trimming, the line is not empty, so at least one token exists and the
                    ' first becomes the keyword.
                    lr.TryReadNextString(keyWord)

                    Dim success As Boolean
                    Select Case keyWord
                        Case codes.Station
                            success = ReadStation()
                        Case codes.SpiritLevelling
                            success = ReadSpiritLevelling()
                        Case codes.GNSSLevelling
                            success = ReadGNSSLevelling()
                        Case codes.TotalStation
                            success = ReadTS()
                        ' A line whose first token matches no code is ignored and counts as a
                        ' success, so it never reaches the error log.
                        Case Else
                            success = True
                    End Select

                    ' A failed line leaves no observation or station row of its own behind,
                    ' because the Read functions add rows only on success.
                    If success = 0 Then
                        errors.AppendLine(String.Format("Error in {0}, at line number {1}", keyWord, lineNum))
                    End If

                End While

            End Using
        End Sub

        ''' <summary>
        ''' Expects, after the keyword: a name, a known flag, a coordinate code with its values,
        ''' then an optional deviation code with a positive value and an optional geoid code with
        ''' one value. Every check runs even after a failure. The row is added and the name
        ''' registered only when no check failed.
        ''' </summary>
        Private Function ReadStation() As Boolean
            Dim rowStation As Station1DRow = data.Stations.GetNewStation1D
            Dim coordType As NetistOptions.CoordinateType = opts.UsedCoordinateType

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
            ' Only the token "Ref", in any case, marks the station as known; any other token, or a
            ' failed read, leaves it unknown.
            If String.Equals(knoStr, "Ref", StringComparison.OrdinalIgnoreCase) Then
                rowStation.Known = True
            Else
                rowStation.Known = False
            End If

            'Read coords
            Dim readValue As Double
            ' A coordinate block counts only when its code agrees with the project's coordinate
            ' type, and And evaluates both sides. Geodetic values need |first| < 90 and |second| <
            ' 180, so 89.5 passes and 90 fails.
            If lr.NextStringIs(codes.GeodeticCoords, True) And coordType = NetistOptions.CoordinateType.Geodetic Then
                If lr.TryReadNextDouble(readValue) AndAlso System.Math.Abs(readValue) < 90 Then
                    rowStation.Coordinate1 = readValue
                Else
                    HasError = True
                End If
                If lr.TryReadNextDouble(readValue) AndAlso System.Math.Abs(readValue) < 180 Then
                    rowStation.Coordinate2 = readValue
                Else
                    HasError = True
                End If
                If lr.TryReadNextDouble(readValue) Then
                    rowStation.Height = readValue
                Else
                    HasError = True
                End If
            ElseIf lr.NextStringIs(codes.ProjectedCoords, True) And coordType = NetistOptions.CoordinateType.Projected Then
                If lr.TryReadNextDouble(readValue) Then
                    rowStation.Coordinate1 = readValue
                Else
                    HasError = True
                End If
                If lr.TryReadNextDouble(readValue) Then
                    rowStation.Coordinate2 = readValue
                Else
                    HasError = True
                End If
                If lr.TryReadNextDouble(readValue) Then
                    rowStation.Height = readValue
                Else
                    HasError = True
                End If
            ElseIf lr.NextStringIs(codes.Height, True) Then
                If lr.TryReadNextDouble(readValue) Then
                    rowStation.Height = readValue
                Else
                    HasError = True
                End If
            Else
                HasError = True
            End If

            'read std.dev for vertical
            Dim readSd As Double
            If lr.NextStringIs(codes.StationSd, True) Then
                ' The deviation must be strictly positive; 0 or a negative value rejects the
                ' station.
                If lr.TryReadNextDouble(readSd) AndAlso readSd > 0 Then
                    rowStation.HeightSd = readSd
                Else
                    HasError = True
                End If
            End If

            Dim geoVal As Double
            If lr.NextStringIs(codes.Geoid, True) Then
                If lr.TryReadNextDouble(geoVal) Then
                    rowStation.GeoidHeight = geoVal
                Else
                    HasError = True
                End If
            End If

            'End read station
            If Not HasError Then
                ' Registering the name right after adding lets later observation lines find this
                ' id, and makes later station lines with the same name fail the duplicate check.
                data.Stations.Add(rowStation)
                exStations.Add(name, rowStation.StationId)
            End If

            Return Not HasError
        End Function

        ''' <summary>
        ''' Layout: keyword, from-station, to-station, instrument height, target height, then any
        ''' number of groups, each a code followed by a value and its standard deviation. The
        ''' heights are written into the row through ByRef arguments.
        ''' </summary>
        Private Function ReadTS() As Boolean
            Dim rowSet As TotalStationSetRow = data.TrigLevelling.GetNewTotalStationSetRow
            Dim HasError As Boolean = Not ConnectObservationToPoints(rowSet)

            If Not lr.TryReadNextDouble(rowSet.InstrumentHeight) Then HasError = True
            If Not lr.TryReadNextDouble(rowSet.TargetHeight) Then HasError = True

            'TS observations
            Dim KeyWord As String
            KeyWord = ""
            Dim readValue As Double
            Dim readSD As Double
            ' Every remaining token must open a group. An unknown code or a stray number sets the
            ' error, but the loop keeps reading to the end of the line.
            While lr.TryReadNextString(KeyWord)
                Select Case KeyWord
                    Case codes.Distance
                        If lr.TryReadNextDouble(readValue) AndAlso readValue > 0 Then
                            rowSet.DistanceValue = readValue
                        Else
                            HasError = True
                        End If

                        If lr.TryReadNextDouble(readSD) AndAlso readSD > 0 Then
                            rowSet.DistanceSd = readSD
                        Else
                            HasError = True
                        End If
                    Case codes.ZenithAngle
                        ' The zenith reading must pass the reader's CheckGonValue, and its
                        ' deviation, like the distance's, must be above 0.
                        If lr.TryReadNextDouble(readValue) AndAlso lr.CheckGonValue(readValue) Then
                            rowSet.ZenithValue = readValue
                        Else
                            HasError = True
                        End If
                        If lr.TryReadNextDouble(readSD) AndAlso readSD > 0 Then
                            rowSet.ZenithSd = readSD
                        Else
                            HasError = True
                        End If
                    Case Else
                        HasError = True
                End Select
            End While
            ' Stations created by ConnectObservationToPoints stay in the dataset even when this
            ' set is rejected.
            If Not HasError Then data.TrigLevelling.Add(rowSet)

            Return Not HasError
        End Function

        ''' <summary>
        ''' After the two station names come a height difference of any sign and a strictly positive
        ''' standard deviation.
        ''' </summary>
        Private Function ReadSpiritLevelling() As Boolean
            Dim rowSet As LevellingSetRow = data.SpiritLevelling.GetNewLevellingSet
            Dim HasError As Boolean = Not ConnectObservationToPoints(rowSet)

            If Not lr.TryReadNextDouble(rowSet.LevellingValue) Then HasError = True
            If Not lr.TryReadNextDouble(rowSet.LevellingSd) OrElse rowSet.LevellingSd <= 0 Then HasError = True

            If Not HasError Then
                data.SpiritLevelling.Add(rowSet)
            End If

            Return Not HasError

        End Function

        ''' <summary>
        ''' Works like ReadSpiritLevelling, plus an optional third number that is stored in DNSd
        ''' only when positive. A missing or non-positive value there is ignored without an error.
        ''' </summary>
        Private Function ReadGNSSLevelling() As Boolean
            Dim rowSet As GpsLevellingSetRow = data.GpsLevelling.GetNewGpsLevellingSet
            Dim HasError As Boolean = Not ConnectObservationToPoints(rowSet)

            If Not lr.TryReadNextDouble(rowSet.DhValue) Then HasError = True
            If Not lr.TryReadNextDouble(rowSet.DhSd) OrElse rowSet.DhSd <= 0 Then HasError = True

            Dim headSd As Double
            If lr.TryReadNextDouble(headSd) AndAlso headSd > 0 Then rowSet.DNSd = headSd

            If Not HasError Then data.GpsLevelling.Add(rowSet)

            Return Not HasError
        End Function

        ''' <summary>
        ''' Returns the cached id for a name. For a new name it adds a station row carrying only
        ''' that name and caches the id read after Add. This lets observations refer to stations
        ''' never declared in a station line.
        ''' </summary>
        Private Function GetStationIdFromObservation(ByVal name As String) As Integer
            If exStations.ContainsKey(name) Then
                Return exStations(name)
            Else
                Dim NewStation As Station1DRow = data.Stations.GetNewStation1D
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
            ' Because lookups ignore case, "a1" and "A1" resolve to the same id, and the line is
            ' rejected as an observation from a station to itself.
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
