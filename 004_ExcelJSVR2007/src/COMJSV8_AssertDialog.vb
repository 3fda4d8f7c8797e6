''' <summary>
''' Shows the stored alert setting as an inverted checkbox when the form loads. Only OK writes the
''' checkbox back to COMJSV8_Lib.regDataNew. OK and Cancel both record their choice in
''' COMJSV8_Lib.gbCanceled and then close the form.
''' </summary>
Public Class COMJSV8_AssertDialog
    '-----------------------------------------------------
    'フォームのロードイベント
    '-----------------------------------------------------
    Private Sub COMJSVR_AssertDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo ErrorCatch

        ' The checkbox means "don't show", so it is set to the inverse of bDisplayAlert; any error
        ' here closes the form.
        If COMJSV8_Lib.regDataNew.bDisplayAlert = True Then
            DisplayAlert.Checked = False
        Else
            DisplayAlert.Checked = True
        End If

        Exit Sub
ErrorCatch:
        Me.Close()
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        '-----------------------------------------------------
        'OK ボタン クリックのイベントハンドラ
        '-----------------------------------------------------

        On Error GoTo ErrorCatch

        COMJSV8_Lib.gbCanceled = False

        'チェックボックスの状態をコールバック変数に代入する
        If DisplayAlert.Checked Then
            COMJSV8_Lib.regDataNew.bDisplayAlert = False
        Else
            COMJSV8_Lib.regDataNew.bDisplayAlert = True
        End If

' The normal path also falls through this label, so the form closes whether or not the assignment
' failed.
ErrorCatch:
        'フォームを閉じる
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        'キャンセルボタンが押された事をプロパティをセットしておく

        On Error GoTo ErrorCatch

        ' Cancel leaves regDataNew unchanged.
        COMJSV8_Lib.gbCanceled = True

ErrorCatch:
        'フォームを閉じる
        Me.Close()
    End Sub
End Class
