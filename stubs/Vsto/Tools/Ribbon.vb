' Stand-in for the VSTO runtime's Microsoft.Office.Tools.Ribbon classes: a ribbon and the
' controls its designer file builds. The Office host (stubs/OfficeHost) calls OnLoad, OnClose and
' a button's PerformClick where Office would raise Load, Close and Click.
Imports System.ComponentModel
Imports System.Drawing

Namespace Microsoft.Office.Tools.Ribbon

    Public Enum RibbonControlIdType
        Custom
        Mso
        Office
    End Enum

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
    End Class

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public MustInherit Class RibbonComponent
        Inherits Component
        Public Property Name As String

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public MustInherit Class RibbonControl
        Inherits RibbonComponent
        Public Property Label As String
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        Public Property Image As Image
        Public Property ScreenTip As String
        Public Property SuperTip As String
        Public Property ShowImage As Boolean
        Public Property ShowLabel As Boolean = True
        Public Event Click As EventHandler(Of RibbonControlEventArgs)

        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    ' Groups, button groups and menus hold their controls in Items.
    Public Class RibbonGroup
        Inherits RibbonControl
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonButtonGroup
        Inherits RibbonGroup
    End Class

    Public Class RibbonMenu
        Inherits RibbonGroup
    End Class

    Public Class RibbonTab
        Inherits RibbonControl
        Public ReadOnly Property ControlId As New RibbonControlId
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class OfficeRibbon
        Inherits RibbonComponent
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Event Load As EventHandler(Of RibbonUIEventArgs)
        Public Event Close As EventHandler

        Public Sub OnLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs)
        End Sub

        Public Sub OnClose()
            RaiseEvent Close(Me, EventArgs.Empty)
        End Sub
    End Class

    ' The loaded ribbons of an add-in, found by type.
    Public Class RibbonReadOnlyCollection
        Inherits List(Of OfficeRibbon)

        Protected Function GetRibbon(Of T As OfficeRibbon)() As T
            Return Me.OfType(Of T)().FirstOrDefault()
        End Function
    End Class

End Namespace
