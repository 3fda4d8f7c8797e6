''' <summary>
''' Dialog whose Load handler clears the public flag bSelTransFlag and whose abort button sets it to
''' True, so outside code can read the flag to see if abort was pressed. Atoshimatu closes the form.
''' </summary>
Public Class COMJSV8_TransKeikaDlg
    Public bSelTransFlag As Boolean

    Private Sub COMJSVR_TransKeikaDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo COM_CATCH_LABEL

        bSelTransFlag = False

        Exit Sub

        '例外が発生したときの処理
COM_CATCH_LABEL:
    End Sub

    Private Sub AbortBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AbortBTN.Click
        On Error GoTo COM_CATCH_LABEL


        bSelTransFlag = True

        Exit Sub

        '例外が発生したときの処理
COM_CATCH_LABEL:
    End Sub

    Public Sub Atoshimatu()
        Me.Close()
    End Sub

End Class
