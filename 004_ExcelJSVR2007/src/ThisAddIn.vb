Partial Public Class ThisAddIn
    ''' <summary>
    ''' Every module reaches Excel through oExcel, so it is set as soon as the add-in starts.
    ''' </summary>
    Private Sub ThisAddIn_Startup() Handles Me.Startup
        oExcel = Me.Application
    End Sub
End Class
