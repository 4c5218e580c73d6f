' The one short example that does Excel's part: it creates the Excel stand-in with an empty workbook, starts the
' add-in as Excel's loader does, and shows the add-in's ribbon above a read-only grid of the active sheet, whose
' current cell is Excel's active cell. The grid is shown again after each click and whenever the window is activated.
' As Excel does, it goes on when a button's code fails, and shows the error in a message box.
Module Program
    <STAThread()>
    Sub Main()
        Dim excelApp As New Excel.Application
        excelApp.Workbooks.Add()
        Dim ribbon As RibbonBase = New PRO100.ThisAddIn(excelApp, New Microsoft.Office.Tools.Excel.ApplicationFactory).CreateRibbon()
        ribbon.PerformLoad()
        System.Windows.Forms.Application.Run(New ExcelWindow(excelApp, ribbon))
    End Sub
End Module

Public Class ExcelWindow
    Inherits Form

    Private ReadOnly excelApp As Excel.Application
    Private ReadOnly grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersWidth = 60}
    Private ReadOnly sheetTabs As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}

    Public Sub New(ByVal excelApp As Excel.Application, ByVal ribbon As RibbonBase)
        Me.excelApp = excelApp
        Text = "Excel"
        Size = New Size(1200, 700)
        Dim tabs As New TabControl With {.Dock = DockStyle.Top, .Height = 190}
        For Each tab As RibbonTab In ribbon.Tabs
            Dim groups As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
            For Each group As RibbonGroup In tab.Groups
                Dim items As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .Size = New Size(2000, 130), .Location = New Point(3, 16)}
                For Each item As RibbonControl In group.Items
                    items.Controls.AddRange(ControlsFor(item))
                Next
                items.Width = items.Controls.Cast(Of Control)().Max(Function(shown) shown.Right) + 3
                Dim box As New GroupBox With {.Text = group.Label, .AutoSize = True}
                box.Controls.Add(items)
                groups.Controls.Add(box)
            Next
            Dim page As New TabPage(tab.Label)
            page.Controls.Add(groups)
            tabs.TabPages.Add(page)
        Next
        Controls.Add(grid)
        Controls.Add(tabs)
        Controls.Add(sheetTabs)
        AddHandler grid.CurrentCellChanged, Sub() If grid.CurrentCell IsNot Nothing Then CType(excelApp.ActiveSheet, Excel.Worksheet).Cells(grid.CurrentCell.RowIndex + 1, grid.CurrentCell.ColumnIndex + 1).Activate()
        AddHandler Activated, Sub() ShowSheet()
        ShowSheet()
    End Sub

    ' A ribbon control as Windows Forms controls that set it and raise its Click.
    Private Function ControlsFor(ByVal item As RibbonControl) As Control()
        If TypeOf item Is RibbonButton Then
            Dim button As RibbonButton = item
            Dim shown As New Button With {.Text = button.Label, .Image = button.Image, .TextImageRelation = TextImageRelation.ImageAboveText, .AutoSize = True}
            AddHandler shown.Click, Sub()
                                        Try
                                            button.PerformClick()
                                        Catch failure As Exception
                                            MessageBox.Show(failure.Message, button.Label)
                                        End Try
                                        ShowSheet()
                                    End Sub
            Return {shown}
        ElseIf TypeOf item Is RibbonEditBox Then
            Dim box As RibbonEditBox = item
            Dim shown As New TextBox With {.Text = box.Text, .Width = 160}
            AddHandler shown.TextChanged, Sub() box.Text = shown.Text
            Return {New Label With {.Text = box.Label, .AutoSize = True}, shown}
        ElseIf TypeOf item Is RibbonCheckBox Then
            Dim box As RibbonCheckBox = item
            Dim shown As New CheckBox With {.Text = box.Label, .Checked = box.Checked, .AutoSize = True}
            AddHandler shown.CheckedChanged, Sub() box.Checked = shown.Checked
            Return {shown}
        End If
        Return {New Label With {.Text = item.Label, .AutoSize = True}}
    End Function

    ' Shows the active sheet's text, with room below and beside it, and its active cell as the current cell; below
    ' it, the workbook's sheets, each activated by a click as on Excel's sheet tabs.
    Private Sub ShowSheet()
        Dim sheet As Excel.Worksheet = excelApp.ActiveSheet
        sheetTabs.Controls.Clear()
        For index As Integer = 1 To excelApp.Sheets.Count
            Dim tab As Excel.Worksheet = excelApp.Sheets(index)
            Dim shown As New Button With {.Text = tab.Name, .AutoSize = True, .Enabled = tab IsNot sheet}
            AddHandler shown.Click, Sub()
                                        tab.Activate()
                                        ShowSheet()
                                    End Sub
            sheetTabs.Controls.Add(shown)
        Next
        Dim active As Excel.Range = excelApp.ActiveCell
        Dim last As Excel.Range = sheet.Cells.SpecialCells(Excel.XlCellType.xlCellTypeLastCell)
        grid.ColumnCount = Math.Max(last.Column, active.Column) + 5
        grid.RowCount = Math.Max(last.Row, active.Row) + 20
        For row As Integer = 1 To grid.RowCount
            grid.Rows(row - 1).HeaderCell.Value = row.ToString()
        Next
        For column As Integer = 1 To grid.ColumnCount
            grid.Columns(column - 1).HeaderText = ColumnName(column)
            grid.Columns(column - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            For row As Integer = 1 To grid.RowCount
                grid(column - 1, row - 1).Value = sheet.Cells(row, column).Text
            Next
        Next
        grid.CurrentCell = grid(active.Column - 1, active.Row - 1)
    End Sub

    Private Shared Function ColumnName(ByVal column As Integer) As String
        Dim name As String = ""
        Do
            column -= 1
            name = ChrW(65 + column Mod 26) & name
            column \= 26
        Loop While column > 0
        Return name
    End Function
End Class
