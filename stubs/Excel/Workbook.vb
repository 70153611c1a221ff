' Stand-in for Excel's Workbook and its Worksheets collection, over a ClosedXML workbook.
Imports ClosedXML.Excel

Public Class Workbook

    Private ReadOnly book As XLWorkbook
    Public ReadOnly Property Worksheets As Worksheets

    Friend Sub New(book As XLWorkbook)
        Me.book = book
        Worksheets = New Worksheets(book)
    End Sub

    ''' <summary>Writes .xlsx content whatever the file name ends in.</summary>
    Public Sub SaveAs(fileName As String)
        Using file = IO.File.Create(fileName)
            book.SaveAs(file)
        End Using
    End Sub

    Public Sub Close()
        book.Dispose()
    End Sub

End Class

Public Class Worksheets

    Private ReadOnly book As XLWorkbook
    Private active As IXLWorksheet

    Friend Sub New(book As XLWorkbook)
        Me.book = book
        active = book.Worksheets.First()
    End Sub

    ''' <summary>The sheet at a position counted from 1.</summary>
    Default Public ReadOnly Property Item(index As Integer) As Worksheet
        Get
            Return New Worksheet(book.Worksheet(index))
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return book.Worksheets.Count
        End Get
    End Property

    ''' <summary>A new sheet, inserted before the active one, which it then becomes.</summary>
    Public Function Add() As Worksheet
        active = book.Worksheets.Add(active.Position)
        active.SetTabActive()
        Return New Worksheet(active)
    End Function

End Class
