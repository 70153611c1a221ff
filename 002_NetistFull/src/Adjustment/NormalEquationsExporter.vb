' Exports the normal-equation system of a network adjustment, either as padded text files or as
' Excel workbooks driven through late-bound COM. Both constructors end with an AdjustmentProcess
' and its NormalEqs held in fields, and every public writer returns at once if that process is
' aborted. Text output goes through the private helpers WriteStations, WriteUxVector and
' WriteNxMatrix, which share the valuePad and textPad widths that the public writers set first.
' Station names are matched to matrix rows by ordering stations on NormalEquationIndex and
' stepping by the per-station unknown count from GetIndexStep.
Imports MatLibO
Namespace Adjustment
    Public Class NormalEquationsExporter
        Dim _nqs As NormalEquations
        Dim _proc As AdjustmentProcess
        ''' <summary>
        ''' Column widths for the text output. They are assigned only inside WriteNQsToText and
        ''' WriteInverseNQToText, so the private helpers depend on running after those assignments.
        ''' </summary>
        Dim valuePad, textPad As Integer
        Public Sub New(ByVal prj As GeoProject)
            ' Local3d and Geodetic both map to Geodetic3D, and any other project type throws
            ' before a process is created.
            Select Case prj.ProjectOptions.NetistProjectType
                Case NetistOptions.ProjectType.Horizontal
                    _proc = New AdjustmentProcess(prj, Dimension.Projected2D)
                Case NetistOptions.ProjectType.Local3d
                    _proc = New AdjustmentProcess(prj, Dimension.Geodetic3D)
                Case NetistOptions.ProjectType.Geodetic
                    _proc = New AdjustmentProcess(prj, Dimension.Geodetic3D)
                Case Else
                    Throw New ArgumentException("Not supported yet")
            End Select
            ' NormalEqs is read only after BeginOnlyNQs, so the field holds whatever that call
            ' produced for this project.
            _proc.BeginOnlyNQs()
            _nqs = _proc.NormalEqs
        End Sub

        ''' <summary>
        ''' Reuses a process built elsewhere. The equations reference is captured here, so a later
        ''' replacement of proc.NormalEqs is not seen by this exporter.
        ''' </summary>
        Public Sub New(ByVal proc As AdjustmentProcess)
            _proc = proc
            _nqs = proc.NormalEqs
        End Sub

        ''' <summary>
        ''' Number of unknowns per station, used to map a station's list position to its first
        ''' matrix row: 1 for Vertical, 2 for either 2D kind, and 3 for everything else, including
        ''' Geodetic3D.
        ''' </summary>
        Private Function GetIndexStep(ByVal dimension As Dimension) As Integer
            Select Case dimension
                Case Dimension.Vertical
                    Return 1
                Case Dimension.Geodetic2D, Dimension.Projected2D
                    Return 2
                Case Else
                    Return 3
            End Select
        End Function

        Public Sub WriteNQsToText(ByVal fileName As String)
            If _proc.IsAborted Then Exit Sub
            valuePad = 30
            textPad = 10

            Using sw As New System.IO.StreamWriter(fileName)
                sw.WriteLine("Units: cm^2")
                ' The coordinate line is written only for the two 2D kinds and Geodetic3D; for any
                ' other dimension the file goes straight to the station list.
                If (_proc.Dimension = Dimension.Projected2D) Or (_proc.Dimension = Dimension.Geodetic2D) Then
                    sw.WriteLine("Coordinates: dNorth, dEast")
                ElseIf _proc.Dimension = Dimension.Geodetic3D Then
                    sw.WriteLine("Coordinates: dNorth, dEast, dUp")
                End If
                ' Order in the file: the station table, then the U vector, then the lower triangle
                ' of Nxx with a factor of 1.
                WriteStations(sw)
                WriteUxVector(sw)
                WriteNxMatrix(sw, "Lower Nx Matrix", useAposteriori:=False)

            End Using
        End Sub

        Public Sub WriteInverseNQToText(ByVal fileName As String)
            If _proc.IsAborted Then Exit Sub
            valuePad = 30
            textPad = 10

            Using sw As New System.IO.StreamWriter(fileName)
                sw.WriteLine("Units: cm^2")
                If (_proc.Dimension = Dimension.Projected2D) Or (_proc.Dimension = Dimension.Geodetic2D) Then
                    sw.WriteLine("Coordinates: dNorth, dEast")
                ElseIf _proc.Dimension = Dimension.Geodetic3D Then
                    sw.WriteLine("Coordinates: dNorth, dEast, dUp")
                End If
                ' When the option is set, WriteNxMatrix multiplies every element by the
                ' a-posteriori variance; otherwise the factor is 1.
                Dim useAposteriori As Boolean = _proc.ProcessData.Options.AdjustmentOptions.UseAposteriori
                sw.WriteLine(String.Format("Multiplied with a-posteriori Variance : {0}", If(useAposteriori, "Yes", "No")))
                WriteStations(sw)
                WriteNxMatrix(sw, "Lower Cx Matrix", useAposteriori:=useAposteriori)
            End Using

        End Sub

        Public Sub WriteNQsToExcel(ByVal filename As String)
            If _proc.IsAborted Then Exit Sub
            ' Ordering by NormalEquationIndex makes list position j correspond to the block of
            ' rows starting at indexStep * j.
            Dim stations = _proc.ProcessData.Stations.Values.OrderBy(Function(x) x.NormalEquationIndex).ToList()
            Dim ExcelObj, Excelbook, XLSheet As Object
            Dim indexStep As Integer = GetIndexStep(_proc.Dimension)

            ' CreateObject fails when no Excel COM server can be started. The user is then told,
            ' and no file is written.
            Try
                ExcelObj = CreateObject("Excel.Application")

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("No excel application detected", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End Try
            Excelbook = ExcelObj.Workbooks.Add()
            XLSheet = Excelbook.Worksheets(1)
            XLSheet.name = "Lower N matrix"

            XLSheet.cells(1, 1) = "Units: cm^2"
            If (_proc.Dimension = Dimension.Projected2D) Or (_proc.Dimension = Dimension.Geodetic2D) Then
                XLSheet.cells(2, 1) = "Coordinates: dNorth, dEast"
            ElseIf _proc.Dimension = Dimension.Geodetic3D Then
                XLSheet.cells(2, 1) = "Coordinates: dNorth, dEast, dUp"
            End If

            ' Layout: rows 1-3 hold the header, matrix row r goes to sheet row r + 4, and column c
            ' goes to sheet column c + 3. Column 1 carries the station name on the first row of
            ' each block, and column 2 stays empty.
            XLSheet.cells(3, 1) = "Name"
            'Write a Lower N matrix
            Dim Nxx As MatLibO.Matrix = _nqs.Nxx
            For row As Integer = 0 To Nxx.RowCount - 1
                ' Only the first row of each station block gets a name. Because row is a multiple
                ' of indexStep there, row / indexStep is a whole number; for example, row 6 with
                ' step 3 gives station 2.
                If row Mod indexStep = 0 Then
                    XLSheet.cells(row + 4, 1) = stations(row / indexStep).Name
                End If
                For col As Integer = 0 To row
                    ' The "R" round-trip format keeps full precision, but the cells receive text
                    ' rather than numbers.
                    XLSheet.Cells(row + 4, col + 3) = Nxx.Element(row, col).ToString("R")
                Next
            Next

            ' A second sheet carries the U vector, with the same header and row offsets as the N
            ' sheet.
            XLSheet = Excelbook.Worksheets.Add()
            XLSheet.name = "U matrix"

            XLSheet.cells(1, 1) = "Units: cm^2"

            If (_proc.Dimension = Dimension.Projected2D) Or (_proc.Dimension = Dimension.Geodetic2D) Then
                XLSheet.cells(2, 1) = "Coordinates: dNorth, dEast"
            ElseIf _proc.Dimension = Dimension.Geodetic3D Then
                XLSheet.cells(2, 1) = "Coordinates: dNorth, dEast, dUp"
            End If
            XLSheet.cells(3, 1) = "Name"
            Dim uxx As MatLibO.Vector = _nqs.uxx
            For row As Integer = 0 To uxx.Length - 1
                If row Mod indexStep = 0 Then
                    XLSheet.cells(row + 4, 1) = stations(row / indexStep).Name
                End If
                XLSheet.cells(row + 4, 3) = uxx.Element(row).ToString("R")
            Next
            ' Order: save, then release the sheet wrapper, close and release the workbook, and
            ' finally quit and release Excel.
            Excelbook.SaveAs(filename)
            If System.Runtime.InteropServices.Marshal.IsComObject(XLSheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(XLSheet)
            Excelbook.Close()
            If System.Runtime.InteropServices.Marshal.IsComObject(Excelbook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Excelbook)
            ExcelObj.Quit()
            If System.Runtime.InteropServices.Marshal.IsComObject(ExcelObj) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelObj)
        End Sub

        Public Sub WriteInverseNQsToExcel(ByVal filename As String)
            If _proc.IsAborted Then Exit Sub
            Dim stations = _proc.ProcessData.Stations.Values.OrderBy(Function(x) x.NormalEquationIndex).ToList()
            Dim ExcelObj, Excelbook, XLSheet As Object
            Dim indexStep As Integer = GetIndexStep(_proc.Dimension)

            Try
                ExcelObj = CreateObject("Excel.Application")

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("No excel application detected", "Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End Try
            Excelbook = ExcelObj.Workbooks.Add()
            XLSheet = Excelbook.Worksheets(1)
            XLSheet.name = "Lower Cx Matrix"

            XLSheet.cells(1, 1) = "Units: cm^2"
            If (_proc.Dimension = Dimension.Projected2D) Or (_proc.Dimension = Dimension.Geodetic2D) Then
                XLSheet.cells(2, 1) = "Coordinates: dNorth, dEast"
            ElseIf _proc.Dimension = Dimension.Geodetic3D Then
                XLSheet.cells(2, 1) = "Coordinates: dNorth, dEast, dUp"
            End If

            ' The extra variance line pushes the header to four rows, so matrix rows start at
            ' sheet row 5 here.
            Dim useAposteriori As Boolean
            useAposteriori = _proc.ProcessData.Options.AdjustmentOptions.UseAposteriori
            XLSheet.cells(3, 1) = String.Format("Multiplied with a-posteriori Variance : {0}", If(useAposteriori, "Yes", "No"))
            XLSheet.cells(4, 1) = "Name"

            ' The factor scales each element; for example, a variance of 1.2 and an element of 0.5
            ' give 0.6 in the cell.
            Dim aposVar As Double = 1
            If useAposteriori Then
                aposVar = _proc.ProcessData.Observations.Stats.AposterioriVariance
            End If
            'Write a Lower Cx matrix
            Dim Nxx As MatLibO.Matrix = _nqs.Nxx
            For row As Integer = 0 To Nxx.RowCount - 1
                If row Mod indexStep = 0 Then
                    XLSheet.cells(row + 5, 1) = stations(row / indexStep).Name
                End If

                For col As Integer = 0 To row
                    XLSheet.Cells(row + 5, col + 3) = (aposVar * Nxx.Element(row, col)).ToString("R")
                Next
            Next

            Excelbook.SaveAs(filename)
            If System.Runtime.InteropServices.Marshal.IsComObject(XLSheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(XLSheet)
            Excelbook.Close()
            If System.Runtime.InteropServices.Marshal.IsComObject(Excelbook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Excelbook)
            ExcelObj.Quit()
            If System.Runtime.InteropServices.Marshal.IsComObject(ExcelObj) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(ExcelObj)
        End Sub

        ''' <summary>
        ''' Lists each station with the 1-based first matrix row of its block, indexStep * j + 1.
        ''' For a Geodetic3D network, the third station (j = 2) starts at row 7.
        ''' </summary>
        Private Sub WriteStations(ByVal sw As System.IO.StreamWriter)
            Dim indexStep As Integer = GetIndexStep(_proc.Dimension)

            Dim stations = _proc.ProcessData.Stations.Values.OrderBy(Function(x) x.NormalEquationIndex).ToList()
            sw.WriteLine("".PadRight(40, "="c) & "Stations" & "".PadRight(40, "="c))
            sw.WriteLine()

            sw.WriteLine("Name".PadRight(valuePad) & "RowIndex".PadRight(textPad))

            For j As Integer = 0 To stations.Count - 1
                sw.Write(stations(j).Name.PadRight(valuePad))
                sw.WriteLine((indexStep * j + 1).ToString.PadRight(textPad))
            Next
            sw.WriteLine()
            sw.WriteLine()

        End Sub

        ''' <summary>
        ''' Writes the lower triangle row by row, with at most three values per text line. Each line
        ''' opens with the 1-based row and column indices of its first value, and i counts the
        ''' values on the current line.
        ''' </summary>
        Private Sub WriteNxMatrix(ByVal sw As System.IO.StreamWriter, ByVal matrixName As String, ByVal useAposteriori As Boolean)

            Dim i As Integer
            Dim doStart As Boolean = True

            sw.WriteLine("".PadRight(40, "="c) & matrixName & "".PadRight(40, "="c))
            sw.WriteLine()
            sw.WriteLine("RowIndex".PadRight(textPad) & "ColIndex".PadRight(textPad) & "Col(i)".PadRight(valuePad) & _
                         "Col(i+1)".PadRight(valuePad) & "Col(i+2)".PadRight(valuePad))
            Dim Est_variance As Double = 1
            If useAposteriori Then
                Est_variance = _proc.ProcessData.Observations.Stats.AposterioriVariance
            End If

            For row As Integer = 0 To _nqs.Nxx.RowCount - 1
                For col As Integer = 0 To row
                    If doStart Then
                        sw.Write((row + 1).ToString.PadRight(textPad))
                        sw.Write((col + 1).ToString.PadRight(textPad))
                        doStart = False
                    End If
                    sw.Write((Est_variance * _nqs.Nxx.Element(row, col)).ToString("R").PadRight(valuePad))
                    i += 1
                    ' Breaking at the diagonal also resets i, so a line never spans two matrix
                    ' rows. For matrix row 4 (row = 3), columns 1-3 fill one line headed "4 1",
                    ' and column 4 starts a new line headed "4 4".
                    If (col = row) Or (i = 3) Then
                        doStart = True
                        sw.WriteLine()
                        i = 0
                    End If
                Next
            Next
            sw.WriteLine()
            sw.WriteLine()
        End Sub

        ''' <summary>
        ''' Writes one line per element of uxx, with its 1-based index, in round-trip format.
        ''' </summary>
        Private Sub WriteUxVector(ByVal sw As System.IO.StreamWriter)

            sw.WriteLine("".PadRight(40, "="c) & "U matrix" & "".PadRight(40, "="c))
            sw.WriteLine()
            sw.WriteLine("RowIndex".PadRight(textPad) & "Value".PadRight(valuePad))

            For row As Integer = 0 To _nqs.uxx.Length - 1
                sw.Write((row + 1).ToString.PadRight(textPad))
                sw.WriteLine(_nqs.uxx.Element(row).ToString("R").PadRight(valuePad))
            Next
            sw.WriteLine()
            sw.WriteLine()
        End Sub

    End Class
End Namespace
