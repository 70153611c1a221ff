''' <summary>
''' Builds blank Excel input workbooks whose sheets carry only column headings in row 2, one layout
''' for a levelling project and one for a geodetic project. Excel is driven through late-bound COM
''' automation: each path starts an Excel instance, fills a new workbook, saves it to the given
''' path, then closes the book, quits Excel and releases the COM objects. The levelling constructor
''' does all the work itself. The geodetic constructor stores the project, its type and the path in
''' fields and then calls GeodeticTemplate, which reads them. Several headings follow the project's
''' options, so one project type can yield different column layouts.
''' </summary>
Public Class ExcelTemplates

    ''' <summary>
    ''' Set only by the levelling constructor, whose options choose the levelling-Sd and coordinate
    ''' headings.
    ''' </summary>
    Private Dproj As DodosProject
    ''' <summary>
    ''' Set only by the geodetic constructor and read by GeodeticTemplate for its option-dependent
    ''' headings.
    ''' </summary>
    Private Gproj As GeoProject
    Private type As NetistOptions.ProjectType

    ''' <summary>
    ''' Target path read by GeodeticTemplate; the levelling constructor uses its own parameter
    ''' instead.
    ''' </summary>
    Dim filename As String

    ''' <summary>
    ''' Creates and saves the levelling template at once; if Excel cannot start, no file is written.
    ''' </summary>
    Sub New(prj As DodosProject, filename As String)
        Dproj = prj
        ' Left untyped so the Excel calls below bind at run time, without a reference to an Excel
        ' type library.
        Dim app
        ' If Excel cannot be started, the user is warned and the method returns before any
        ' workbook exists.
        Try
            app = CreateObject("Excel.Application")
        Catch ex As Exception
            MessageBox.Show("No excel application detected", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try
        ' A new workbook already holds a sheet, which is renamed and reused as the first template
        ' sheet.
        Dim book = app.Workbooks.Add
        Dim sheet1 = book.Worksheets(1)
        With sheet1
            .name = "GNSS Levelling"
            ' Headings go in row 2 while row 1 stays empty.
            .cells(2, 1) = "From"
            .cells(2, 2) = "To"
            .cells(2, 3) = "Dh (m)"
            .cells(2, 4) = "Dh Sd (m)"
            .cells(2, 5) = "DN Sd (m)"
        End With

        ' Worksheets.Add without arguments inserts before the active sheet and activates the new
        ' one, so the saved tab order is Stations, Spirit Levelling, Trigonometric Levelling, GNSS
        ' Levelling.
        Dim sheet2 = book.worksheets.Add
        With sheet2
            .name = "Trigonometric Levelling"
            .cells(2, 1) = "From"
            .cells(2, 2) = "To"
            .cells(2, 3) = "Instrument Height (m)"
            .cells(2, 4) = "Target Height (m)"
            .cells(2, 5) = "Distance (m)"
            .cells(2, 6) = "Distance Sd (m)"
            .cells(2, 7) = "Zenith Angle (grad)"
            .cells(2, 8) = "Zenith Sd (grad)"
        End With

        Dim sheet3 = book.worksheets.add
        With sheet3
            .name = "Spirit Levelling"
            .cells(2, 1) = "From"
            .cells(2, 2) = "To"
            .cells(2, 3) = "Height Difference (m)"
            ' Option value 0 makes column 4 a line length in km; any other value makes it a direct
            ' standard deviation in metres.
            If Dproj.ProjectOptions.UsedLevellingSdType = 0 Then
                .cells(2, 4) = "Length (km)"
            Else
                .cells(2, 4) = "Sd (m)"
            End If
        End With

        Dim sheet4 = book.worksheets.add
        With sheet4
            .name = "Stations"
            .cells(2, 1) = "Name"
            .cells(2, 2) = "Type"
            .cells(2, 3) = "Height (m)"
            .cells(2, 4) = "Height Sd (m)"
            .cells(2, 5) = "Geoid Height (m)"
            ' Value 0 gives latitude/longitude in degrees; any other value gives easting/northing
            ' in metres.
            If Dproj.ProjectOptions.UsedCoordinateType = 0 Then
                .cells(2, 6) = "Latitude (deg)"
                .cells(2, 7) = "Longitude (deg)"
            Else
                .cells(2, 6) = "Easting (m)"
                .cells(2, 7) = "Northing (m)"
            End If
        End With

        ' SaveAs and the cleanup after it sit outside the Try, so a COM error here propagates to
        ' the caller.
        book.SaveAs(filename)

        ' The book is closed before Excel is told to quit, and the COM references are released so
        ' the Excel process can end.
        If Runtime.InteropServices.Marshal.IsComObject(sheet1) Then Runtime.InteropServices.Marshal.ReleaseComObject(sheet1)
        book.Close()
        If Runtime.InteropServices.Marshal.IsComObject(book) Then Runtime.InteropServices.Marshal.ReleaseComObject(book)
        app.Quit()
        If Runtime.InteropServices.Marshal.IsComObject(app) Then Runtime.InteropServices.Marshal.ReleaseComObject(app)
    End Sub

    Sub New(proj As GeoProject, filename As String)
        Gproj = proj
        type = Gproj.ProjectOptions.NetistProjectType
        Me.filename = filename
        GeodeticTemplate()
    End Sub

    ''' <summary>
    ''' Follows the same COM flow as the levelling constructor but with six sheets, whose tabs end
    ''' as Stations, TotalStation(ddz), TotalStation(adz), GNSS Baseline, Spirit Levelling, Azimuth.
    ''' </summary>
    Private Sub GeodeticTemplate()
        Dim app
        Try
            app = CreateObject("Excel.Application")
        Catch ex As Exception
            MessageBox.Show("No excel application detected", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try
        Dim book = app.Workbooks.Add
        Dim sheet1 = book.Worksheets(1)
        With sheet1
            .name = "Azimuth"
            .cells(2, 1) = "From"
            .cells(2, 2) = "To"
            .cells(2, 3) = "Azimuth Angle (grad)"
            .cells(2, 4) = "Sd (grad)"
        End With

        Dim sheet2 = book.worksheets.add
        With sheet2
            .name = "Spirit Levelling"
            .cells(2, 1) = "From"
            .cells(2, 2) = "To"
            .cells(2, 3) = "Height Difference (m)"
            If Gproj.ProjectOptions.UsedLevellingSdType = 0 Then
                .cells(2, 4) = "Length (km)"
            Else
                .cells(2, 4) = "Sd (m)"
            End If
        End With

        Dim sheet3 = book.worksheets.Add
        With sheet3
            .name = "GNSS Baseline"
            ' For non-geodetic projects this sheet is still created and named but gets no
            ' headings. For geodetic ones it gets three baseline components and the six distinct
            ' entries of a symmetric 3x3 matrix.
            If Gproj.ProjectOptions.NetistProjectType = NetistOptions.ProjectType.Geodetic Then
                .cells(2, 1) = "From"
                .cells(2, 2) = "To"
                .cells(2, 3) = "Dx (m)"
                .cells(2, 4) = "Dy (m)"
                .cells(2, 5) = "Dz (m)"
                .cells(2, 6) = "Qxx (m^2)"
                .cells(2, 7) = "Qxy (m^2)"
                .cells(2, 8) = "Qxz (m^2)"
                .cells(2, 9) = "Qyy (m^2)"
                .cells(2, 10) = "Qyz (m^2)"
                .cells(2, 11) = "Qzz (m^2)"
            End If
        End With

        Dim sheet4 = book.worksheets.add
        With sheet4
            .name = "TotalStation(adz)"
            .cells(2, 1) = "From"
            .cells(2, 2) = "Backsight"
            .cells(2, 3) = "To"
            .cells(2, 4) = "Instrument Height (m)"
            .cells(2, 5) = "Target Height (m)"
            .cells(2, 6) = "Hor.Angle (grad)"
            .cells(2, 7) = "Hor.Angle Sd (grad)"
            .cells(2, 8) = "Distance (m)"
            .cells(2, 9) = "Distance Sd (m)"
            .cells(2, 10) = "Zenith Angle (grad)"
            .cells(2, 11) = "Zenith Sd (grad)"
        End With

        Dim sheet5 = book.worksheets.add
        With sheet5
            .name = "TotalStation(ddz)"
            .cells(2, 1) = "From"
            .cells(2, 2) = "To"
            .cells(2, 3) = "Instrument Height (m)"
            .cells(2, 4) = "Target Height (m)"
            ' Unlike the adz sheet, rows carry a Direction Set column instead of a backsight
            ' station.
            .cells(2, 5) = "Direction Set"
            .cells(2, 6) = "Direction (grad)"
            .cells(2, 7) = "Direction Sd (grad)"
            .cells(2, 8) = "Distance (m)"
            .cells(2, 9) = "Distance Sd (m)"
            .cells(2, 10) = "Zenith Angle (grad)"
            .cells(2, 11) = "Zenith Sd (grad)"
        End With

        Dim sheet6 = book.worksheets.add
        With sheet6
            .name = "Stations"
            .cells(2, 1) = "Name"
            .cells(2, 2) = "Type"
            If Gproj.ProjectOptions.UsedCoordinateType = 0 Then
                .cells(2, 3) = "Latitude (deg)"
                .cells(2, 4) = "Longitude (deg)"
            Else
                .cells(2, 3) = "Easting/X (m)"
                .cells(2, 4) = "Northing/Y (m)"
            End If
            ' HeightMode 0 labels column 5 ellipsoidal; any other value labels it orthometric.
            If Gproj.ProjectOptions.HeightMode = 0 Then
                .cells(2, 5) = "Ellipsoidal Height (m)"
            Else
                .cells(2, 5) = "Orthometric Height (m)"
            End If
            .cells(2, 6) = "Sd East (m)"
            .cells(2, 7) = "Sd North (m)"
            .cells(2, 8) = "Sd Up (m)"
            ' Only geodetic projects get a ninth column for geoid height.
            If Gproj.ProjectOptions.NetistProjectType = NetistOptions.ProjectType.Geodetic Then
                .cells(2, 9) = "Geoid Height (m)"
            End If
        End With

        book.SaveAs(filename)

        If Runtime.InteropServices.Marshal.IsComObject(sheet1) Then Runtime.InteropServices.Marshal.ReleaseComObject(sheet1)
        book.Close()
        If Runtime.InteropServices.Marshal.IsComObject(book) Then Runtime.InteropServices.Marshal.ReleaseComObject(book)
        app.Quit()
        If Runtime.InteropServices.Marshal.IsComObject(app) Then Runtime.InteropServices.Marshal.ReleaseComObject(app)
    End Sub

End Class
