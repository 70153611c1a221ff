Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports ClosedXML.Excel
Imports NetistFull.NetistDb
Imports NetistFull.NetistTextFiles
Imports Xunit

' The importers end in a file dialog and a MessageBox; the geodetic text import answers them, the
' other tests drive the parts below them: ImportFromTxt and its error log, and the per-sheet
' readers of the Excel importers.
' Mono's WinForms is not safe to drive from two test threads at once.
<Collection("WinForms")>
Public Class ImportTests

    ''' <summary>
    ''' Binding flags for every reflective lookup below: the importers' fields and reader methods
    ''' are non-public instance members, so the tests reach them only through GetField and GetMethod
    ''' with these flags.
    ''' </summary>
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' Geodetic text sample holding one of each record the tests check: stations with and without
    ''' SD and GEO parts, a TS direction set, a TS angle set, a GB baseline, an SL levelling and an
    ''' AZ azimuth. GeoSheets must hold the same values, or the Excel comparison fails.
    ''' </summary>
    Private Shared ReadOnly GeoText As String() = {
        "# stations first",
        "ST A Ref G 38.000000 23.700000 150.000 SD 0.005 0.005 0.010 GEO 40.10 0 0",
        "ST B New G 38.010000 23.710000 160.000",
        "ST C New G 38.020000 23.690000 170.000 GEO 40.2",
        "ST D New G 38.015000 23.720000 155.000",
        "TS A B 1.600 1.600 DIR 1 18.29709 0.00050 DS 2067.4865 0.0030 ZA 99.00954 0.00100",
        "TS C A D 1.600 1.600 HA 131.33437 0.00050 DS 1954.2868 0.0030",
        "GB A C -554.8992 2154.7008 -424.2450 0.000009 0.000001 0.000001 0.000009 0.000001 0.000025",
        "SL A B 10.123 0.002",
        "AZ A D 55.1234 0.0010"}
    ' The same data as GeoText, one list per sheet of the geodetic template.
    Private Shared ReadOnly GeoSheets As String()() = {
        New String() {"A;Ref;38;23.7;150;0.005;0.005;0.010;40.10", "B;New;38.01;23.71;160", "C;New;38.02;23.69;170;;;;40.2", "D;New;38.015;23.72;155"},
        New String() {"A;B;1.6;1.6;1;18.29709;0.0005;2067.4865;0.003;99.00954;0.001"},
        New String() {"C;A;D;1.6;1.6;131.33437;0.0005;1954.2868;0.003"},
        New String() {"A;C;-554.8992;2154.7008;-424.2450;0.000009;0.000001;0.000001;0.000009;0.000001;0.000025"},
        New String() {"A;B;10.123;0.002"},
        New String() {"A;D;55.1234;0.0010"}}
    ''' <summary>
    ''' Levelling text sample: P2 is given by its height alone (H), and SL, TS and GL each appear
    ''' once. LevSheets holds the same values, and the Excel test needs both imports to yield equal
    ''' datasets.
    ''' </summary>
    Private Shared ReadOnly LevText As String() = {
        "ST BM1 Ref G 38.0000 23.7000 100.0000 SD 0.001 GEO 40.10",
        "ST P1 New G 38.0050 23.7050 101.2000 GEO 40.15",
        "ST P2 New H 102.5",
        "SL BM1 P1 1.2345 0.80",
        "TS BM1 P2 1.500 1.600 DS 250.000 0.003 ZA 99.79850 0.00100",
        "GL BM1 P1 0.7113 0.010"}
    ''' <summary>
    ''' The station columns follow the levelling template's header: height, height sd, geoid height,
    ''' then latitude and longitude. The empty fourth cell of P1 leaves its height sd blank, as the
    ''' missing SD part does in LevText.
    ''' </summary>
    Private Shared ReadOnly LevSheets As String()() = {
        New String() {"BM1;Ref;100;0.001;40.10;38;23.7", "P1;New;101.2;;40.15;38.005;23.705", "P2;New;102.5"},
        New String() {"BM1;P1;1.2345;0.80"},
        New String() {"BM1;P2;1.5;1.6;250;0.003;99.7985;0.001"},
        New String() {"BM1;P1;0.7113;0.010"}}

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test and every import
    ''' parses with the same culture.
    ''' </summary>
    Public Sub New()
        ' As MainFormV2_Load sets it: '.' is the decimal point of every number read.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
    End Sub

    ''' <summary>
    ''' A fresh folder named by a new GUID keeps repeated runs from sharing files. The returned path
    ''' has no extension; callers use it as the project path and as the base of the .xlsx name.
    ''' </summary>
    Private Shared Function NewProjectPath(name As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "import_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, name)
    End Function

    ''' <summary>
    ''' Type.GetField returns Nothing for an unknown name, so a misspelt field name shows up as a
    ''' NullReferenceException at the GetValue or SetValue that follows.
    ''' </summary>
    Private Shared Function Field(o As Object, name As String) As FieldInfo
        Return o.GetType().GetField(name, Hidden)
    End Function

    ' ImportFromTxt on a file of the given lines; returns the error log.
    Private Shared Function ImportText(importer As Object, lines As String()) As String
        ' ImportFromTxt reads from a path, so the lines go to a new temp file first; the path is
        ' the single element of the Invoke argument array.
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllLines(file, lines)
        ' Exceptions thrown inside the importer reach the test wrapped in a
        ' TargetInvocationException.
        importer.GetType().GetMethod("ImportFromTxt", Hidden).Invoke(importer, {file})
        ' The log is read only after the whole file is processed. It is "" when no line was
        ' rejected, and otherwise one entry per rejected line, as the tests build them with Log.
        Return Field(importer, "errors").GetValue(importer).ToString()
    End Function

    ' TextFileImporter3D as InputFile sets it up for a dataset with no stations yet.
    Private Shared Function ImportText(ds As NetistDataSet, lines As String()) As String
        ' The dataset goes into the importer's data field and is filled in place, so callers check
        ' ds after the call and never use a return value.
        Dim importer As New TextFileImporter3D
        Field(importer, "data").SetValue(importer, ds)
        Return ImportText(importer, lines)
    End Function

    ' Import's body below its dialog: sheets by position, each to its reader (sheet 1 of the
    ' levelling import with its number format).
    Private Shared Function ReadWorkbook(importer As Object, ds As DataSet, opts As NetistOptions, file As String, ParamArray readers As String()) As String
        ' All four fields are set before any reader runs: the target dataset, the options, an
        ' empty log and an empty name-to-id map of stations.
        Field(importer, "ds").SetValue(importer, ds)
        Field(importer, "opts").SetValue(importer, opts)
        Field(importer, "ErrorLog").SetValue(importer, New StringBuilder)
        ' The map compares names with OrdinalIgnoreCase, so "S1" and "s1" are one key.
        Field(importer, "ExistingStations").SetValue(importer, New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase))
        ' The readers take a range from Excel's COM object model, so the file that ClosedXML wrote
        ' is reopened here through late-bound Excel automation.
        Dim app = CreateObject("Excel.Application")
        Dim book = app.Workbooks.Open(file)
        For i = 0 To readers.Length - 1
            ' Worksheets is 1-based, so reader i gets sheet i + 1, and readers must be given in
            ' sheet order.
            Dim range = book.Worksheets(i + 1).UsedRange
            ' Only the stations sheet of DodosExcel (i = 0) gets the six-decimal format. Every
            ' other sheet, and every sheet read by SelledorExcel, keeps the template's own
            ' formats.
            If TypeOf importer Is DodosExcel AndAlso i = 0 Then range.NumberFormat = "0.000000"
            ' Each reader is found by name and gets the used range as its only argument.
            importer.GetType().GetMethod(readers(i), Hidden).Invoke(importer, {range})
        Next
        ' The workbook is closed and Excel quits before the log is read; the log lives in the
        ' importer, not in the workbook.
        book.Close()
        app.Quit()
        Return Field(importer, "ErrorLog").GetValue(importer).ToString()
    End Function

    ' Fills a template from row 3 on as a user types: numbers as numbers, the rest as text.
    Private Shared Sub Fill(file As String, sheets As String()())
        ' The template that ExcelTemplates wrote is opened, edited in place and saved back under
        ' the same name.
        Using book As New XLWorkbook(file)
            ' Sheet s of the data goes to worksheet s + 1, and row r to sheet row r + 3. Rows 1
            ' and 2 are left as the template made them; row 2 holds the headers.
            For s = 0 To sheets.Length - 1
                For r = 0 To sheets(s).Length - 1
                    Dim cells = sheets(s)(r).Split(";"c)
                    For c = 0 To cells.Length - 1
                        Dim number As Double
                        Dim cell = book.Worksheet(s + 1).Cell(r + 3, c + 1)
                        ' The invariant culture parses "38.015" with '.' whatever the thread
                        ' culture. For example, "0.0005" is stored as a Double, while "Ref" fails
                        ' to parse and is stored as text.
                        If Double.TryParse(cells(c), NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                            cell.Value = number
                        ElseIf cells(c) <> "" Then
                            cell.Value = cells(c)
                        End If
                    Next
                Next
            Next
            ' The saved file is the one ReadWorkbook opens.
            book.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Each row becomes one line, "Table: v1 v2 ...", with tables and rows in collection order. Two
    ''' datasets give equal dumps only when table order, row order and every value, assigned ids
    ''' included, all match.
    ''' </summary>
    Private Shared Function Dump(ds As DataSet) As String
        Return String.Join(vbLf, From t In ds.Tables.Cast(Of DataTable)() From r In t.Rows.Cast(Of DataRow)()
                                 Select t.TableName & ": " & String.Join(" ", r.ItemArray))
    End Function

    ''' <summary>
    ''' Each expected entry is followed by Environment.NewLine, so a log of n rejected lines is n
    ''' terminated lines and the empty case is "".
    ''' </summary>
    Private Shared Function Log(ParamArray lines As String()) As String
        Return String.Concat(lines.Select(Function(l) l & Environment.NewLine))
    End Function

    ''' <summary>
    ''' The first assertion expects two dialogs, "Open" then "Text File Import", answered with the
    ''' file and OK. The second expects only the closing prompt, answered Yes, so the reopened
    ''' project can only see the data if it was saved.
    ''' </summary>
    <Fact>
    Public Sub TextImport_GeodeticProject_EveryRecordReachesTheDatabase_AndCloseAsksToSaveIt()
        ' GeoProject.ImportFile (Import Text): the file dialog, the import into the working copy,
        ' then orb Close asks to save, and Yes writes the .ndb that the project opens from again.
        Dim path = NewProjectPath("geo"), file = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(file, GeoText)
        ' The project is created from a project type, but it is reopened below with options built
        ' from the path.
        Dim prj As New GeoProject(path, Nothing, New NetistOptions(NetistOptions.ProjectType.Geodetic))
        prj.Show()
        Assert.Equal({"Open", "Text File Import"}, Answering(Sub() prj.ImportFile(INetistProject.InputFileType.Text), file, "OK"))
        Assert.Equal({"Closing geo"}, Answering(AddressOf prj.Close, "Yes"))
        Using reopened As New GeoProject(path, Nothing, New NetistOptions(path))
            Dim back = reopened.DataBaseEditor.LoadDataBase()
            ' ToDictionary throws on a repeated name, so this also checks that no station was
            ' added twice.
            Dim st = back.Stations.Rows.Cast(Of StationRow).ToDictionary(Function(s) s.Name, Function(s) s)
            Assert.Equal({"A", "B", "C", "D"}, st.Keys.OrderBy(Function(k) k))
            Assert.True(st("A").Known AndAlso Not st("B").Known)
            ' C's geoid height 40.2 comes from a GEO part given without any SD part.
            Assert.Equal({38.02, 23.69, 170.0, 40.2}, {st("C").Coordinate1, st("C").Coordinate2, st("C").Coordinate3, st("C").GeoidHeight})
            ' Only the first variance row is read. A is the only station with an SD part, and the
            ' row's VarianceId is A's StationId.
            Dim v = CType(back.StationVariances.Rows(0), StationVarianceRow)
            Assert.Equal({st("A").StationId, 0.005, 0.005, 0.01}, {v.VarianceId, v.SdEast, v.SdNorth, v.SdUp})
            ' The DIR line gives the instrument height, the set number 1, then value and sd pairs
            ' for direction, distance and zenith. Only the instrument height of 1.6 is checked.
            Dim dr = back.TSDirectionSets(0)
            Assert.Equal({st("A").StationId, st("B").StationId}, {dr.AtStationId, dr.TargetStationId})
            Assert.Equal({1.6, 1, 18.29709, 0.0005, 2067.4865, 0.003, 99.00954, 0.001},
                         {dr.InstrumentHeight, dr.DirectionSetNumber, dr.DirectionValue, dr.DirectionSd, dr.DistanceValue, dr.DistanceSd, dr.ZenithValue, dr.ZenithSd})
            ' The three names of an HA line are the at station, the backsight and the target, in
            ' that order.
            Dim ha = back.TSHorizontalAngleSets(0)
            Assert.Equal({st("C").StationId, st("A").StationId, st("D").StationId}, {ha.AtStationId, ha.BackSightStationId, ha.TargetStationId})
            Assert.Equal(131.33437, ha.HorizontalAngleValue)
            ' The HA line has no ZA part, so the zenith stays null rather than 0.
            Assert.Null(ha.ZenithValue)
            Dim gb = back.GpsBaselineSets(0)
            ' Only Qxx and Qzz are checked: the first and last of the six cofactors in the GB
            ' line.
            Assert.Equal({-554.8992, 2154.7008, -424.245, 0.000009, 0.000025}, {gb.Vector.DeltaX, gb.Vector.DeltaY, gb.Vector.DeltaZ, gb.Variance.Qxx, gb.Variance.Qzz})
            Assert.Equal({10.123, 0.002}, {back.LevellingSets(0).LevellingValue, back.LevellingSets(0).LevellingSd})
            Assert.Equal({st("D").StationId, 55.1234, 0.001}, {back.AzimuthSets(0).TargetStationId, back.AzimuthSets(0).AzimuthValue, back.AzimuthSets(0).AzimuthSd})
        End Using
    End Sub

    <Theory>
    <InlineData(NetistOptions.ProjectType.Horizontal, 0)>
    <InlineData(NetistOptions.ProjectType.Local3d, 1)>
    Public Sub TextImport_ProjectedProjects_EastingNorthingSwapped_RecordsTheTypeCannotUseSkipped(type As NetistOptions.ProjectType, levellings As Integer)
        ' The dataset is built alone from the options of the type; the ImportText overload makes
        ' it the importer's data.
        Dim ds As New NetistDataSet(New NetistOptions(type))
        Assert.Equal("", ImportText(ds, {
            "ST A Ref P 500000.0 4200000.0 150.0 SD 0.005 0.005 0.010",
            "ST B New P 500100.5 4200200.25",
            "TS A B DIR 2 18.29709 0.0005",
            "TS B A C HA 131.33437 0.0005",
            "GB A B -554.8 2154.7 -424.2 0.000009 0.000001 0.000001 0.000009 0.000001 0.000025",
            "SL A B 10.123 0.002",
            "AZ A B 55.1234 0.001"}))

        ' The first value is the easting (COORD2), the height defaults to 0; C comes bare from the
        ' angle line.
        Dim b = ds.Stations.Rows.Cast(Of StationRow).Single(Function(s) s.Name = "B")
        ' B's line reads 500100.5 then 4200200.25. The first number lands in Coordinate2 and the
        ' second in Coordinate1, and the missing height becomes 0.
        Assert.Equal({4200200.25, 500100.5, 0}, {b.Coordinate1, b.Coordinate2, b.Coordinate3})
        ' Three stations: A, B and C. C is named only as the target of the HA line.
        Assert.Equal(3, ds.Stations.Rows.Count)
        Assert.Equal(2, ds.TSDirectionSets(0).DirectionSetNumber)
        Assert.Single(ds.TSHorizontalAngleSets.Rows)
        Assert.Single(ds.AzimuthSets.Rows)
        Assert.Empty(ds.GpsBaselineSets.Rows)
        ' The log stayed empty, yet the baseline is dropped for both types, and the SL line is
        ' kept only for Local3d (1) and dropped for Horizontal (0).
        Assert.Equal(levellings, ds.LevellingSets.Rows.Count)
    End Sub

    <Theory>
    <InlineData(NetistOptions.CoordinateType.Geodetic)>
    <InlineData(NetistOptions.CoordinateType.Projected)>
    Public Sub TextImport_LevellingProject_EveryRecordGoesIntoTheProjectDataSet(coords As NetistOptions.CoordinateType)
        ' The coordinate type is set when the options are built, before the project reads them.
        Dim opts As New NetistOptions(NetistOptions.ProjectType.Vertical) With {.UsedCoordinateType = coords}
        Using prj As New DodosProject(NewProjectPath("lev"), Nothing, opts)
            ' ToArray copies LevText, so the edits below never reach the shared array that the
            ' Excel test also uses.
            Dim lines = LevText.ToArray()
            If coords = NetistOptions.CoordinateType.Projected Then
                ' With projected coordinates, BM1 is given by H alone and P1 by P easting and
                ' northing, so no geodetic part is left in the file.
                lines(0) = "ST BM1 Ref H 100.0000 SD 0.001 GEO 40.10"
                lines(1) = "ST P1 New P 1000.5 2000.25 101.2000 GEO 40.15"
            End If
            ' TextFileImporter1D takes the project and writes into prj.DatabaseData, which is read
            ' next; the 3D importer is given its dataset through a field instead.
            Assert.Equal("", ImportText(New TextFileImporter1D(prj), lines))

            Dim ds = prj.DatabaseData
            Dim st = ds.Stations.Rows.Cast(Of Station1DRow).ToDictionary(Function(s) s.Name, Function(s) s)
            Assert.Equal(3, st.Count)
            Assert.True(st("BM1").Known)
            Assert.Equal(0.001, st("BM1").HeightSd)
            ' A station without SD keeps no height sd, so a known one stays fixed.
            Assert.Null(st("P1").HeightSd)
            Dim p1 = If(coords = NetistOptions.CoordinateType.Geodetic, {38.005, 23.705}, {1000.5, 2000.25})
            Assert.Equal({p1(0), p1(1), 101.2, 40.15}, {st("P1").Coordinate1, st("P1").Coordinate2, st("P1").Height, st("P1").GeoidHeight})
            ' P2 came from an H line, so both of its coordinates are 0.
            Assert.Equal({0, 0, 102.5}, {st("P2").Coordinate1, st("P2").Coordinate2, st("P2").Height})
            Assert.Equal({1.2345, 0.8}, {ds.SpiritLevelling(0).LevellingValue, ds.SpiritLevelling(0).LevellingSd})
            ' TrigLevelling rows are read as TotalStationSetRow, and the target is P2 from the TS
            ' line.
            Dim ts = CType(ds.TrigLevelling.Rows(0), TotalStationSetRow)
            Assert.Equal({st("P2").StationId, 1.5, 1.6, 250, 0.003, 99.7985, 0.001},
                         {ts.TargetStationId, ts.InstrumentHeight, ts.TargetHeight, ts.DistanceValue, ts.DistanceSd, ts.ZenithValue, ts.ZenithSd})
            ' No DN sd given: the project's default, sqrt(2) times the geoid height accuracy.
            Assert.Equal({0.7113, 0.01, Math.Sqrt(2) * 0.5}, {ds.GpsLevelling(0).DhValue, ds.GpsLevelling(0).DhSd, ds.GpsLevelling(0).DNSd})
        End Using
    End Sub

    <Fact>
    Public Sub TextImport_RejectedLines_LoggedWithTheirLineNumbers_GoodLinesImported()
        Dim ds As New NetistDataSet(New NetistOptions(NetistOptions.ProjectType.Geodetic))
        Assert.Equal(Log("Error in ST, at line number 3", "Error in ST, at line number 4", "Error in ST, at line number 6", "Error in TS, at line number 7"),
                     ImportText(ds, {
                        "# blank and comment lines count",
                        "ST A Ref G 38.0 23.7 150.0",
                        "ST B New G 38.0x 23.71 160.0",
                        "ST E New P 4200000 500000 10",
                        "",
                        "ST a New G 38.1 23.1 1",
                        "TS A D 1.6 1.6 DIR 1 18.2 0.0005 XX 1 2",
                        "SL A D 1.0 0.002",
                        "st F New G 38 23 1"}))
        ' D, named first by the rejected set, stays; lower-case keywords are passed over.
        Assert.Equal({"A", "D"}, ds.Stations.Rows.Cast(Of StationRow).Select(Function(s) s.Name))
        ' The rejected TS line adds no set, while the SL line that follows it still imports.
        Assert.Empty(ds.TSDirectionSets.Rows)
        Assert.Single(ds.LevellingSets.Rows)

        ' The same checks for the levelling importer, whose project here keeps its default
        ' coordinate type. G is accepted, while P, the height "abc", "bm1" and a DIR set are
        ' rejected.
        Using prj As New DodosProject(NewProjectPath("lev"), Nothing, New NetistOptions(NetistOptions.ProjectType.Vertical))
            Assert.Equal(Log("Error in ST, at line number 2", "Error in ST, at line number 3", "Error in ST, at line number 4", "Error in TS, at line number 5"),
                         ImportText(New TextFileImporter1D(prj), {
                            "ST BM1 Ref G 38.0 23.7 100.0",
                            "ST P1 New P 1000 2000 101.2",
                            "ST P2 New H abc",
                            "ST bm1 New H 5",
                            "TS BM1 P3 1.5 1.6 DIR 1 2 3",
                            "GL BM1 P3 0.7 0.01"}))
            ' P3 is named first by the rejected TS line and still exists, as D does above; the GL
            ' line on it then imports.
            Assert.Equal({"BM1", "P3"}, prj.DatabaseData.Stations.Rows.Cast(Of Station1DRow).Select(Function(s) s.Name))
            Assert.Empty(prj.DatabaseData.TrigLevelling.Rows)
            Assert.Single(prj.DatabaseData.GpsLevelling.Rows)
        End Using
    End Sub

    <Theory>
    <InlineData(NetistOptions.ProjectType.Vertical)>
    <InlineData(NetistOptions.ProjectType.Horizontal)>
    <InlineData(NetistOptions.ProjectType.Local3d)>
    <InlineData(NetistOptions.ProjectType.Geodetic)>
    Public Sub ExcelTemplate_SheetsAndHeadersOfTheProjectType(type As NetistOptions.ProjectType)
        ' The .xlsx sits next to the project path in the same fresh folder.
        Dim path = NewProjectPath("tpl")
        Dim file = path & ".xlsx"
        Dim opts As New NetistOptions(type)
        Dim expected As String()
        Const Ts = "Instrument Height (m)|Target Height (m)|"
        Const Obs = "Distance (m)|Distance Sd (m)|Zenith Angle (grad)|Zenith Sd (grad)"
        Const Sds = "|Sd East (m)|Sd North (m)|Sd Up (m)"
        ' Constructing ExcelTemplates writes the file; the object is not used afterwards.
        If type = NetistOptions.ProjectType.Vertical Then
            Using prj As New DodosProject(path, Nothing, opts)
                Dim template = New ExcelTemplates(prj, file)
            End Using
            expected = {"Stations: Name|Type|Height (m)|Height Sd (m)|Geoid Height (m)|Latitude (deg)|Longitude (deg)",
                        "Spirit Levelling: From|To|Height Difference (m)|Length (km)",
                        "Trigonometric Levelling: From|To|" & Ts & Obs,
                        "GNSS Levelling: From|To|Dh (m)|Dh Sd (m)|DN Sd (m)"}
        Else
            Using prj As New GeoProject(path, Nothing, opts)
                Dim template = New ExcelTemplates(prj, file)
            End Using
            expected = {"Stations: Name|Type|" & If(type = NetistOptions.ProjectType.Geodetic,
                            "Latitude (deg)|Longitude (deg)|Ellipsoidal Height (m)" & Sds & "|Geoid Height (m)",
                            "Easting/X (m)|Northing/Y (m)|" & If(type = NetistOptions.ProjectType.Local3d, "Orthometric", "Ellipsoidal") & " Height (m)" & Sds),
                        "TotalStation(ddz): From|To|" & Ts & "Direction Set|Direction (grad)|Direction Sd (grad)|" & Obs,
                        "TotalStation(adz): From|Backsight|To|" & Ts & "Hor.Angle (grad)|Hor.Angle Sd (grad)|" & Obs,
                        "GNSS Baseline: " & If(type = NetistOptions.ProjectType.Geodetic, "From|To|Dx (m)|Dy (m)|Dz (m)|Qxx (m^2)|Qxy (m^2)|Qxz (m^2)|Qyy (m^2)|Qyz (m^2)|Qzz (m^2)", ""),
                        "Spirit Levelling: From|To|Height Difference (m)|Length (km)",
                        "Azimuth: From|To|Azimuth Angle (grad)|Sd (grad)"}
        End If

        ' Row 2 of each sheet holds the headers. CellsUsed skips blank cells, so for non-geodetic
        ' types the GNSS Baseline sheet exists but its header list is empty.
        Using book As New XLWorkbook(file)
            Assert.Equal(expected, book.Worksheets.Select(Function(s) s.Name & ": " & String.Join("|", s.Row(2).CellsUsed().Select(Function(c) c.GetString()))))
        End Using
    End Sub

    <Theory>
    <InlineData(NetistOptions.ProjectType.Geodetic)>
    <InlineData(NetistOptions.ProjectType.Vertical)>
    Public Sub ExcelImport_FilledTemplate_SameDataAsTheEqualTextFile(type As NetistOptions.ProjectType)
        Dim path = NewProjectPath("xls")
        Dim file = path & ".xlsx"
        Dim opts As New NetistOptions(type)
        Dim fromText As DataSet, fromExcel As DataSet, log As String
        ' Levelling: the template is filled while the project is still open, and the text import
        ' fills the project's own dataset.
        If type = NetistOptions.ProjectType.Vertical Then
            Using prj As New DodosProject(path, Nothing, opts)
                Dim template = New ExcelTemplates(prj, file)
                Fill(file, LevSheets)
                Assert.Equal("", ImportText(New TextFileImporter1D(prj), LevText))
                fromText = prj.DatabaseData
            End Using
            ' The Excel side gets a new DodosDataSet with GetDefaultSdValues applied from the same
            ' options before any reader runs.
            Dim ds As New DodosDataSet()
            ds.GetDefaultSdValues(opts)
            ' The readers are named in the template's sheet order: stations, spirit, trigonometric
            ' and GNSS levelling.
            log = ReadWorkbook(New DodosExcel, ds, opts, file, "ImportStations", "ImportSpiritLevelling", "ImportTrigLevelling", "ImportGpsLevelling")
            fromExcel = ds
        Else
            Using prj As New GeoProject(path, Nothing, opts)
                Dim template = New ExcelTemplates(prj, file)
            End Using
            ' Geodetic: the template is filled after its project is disposed, and both imports go
            ' into standalone datasets.
            Fill(file, GeoSheets)
            fromText = New NetistDataSet(opts)
            ' CType is needed because fromText is declared as DataSet; it selects the
            ' NetistDataSet overload of ImportText.
            Assert.Equal("", ImportText(CType(fromText, NetistDataSet), GeoText))
            fromExcel = New NetistDataSet(opts)
            log = ReadWorkbook(New SelledorExcel, fromExcel, opts, file, "ImportStationsG", "ImportTotalStationDir", "ImportTotalStationHA", "ImportGpsBaseline", "ImportSpiritLevelling", "ImportAzimuth")
        End If

        Assert.Equal("", log)
        ' Every table must hold rows, so a reader that read nothing cannot pass just because the
        ' text side is also empty.
        Assert.All(fromExcel.Tables.Cast(Of DataTable)(), Sub(t) Assert.NotEmpty(t.Rows))
        Assert.Equal(Dump(fromText), Dump(fromExcel))
    End Sub

    <Theory>
    <InlineData(NetistOptions.CoordinateType.Geodetic)>
    <InlineData(NetistOptions.CoordinateType.Projected)>
    Public Sub ExcelImport_LevellingStationSd_ZeroTakesTheDefault_NegativeLogged(coords As NetistOptions.CoordinateType)
        Dim path = NewProjectPath("sd")
        Dim opts As New NetistOptions(NetistOptions.ProjectType.Vertical) With {.UsedCoordinateType = coords}
        Using prj As New DodosProject(path, Nothing, opts)
            Dim template = New ExcelTemplates(prj, path & ".xlsx")
        End Using
        ' Only the stations sheet is filled. The sd values are 0 for S1, -0.002 for S2 and 0.002
        ' for S3, and each geoid height cell is left empty.
        Fill(path & ".xlsx", {New String() {"S1;Ref;100;0;;10;20", "S2;New;101;-0.002;;11;21", "S3;New;102;0.002;;12;22"}})
        Dim ds As New DodosDataSet()

        ' S2 sits on sheet row 4 because Fill starts at row 3, and it is the only row logged.
        Assert.Equal("Error in Ws(1), Excel line 4." & Environment.NewLine, ReadWorkbook(New DodosExcel, ds, opts, path & ".xlsx", "ImportStations"))
        ' S2 is absent, S1's zero became 0.01 and S3 keeps its 0.002.
        Assert.Equal({"S1:0.01", "S3:0.002"}, ds.Stations.Rows.Cast(Of Station1DRow).Select(Function(s) s.Name & ":" & s.HeightSd))
    End Sub

End Class
