' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel), which only Excel on Windows provides through COM.
' An in-memory workbook: the members the add-in calls do their work on cells held in memory. Text typed into a cell
' (FormulaLocal, a text file opened) becomes a number where it reads as one in the current culture, as in Excel.

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlSortOn
        xlSortOnValues = 0
    End Enum

    Public Enum XlSortOrder
        xlAscending = 1
        xlDescending = 2
    End Enum

    Public Enum XlSortDataOption
        xlSortNormal = 0
    End Enum

    Public Enum XlYesNoGuess
        xlNo = 2
    End Enum

    Public Enum XlSortOrientation
        xlSortColumns = 1
    End Enum

    Public Enum XlSortMethod
        xlPinYin = 1
    End Enum

    Public Enum XlHAlign
        xlHAlignCenter = -4108
    End Enum

    Public Enum XlCellType
        xlCellTypeLastCell = 11
    End Enum

    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks

        Public ReadOnly Property Sheets As Sheets
            Get
                Return Workbooks.Active.Sheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Sheets.Active
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Dim sheet As Worksheet = ActiveSheet
                Return sheet.Cells(sheet.ActiveRow, sheet.ActiveColumn)
            End Get
        End Property
    End Class

    Public Class Workbooks
        Friend Active As Workbook

        ' A new workbook with one empty sheet; it becomes the active workbook.
        Public Function Add() As Workbook
            Active = New Workbook
            Active.Sheets.Add()
            Return Active
        End Function

        ' Opens a text file as a new workbook, its lines split at tabs: the text format 1 that the add-in asks for.
        Public Function Open(ByVal Filename As String, Optional ByVal UpdateLinks As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Format As Object = Nothing) As Workbook
            Dim sheet As Worksheet = Add().Sheets.Active
            sheet.Name = IO.Path.GetFileNameWithoutExtension(Filename)
            Dim lines() As String = IO.File.ReadAllLines(Filename, System.Text.Encoding.Default)
            For row As Integer = 1 To lines.Length
                Dim fields() As String = lines(row - 1).Split(ControlChars.Tab)
                For column As Integer = 1 To fields.Length
                    sheet.Cells(row, column).FormulaLocal = fields(column - 1)
                Next
            Next
            Return Active
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Sheets As New Sheets
    End Class

    Public Class Sheets
        Friend ReadOnly List As New List(Of Worksheet)
        Friend Active As Worksheet
        Private added As Integer

        ' A new sheet, named as Excel names it, after the sheet given, else before the sheet given or the active
        ' one; it becomes active.
        Public Function Add(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing) As Worksheet
            added += 1
            Dim sheet As New Worksheet(Me) With {.Name = "Лист" & added}
            If After IsNot Nothing Then
                List.Insert(List.IndexOf(After) + 1, sheet)
            Else
                List.Insert(Math.Max(0, List.IndexOf(If(Before, Active))), sheet)
            End If
            Active = sheet
            Return sheet
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Worksheet
            Get
                Return List(Index - 1)
            End Get
        End Property
    End Class

    Friend Class Cell
        Public Value As Object
        Public Style As Object = "Normal"
        Public NumberFormat As Object = "General"
        Public HorizontalAlignment As Object
        Public Bold As Boolean
    End Class

    Public Class Worksheet
        Friend Const Rows As Integer = 1048576
        Friend Const Columns As Integer = 16384
        Friend ReadOnly Book As Sheets
        Friend ReadOnly Data As New Dictionary(Of (Row As Integer, Column As Integer), Cell)
        Friend ActiveRow As Integer = 1
        Friend ActiveColumn As Integer = 1
        Public ReadOnly Property Sort As Sort
        Public Property Name As String

        Friend Sub New(ByVal book As Sheets)
            Me.Book = book
            Sort = New Sort(Me)
        End Sub

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, Rows, Columns)
            End Get
        End Property

        ' Range(cell, cell) spans from the first cell to the second; Range("B:B") or Range("A1:C3") the address given.
        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            If TypeOf Cell1 Is String Then
                Dim corners() As String = CStr(Cell1).Split(":"c)
                Return Range(Corner(corners(0), 1), Corner(corners(corners.Length - 1), Rows))
            End If
            Dim first As Range = Cell1
            Dim last As Range = If(Cell2, Cell1)
            Return New Range(Me, first.Row, first.Column, last.LastRow, last.LastColumn)
        End Function

        ' The cell an A1-style reference names; a column alone ("B") stands on the row given.
        Private Function Corner(ByVal reference As String, ByVal row As Integer) As Range
            Dim letters As String = reference.TrimEnd("0123456789".ToCharArray())
            Dim column As Integer = 0
            For Each letter As Char In letters.ToUpperInvariant()
                column = column * 26 + AscW(letter) - 64
            Next
            If letters.Length < reference.Length Then row = CInt(reference.Substring(letters.Length))
            Return Cells(row, column)
        End Function

        ' Removes the sheet; when it was the active one, its right neighbour, else its left one, becomes active.
        Public Sub Delete()
            Dim at As Integer = Book.List.IndexOf(Me)
            Book.List.RemoveAt(at)
            If Book.Active Is Me Then Book.Active = Book.List(Math.Min(at, Book.List.Count - 1))
        End Sub

        Public Sub Activate()
            Book.Active = Me
        End Sub

        Friend Function CellAt(ByVal row As Integer, ByVal column As Integer) As Cell
            Dim found As Cell = Nothing
            If Not Data.TryGetValue((row, column), found) Then
                found = New Cell
                Data((row, column)) = found
            End If
            Return found
        End Function
    End Class

    Public Class Range
        Friend ReadOnly Sheet As Worksheet
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Friend ReadOnly LastRow As Integer
        Friend ReadOnly LastColumn As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row As Integer, ByVal column As Integer, ByVal lastRow As Integer, ByVal lastColumn As Integer)
            Me.Sheet = sheet
            Me.Row = row
            Me.Column = column
            Me.LastRow = lastRow
            Me.LastColumn = lastColumn
        End Sub

        ' Cells(row, column): the one cell at that place, counted from the range's first cell.
        Default Public ReadOnly Property Item(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Return New Range(Sheet, Row + RowIndex - 1, Column + ColumnIndex - 1, Row + RowIndex - 1, Column + ColumnIndex - 1)
            End Get
        End Property

        ' The range's first cell, which Value, Text and the formats read.
        Friend ReadOnly Property First As Cell
            Get
                Dim found As Cell = Nothing
                Return If(Sheet.Data.TryGetValue((Row, Column), found), found, New Cell)
            End Get
        End Property

        ' Sets something in every cell of the range.
        Friend Sub Apply(ByVal change As Action(Of Cell))
            For r As Integer = Row To LastRow
                For c As Integer = Column To LastColumn
                    change(Sheet.CellAt(r, c))
                Next
            Next
        End Sub

        Public ReadOnly Property Value As Object
            Get
                Return First.Value
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                Return Convert.ToString(Value, System.Globalization.CultureInfo.CurrentCulture)
            End Get
        End Property

        ' What is typed as in the user's language: numbers are read in the current culture.
        Public WriteOnly Property FormulaLocal As Object
            Set(ByVal typed As Object)
                Enter(typed, System.Globalization.CultureInfo.CurrentCulture)
            End Set
        End Property

        ' What is typed as in Excel's English: numbers are read in the invariant culture.
        Public WriteOnly Property Formula As Object
            Set(ByVal typed As Object)
                Enter(typed, System.Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property

        ' Excel takes what is typed as text: a number where it reads as one, else the text; nothing typed empties the cell.
        Private Sub Enter(ByVal typed As Object, ByVal culture As System.Globalization.CultureInfo)
            Dim typedText As String = Convert.ToString(typed, culture)
            Dim number As Double
            Dim entered As Object = If(typedText = "", Nothing, typedText)
            If Double.TryParse(typedText, System.Globalization.NumberStyles.Float, culture, number) Then entered = number
            Apply(Sub(cell) cell.Value = entered)
        End Sub

        Public Property Style As Object
            Get
                Return First.Style
            End Get
            Set(ByVal style As Object)
                Apply(Sub(cell) cell.Style = style)
            End Set
        End Property

        Public Property NumberFormat As Object
            Get
                Return First.NumberFormat
            End Get
            Set(ByVal format As Object)
                Apply(Sub(cell) cell.NumberFormat = format)
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return First.HorizontalAlignment
            End Get
            Set(ByVal alignment As Object)
                Apply(Sub(cell) cell.HorizontalAlignment = alignment)
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Sheet, Row, 1, LastRow, Worksheet.Columns)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, Column, Worksheet.Rows, LastColumn)
            End Get
        End Property

        ' Column widths are not kept, so there is nothing to fit.
        Public Sub AutoFit()
        End Sub

        ' Deletes the range's cells; the cells below them, in the range's columns, move up.
        Public Sub Delete()
            Dim height As Integer = LastRow - Row + 1
            For Each key In Sheet.Data.Keys.Where(Function(k) k.Row >= Row AndAlso k.Column >= Column AndAlso k.Column <= LastColumn).OrderBy(Function(k) k.Row).ToList()
                Dim moved As Cell = Sheet.Data(key)
                Sheet.Data.Remove(key)
                If key.Row > LastRow Then Sheet.Data((key.Row - height, key.Column)) = moved
            Next
        End Sub

        ' Puts the range on the clipboard as text: the cells' text tab-separated, each row ending in a line break.
        Public Sub Copy(Optional ByVal Destination As Object = Nothing)
            Dim copied As New System.Text.StringBuilder
            For r As Integer = Row To LastRow
                For c As Integer = Column To LastColumn
                    copied.Append(Sheet.Cells(r, c).Text).Append(If(c < LastColumn, vbTab, vbCrLf))
                Next
            Next
            System.Windows.Forms.Clipboard.SetText(copied.ToString())
        End Sub

        ' Makes the range's first cell the sheet's active cell.
        Public Sub Activate()
            Sheet.ActiveRow = Row
            Sheet.ActiveColumn = Column
        End Sub

        ' xlCellTypeLastCell: the cell on the last row and in the last column that hold a value.
        Public Function SpecialCells(ByVal Type As XlCellType) As Range
            Dim used = Sheet.Data.Where(Function(pair) pair.Value.Value IsNot Nothing).Select(Function(pair) pair.Key).ToList()
            Return Sheet.Cells(used.Select(Function(k) k.Row).DefaultIfEmpty(1).Max(), used.Select(Function(k) k.Column).DefaultIfEmpty(1).Max())
        End Function
    End Class

    Public Class Font
        Private ReadOnly cells As Range

        Friend Sub New(ByVal cells As Range)
            Me.cells = cells
        End Sub

        Public Property Bold As Object
            Get
                Return cells.First.Bold
            End Get
            Set(ByVal bold As Object)
                cells.Apply(Sub(cell) cell.Bold = CBool(bold))
            End Set
        End Property
    End Class

    Public Class SortFields
        Friend ReadOnly Keys As New List(Of (Column As Integer, Order As XlSortOrder))

        Public Sub Clear()
            Keys.Clear()
        End Sub

        Public Sub Add(ByVal Key As Range, Optional ByVal SortOn As Object = Nothing, Optional ByVal Order As Object = XlSortOrder.xlAscending, Optional ByVal CustomOrder As Object = Nothing, Optional ByVal DataOption As Object = Nothing)
            Keys.Add((Key.Column, CType(Order, XlSortOrder)))
        End Sub
    End Class

    Public Class Sort
        Private ReadOnly sheet As Worksheet
        Private rows As Range
        Public ReadOnly Property SortFields As New SortFields
        Public Property Header As XlYesNoGuess
        Public Property MatchCase As Boolean
        Public Property Orientation As XlSortOrientation
        Public Property SortMethod As XlSortMethod

        Friend Sub New(ByVal sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        Public Sub SetRange(ByVal Rng As Range)
            rows = Rng
        End Sub

        ' Orders the rows of the range, whole, by the sort fields' columns, keeping the order of equal rows. The range
        ' is sorted top to bottom with no header row, as the add-in sets it (xlSortColumns, xlNo).
        Public Sub Apply()
            Dim width As Integer = rows.LastColumn - rows.Column + 1
            Dim lines As New List(Of Cell())
            For r As Integer = rows.Row To rows.LastRow
                Dim line(width - 1) As Cell
                For c As Integer = 0 To width - 1
                    line(c) = sheet.CellAt(r, rows.Column + c)
                Next
                lines.Add(line)
            Next
            Dim sorted As List(Of Cell()) = lines.OrderBy(Function(line) line, Comparer(Of Cell()).Create(AddressOf Compare)).ToList()
            For r As Integer = 0 To sorted.Count - 1
                For c As Integer = 0 To width - 1
                    sheet.Data((rows.Row + r, rows.Column + c)) = sorted(r)(c)
                Next
            Next
        End Sub

        ' Blank cells go last in either order; numbers come before text; text compares in the current culture, its
        ' case ignored unless MatchCase.
        Private Function Compare(ByVal a As Cell(), ByVal b As Cell()) As Integer
            For Each key In SortFields.Keys
                Dim x As Object = a(key.Column - rows.Column).Value
                Dim y As Object = b(key.Column - rows.Column).Value
                Dim order As Integer
                If x Is Nothing OrElse y Is Nothing Then
                    order = If(x Is Nothing, 1, 0) - If(y Is Nothing, 1, 0)
                Else
                    If TypeOf x Is Double AndAlso TypeOf y Is Double Then
                        order = CDbl(x).CompareTo(CDbl(y))
                    ElseIf TypeOf x Is Double OrElse TypeOf y Is Double Then
                        order = If(TypeOf x Is Double, -1, 1)
                    Else
                        order = String.Compare(CStr(x), CStr(y), System.Globalization.CultureInfo.CurrentCulture, If(MatchCase, System.Globalization.CompareOptions.None, System.Globalization.CompareOptions.IgnoreCase))
                    End If
                    If key.Order = XlSortOrder.xlDescending Then order = -order
                End If
                If order <> 0 Then Return order
            Next
            Return 0
        End Function
    End Class
End Namespace
