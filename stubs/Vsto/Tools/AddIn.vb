' Stand-in for the VSTO runtime's Microsoft.Office.Tools.AddIn: the base class of an add-in's
' ThisAddIn. The Office host (stubs/OfficeHost) sets the add-in's Application field and calls
' OnStartup and OnShutdown where Office would raise Startup and Shutdown.
Namespace Microsoft.Office.Tools

    Public Class AddIn
        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Public Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
