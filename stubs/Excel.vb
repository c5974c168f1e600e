' Stand-in for Microsoft.Office.Interop.Excel: Excel is a host program that can't be had here. These
' plain objects keep the cells they are given, sheet by sheet, and SaveAs writes them as a real
' workbook through NPOI (an .xls file), which the program's import reads back. Only the members the
' program calls are here.
Imports System.Collections.Generic
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace Global.Microsoft.Office.Interop.Excel

    Public Enum XlFileFormat
        xlWorkbookNormal = -4143
    End Enum

    Public Enum XlSaveAsAccessMode
        xlShared = 2
    End Enum

    ''' <summary>The host: its open workbooks.</summary>
    Public Class Application
        Private ReadOnly _workbooks As New Workbooks()

        Public Property Visible As Boolean

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _workbooks
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public Sub Quit()
            _workbooks.Close()
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly _items As New List(Of _Workbook)

        ''' <summary>A new workbook with one empty sheet, Sheet1.</summary>
        Public Function Add() As _Workbook
            Dim book As New _Workbook()
            _items.Add(book)
            Return book
        End Function

        Public Sub Close()
            _items.Clear()
        End Sub
    End Class

    Public Class _Workbook
        Private ReadOnly _sheets As New Sheets()

        Public Sub New()
            _sheets.Add(, , 1)
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return _sheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As _Worksheet
            Get
                Return _sheets.Active
            End Get
        End Property

        ''' <summary>
        ''' Writes the sheets, in their order, with their names and cells, to strpath as an .xls
        ''' workbook. A text that starts with an apostrophe is stored as text without it, as Excel does.
        ''' </summary>
        Public Sub SaveAs(ByVal strpath As String, ByVal xlFileFormat As XlFileFormat, Optional ByVal p3 As Object = Nothing, Optional ByVal p4 As Object = Nothing,
                          Optional ByVal p5 As Boolean = False, Optional ByVal p6 As Boolean = False, Optional ByVal xlSaveAsAccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlShared,
                          Optional ByVal p8 As Boolean = False, Optional ByVal p9 As Boolean = False)
            Dim book As New HSSFWorkbook()
            For i As Integer = 1 To _sheets.Count
                Dim source As _Worksheet = CType(_sheets(i), _Worksheet)
                Dim sheet As ISheet = book.CreateSheet(source.Name)
                For Each cell As KeyValuePair(Of Tuple(Of Integer, Integer), Object) In source.CellValues
                    Dim row As IRow = If(sheet.GetRow(cell.Key.Item1 - 1), sheet.CreateRow(cell.Key.Item1 - 1))
                    Dim target As ICell = row.CreateCell(cell.Key.Item2 - 1)
                    If TypeOf cell.Value Is String Then
                        Dim text As String = CStr(cell.Value)
                        target.SetCellValue(If(text.StartsWith("'"), text.Substring(1), text))
                    ElseIf cell.Value IsNot Nothing AndAlso IsNumeric(cell.Value) Then
                        target.SetCellValue(CDbl(cell.Value))
                    ElseIf cell.Value IsNot Nothing Then
                        target.SetCellValue(CStr(cell.Value))
                    End If
                Next
            Next
            Using file As New FileStream(strpath, FileMode.Create, FileAccess.Write)
                book.Write(file)
            End Using
        End Sub

        Public Sub Close()
        End Sub
    End Class

    ''' <summary>The sheets of a workbook, numbered from 1.</summary>
    Public Class Sheets
        Private ReadOnly _items As New List(Of _Worksheet)
        Friend Active As _Worksheet

        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                Return _items(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>
        ''' Adds Count new sheets before the active sheet (or after After, or before Before); the
        ''' first new one becomes the active sheet.
        ''' </summary>
        Public Sub Add(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing, Optional ByVal Count As Integer = 1)
            Dim at As Integer = If(Active Is Nothing, 0, _items.IndexOf(Active))
            If Before IsNot Nothing Then at = _items.IndexOf(CType(Before, _Worksheet))
            If After IsNot Nothing Then at = _items.IndexOf(CType(After, _Worksheet)) + 1
            For i As Integer = 0 To Count - 1
                _items.Insert(at + i, New _Worksheet With {.Name = "Sheet" & (_items.Count + 1)})
            Next
            Active = _items(at)
        End Sub
    End Class

    ''' <summary>A sheet: its name and the values of its cells by row and column, from 1.</summary>
    Public Class _Worksheet
        Friend ReadOnly CellValues As New Dictionary(Of Tuple(Of Integer, Integer), Object)

        Public Property Name As String

        Public Property Cells(ByVal intSL As Integer, ByVal intSL2 As Integer) As Object
            Get
                Dim value As Object = Nothing
                CellValues.TryGetValue(Tuple.Create(intSL, intSL2), value)
                Return value
            End Get
            Set(ByVal value As Object)
                CellValues(Tuple.Create(intSL, intSL2)) = value
            End Set
        End Property
    End Class

    ''' <summary>A range of cells; the program only declares one.</summary>
    Public Class Range
    End Class
End Namespace
