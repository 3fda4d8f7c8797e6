' Test helper: keeps the registry of a test run in a folder of its own, and gives each test a clean
' one. Mono fixes its two registry folders (user and machine store) at the first registry use of a
' process, so they are set before it; Reset empties both hives between tests. 002's and 005's tests
' link this file.
Imports Microsoft.Win32
Imports System.Windows.Forms

Public NotInheritable Class TestRegistry
    Public Shared ReadOnly Folder As String = Prepare()

    Private Shared Function Prepare() As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "registry-" & Guid.NewGuid().ToString("N"))
        Dim handler As Type = GetType(Registry).Assembly.GetType("Microsoft.Win32.KeyHandler")
        If handler Is Nothing Then Throw New PlatformNotSupportedException("Mono's registry is needed")
        For Each store As String In {"user", "machine"}
            handler.GetField(store & "_store", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).SetValue(Nothing, IO.Path.Combine(dir, store))
        Next
        Return dir
    End Function

    ''' <summary>Empties both hives of this run's registry and the clipboard.</summary>
    Public Shared Sub Reset()
        For Each hive As RegistryKey In {Registry.CurrentUser, Registry.LocalMachine}
            For Each name As String In hive.GetSubKeyNames()
                hive.DeleteSubKeyTree(name)
            Next
        Next
        Clipboard.Clear()
    End Sub
End Class
