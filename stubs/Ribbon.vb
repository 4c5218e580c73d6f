' Stand-in for the Office ribbon runtime of Visual Studio Tools for Office (Microsoft.Office.Tools.Ribbon,
' Microsoft.Office.Tools.Excel.ApplicationFactory, Microsoft.Office.Core.RibbonControlSize), which only Office on
' Windows provides. It holds the members the add-in's ribbon sets and calls, and PerformLoad and PerformClick, with
' which a host raises the ribbon's Load and a button's Click as Office does.

Namespace Microsoft.Office.Core
    Public Enum RibbonControlSize
        RibbonControlSizeLarge = 1
    End Enum
End Namespace

Namespace Microsoft.Office.Tools.Excel
    Public Class ApplicationFactory
        Public Function GetRibbonFactory() As Microsoft.Office.Tools.Ribbon.RibbonFactory
            Return New Microsoft.Office.Tools.Ribbon.RibbonFactory
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Ribbon
    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub RibbonUIEventHandler(ByVal sender As Object, ByVal e As RibbonUIEventArgs)
    Public Delegate Sub RibbonControlEventHandler(ByVal sender As Object, ByVal e As RibbonControlEventArgs)

    Public Class RibbonFactory
        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab
        End Function
        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup
        End Function
        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton
        End Function
        Public Function CreateRibbonEditBox() As RibbonEditBox
            Return New RibbonEditBox
        End Function
        Public Function CreateRibbonCheckBox() As RibbonCheckBox
            Return New RibbonCheckBox
        End Function
        Public Function CreateRibbonSeparator() As RibbonSeparator
            Return New RibbonSeparator
        End Function
        Public Function CreateRibbonLabel() As RibbonLabel
            Return New RibbonLabel
        End Function
    End Class

    Public Class RibbonBase
        Inherits System.ComponentModel.Component

        Public ReadOnly Property Factory As RibbonFactory
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Property Name As String
        ''' <summary>
        ''' RibbonType is only stored here, while Office reads it to choose the windows in which the
        ''' ribbon appears.
        ''' </summary>
        Public Property RibbonType As String
        Public Event Load As RibbonUIEventHandler

        Public Sub New(ByVal factory As RibbonFactory)
            Me.Factory = factory
        End Sub

        Public Sub PerformLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs)
        End Sub
    End Class

    ' The designer's layout calls are accepted: the host lays the controls out itself.
    Public Class RibbonControl
        Public Property Name As String
        Public Property Label As String
        Public Property ScreenTip As String
        Public Property SuperTip As String

        Public Sub SuspendLayout()
        End Sub
        Public Sub ResumeLayout(ByVal performLayout As Boolean)
        End Sub
        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonControl
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonControl
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        Public Property ControlSize As Microsoft.Office.Core.RibbonControlSize
        Public Property Image As System.Drawing.Image
        ''' <summary>
        ''' Like ControlSize, ShowImage is only stored here: in Office it decides whether the
        ''' button's image is drawn, while this host draws any Image that is set.
        ''' </summary>
        Public Property ShowImage As Boolean
        Public Event Click As RibbonControlEventHandler

        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    Public Class RibbonEditBox
        Inherits RibbonControl
        ''' <summary>
        ''' SizeString is only stored: in Office it sets the edit box's width, which this host fixes
        ''' at 160 pixels instead.
        ''' </summary>
        Public Property SizeString As String
        Public Property Text As String
    End Class

    Public Class RibbonCheckBox
        Inherits RibbonControl
        Public Property Checked As Boolean
    End Class

    Public Class RibbonSeparator
        Inherits RibbonControl
    End Class

    Public Class RibbonLabel
        Inherits RibbonControl
    End Class
End Namespace
