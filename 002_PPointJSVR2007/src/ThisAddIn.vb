Partial Public Class ThisAddIn
    ''' <summary>
    ''' Hands the PowerPoint application to COMJSV8_Lib, which every translation and the ribbon
    ''' read it from.
    ''' </summary>
    Private Sub ThisAddIn_Startup() Handles Me.Startup
        oPPoint = Me.Application
    End Sub
End Class
