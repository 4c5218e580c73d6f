''' <summary>
''' The add-in's start, the class Excel's add-in loader calls: it is handed the Excel application and the Office
''' runtime's factory, and gives the host the add-in's ribbon.
''' </summary>
Public Class ThisAddIn
    Public ReadOnly Application As Microsoft.Office.Interop.Excel.Application

    Public Sub New(ByVal application As Microsoft.Office.Interop.Excel.Application, ByVal factory As Microsoft.Office.Tools.Excel.ApplicationFactory)
        Me.Application = application
        Globals.ThisAddIn = Me
        Globals.Factory = factory
    End Sub

    Public Function CreateRibbon() As Microsoft.Office.Tools.Ribbon.RibbonBase
        Return New RibbonPRO100
    End Function
End Class

Friend NotInheritable Class Globals
    Friend Shared ThisAddIn As ThisAddIn
    Friend Shared Factory As Microsoft.Office.Tools.Excel.ApplicationFactory
End Class
