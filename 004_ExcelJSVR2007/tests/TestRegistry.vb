' Test helper: keeps the registry of a test run in a folder of its own, and gives each test a clean
' one. Mono reads its registry folders once per process (the machine store from
' MONO_REGISTRY_PATH, the user store from the home folder), so the folder is set before the first
' registry use and Reset empties both hives between tests. 002's and 005's tests link this file.
Imports Microsoft.Win32
Imports System.Windows.Forms

Public NotInheritable Class TestRegistry
    Public Shared ReadOnly Folder As String = Prepare()

    Private Shared Function Prepare() As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "registry-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", IO.Path.Combine(dir, "machine"))
        Dim userStore = Type.GetType("Microsoft.Win32.UnixRegistryApi")?.GetField("user_store", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        If userStore Is Nothing Then Throw New PlatformNotSupportedException("Mono's registry is needed")
        userStore.SetValue(Nothing, IO.Path.Combine(dir, "user"))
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
