' Generated read-only ribbon collection that hands out this add-in's ribbon by its type.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Ribbon
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "9.0.0.0")> _
<System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class ThisRibbonCollection

    Inherits Microsoft.Office.Tools.Ribbon.RibbonReadOnlyCollection

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New()

        MyBase.New()

    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend ReadOnly Property ExcelJSV82007Ribon() As ExcelJSV82007Ribon
        Get
            ' GetRibbon(Of T) returns the ribbon of that type held in the base collection, giving
            ' callers a typed property instead of a lookup.
            Return Me.GetRibbon(Of ExcelJSV82007Ribon)()
        End Get
    End Property
End Class
