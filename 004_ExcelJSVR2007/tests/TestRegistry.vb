' Test helper: keeps the registry of a test run in a folder of its own, and gives each test a clean
' one. Mono fixes its two registry folders (user and machine store) at the first registry use of a
' process, so they are set before it; Reset empties both hives between tests. 002's and 005's tests
' link this file.
Imports Microsoft.Win32
Imports System.Windows.Forms

Public NotInheritable Class TestRegistry
    Public Shared ReadOnly Folder As String = Prepare()
    ''' <summary>The machine key the add-ins read their installation from.</summary>
    Public Const Machine As String = "HKEY_LOCAL_MACHINE\SOFTWARE\QUATEVEL\ExciteOffice"

    Private Shared Function Prepare() As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "registry-" & Guid.NewGuid().ToString("N"))
        Dim handler As Type = GetType(Registry).Assembly.GetType("Microsoft.Win32.KeyHandler")
        If handler Is Nothing Then Throw New PlatformNotSupportedException("Mono's registry is needed")
        For Each store As String In {"user", "machine"}
            handler.GetField(store & "_store", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).SetValue(Nothing, IO.Path.Combine(dir, store))
        Next
        Return dir
    End Function

    ''' <summary>Points the machine key's INSTPATH and FNBUNREI at a script in folder that leaves the
    ''' returned marker file when it runs.</summary>
    Public Shared Function SampleTool(folder As String) As String
        Dim marker As String = IO.Path.Combine(folder, "started")
        IO.File.WriteAllText(IO.Path.Combine(folder, "reibun.sh"), "#!/bin/sh" & vbLf & "touch '" & marker & "'" & vbLf)
        Process.Start("chmod", "+x " & IO.Path.Combine(folder, "reibun.sh")).WaitForExit()
        Registry.SetValue(Machine, "INSTPATH", folder & "/")
        Registry.SetValue(Machine, "FNBUNREI", "reibun.sh")
        Return marker
    End Function

    ''' <summary>Whether the marker file appears within ten seconds.</summary>
    Public Shared Function Appears(marker As String) As Boolean
        Dim deadline As Date = Now.AddSeconds(10)
        Do Until IO.File.Exists(marker) OrElse Now > deadline
            Threading.Thread.Sleep(100)
        Loop
        Return IO.File.Exists(marker)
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
