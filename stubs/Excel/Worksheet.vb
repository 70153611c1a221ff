' Stand-in for Excel's Worksheet, Range, cell and column objects, over ClosedXML's.
Imports ClosedXML.Excel

Public Class Worksheet

    Private ReadOnly sheet As IXLWorksheet

    Friend Sub New(sheet As IXLWorksheet)
        Me.sheet = sheet
    End Sub

    Public Property Name As String
        Get
            Return sheet.Name
        End Get
        Set(value As String)
            sheet.Name = value
        End Set
    End Property

    ''' <summary>
    ''' Get gives the cell at row r, column c (from 1); set writes its value. As in Excel, a string
    ''' that reads as a number is stored as that number.
    ''' </summary>
    Public Property Cells(r As Integer, c As Integer) As Object
        Get
            Return New Cell(sheet.Cell(r, c))
        End Get
        Set(value As Object)
            Dim number As Double
            If TypeOf value Is String AndAlso Double.TryParse(value, number) AndAlso
                Not (Double.IsNaN(number) OrElse Double.IsInfinity(number)) Then value = number
            sheet.Cell(r, c).Value = XLCellValue.FromObject(value)
        End Set
    End Property

    ''' <summary>The range from the first to the last cell holding a value; A1 on an empty sheet.</summary>
    Public ReadOnly Property UsedRange As Range
        Get
            Return New Range(If(sheet.RangeUsed(), sheet.Range(1, 1, 1, 1)))
        End Get
    End Property

    Public ReadOnly Property Columns(index As Integer) As Column
        Get
            Return New Column(sheet.Column(index))
        End Get
    End Property

End Class

Public Class Range

    Private ReadOnly range As IXLRange

    Friend Sub New(range As IXLRange)
        Me.range = range
    End Sub

    ''' <summary>The cell at row r, column c counted from the range's first cell (from 1).</summary>
    Public ReadOnly Property Cells(r As Integer, c As Integer) As Cell
        Get
            Dim first = range.RangeAddress.FirstAddress
            Return New Cell(range.Worksheet.Cell(first.RowNumber + r - 1, first.ColumnNumber + c - 1))
        End Get
    End Property

    Public ReadOnly Property Rows As Rows
        Get
            Return New Rows(range.RowCount())
        End Get
    End Property

    Public WriteOnly Property NumberFormat As String
        Set(value As String)
            range.Style.NumberFormat.Format = value
        End Set
    End Property

End Class

Public Class Rows

    Public ReadOnly Property Count As Integer

    Friend Sub New(count As Integer)
        Me.Count = count
    End Sub

End Class

Public Class Cell

    Private ReadOnly cell As IXLCell

    Friend Sub New(cell As IXLCell)
        Me.cell = cell
    End Sub

    ''' <summary>The value as its number format shows it; "" for an empty cell.</summary>
    Public ReadOnly Property Text As String
        Get
            Return cell.GetFormattedString()
        End Get
    End Property

    ''' <summary>Double, String, Boolean or Date as held; Nothing for an empty cell.</summary>
    Public ReadOnly Property Value As Object
        Get
            Dim v = cell.Value
            Select Case v.Type
                Case XLDataType.Blank : Return Nothing
                Case XLDataType.Number : Return v.GetNumber()
                Case XLDataType.Boolean : Return v.GetBoolean()
                Case XLDataType.DateTime : Return v.GetDateTime()
                Case Else : Return v.ToString()
            End Select
        End Get
    End Property

End Class

Public Class Column

    Private ReadOnly column As IXLColumn

    Friend Sub New(column As IXLColumn)
        Me.column = column
    End Sub

    Public WriteOnly Property ColumnWidth As Double
        Set(value As Double)
            column.Width = value
        End Set
    End Property

End Class
