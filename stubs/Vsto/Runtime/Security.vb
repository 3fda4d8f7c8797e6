' Stand-in for the VSTO runtime's Microsoft.VisualStudio.Tools.Office.Runtime.Security
' AddInSecurityEntry and UserInclusionList: the user's inclusion list of trusted deployment
' manifests, kept where the runtime keeps it, in HKEY_CURRENT_USER\Software\Microsoft\VSTO\
' Security\Inclusion, one subkey per entry holding the values Url and PublicKey.
Imports Microsoft.Win32

Namespace Microsoft.VisualStudio.Tools.Office.Runtime.Security

    Public NotInheritable Class AddInSecurityEntry
        Public ReadOnly Property Url As Uri
        Public ReadOnly Property PublicKey As String

        Public Sub New(ByVal manifestLocation As Uri, ByVal publicKey As String)
            Url = manifestLocation
            Me.PublicKey = publicKey
        End Sub
    End Class

    Public NotInheritable Class UserInclusionList
        Private Const ListKey As String = "Software\Microsoft\VSTO\Security\Inclusion"

        Private Sub New()
        End Sub

        ' One entry per manifest: a new entry replaces the manifest's old one.
        Public Shared Sub Add(ByVal entry As AddInSecurityEntry)
            Remove(entry.Url)
            Using key = Registry.CurrentUser.CreateSubKey(ListKey & "\" & Guid.NewGuid().ToString("B"))
                key.SetValue("Url", entry.Url.AbsoluteUri)
                key.SetValue("PublicKey", entry.PublicKey)
            End Using
        End Sub

        Public Shared Sub Remove(ByVal manifestLocation As Uri)
            Using list = Registry.CurrentUser.CreateSubKey(ListKey)
                For Each name In list.GetSubKeyNames()
                    Dim url As Object
                    Using key = list.OpenSubKey(name)
                        url = key.GetValue("Url")
                    End Using
                    If manifestLocation.AbsoluteUri.Equals(url) Then list.DeleteSubKeyTree(name)
                Next
            End Using
        End Sub
    End Class

End Namespace
