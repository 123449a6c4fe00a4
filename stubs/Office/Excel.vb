' Stand-in for Excel (Microsoft.Office.Interop.Excel), which cannot be had here: an in-memory
' workbook whose members behave as Excel's do for the calls the add-in makes. Parameter names are
' Excel's, so that named and late-bound calls reach them. The host window (stubs/Host) shows it.
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlCellType
        xlCellTypeLastCell
    End Enum

    Public Enum XlDirection
        xlUp
        xlDown
        xlToLeft
        xlToRight
    End Enum

    Public Enum XlLookAt
        xlWhole
        xlPart
    End Enum

    Public Enum XlFindLookIn
        xlFormulas
        xlValues
    End Enum

    Public Enum XlSearchOrder
        xlByRows
        xlByColumns
    End Enum

    Public Enum XlSearchDirection
        xlNext
        xlPrevious
    End Enum

    Public Enum XlHAlign
        xlHAlignGeneral
        xlHAlignCenter
    End Enum

    Public Enum XlVAlign
        xlVAlignTop
    End Enum

    Public Enum XlReadingOrder
        xlContext
    End Enum

    Public Enum XlAutoFilterOperator
        xlAnd
    End Enum

    Public Enum XlSortOrder
        xlAscending
        xlDescending
    End Enum

    Public Class Application
        Public ReadOnly Property Workbooks As Workbooks
        Public Property ActiveWorkbook As Workbook
        Public Property Selection As Object
        ''' <summary>
        ''' Starts as an empty string here, whereas Excel returns False while it shows its own
        ''' status text.
        ''' </summary>
        Public Property StatusBar As Object = ""
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public ReadOnly Property ActiveWindow As New Window

        ''' <summary>Opens with one new workbook, named after Workbook_path when one is given.</summary>
        Public Sub New(Optional Workbook_path As String = "")
            Workbooks = New Workbooks(Me)
            Workbooks.Add(If(Workbook_path = "", Nothing, Workbook_path))
        End Sub

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveWorkbook?.ActiveSheet
            End Get
        End Property
    End Class

    Public Class Window
        Public Property FreezePanes As Boolean
        Public Property ScrollRow As Integer
        Public Property ScrollColumn As Integer
        Public Property SplitRow As Integer
        Public Property SplitColumn As Integer
    End Class

    ''' <summary>Excel's collections: an item by its name or by its number from 1.</summary>
    Public Class Named_items(Of T)
        Implements IEnumerable
        Protected ReadOnly Items As New List(Of T)
        Private ReadOnly Name_of As Func(Of T, String)

        Friend Sub New(Name_of As Func(Of T, String))
            Me.Name_of = Name_of
        End Sub

        Protected Function Find(Index As Object) As T
            ' A missing name or a number out of range throws InvalidOperationException or
            ' ArgumentOutOfRangeException here, where Excel throws a COMException.
            If TypeOf Index Is String Then Return Items.First(Function(i) String.Equals(Name_of(i), Index, StringComparison.OrdinalIgnoreCase))
            Return Items(CInt(Index) - 1)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Workbooks
        Inherits Named_items(Of Workbook)
        Private ReadOnly Application As Application

        Friend Sub New(Application As Application)
            MyBase.New(Function(w) w.Name)
            Me.Application = Application
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                Return Find(Index)
            End Get
        End Property

        ''' <summary>
        ''' A new workbook with one sheet, made active. The stand-in has no file format: Template
        ''' only names the workbook's file, else BookN.xlsx in the current folder.
        ''' </summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            ' Numbered from the count of open workbooks, so a name can come back after a close,
            ' unlike Excel, whose numbers keep rising within a session.
            Dim Workbook As New Workbook(Application, If(Template, IO.Path.Combine(CurDir(), "Book" & (Items.Count + 1) & ".xlsx")))
            Items.Add(Workbook)
            Workbook.Activate()
            Return Workbook
        End Function

        Friend Sub Remove(Workbook As Workbook)
            Items.Remove(Workbook)
            If Application.ActiveWorkbook Is Workbook Then Application.ActiveWorkbook = Items.LastOrDefault()
        End Sub
    End Class

    Public Class Workbook
        Public ReadOnly Property Application As Application
        Public ReadOnly Property FullName As String
        Public ReadOnly Property Sheets As Sheets
        Public Property ActiveSheet As Object
        Public ReadOnly Property PivotCaches As New List(Of Object)

        Friend Sub New(Application As Application, FullName As String)
            Me.Application = Application
            Me.FullName = FullName
            Sheets = New Sheets(Me)
            Sheets.Add()
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(FullName)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return IO.Path.GetDirectoryName(FullName)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        Public Sub Activate()
            Application.ActiveWorkbook = Me
        End Sub

        Public Sub Save()
            Throw New NotSupportedException("The stand-in Excel saves no workbook.")
        End Sub

        Public Sub SaveAs(Filename As Object)
            Throw New NotSupportedException("The stand-in Excel saves no workbook.")
        End Sub

        ''' <summary>Closes the workbook; the last one left open becomes active.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            ' With no argument nothing prompts here, whereas Excel asks whether to save a changed
            ' workbook.
            If CBool(If(SaveChanges, False)) Then Save()
            Application.Workbooks.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Inherits Named_items(Of Worksheet)
        Private ReadOnly Workbook As Workbook

        Friend Sub New(Workbook As Workbook)
            MyBase.New(Function(s) s.Name)
            Me.Workbook = Workbook
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return Find(Index)
            End Get
        End Property

        ''' <summary>A new sheet named SheetN, made active.</summary>
        Public Function Add() As Object
            ' Appended after the last sheet and numbered from the sheet count, whereas Excel
            ' inserts a new sheet before the active one.
            Dim Sheet As New Worksheet(Workbook, "Sheet" & (Items.Count + 1))
            Items.Add(Sheet)
            Sheet.Activate()
            Return Sheet
        End Function
    End Class

    Public Class Worksheet
        Friend Const Max_rows As Integer = 1048576
        Friend Const Max_columns As Integer = 16384
        ''' <summary>The cells holding a value or a colour, by (row, column).</summary>
        Friend Cells_used As New Dictionary(Of (Integer, Integer), Cell)
        Public ReadOnly Property Parent As Workbook
        Public Property Name As String

        Friend Sub New(Parent As Workbook, Name As String)
            Me.Parent = Parent
            Me.Name = Name
        End Sub

        Public Sub Activate()
            Parent.ActiveSheet = Me
            Parent.Activate()
        End Sub

        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Return Cells.Range(Cell1, Cell2)
        End Function

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, Max_rows, Max_columns)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return Cells.Rows
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return Cells.Columns
            End Get
        End Property

        ''' <summary>From the first to the last row and column holding a value or a colour.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                If Cells_used.Count = 0 Then Return Range("A1")
                Return New Range(Me, Cells_used.Keys.Min(Function(k) k.Item1), Cells_used.Keys.Min(Function(k) k.Item2),
                                 Cells_used.Keys.Max(Function(k) k.Item1), Cells_used.Keys.Max(Function(k) k.Item2))
            End Get
        End Property

        Public Sub Copy()
            Throw New NotSupportedException("The stand-in Excel copies no sheet.")
        End Sub

        Public Sub ShowAllData()
            Throw New NotSupportedException("The stand-in Excel has no filter.")
        End Sub

        Friend Function Cell_at(Row As Integer, Column As Integer) As Cell
            Dim Cell As Cell = Nothing
            If Not Cells_used.TryGetValue((Row, Column), Cell) Then
                Cell = New Cell()
                Cells_used((Row, Column)) = Cell
            End If
            Return Cell
        End Function

        Friend Function Value_at(Row As Integer, Column As Integer) As Object
            Dim Cell As Cell = Nothing
            Return If(Cells_used.TryGetValue((Row, Column), Cell), Cell.Value, Nothing)
        End Function

        ''' <summary>Deletes whole rows; the rows below move up.</summary>
        Friend Sub Delete_rows(First_row As Integer, Last_row As Integer)
            Dim Count As Integer = Last_row - First_row + 1
            Cells_used = Cells_used.Where(Function(kv) kv.Key.Item1 < First_row OrElse kv.Key.Item1 > Last_row).
                ToDictionary(Function(kv) If(kv.Key.Item1 > Last_row, (kv.Key.Item1 - Count, kv.Key.Item2), kv.Key), Function(kv) kv.Value)
        End Sub
    End Class

    Public Class Cell
        Public Value As Object
        Public ColorIndex As Object
    End Class

    Public Class Interior
        Private ReadOnly Range As Range

        Friend Sub New(Range As Range)
            Me.Range = Range
        End Sub

        ''' <summary>The palette index of the top-left cell, -4142 (none) when it has no colour.</summary>
        Public Property ColorIndex As Object
            Get
                Dim Cell As Cell = Nothing
                ' Only the top-left cell is read; Excel gives Null for a range whose cells differ
                ' in colour.
                If Range.Worksheet.Cells_used.TryGetValue((Range.Row, Range.Column), Cell) AndAlso Cell.ColorIndex IsNot Nothing Then Return Cell.ColorIndex
                Return -4142
            End Get
            Set(value As Object)
                For Each Position In Range.Positions()
                    Range.Worksheet.Cell_at(Position.Item1, Position.Item2).ColorIndex = CInt(value)
                Next
            End Set
        End Property
    End Class

    Public Class PivotTable
        Public Property SourceData As Object
        Public Property Name As String

        Public Function PivotCache() As Object
            Throw New NotSupportedException("The stand-in Excel has no pivot table.")
        End Function

        Public Sub RefreshTable()
            Throw New NotSupportedException("The stand-in Excel has no pivot table.")
        End Sub
    End Class

    Public Class Range
        Implements IEnumerable
        Private Enum Kind
            Cells
            Rows
            Columns
        End Enum

        Public ReadOnly Property Worksheet As Worksheet
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Private ReadOnly Last_row As Integer
        Private ReadOnly Last_column As Integer
        Private ReadOnly Counted_by As Kind
        Public Property HorizontalAlignment As Object
        Public Property VerticalAlignment As Object
        Public Property WrapText As Object
        Public Property Orientation As Object
        Public Property AddIndent As Object
        Public Property IndentLevel As Object
        Public Property ShrinkToFit As Object
        Public Property ReadingOrder As Object
        Public Property MergeCells As Object
        Public Property NumberFormat As Object
        Public Property Hidden As Object

        Friend Sub New(Worksheet As Worksheet, Row As Integer, Column As Integer, Last_row As Integer, Last_column As Integer, Optional Counted_by As Integer = Kind.Cells)
            Me.Worksheet = Worksheet
            Me.Row = Row
            Me.Column = Column
            Me.Last_row = Last_row
            Me.Last_column = Last_column
            Me.Counted_by = Counted_by
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Worksheet.Parent.Application
            End Get
        End Property

        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
            Get
                ' Only the top-left cell is read, whereas Excel returns a two-dimensional array
                ' for a range of several cells.
                Return Worksheet.Value_at(Row, Column)
            End Get
            Set(value As Object)
                ' The same value goes to every cell, even an array, which Excel would spread over
                ' the cells instead.
                For Each Position In Positions()
                    Worksheet.Cell_at(Position.Item1, Position.Item2).Value = value
                Next
            End Set
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Worksheet, Row, Column, Last_row, Last_column, Kind.Cells)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Worksheet, Row, Column, Last_row, Last_column, Kind.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Worksheet, Row, Column, Last_row, Last_column, Kind.Columns)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Worksheet, 1, Column, Worksheet.Max_rows, Last_column, Kind.Columns)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Select Case Counted_by
                    Case Kind.Rows : Return Last_row - Row + 1
                    Case Kind.Columns : Return Last_column - Column + 1
                    Case Else : Return (Last_row - Row + 1) * (Last_column - Column + 1)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Item(row, column) counts from the top-left cell, the column as a number or its letters.
        ''' One number gives the n-th row or column of Rows and Columns, else the n-th cell counted
        ''' across the range's width then down, past its bottom if need be. An address gives
        ''' Range(address).
        ''' </summary>
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                If ColumnIndex IsNot Nothing Then
                    Dim Column_number As Integer = If(TypeOf ColumnIndex Is String AndAlso Not IsNumeric(ColumnIndex), Column_of(ColumnIndex), CInt(ColumnIndex))
                    Return Cell(Row + CInt(RowIndex) - 1, Column + Column_number - 1)
                End If
                If TypeOf RowIndex Is String AndAlso Not IsNumeric(RowIndex) Then Return Range(RowIndex)
                Dim n As Integer = CInt(RowIndex) - 1
                Select Case Counted_by
                    Case Kind.Rows : Return New Range(Worksheet, Row + n, Column, Row + n, Last_column)
                    Case Kind.Columns : Return New Range(Worksheet, Row, Column + n, Last_row, Column + n)
                    Case Else : Return Cell(Row + n \ (Last_column - Column + 1), Column + n Mod (Last_column - Column + 1))
                End Select
            End Get
            Set(value As Object)
                Item(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        Private Function Cell(Row As Integer, Column As Integer) As Range
            Return New Range(Worksheet, Row, Column, Row, Column)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(1, Count).Select(Function(n) Item(n)).GetEnumerator()
        End Function

        ''' <summary>Every (row, column) of the range, row by row.</summary>
        Friend Iterator Function Positions() As IEnumerable(Of (Integer, Integer))
            For r As Integer = Row To Last_row
                For c As Integer = Column To Last_column
                    Yield (r, c)
                Next
            Next
        End Function

        Public Function Offset(Optional RowOffset As Object = 0, Optional ColumnOffset As Object = 0) As Range
            ' Nothing checks the sheet's edges, so an offset can give row or column 0 or less,
            ' where Excel raises an error.
            Return New Range(Worksheet, Row + RowOffset, Column + ColumnOffset, Last_row + RowOffset, Last_column + ColumnOffset)
        End Function

        ''' <summary>
        ''' Addresses count from this range's top-left cell, as in "A6", "A6:F20", "6:65536" or
        ''' "A6:$A$6:$F$20" (the box that holds every part); two ranges give the box that holds both.
        ''' </summary>
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Dim Boxes As New List(Of Range)
            For Each Part In {Cell1, Cell2}
                If TypeOf Part Is Range Then
                    Boxes.Add(Part)
                ElseIf Part IsNot Nothing Then
                    For Each Reference As String In CStr(Part).Split(":"c)
                        ' Only cell, row and column references are read, so a sheet-qualified
                        ' address or a defined name throws here, which Excel would resolve.
                        Dim Parsed As Match = Regex.Match(Reference.Trim(), "^\$?([A-Za-z]*)\$?([0-9]*)$")
                        If Not Parsed.Success OrElse Reference.Trim() = "" Then Throw New ArgumentException("Bad address: " & CStr(Part))
                        Dim Letters As String = Parsed.Groups(1).Value, Digits As String = Parsed.Groups(2).Value
                        Boxes.Add(New Range(Worksheet,
                            Row - 1 + If(Digits = "", 1, CInt(Digits)), Column - 1 + If(Letters = "", 1, Column_of(Letters)),
                            Row - 1 + If(Digits = "", Worksheet.Max_rows, CInt(Digits)), Column - 1 + If(Letters = "", Worksheet.Max_columns, Column_of(Letters))))
                    Next
                End If
            Next
            Return New Range(Worksheet, Boxes.Min(Function(b) b.Row), Boxes.Min(Function(b) b.Column), Boxes.Max(Function(b) b.Last_row), Boxes.Max(Function(b) b.Last_column))
        End Function

        Private Shared Function Column_of(Letters As String) As Integer
            Column_of = 0
            For Each Letter As Char In Letters.ToUpperInvariant()
                Column_of = Column_of * 26 + AscW(Letter) - AscW("A"c) + 1
            Next
        End Function

        Private Shared Function Letters_of(Column As Integer) As String
            Letters_of = ""
            Do While Column > 0
                Letters_of = ChrW(AscW("A"c) + (Column - 1) Mod 26) & Letters_of
                Column = (Column - 1) \ 26
            Loop
        End Function

        Public ReadOnly Property Address As String
            Get
                ' Whole rows and columns come out cell by cell, as in $A$1:$A$1048576, where Excel
                ' writes $A:$A.
                Address = "$" & Letters_of(Column) & "$" & Row
                If Last_row <> Row OrElse Last_column <> Column Then Address &= ":$" & Letters_of(Last_column) & "$" & Last_row
            End Get
        End Property

        ''' <summary>
        ''' From a cell up: to the last filled cell of its block when it and the one above are
        ''' filled, else to the next filled cell above, else to row 1.
        ''' </summary>
        Public Function [End](Direction As XlDirection) As Range
            If Direction <> XlDirection.xlUp Then Throw New NotSupportedException("The stand-in Excel goes up only.")
            Dim Filled = Function(r As Integer) r >= 1 AndAlso Not String.IsNullOrEmpty(CStr(Worksheet.Value_at(r, Column)))
            Dim r0 As Integer = Math.Min(Row, 1 + Worksheet.Cells_used.Keys.Select(Function(k) k.Item1).DefaultIfEmpty(0).Max())
            If Filled(r0) AndAlso Filled(r0 - 1) Then
                Do While Filled(r0 - 1)
                    r0 -= 1
                Loop
            ElseIf r0 > 1 Then
                Do
                    r0 -= 1
                Loop Until r0 = 1 OrElse Filled(r0)
            End If
            Return Cell(r0, Column)
        End Function

        Public Sub [Select]()
            ' Activates the sheet first, whereas Excel fails to select a range on a sheet that is
            ' not active.
            Worksheet.Activate()
            Application.Selection = Me
        End Sub

        ''' <summary>The last cell: the last row and the last column that hold a value or a colour.</summary>
        Public Function SpecialCells(Type As XlCellType, Optional Value As Object = Nothing) As Range
            ' Type and Value are ignored, so any cell type gives the last cell.
            Dim Used As Range = Worksheet.UsedRange
            Return Cell(Used.Last_row, Used.Last_column)
        End Function

        ''' <summary>
        ''' The first cell whose value matches What, by columns or by rows from the top-left cell,
        ''' which is looked at last, as Excel starts after it; Nothing when none matches.
        ''' </summary>
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing,
                             Optional LookAt As Object = Nothing, Optional SearchOrder As Object = Nothing,
                             Optional SearchDirection As Object = Nothing, Optional MatchCase As Object = Nothing,
                             Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing) As Range
            ' After, LookIn, MatchByte and SearchFormat are ignored, and a missing LookAt,
            ' SearchOrder or MatchCase means part, by rows and any case each time, whereas Excel
            ' keeps the last search's settings.
            Dim Comparison As StringComparison = If(CBool(If(MatchCase, False)), StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Dim Found = Worksheet.Cells_used.Keys.Where(
                Function(k) k.Item1 >= Row AndAlso k.Item1 <= Last_row AndAlso k.Item2 >= Column AndAlso k.Item2 <= Last_column).Where(
                Function(k)
                    Dim Text As String = CStr(Worksheet.Value_at(k.Item1, k.Item2))
                    If String.IsNullOrEmpty(Text) Then Return False
                    If Equals(LookAt, XlLookAt.xlWhole) Then Return String.Equals(Text, CStr(What), Comparison)
                    Return Text.IndexOf(CStr(What), Comparison) >= 0
                End Function).
                OrderBy(Function(k) If(Equals(SearchOrder, XlSearchOrder.xlByColumns), (k.Item2, k.Item1), k)).ToList()
            If Equals(SearchDirection, XlSearchDirection.xlPrevious) Then Found.Reverse()
            Found = Found.Where(Function(k) Not k.Equals((Row, Column))).Concat(Found.Where(Function(k) k.Equals((Row, Column)))).ToList()
            Return If(Found.Count = 0, Nothing, Cell(Found(0).Item1, Found(0).Item2))
        End Function

        ''' <summary>Deletes the whole rows of the range; the rows below move up.</summary>
        Public Sub Delete(Optional Shift As Object = Nothing)
            ' Shift is ignored and whole rows go even for a range of a few cells, whereas Excel
            ' deletes only the range's cells and shifts the rest as Shift says.
            Worksheet.Delete_rows(Row, Last_row)
        End Sub

        Public Sub ClearContents()
            Value = Nothing
        End Sub

        Public Sub AutoFilter(Optional Field As Object = Nothing, Optional Criteria1 As Object = Nothing, Optional [Operator] As Object = Nothing)
            Throw New NotSupportedException("The stand-in Excel has no filter.")
        End Sub

        Public Sub TextToColumns(Optional Other As Object = Nothing, Optional OtherChar As Object = Nothing)
            Throw New NotSupportedException("The stand-in Excel does not split text.")
        End Sub

        Public Sub AutoFit()
            Throw New NotSupportedException("The stand-in Excel has no column width.")
        End Sub

        Public Sub Copy()
            Throw New NotSupportedException("The stand-in Excel has no clipboard.")
        End Sub

        Public Sub PasteSpecial()
            Throw New NotSupportedException("The stand-in Excel has no clipboard.")
        End Sub
    End Class
End Namespace
