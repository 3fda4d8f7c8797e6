'------------------------------------------------------------------------------
' The add-in's designer part, as Visual Studio generates it: the base class and the Application
' field that Office (here the Office host stand-in) sets before Startup.
'------------------------------------------------------------------------------

Partial Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddIn

    Friend Application As Microsoft.Office.Interop.PowerPoint.Application
End Class
