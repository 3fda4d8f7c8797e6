' Stand-in for .NET Framework's InstallUtil.exe: InstallUtil [/u] [/name=value ...] <assembly>.
' Mono's own installutil gives the installer no Context, refuses /name=value and runs Install
' for /u. This one does what the framework's does: it creates each <RunInstaller(True)> installer
' in the assembly, gives it a Context whose Parameters hold the /name=value pairs, and runs
' Install then Commit (Rollback when Install fails), or Uninstall for /u.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection

Module InstallUtil

    Function Main(ByVal args As String()) As Integer
        Dim uninstall = False
        Dim path As String = Nothing
        Dim context As New InstallContext()
        For Each arg In args
            Dim eq = arg.IndexOf("="c)
            If arg = "/u" OrElse arg = "/uninstall" Then
                uninstall = True
            ElseIf arg.StartsWith("/") AndAlso eq > 0 Then
                context.Parameters(arg.Substring(1, eq - 1)) = arg.Substring(eq + 1)
            Else
                path = arg
            End If
        Next
        For Each t In Assembly.LoadFrom(path).GetTypes()
            Dim run = CType(Attribute.GetCustomAttribute(t, GetType(RunInstallerAttribute)), RunInstallerAttribute)
            If run Is Nothing OrElse Not run.RunInstaller OrElse Not t.IsSubclassOf(GetType(Installer)) Then Continue For
            Dim inst = CType(Activator.CreateInstance(t), Installer)
            Dim state As New Hashtable()
            inst.Context = context
            Try
                If uninstall Then
                    inst.Uninstall(state)
                Else
                    inst.Install(state)
                    inst.Commit(state)
                End If
            Catch ex As Exception
                Console.Error.WriteLine("{0} failed: {1}", t.FullName, ex.Message)
                If Not uninstall Then inst.Rollback(state)
                Return 1
            End Try
            Console.WriteLine("{0}: {1} done.", t.FullName, If(uninstall, "uninstall", "install"))
        Next
        Return 0
    End Function

End Module
