''' <summary>
''' Edits the settings kept in COMJSV8_Lib.regDataNew: Load copies its five flags and five font
''' names into the form's checkboxes and text boxes, OK copies them back, and Cancel leaves
''' regDataNew untouched. Nothing in this form writes the registry itself.
''' </summary>
Public Class COMJSV8EnvDialog
    '-----------------------------------------------------
    'フォームのロードイベント: regDataNew の設定を表示する
    '-----------------------------------------------------
    Private Sub COMJSV8EnvDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If reading any setting fails, the form closes, with whatever fields were filled so far
        ' left showing.
        On Error GoTo ErrorCatch

        CreateBook.Checked = COMJSV8_Lib.regDataNew.bCreateBook
        CreateSheet.Checked = COMJSV8_Lib.regDataNew.bCreateSheet
        SelToClipboard.Checked = COMJSV8_Lib.regDataNew.bSelToClipboard
        DisplayAlert.Checked = COMJSV8_Lib.regDataNew.bDisplayAlert
        DisplayCompleteMessage.Checked = COMJSV8_Lib.regDataNew.bDisplayCompleteMessage
        SJISFont.Text = COMJSV8_Lib.regDataNew.szSJISFont
        EnglishFont.Text = COMJSV8_Lib.regDataNew.szEnglishFont
        GBFont.Text = COMJSV8_Lib.regDataNew.szGBFont
        BIG5Font.Text = COMJSV8_Lib.regDataNew.szBIG5Font
        KoreanFont.Text = COMJSV8_Lib.regDataNew.szKoreanFont

        Exit Sub
ErrorCatch:
        Me.Close()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        '-----------------------------------------------------
        'OK ボタン: 変更を regDataNew に残す（終了時に RegSave で保存）
        '-----------------------------------------------------
        On Error GoTo ErrorCatch

        COMJSV8_Lib.regDataNew.bCreateBook = CreateBook.Checked
        COMJSV8_Lib.regDataNew.bCreateSheet = CreateSheet.Checked
        COMJSV8_Lib.regDataNew.bSelToClipboard = SelToClipboard.Checked
        COMJSV8_Lib.regDataNew.bDisplayAlert = DisplayAlert.Checked
        COMJSV8_Lib.regDataNew.bDisplayCompleteMessage = DisplayCompleteMessage.Checked
        COMJSV8_Lib.regDataNew.szSJISFont = SJISFont.Text
        COMJSV8_Lib.regDataNew.szEnglishFont = EnglishFont.Text
        COMJSV8_Lib.regDataNew.szGBFont = GBFont.Text
        COMJSV8_Lib.regDataNew.szBIG5Font = BIG5Font.Text
        COMJSV8_Lib.regDataNew.szKoreanFont = KoreanFont.Text
        ' No Exit Sub comes before the label, so the normal path also falls into ErrorCatch and
        ' closes the form. If an error occurs midway, the fields already copied stay changed in
        ' regDataNew, and DialogResult is not set to OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

ErrorCatch:
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        'キャンセル: 変更を捨てる
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
