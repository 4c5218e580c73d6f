''' <summary>
''' Edits a parts specification (part, material, unit, quantity) in a grid, backed by a DataSet that
''' is read from and written to an XML file, and can copy a spec row into the active Excel sheet.
''' Load builds or restores the PriceList and Match tables, binds the grid to Match, fills the
''' material list from PriceList and formats the columns, in that order. CellEnter places the
''' material or unit combo box over the current cell, and the combo boxes write their choice back
''' into that cell. Deactivate commits pending edits, saves the DataSet and closes the form.
''' </summary>
Public Class FormMatch
    ''' <summary>
    ''' The same path is both read on load and written on deactivate.
    ''' </summary>
    Dim fName As String = "d:\PRO100.dat" 'XML-файл для сохранения и чтения данных
    Dim DS As New DataSet             'Создаю структуру данных
    Dim DT_Price As Object = New DataTable("PriceList")     'Прайс-лист: Материал--Единица измерения--Цена
    Dim DT_Match As Object = New DataTable("Match")         'Спецификация: Деталь--Материал--Единица измерения--Количество
    ''' <summary>
    ''' Holds the text of the cell last entered, or "" for a DBNull cell, and seeds the combo box
    ''' text.
    ''' </summary>
    Dim oldVar As String

    Public Sub New()
        ' Вызов требуется конструктору Windows Forms.
        InitializeComponent()
    End Sub

    Private Sub FormMatch_Load(sender As Object, e As EventArgs) Handles Me.Load 'Процедура по пробуждению формы




        ' Every branch ends with both tables in DS under the same column names, which the grid
        ' binding and SetDGV rely on.
        If System.IO.File.Exists(fName) Then              'Если файл существует, то считываем его
            Try                 'После чтения таблица будет 'PriceList' и 'Match'
                DS.ReadXml(fName)                             'Пробуем загрузить данные

                If IsNothing(DS.Tables("PriceList")) Then    'Проверяем существует ли таблица с прайс-листом
                    DT_Price.Columns.Add("Mat")
                    DT_Price.Columns.Add("Unit")
                    DT_Price.Columns.Add("Price")
                    DS.Tables.Add(DT_Price)
                End If

                If IsNothing(DS.Tables("Match")) Then  'Проверяем существует ли таблица со спецификацией
                    DT_Match.Columns.Add("Part")
                    DT_Match.Columns.Add("Mat")
                    DT_Match.Columns.Add("Unit")
                    DT_Match.Columns.Add("Qnt")
                    DS.Tables.Add(DT_Match)
                End If

            Catch
                ' Reset clears whatever ReadXml partly loaded, so both tables are rebuilt from
                ' scratch.
                DS.Reset()

                DT_Price.Columns.Add("Mat")                   'Формируем структуру таблицы 'PriceList'
                DT_Price.Columns.Add("Unit")
                DT_Price.Columns.Add("Price")
                DS.Tables.Add(DT_Price)

                DT_Match.Columns.Add("Part")
                DT_Match.Columns.Add("Mat")                   'Формируем структуру таблицы 'Match'
                DT_Match.Columns.Add("Unit")
                DT_Match.Columns.Add("Qnt")
                DS.Tables.Add(DT_Match)

            End Try
        Else                                               'Файл не существует, нужно сохранить все таблицы для нового файла
            ' Only an empty file is created here; ReadXml throws on an empty file on the next
            ' load, and that load then takes the Catch branch.
            IO.File.Create(fName).Close()

            DT_Price.Columns.Add("Mat")                   'Прайс-лист: Материал--Единица измерения--Цена
            DT_Price.Columns.Add("Unit")
            DT_Price.Columns.Add("Price")
            DS.Tables.Add(DT_Price)

            DT_Match.Columns.Add("Part")
            DT_Match.Columns.Add("Mat")                   'Спецификация: Деталь--Материал--Единица измерения--Количество
            DT_Match.Columns.Add("Unit")
            DT_Match.Columns.Add("Qnt")
            DS.Tables.Add(DT_Match)

        End If

        ' DataMember must be set before SetDGV, which addresses the Match columns by index 0 to 3.
        dgvMatch.DataSource = DS

        dgvMatch.DataMember = "Match"

        LoadMat()

        SetDGV()

        cbMat.Visible = False
        cbUnit.Visible = False 'Прячем отдельные Combobox

    End Sub

    Private Sub FormMatch_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate 'Сохраняем данные при потере фокуса

        Try
            ' The cell and row being typed are saved too. A failed write is shown, and the form
            ' stays open with its data.
            dgvMatch.EndEdit()
            ' EndCurrentEdit pushes a new row still being typed into the Match table so that
            ' WriteXml includes it.
            Me.BindingContext(DS, "Match").EndCurrentEdit()
            ' WriteSchema stores the column layout with the data, so the next ReadXml restores
            ' both tables with their columns.
            DS.WriteXml(fName, XmlWriteMode.WriteSchema)        'Запись в XML-файл
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical)
            Exit Sub
        End Try

        ' Once the data is saved, any loss of focus closes the form.
        Me.Close()                   'Закрываем форму
    End Sub

    Private Sub dgvMatch_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles dgvMatch.EditingControlShowing
        'Событие возникает при начале редактирования ячейки
        Dim tb As DataGridViewTextBoxEditingControl = CType(e.Control, DataGridViewTextBoxEditingControl)
        ' The grid reuses its editing text box, so the handler is removed before being added to
        ' keep it from firing twice.
        RemoveHandler tb.KeyPress, AddressOf TextCell_KeyPress
        AddHandler tb.KeyPress, AddressOf TextCell_KeyPress
    End Sub

    Private Sub TextCell_KeyPress(sender As Object, e As KeyPressEventArgs)

        ' Only the quantity column (index 3) is filtered; the other columns accept any key.
        If dgvMatch.CurrentCell.ColumnIndex <> 3 Then Exit Sub
        Select Case Asc(e.KeyChar)
            Case 45, 48 To 57, 8 'разрешить 0-9,-,и Backspace
            ' A point is turned into a comma and dropped if the text already has a comma or a
            ' minus, e.g. "12" then "." gives "12,", but "-5" then "." gives nothing.
            Case 44, 46 'точку и запятую не запрещаем, но заменяем их
                e.KeyChar = ","c
                If InStr(1, sender.Text, ",") Then e.KeyChar = Chr(0)
                If InStr(1, sender.Text, "-") Then e.KeyChar = Chr(0)
            Case Else 'все символы, кроме вышеперечисленных
                e.KeyChar = Chr(0)  'запрет на ввод символа

        End Select

    End Sub

    Private Sub dgvMatch_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvMatch.KeyDown
        ' Marking Enter as handled keeps the grid's own Enter handling from running.
        If e.KeyCode = Keys.Enter Then e.Handled = True
    End Sub

    Private Sub dgvMatch_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvMatch.CellEnter
        Dim cellX, cellY As UInteger

        ' oldVar is set before the focus checks, so it follows the current cell even when the
        ' combo boxes are not moved.
        If Not (IsDBNull(sender.CurrentCell.Value)) Then
            oldVar = sender.CurrentCell.Value
        Else                                                    'Устанавливаем в буфер текст ячейки
            oldVar = ""
        End If

        If Not (Me.ContainsFocus) Then Exit Sub
        If Not (dgvMatch.ContainsFocus) Then Exit Sub

        ' The grid stays read-only for the material and unit columns; those values come only from
        ' the combo boxes.
        dgvMatch.ReadOnly = True


        If dgvMatch.CurrentCell.ColumnIndex = 1 Then

            cbMat.Text = oldVar
            cbMat.Width = (dgvMatch.Columns.Item("Mat").Width) - 1

            cellX = dgvMatch.Left + dgvMatch.RowHeadersWidth + dgvMatch.Columns(0).Width + 1
            ' Assumes every visible row has the current row's height; e.g. row 7 with row 5 first
            ' shown, height 22, header 23, grid top 10 gives (7-5)*22+23+10+1 = 78.
            cellY = (dgvMatch.CurrentCellAddress.Y - dgvMatch.FirstDisplayedScrollingRowIndex) * (dgvMatch.CurrentRow.Height) + dgvMatch.ColumnHeadersHeight + dgvMatch.Top + 1
            cbMat.Top = cellY
            cbMat.Left = cellX

            cbMat.Visible = True
            cbUnit.Visible = False

            dgvMatch.ReadOnly = True

        ElseIf dgvMatch.CurrentCell.ColumnIndex = 2 Then

            cbUnit.Text = oldVar
            cbUnit.Width = (dgvMatch.Columns.Item("Unit").Width) - 1

            ' Adds the widths of columns 0 and 1 to reach the left edge of the unit column.
            cellX = dgvMatch.Left + dgvMatch.RowHeadersWidth + dgvMatch.Columns(0).Width + dgvMatch.Columns(1).Width + 1
            cellY = (dgvMatch.CurrentCellAddress.Y - dgvMatch.FirstDisplayedScrollingRowIndex) * (dgvMatch.CurrentRow.Height) + dgvMatch.ColumnHeadersHeight + dgvMatch.Top + 1
            cbUnit.Top = cellY
            cbUnit.Left = cellX

            cbUnit.Visible = True
            cbMat.Visible = False

            dgvMatch.ReadOnly = True

        ElseIf dgvMatch.CurrentCell.ColumnIndex = 0 Or dgvMatch.CurrentCell.ColumnIndex = 1 Or dgvMatch.CurrentCell.ColumnIndex = 3 Then

            ' Only the part and quantity columns are typed into directly.
            dgvMatch.ReadOnly = False

            cbUnit.Visible = False
            cbMat.Visible = False
        Else

            dgvMatch.ReadOnly = True

            cbUnit.Visible = False
            cbMat.Visible = False

        End If


    End Sub

    Private Sub dgvMatch_MouseWheel(sender As Object, e As MouseEventArgs) Handles dgvMatch.MouseWheel
        ' Scrolling would leave a combo box over the wrong row, so both are hidden.
        cbMat.Visible = False
        cbUnit.Visible = False
    End Sub

    Private Sub dgvMatch_KeyUp(sender As Object, e As KeyEventArgs) Handles dgvMatch.KeyUp

    End Sub

    Private Sub dgvMatch_RowHeaderMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvMatch.RowHeaderMouseDoubleClick
        Dim ws As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(Globals.ThisAddIn.Application.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

        ' The search starts at Excel's active cell and moves down only, keeping the column.
        Dim i As UInteger = Globals.ThisAddIn.Application.ActiveCell.Row
        Dim j As UInt16 = Globals.ThisAddIn.Application.ActiveCell.Column

        While True
            ' Stops at the first row where the active column and the two to its right are all
            ' blank; e.g. from row 5, column 2, with rows 5 and 6 partly filled, it writes to row
            ' 7, columns 2 to 4.
            If ws.Cells(i, j).Text = "" And ws.Cells(i, j + 1).Text = "" And ws.Cells(i, j + 2).Text = "" Then
                ' Cells 0, 1 and 2 of the current grid row go into three adjacent cells, each
                ' column auto-fitted after writing.
                ws.Cells(i, j).FormulaLocal = dgvMatch.CurrentRow.Cells(0).Value
                ws.Cells(i, j).EntireColumn.AutoFit()
                ws.Cells(i, j + 1).FormulaLocal = dgvMatch.CurrentRow.Cells(1).Value
                ws.Cells(i, j + 1).EntireColumn.AutoFit()
                ws.Cells(i, j + 2).FormulaLocal = dgvMatch.CurrentRow.Cells(2).Value
                ' The third written cell gets Excel's "Currency" style.
                ws.Cells(i, j + 2).Style = "Currency"
                ws.Cells(i, j + 2).EntireColumn.AutoFit()
                Exit While
            End If

            i = i + 1

        End While
    End Sub

    Sub LoadMat() 'Инициализируем список материалов

        ' Adds the first column (Mat) of each price-list row as one combo item; needs the
        ' PriceList table to exist, which Load guarantees.
        If DS.Tables.Item("PriceList").Rows.Count > 0 Then
            Dim j As UInt16
            For j = 0 To DS.Tables.Item("PriceList").Rows.Count - 1

                cbMat.Items.Add(DS.Tables.Item("PriceList").Rows(j).Item(0))

            Next

        End If
    End Sub

    Sub SetDGV() 'Задаем свойства DGV
        dgvMatch.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter 'Выравниваем заголовки по центру

        'Настраиваем столбец "Деталь"
        dgvMatch.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvMatch.Columns(0).HeaderText = "Деталь"
        dgvMatch.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgvMatch.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

        'Настраиваем столбец "Материал"
        dgvMatch.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvMatch.Columns(1).HeaderText = "Материал"
        dgvMatch.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgvMatch.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable

        'Настраиваем столбец "Ед.изм."
        dgvMatch.Columns(2).HeaderText = "Ед.изм."
        dgvMatch.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvMatch.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvMatch.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable

        'Настраиваем столбец "Кол-во"
        dgvMatch.Columns(3).HeaderText = "Кол-во"
        dgvMatch.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvMatch.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvMatch.Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable

        'Настраиваем размер формы
        Me.Width = dgvMatch.RowHeadersWidth + dgvMatch.Columns(0).Width + dgvMatch.Columns(1).Width + dgvMatch.Columns(2).Width + dgvMatch.Columns(3).Width + 20
    End Sub

    Private Sub cbUnit_SelectedValueChanged(sender As Object, e As EventArgs) Handles cbUnit.SelectedValueChanged 'Пишем выбранную единицу измерения в DGV
        ' The chosen unit overwrites the current cell even though the grid is read-only, since the
        ' value is set in code.
        dgvMatch.CurrentCell.Value = cbUnit.Text
    End Sub

    Private Sub cbMat_SelectedValueChanged(sender As Object, e As EventArgs) Handles cbMat.SelectedValueChanged 'Пишем выбранный материал в DGV
        ' The current cell here is the material cell CellEnter placed the combo box over.
        dgvMatch.CurrentCell.Value = cbMat.Text
    End Sub

    Private Sub dgvMatch_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvMatch.CellContentClick

    End Sub
End Class
