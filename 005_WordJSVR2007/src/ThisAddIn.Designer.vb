''' <summary>
''' The add-in's designer part: its base class and the Application field that Office (here the
''' Office host stand-in) sets before Startup.
''' </summary>
Partial Public Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddIn

    Friend Application As Microsoft.Office.Interop.Word.Application
End Class
