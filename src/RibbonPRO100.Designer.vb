Partial Class RibbonPRO100
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    'Для поддержки конструктора Windows Forms 
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Для поддержки конструктора Windows Forms
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    'Конструктор классов дизайнера по умолчанию
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'Этот вызов является обязательным для конструктора компонентов.
        InitializeComponent()

    End Sub

    'Компонент переопределяет метод Dispose, чтобы очистить список компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RibbonPRO100))
        Me.PRO100 = Me.Factory.CreateRibbonTab
        Me.Group3 = Me.Factory.CreateRibbonGroup
        Me.btnOpen = Me.Factory.CreateRibbonButton
        Me.Group2 = Me.Factory.CreateRibbonGroup
        Me.tbMat = Me.Factory.CreateRibbonEditBox
        Me.tbNumDog = Me.Factory.CreateRibbonEditBox
        Me.tbNote = Me.Factory.CreateRibbonEditBox
        Me.Separator1 = Me.Factory.CreateRibbonSeparator
        Me.tbKromka = Me.Factory.CreateRibbonEditBox
        Me.chbRotate = Me.Factory.CreateRibbonCheckBox
        Me.chbOtstup = Me.Factory.CreateRibbonCheckBox
        Me.Separator3 = Me.Factory.CreateRibbonSeparator
        Me.Label1 = Me.Factory.CreateRibbonLabel
        Me.tbMatCut = Me.Factory.CreateRibbonEditBox
        Me.Separator2 = Me.Factory.CreateRibbonSeparator
        Me.btnCutTable = Me.Factory.CreateRibbonButton
        Me.btn2DTable = Me.Factory.CreateRibbonButton
        Me.Separator4 = Me.Factory.CreateRibbonSeparator
        Me.Group4 = Me.Factory.CreateRibbonGroup
        Me.btnCalcMat = Me.Factory.CreateRibbonButton
        Me.btnPrice = Me.Factory.CreateRibbonButton
        Me.btnMatch = Me.Factory.CreateRibbonButton
        Me.btnCalc = Me.Factory.CreateRibbonButton
        Me.Group5 = Me.Factory.CreateRibbonGroup
        Me.btnHelp = Me.Factory.CreateRibbonButton
        Me.PRO100.SuspendLayout()
        Me.Group3.SuspendLayout()
        Me.Group2.SuspendLayout()
        Me.Group4.SuspendLayout()
        Me.Group5.SuspendLayout()
        '
        'PRO100
        '
        Me.PRO100.Groups.Add(Me.Group3)
        Me.PRO100.Groups.Add(Me.Group2)
        Me.PRO100.Groups.Add(Me.Group4)
        Me.PRO100.Groups.Add(Me.Group5)
        Me.PRO100.Label = "PRO100"
        Me.PRO100.Name = "PRO100"
        '
        'Group3
        '
        Me.Group3.Items.Add(Me.btnOpen)
        Me.Group3.Label = "Загрузка"
        Me.Group3.Name = "Group3"
        '
        'btnOpen
        '
        Me.btnOpen.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnOpen.Image = CType(resources.GetObject("btnOpen.Image"), System.Drawing.Image)
        Me.btnOpen.Label = "Открыть"
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.ScreenTip = "Открыть файл ""проект - список деталей.txt"""
        Me.btnOpen.ShowImage = True
        '
        'Group2
        '
        Me.Group2.Items.Add(Me.tbMat)
        Me.Group2.Items.Add(Me.tbNumDog)
        Me.Group2.Items.Add(Me.tbNote)
        Me.Group2.Items.Add(Me.Separator1)
        Me.Group2.Items.Add(Me.tbKromka)
        Me.Group2.Items.Add(Me.chbRotate)
        Me.Group2.Items.Add(Me.chbOtstup)
        Me.Group2.Items.Add(Me.Separator3)
        Me.Group2.Items.Add(Me.Label1)
        Me.Group2.Items.Add(Me.tbMatCut)
        Me.Group2.Items.Add(Me.Separator2)
        Me.Group2.Items.Add(Me.btnCutTable)
        Me.Group2.Items.Add(Me.btn2DTable)
        Me.Group2.Items.Add(Me.Separator4)
        Me.Group2.Label = "Таблица для экспорта"
        Me.Group2.Name = "Group2"
        '
        'tbMat
        '
        Me.tbMat.Label = "Материал"
        Me.tbMat.Name = "tbMat"
        Me.tbMat.ScreenTip = "Выбирите материал из списка для создания таблицы деталей раскроя"
        Me.tbMat.SizeString = "******************************"
        Me.tbMat.Text = Nothing
        '
        'tbNumDog
        '
        Me.tbNumDog.Label = "№ договора"
        Me.tbNumDog.Name = "tbNumDog"
        Me.tbNumDog.ScreenTip = "Строка для заполнения столбца ""№ договора"""
        Me.tbNumDog.SizeString = "******************************"
        Me.tbNumDog.Text = Nothing
        '
        'tbNote
        '
        Me.tbNote.Label = "Заметки"
        Me.tbNote.Name = "tbNote"
        Me.tbNote.ScreenTip = "Строка для заполнения столбца ""Заметки"" "
        Me.tbNote.SizeString = "******************************"
        Me.tbNote.Text = "Изделие"
        '
        'Separator1
        '
        Me.Separator1.Name = "Separator1"
        '
        'tbKromka
        '
        Me.tbKromka.Label = "Кромка"
        Me.tbKromka.Name = "tbKromka"
        Me.tbKromka.ScreenTip = "Введите название кромки"
        Me.tbKromka.SizeString = "Кромка 0,4 мм"
        Me.tbKromka.Text = "Кромка 0,4 мм"
        '
        'chbRotate
        '
        Me.chbRotate.Label = "можно вращать"
        Me.chbRotate.Name = "chbRotate"
        '
        'chbOtstup
        '
        Me.chbOtstup.Label = "использовать отступ"
        Me.chbOtstup.Name = "chbOtstup"
        '
        'Separator3
        '
        Me.Separator3.Name = "Separator3"
        '
        'Label1
        '
        Me.Label1.Label = "№ материала  "
        Me.Label1.Name = "Label1"
        Me.Label1.SuperTip = "Для Cuttin3 впишите № материала. Для 2D place впишите название."
        '
        'tbMatCut
        '
        Me.tbMatCut.Label = " "
        Me.tbMatCut.Name = "tbMatCut"
        Me.tbMatCut.SizeString = "**********"
        Me.tbMatCut.SuperTip = "Для Cuttin3 впишите № материала. Для 2D place впишите название."
        Me.tbMatCut.Text = Nothing
        '
        'Separator2
        '
        Me.Separator2.Name = "Separator2"
        '
        'btnCutTable
        '
        Me.btnCutTable.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnCutTable.Image = CType(resources.GetObject("btnCutTable.Image"), System.Drawing.Image)
        Me.btnCutTable.Label = "в Cutting 3"
        Me.btnCutTable.Name = "btnCutTable"
        Me.btnCutTable.ScreenTip = "Создание таблицы для копирования в программу Cutting3"
        Me.btnCutTable.ShowImage = True
        '
        'btn2DTable
        '
        Me.btn2DTable.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btn2DTable.Image = CType(resources.GetObject("btn2DTable.Image"), System.Drawing.Image)
        Me.btn2DTable.Label = "в 2D place"
        Me.btn2DTable.Name = "btn2DTable"
        Me.btn2DTable.ScreenTip = "Создание таблицы для сохранения в txt формат и чтения из 2D place."
        Me.btn2DTable.ShowImage = True
        '
        'Separator4
        '
        Me.Separator4.Name = "Separator4"
        '
        'Group4
        '
        Me.Group4.Items.Add(Me.btnCalcMat)
        Me.Group4.Items.Add(Me.btnPrice)
        Me.Group4.Items.Add(Me.btnMatch)
        Me.Group4.Items.Add(Me.btnCalc)
        Me.Group4.Label = "Расчеты"
        Me.Group4.Name = "Group4"
        '
        'btnCalcMat
        '
        Me.btnCalcMat.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnCalcMat.Image = CType(resources.GetObject("btnCalcMat.Image"), System.Drawing.Image)
        Me.btnCalcMat.Label = "Материалы"
        Me.btnCalcMat.Name = "btnCalcMat"
        Me.btnCalcMat.ScreenTip = "Расчет площадей материалов и кромки"
        Me.btnCalcMat.ShowImage = True
        '
        'btnPrice
        '
        Me.btnPrice.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnPrice.Image = CType(resources.GetObject("btnPrice.Image"), System.Drawing.Image)
        Me.btnPrice.Label = "Прайс"
        Me.btnPrice.Name = "btnPrice"
        Me.btnPrice.ShowImage = True
        '
        'btnMatch
        '
        Me.btnMatch.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnMatch.Image = CType(resources.GetObject("btnMatch.Image"), System.Drawing.Image)
        Me.btnMatch.Label = "Привязки"
        Me.btnMatch.Name = "btnMatch"
        Me.btnMatch.ShowImage = True
        '
        'btnCalc
        '
        Me.btnCalc.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnCalc.Image = CType(resources.GetObject("btnCalc.Image"), System.Drawing.Image)
        Me.btnCalc.Label = "Калькуляция"
        Me.btnCalc.Name = "btnCalc"
        Me.btnCalc.ShowImage = True
        '
        'Group5
        '
        Me.Group5.Items.Add(Me.btnHelp)
        Me.Group5.Label = "Справка"
        Me.Group5.Name = "Group5"
        '
        'btnHelp
        '
        Me.btnHelp.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.btnHelp.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.btnHelp.Label = "Справка"
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.ShowImage = True
        '
        'RibbonPRO100
        '
        Me.Name = "RibbonPRO100"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.PRO100)
        Me.PRO100.ResumeLayout(False)
        Me.PRO100.PerformLayout()
        Me.Group3.ResumeLayout(False)
        Me.Group3.PerformLayout()
        Me.Group2.ResumeLayout(False)
        Me.Group2.PerformLayout()
        Me.Group4.ResumeLayout(False)
        Me.Group4.PerformLayout()
        Me.Group5.ResumeLayout(False)
        Me.Group5.PerformLayout()

    End Sub

    Friend WithEvents PRO100 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents btnCalcMat As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Group2 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btnCutTable As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents tbNote As Microsoft.Office.Tools.Ribbon.RibbonEditBox
    Friend WithEvents Group3 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btnOpen As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents tbMat As Microsoft.Office.Tools.Ribbon.RibbonEditBox
    Friend WithEvents tbNumDog As Microsoft.Office.Tools.Ribbon.RibbonEditBox
    Friend WithEvents chbRotate As Microsoft.Office.Tools.Ribbon.RibbonCheckBox
    Friend WithEvents tbMatCut As Microsoft.Office.Tools.Ribbon.RibbonEditBox
    Friend WithEvents Separator1 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents chbOtstup As Microsoft.Office.Tools.Ribbon.RibbonCheckBox
    Friend WithEvents Separator2 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents tbKromka As Microsoft.Office.Tools.Ribbon.RibbonEditBox
    Friend WithEvents Separator3 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents Label1 As Microsoft.Office.Tools.Ribbon.RibbonLabel
    Friend WithEvents btn2DTable As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnHelp As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Separator4 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents Group4 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btnPrice As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnMatch As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Group5 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btnCalc As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
