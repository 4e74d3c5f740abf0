' Stand-in for the spreadsheet program's API (namespace Microsoft.Office.Interop.Excel) over the ClosedXML
' package, which does the real work. There is no screen: Visible, Select and SmallScroll change nothing.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlHAlign
        xlHAlignLeft = XLAlignmentHorizontalValues.Left
    End Enum

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks
        Public ReadOnly Property ActiveWindow As New Window

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return Workbooks.Active.ActiveSheet
            End Get
        End Property
    End Class

    Public Class Window
        Public Sub SmallScroll(Optional Down As Object = Nothing)
        End Sub
    End Class

    Public Class Workbooks
        ''' <summary>Every workbook of every application still open, which ProcessService.KillExcel closes.</summary>
        Friend Shared ReadOnly Open As New List(Of XLWorkbook)

        Friend Property Active As Workbook

        Public Function Add() As Workbook
            Dim book As New XLWorkbook
            Open.Add(book)
            Active = New Workbook With {.ActiveSheet = New Worksheet(book.AddWorksheet("Sheet1"))}
            Return Active
        End Function
    End Class

    Public Class Workbook
        Public Property ActiveSheet As Worksheet
    End Class

    Public Class Worksheet
        Private ReadOnly sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            Me.sheet = sheet
        End Sub

        Public Function Range(cell1 As String, Optional cell2 As String = Nothing) As Range
            Return New Range(sheet.Range(If(cell2 Is Nothing, cell1, cell1 & ":" & cell2)))
        End Function

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(sheet.AsRange())
            End Get
        End Property

        Public ReadOnly Property UsedRange As Range
            Get
                ' ClosedXML gives Nothing for a sheet with no used cells, so this range then wraps
                ' Nothing, whereas Excel's UsedRange of an empty sheet is the cell A1.
                Return New Range(sheet.RangeUsed())
            End Get
        End Property

        Public Sub SaveAs(fileName As String)
            sheet.Workbook.SaveAs(fileName)
        End Sub
    End Class

    Public Class Range
        Private ReadOnly cells As IXLRange

        Friend Sub New(cells As IXLRange)
            Me.cells = cells
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return cells.RowCount() * cells.ColumnCount()
            End Get
        End Property

        ''' <summary>The cell at a 1-based position, counted along the rows.</summary>
        Default Public ReadOnly Property Item(index As Integer) As Range
            Get
                Dim columns = cells.ColumnCount()
                Return New Range(cells.Cell((index - 1) \ columns + 1, (index - 1) Mod columns + 1).AsRange())
            End Get
        End Property

        Default Public ReadOnly Property Item(row As Integer, column As String) As Range
            Get
                Return New Range(cells.Cell(row, column).AsRange())
            End Get
        End Property

        ''' <summary>
        ''' Write-only here, whereas Excel's Range.Value can also be read.
        ''' </summary>
        Public WriteOnly Property Value As Object
            Set(value As Object)
                cells.Value = XLCellValue.FromObject(value)
            End Set
        End Property

        Public ReadOnly Property Columns As Range
            Get
                ' Returns this same range, so Columns.Count is rows times columns here, whereas in
                ' Excel it is the number of columns.
                Return Me
            End Get
        End Property

        Public WriteOnly Property HorizontalAlignment As XlHAlign
            Set(value As XlHAlign)
                cells.Style.Alignment.Horizontal = CType(value, XLAlignmentHorizontalValues)
            End Set
        End Property

        Public Sub AutoFit()
            cells.Worksheet.Columns(cells.RangeAddress.FirstAddress.ColumnNumber, cells.RangeAddress.LastAddress.ColumnNumber).AdjustToContents()
        End Sub

        Public Sub [Select]()
        End Sub
    End Class

End Namespace
