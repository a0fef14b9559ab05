' Stand-in for Microsoft.Office.Interop.Excel, the COM interop of Microsoft Excel, which cannot be
' had here (no Excel, no COM). It holds only the members the program calls, under the interop's own
' names, so `New Microsoft.Office.Interop.Excel.Application` and the report / import code compile and
' run unchanged. A workbook is a real .xlsx file, read and written through ClosedXML.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Enum Constants
        xlCenter = -4108
    End Enum

    Public Enum XlSortOrder
        xlAscending = 1
    End Enum

    Public Enum XlSortOrientation
        ''' <summary>Sorts top to bottom: the rows are put in order by the key column.</summary>
        xlSortColumns = 1
    End Enum

    ''' <summary>An Excel instance without a window: it keeps the workbooks it has opened.</summary>
    Public Class Application
        Public ReadOnly Property Workbooks As Workbooks
        Public Property Visible As Boolean
        Public Property UserControl As Boolean

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        ''' <summary>Closes every open workbook without saving it.</summary>
        Public Sub Quit()
            For Each book As Workbook In Workbooks.opened.ToArray()
                book.Close(False)
            Next
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly app As Application
        Friend ReadOnly opened As New List(Of Workbook)

        Friend Sub New(ByVal app As Application)
            Me.app = app
        End Sub

        Public Function Open(ByVal Filename As String) As Workbook
            Dim book As New Workbook(app, New XLWorkbook(Filename))
            opened.Add(book)
            Return book
        End Function

        ''' <summary>A new workbook with one sheet, "Sheet1", as Excel makes it.</summary>
        Public Function Add() As Workbook
            Dim book As New Workbook(app, New XLWorkbook())
            book.book.Worksheets.Add("Sheet1").SetTabActive()
            opened.Add(book)
            Return book
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly book As XLWorkbook
        Public ReadOnly Property Application As Application
        Public ReadOnly Property Sheets As Sheets

        Friend Sub New(ByVal app As Application, ByVal book As XLWorkbook)
            Me.Application = app
            Me.book = book
            Sheets = New Sheets(book)
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        ''' <summary>Writes the workbook to an .xlsx file.</summary>
        Public Sub SaveAs(ByVal Filename As String)
            book.SaveAs(Filename)
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Boolean = False)
            If SaveChanges Then book.Save()
            book.Dispose()
            Application.Workbooks.opened.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly book As XLWorkbook

        Friend Sub New(ByVal book As XLWorkbook)
            Me.book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return book.Worksheets.Count
            End Get
        End Property

        ''' <summary>A sheet by its position (from 1) or by its name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then Return New Worksheet(book.Worksheet(CStr(Index)))
                Return New Worksheet(book.Worksheet(CInt(Index)))
            End Get
        End Property

        ''' <summary>
        ''' Adds a sheet named "SheetN" after After, or else in front of the active sheet; the new
        ''' sheet becomes the active one.
        ''' </summary>
        Public Function Add(Optional ByVal After As Object = Nothing) As Worksheet
            Dim position As Integer
            If After IsNot Nothing Then
                position = CType(After, Worksheet).ws.Position + 1
            Else
                Dim active As IXLWorksheet = book.Worksheets.FirstOrDefault(Function(w) w.TabActive)
                position = If(active Is Nothing, 1, active.Position)
            End If
            Dim n As Integer = book.Worksheets.Count + 1
            While book.Worksheets.Contains("Sheet" & n)
                n += 1
            End While
            Dim sheet As IXLWorksheet = book.Worksheets.Add("Sheet" & n, position)
            sheet.SetTabActive()
            Return New Worksheet(sheet)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return book.Worksheets.OrderBy(Function(w) w.Position).Select(Function(w) New Worksheet(w)).GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly ws As IXLWorksheet

        Friend Sub New(ByVal ws As IXLWorksheet)
            Me.ws = ws
        End Sub

        ''' <summary>Setting a name another sheet of the workbook has throws, as in Excel.</summary>
        Public Property Name As String
            Get
                Return ws.Name
            End Get
            Set(ByVal value As String)
                ws.Name = value
            End Set
        End Property

        Public ReadOnly Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Return New Range(ws.Cell(RowIndex, ColumnIndex).AsRange())
            End Get
        End Property

        ''' <summary>Range("C1:E1"), or the block spanned by two ranges such as Range(Cells(3, 1), Cells(9, 4)).</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Dim first As IXLRange = If(TypeOf Cell1 Is Range, CType(Cell1, Range).rng, ws.Range(CStr(Cell1)))
                If Cell2 Is Nothing Then Return New Range(first)
                Dim last As IXLRange = If(TypeOf Cell2 Is Range, CType(Cell2, Range).rng, ws.Range(CStr(Cell2)))
                Return New Range(ws.Range(first.FirstCell(), last.LastCell()))
            End Get
        End Property

        ''' <summary>From the first to the last cell that holds a value or a format; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim used As IXLRange = ws.RangeUsed(XLCellsUsedOptions.All)
                Return New Range(If(used, ws.Range("A1")))
            End Get
        End Property
    End Class

    Public Class Range
        Private Enum Counting
            Cells
            Rows
            Columns
        End Enum

        Friend ReadOnly rng As IXLRange
        Private ReadOnly counted As Counting

        Friend Sub New(ByVal rng As IXLRange)
            Me.rng = rng
        End Sub

        Private Sub New(ByVal rng As IXLRange, ByVal counted As Counting)
            Me.rng = rng
            Me.counted = counted
        End Sub

        ''' <summary>
        ''' Reads the first cell (Nothing when empty, Double, String, Boolean or Date). Writing sets
        ''' every cell; as in Excel, text that reads as a number is stored as that number.
        ''' </summary>
        Public Property Value As Object
            Get
                Return ReadCell(False)
            End Get
            Set(ByVal value As Object)
                For Each cell As IXLCell In rng.Cells(False)
                    cell.Value = ToCellValue(value)
                Next
            End Set
        End Property

        ''' <summary>As Value, but a date reads as its serial number (Double).</summary>
        Public Property Value2 As Object
            Get
                Return ReadCell(True)
            End Get
            Set(ByVal value As Object)
                Me.Value = value
            End Set
        End Property

        ''' <summary>Excel's built-in "Heading 1" to "Heading 4" cell styles (Office theme look).</summary>
        Public WriteOnly Property Style As Object
            Set(ByVal value As Object)
                Dim level As Integer = Array.IndexOf({"Heading 1", "Heading 2", "Heading 3", "Heading 4"}, CStr(value))
                If level < 0 Then Throw New ArgumentException("Unknown style " & CStr(value))
                Dim s As IXLStyle = rng.Style
                s.Font.Bold = True
                s.Font.FontSize = {15, 13, 11, 11}(level)
                s.Font.FontColor = XLColor.FromHtml("#44546A")
                If level < 3 Then
                    s.Border.BottomBorder = If(level < 2, XLBorderStyleValues.Thick, XLBorderStyleValues.Medium)
                    s.Border.BottomBorderColor = XLColor.FromHtml({"#4472C4", "#A2B8E1", "#8EA9DB"}(level))
                End If
            End Set
        End Property

        Public WriteOnly Property HorizontalAlignment As Object
            Set(ByVal value As Object)
                If CInt(value) <> Constants.xlCenter Then Throw New NotSupportedException("Only xlCenter is supported.")
                rng.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
            End Set
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(rng, Counting.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(rng, Counting.Columns)
            End Get
        End Property

        ''' <summary>Number of cells; of rows for Rows, of columns for Columns.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Select Case counted
                    Case Counting.Rows : Return rng.RowCount()
                    Case Counting.Columns : Return rng.ColumnCount()
                    Case Else : Return rng.RowCount() * rng.ColumnCount()
                End Select
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(rng.Worksheet.Range(1, rng.RangeAddress.FirstAddress.ColumnNumber,
                                                     XLHelper.MaxRowNumber, rng.RangeAddress.LastAddress.ColumnNumber))
            End Get
        End Property

        Public Sub Merge()
            rng.Merge()
        End Sub

        ''' <summary>Fits the widths of the range's columns to their contents.</summary>
        Public Sub AutoFit()
            rng.Worksheet.Columns(rng.RangeAddress.FirstAddress.ColumnNumber, rng.RangeAddress.LastAddress.ColumnNumber).AdjustToContents()
        End Sub

        Public Sub [Select]()
            rng.Select()
        End Sub

        ''' <summary>
        ''' Puts the range's rows in order by the values in Key1's column, as Excel does: stable,
        ''' numbers before text (case ignored) before TRUE/FALSE before errors, empty keys last.
        ''' Values move; cell formats stay where they are.
        ''' </summary>
        Public Sub Sort(ByVal Key1 As Object, Optional ByVal Order1 As XlSortOrder = XlSortOrder.xlAscending,
                        Optional ByVal Orientation As XlSortOrientation = XlSortOrientation.xlSortColumns)
            If Orientation <> XlSortOrientation.xlSortColumns Then Throw New NotSupportedException("Only xlSortColumns is supported.")
            Dim key As Integer = CType(Key1, Range).rng.RangeAddress.FirstAddress.ColumnNumber - rng.RangeAddress.FirstAddress.ColumnNumber + 1
            Dim nRows As Integer = rng.RowCount(), nCols As Integer = rng.ColumnCount()
            Dim rows As New List(Of XLCellValue())
            For r As Integer = 1 To nRows
                Dim row As IXLRangeRow = rng.Row(r)
                rows.Add(Enumerable.Range(1, nCols).Select(Function(c) row.Cell(c).Value).ToArray())
            Next
            Dim byKey As IComparer(Of XLCellValue) = Comparer(Of XLCellValue).Create(AddressOf CompareValues)
            Dim blanksLast As IOrderedEnumerable(Of XLCellValue()) = rows.OrderBy(Function(v) v(key - 1).IsBlank)
            Dim sorted As XLCellValue()() = blanksLast.ThenBy(Function(v) v(key - 1), byKey).ToArray()
            For r As Integer = 1 To nRows
                For c As Integer = 1 To nCols
                    rng.Cell(r, c).Value = sorted(r - 1)(c - 1)
                Next
            Next
        End Sub

        Private Function ReadCell(ByVal dateAsNumber As Boolean) As Object
            Dim v As XLCellValue = rng.FirstCell().Value
            Select Case v.Type
                Case XLDataType.Blank : Return Nothing
                Case XLDataType.Boolean : Return v.GetBoolean()
                Case XLDataType.Text : Return v.GetText()
                Case XLDataType.Error : Return v.ToString()
                Case XLDataType.DateTime : If Not dateAsNumber Then Return v.GetDateTime()
            End Select
            Return v.GetUnifiedNumber()
        End Function

        Private Shared Function ToCellValue(ByVal value As Object) As XLCellValue
            Dim number As Double
            If TypeOf value Is String AndAlso Double.TryParse(CStr(value), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, number) Then
                value = number
            End If
            ' A number Excel cannot hold (NaN, infinity) shows as the error #NUM!.
            If TypeOf value Is Double AndAlso (Double.IsNaN(CDbl(value)) OrElse Double.IsInfinity(CDbl(value))) Then Return XLError.NumberInvalid
            Return XLCellValue.FromObject(value, Globalization.CultureInfo.CurrentCulture)
        End Function

        Private Shared Function TypeRank(ByVal v As XLCellValue) As Integer
            Select Case v.Type
                Case XLDataType.Text : Return 1
                Case XLDataType.Boolean : Return 2
                Case XLDataType.Error : Return 3
                Case Else : Return 0
            End Select
        End Function

        Private Shared Function CompareValues(ByVal a As XLCellValue, ByVal b As XLCellValue) As Integer
            Dim byType As Integer = TypeRank(a).CompareTo(TypeRank(b))
            If byType <> 0 OrElse a.IsBlank OrElse b.IsBlank Then Return byType
            Select Case TypeRank(a)
                Case 0 : Return a.GetUnifiedNumber().CompareTo(b.GetUnifiedNumber())
                Case 1 : Return String.Compare(a.GetText(), b.GetText(), StringComparison.CurrentCultureIgnoreCase)
                Case 2 : Return a.GetBoolean().CompareTo(b.GetBoolean())
                Case Else : Return 0
            End Select
        End Function
    End Class

End Namespace
