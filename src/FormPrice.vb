' Keeps a price list of material name, unit and price in a DataSet saved as XML with schema to
' fName, shows it in dgvPrice, and can copy a row onto the active Excel worksheet. Load reads or
' builds the PriceList and Match tables, binds the grid and styles it through SetDGV, and
' Deactivate writes the DataSet back and closes the form. While the user works, CellEnter chooses
' per column whether the grid is editable or whether the cbUnit combo box is laid over the unit
' cell. The key handlers limit what can be typed into the price column.
Imports Excel = Microsoft.Office.Interop.Excel

Public Class FormPrice
    Private fName As String = "d:\PRO100.dat"
    Dim DS As New DataSet()
    ''' <summary>
    ''' Match (Part, Mat, Unit, Qnt) lives in the same file as PriceList but is never displayed by
    ''' this form.
    ''' </summary>
    Dim DT_Price = New DataTable("PriceList")
    Dim DT_Match = New DataTable("Match")
    ''' <summary>
    ''' oldVar holds the entered cell's text, or "" for DBNull, and seeds cbUnit. flgNewRow records
    ''' whether that cell is on the grid's new-row placeholder.
    ''' </summary>
    Dim oldVar As String
    Dim flgNewRow As Boolean
    Private Sub FormPrice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If System.IO.File.Exists(fName) Then
            Try
                ' A file created empty by File.Create and never written makes ReadXml throw, and
                ' the Catch then builds both tables.
                DS.ReadXml(fName)
                ' A file holding only one table gets the other added empty, so both names exist
                ' before the grid binds to "PriceList".
                If IsNothing(DS.Tables("PriceList")) Then
                    DT_Price.Columns.Add("Mat")
                    DT_Price.Columns.Add("Unit")
                    DT_Price.Columns.Add("Price")
                    DS.Tables.Add(DT_Price)
                End If
                If IsNothing(DS.Tables("Match")) Then
                    DT_Match.Columns.Add("Part")
                    DT_Match.Columns.Add("Mat")
                    DT_Match.Columns.Add("Unit")
                    DT_Match.Columns.Add("Qnt")
                    DS.Tables.Add(DT_Match)
                End If

            Catch
                'Не читается файл со сбоем. Создаем новые таблицы
                DS.Reset()
                ' Reset drops whatever ReadXml partly loaded, so the new tables go into an empty
                ' DataSet. The unreadable file is replaced on the next save.
                DT_Price.Columns.Add("Mat")
                DT_Price.Columns.Add("Unit")
                DT_Price.Columns.Add("Price")
                DS.Tables.Add(DT_Price)
                DT_Match.Columns.Add("Part")
                DT_Match.Columns.Add("Mat")
                DT_Match.Columns.Add("Unit")
                DT_Match.Columns.Add("Qnt")
                DS.Tables.Add(DT_Match)
            End Try

        Else
            ' The handle is closed at once so WriteXml can later open the file.
            System.IO.File.Create(fName).Close()
            ' Создаем таблицу
            DT_Price.Columns.Add("Mat")
            DT_Price.Columns.Add("Unit")
            DT_Price.Columns.Add("Price")
            DS.Tables.Add(DT_Price)
            DT_Match.Columns.Add("Part")
            DT_Match.Columns.Add("Mat")
            DT_Match.Columns.Add("Unit")
            DT_Match.Columns.Add("Qnt")
            DS.Tables.Add(DT_Match)
        End If

        dgvPrice.DataSource = DS
        dgvPrice.DataMember = "PriceList"
        SetDGV()
        cbUnit.Visible = False

    End Sub

    ''' <summary>
    ''' Losing activation saves, with the cell and row being typed, and closes the window. A failed
    ''' write is shown, and the window stays open with its data.
    ''' </summary>
    Private Sub FormPrice_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Try 'пробую записать
            ' EndEdit commits the cell to the row and EndCurrentEdit commits the row to the table.
            ' Without both, a value still being typed would be missing from the XML.
            dgvPrice.EndEdit()
            Me.BindingContext(DS, "PriceList").EndCurrentEdit()
            ' WriteSchema stores the column definitions, so the next ReadXml restores both tables
            ' with their columns even when they have no rows.
            DS.WriteXml(fName, XmlWriteMode.WriteSchema)
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical)
            Exit Sub
        End Try
        Me.Close()

    End Sub
    Private Sub dgvPrice_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvPrice.EditingControlShowing

        ' это событие полезно при проверке вводимых данных
        Dim tb As DataGridViewTextBoxEditingControl = CType(e.Control, DataGridViewTextBoxEditingControl)
        ' Editing controls are reused between cells, so removing first keeps exactly one KeyPress
        ' subscription instead of adding one per edit.
        RemoveHandler tb.KeyPress, AddressOf TextCell_KeyPress
        AddHandler tb.KeyPress, AddressOf TextCell_KeyPress
    End Sub
    ''' <summary>
    ''' Filters only column 2 (price). Digits, backspace (8) and minus (45) pass, comma (44) or
    ''' period (46) becomes a comma, and every other key is cancelled. For example, "." typed into
    ''' "12" gives "12,", but the same key in "12,5" is dropped.
    ''' </summary>
    Private Sub TextCell_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'для центрового столбца запрещаем вводить всю гадость
        If dgvPrice.CurrentCell.ColumnIndex = 2 Then
            If (Asc(e.KeyChar) >= 48 And Asc(e.KeyChar) <= 57) Or Asc(e.KeyChar) = 8 Or Asc(e.KeyChar) = 45 Then
                ' разрешаем вводить только числа, запятую(точку) и '-'
            Else
                Select Case Asc(e.KeyChar)
                    Case 44, 46
                        e.KeyChar = CChar(",")
                        ' InStr returns a position, and any nonzero value counts as True.
                        If InStr(1, sender.Text, ",") Then
                            e.KeyChar = Nothing
                        End If
                        If InStr(1, sender.Text, "-") Then
                            e.KeyChar = Nothing
                        End If
                    Case Else
                        e.KeyChar = Nothing
                End Select
            End If
        End If

    End Sub
    Private Sub dgvPrice_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvPrice.KeyDown
        ' Marking Enter handled stops the grid from moving the current cell down a row.
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
        End If

    End Sub

    Private Sub dgvPrice_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPrice.CellEnter
        ' oldVar is recorded before the focus checks, so it is set even when CellEnter fires
        ' during binding without focus.
        If IsDBNull(sender.CurrentCell.Value) = False Then oldVar = sender.CurrentCell.Value Else oldVar = ""
        If Me.ContainsFocus = False Then
            Exit Sub
        End If
        If dgvPrice.ContainsFocus = False Then
            Exit Sub
        End If
        flgNewRow = dgvPrice.CurrentRow.IsNewRow
        ' The grid starts read-only, and only the name and price branch below reopens it for
        ' typing.
        dgvPrice.ReadOnly = True
        If dgvPrice.CurrentCell.ColumnIndex = 1 Then
            cbUnit.Text = oldVar
            cbUnit.Width = dgvPrice.Columns("Unit").Width - 1
            ' The combo's left edge is the grid's left plus the row header plus column 0's width,
            ' which lands on the unit column.
            Dim x As UInt32 = dgvPrice.Left + dgvPrice.RowHeadersWidth + dgvPrice.Columns(0).Width + 1
            ' Its top is the visible row offset times the current row's height, below the header.
            ' For example, with row 5, first displayed row 3, height 22, header 23 and top 10, y
            ' is 2*22+23+10+1 = 78.
            Dim y As UInt32 = (dgvPrice.CurrentCellAddress.Y - dgvPrice.FirstDisplayedScrollingRowIndex) * dgvPrice.CurrentRow.Height + dgvPrice.ColumnHeadersHeight + dgvPrice.Top + 1
            cbUnit.Top = y
            cbUnit.Left = x
            cbUnit.Visible = True
            ' The grid stays read-only so a unit can be entered only through cbUnit.
            dgvPrice.ReadOnly = True
        Else    'для наименования и цены делаем ручной ввод со всеми вытекающими
            If dgvPrice.CurrentCell.ColumnIndex = 0 Or dgvPrice.CurrentCell.ColumnIndex = 2 Then
                dgvPrice.ReadOnly = False
                cbUnit.Visible = False
            Else    'для вычисляемых столбов запрещаем что-то делать
                dgvPrice.ReadOnly = True
                cbUnit.Visible = False ' принудительное не показывание
            End If

        End If

    End Sub

    Private Sub dgvPrice_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvPrice.MouseWheel
        ' The combo is placed once on cell entry and does not follow scrolling, so wheel scrolling
        ' hides it.
        cbUnit.Visible = False ' принудительное не показывание
    End Sub

    Private Sub dgvPrice_RowHeaderMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvPrice.RowHeaderMouseDoubleClick
        'отправить строку на лист
        Dim MyWSh As Excel.Worksheet = CType(Globals.ThisAddIn.Application.ActiveSheet, Excel.Worksheet)
        ' The search starts at the active cell and moves down the active column. It takes the
        ' first row whose three cells from that column are all empty, so with B3 filled it writes
        ' to B4:D4.
        Dim x As UInt32 = Globals.ThisAddIn.Application.ActiveCell.Row
        Dim y As UInt16 = Globals.ThisAddIn.Application.ActiveCell.Column
        While True
            If MyWSh.Cells(x, y).Text = "" And MyWSh.Cells(x, y + 1).Text = "" And MyWSh.Cells(x, y + 2).Text = "" Then
                ' FormulaLocal lets Excel parse the text under local settings, so a price like
                ' "12,5" becomes a number.
                MyWSh.Cells(x, y).FormulaLocal = dgvPrice.CurrentRow.Cells(0).Value
                MyWSh.Cells(x, y).EntireColumn.AutoFit()

                MyWSh.Cells(x, y + 1).FormulaLocal = dgvPrice.CurrentRow.Cells(1).Value
                MyWSh.Cells(x, y + 1).EntireColumn.AutoFit()

                MyWSh.Cells(x, y + 2).FormulaLocal = dgvPrice.CurrentRow.Cells(2).Value
                MyWSh.Cells(x, y + 2).Style = "Currency"
                MyWSh.Cells(x, y + 2).EntireColumn.AutoFit()
                Exit While
            End If
            x = x + 1
        End While
    End Sub

    Sub SetDGV()
        dgvPrice.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvPrice.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvPrice.Columns(0).HeaderText = "Наименование"
        dgvPrice.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        ' Every column is unsortable, so grid rows keep the order of the table rows.
        dgvPrice.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

        dgvPrice.Columns(1).HeaderText = "Ед.изм."
        dgvPrice.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvPrice.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvPrice.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable

        dgvPrice.Columns(2).HeaderText = "Цена"
        dgvPrice.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvPrice.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvPrice.Columns(2).DefaultCellStyle.Format = "C"
        dgvPrice.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
        ' The form is sized to fit the header plus the three auto-sized columns, with 20 pixels to
        ' spare.
        Me.Width = dgvPrice.RowHeadersWidth + dgvPrice.Columns(0).Width + dgvPrice.Columns(1).Width + dgvPrice.Columns(2).Width + 20

    End Sub

    Private Sub cbUnit_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUnit.SelectedValueChanged
        ' The chosen unit is written into the cell that CellEnter last selected, which is column 1
        ' whenever the combo is visible.
        Me.dgvPrice.CurrentCell.Value = Me.cbUnit.Text
    End Sub
End Class
