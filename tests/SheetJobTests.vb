''' <summary>
''' Drives the add-in's sheet jobs on one small parts list whose columns are name, length, edging
''' mark, width, edging mark, thickness, count and material. Each test opens the list, sets ribbon
''' fields and clicks a button together with the answers its dialogs should get. It then reads the
''' active sheet back through Rows, which joins each row's cells with "|". The tests check where a
''' new sheet lands among the workbook's sheets, and that a refused job adds none and keeps the list
''' active.
''' </summary>
Public Class SheetJobTests
    ' One material with every edging mark on each size, one with none, one with "=" on both.
    Private Shared ReadOnly Parts() As String = {
        "Бок|600|=|400|—|16|2|ЛДСП",
        "Полка|564|—|380|=|16|3|ЛДСП",
        "Задняя стенка|700||500||4|1|ДВП",
        "Фасад верхний|596|=|396|=|18|2|МДФ"}

    <Fact>
    Public Sub OpenShowsTheChosenListAndCancelKeepsTheSheet()
        Dim addIn As New AddIn
        ' The list file is tab-separated, like sheet rows copied as text, and its full path is the
        ' answer the open dialog gets below.
        IO.File.WriteAllLines("parts.txt", Parts.Select(Function(row) row.Replace("|", vbTab)))
        Dim empty As Worksheet = addIn.Sheet
        ' Cancelling the dialog must leave the very same sheet object active, not a fresh empty
        ' one.
        addIn.Click("btnOpen", "Cancel")
        Assert.Same(empty, addIn.Sheet)
        addIn.Click("btnOpen", IO.Path.GetFullPath("parts.txt"))
        Assert.Equal(Parts, addIn.Rows(4, 8))
        ' Sizes arrive as numbers rather than text, so the first part's length reads back as the
        ' Double 600.
        Assert.Equal(600.0, addIn.Sheet.Cells(1, 2).Value)
    End Sub

    <Fact>
    Public Sub MaterialsSumsAreaAndEdgingPerMaterialOnASheetAfterTheList()
        Dim addIn As New AddIn
        Dim list As Worksheet = addIn.Open(Parts)
        addIn.Click("btnCalcMat")
        ' Worked sums: ЛДСП is 0,6×0,4×2 + 0,564×0,38×3 = 0,48 + 0,64296 = 1,12296 m². "=" counts
        ' a size twice and "—" once, so ЛДСП edging is (1,2+0,4)×2 + (0,564+0,76)×3 = 7,172 m. ДВП
        ' has no marks and so gets no edging row.
        Assert.Equal({"ЛДСП|кв.м|1,12296", "ДВП|кв.м|0,35", "МДФ|кв.м|0,472032", "||", "Кромка ЛДСП|пог.м|7,172", "||", "Кромка МДФ|пог.м|3,968"}, addIn.Rows(7, 3))
        ' The materials sheet goes after the list, which stays first.
        Assert.Same(list, addIn.Excel.Sheets(1))
        Assert.Same(addIn.Sheet, addIn.Excel.Sheets(2))
    End Sub

    <Fact>
    Public Sub CuttingTableListsTheMaterialsPartsBeforeTheListAndCopiesThem()
        Dim addIn As New AddIn
        Dim list As Worksheet = addIn.Open(Parts)
        addIn.Type("tbMat", "ЛДСП")
        addIn.Type("tbMatCut", "5")
        addIn.Type("tbNumDog", "Д-12")
        addIn.Control(Of RibbonCheckBox)("chbRotate").Checked = True
        addIn.Click("btnCutTable", "OK")
        ' Only the two ЛДСП parts make rows, and tbMatCut's 5 leads each. Columns 12 and 13 hold
        ' tbNumDog's text and tbNote's default. Each part's three marked edges get the default
        ' edging text and its unmarked edge a "-".
        Dim table = {"5|600|400|2|1|Кромка 0,4 мм|False|True|True|True|False|Д-12|Изделие|D|-|Кромка 0,4 мм|Кромка 0,4 мм|Кромка 0,4 мм",
                     "5|564|380|3|1|Кромка 0,4 мм|True|False|True|True|False|Д-12|Изделие|D|Кромка 0,4 мм|-|Кромка 0,4 мм|Кромка 0,4 мм"}
        Assert.Equal(table, addIn.Rows(2, 18))
        ' The row after the two parts stays empty, so the ДВП and МДФ parts are left out.
        Assert.Equal("", addIn.Sheet.Cells(3, 1).Text)
        ' Unlike the materials sheet, the cutting table is put before the list.
        Assert.Same(list, addIn.Excel.Sheets(2))
        Assert.Equal({"Таблица скопирована в буфер обмена."}, addIn.Messages)
        ' The clipboard holds the same rows tab-separated, each ending in CRLF, the last one
        ' included.
        Assert.Equal(String.Join(vbCrLf, table.Select(Function(row) row.Replace("|", vbTab))) & vbCrLf, Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub TwoDPlaceTableNumbersTheMaterialsPartsWithEdgeFlags()
        Dim addIn As New AddIn
        Dim list As Worksheet = addIn.Open(Parts)
        addIn.Type("tbMat", "ЛДСП")
        addIn.Click("btn2DTable")
        ' Parts are numbered from 1 in list order, followed by length, width and count, and the
        ' third row stays empty.
        Assert.Equal({"1|600|400|2|1|1|1|0|1", "2|564|380|3|1|1|0|1|1", "||||||||"}, addIn.Rows(3, 9))
        Assert.Same(list, addIn.Excel.Sheets(2))
    End Sub

    <Fact>
    Public Sub CalculationPricesEveryMaterialEdgingAndLinkedFittingMergedByName()
        Dim addIn As New AddIn
        ' The data file gets a price list (name, unit, price) and links from a part name to a
        ' fitting with unit and quantity. The ФАСАД link differs from the part "Фасад верхний" in
        ' case and by an extra word, yet its handle is still counted.
        AddIn.WriteData({({"ЛДСП", "кв.м", "500"}), ({"МДФ", "куб.м", "20000"}), ({"Ручка", "шт.", "150,5"})},
                        {({"ФАСАД верхний левый", "Ручка", "шт.", "2"}), ({"Полка", "Полкодержатель", "шт.", "4"})})
        addIn.Open(Parts)
        addIn.Click("btnCalc")
        ' Rows come in alphabetical order, and price and cost stay blank where the price list has
        ' no entry. Worked costs: 1,12296×500 = 561,48, and МДФ priced per куб.м takes area ×
        ' thickness, 0,472032×0,018 = 0,008496576, times 20000 = 169,93152. Link quantities are
        ' taken as written: Полкодержатель is 4 though Полка counts 3, and the handle's 2×150,5 =
        ' 301.
        Assert.Equal({"п/п|Материал|Ед.изм.|Кол-во|Цена|Стоимость",
                      "1|ДВП|кв.м|0,35||",
                      "2|Кромка ЛДСП|пог.м|7,172||",
                      "3|Кромка МДФ|пог.м|3,968||",
                      "4|ЛДСП|кв.м|1,12296|500|561,48",
                      "5|МДФ|куб.м|0,008496576|20000|169,93152",
                      "6|Полкодержатель|шт.|4||",
                      "7|Ручка|шт.|2|150,5|301",
                      "|||||"}, addIn.Rows(9, 6))
        Dim sheet As Worksheet = addIn.Sheet
        Assert.True(sheet.Cells(1, 6).Font.Bold)
        Assert.Equal(XlHAlign.xlHAlignCenter, sheet.Cells(1, 1).HorizontalAlignment)
        Assert.Equal("Currency", sheet.Cells(5, 6).Style)
        Assert.Contains("0.0000", sheet.Cells(8, 4).NumberFormat)
        Assert.Equal("General", sheet.Cells(5, 4).NumberFormat)
    End Sub

    <Fact>
    Public Sub UnitsComeFromThePriceListAndTheListEndsAtTheFirstBlankQuantity()
        Dim addIn As New AddIn
        AddIn.WriteData({({"ЛДСП", "кв.м", "500"}), ({"ДВП", "шт.", "90"}), ({"МДФ", "куб.м", "20000"})}, {})
        ' A blank row ends the list: МДФ keeps only the two fronts' 0,008496576, although the
        ' Дверь row after the blank would add to it.
        addIn.Open(Parts.Concat({"|||||||", "Дверь|2000|=|800|=|18|1|МДФ"}).ToArray())
        addIn.Click("btnCalcMat")
        Assert.Equal({"ЛДСП|кв.м|1,12296", "ДВП|куб.м|0,0014", "МДФ|куб.м|0,008496576", "||", "Кромка ЛДСП|пог.м|7,172"}, addIn.Rows(5, 3))
        ' Each job reads the active sheet, so the list is activated again before the next click.
        addIn.Excel.Sheets(1).Activate()
        addIn.Click("btnCalc")
        ' Skip(1) drops the header row, and ДВП's 0,35×90 gives 31,5.
        Assert.Equal({"1|ДВП|кв.м|0,35|90|31,5", "2|Кромка ЛДСП|пог.м|7,172||", "3|Кромка МДФ|пог.м|3,968||"}, addIn.Rows(4, 6).Skip(1))
    End Sub

    <Fact>
    Public Sub MaterialsAndCalculationTakeADataFileWithoutPricesOrWithEmptyCells()
        Dim addIn As New AddIn
        Dim list As Worksheet = addIn.Open(Parts)
        AddIn.WriteData({}, {({"Полка", "Полкодержатель", "шт.", "4"})})
        addIn.Click("btnCalcMat")
        ' With an empty price list ЛДСП still gets кв.м.
        Assert.Equal("ЛДСП|кв.м|1,12296", addIn.Rows(1, 3).Single())
        list.Activate()
        addIn.Click("btnCalc")
        ' The single link still yields the seventh row, a header plus six.
        Assert.Equal("6|Полкодержатель|шт.|4||", addIn.Rows(7, 6).Last())
        ' Rows as a window saves them where a name, a unit or a part was not filled in.
        AddIn.WriteData({(New String() {Nothing, Nothing, Nothing}), ({"МДФ", Nothing, "20000"})}, {({Nothing, "Ручка", "шт.", "1"}), ({"Полка", "Полкодержатель", "шт.", "4"})})
        list.Activate()
        addIn.Click("btnCalcMat")
        Assert.Equal("МДФ|куб.м|0,008496576", addIn.Rows(3, 3).Last())
        list.Activate()
        addIn.Click("btnCalc")
        ' 0,472032×20000 = 9440,64, and the link that has no part adds no Ручка row.
        Assert.Equal({"5|МДФ|кв.м|0,472032|20000|9440,64", "6|Полкодержатель|шт.|4||", "|||||"}, addIn.Rows(8, 6).Skip(5))
    End Sub

    <Fact>
    Public Sub EveryListJobRefusesARowWithoutMaterialOrWithASizeThatIsNoNumber()
        Dim addIn As New AddIn
        addIn.Type("tbMat", "ЛДСП")
        ' Each pair holds one good part and one bad: a missing material, or a width written in
        ' words.
        For Each refused In {({"Бок|600|=|400|—|16|2|ЛДСП", "Полка|564|—|380|=|16|3|"}, "Материалы в таблице отсутствуют!"),
                             ({"Бок|600|=|400|—|16|2|ЛДСП", "Полка|564|—|около 380|=|16|3|ЛДСП"}, "Размеры в таблице отсутствуют!")}
            Dim list As Worksheet = addIn.Open(refused.Item1)
            For Each job In {"btnCalcMat", "btnCutTable", "btn2DTable", "btnCalc"}
                addIn.Messages.Clear()
                ' Every job gets "OK" for any prompt and must stop at the check with exactly one
                ' message, leaving the list active and no new sheet.
                addIn.Click(job, "OK")
                Assert.Equal({refused.Item2}, addIn.Messages)
                Assert.Same(list, addIn.Sheet)
                Assert.Equal(1, addIn.Excel.Sheets.Count)
            Next
        Next
    End Sub

    <Fact>
    Public Sub ExportTablesNeedAMaterialWithPartsAndAnsweredNumber()
        Dim addIn As New AddIn
        Dim list As Worksheet = addIn.Open(Parts)
        ' The cutting table gets "Yes" for its prompt, and the 2D table gets no answer at all.
        For Each job In {({"btnCutTable", "Yes"}), ({"btn2DTable"})}
            addIn.Type("tbMat", "")
            addIn.Click(job(0), "OK")
            addIn.Type("tbMat", "Фанера")
            addIn.Click(job(0), job.Skip(1).ToArray())
            Assert.Same(list, addIn.Sheet)
            Assert.Equal(1, addIn.Excel.Sheets.Count)
        Next
        addIn.Type("tbMat", "ЛДСП")
        ' Even with a material that has parts, answering "No" leaves no new sheet.
        addIn.Click("btnCutTable", "No")
        Assert.Same(list, addIn.Sheet)
        Assert.Equal(1, addIn.Excel.Sheets.Count)
        Assert.Equal({"Материал не указан!", "Материал Cutting 3 не указан!" & vbNewLine & "Будет проставлен '0'.", "Материал не указан!", "Материал Cutting 3 не указан!" & vbNewLine & "Будет проставлен '0'."}, addIn.Messages)
    End Sub
End Class
