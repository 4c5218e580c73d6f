''' <summary>
''' Checks what the add-in shows once created: one ribbon tab with four labelled groups, eight
''' buttons that each have an image, and default texts in two edit boxes. It also checks that the
''' help button hands the page to Process.Start.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub AddInShowsTheRibbonTabWithItsGroupsImagesAndDefaults()
        Dim addIn As New AddIn
        Dim tab As RibbonTab = addIn.Ribbon.Tabs.Single()
        Assert.Equal("PRO100", tab.Label)
        Assert.Equal({"Загрузка", "Таблица для экспорта", "Расчеты", "Справка"}, tab.Groups.Select(Function(group) group.Label))
        Dim buttons = tab.Groups.SelectMany(Function(group) group.Items).OfType(Of RibbonButton)().ToList()
        Assert.Equal(8, buttons.Count)
        Assert.All(buttons, Sub(button) Assert.NotNull(button.Image))
        Assert.Equal("Изделие", addIn.Control(Of RibbonEditBox)("tbNote").Text)
        Assert.Equal("Кромка 0,4 мм", addIn.Control(Of RibbonEditBox)("tbKromka").Text)
    End Sub

    ' Mono hands a URL to no handler, so the help page's request fails here; on Windows the browser opens it.
    <Fact>
    Public Sub HelpAsksTheSystemToOpenTheHelpPage()
        Dim addIn As New AddIn
        Dim failure = Assert.Throws(Of System.ComponentModel.Win32Exception)(Sub() addIn.Click("btnHelp"))
        ' The stack trace places the failure inside the system's open request itself.
        Assert.Contains("Process.Start", failure.StackTrace)
    End Sub
End Class
