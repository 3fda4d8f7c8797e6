''' <summary>
''' Dialog form that records a cancel request: loading clears the public flag bSelTransFlag, the
''' abort button sets it True, and Atoshimatu closes the form.
''' </summary>
Public Class COMJSV8_TransKeikaDlg
    '中止フラグの取得
    Public bSelTransFlag As Boolean

    Private Sub COMJSVR_TransKeikaDlg_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        On Error GoTo JscFormLoadError

        bSelTransFlag = False

        Exit Sub

        '　例外が発生したときの処理
JscFormLoadError:

    End Sub

    Private Sub AbortBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AbortBTN.Click

        On Error GoTo JscFormAbortBTN_ClickError

        ' Only sets the flag; the form stays open until Atoshimatu is called.
        bSelTransFlag = True

        Exit Sub

        '　例外が発生したときの処理
JscFormAbortBTN_ClickError:

    End Sub


    ' 強制的に自分自身を閉じます。
    Public Sub Atoshimatu()
        Me.Close()
    End Sub
End Class
