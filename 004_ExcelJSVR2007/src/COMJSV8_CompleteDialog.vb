''' <summary>
''' Shows the stored completion-message setting as an inverted checkbox when the form loads. On OK,
''' it writes the inverse of the checkbox to COMJSV8_Lib.regDataNew.bDisplayCompleteMessage and
''' closes with DialogResult.OK.
''' </summary>
Public Class COMJSV8_CompleteDialog
    '-----------------------------------------------------
    'OK ボタン クリックのイベントハンドラ
    '-----------------------------------------------------
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        'チェックボックスの状態をコールバック変数に代入する
        If DontDisplayMessage.Checked Then
            COMJSV8_Lib.regDataNew.bDisplayCompleteMessage = False
        Else
            COMJSV8_Lib.regDataNew.bDisplayCompleteMessage = True
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    '-----------------------------------------------------
    'フォームのロードイベント
    '-----------------------------------------------------
    Private Sub COMJSVR_CompleteDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo ErrorCatch

        If COMJSV8_Lib.regDataNew.bDisplayCompleteMessage = True Then
            DontDisplayMessage.Checked = False
        Else
            DontDisplayMessage.Checked = True
        End If

' An error while loading only skips setting the checkbox, which keeps its designer default, and
' the form still opens.
ErrorCatch:
    End Sub
End Class
