' Test helper: reads one of the engine's named state flags (e.g. "MutexTrans") as the add-ins do,
' through the engine library beside the add-in; "Get" gives its value (0 when not set) and clears
' it. 002's and 005's tests link this file.
Public NotInheritable Class EngineState
    Private Declare Function JSWordKjdllState Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal pszFn As String, ByVal pszMode As String, ByVal pszKind As String, ByVal nArg As Integer) As Integer

    Public Shared Function Take(kind As String) As Integer
        Return JSWordKjdllState(0, "", "Get", kind, 0)
    End Function
End Class
