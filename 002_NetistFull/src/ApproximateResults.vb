' Builds an HTML report of approximate station coordinates and lets the user keep or discard them.
' The first constructor serves the legacy height-only path. There, the rows of ds already carry
' computed heights, value holds the earlier heights and q marks which rows got a computed height.
' Every close not started by OK writes value back into the rows. The second constructor reads
' results from apxProc and loads the stored stations table as the 'Previous' side. It then picks
' one of four renderers by project and coordinate type, and on OK it writes accepted coordinates
' back into that table.
Imports System.Text
Imports NetistFull.NetistDb

''' <summary>
''' Represens a form which is used to show the approximate values of a control network.
''' </summary>
''' <seealso cref="System.Windows.Forms.Form">provides the base object for <see cref="ApproximateResults"/> object</seealso>
Public Class ApproximateResults

    ''' <summary>
    ''' The approximate computation procedure
    ''' </summary>
    Private apxProc As COGO.ApproximateComputation

    ''' <summary>
    ''' The stations table
    ''' </summary>
    Private g_apprioriStations As NetistDb.StationsTable

#Region "Private Field"
    ''' <summary>
    ''' The Dodos project
    ''' </summary>
    ''' <remarks>Dodos is the obsolete version of Netist</remarks>
    Private prj As INetistProject

    ''' <summary>
    ''' The dodos ds
    ''' </summary>
    ''' <remarks>Dodos is the obsolete version of Netist</remarks>
    Private ds As DodosDataSet

    ''' <summary>
    ''' The value of approximate coordinates
    ''' </summary>
    Private value() As Double

    ''' <summary>
    ''' For the first height computation we take a look that is is Reference or New station
    ''' </summary>
    Private q() As Boolean

    ''' <summary>
    ''' The closingreason For dodos project when the form is closed
    ''' </summary>
    Private closingreason As Boolean

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ApproximateResults"/> class from <seealso cref="DodosProject">dodos project</seealso>
    ''' </summary>
    ''' <param name="prj">The project.</param>
    ''' <param name="ds">The dodos data set.</param>
    ''' <param name="value">The approximate coordinates in one array.</param>
    ''' <param name="q">The position which the station was unknown, when we where computing 1-d approximate coordinates.</param>
    Public Sub New(ByVal prj As DodosProject, ByVal ds As DodosDataSet, ByVal value() As Double, ByVal q() As Boolean)
        InitializeComponent()
        ' The legacy path fixes the width at 500; the apxProc path keeps the designer size.
        Me.Width = 500
        ' value and q are indexed by the position of each non-deleted row in ds.Stations, so both
        ' arrays need at least that many entries in the same row order, or HtmlFill and the
        ' restore loops go out of range.
        Me.ds = ds
        Me.value = value
        Me.q = q
        Me.prj = prj
        ' False means any close counts as a discard until btn_ok_Click sets it to True.
        closingreason = False  'erhxomaste apo form
        ' HtmlFill reads ds, value, q and prj, so this call must stay after the assignments above.
        HtmlFill()
        ' Attached only in this constructor: the apxProc path has no ds, so closing that form must
        ' not run the height restore.
        AddHandler Me.FormClosing, AddressOf dodos_OnClose
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ApproximateResults"/> class from <paramref name="apxProc"/>
    ''' </summary>
    ''' <param name="apxProc">The  <paramref name="apxProc"/>.</param>
    Public Sub New(ByVal apxProc As COGO.ApproximateComputation)
        InitializeComponent()
        ' Only prj and apxProc are set on this path; ds, value and q stay Nothing, which is why
        ' the legacy button handlers are detached next.
        Me.prj = apxProc.Project
        ' The Handles clauses wire btn_cancel_Click and btn_ok_Click at construction; removing
        ' them keeps btn_cancel_Click from reading ds, and g_OK and g_Cancel take their place.
        RemoveHandler btn_cancel.Click, AddressOf btn_cancel_Click
        RemoveHandler btn_ok.Click, AddressOf btn_ok_Click
        AddHandler btn_ok.Click, AddressOf g_OK
        AddHandler btn_cancel.Click, AddressOf g_Cancel
        Me.apxProc = apxProc
        ' A fresh table that supplies the 'Previous' columns of every report and receives the
        ' accepted values in g_OK.
        g_apprioriStations = New StationsTable
        ' The cast requires the project to be a GeoProject; any other INetistProject throws
        ' InvalidCastException here.
        CType(prj, GeoProject).DataBaseEditor.LoadDataBaseTable(g_apprioriStations)

        ' Geodetic and Local3d projects get three-coordinate reports and Horizontal ones two; for
        ' any other project type no renderer runs and the page stays empty.
        If prj.ProjectOptions.NetistProjectType = NetistOptions.ProjectType.Geodetic Or prj.ProjectOptions.NetistProjectType = NetistOptions.ProjectType.Local3d Then
            ' In the 3D branch only the Projected and Geodetic coordinate types produce a report;
            ' any other value leaves the page empty.
            If prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Projected Then
                g_ShowHtmlProjected3D()
            ElseIf prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
                g_ShowHtmlGeodetic3D()
            End If
        ElseIf prj.ProjectOptions.NetistProjectType = NetistOptions.ProjectType.Horizontal Then
            If prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Projected Then
                g_ShowHtmlProjected2D()
            Else
                ' Every coordinate type other than Projected falls to the geodetic 2D report here,
                ' unlike the 3D branch.
                g_ShowHtmlGeodetic2D()
            End If
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Handles the Load event of the ApproxRes control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub ApproxRes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on Load, after either constructor has already built the report.
        Me.ManualCenterParent()
    End Sub

    ''' <summary>
    ''' Htmls the show for <seealso cref="DodosProject">Dodos</seealso> project.
    ''' </summary>
    Private Sub HtmlShow()
        ' Builds a single-table view of every non-deleted row. The current Height goes under
        ' 'Computed Height' when q(i) is True, '-' appears otherwise, and value(i) goes under
        ' 'Previous Height'.
        Dim str As New StringBuilder
        str.Append("<!DOCTYPE html>")
        str.Append("<html><body>")
        str.Append("<h3> Approximate Coordinates Computation </h3>")
        str.Append(String.Format("<table width={0} border={1}>", "90%", "1"))
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Type</th><th>Computed Height</th><th>Previous Height</th>")
        str.Append("</tr>")
        str.Append("<tr>")
        ' i counts only non-deleted rows, matching the indexing of value and q.
        Dim i As Integer = 0
        For Each drS As Station1DRow In ds.Stations.Rows
            ' Deleted rows are skipped before i advances, so they use no slot in value or q.
            If drS.RowState = DataRowState.Deleted Then Continue For
            str.Append(String.Format("<td style= text-align:center><i>{0}</i></td>", drS.Name))
            If drS.Known Then
                str.Append(String.Format("<td style= text-align:center>{0}</td>", "Reference"))
            Else
                str.Append(String.Format("<td style= text-align:center>{0}</td>", "New"))
            End If
            If (Not q(i)) Then
                str.Append(String.Format("<td style= text-align:center>{0}</td>", "-"))
            Else
                ' Heights are written with four decimals, e.g. 12.3 becomes 12.3000.
                str.Append(String.Format("<td style= text-align:center>{0}</td>", drS.Height.ToString("0.0000")))
            End If
            str.Append(String.Format("<td style= text-align:center>{0}</td>", value(i).ToString("0.0000")))
            str.Append("</tr>")
            i += 1
        Next
        str.Append("</table>")
        str.Append("</body></html>")
        ' Assigning the whole page at once replaces whatever wb held before.
        wb.DocumentText = str.ToString()
    End Sub

    ''' <summary>
    ''' Handles the Click event of the btn_ok control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub btn_ok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_ok.Click
        ' Marking the close as an accept makes dodos_OnClose leave the computed heights in the
        ' rows.
        closingreason = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles the Click event of the btn_cancel control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub btn_cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        ' Writes value back into each non-deleted row in the same order the report uses, undoing
        ' the computed heights.
        closingreason = False
        Dim i As Integer = 0
        For Each drS As Station1DRow In ds.Stations.Rows
            If drS.RowState = DataRowState.Deleted Then Continue For
            drS.Height = value(i)
            i += 1
        Next
        ' Close raises FormClosing, where dodos_OnClose sees closingreason False and writes the
        ' same values a second time, leaving the result unchanged.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles the click event of <seealso cref="DodosProject">Dodos</seealso> project.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="FormClosingEventArgs"/> instance containing the event data.</param>
    Private Sub dodos_OnClose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' Covers every close that did not come from btn_ok_Click, including the window's close
        ' box, so the rows end with the heights from value unless the user accepted.
        If (closingreason = False) Then
            ' Same index walk as the report: non-deleted rows only, in table order.
            Dim i As Integer = 0
            For Each drS As Station1DRow In ds.Stations.Rows
                If drS.RowState = DataRowState.Deleted Then Continue For
                drS.Height = value(i)
                i += 1
            Next

        End If
    End Sub

    ''' <summary>
    ''' Shows in simple html form the approximate results.
    ''' </summary>
    Private Sub HtmlFill()
        ' Produces the legacy report. A header block comes first, then a table of Known rows with
        ' their current height. Last is a table of the other rows that sets each computed height
        ' beside value(i).
        Dim str As New StringBuilder
        str.Append("<!DOCTYPE html><html><body>")
        str.Append("<h2 align=""center""> Approximate Values Computation </h2>")
        str.Append("<hr></hr>")
        str.Append("<table>")
        ' Requires prj to be a DodosProject; the title comes from its Text.
        str.Append(String.Format("<tr><td>Project Name</td><td>{0}</td></tr>", CType(prj, DodosProject).Text))
        ' DateTime.Now is rendered in the current culture's default format.
        str.Append(String.Format("<tr><td>Date</td><td>{0}</td></tr>", DateTime.Now))
        str.Append(String.Format("<tr><td>Coordinate Type</td><td>{0}</td></tr>", "Orthometric Height"))
        str.Append("</table>")
        ' The style block centers every header and cell of the tables that follow.
        str.Append("<style>th,td{text-align:center;}</style>")
        'Reference Stations.
        str.Append("<h3> Reference Stations </h3>")
        str.Append(String.Format("<table border={0} width={1}>", "1", "70%"))
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Height</th>")
        str.Append("</tr>")
        ' i advances for Known rows too, so q and value stay aligned with all non-deleted rows,
        ' not only with the New Stations table.
        Dim i As Integer = 0
        For Each drS As Station1DRow In ds.Stations.Rows
            If drS.RowState = DataRowState.Deleted Then Continue For
            If drS.Known Then   'Egine auvo gia ta Known 
                str.Append("<tr>")
                str.Append(String.Format("<td><i>{0}</i></td><td>{1:0.0000}</td>", drS.Name, drS.Height))
                str.Append("</tr>")
            End If
            i += 1
        Next
        str.Append("</table>")
        'New Stations.
        str.Append("<h3> New Stations </h3>")
        str.Append(String.Format("<table border={0} width={1} >", "1", "99%"))
        str.Append("<tr>")
        str.Append("<th></th>")
        str.Append(String.Format("<th colspan={0}>Computed</th>", "0"))
        str.Append(String.Format("<th colspan={0}>Previous</th>", "0"))
        str.Append("</tr>")
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Height</th>")
        str.Append("<th>Height</th>")
        str.Append("</tr>")
        ' Reset so the second pass walks the same rows again; with non-deleted rows A (Known), B
        ' and C, A appears only above, B reads q(1) and value(1), and C reads q(2) and value(2).
        i = 0
        For Each dr As Station1DRow In ds.Stations.Rows
            If dr.RowState = DataRowState.Deleted Then Continue For
            If dr.Known = False Then
                str.Append("</tr>")
                str.Append(String.Format("<td><i>{0}</i></td>", dr.Name))
                ' q(i) True means this row's height was computed, so the current Height is shown;
                ' otherwise a dash fills the Computed column.
                If q(i) = True Then
                    str.Append(String.Format("<td>{0:0.0000}</td>", dr.Height))
                Else
                    str.Append(String.Format("<td>{0}</td>", "-"))
                End If
                ' value(i) is the height held before the computation, the same value the close
                ' handlers restore.
                str.Append(String.Format("<td>{0:0.0000}</td>", value(i)))
                str.Append("</tr>")
            End If
            i = i + 1
        Next
        str.Append("</table>")
        wb.DocumentText = str.ToString()
    End Sub
