' Registers and removes an Office add-in's deployment manifest in the VSTO user inclusion list, so
' the add-in can run without a trust prompt. Install reads the swWEP, strInstPath and strVsto
' parameters from the installer context and passes them to Office_Reg_setting. That method checks
' permission, builds the manifest URI from the install folder and file name, and adds an entry
' pairing that URI with one of three embedded RSA public keys. Uninstall passes the two path
' parameters to Office_Reg_Delete, which rebuilds the URI and removes it from the list, so both
' steps must receive identical path values.
Imports System.Configuration.Install
Imports System.Security
Imports System.Security.Permissions

Imports Microsoft.VisualStudio.Tools.Office.Runtime
Imports Microsoft.VisualStudio.Tools.Office.Runtime.Security

''' <summary>
''' RunInstaller(True) lets the setup custom-action mechanism find this class and run its Install
''' and Uninstall overrides.
''' </summary>
<RunInstaller(True)> _
Public Class vbTrustInstaller
    Inherits Installer
    '' デフォルト設定用
    Private stateSaver As IDictionary
    '' WEP対応用
    Private RSA_PublicKey_W As String
    Private RSA_PublicKey_E As String
    Private RSA_PublicKey_P As String

    ''' <summary>
    ''' Fills the three key fields once per instance as XML RSAKeyValue strings; AddInSecurityEntry
    ''' consumes them, and nothing changes them afterwards.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        '' 証明書の公開キー（Windows サーバー用)
        RSA_PublicKey_W = "<RSAKeyValue>" & _
            "<Modulus>tJdQjgo7EZ4lfNVIHLAkEdB7MLpiqawA586953rsiOSTUKVLrMb1qDpI5NPbx4m5mdckAG9nP/oVlUZhZgJ" & _
            "2+1/6bWYz4XLspv7lDVHH3MVTHx+F7AyKT7llYXgEmcDzM4eqJ8lDQfhForp4Rs5HS3Gh34Lgvz5auGZR5lNQEu0=</Modulus>" & _
            "<Exponent>AQAB</Exponent>" & _
            "</RSAKeyValue>"
        '' 証明書の公開キー（員外）
        RSA_PublicKey_E = "<RSAKeyValue>" & _
            "<Modulus>zHvTt9LqpHAP0lRYQkLRum47H8lYN67k1cnMv+Ku/0wD220uKJDaYFXp+UxbhgqShORxFaLdfsN8lh9wn2+P" & _
            "+Py+XxXuU6U+NoWvqaYqwTIC9uFsb6h+aK8utOz9bPRZgIDBNZ67ZyeXLn2GRcHK3JXsEjuV1X8AL+sWZm5MImU=" & _
            "</Modulus><Exponent>AQAB</Exponent>" & _
            "</RSAKeyValue>"
        '' 証明書の公開キー（パブ）
        RSA_PublicKey_P = "<RSAKeyValue>" & _
            "<Modulus>9bbdoyGkglZiNq9jZcZjccKDO/pFBj0aZQrWbZ2S8cnNHYuXB5U84VkF2dn+edAmw4tegP1xkO7Aw+nQA2z" & _
            "XqJLlmWHm4NN6zFrie7mmlGNH3UKRDqKU04VIng5xiYzs25v/1h6mVag2XSTRybRrSAABhVa1uakAsuH+XHfhSUc=" & _
            "</Modulus>" & _
            "<Exponent>AQAB</Exponent>" & _
            "</RSAKeyValue>"
    End Sub

    '' 設定を完全に戻す機能は有効にできなかった。（レジストリへの書き込み権限なし）
    '' 使用アドイン数をクリアしたり、セキュリティを変えても主に以下の2つの動作がある為。
    '' [オプション]-[アドイン]-[選択したアドイン]から削除すると、「レジストリにアクセスする権限がない」とメッセージを
    ''  表示される。
    '' デバック終了時に、一覧から削除されている。
    '' 本キット導入前にすでに（同じ名前の）レジストリが登録されていると、本キットの導入時に上書きが出来ない障害が発生する
    '' 可能性は否めない。この場合はまず、"regedit"にてこのアドインのレジストリを手動で削除してから導入すれば良い。

    ''--------------------------------------------------------------------------------------
    '' セキュリティの保存と[信頼する発行元]の登録
    ''--------------------------------------------------------------------------------------
    Public Sub Office_Reg_setting(ByVal swWEP As Integer, ByVal strInstPath As String, ByVal strVsto As String)
        Dim uriManifest As Uri
        Dim uriInstall As Uri
        '' レジストリを書き込む権限確認
        Try
            ' The demand for unrestricted permission raises SecurityException when the calling
            ' code is not fully trusted. It is rethrown as InstallException, so setup shows the
            ' message and rolls back instead of continuing without a trust entry.
            Dim SecPerm As New SecurityPermission(PermissionState.Unrestricted)
            SecPerm.Demand()
        Catch ex As System.Security.SecurityException
            '' [信頼する発行元]を入力するレジストリを書き込む権限がないのでインストールを中止する。
            Throw New InstallException("You have insufficient privileges to register a trust relationship. Start Excel and confirm the trust dialog to run the addin.")
        End Try

        '' まず 発行元(PublishLocation)をセットする
        uriManifest = Nothing
        uriInstall = New Uri(strInstPath)

        ''十分な権限で登録する場合、Uri作成は｢PublishLocation」より、AddInSecurityEntryは直接レジストリに書き込む
        '' VSTO3.0より、権限を与えられないため、ClickOnce方式でインストールする。
        '' 発行元 PublishLocation に、企業パス AddInSecurityEntry を登録する
        If (Not Uri.TryCreate(uriInstall, strVsto, uriManifest)) Then
            '' アドインがあるインストールフォルダ名はinstall時に確定しているはずだが、
            '' 確信を持てないなら、インストールを中止する。
            Throw New InstallException("The location of the deployment manifest is missing or invalid.")
        End If
        '' WEP対応前、レジストリ登録
        If swWEP = 1 Then
            '' 証明書の公開キー（Windows サーバー用)
            Dim entry As New AddInSecurityEntry(uriManifest, RSA_PublicKey_W)
            ' The three Ifs test distinct values, so at most one entry is added per call. A swWEP
            ' other than 1, 2 or 3 adds nothing and raises no error, although the permission and
            ' URI checks still run.
            UserInclusionList.Add(entry)
        End If
        '' WEP対応後、レジストリ登録
        If swWEP = 2 Then
            '' tokyo用
            '' 証明書の公開キー（員外）
            Dim entry As New AddInSecurityEntry(uriManifest, RSA_PublicKey_E)
            UserInclusionList.Add(entry)
        End If
        If swWEP = 3 Then
            '' 証明書の公開キー（パブ）
            Dim entry As New AddInSecurityEntry(uriManifest, RSA_PublicKey_P)
            UserInclusionList.Add(entry)
        End If

    End Sub

    ''--------------------------------------------------------------------------------------
    '' [信頼する発行元]を解除する
    ''--------------------------------------------------------------------------------------
    Public Sub Office_Reg_Delete(ByVal strInstPath As String, ByVal strVsto As String)
        Dim uriManifest As Uri
        Dim uriInstall As Uri

        '' レジストリを書き込む権限確認
        Try
            Dim SecPerm As New SecurityPermission(PermissionState.Unrestricted)
            SecPerm.Demand()
        Catch ex As System.Security.SecurityException
            '' [信頼する発行元]を入力するレジストリを書き込む権限がないのでインストールを中止する。
            Throw New InstallException("You have insufficient privileges to register a trust relationship. Start Excel and confirm the trust dialog to run the addin.")
        End Try

        '' まず 発行元(publishLocation)をセットする
        uriManifest = Nothing
        ' Resolution works the same way as in Office_Reg_setting. The removal matches only when
        ' strInstPath and strVsto produce exactly the URI that was added at install.
        uriInstall = New Uri(strInstPath)

        '' VSTO3.0では、十分な権限で登録する場合、Uri作成は｢PublishLocation」より、レジストリ削除は直に行えない。
        '' ユーザーに｢アドイン」から削除してもらう。
        '' 発行元 PublishLocation を取得
        If (Not Uri.TryCreate(uriInstall, strVsto, uriManifest)) Then
            '' アドインがあるインストールフォルダ名はinstall時に確定しているはずだが、
            '' 確信を持てないなら、インストールを中止する。
            Throw New InstallException("The location of the deployment manifest is missing or invalid.")
        End If
        '' 企業パスを登録したと同じ名称で、[信頼する発行元]に登録してある場所を見つけて消す。
        '' 全ての名称を消す。
        UserInclusionList.Remove(uriManifest)
    End Sub

    '' インストーラーから渡されたパラメーターで登録・解除する
    Public Overrides Sub Install(ByVal stateSaver As IDictionary)
        MyBase.Install(stateSaver)
        ' Context.Parameters returns strings, and swWEP is converted implicitly to Integer, so a
        ' non-numeric value throws before any registration happens.
        Office_Reg_setting(Context.Parameters("swWEP"), Context.Parameters("strInstPath"), Context.Parameters("strVsto"))
    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As IDictionary)
        ' The base class runs first. The trust entry is then removed using the parameters given to
        ' the uninstall custom action, which must match those given at install.
        MyBase.Uninstall(savedState)
        Office_Reg_Delete(Context.Parameters("strInstPath"), Context.Parameters("strVsto"))
    End Sub
End Class
