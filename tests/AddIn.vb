''' <summary>
''' The add-in started as the host starts it, in a working folder of its own (where the data file d:\PRO100.dat
''' lands), with its ribbon worked as a user works it: each dialog it opens is answered in turn by a Windows Forms
''' timer, and each message box's text is kept.
''' </summary>
Public Class AddIn
    Public ReadOnly Excel As New Microsoft.Office.Interop.Excel.Application
    Public ReadOnly Ribbon As RibbonBase
    Public ReadOnly Messages As New List(Of String)
    Public Const DataFile As String = "d:\PRO100.dat"

    Public Sub New()
        Environment.CurrentDirectory = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        Excel.Workbooks.Add()
        Ribbon = New PRO100.ThisAddIn(Excel, New Microsoft.Office.Tools.Excel.ApplicationFactory).CreateRibbon()
        Ribbon.PerformLoad()
    End Sub

    Public Function Control(Of T As RibbonControl)(ByVal name As String) As T
        Return Ribbon.Tabs.SelectMany(Function(tab) tab.Groups).SelectMany(Function(group) group.Items).OfType(Of T)().Single(Function(item) item.Name = name)
    End Function

    Public Sub Type(ByVal box As String, ByVal text As String)
        Control(Of RibbonEditBox)(box).Text = text
    End Sub

    ' Clicks the button; each answer in turn answers the next dialog: a message box's button, or the file to open.
    Public Sub Click(ByVal button As String, ParamArray ByVal answers() As String)
        Dim pending As New Queue(Of String)(answers)
        Using answering As New Timer With {.Interval = 50}
            AddHandler answering.Tick, Sub() Answer(pending)
            answering.Start()
            Control(Of RibbonButton)(button).PerformClick()
        End Using
        Assert.Empty(pending)
    End Sub

    ' A dialog with no answer left is closed, so that the test fails rather than waits.
    Private Sub Answer(ByVal pending As Queue(Of String))
        Dim dialog As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(shown) shown.Modal)
        If dialog Is Nothing Then Return
        Dim isMessage As Boolean = dialog.GetType().Name = "MessageBoxForm"
        ' A file dialog is answered once it lists the folder, when its reading thread has done.
        If Not isMessage AndAlso Not dialog.Controls.OfType(Of ListView)().Any(Function(files) files.Items.Count > 0) Then Return
        If isMessage Then Messages.Add(dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog))
        If pending.Count = 0 Then
            dialog.Close()
            Return
        End If
        Dim answer As String = pending.Dequeue()
        If Not isMessage AndAlso answer <> "Cancel" Then
            dialog.Controls.OfType(Of ComboBox)().First(Function(box) box.GetType() Is GetType(ComboBox) AndAlso box.Text = "").Text = answer
            answer = "Open"
        End If
        dialog.Controls.OfType(Of Button)().Single(Function(shown) shown.Text = answer).PerformClick()
    End Sub

    ' A parts list written as a tab-delimited text file and opened as Открыть opens it.
    Public Function Open(ParamArray ByVal rows() As String) As Worksheet
        IO.File.WriteAllLines("list.txt", rows.Select(Function(row) row.Replace("|", vbTab)))
        Excel.Workbooks.Open(IO.Path.GetFullPath("list.txt"), , , 1)
        Return Sheet
    End Function

    ' The data file as the windows write it: a DataSet with its schema and the tables PriceList and Match.
    Public Shared Sub WriteData(ByVal prices()() As String, ByVal links()() As String)
        Dim data As New System.Data.DataSet
        Dim tables = {data.Tables.Add("PriceList"), data.Tables.Add("Match")}
        For Each column In {"Mat", "Unit", "Price"}
            tables(0).Columns.Add(column)
        Next
        For Each column In {"Part", "Mat", "Unit", "Qnt"}
            tables(1).Columns.Add(column)
        Next
        For Each row In prices
            tables(0).Rows.Add(row)
        Next
        For Each row In links
            tables(1).Rows.Add(row)
        Next
        data.WriteXml(DataFile, System.Data.XmlWriteMode.WriteSchema)
    End Sub

    Public ReadOnly Property Sheet As Worksheet
        Get
            Return Excel.ActiveSheet
        End Get
    End Property

    ' The active sheet's text, row by row, cells joined by "|", up to the last row and column given.
    Public Function Rows(ByVal lastRow As Integer, ByVal lastColumn As Integer) As String()
        Return Enumerable.Range(1, lastRow).Select(Function(r) String.Join("|", Enumerable.Range(1, lastColumn).Select(Function(c) Sheet.Cells(r, c).Text))).ToArray()
    End Function
End Class
