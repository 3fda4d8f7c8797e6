Imports System.IO
Imports Xunit

' Runs the trust installer as an installer tool does: the InstallUtil stand-in calls Install or
' Uninstall with the values as Context parameters. Each run is a process of its own whose HOME,
' where Mono keeps the current user's registry, is the test's own folder.
Public Class TrustInstallerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a unique home, so the registry it reads starts empty; Dispose deletes the
    ''' folder.
    ''' </summary>
    Private ReadOnly home As String = Path.Combine(Path.GetTempPath(), "trust-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly folder As String = home & "/inst/"
    Private errors As String

    ''' <summary>
    ''' Runs "mono InstallUtil.exe &lt;args&gt; TrustInstaller.dll" with every part quoted. It keeps
    ''' the standard error text in errors for the assertions and returns the exit code.
    ''' </summary>
    Private Function Run(ParamArray args As String()) As Integer
        Dim bin = AppDomain.CurrentDomain.BaseDirectory
        Dim line = {Path.Combine(bin, "InstallUtil.exe")}.Concat(args).Concat({Path.Combine(bin, "TrustInstaller.dll")})
        Dim start As New ProcessStartInfo("mono", String.Join(" ", line.Select(Function(a) """" & a & """")))
        start.UseShellExecute = False
        start.RedirectStandardError = True
        start.RedirectStandardOutput = True
        start.EnvironmentVariables("HOME") = home
        Using p = Process.Start(start)
            p.StandardOutput.ReadToEnd()
            errors = p.StandardError.ReadToEnd()
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ' The user's inclusion list as the registry files hold it: Url -> PublicKey.
    Private Function Entries() As Dictionary(Of String, String)
        ' Mono's file registry stores each key as a folder. Every subkey under inclusion is one
        ' entry, and its values are held in values.xml.
        Dim list = Path.Combine(home, ".mono/registry/CurrentUser/software/microsoft/vsto/security/inclusion")
        Dim found As New Dictionary(Of String, String)
        ' Before any install, the folder does not exist and the list is empty.
        If Not Directory.Exists(list) Then Return found
        For Each entry In Directory.GetDirectories(list)
            Dim values = XDocument.Load(Path.Combine(entry, "values.xml")).Root.Elements("value").
                ToDictionary(Function(v) v.Attribute("name").Value, Function(v) v.Value)
            ' Add throws on a repeated URL, so two entries for one manifest fail the test.
            found.Add(values("Url"), values("PublicKey"))
        Next
        Return found
    End Function

    <Theory>
    <InlineData(1, "tJdQjgo7")>
    <InlineData(2, "zHvTt9Lq")>
    <InlineData(3, "9bbdoyGk")>
    Public Sub InstallTrustsTheManifestWithTheChosenKeyAndUninstallRemovesIt(swWEP As Integer, modulus As String)
        ' swWEP picks which public key the entry gets. The start of the key's modulus identifies
        ' that key.
        Assert.Equal(0, Run("/swWEP=" & swWEP, "/strInstPath=" & folder, "/strVsto=JSVR.vsto"))
        Dim list = Entries()
        Assert.Equal(1, list.Count)
        Assert.StartsWith("<RSAKeyValue><Modulus>" & modulus, list("file://" & folder & "JSVR.vsto"))

        ' Uninstall is given the same folder and manifest, but no key.
        Assert.Equal(0, Run("/u", "/strInstPath=" & folder, "/strVsto=JSVR.vsto"))
        Assert.Empty(Entries())
    End Sub

    <Fact>
    Public Sub SwWEPOutsideOneToThreeAddsNothing()
        ' A value of 4 still exits with 0 but leaves the list empty.
        Assert.Equal(0, Run("/swWEP=4", "/strInstPath=" & folder, "/strVsto=JSVR.vsto"))
        Assert.Empty(Entries())
    End Sub

    <Fact>
    Public Sub UnresolvableManifestIsRefusedByInstallAndUninstall()
        Assert.Equal(0, Run("/swWEP=1", "/strInstPath=" & folder, "/strVsto=JSVR.vsto"))
        ' Without strVsto the run exits with 1 and reports the manifest location error. The same
        ' happens for uninstall below.
        Assert.Equal(1, Run("/swWEP=2", "/strInstPath=" & folder))
        Assert.Contains("The location of the deployment manifest is missing or invalid.", errors)
        Assert.Equal(1, Run("/u", "/strInstPath=" & folder))
        Assert.Contains("The location of the deployment manifest is missing or invalid.", errors)
        ' The failed runs leave the entry from the first install, the key-1 modulus, exactly as it
        ' was.
        Assert.StartsWith("<RSAKeyValue><Modulus>tJdQjgo7", Entries().Single().Value)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(home) Then Directory.Delete(home, True)
    End Sub
End Class
