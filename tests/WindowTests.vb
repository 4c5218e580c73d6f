''' <summary>
''' Drives the price-list and link windows as a user would: a button opens the window, and the
''' helpers type into its grid and pick units or materials from its combo boxes. Rows are sent to
''' the sheet by a double-click on a row header. Raising Deactivate saves the grid to the data file
''' and disposes the form. Protected On... methods are called by reflection where Mono does not
''' raise the event. Each window is found among the open forms, so every test closes each window it
''' opens before opening the next.
''' </summary>
Public Class WindowTests
    Private Shared Function Window(Of T As Form)() As T
        ' Single throws unless exactly one form of that type is open, which is why each window is
        ' closed again before its button is clicked once more.
        Return System.Windows.Forms.Application.OpenForms.OfType(Of T)().Single()
    End Function

    ' Raises a control's event through its protected On... method, as Windows Forms does on the user's action:
    ' leaving a window (Mono moves the focus only under a window manager), a double-click on a row header (which
    ' Mono's grid does not raise) and a key typed.
    Private Shared Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        ' Only non-public instance methods are searched, inherited protected ones included, and e
        ' is passed as the one argument.
        target.GetType().GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {e})
    End Sub

    Private Shared Sub SendRowToSheet(ByVal grid As DataGridView, ByVal row As DataGridViewRow)
        ' The handler works on the current row, so that row's cell is made current first.
        grid.CurrentCell = row.Cells(0)
        ' Column index -1 marks the row header, and the inner mouse arguments describe a
        ' left-button double click.
        Raise(grid, "OnRowHeaderMouseDoubleClick", New DataGridViewCellMouseEventArgs(-1, row.Index, 0, 0, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
    End Sub

    ' Types into the cell of the current row, as the grid's editor takes it, and leaves the editor open: the user may
    ' leave the window while typing. Entering the new row, Mono's grid adds an empty row and moves the cursor below it.
    Private Shared Sub Type(ByVal grid As DataGridView, ByVal column As Integer, ByVal text As String)
        grid.CurrentCell = grid(column, grid.CurrentCell.RowIndex)
        grid.BeginEdit(True)
        ' The text goes straight into the editing control, so no key filter runs on it; Typed is
        ' what tests the filter.
        grid.EditingControl.Text = text
    End Sub

    ' The keys the cell's editor lets through, each typed after the text given.
    Private Shared Function Typed(ByVal grid As DataGridView, ByVal column As Integer, ByVal before As String, ByVal keys As String) As String
        grid.CurrentCell = grid(column, grid.CurrentCell.RowIndex)
        grid.BeginEdit(True)
        grid.EditingControl.Text = before
        Dim passed As String = ""
        For Each key As Char In keys
            Dim pressed As New KeyPressEventArgs(key)
            ' Raising OnKeyPress never changes the editor's text, so each key is judged against
            ' before alone.
            Raise(grid.EditingControl, "OnKeyPress", pressed)
            ' A key counts as passed unless a handler replaced it with ChrW(0).
            If pressed.KeyChar <> ChrW(0) Then passed &= pressed.KeyChar
        Next
        ' Cancelling drops the text, so nothing is saved and the next call starts from its own
        ' before.
        grid.CancelEdit()
        Return passed
    End Function

    Private Shared Function Values(ByVal row As DataGridViewRow) As String()
        ' Convert.ToString turns both Nothing and DBNull into "", so an empty cell reads back as
        ' "".
        Return row.Cells.Cast(Of DataGridViewCell)().Select(Function(cell) Convert.ToString(cell.Value)).ToArray()
    End Function

    <Fact>
    Public Sub PriceRowsAreSavedOnLeavingShownAgainAndSentToTheSheet()
        Dim addIn As New AddIn
        addIn.Click("btnPrice")
        Dim price = Window(Of PRO100.FormPrice)()
        Dim grid = price.Controls.OfType(Of DataGridView)().Single()
        grid.Focus()
        grid.CurrentCell = grid(0, grid.NewRowIndex)
        Type(grid, 0, "МДФ")
        grid.CurrentCell = grid(1, grid.CurrentCell.RowIndex)
        ' The unit is set through the form's combo box while the unit cell is current.
        price.Controls.OfType(Of ComboBox)().Single().SelectedItem = "куб.м"
        Type(grid, 2, "20000,5")
        ' Deactivating saves and closes the window; the next click then builds a new one from the
        ' data file.
        Raise(price, "OnDeactivate", EventArgs.Empty)
        Assert.True(price.IsDisposed)

        addIn.Click("btnPrice")
        grid = Window(Of PRO100.FormPrice)().Controls.OfType(Of DataGridView)().Single()
        Dim saved = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(row) "МДФ".Equals(row.Cells(0).Value))
        Assert.Equal({"МДФ", "куб.м", "20000,5"}, Values(saved))
        ' Sent rows start at the active cell: B2 and then B3 receive the two sends, and the price
        ' in column D gets Currency style.
        addIn.Sheet.Cells(2, 2).Activate()
        SendRowToSheet(grid, saved)
        SendRowToSheet(grid, saved)
        Assert.Equal({"|||", "|МДФ|куб.м|20000,5", "|МДФ|куб.м|20000,5", "|||"}, addIn.Rows(4, 4))
        Assert.Equal("Currency", addIn.Sheet.Cells(3, 4).Style)
        Raise(Window(Of PRO100.FormPrice)(), "OnDeactivate", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub LinksTakeMaterialsFromThePriceListAreSavedBesideItAndSentToTheSheet()
        Dim addIn As New AddIn
        AddIn.WriteData({({"Ручка", "шт.", "150,5"}), ({"Петля", "шт.", "80"})}, {})
        addIn.Click("btnMatch")
        Dim links = Window(Of PRO100.FormMatch)()
        Dim grid = links.Controls.OfType(Of DataGridView)().Single()
        Dim materials = links.Controls.OfType(Of ComboBox)().Single(Function(box) box.Name = "cbMat")
        ' The material box lists the price-list names in file order.
        Assert.Equal({"Ручка", "Петля"}, materials.Items.Cast(Of String)())
        grid.Focus()
        grid.CurrentCell = grid(0, grid.NewRowIndex)
        Type(grid, 0, "Фасад")
        grid.CurrentCell = grid(1, grid.CurrentCell.RowIndex)
        materials.SelectedItem = "Петля"
        grid.CurrentCell = grid(2, grid.CurrentCell.RowIndex)
        links.Controls.OfType(Of ComboBox)().Single(Function(box) box.Name = "cbUnit").SelectedItem = "шт."
        Type(grid, 3, "2")
        Raise(links, "OnDeactivate", EventArgs.Empty)
        Assert.True(links.IsDisposed)

        addIn.Click("btnMatch")
        grid = Window(Of PRO100.FormMatch)().Controls.OfType(Of DataGridView)().Single()
        Dim saved = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(row) "Фасад".Equals(row.Cells(0).Value))
        Assert.Equal({"Фасад", "Петля", "шт.", "2"}, Values(saved))
        SendRowToSheet(grid, saved)
        SendRowToSheet(grid, saved)
        ' From the default active cell the two sends fill rows 1 and 2.
        Assert.Equal({"Фасад|Петля|шт.", "Фасад|Петля|шт.", "||"}, addIn.Rows(3, 3))
        Raise(Window(Of PRO100.FormMatch)(), "OnDeactivate", EventArgs.Empty)
        Dim data As New System.Data.DataSet
        data.ReadXml(AddIn.DataFile)
        ' Saving the links kept both price rows in the shared file.
        Assert.Equal(2, data.Tables("PriceList").Rows.Count)
    End Sub

    <Fact>
    Public Sub WindowsStartEmptyOnAMissingOrUnreadableDataFile()
        Dim addIn As New AddIn
        addIn.Click("btnPrice")
        ' Opening the price window creates the missing data file.
        Assert.True(IO.File.Exists(AddIn.DataFile))
        Dim price = Window(Of PRO100.FormPrice)()
        Dim grid = price.Controls.OfType(Of DataGridView)().Single()
        Assert.Equal({"Наименование", "Ед.изм.", "Цена"}, grid.Columns.Cast(Of DataGridViewColumn)().Select(Function(column) column.HeaderText))
        ' The only row is the grid's new row.
        Assert.Equal(1, grid.Rows.Count)
        Raise(price, "OnDeactivate", EventArgs.Empty)
        IO.File.WriteAllText(AddIn.DataFile, "не XML")
        addIn.Click("btnMatch")
        Dim links = Window(Of PRO100.FormMatch)()
        grid = links.Controls.OfType(Of DataGridView)().Single()
        Assert.Equal({"Деталь", "Материал", "Ед.изм.", "Кол-во"}, grid.Columns.Cast(Of DataGridViewColumn)().Select(Function(column) column.HeaderText))
        Assert.Equal(1, grid.Rows.Count)
        Raise(links, "OnDeactivate", EventArgs.Empty)
        ' A file that breaks off after its schema: the tables read so far are dropped, not added twice.
        AddIn.WriteData({({"ЛДСП", "кв.м", "500"})}, {})
        Dim whole As String = IO.File.ReadAllText(AddIn.DataFile)
        For Each button In {"btnPrice", "btnMatch"}
            ' The file is cut at the first closing PriceList tag.
            IO.File.WriteAllText(AddIn.DataFile, whole.Remove(whole.IndexOf("</PriceList>")))
            addIn.Click(button)
            Dim shown As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Last()
            Assert.Equal(1, shown.Controls.OfType(Of DataGridView)().Single().Rows.Count)
            Raise(shown, "OnDeactivate", EventArgs.Empty)
        Next
    End Sub

    <Fact>
    Public Sub CellsLeftEmptyComeBackInTheirColumns()
        Dim addIn As New AddIn
        ' Each tuple holds the button, the column typed besides the name, and the row expected
        ' back, so the price leaves its unit empty and the link leaves its material and unit
        ' empty.
        For Each opened In {("btnPrice", 2, {"Ручка", "", "150"}), ("btnMatch", 3, {"Фасад", "", "", "2"})}
            addIn.Click(opened.Item1)
            Dim shown As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Last()
            Dim grid = shown.Controls.OfType(Of DataGridView)().Single()
            grid.Focus()
            grid.CurrentCell = grid(0, grid.NewRowIndex)
            Type(grid, 0, opened.Item3(0))
            Type(grid, opened.Item2, opened.Item3(opened.Item2))
            Raise(shown, "OnDeactivate", EventArgs.Empty)
            addIn.Click(opened.Item1)
            shown = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Last()
            grid = shown.Controls.OfType(Of DataGridView)().Single()
            Assert.Equal(opened.Item3, Values(grid.Rows.Cast(Of DataGridViewRow)().Single(Function(row) opened.Item3(0).Equals(row.Cells(0).Value))))
            Raise(shown, "OnDeactivate", EventArgs.Empty)
        Next
    End Sub

    <Fact>
    Public Sub PriceAndQuantityKeysAreFilteredAndNamesAreNot()
        Dim addIn As New AddIn
        For Each opened In {("btnPrice", 2), ("btnMatch", 3)}
            addIn.Click(opened.Item1)
            Dim shown As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Last()
            Dim grid = shown.Controls.OfType(Of DataGridView)().Single()
            grid.Focus()
            grid.CurrentCell = grid(0, grid.NewRowIndex)
            ' After "12", digits, minus and backspace pass, "." comes back as ",", and "x" is
            ' dropped. The comma shows twice because each key is judged on its own.
            Assert.Equal("5-,," & vbBack, Typed(grid, opened.Item2, "12", "5-.,x" & vbBack))
            ' With a comma already in "12,5", neither separator passes.
            Assert.Equal("", Typed(grid, opened.Item2, "12,5", ".,"))
            ' After "-3" a "." is refused as well.
            Assert.Equal("", Typed(grid, opened.Item2, "-3", "."))
            ' The name column lets every key through unchanged.
            Assert.Equal("x.", Typed(grid, 0, "", "x."))
            Raise(shown, "OnDeactivate", EventArgs.Empty)
        Next
    End Sub
End Class
