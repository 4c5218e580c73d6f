' Ribbon handlers read a parts list from the active worksheet and build new worksheets from it:
' per-material totals, a priced estimate, and two per-part tables for one chosen material. Every
' builder reads the source sheet from row 1. It takes dimensions in millimetres from columns 2 and
' 4, edge markers from columns 3 and 5, a third dimension from column 6, quantity from column 7
' and material from column 8, and stops at the first row whose column 7 is blank. Each handler
' adds its output sheet first and deletes it again if any check fails. The two calculation
' handlers also load an XML DataSet from the shared file path, using its PriceList table for units
' and prices and, in the estimate, its Match table for extra items tied to part names.
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core
Imports System.Data.OleDb
Imports System.IO
Imports System.Data
Imports System.Windows.Forms

Partial Public Class RibbonPRO100

    ''' <summary>
    ''' XML file the calculation handlers load into a DataSet; they look for tables named PriceList
    ''' (columns Mat, Unit, Price) and Match (Part, Mat, Unit, Qnt). Read errors are swallowed by
    ''' the callers, so lookups run against whatever the DataSet holds, possibly nothing.
    ''' </summary>
    Dim fName As String = "d:\PRO100.dat"

    Private Sub RibbonPRO100_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Lets the user pick a text file and opens it as a new workbook through Excel's own text
    ''' import, then widens the columns; cancelling the dialog returns without touching Excel.
    ''' </summary>
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnOpen.Click

        Dim OpenFileDialog1 As New OpenFileDialog
        OpenFileDialog1.InitialDirectory = "\desktop"
        OpenFileDialog1.Filter = "*.txt|*.txt"
        OpenFileDialog1.RestoreDirectory = True

        Dim FileSelected As String
        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            FileSelected = OpenFileDialog1.FileName
        Else
            Exit Sub
        End If

        ' The fourth argument of Workbooks.Open is Format, and 1 selects tab-delimited parsing, so
        ' each tab-separated field lands in its own column.
        Globals.ThisAddIn.Application.Workbooks.Open(FileSelected, , , 1)
        ' The workbook just opened is the active one, so ActiveSheet here is the imported sheet.
        Globals.ThisAddIn.Application.ActiveSheet.Cells.EntireColumn.AutoFit()
    End Sub

    ''' <summary>
    ''' Writes a per-material summary to a new sheet placed after the source: one row per distinct
    ''' material with its total area or volume, a blank separator row, then one row per material
    ''' with its total edge length.
    ''' </summary>
    Private Sub btnCalcMat_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnCalcMat.Click

        ' Создаю две новых таблицы в пространстве имен DataSet.
        Dim dsMaterials As New DataSet
        Dim dtPriceList As New System.Data.DataTable("PriceList")
        Dim dtMatch As New System.Data.DataTable("Match")


        Dim wSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim ExcelSheet As Microsoft.Office.Interop.Excel.Worksheet
        ' The source sheet is captured before Sheets.Add because adding a sheet makes the new
        ' sheet active.
        ExcelSheet = CType(Globals.ThisAddIn.Application.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
        ' Every failed check below deletes this sheet again, so an aborted run leaves no empty
        ' sheet behind.
        wSheet = CType(Globals.ThisAddIn.Application.Sheets.Add(, Globals.ThisAddIn.Application.ActiveSheet), Microsoft.Office.Interop.Excel.Worksheet)

        Dim dictMaterials As New Dictionary(Of String, String)
        Dim MatInDict As String = String.Empty
        Dim MatCheck As String = String.Empty

        ' A missing or unreadable file leaves no PriceList table, and then every material defaults
        ' to square metres below.
        If System.IO.File.Exists(fName) Then
            Try
                dsMaterials.ReadXml(fName)
            Catch
            End Try
        End If

        'Проверка на отсутствие материала и заполненности размерности деталей
        Dim IndexMat As UShort = 1
        ' Do...Loop While always checks row 1, even when its column 7 is blank; afterwards the
        ' loop continues only while the next row's column 7 has text, so quantity, not material,
        ' marks the end of the list.
        Do
            MatInDict = ExcelSheet.Cells(IndexMat, 8).Value
            If MatInDict = String.Empty Then
                MsgBox("Материалы в таблице отсутствуют!", vbCritical)
                wSheet.Delete()
                Exit Sub
            End If

            ' Both dimensions must be numeric because they are multiplied later; a blank or text
            ' cell in either column aborts before any output is written.
            If Not (IsNumeric(ExcelSheet.Cells(IndexMat, 2).Value) And IsNumeric(ExcelSheet.Cells(IndexMat, 4).Value)) Then
                MsgBox("Размеры в таблице отсутствуют!", vbCritical)
                wSheet.Delete()
                Exit Sub
            End If
            IndexMat = IndexMat + 1
        Loop While ExcelSheet.Cells(IndexMat, 7).Text <> ""

        IndexMat = 1
        Dim IndexRow As UShort = 1
        ' Second pass builds the material-to-unit map in first-appearance order. The unit comes
        ' from the first PriceList row whose Mat text equals the material exactly. A material that
        ' is not found gets square metres, and so does every material when the table is absent.
        Do
            MatInDict = ExcelSheet.Cells(IndexMat, 8).Value
            ' Each material is looked up only once; later rows with the same material skip the
            ' search.
            If dictMaterials.ContainsKey(MatInDict) = False Then
                Dim CheckUnit As Boolean = True
                If Not IsNothing(dsMaterials.Tables("PriceList")) Then
                    For index As Integer = 0 To dsMaterials.Tables("PriceList").Rows.Count - 1
                        If dsMaterials.Tables("PriceList").Rows(index).Item("Mat").ToString = MatInDict Then
                            dictMaterials.Add(MatInDict, dsMaterials.Tables("PriceList").Rows(index).Item("Unit").ToString)
                            CheckUnit = False
                            Exit For
                        End If
                    Next
                    If CheckUnit = True Then
                        dictMaterials.Add(MatInDict, "кв.м")
                    End If
                Else
                    dictMaterials.Add(MatInDict, "кв.м")
                End If
            End If

            If MatInDict = String.Empty Then
                MsgBox("Материал отсутствует!", vbCritical)
                wSheet.Delete()
                Exit Sub
            End If
            If Not (IsNumeric(ExcelSheet.Cells(IndexMat, 2).Value) And IsNumeric(ExcelSheet.Cells(IndexMat, 4).Value)) Then
                MsgBox("Размеры отсутствуют!", vbCritical)
                wSheet.Delete()
                Exit Sub
            End If

            IndexMat = IndexMat + 1
        Loop While ExcelSheet.Cells(IndexMat, 7).Text <> ""



        'Расчет материалов
        Dim indexRowOut As UShort = 1
        ' Dictionary keys come back in the order they were added, so output rows follow each
        ' material's first appearance in the source.
        For Each key As String In dictMaterials.Keys
            IndexMat = 1
            Dim SumQnt As Double = 0
            Dim SumQntM3 As Double = 0

            Do
                ' Rows are matched on the cell's displayed Text while the keys came from Value;
                ' the two must read the same for a row to count.
                If key = ExcelSheet.Cells(IndexMat, 8).Text Then
                    ' Square-metre materials add length × width × quantity / 1,000,000, e.g. 600 ×
                    ' 400 × 2 gives 0.48. Any other unit adds length × width × column 6 × quantity
                    ' / 1,000,000,000, e.g. 600 × 400 × 18 × 2 gives 0.00864.
                    If dictMaterials(key) = "кв.м" Then
                        SumQnt = SumQnt + ExcelSheet.Cells(IndexMat, 2).Value * ExcelSheet.Cells(IndexMat, 4).Value * ExcelSheet.Cells(IndexMat, 7).Value / 1000000
                    Else
                        SumQntM3 = SumQntM3 + ExcelSheet.Cells(IndexMat, 2).Value * ExcelSheet.Cells(IndexMat, 4).Value * ExcelSheet.Cells(IndexMat, 6).Value * ExcelSheet.Cells(IndexMat, 7).Value / 1000000000
                    End If
                End If
                IndexMat = IndexMat + 1
            Loop While ExcelSheet.Cells(IndexMat, 7).Text <> ""

            ' Only one sum can be non-zero because each key has a single unit; when both are zero
            ' the row stays blank but the output row still advances.
            If SumQnt > 0 Then
                wSheet.Cells(indexRowOut, 1).FormulaLocal = key
                wSheet.Cells(indexRowOut, 2).FormulaLocal = "кв.м"
                wSheet.Cells(indexRowOut, 3).FormulaLocal = SumQnt
            End If
            ' Whatever non-square-metre unit the price list gave, the total is labelled as cubic
            ' metres here.
            If SumQntM3 > 0 Then
                wSheet.Cells(indexRowOut, 1).FormulaLocal = key
                wSheet.Cells(indexRowOut, 2).FormulaLocal = "куб.м"
                wSheet.Cells(indexRowOut, 3).FormulaLocal = SumQntM3
            End If
            indexRowOut = indexRowOut + 1
        Next
        ' Skips one row so the edge block starts after a blank separator.
        indexRowOut = indexRowOut + 1
        'Расчет кромки
        For Each key As String In dictMaterials.Keys

            IndexMat = 1
            Dim SumKrom As Double = 0
            Do
                If key = ExcelSheet.Cells(IndexMat, 8).Text Then
                    ' Column 3 marks banding along the column 2 edge and column 5 along the column
                    ' 4 edge. "=" counts two edges and "—" one, in running metres: a 600 mm edge
                    ' with "=" and quantity 2 gives 600 × 2 / 1000 × 2 = 2.4, and with "—" it
                    ' gives 1.2. Any other marker, a plain hyphen included, adds nothing.
                    If ExcelSheet.Cells(IndexMat, 3).Text = "=" Then
                        SumKrom = SumKrom + ExcelSheet.Cells(IndexMat, 2).value * ExcelSheet.Cells(IndexMat, 7).Value / 1000 * 2
                    End If
                    If ExcelSheet.Cells(IndexMat, 3).Text = "—" Then
                        SumKrom = SumKrom + ExcelSheet.Cells(IndexMat, 2).value * ExcelSheet.Cells(IndexMat, 7).Value / 1000
                    End If
                    If ExcelSheet.Cells(IndexMat, 5).Text = "=" Then
                        SumKrom = SumKrom + ExcelSheet.Cells(IndexMat, 4).value * ExcelSheet.Cells(IndexMat, 7).Value / 1000 * 2
                    End If
                    If ExcelSheet.Cells(IndexMat, 5).Text = "—" Then
                        SumKrom = SumKrom + ExcelSheet.Cells(IndexMat, 4).value * ExcelSheet.Cells(IndexMat, 7).Value / 1000
                    End If
                End If
                IndexMat = IndexMat + 1
            Loop While ExcelSheet.Cells(IndexMat, 7).Text <> ""

            ' Materials with no banded edges leave a blank row, so both blocks keep the same row
            ' spacing.
            If SumKrom > 0 Then
                wSheet.Cells(indexRowOut, 1).FormulaLocal = "Кромка " & key
                wSheet.Cells(indexRowOut, 2).FormulaLocal = "пог.м"
                wSheet.Cells(indexRowOut, 3).FormulaLocal = SumKrom
            End If
            indexRowOut = indexRowOut + 1
        Next

        wSheet.Activate()
        wSheet.Cells.EntireColumn.AutoFit()

    End Sub

    ''' <summary>
    ''' Exports the parts of the material typed in tbMat to a new sheet as one 18-column row per
    ''' part. The code, sizes, quantity, rotation, edge flags and order fields come from the source
    ''' row and the ribbon controls, and the filled range is then copied to the clipboard.
    ''' </summary>
    Private Sub btnCutTable_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnCutTable.Click
        Dim wSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim ExcelSheet As Microsoft.Office.Interop.Excel.Worksheet
        ExcelSheet = CType(Globals.ThisAddIn.Application.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
        ' Sheets.Add with no arguments inserts the new sheet before the active one and activates
        ' it; the source reference was taken first.
        wSheet = CType(Globals.ThisAddIn.Application.Sheets.Add, Microsoft.Office.Interop.Excel.Worksheet)
        'Проверка на отсутствие материала и заполненности размерности деталей
        Dim indexMat As UShort = 1
        Dim MatInDict As String = String.Empty
        ' An empty material box aborts before any row is read; the validation loop in the Else
        ' branch is the same one the calculation handlers run.
        If tbMat.Text = String.Empty Then
            MsgBox("Материал не указан!", vbCritical)
            wSheet.Delete()
            Exit Sub
        Else

            Do
                MatInDict = ExcelSheet.Cells(indexMat, 8).Value
                If MatInDict = String.Empty Then
                    MsgBox("Материалы в таблице отсутствуют!", vbCritical)
                    wSheet.Delete()
                    Exit Sub
                End If

                If Not (IsNumeric(ExcelSheet.Cells(indexMat, 2).Value) And IsNumeric(ExcelSheet.Cells(indexMat, 4).Value)) Then
                    MsgBox("Размеры в таблице отсутствуют!", vbCritical)
                    wSheet.Delete()
                    Exit Sub
                End If
                indexMat = indexMat + 1
            Loop While ExcelSheet.Cells(indexMat, 7).Text <> ""

            ' Without a code in tbMatCut the user may still continue, and column 1 of every
            ' exported row then gets 0; answering No removes the new sheet.
            If tbMatCut.Text = String.Empty Then
                If MsgBox("Материал Cutting 3 не указан!" & vbNewLine & "Будет проставлен '0'.", vbYesNo) = vbNo Then
                    wSheet.Delete()
                    Exit Sub
                End If
            End If

            'Создание таблицы в Cutting 3
            indexMat = 1
            Dim indexRowOut As UShort = 1
            Do
                ' Only rows whose column 8 value equals the tbMat text exactly are exported.
                If ExcelSheet.Cells(indexMat, 8).Value = tbMat.Text Then
                    If tbMatCut.Text = String.Empty Then
                        wSheet.Cells(indexRowOut, 1).FormulaLocal = 0
                    Else
                        wSheet.Cells(indexRowOut, 1).FormulaLocal = tbMatCut.Text
                    End If

                    wSheet.Cells(indexRowOut, 2).FormulaLocal = ExcelSheet.Cells(indexMat, 2).Value
                    wSheet.Cells(indexRowOut, 3).FormulaLocal = ExcelSheet.Cells(indexMat, 4).Value
                    wSheet.Cells(indexRowOut, 4).FormulaLocal = ExcelSheet.Cells(indexMat, 7).Value
                    ' Column 5 is 1 when chbRotate is checked and 0 otherwise; the 2D table writes
                    ' the opposite values.
                    If chbRotate.Checked = True Then
                        wSheet.Cells(indexRowOut, 5).FormulaLocal = 1
                    Else
                        wSheet.Cells(indexRowOut, 5).FormulaLocal = 0
                    End If

                    If chbOtstup.Checked Then
                        wSheet.Cells(indexRowOut, 11).FormulaLocal = "True"
                    Else
                        wSheet.Cells(indexRowOut, 11).FormulaLocal = "False"
                    End If

                    ' Column 6 always gets the tbKromka text. Flag columns 7 to 10 start as
                    ' "False" and columns 15 to 18 as "-", and the marker checks below override
                    ' them per edge.
                    wSheet.Cells(indexRowOut, 6).FormulaLocal = tbKromka.Text
                    wSheet.Cells(indexRowOut, 7).FormulaLocal = "False"
                    wSheet.Cells(indexRowOut, 8).FormulaLocal = "False"
                    wSheet.Cells(indexRowOut, 9).FormulaLocal = "False"
                    wSheet.Cells(indexRowOut, 10).FormulaLocal = "False"
                    wSheet.Cells(indexRowOut, 15).FormulaLocal = "-"
                    wSheet.Cells(indexRowOut, 16).FormulaLocal = "-"
                    wSheet.Cells(indexRowOut, 17).FormulaLocal = "-"
                    wSheet.Cells(indexRowOut, 18).FormulaLocal = "-"

                    ' "=" in column 3 turns on columns 8 and 10 and puts tbKromka in 16 and 18,
                    ' while "—" sets only 10 and 18. "=" in column 5 turns on 7 and 9 with 15 and
                    ' 17, while "—" sets only 9 and 17.
                    If ExcelSheet.Cells(indexMat, 3).Value = "=" Then
                        wSheet.Cells(indexRowOut, 8).FormulaLocal = "True"
                        wSheet.Cells(indexRowOut, 10).FormulaLocal = "True"
                        wSheet.Cells(indexRowOut, 16).FormulaLocal = tbKromka.Text
                        wSheet.Cells(indexRowOut, 18).FormulaLocal = tbKromka.Text
                    Else
                        If ExcelSheet.Cells(indexMat, 3).Value = "—" Then
                            wSheet.Cells(indexRowOut, 10).FormulaLocal = "True"
                            wSheet.Cells(indexRowOut, 18).FormulaLocal = tbKromka.Text
                        End If
                    End If

                    If ExcelSheet.Cells(indexMat, 5).Value = "=" Then
                        wSheet.Cells(indexRowOut, 7).FormulaLocal = "True"
                        wSheet.Cells(indexRowOut, 9).FormulaLocal = "True"
                        wSheet.Cells(indexRowOut, 15).FormulaLocal = tbKromka.Text
                        wSheet.Cells(indexRowOut, 17).FormulaLocal = tbKromka.Text
                    Else
                        If ExcelSheet.Cells(indexMat, 5).Value = "—" Then
                            wSheet.Cells(indexRowOut, 9).FormulaLocal = "True"
                            wSheet.Cells(indexRowOut, 17).FormulaLocal = tbKromka.Text
                        End If
                    End If

                    wSheet.Cells(indexRowOut, 12).FormulaLocal = tbNumDog.Text
                    wSheet.Cells(indexRowOut, 13).FormulaLocal = tbNote.Text
                    wSheet.Cells(indexRowOut, 14).FormulaLocal = "D"

                    indexRowOut = indexRowOut + 1
                End If
                indexMat = indexMat + 1
            Loop While ExcelSheet.Cells(indexMat, 7).Text <> ""

            ' indexRowOut still at 1 means no row had the chosen material, so the empty sheet is
            ' removed without a message.
            If indexRowOut = 1 Then
                wSheet.Delete()
            Else
                wSheet.Activate()
                wSheet.Cells.EntireColumn.AutoFit()

                ' The range covers columns 1 to 18 of the written rows, e.g. five exported parts
                ' copy A1:R5; Copy with no destination places it on the clipboard.
                Dim dataRange As Microsoft.Office.Interop.Excel.Range = wSheet.Range(wSheet.Cells(1, 1), wSheet.Cells(indexRowOut - 1, 18))
                dataRange.Copy(Type.Missing)
                MsgBox("Таблица скопирована в буфер обмена.", MsgBoxStyle.Information)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a nine-column table on a new sheet for the parts of the material in tbMat: running
    ''' number, both dimensions, quantity, a rotation flag and four 0/1 edge flags. Unlike the
    ''' cutting export, it asks nothing about a material code and copies nothing to the clipboard.
    ''' </summary>
    Private Sub btn2DTable_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btn2DTable.Click

        Dim wSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim ExcelSheet As Microsoft.Office.Interop.Excel.Worksheet
        ExcelSheet = CType(Globals.ThisAddIn.Application.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
        wSheet = CType(Globals.ThisAddIn.Application.Sheets.Add, Microsoft.Office.Interop.Excel.Worksheet)
        'Проверка на отсутствие материала и заполненности размерности деталей
        Dim indexMat As UShort = 1
        Dim MatInDict As String = String.Empty
        If tbMat.Text = String.Empty Then
            MsgBox("Материал не указан!", vbCritical)
            wSheet.Delete()
            Exit Sub
        Else

            Do
                MatInDict = ExcelSheet.Cells(indexMat, 8).Value
                If MatInDict = String.Empty Then
                    MsgBox("Материалы в таблице отсутствуют!", vbCritical)
                    wSheet.Delete()
                    Exit Sub
                End If

                If Not (IsNumeric(ExcelSheet.Cells(indexMat, 2).Value) And IsNumeric(ExcelSheet.Cells(indexMat, 4).Value)) Then
                    MsgBox("Размеры в таблице отсутствуют!", vbCritical)
                    wSheet.Delete()
                    Exit Sub
                End If
                indexMat = indexMat + 1
            Loop While ExcelSheet.Cells(indexMat, 7).Text <> ""

            'Создание таблицы 2D place
            indexMat = 1
            Dim indexRowOut As UShort = 1
            Do
                If ExcelSheet.Cells(indexMat, 8).Value = tbMat.Text Then

                    ' Parts are numbered 1, 2, 3… in output order, not by source row.
                    wSheet.Cells(indexRowOut, 1).FormulaLocal = indexRowOut
                    wSheet.Cells(indexRowOut, 2).FormulaLocal = ExcelSheet.Cells(indexMat, 2).Value
                    wSheet.Cells(indexRowOut, 3).FormulaLocal = ExcelSheet.Cells(indexMat, 4).Value
                    wSheet.Cells(indexRowOut, 4).FormulaLocal = ExcelSheet.Cells(indexMat, 7).Value
                    ' Inverted relative to the cutting export: checked writes 0 and unchecked
                    ' writes 1.
                    If chbRotate.Checked = True Then
                        wSheet.Cells(indexRowOut, 5).FormulaLocal = 0
                    Else
                        wSheet.Cells(indexRowOut, 5).FormulaLocal = 1
                    End If

                    ' Edge flags default to 0. Column 3 "=" sets 6 and 7 and "—" sets 6 alone;
                    ' column 5 "=" sets 8 and 9 and "—" sets 9 alone.
                    wSheet.Cells(indexRowOut, 6).FormulaLocal = 0
                    wSheet.Cells(indexRowOut, 7).FormulaLocal = 0
                    wSheet.Cells(indexRowOut, 8).FormulaLocal = 0
                    wSheet.Cells(indexRowOut, 9).FormulaLocal = 0

                    If ExcelSheet.Cells(indexMat, 3).Value = "=" Then
                        wSheet.Cells(indexRowOut, 6).FormulaLocal = 1
                        wSheet.Cells(indexRowOut, 7).FormulaLocal = 1
                    Else
                        If ExcelSheet.Cells(indexMat, 3).Value = "—" Then
                            wSheet.Cells(indexRowOut, 6).FormulaLocal = 1
                        End If
                    End If

                    If ExcelSheet.Cells(indexMat, 5).Value = "=" Then
                        wSheet.Cells(indexRowOut, 8).FormulaLocal = 1
                        wSheet.Cells(indexRowOut, 9).FormulaLocal = 1
                    Else
                        If ExcelSheet.Cells(indexMat, 5).Value = "—" Then
                            wSheet.Cells(indexRowOut, 9).FormulaLocal = 1
                        End If
                    End If

                    indexRowOut = indexRowOut + 1
                End If
                indexMat = indexMat + 1
            Loop While ExcelSheet.Cells(indexMat, 7).Text <> ""

            ' No matching part leaves nothing to show, so the sheet is deleted silently.
            If indexRowOut = 1 Then
                wSheet.Delete()
            Else
                wSheet.Activate()
                wSheet.Cells.EntireColumn.AutoFit()
            End If

        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnHelp.Click
        ' Opens the help page through the shell, which hands the address to the default browser.
        System.Diagnostics.Process.Start("http://addin-help.example/programmy/excel-nadstrojka-dlya-raboty-s-programmoj-pro100")
    End Sub


    Private Sub btnPrice_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnPrice.Click
        ' Shown modeless, so Excel stays usable while the window is open; each click creates
        ' another instance.
        Dim FormPri = New FormPrice
        FormPri.StartPosition = FormStartPosition.CenterScreen
        FormPri.Show()
    End Sub

    Private Sub btnMatch_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnMatch.Click
        ' Also modeless; repeated clicks open further windows.
        Dim FormMat = New FormMatch
        FormMat.StartPosition = FormStartPosition.CenterScreen
        FormMat.Show()
    End Sub

    ''' <summary>
    ''' Produces a priced estimate. Each source part gets a row with its area or volume, a row for
    ''' its edge banding, and rows for any Match entries tied to its name. The rows are then sorted
    ''' by material, equal materials are merged, and rows are numbered, costed and given a header.
    ''' </summary>
    Private Sub btnCalc_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnCalc.Click
        ' Создаю две новых таблицы в пространстве имен DataSet.
        Dim dsMaterials As New DataSet
        Dim dtPriceList As New System.Data.DataTable("PriceList")
        Dim dtMatch As New System.Data.DataTable("Match")
        Dim wSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim ExcelSheet As Microsoft.Office.Interop.Excel.Worksheet
        ExcelSheet = CType(Globals.ThisAddIn.Application.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
        wSheet = CType(Globals.ThisAddIn.Application.Sheets.Add(, Globals.ThisAddIn.Application.ActiveSheet), Microsoft.Office.Interop.Excel.Worksheet)
        Dim dictMaterials As New Dictionary(Of String, String)
        Dim MatInDict As String = String.Empty
        Dim PartInDict As String = String.Empty
        ' Output starts at row 2 because row 1 receives headers at the end, outside the range that
        ' is sorted and merged.
        Dim IndexRowOut As UShort = 2

        If System.IO.File.Exists(fName) Then
            Try
                dsMaterials.ReadXml(fName)
            Catch
            End Try
        End If

        'Проверка на отсутствие материала и заполненности размерности деталей
        Dim IndexMat As UShort = 1
        Do
            MatInDict = ExcelSheet.Cells(IndexMat, 8).Value
            If MatInDict = String.Empty Then
                MsgBox("Материалы в таблице отсутствуют!", vbCritical)
                wSheet.Delete()
                Exit Sub
            End If

            If Not (IsNumeric(ExcelSheet.Cells(IndexMat, 2).Value) And IsNumeric(ExcelSheet.Cells(IndexMat, 4).Value)) Then
                MsgBox("Размеры в таблице отсутствуют!", vbCritical)
                wSheet.Delete()
                Exit Sub
            End If
            IndexMat = IndexMat + 1
        Loop While ExcelSheet.Cells(IndexMat, 7).Text <> ""

        '*******************РАСЧЕТ ПЛОЩАДЕЙ*************************************

        IndexMat = 1
        ' Unlike the summary, this pass writes one row per source row and leaves the aggregation
        ' to the sort and merge after the loop.
        Do

            MatInDict = ExcelSheet.Cells(IndexMat, 8).Value
            PartInDict = ExcelSheet.Cells(IndexMat, 1).Value
            wSheet.Cells(IndexRowOut, 2).FormulaLocal = MatInDict
            wSheet.Cells(IndexRowOut, 3).FormulaLocal = "кв.м"
            ' Square metres by default, e.g. 600 × 400 × 2 / 1,000,000 = 0.48; a cubic-metre entry
            ' in the price list replaces it below.
            wSheet.Cells(IndexRowOut, 4).FormulaLocal = ExcelSheet.Cells(IndexMat, 2).Value * ExcelSheet.Cells(IndexMat, 4).Value * ExcelSheet.Cells(IndexMat, 7).Value / 1000000 'Площадь итого


            If IsNothing(dsMaterials.Tables("PriceList")) = False Then
                ' The Count > 0 guard matters: with an empty table, the upper bound -1 cannot be
                ' converted to the UShort loop variable.
                If dsMaterials.Tables("PriceList").Rows.Count > 0 Then
                    ' The loop does not stop at the first hit, so with duplicate Mat entries the
                    ' last one decides the unit and price; materials not in the list keep square
                    ' metres and get no price.
                    For index As UShort = 0 To dsMaterials.Tables("PriceList").Rows.Count - 1
                        If dsMaterials.Tables("PriceList").Rows(index).Item("Mat").ToString = MatInDict Then
                            ' Only the exact unit text "куб.м" switches to volume, e.g. 600 × 400
                            ' × 18 × 2 / 1,000,000,000 = 0.00864; any other unit keeps the area
                            ' but still takes the price.
                            If dsMaterials.Tables("PriceList").Rows(index).Item("Unit").ToString = "куб.м" Then
                                wSheet.Cells(IndexRowOut, 3).FormulaLocal = "куб.м"
                                wSheet.Cells(IndexRowOut, 4).FormulaLocal = ExcelSheet.Cells(IndexMat, 2).Value * ExcelSheet.Cells(IndexMat, 4).Value * ExcelSheet.Cells(IndexMat, 6).Value * ExcelSheet.Cells(IndexMat, 7).Value / 1000000000 'Объем итого
                            End If
                            wSheet.Cells(IndexRowOut, 5).FormulaLocal = dsMaterials.Tables("PriceList").Rows(index).Item("Price") 'Цена
                        End If
                    Next


                End If
            End If


            ' The edge row sits directly under the material row, and its column 4 starts empty.
            ' Each marker check adds onto what is already there, e.g. column 3 "=" with 600 plus
            ' column 5 "—" with 400, at quantity 2, gives 2.4 + 0.8 = 3.2.
            IndexRowOut = IndexRowOut + 1
            Dim CheckKrom As Boolean = False
            If ExcelSheet.Cells(IndexMat, 3).Text = "=" Then
                wSheet.Cells(IndexRowOut, 2).FormulaLocal = "Кромка " & MatInDict
                wSheet.Cells(IndexRowOut, 3).FormulaLocal = "пог.м"
                wSheet.Cells(IndexRowOut, 4).FormulaLocal = wSheet.Cells(IndexRowOut, 4).Value + ExcelSheet.Cells(IndexMat, 2).value * ExcelSheet.Cells(IndexMat, 7).Value / 1000 * 2
                CheckKrom = True
            End If
            If ExcelSheet.Cells(IndexMat, 3).Text = "—" Then
                wSheet.Cells(IndexRowOut, 2).FormulaLocal = "Кромка " & MatInDict
                wSheet.Cells(IndexRowOut, 3).FormulaLocal = "пог.м"
                wSheet.Cells(IndexRowOut, 4).FormulaLocal = wSheet.Cells(IndexRowOut, 4).Value + ExcelSheet.Cells(IndexMat, 2).value * ExcelSheet.Cells(IndexMat, 7).Value / 1000
                CheckKrom = True
            End If
            If ExcelSheet.Cells(IndexMat, 5).Text = "=" Then
                wSheet.Cells(IndexRowOut, 2).FormulaLocal = "Кромка " & MatInDict
                wSheet.Cells(IndexRowOut, 3).FormulaLocal = "пог.м"
                wSheet.Cells(IndexRowOut, 4).FormulaLocal = wSheet.Cells(IndexRowOut, 4).Value + ExcelSheet.Cells(IndexMat, 4).value * ExcelSheet.Cells(IndexMat, 7).Value / 1000 * 2
                CheckKrom = True
            End If
            If ExcelSheet.Cells(IndexMat, 5).Text = "—" Then
                wSheet.Cells(IndexRowOut, 2).FormulaLocal = "Кромка " & MatInDict
                wSheet.Cells(IndexRowOut, 3).FormulaLocal = "пог.м"
                wSheet.Cells(IndexRowOut, 4).FormulaLocal = wSheet.Cells(IndexRowOut, 4).Value + ExcelSheet.Cells(IndexMat, 4).value * ExcelSheet.Cells(IndexMat, 7).Value / 1000
                CheckKrom = True
            End If

            ' Without any marker the row is not advanced past, so the next write reuses it.
            If CheckKrom = True Then
                IndexRowOut = IndexRowOut + 1
            End If

            '*******************СОЕДИНЕНИЕ ДЕТАЛЕЙ*************************************
            'Соединение
            If IsNothing(dsMaterials.Tables("Match")) = False Then
                If dsMaterials.Tables("Match").Rows.Count > 0 Then


                    ' A Match row applies when its Part text contains the source part name,
                    ' ignoring case, so one part can pull in several Match rows, each written on
                    ' its own line.
                    For index As UShort = 0 To dsMaterials.Tables("Match").Rows.Count - 1

                        If InStr(LCase(dsMaterials.Tables("Match").Rows(index).Item("Part").ToString), LCase(PartInDict), CompareMethod.Text) <> 0 Then
                            wSheet.Cells(IndexRowOut, 2).FormulaLocal = dsMaterials.Tables("Match").Rows(index).Item("Mat")
                            wSheet.Cells(IndexRowOut, 3).FormulaLocal = dsMaterials.Tables("Match").Rows(index).Item("Unit")
                            ' Qnt is written as stored, independent of the part's quantity in
                            ' column 7; repeated entries for one material are summed later by the
                            ' merge.
                            wSheet.Cells(IndexRowOut, 4).FormulaLocal = dsMaterials.Tables("Match").Rows(index).Item("Qnt")
                            If IsNothing(dsMaterials.Tables("PriceList")) = False Then
                                ' As above, the last PriceList row with an equal Mat sets the
                                ' price; an Integer index here tolerates an empty table.
                                For index2 As Integer = 0 To dsMaterials.Tables("PriceList").Rows.Count - 1
                                    If dsMaterials.Tables("PriceList").Rows(index2).Item("Mat").ToString = dsMaterials.Tables("Match").Rows(index).Item("Mat").ToString Then
                                        wSheet.Cells(IndexRowOut, 5).FormulaLocal = dsMaterials.Tables("PriceList").Rows(index2).Item("Price") 'Цена
                                    End If
                                Next
                            End If
                            IndexRowOut = IndexRowOut + 1
                        End If
                    Next
                End If
            End If
            IndexMat = IndexMat + 1
        Loop While ExcelSheet.Cells(IndexMat, 7).Text <> ""

        'Объединение одинаковых материалов и расчет стоимости
        wSheet.Sort.SortFields.Clear()
        ' Sorting by column 2 brings equal material names together, which the merge loop relies
        ' on.
        wSheet.Sort.SortFields.Add(wSheet.Range("B:B"), _
            XlSortOn.xlSortOnValues, _
            XlSortOrder.xlAscending, , _
            XlSortDataOption.xlSortNormal)

        With wSheet.Sort
            ' IndexRowOut is the first unused row, so the range ends on a blank row; only columns
            ' 1 to 5 are sorted because column 6 is still empty.
            .SetRange(wSheet.Range(wSheet.Cells(2, 1), wSheet.Cells(IndexRowOut, 5)))
            .Header = XlYesNoGuess.xlNo
            .MatchCase = False
            .Orientation = XlSortOrientation.xlSortColumns
            .SortMethod = XlSortMethod.xlPinYin
            .Apply()
        End With


        IndexMat = 2
        Do
            ' Adjacent rows with the same column 2 value are merged: the lower quantity is added
            ' into the upper row and the lower row is deleted. The index stays put, so a third
            ' equal row merges too. Unit and price come from the upper row, e.g. Board A 0.48 and
            ' Board A 0.3 become one row of 0.78.
            If wSheet.Cells(IndexMat, 2).Value = wSheet.Cells(IndexMat + 1, 2).Value Then
                wSheet.Cells(IndexMat, 4).FormulaLocal = wSheet.Cells(IndexMat, 4).Value + wSheet.Cells(IndexMat + 1, 4).Value
                wSheet.Cells(IndexMat + 1, 4).EntireRow.Delete()
            Else
                IndexMat = IndexMat + 1
            End If
        Loop Until wSheet.Cells(IndexMat, 2).Text = ""

        'Нумерация строк
        IndexMat = 2
        ' Numbers rows from 1 and fills column 6 with quantity × price wherever a price exists,
        ' e.g. 0.78 × 1000 = 780. It stops at the first blank column 2.
        Do
            wSheet.Cells(IndexMat, 1).FormulaLocal = IndexMat - 1
            If wSheet.Cells(IndexMat, 5).Text <> "" Then
                wSheet.Cells(IndexMat, 6).FormulaLocal = wSheet.Cells(IndexMat, 4).Value * wSheet.Cells(IndexMat, 5).Value
            End If

            ' Units containing "шт" (pieces) get the Comma style with a four-decimal number
            ' format.
            If InStr(wSheet.Cells(IndexMat, 3).Text, "шт", CompareMethod.Text) <> 0 Then
                wSheet.Cells(IndexMat, 4).Style = "Comma"
                wSheet.Cells(IndexMat, 4).NumberFormat = "_-* #,##0.0000 _?_-;-* #,##0.0000 _?_-;_-* ""-""?? _?_-;_-@_-"
            End If

            ' Price and cost cells get the Currency style even when they are empty.
            wSheet.Cells(IndexMat, 5).Style = "Currency"
            wSheet.Cells(IndexMat, 6).Style = "Currency"


            IndexMat = IndexMat + 1
        Loop Until wSheet.Cells(IndexMat, 2).Text = ""

        ' Headers go into row 1, which the sort, merge and numbering loops never touched.
        wSheet.Cells(1, 1).Formula = "п/п"
        wSheet.Cells(1, 2).Formula = "Материал"
        wSheet.Cells(1, 3).Formula = "Ед.изм."
        wSheet.Cells(1, 4).Formula = "Кол-во"
        wSheet.Cells(1, 5).Formula = "Цена"
        wSheet.Cells(1, 6).Formula = "Стоимость"
        wSheet.Range(wSheet.Cells(1, 1), wSheet.Cells(1, 6)).Font.Bold = True
        wSheet.Range(wSheet.Cells(1, 1), wSheet.Cells(1, 6)).HorizontalAlignment = XlHAlign.xlHAlignCenter

        wSheet.Activate()
        wSheet.Cells.EntireColumn.AutoFit()


    End Sub

End Class
