' Interpolates a geoid height for every station of a project from a geoid grid file, shows the
' results as an HTML report, and saves them only when OK is pressed. Two independent workflows
' share the form, the project and the geoid reader. The dataset workflow runs ComputeGeoid, which
' fills the geoidValues dictionary and the report; its OK handler then copies those values into
' the dataset rows. The GeoProject workflow loads its own station table in the constructor, and
' ShowResults computes heights straight into those rows, writes the report and opens the form
' modally; its OK handler writes the table back through the database editor. In both workflows,
' projected coordinates are first turned into geodetic degrees, and a station outside the grid
' stops the run with a message box.
Imports NetistFull.ProjectionFormulas

Public Class GeoidComputationResults

    ' DODOS
    Private geoidValues As Dictionary(Of Integer, Double)
    Private ds As NetistDb.DodosDataSet

    Private project As INetistProject
    Private geoidReader As GeoidFileReader

    Private Sub GeoidComputationForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ExtensionMethods.ManualCenterParent(Me)
    End Sub

    ''' <summary>
    ''' Constructor for the dataset workflow; the designer Handles clauses keep btn_ok_Click and
    ''' btn_cancel_Click attached.
    ''' </summary>
    Public Sub New(ByVal prj As DodosProject, ByVal d As NetistDb.DodosDataSet, ByVal geoid As GeoidFileReader)

        ' This call is required by the designer.
        InitializeComponent()

        ds = d
        geoidValues = New Dictionary(Of Integer, Double)
        project = prj
        geoidReader = geoid

        Me.Text = "Geoid Interpolation Results"
    End Sub


    ''' <summary>
    ''' Returns False after the out-of-grid message; heights added before the failing station stay
    ''' in geoidValues, and no report is built. Interpolate takes latitude then longitude in
    ''' degrees.
    ''' </summary>
    Public Function ComputeGeoid() As Boolean

        Dim projection As ProjectionFormula = project.ProjectOptions.UsedProjection.GetProjectionFormula(project.ProjectOptions.UsedEllipsoid.CreateEllipsoidObject)
        Try
            For Each r As NetistDb.Station1DRow In ds.Stations.Rows
                ' Reading fields of a deleted DataRow throws, so deleted stations are skipped and
                ' get no entry.
                If r.RowState <> DataRowState.Deleted Then
                    If project.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Projected Then
                        ' Coordinate2 is passed as the first argument and Coordinate1 as the
                        ' second; the result is in radians, latitude at index 0.
                        Dim LatLon As Double() = projection.ReverseFunction(r.Coordinate2, r.Coordinate1)
                        ' Radians to degrees, e.g. π/4 × 180 / π = 45.
                        Dim lat As Double = LatLon(0) * 180.0 / Math.PI
                        Dim lon As Double = LatLon(1) * 180.0 / Math.PI
                        ' Dictionary.Add throws ArgumentException on a repeated StationId; only
                        ' OutOfGridException is caught here.
                        geoidValues.Add(r.StationId, geoidReader.Interpolate(lat, lon))
                    Else
                        ' Geodetic coordinates are passed through as Coordinate1, Coordinate2,
                        ' with no unit conversion.
                        geoidValues.Add(r.StationId, geoidReader.Interpolate(r.Coordinate1, r.Coordinate2))
                    End If
                End If
            Next
        Catch ex As GeoidFileReader.OutOfGridException
            MessageBox.Show("Station(s) out of grid.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        HtmlFill()
        Return True
    End Function

    Private Sub HtmlFill()
        Dim sb As New System.Text.StringBuilder
        sb.Append("<!DOCTYPE html><html><body>")
        sb.Append("<h2 align=""center""> Geoid Height Interpolation </h2>")
        sb.Append("<hr></hr>")
        sb.Append("<table>")
        sb.Append(String.Format("<tr><td>Project Name</td><td>{0}</td></tr>", project.ProjectName))
        sb.Append(String.Format("<tr><td>Date</td><td>{0}</td></tr>", Date.Now))
        If project.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
            sb.Append(String.Format("<tr><td>Coordinate Type</td><td>{0}/{1}</td></tr>", "Latitude", "Longitude"))
        Else
            sb.Append(String.Format("<tr><td>Coordinate Type</td><td>{0}/{1}</td>", "Easting", "Northing"))
        End If

        sb.Append(String.Format("<tr><td>Ellipsoid</td><td>{0}</td></tr>", project.ProjectOptions.UsedEllipsoid.EllipsoidName))
        sb.Append(String.Format("<tr><td>Projection</td><td>{0}</td></tr>", If(project.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic, "-", project.ProjectOptions.UsedProjection.ProjectionName)))
        sb.Append(String.Format("<tr><td>Geoid File</td><td>{0}</td></tr>", project.ProjectOptions.GeoidFilePath))
        sb.Append("</table>")
        sb.Append("<h3> Stations </h3>")
        sb.Append(String.Format("<table width={0} border={1} >", "80%", "1"))
        sb.Append("<tr>")
        If project.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
            sb.Append("<th>Station Name</th><th>Geoid Height</th><th>Latitude(dms)</th><th>Longitude(dms)</th>")
        Else
            sb.Append("<th>Station Name</th><th>Geoid Height</th><th>Easting(m)</th><th>Northing(m)</th>")
        End If
        sb.Append("</tr>")

        sb.Append("<tr>")
        Dim i As Integer = 0
        ' Rows come out in dictionary key order, and each key is looked up again in the table.
        For Each st As Integer In geoidValues.Keys
            ' Rows.Find searches by the table's primary key, so StationId must be that key.
            Dim sRow As NetistDb.Station1DRow = ds.Stations.Rows.Find(st)
            sb.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", sRow.Name))
            ' The "0.0000" format rounds to four decimals, e.g. 12.34567 becomes "12.3457".
            sb.Append(String.Format("<td style= text-align:center>{0}</td>", geoidValues(st).ToString("0.0000")))

            If project.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then

                ' Geodetic coordinates are shown in degrees-minutes-seconds through Deg2Dms, with
                ' 4 passed as the second argument.
                sb.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", Degree.Deg2Dms(sRow.Coordinate1, 4)))
                sb.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", Degree.Deg2Dms(sRow.Coordinate2, 4)))
            Else
                sb.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", sRow.Coordinate1.ToString("0.0000")))
                sb.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", sRow.Coordinate2.ToString("0.0000")))

            End If


            sb.Append("</tr>")
            i += 1
        Next

        sb.Append("</table>")
        sb.Append("</body></html>")
        wb.DocumentText = sb.ToString
    End Sub

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ok.Click
        ' Writes back only stations that got a value in ComputeGeoid.
        For Each st As Integer In geoidValues.Keys
            Dim sRow As NetistDb.Station1DRow = ds.Stations.Rows.Find(st)
            sRow.GeoidHeight = geoidValues(st)
        Next

        Me.Close()
    End Sub

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

#Region "GeoProject"

    Private g_stations As NetistDb.StationsTable

    ''' <summary>
    ''' Constructor for the GeoProject workflow; it leaves ds and geoidValues unset, so only
    ''' ShowResults and the g_ methods apply.
    ''' </summary>
    Public Sub New(ByVal prj As GeoProject, ByVal geoidReader As GeoidFileReader)

        ' This call is required by the designer.
        InitializeComponent()

        project = prj
        Me.geoidReader = geoidReader

        Me.Text = "Geoid Interpolation Results"
        ' Detaches the designer-wired handlers so the buttons act on g_stations instead of ds;
        ' without this, OK would also run btn_ok_Click.
        RemoveHandler Me.btn_cancel.Click, AddressOf Me.btn_cancel_Click
        RemoveHandler Me.btn_ok.Click, AddressOf Me.btn_ok_Click

        AddHandler Me.btn_ok.Click, AddressOf g_OK
        AddHandler Me.btn_cancel.Click, AddressOf g_Cancel

        g_stations = New NetistDb.StationsTable
        ' Loads the station rows that g_CalculateGeoidHeights edits and g_OK saves.
        CType(prj, GeoProject).DataBaseEditor.LoadDataBaseTable(g_stations)

    End Sub

    Public Sub ShowResults()

        Try
            ' On out of grid, rows already processed keep their new GeoidHeight in g_stations, but
            ' the form is never shown, so g_OK cannot save them.
            g_CalculateGeoidHeights()
        Catch ex As GeoidFileReader.OutOfGridException
            MessageBox.Show("Station(s) out of grid.", "Geoid Interpolation", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End Try

        g_WriteHtml()

        ' The project is cast to IWin32Window to act as the dialog owner; that cast fails if the
        ' object does not implement it.
        Me.ShowDialog(CType(project, IWin32Window))
    End Sub

    Private Sub g_CalculateGeoidHeights()

        Dim orProjection As NetistOptions.CoordinateType
        Dim projection As ProjectionFormula = Nothing

        With project.ProjectOptions
            orProjection = .UsedCoordinateType
            ' The projection formula is built whatever the coordinate type, but only the projected
            ' branch uses it.
            projection = .UsedProjection.GetProjectionFormula(.UsedEllipsoid.CreateEllipsoidObject)
        End With

        For Each stRow As NetistDb.StationRow In g_stations.Rows
            Dim station As Coordinates.GeodeticCoord

            If orProjection = NetistOptions.CoordinateType.Projected Then
                ' Height 0.0 is passed because only the horizontal position matters for the grid
                ' lookup; Convert yields a geodetic coordinate.
                station = New Coordinates.ProjectedCoord(stRow.Coordinate1, stRow.Coordinate2, 0.0).Convert(projection)
            Else
                station = New Coordinates.GeodeticCoord(stRow.Coordinate1, stRow.Coordinate2, 0.0, Coordinates.GeodeticCoord.Unit.Degrees)
            End If


            ' Arguments follow the same latitude, longitude in degrees order as ComputeGeoid,
            ' taken from the station's default indexer and its Longitude.
            Dim gHeight As Double = geoidReader.Interpolate(station(Coordinates.GeodeticCoord.Unit.Degrees),
                                                            station.Longitude(Coordinates.GeodeticCoord.Unit.Degrees))

            ' Heights go directly into the in-memory table; nothing reaches the database before
            ' g_OK.
            stRow.GeoidHeight = gHeight
        Next

    End Sub

    Private Sub g_WriteHtml()
        Dim sb As New System.Text.StringBuilder

        Dim op As NetistOptions = project.ProjectOptions
        Dim orProjection As NetistOptions.CoordinateType = op.UsedCoordinateType

        sb.Append("<!DOCTYPE html><html><body>")
        sb.Append("<h2 align=""center""> Geoid Height Interpolation </h2>")
        sb.Append("<hr></hr>")
        sb.Append("<table>")
        sb.AppendFormat("<tr><td>Project Name</td><td>{0}</td></tr>", project.ProjectName)
        sb.AppendFormat("<tr><td>Date</td><td>{0}</td></tr>", Date.Now)
        If orProjection = NetistOptions.CoordinateType.Geodetic Then
            sb.AppendFormat("<tr><td>Coordinate Type</td><td>{0} - {1}</td></tr>", "Latitude", "Longitude")
        Else
            sb.AppendFormat("<tr><td>Coordinate Type</td><td>{0} - {1}</td>", "Easting/X", "Northing/Y")
        End If
        sb.AppendFormat("<tr><td>Ellipsoid</td><td>{0}</td></tr>", op.UsedEllipsoid.EllipsoidName)
        sb.AppendFormat("<tr><td>Projection</td><td>{0}</td></tr>", If(op.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic, "-", op.UsedProjection.ProjectionName))
        sb.AppendFormat("<tr><td>Geoid File</td><td>{0}</td></tr>", op.GeoidFilePath)
        sb.Append("</table>")

        ' One style rule centres every cell, in place of the per-cell inline styles of HtmlFill.
        sb.Append("<style>th,td{text-align:center;}</style>")

        sb.Append("<h3> Stations </h3>")
        sb.AppendFormat("<table border={0} width={1} >", "1", "80%")
        sb.Append("<tr>")

        If orProjection = NetistOptions.CoordinateType.Geodetic Then
            sb.Append("<th>Station Name</th><th>Geoid Height</th><th>Latitude(dms)</th><th>Longitude(dms)</th>")
        Else
            sb.Append("<th>Station Name</th><th>Geoid Height</th><th>Easting/X(m)</th><th>Northing/Y(m)</th>")
        End If

        sb.Append("</tr>")

        For Each stRow As NetistDb.StationRow In g_stations.Rows
            sb.Append("<tr>")
            sb.AppendFormat("<td><i>{0}</i></td>", stRow.Name)
            If orProjection = NetistOptions.CoordinateType.Geodetic Then
                ' {0:0.0000} gives four decimals, e.g. 3.14159 shows as "3.1416".
                sb.AppendFormat("<td>{0:0.0000}</td><td>{1}</td><td>{2}</td>", stRow.GeoidHeight, Degree.Deg2Dms(stRow.Coordinate1, 4), Degree.Deg2Dms(stRow.Coordinate2, 4))
            Else
                ' Projected rows show Coordinate2 under Easting/X and Coordinate1 under
                ' Northing/Y.
                sb.AppendFormat("<td>{0:0.0000}</td><td>{1:0.0000}</td><td>{2:0.0000}</td>", stRow.GeoidHeight, stRow.Coordinate2, stRow.Coordinate1)
            End If
            sb.Append("</tr>")
        Next

        sb.Append("</table>")
        wb.DocumentText = sb.ToString
    End Sub

    Private Sub g_OK(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Persists the edited GeoidHeight values through the project's database editor, then flags
        ' the project as changed.
        CType(project, GeoProject).DataBaseEditor.UpdateDataBaseTable(g_stations)
        project.HasChanges = True
        Me.Close()
    End Sub

    Private Sub g_Cancel(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Closing without UpdateDataBaseTable discards the computed heights.
        Me.Close()
    End Sub
#End Region

End Class
