' Stand-in for Excel's "Excel.Application" automation object and its Workbooks collection, which
' the program reaches late-bound through CreateObject("Excel.Application"). Workbooks are read
' and written as .xlsx files by ClosedXML.
<System.Runtime.InteropServices.ProgId("Excel.Application")>
Public Class Application

    Public ReadOnly Property Workbooks As New Workbooks

    ''' <summary>Nothing is left running: each workbook lives only in memory until it is closed.</summary>
    Public Sub Quit()
    End Sub

End Class

Public Class Workbooks

    ''' <summary>A new workbook with one sheet, "Sheet1", which is the active one.</summary>
    Public Function Add() As Workbook
        Dim book As New ClosedXML.Excel.XLWorkbook
        book.Worksheets.Add()
        Return New Workbook(book)
    End Function

    ''' <summary>Reads .xlsx content whatever the file name ends in.</summary>
    Public Function Open(fileName As String) As Workbook
        Using file = IO.File.OpenRead(fileName)
            Return New Workbook(New ClosedXML.Excel.XLWorkbook(file))
        End Using
    End Function

End Class
