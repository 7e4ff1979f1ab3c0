' Stand-in for Infragistics.Excel, which no registry serves: the members that
' ExcelTest/exceltest/Form1.vb calls, handing on to NPOI, which reads Excel 97-2003 .xls workbooks.
' The namespace is the project's root namespace, Infragistics.Excel.
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Public Enum ObjectDisplayStyle
    ShowAll
End Enum

Public Enum Precision
    UseDisplayValues
End Enum

Public Class WindowOptions
    Public Property ObjectDisplayStyle As ObjectDisplayStyle
End Class

Public Class Workbook
    Public ReadOnly Property WindowOptions As New WindowOptions
    Public Property Precision As Precision
    Public ReadOnly Property Worksheets As New List(Of Worksheet)

    Public Shared Function Load(ByVal FileName As String) As Workbook
        Dim book As New Workbook
        Using stream As New FileStream(FileName, FileMode.Open, FileAccess.Read)
            Dim source As New HSSFWorkbook(stream)
            For i As Integer = 0 To source.NumberOfSheets - 1
                book.Worksheets.Add(New Worksheet(source.GetSheetAt(i)))
            Next
        End Using
        Return book
    End Function
End Class

' Rows and cells are zero-based.
Public Class Worksheet
    Private ReadOnly Sheet As ISheet

    Sub New(ByVal Sheet As ISheet)
        Me.Sheet = Sheet
    End Sub

    ReadOnly Property Rows(ByVal Index As Integer) As WorksheetRow
        Get
            Return New WorksheetRow(Sheet.GetRow(Index))
        End Get
    End Property
End Class

Public Class WorksheetRow
    Private ReadOnly Row As IRow

    Sub New(ByVal Row As IRow)
        Me.Row = Row
    End Sub

    ReadOnly Property Cells(ByVal Index As Integer) As WorksheetCell
        Get
            If Row Is Nothing Then Return New WorksheetCell(Nothing)
            Return New WorksheetCell(Row.GetCell(Index))
        End Get
    End Property
End Class

Public Class WorksheetCell
    Private ReadOnly Cell As ICell

    Sub New(ByVal Cell As ICell)
        Me.Cell = Cell
    End Sub

    ' A number, text or boolean; a formula gives the result saved with it; an empty cell gives Nothing.
    ReadOnly Property Value As Object
        Get
            If Cell Is Nothing Then Return Nothing
            Dim type As CellType = Cell.CellType
            If type = CellType.Formula Then type = Cell.CachedFormulaResultType
            Select Case type
                Case CellType.Numeric
                    Return Cell.NumericCellValue
                Case CellType.String
                    Return Cell.StringCellValue
                Case CellType.Boolean
                    Return Cell.BooleanCellValue
            End Select
            Return Nothing
        End Get
    End Property
End Class
