''' <summary>
''' Coordinates are kept in whole arcseconds. N holds heights row by row from the north-west corner,
''' west to east, then north to south.
''' </summary>
Public Class GeoidFileReader
    Private nb, wb As Integer 'Starting point. North and West boundaries respectively. South and East boundaries calculated by the sb and eb properties.
    Private rows, cols, latStep, longStep As Integer 'Geoid file Grid size and step (both angle derivatives).
    Private N() As Double 'Holds geoid height value data.

    ''' <summary>
    ''' This is derived from the grid size rather than read from the header, so it always matches
    ''' the last row.
    ''' </summary>
    Private ReadOnly Property sb As Integer
        Get
            Return nb - (rows - 1) * latStep
        End Get
    End Property
    Private ReadOnly Property eb As Integer
        Get
            Return wb + (cols - 1) * longStep
        End Get
    End Property

    '''<summary>Loads grid data and N height values from a .grd geoid file. Returns true on success, false on failure.</summary>
    Public Function LoadGeoidFile(ByVal fileLocation As String) As Boolean
        'The bundled geoid files are looked up relative to the application directory.
        If fileLocation.Equals("GeoidModelling/egm08_egsaTranslOnly.grd") Or fileLocation.Equals("GeoidModelling/egm08_egsaFullTransf.grd") Or fileLocation.Equals("GeoidModelling/egm2008_geocentric.grd") Then
            ' Bundled names are resolved against the application directory, so they load whatever
            ' the current working directory is.
            fileLocation = AppDomain.CurrentDomain.BaseDirectory & "\" & fileLocation
        End If

        Try
            'Stream used to parse the geoid file.
            Using geoidReader As New IO.StreamReader(fileLocation)

                'Returns false if fails to get grid data.
                If Not Me.GetGridData(geoidReader) Then
                    Return False
                End If

                'Redefine N() array dimensions using rows and cols values.
                ReDim N(cols * rows - 1)

                'Read until all white spaces disappear from top of file.
                While Char.IsWhiteSpace(ChrW(geoidReader.Peek)) And Not geoidReader.EndOfStream
                    ' This skips the blank line after the header. Peek returns -1 at end of
                    ' stream, hence the EndOfStream test.
                    geoidReader.ReadLine()
                End While

                'Assign parsed N values to N(). If a parse was unsuccessful, return false.
                Dim readVal As Double 'Temporarily holds a value parsed from TryParse method.
                Dim i As Integer = 0 'Counter.
                While Not geoidReader.EndOfStream
                    ' There is one height per line, parsed with the invariant culture, then with the
                    ' current culture. Any blank or non-numeric line rejects the whole file.
                    Dim line As String = geoidReader.ReadLine
                    If Not Double.TryParse(line, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, readVal) AndAlso Not Double.TryParse(line, readVal) Then
                        Return False
                    End If
                    ' More values than rows*cols raise IndexOutOfRangeException here, which is not
                    ' caught.
                    N(i) = readVal
                    i = i + 1
                End While

                'Rows and cols need to match parsed N height value count. If not, then some missing data might have been expected.
                If i <> rows * cols Then
                    Return False
                End If

            End Using
        Catch ex As IO.FileNotFoundException
            ' Only a missing file or folder gives false; other IO errors propagate to the caller.
            Return False
        Catch ex As IO.DirectoryNotFoundException
            Return False
        End Try
        Return True
    End Function

    Private Function GetGridData(ByVal reader As IO.StreamReader) As Boolean

        'South and East boundaries in seconds. North and West boundaries are parsed directly into nb and wb.
        Dim nSec, wSec As Integer

        'Splits each line and parses only its first element - first number on line.
        Dim delimiters() As Char = {" "c, ControlChars.Tab}
        Try
            ' Header order is north, south, west, east boundary in whole degrees, then N-S and E-W
            ' steps in arcseconds. Only the first token is parsed, so trailing text is allowed,
            ' but a fractional degree fails.
            If Not Integer.TryParse(reader.ReadLine.Split(delimiters, 2)(0), nb) Then
                Return False
            End If
            nb *= 3600
            If Not Integer.TryParse(reader.ReadLine.Split(delimiters, 2)(0), nSec) Then
                Return False
            End If
            nSec *= 3600

            If Not Integer.TryParse(reader.ReadLine.Split(delimiters, 2)(0), wb) Then
                Return False
            End If
            wb *= 3600

            If Not Integer.TryParse(reader.ReadLine.Split(delimiters, 2)(0), wSec) Then
                Return False
            End If
            wSec *= 3600
            If Not Integer.TryParse(reader.ReadLine.Split(delimiters, 2)(0), latStep) Then
                Return False
            End If
            If Not Integer.TryParse(reader.ReadLine.Split(delimiters, 2)(0), longStep) Then
                Return False
            End If
        Catch ex As NullReferenceException
            Return False
        End Try

        'Calculate rows and cols for use in array of geoid heights (N).
        rows = (nb - nSec) / latStep + 1
        ' Example: north 41°, south 34° and step 60" give (147600 - 122400) / 60 + 1 = 421 rows.
        ' Columns follow the same rule from west to east.
        cols = (wSec - wb) / longStep + 1

        Return True
    End Function

    '''<summary>Interpolation method. Latitude and Longitude are in decimal degrees, meaning precision after decimal point can be large. Code interpolates to represent a more accurate representation of the geoid Height.</summary>
    Public Function Interpolate(ByVal f As Double, ByVal l As Double) As Double
        f *= 3600
        l *= 3600

        ' South and east edges are excluded so that row+1 and col+1 always exist in N. Points
        ' exactly on the north or west edge are accepted.
        If f > nb Or f <= sb Or l < wb Or l >= eb Then
            Throw New OutOfGridException 'Exception thrown. Program must know when point passed for interpolation out of grid boundaries as a fail safe.
        End If

        'Row, column, latitude and longitude are not indexes in geoid array in Boundary X notation. Need to be calculated based on Grid Boundaries.
        Dim row As Integer = Math.Floor((nb - f) / latStep)
        Dim col As Integer = Math.Floor((l - wb) / longStep)

        'Temporary values for interpolation.
        Dim H(1, 1) As Double

        'Values interpolated along the West (NW) and East (NE) grid columns.
        Dim NE, NW As Double

        'Nearest North-West point of grid from interpolation point is used as starting point. Seconds must always be position in grid array starting from upper left to bottom right. 
        H(0, 0) = N(row * cols + col)
        H(0, 1) = N(row * cols + col + 1)
        ' Adding cols moves one row south, so H(1,*) is the southern row of the cell.
        H(1, 0) = N(row * cols + col + cols)
        H(1, 1) = N(row * cols + col + cols + 1)

        'New North, South, East, West referecing for interpolation point.
        row = nb - (row + 1) * latStep
        ' row and col now hold the arcsecond latitude of the southern row and the longitude of the
        ' eastern column.
        col = wb + (col + 1) * longStep

        'Interpolation with values already calculated.
        NW = H(1, 0) + ((H(0, 0) - H(1, 0)) * (f - row)) / latStep
        NE = H(1, 1) + ((H(0, 1) - H(1, 1)) * (f - row)) / latStep
        Return NE - ((NE - NW) * (col - l) / longStep)
    End Function

    '''<summary>Modifies the existing geoid file data with constant translations and rotations, effectively transforming the geoid model. Does not support geoidal undulation determination at the poles, or in the case of large N values.</summary>
    Public Sub TransformGeoidModel(ByVal t As Transformation3D, ByVal ellipsoid As Ellipsoid, ByVal filePath As String)
        Dim heights As New List(Of Double)

        ' This converts arcseconds to radians, pi / 648000.
        Dim sec_to_rad As Double = 4.84813681109536E-06 '1''

        'We need to trim 1' off all boundaries to be able to interpolate adequetely after the transformation.
        Dim transNb As Integer = nb - 3600
        Dim transWb As Integer = wb + 3600
        Dim transSb As Integer = sb + 3600
        Dim transEb As Integer = eb - 3600

        'Write the new grid data to a file.
        Using writer As New IO.StreamWriter(filePath)
            ' Lines are written in the order GetGridData reads them, and only the leading number
            ' of each line is parsed back.
            writer.WriteLine(transNb / 3600 & " North Boundary in decimal degrees")
            writer.WriteLine(transSb / 3600 & " South Boundary in decimal degrees")
            writer.WriteLine(transWb / 3600 & " West Boundary in decimal degrees")
            writer.WriteLine(transEb / 3600 & " East Boundary in decimal degrees")
            writer.WriteLine(latStep & " N-S Spacing in arcsec")
            writer.WriteLine(longStep & " E-W Spacing in arcsec")
            writer.WriteLine()

            'We will process in the reverse direction: for each new grid point, find the source point in the original grid, and interpolate the geoid height N.
            Dim revT As Transformation3D = t.Invert()

            ' Points run north to south, then west to east, the same order LoadGeoidFile stores
            ' heights in.
            For lat As Integer = transNb To transSb Step -latStep
                For lon As Integer = transWb To transEb Step longStep

                    'Calculate the 3D (XYZ) transformed coordinates
                    Dim revTransformed() As Double = revT.TransformGeodeticPoint(lat * sec_to_rad, lon * sec_to_rad, 0, ellipsoid)

                    'Get the interpolated geoid height on the shifted coordinates.
                    Dim N As Double = Me.Interpolate(revTransformed(0) / 0.017453292519943295, revTransformed(1) / 0.017453292519943295)

                    'Normally, the geoid height is not transformed in the horizontal, and the forward transformation is used to find the equivalent geoid height on a corrected part of the geoid, given correct horizontal coordinates.
                    Dim transformedN As Double = t.TransformGeoidHeight(revTransformed(0), revTransformed(1), N, ellipsoid)

                    ' Values are written with the current culture, matching how LoadGeoidFile
                    ' parses them.
                    writer.WriteLine(transformedN)
                Next
            Next
        End Using
    End Sub

    Public Class OutOfGridException
        Inherits Exception

        Public Overrides ReadOnly Property Message As String
            Get
                Return "Point out of grid."
            End Get
        End Property
    End Class
End Class
