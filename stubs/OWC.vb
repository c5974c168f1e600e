' Stand-in for OWC.Spreadsheet (Office Web Components), a spreadsheet host that can't be had here.
' These plain objects keep the cells, bold rows and fitted column widths they are given, and Export
' writes them as a real workbook through NPOI (an .xls file). Only the members the program calls are
' here; rows and columns are numbered from 1.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Global.OWC

    Public Enum SheetExportActionEnum
        ssExportActionNone = 0
    End Enum

    Public Class Spreadsheet
        Public ReadOnly Property ActiveSheet As New Worksheet
    End Class

    Public Class Worksheet
        Friend CellValues As New Dictionary(Of Tuple(Of Integer, Integer), Object)
        Friend BoldRows As New HashSet(Of Integer)
        Friend ColumnWidths As New Dictionary(Of Integer, Integer)

        Public Property Cells(ByVal row As Integer, ByVal column As Integer) As Object
            Get
                Dim value As Object = Nothing
                CellValues.TryGetValue(Tuple.Create(row, column), value)
                Return value
            End Get
            Set(ByVal value As Object)
                CellValues(Tuple.Create(row, column)) = value
            End Set
        End Property

        ''' <summary>All rows; Rows(n) is row n.</summary>
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, True, 0)
            End Get
        End Property

        ''' <summary>All columns; Columns(n) is column n.</summary>
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, False, 0)
            End Get
        End Property

        ''' <summary>
        ''' Writes the sheet to strPath as an .xls workbook: numbers as numbers, everything else as
        ''' text, with its bold rows and fitted column widths.
        ''' </summary>
        Public Sub Export(ByVal strPath As String, ByVal Action As SheetExportActionEnum)
            Dim book As New HSSFWorkbook()
            Dim sheet As ISheet = book.CreateSheet("Sheet1")
            Dim bold As ICellStyle = book.CreateCellStyle()
            Dim boldFont As IFont = book.CreateFont()
            boldFont.Boldweight = CShort(FontBoldWeight.Bold)
            bold.SetFont(boldFont)
            For Each cell As KeyValuePair(Of Tuple(Of Integer, Integer), Object) In CellValues
                Dim row As IRow = If(sheet.GetRow(cell.Key.Item1 - 1), sheet.CreateRow(cell.Key.Item1 - 1))
                Dim target As ICell = row.CreateCell(cell.Key.Item2 - 1)
                If TypeOf cell.Value Is String OrElse Not IsNumeric(cell.Value) Then
                    target.SetCellValue(CStr(cell.Value))
                Else
                    target.SetCellValue(CDbl(cell.Value))
                End If
                If BoldRows.Contains(cell.Key.Item1) Then target.CellStyle = bold
            Next
            For Each width As KeyValuePair(Of Integer, Integer) In ColumnWidths
                sheet.SetColumnWidth(width.Key - 1, width.Value)
            Next
            Using file As New FileStream(strPath, FileMode.Create, FileAccess.Write)
                book.Write(file)
            End Using
        End Sub
    End Class

    ''' <summary>Rows or columns of a sheet: one (Index) or all of them (Index 0).</summary>
    Public Class Range
        Private ReadOnly Sheet As Worksheet
        Private ReadOnly IsRow As Boolean
        Private ReadOnly Index As Integer

        Friend Sub New(ByVal Sheet As Worksheet, ByVal IsRow As Boolean, ByVal Index As Integer)
            Me.Sheet = Sheet
            Me.IsRow = IsRow
            Me.Index = Index
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Range
            Get
                Return New Range(Sheet, IsRow, Index)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, False, Index)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Sheet, If(IsRow, Index, 0))
            End Get
        End Property

        ''' <summary>Sets the width of the column to its longest text now in it.</summary>
        Public Sub AutoFitColumns()
            Dim chars As Integer = 1
            For Each cell As KeyValuePair(Of Tuple(Of Integer, Integer), Object) In Sheet.CellValues
                If cell.Key.Item2 = Index Then chars = Math.Max(chars, CStr(cell.Value).Length)
            Next
            Sheet.ColumnWidths(Index) = Math.Min(chars + 2, 255) * 256
        End Sub

        ''' <summary>Inserts Count empty rows before the first row of the range.</summary>
        Public Sub InsertRows(Optional ByVal Count As Integer = 1)
            Dim first As Integer = Math.Max(Index, 1)
            Sheet.CellValues = Sheet.CellValues.ToDictionary(
                Function(cell) If(cell.Key.Item1 >= first, Tuple.Create(cell.Key.Item1 + Count, cell.Key.Item2), cell.Key), Function(cell) cell.Value)
            Sheet.BoldRows = New HashSet(Of Integer)(Sheet.BoldRows.Select(Function(row) If(row >= first, row + Count, row)))
        End Sub
    End Class

    Public Class Font
        Private ReadOnly Sheet As Worksheet
        Private ReadOnly Row As Integer

        Friend Sub New(ByVal Sheet As Worksheet, ByVal Row As Integer)
            Me.Sheet = Sheet
            Me.Row = Row
        End Sub

        Public Property Bold As Boolean
            Get
                Return Sheet.BoldRows.Contains(Row)
            End Get
            Set(ByVal value As Boolean)
                If value Then Sheet.BoldRows.Add(Row) Else Sheet.BoldRows.Remove(Row)
            End Set
        End Property
    End Class
End Namespace