#Region "Netist Projects"
    ''' <summary>
    ''' Shows the html form for <seealso cref="NetistProject.ProjectType.Horizontal">2D Projected</seealso> project.
    ''' </summary>
    Private Sub g_ShowHtmlProjected2D()
        ' Builds the 2D projected report from apxProc.ProcessData. It shows a header with
        ' ellipsoid and projection names, an optional warning and the Control stations. Each
        ' NewStation's computed pair then appears beside the stored pair from g_apprioriStations.
        Dim str As New StringBuilder
        Dim stations = apxProc.ProcessData.Stations
        Dim options = apxProc.ProcessData.Options

        str.Append("<!DOCTYPE html><html><body>")
        str.Append("<h2 align=""center""> Approximate Coordinates Computation </h2>")
        str.Append("<hr></hr>")
        str.Append("<table>")
        str.Append(String.Format("<tr><td>Project Name</td><td>{0}</td></tr>", prj.ProjectName))
        str.Append(String.Format("<tr><td>Date</td><td>{0}</td></tr>", DateTime.Now))
        str.Append(String.Format("<tr><td>Coordinate Type</td><td>{0} - {1}</td></tr>", "Easting/X", "Northing/Y"))
        str.Append(String.Format("<tr><td>Ellipsoid</td><td>{0}</td></tr>", options.UsedEllipsoid.EllipsoidName))
        str.Append(String.Format("<tr><td>Projection</td><td>{0}</td></tr>", options.UsedProjection.ProjectionName))
        str.Append("</table>")
        str.Append("<style>th,td{text-align:center;}</style>")
        'Check for unknown stations.
        If apxProc.HasUnknownStations Then
            ' HasUnknownStations only adds this warning; both tables are still rendered, with '--'
            ' where values were not computed.
            str.Append("<h3> Warning </h3> <p> Coordinate approximation failed! Please provide additional reference stations or observations for the network. </p>")
        End If
        str.Append("<h3> Reference Stations </h3>")
        str.Append(String.Format("<table border={0} width={1}>", "1", "70%"))
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Easting/X(m)</th><th>Northing/Y(m)</th>")
        str.Append("</tr>")
        ' Only stations in the Control state are listed; their coordinates come from the
        ' computation data, not from the stored table.
        For Each s As Adjustment.Station In (From st As Adjustment.Station In stations.Values Where st.StationState = Adjustment.Station.State.Control)
            str.Append("<tr>")
            ' The Easting column takes element 1 of Coordinates and the Northing column element 0.
            str.Append(String.Format("<td><i>{0}</i></td><td>{1:0.0000}</td><td>{2:0.0000}</td>", s.Name, s.Coordinates(1), s.Coordinates(0)))
            str.Append("</tr>")
        Next
        str.Append("</table>")
        'New Stations. 
        str.Append("<h3> New Stations </h3>")
        str.Append(String.Format("<table border={0} width={1} >", "1", "99%"))
        str.Append("<tr>")
        str.Append("<th></th>")
        str.Append(String.Format("<th colspan={0}>Computed</th>", "2"))
        str.Append(String.Format("<th colspan={0}>Previous</th>", "2"))
        str.Append("</tr>")
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Easting/X(m)</th><th>Northing/Y(m)</th><th>Easting/X(m)</th><th>Northing/Y(m)</th>")
        str.Append("</tr>")
        ' Iterating key/value pairs keeps the key, which is the primary key used to find the
        ' stored row.
        For Each s In (From st In stations Where st.Value.StationState = Adjustment.Station.State.NewStation)
            Dim station = s.Value
            ' Height is passed as 0 because this report shows only the horizontal pair.
            Dim NewStationCoordinates As New Coordinates.ProjectedCoord(station.Coordinates(0), station.Coordinates(1), 0)
            station = Nothing
            ' Rows.Find searches by primary key and returns Nothing when no row matches, so every
            ' new station needs a stored row or the next line throws.
            Dim stationrow = CType(g_apprioriStations.Rows.Find(s.Key), StationRow)
            Dim RefStationCoordinates As New Coordinates.ProjectedCoord(stationrow.Coordinate1, stationrow.Coordinate2, 0)
            stationrow = Nothing
            str.Append("<tr>")
            str.Append(String.Format("<td><i>{0}</i></td>", s.Value.Name))
            'Quantity Check (null_H)
            If apxProc.IsStationComputed(s.Key, COGO.ApproximateComputation.Position.Horizontal) Then
                ' The horizontal check decides between the computed pair and '--' placeholders;
                ' the Previous pair is printed in both cases.
                str.Append(String.Format("<td>{0:0.0000}</td><td>{1:0.0000}</td>", NewStationCoordinates.Easting, NewStationCoordinates.Northing))
            Else
                str.Append("<td>--</td><td>--</td>")
            End If
            ' Previous values come from Coordinate1 and Coordinate2 of the stored row, wrapped in
            ' the same coordinate type so both sides print through Easting and Northing.
            str.Append(String.Format("<td>{0:0.0000}</td><td>{1:0.0000}</td>", RefStationCoordinates.Easting, RefStationCoordinates.Northing))
            str.Append("</tr>")
        Next
        str.Append("</table>")
        wb.DocumentText = str.ToString
    End Sub

    '''<summary>
    ''' Shows the html form for <seealso cref="NetistProject.ProjectType.Horizontal">2D Geodetic</seealso> project.
    '''</summary>
    Private Sub g_ShowHtmlGeodetic2D()
        ' Follows the projected 2D layout, but it wraps coordinates as GeodeticCoord in degrees
        ' and prints them through LatitudeDMS and LongitudeDMS.
        Dim str As New StringBuilder
        Dim stations = apxProc.ProcessData.Stations
        Dim options = apxProc.ProcessData.Options

        str.Append("<!DOCTYPE html><html><body>")
        str.Append("<h2 align=""center""> Approximate Coordinates Computation </h2>")
        str.Append("<hr></hr>")
        str.Append("<table>")
        str.Append(String.Format("<tr><td>Project Name</td><td>{0}</td></tr>", prj.ProjectName))
        str.Append(String.Format("<tr><td>Date</td><td>{0}</td></tr>", DateTime.Now))
        str.Append(String.Format("<tr><td>Coordinate Type</td><td>{0}/{1}</td></tr>", "Latitude", "Longitude"))
        str.Append(String.Format("<tr><td>Ellipsoid</td><td>{0}</td></tr>", options.UsedEllipsoid.EllipsoidName))
        ' Geodetic coordinates use no projection, so this row holds a dash.
        str.Append(String.Format("<tr><td>Projection</td><td>{0}</td></tr>", "-"))
        str.Append("</table>")
        str.Append("<style>th,td{text-align:center;}</style>")
        'Check for unknown stations.
        If apxProc.HasUnknownStations Then
            str.Append("<h3> Warning </h3> <p> Coordinate approximation failed! Please provide additional reference stations or observations for the network. </p>")
        End If
        str.Append("<h3> Reference Stations </h3>")
        str.Append(String.Format("<table border={0} width={1}>", "1", "70%"))
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Latitude(dms)</th><th>Longitude(dms)</th>")
        str.Append("</tr>")
        For Each s As Adjustment.Station In (From st As Adjustment.Station In stations.Values Where st.StationState = Adjustment.Station.State.Control)
            str.Append("<tr>")
            ' Unit.Degrees makes GeodeticCoord read elements 0 and 1 as degrees; the zero height
            ' is not shown in this table.
            Dim ellpsCoord As New Coordinates.GeodeticCoord(s.Coordinates(0), s.Coordinates(1), 0, Coordinates.GeodeticCoord.Unit.Degrees)
            ' The 0.0000 format is applied to whatever LatitudeDMS and LongitudeDMS return.
            str.Append(String.Format("<td><i>{0}</i></td><td>{1:0.0000}</td><td>{2:0.0000}</td>", s.Name, ellpsCoord.LatitudeDMS, ellpsCoord.LongitudeDMS))
            str.Append("</tr>")
        Next
        str.Append("</table>")
        'New Stations. 
        str.Append("<h3> New Stations </h3>")
        str.Append(String.Format("<table border={0} width={1} >", "1", "99%"))
        str.Append("<tr>")
        str.Append("<th></th>")
        str.Append(String.Format("<th colspan={0}>Computed</th>", "2"))
        str.Append(String.Format("<th colspan={0}>Previous</th>", "2"))
        str.Append("</tr>")
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Latitude(dms)</th><th>Longitude(dms)</th><th>Latitude(dms)</th><th>Longitude(dms)</th>")
        str.Append("</tr>")
        For Each s In (From st In stations Where st.Value.StationState = Adjustment.Station.State.NewStation)
            Dim station = s.Value
            Dim NewStationCoordinates As New Coordinates.GeodeticCoord(station.Coordinates(0), station.Coordinates(1), 0, Coordinates.GeodeticCoord.Unit.Degrees)
            station = Nothing
            ' Stored Coordinate1 and Coordinate2 are also read as degrees, so both sides of the
            ' comparison use the same unit.
            Dim stationrow = CType(g_apprioriStations.Rows.Find(s.Key), StationRow)
            Dim RefStationCoordinates As New Coordinates.GeodeticCoord(stationrow.Coordinate1, stationrow.Coordinate2, 0, Coordinates.GeodeticCoord.Unit.Degrees)
            stationrow = Nothing
            str.Append("<tr>")
            str.Append(String.Format("<td><i>{0}</i></td>", s.Value.Name))
            'Quantity Check (null_H)
            If apxProc.IsStationComputed(s.Key, COGO.ApproximateComputation.Position.Horizontal) Then
                ' Only the horizontal check applies in 2D, since no height column exists.
                str.Append(String.Format("<td>{0:0.0000}</td><td>{1:0.0000}</td>", NewStationCoordinates.LatitudeDMS, NewStationCoordinates.LongitudeDMS))
            Else
                str.Append("<td>--</td><td>--</td>")
            End If
            str.Append(String.Format("<td>{0:0.0000}</td><td>{1:0.0000}</td>", RefStationCoordinates.LatitudeDMS, RefStationCoordinates.LongitudeDMS))
            str.Append("</tr>")
        Next
        str.Append("</table>")
        wb.DocumentText = str.ToString
    End Sub

    ''' <summary>
    ''' Shows the html form for <seealso cref="NetistProject.ProjectType.Local3d">3D Projected</seealso> project.
    ''' </summary>
    Private Sub g_ShowHtmlProjected3D()
        ' Extends the projected 2D report with a height column. Horizontal and vertical results
        ' are checked separately, so a new station can show a computed easting and northing with
        ' '--' for height, or the reverse.
        Dim str As New StringBuilder
        Dim stations = apxProc.ProcessData.Stations
        Dim options = apxProc.ProcessData.Options

        str.Append("<!DOCTYPE html><html><body>")
        str.Append("<h2 align=""center""> Approximate Coordinates Computation </h2>")
        str.Append("<hr></hr>")
        str.Append("<table>")
        str.Append(String.Format("<tr><td>Project Name</td><td>{0}</td></tr>", prj.ProjectName))
        str.Append(String.Format("<tr><td>Date</td><td>{0}</td></tr>", DateTime.Now))
        ' Only the header label follows HeightMode: Ellipsoidal gives 'Ellipsoid Height' and every
        ' other mode 'Orthometric Height'; the printed values still come from the third element.
        Dim coordinateSystemHeightKey = If(options.HeightMode = NetistOptions.HeightType.Ellipsoidal, "Ellipsoid Height", "Orthometric Height")
        str.Append(String.Format("<tr><td>Coordinate Type</td><td>{0} - {1} - {2}</td></tr>", "Easting/X", "Northing/Y", coordinateSystemHeightKey))
        str.Append(String.Format("<tr><td>Ellipsoid</td><td>{0}</td></tr>", options.UsedEllipsoid.EllipsoidName))
        str.Append(String.Format("<tr><td>Projection</td><td>{0}</td></tr>", options.UsedProjection.ProjectionName))
        str.Append("</table>")
        str.Append("<style>th,td{text-align:center;}</style>")
        'Check for unknown stations.
        If apxProc.HasUnknownStations Then
            str.Append("<h3> Warning </h3> <p> Coordinate approximation failed! Please provide additional reference stations or observations for the network. </p>")
        End If
        str.Append("<h3> Reference Stations </h3>")
        str.Append(String.Format("<table border={0} width={1}>", "1", "70%"))
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Easting/X(m)</th><th>Northing/Y(m)</th><th>Height(m)</th>")
        str.Append("</tr>")
        For Each s As Adjustment.Station In (From st As Adjustment.Station In stations.Values Where st.StationState = Adjustment.Station.State.Control)
            str.Append("<tr>")
            ' Element 2 fills the height column.
            str.Append(String.Format("<td><i>{0}</i></td><td>{1:0.0000}</td><td>{2:0.0000}</td><td>{3:0.0000}</td>", s.Name, s.Coordinates(1), s.Coordinates(0), s.Coordinates(2)))
            str.Append("</tr>")
        Next
        str.Append("</table>")
        'New Stations. 
        str.Append("<h3> New Stations </h3>")
        str.Append(String.Format("<table border={0} width={1} >", "1", "99%"))
        str.Append("<tr>")
        str.Append("<th></th>")
        str.Append(String.Format("<th colspan={0}>Computed</th>", "3"))
        str.Append(String.Format("<th colspan={0}>Previous</th>", "3"))
        str.Append("</tr>")
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Easting/X(m)</th><th>Northing/Y(m)</th><th>Height(m)</th><th>Easting/X(m)</th><th>Northing/Y(m)</th><th>Height(m)</th>")
        str.Append("</tr>")
        For Each s In (From st In stations Where st.Value.StationState = Adjustment.Station.State.NewStation)
            Dim station = s.Value
            ' All three computed elements are wrapped, and the third is printed through
            ' EllipsoidHeight whichever height mode is set.
            Dim NewStationCoordinates As New Coordinates.ProjectedCoord(station.Coordinates(0), station.Coordinates(1), station.Coordinates(2))
            station = Nothing
            Dim stationrow = CType(g_apprioriStations.Rows.Find(s.Key), StationRow)
            ' Coordinate3 of the stored row supplies the Previous height.
            Dim RefStationCoordinates As New Coordinates.ProjectedCoord(stationrow.Coordinate1, stationrow.Coordinate2, stationrow.Coordinate3)
            stationrow = Nothing
            str.Append("<tr>")
            str.Append(String.Format("<td><i>{0}</i></td>", s.Value.Name)) 'name
            'Quantity Check (null_H)
            If apxProc.IsStationComputed(s.Key, COGO.ApproximateComputation.Position.Horizontal) Then
                str.Append(String.Format("<td>{0:0.0000}</td><td>{1:0.0000}</td>", NewStationCoordinates.Easting, NewStationCoordinates.Northing))
            Else
                str.Append("<td>--</td><td>--</td>")
            End If
            'Quantity Check (null_V)
            If apxProc.IsStationComputed(s.Key, COGO.ApproximateComputation.Position.Vertical) Then
                ' The vertical check is independent of the horizontal one, so the height cell is
                ' decided on its own.
                str.Append(String.Format("<td>{0:0.0000}</td>", NewStationCoordinates.EllipsoidHeight))
            Else
                str.Append("<td>--</td>")
            End If
            ' The Previous triple is printed in every case, whatever the two checks returned.
            str.Append(String.Format("<td>{0:0.0000}</td><td>{1:0.0000}</td><td>{2:0.0000}</td>", RefStationCoordinates.Easting, RefStationCoordinates.Northing, RefStationCoordinates.EllipsoidHeight))
            str.Append("</tr>")
        Next
        str.Append("</table>")
        wb.DocumentText = str.ToString
    End Sub

    ''' <summary>
    ''' Shows the html form for <seealso cref="NetistProject.ProjectType.Local3d">3D Geodetic</seealso> project.
    ''' </summary>
    Private Sub g_ShowHtmlGeodetic3D()
        ' Geodetic counterpart of the 3D projected report: latitude and longitude in degrees
        ' printed through the DMS properties, plus the third element as height, with the same
        ' separate horizontal and vertical checks.
        Dim str As New StringBuilder
        Dim stations = apxProc.ProcessData.Stations
        Dim options = apxProc.ProcessData.Options

        str.Append("<!DOCTYPE html><html><body>")
        str.Append("<h2 align=""center""> Approximate Coordinates Computation </h2>")
        str.Append("<hr></hr>")
        str.Append("<table>")
        str.Append(String.Format("<tr><td>Project Name</td><td>{0}</td></tr>", prj.ProjectName))
        str.Append(String.Format("<tr><td>Date</td><td>{0}</td></tr>", DateTime.Now))
        ' Same label rule as the projected 3D report; only the header text depends on HeightMode.
        Dim coordinateSystemHeightKey = If(options.HeightMode = NetistOptions.HeightType.Ellipsoidal, "Ellipsoid Height", "Orthometric Height")
        str.Append(String.Format("<tr><td>Coordinate Type</td><td>{0}/{1}/{2}</td></tr>", "Latitude", "Longitude", coordinateSystemHeightKey))
        str.Append(String.Format("<tr><td>Ellipsoid</td><td>{0}</td></tr>", options.UsedEllipsoid.EllipsoidName))
        str.Append(String.Format("<tr><td>Projection</td><td>{0}</td></tr>", "-"))
        str.Append("</table>")
        str.Append("<style>th,td{text-align:center;}</style>")
        'Check for unknown stations.
        If apxProc.HasUnknownStations Then
            str.Append("<h3> Warning </h3> <p> Coordinate approximation failed! Please provide additional reference stations or observations for the network. </p>")
        End If
        str.Append("<h3> Reference Stations </h3>")
        str.Append(String.Format("<table border={0} width={1}>", "1", "70%"))
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Latitude(dms)</th><th>Longitude(dms)</th><th>Height(m)</th>")
        str.Append("</tr>")
        For Each s As Adjustment.Station In (From st As Adjustment.Station In stations.Values Where st.StationState = Adjustment.Station.State.Control)
            str.Append("<tr>")
            ' The third element becomes the height of the GeodeticCoord and is printed through
            ' EllipsoidHeight.
            Dim ellpsCoord As New Coordinates.GeodeticCoord(s.Coordinates(0), s.Coordinates(1), s.Coordinates(2), Coordinates.GeodeticCoord.Unit.Degrees)
            str.Append(String.Format("<td><i>{0}</i></td><td>{1:0.0000}</td><td>{2:0.0000}</td><td>{3:0.0000}</td>", s.Name, ellpsCoord.LatitudeDMS, ellpsCoord.LongitudeDMS, ellpsCoord.EllipsoidHeight))
            str.Append("</tr>")
        Next
        str.Append("</table>")
        'New Stations. 
        str.Append("<h3> New Stations </h3>")
        str.Append(String.Format("<table border={0} width={1} >", "1", "99%"))
        str.Append("<tr>")
        str.Append("<th></th>")
        str.Append(String.Format("<th colspan={0}>Computed</th>", "3"))
        str.Append(String.Format("<th colspan={0}>Previous</th>", "3"))
        str.Append("</tr>")
        str.Append("<tr>")
        str.Append("<th>Station Name</th><th>Latitude(dms)</th><th>Longitude(dms)</th><th>Height(m)</th><th>Latitude(dms)</th><th>Longitude(dms)</th><th>Height(m)</th>")
        str.Append("</tr>")
        For Each s In (From st In stations Where st.Value.StationState = Adjustment.Station.State.NewStation)
            Dim station = s.Value
            Dim NewStationCoordinates As New Coordinates.GeodeticCoord(station.Coordinates(0), station.Coordinates(1), station.Coordinates(2), Coordinates.GeodeticCoord.Unit.Degrees)
            station = Nothing
            Dim stationrow = CType(g_apprioriStations.Rows.Find(s.Key), StationRow)
            ' Stored Coordinate1 and Coordinate2 are read in degrees and Coordinate3 as height,
            ' matching the computed side.
            Dim RefStationCoordinates As New Coordinates.GeodeticCoord(stationrow.Coordinate1, stationrow.Coordinate2, stationrow.Coordinate3, Coordinates.GeodeticCoord.Unit.Degrees)
            stationrow = Nothing
            str.Append("<tr>")
            str.Append(String.Format("<td><i>{0}</i></td>", s.Value.Name)) 'name
            'Quantity Check (null_H)
            If apxProc.IsStationComputed(s.Key, COGO.ApproximateComputation.Position.Horizontal) Then
                str.Append(String.Format("<td>{0:0.0000}</td><td>{1:0.0000}</td>", NewStationCoordinates.LatitudeDMS, NewStationCoordinates.LongitudeDMS))
            Else
                str.Append("<td>--</td><td>--</td>")
            End If
            'Quantity Check (null_V)
            If apxProc.IsStationComputed(s.Key, COGO.ApproximateComputation.Position.Vertical) Then
                ' Printed only when the vertical position was computed; otherwise '--' holds the
                ' cell.
                str.Append(String.Format("<td>{0:0.0000}</td>", NewStationCoordinates.EllipsoidHeight))
            Else
                str.Append("<td>--</td>")
            End If
            str.Append(String.Format("<td>{0:0.0000}</td><td>{1:0.0000}</td><td>{2:0.0000}</td>", RefStationCoordinates.LatitudeDMS, RefStationCoordinates.LongitudeDMS, RefStationCoordinates.EllipsoidHeight))
            str.Append("</tr>")
        Next
        str.Append("</table>")
        wb.DocumentText = str.ToString
    End Sub

    ''' <summary>
    ''' Saves the new coordinates in stations table.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub g_OK(sender As Object, e As EventArgs)
        ' As in the report, a new station's horizontal coordinates are written only when they were
        ' computed, and its height only when it was; everything else keeps its stored value.
        For Each s In (From st In apxProc.ProcessData.Stations Where st.Value.StationState = Adjustment.Station.State.NewStation)
            ' Same key lookup as the reports; a new station without a stored row would leave
            ' station as Nothing and the assignments below would throw.
            Dim station = CType(g_apprioriStations.Rows.Find(s.Key), StationRow)
            If apxProc.IsStationComputed(s.Key, COGO.ApproximateComputation.Position.Horizontal) Then
                ' Elements 0, 1 and 2 go to Coordinate1, Coordinate2 and Coordinate3, the same
                ' pairing the reports use between computed elements and stored fields.
                station.Coordinate1 = s.Value.Coordinates(0)
                station.Coordinate2 = s.Value.Coordinates(1)
            End If
            If apxProc.IsStationComputed(s.Key, COGO.ApproximateComputation.Position.Vertical) Then
                station.Coordinate3 = s.Value.Coordinates(2)
            End If
        Next
        ' The loop only edits the in-memory table; it is handed to DataBaseEditor once, after
        ' every row is updated, which again requires the project to be a GeoProject.
        CType(apxProc.Project, GeoProject).DataBaseEditor.UpdateDataBaseTable(g_apprioriStations)
        ' Marks the project as changed only after the table update has been made.
        prj.HasChanges = True
        ' No FormClosing handler is attached on this path, so closing does nothing further.
        Close()
    End Sub

    ''' <summary>
    ''' Close the form.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub g_Cancel(sender As Object, e As EventArgs)
        ' Closes without touching g_apprioriStations, so no computed value reaches the table.
        Close()
    End Sub
#End Region
End Class
