<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class COMJSV8EnvDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(COMJSV8EnvDialog))
        Me.CreateBook = New System.Windows.Forms.CheckBox
        Me.CreateSheet = New System.Windows.Forms.CheckBox
        Me.SelToClipboard = New System.Windows.Forms.CheckBox
        Me.DisplayAlert = New System.Windows.Forms.CheckBox
        Me.DisplayCompleteMessage = New System.Windows.Forms.CheckBox
        Me.LabelSJISFont = New System.Windows.Forms.Label
        Me.SJISFont = New System.Windows.Forms.TextBox
        Me.LabelEnglishFont = New System.Windows.Forms.Label
        Me.EnglishFont = New System.Windows.Forms.TextBox
        Me.LabelGBFont = New System.Windows.Forms.Label
        Me.GBFont = New System.Windows.Forms.TextBox
        Me.LabelBIG5Font = New System.Windows.Forms.Label
        Me.BIG5Font = New System.Windows.Forms.TextBox
        Me.LabelKoreanFont = New System.Windows.Forms.Label
        Me.KoreanFont = New System.Windows.Forms.TextBox
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'CreateBook
        '
        Me.CreateBook.AutoSize = True
        Me.CreateBook.Location = New System.Drawing.Point(20, 15)
        Me.CreateBook.Name = "CreateBook"
        Me.CreateBook.TabIndex = 0
        Me.CreateBook.Text = "翻訳結果を新しいブック・ファイルに出力する"
        Me.CreateBook.UseVisualStyleBackColor = True
        '
        'CreateSheet
        '
        Me.CreateSheet.AutoSize = True
        Me.CreateSheet.Location = New System.Drawing.Point(20, 39)
        Me.CreateSheet.Name = "CreateSheet"
        Me.CreateSheet.TabIndex = 1
        Me.CreateSheet.Text = "シート・スライド翻訳の結果を新しいシート・スライドに出力する"
        Me.CreateSheet.UseVisualStyleBackColor = True
        '
        'SelToClipboard
        '
        Me.SelToClipboard.AutoSize = True
        Me.SelToClipboard.Location = New System.Drawing.Point(20, 63)
        Me.SelToClipboard.Name = "SelToClipboard"
        Me.SelToClipboard.TabIndex = 2
        Me.SelToClipboard.Text = "範囲指定・選択翻訳の結果をクリップボードに出力する"
        Me.SelToClipboard.UseVisualStyleBackColor = True
        '
        'DisplayAlert
        '
        Me.DisplayAlert.AutoSize = True
        Me.DisplayAlert.Location = New System.Drawing.Point(20, 87)
        Me.DisplayAlert.Name = "DisplayAlert"
        Me.DisplayAlert.TabIndex = 3
        Me.DisplayAlert.Text = "原文を書き換える前に確認メッセージを表示する"
        Me.DisplayAlert.UseVisualStyleBackColor = True
        '
        'DisplayCompleteMessage
        '
        Me.DisplayCompleteMessage.AutoSize = True
        Me.DisplayCompleteMessage.Location = New System.Drawing.Point(20, 111)
        Me.DisplayCompleteMessage.Name = "DisplayCompleteMessage"
        Me.DisplayCompleteMessage.TabIndex = 4
        Me.DisplayCompleteMessage.Text = "翻訳終了メッセージを表示する"
        Me.DisplayCompleteMessage.UseVisualStyleBackColor = True
        '
        'LabelSJISFont
        '
        Me.LabelSJISFont.AutoSize = True
        Me.LabelSJISFont.Location = New System.Drawing.Point(20, 148)
        Me.LabelSJISFont.Name = "LabelSJISFont"
        Me.LabelSJISFont.TabIndex = 5
        Me.LabelSJISFont.Text = "日本語フォント"
        '
        'SJISFont
        '
        Me.SJISFont.Location = New System.Drawing.Point(180, 145)
        Me.SJISFont.Name = "SJISFont"
        Me.SJISFont.Size = New System.Drawing.Size(230, 19)
        Me.SJISFont.TabIndex = 6
        '
        'LabelEnglishFont
        '
        Me.LabelEnglishFont.AutoSize = True
        Me.LabelEnglishFont.Location = New System.Drawing.Point(20, 175)
        Me.LabelEnglishFont.Name = "LabelEnglishFont"
        Me.LabelEnglishFont.TabIndex = 7
        Me.LabelEnglishFont.Text = "英語フォント"
        '
        'EnglishFont
        '
        Me.EnglishFont.Location = New System.Drawing.Point(180, 172)
        Me.EnglishFont.Name = "EnglishFont"
        Me.EnglishFont.Size = New System.Drawing.Size(230, 19)
        Me.EnglishFont.TabIndex = 8
        '
        'LabelGBFont
        '
        Me.LabelGBFont.AutoSize = True
        Me.LabelGBFont.Location = New System.Drawing.Point(20, 202)
        Me.LabelGBFont.Name = "LabelGBFont"
        Me.LabelGBFont.TabIndex = 9
        Me.LabelGBFont.Text = "中国語(簡)フォント"
        '
        'GBFont
        '
        Me.GBFont.Location = New System.Drawing.Point(180, 199)
        Me.GBFont.Name = "GBFont"
        Me.GBFont.Size = New System.Drawing.Size(230, 19)
        Me.GBFont.TabIndex = 10
        '
        'LabelBIG5Font
        '
        Me.LabelBIG5Font.AutoSize = True
        Me.LabelBIG5Font.Location = New System.Drawing.Point(20, 229)
        Me.LabelBIG5Font.Name = "LabelBIG5Font"
        Me.LabelBIG5Font.TabIndex = 11
        Me.LabelBIG5Font.Text = "中国語(繁)フォント"
        '
        'BIG5Font
        '
        Me.BIG5Font.Location = New System.Drawing.Point(180, 226)
        Me.BIG5Font.Name = "BIG5Font"
        Me.BIG5Font.Size = New System.Drawing.Size(230, 19)
        Me.BIG5Font.TabIndex = 12
        '
        'LabelKoreanFont
        '
        Me.LabelKoreanFont.AutoSize = True
        Me.LabelKoreanFont.Location = New System.Drawing.Point(20, 256)
        Me.LabelKoreanFont.Name = "LabelKoreanFont"
        Me.LabelKoreanFont.TabIndex = 13
        Me.LabelKoreanFont.Text = "韓国語フォント"
        '
        'KoreanFont
        '
        Me.KoreanFont.Location = New System.Drawing.Point(180, 253)
        Me.KoreanFont.Name = "KoreanFont"
        Me.KoreanFont.Size = New System.Drawing.Size(230, 19)
        Me.KoreanFont.TabIndex = 14
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(240, 285)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(80, 23)
        Me.OK_Button.TabIndex = 15
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Location = New System.Drawing.Point(330, 285)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(80, 23)
        Me.Cancel_Button.TabIndex = 16
        Me.Cancel_Button.Text = "キャンセル"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'COMJSV8EnvDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(430, 320)
        Me.Controls.Add(Me.CreateBook)
        Me.Controls.Add(Me.CreateSheet)
        Me.Controls.Add(Me.SelToClipboard)
        Me.Controls.Add(Me.DisplayAlert)
        Me.Controls.Add(Me.DisplayCompleteMessage)
        Me.Controls.Add(Me.LabelSJISFont)
        Me.Controls.Add(Me.SJISFont)
        Me.Controls.Add(Me.LabelEnglishFont)
        Me.Controls.Add(Me.EnglishFont)
        Me.Controls.Add(Me.LabelGBFont)
        Me.Controls.Add(Me.GBFont)
        Me.Controls.Add(Me.LabelBIG5Font)
        Me.Controls.Add(Me.BIG5Font)
        Me.Controls.Add(Me.LabelKoreanFont)
        Me.Controls.Add(Me.KoreanFont)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "COMJSV8EnvDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "環境設定"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CreateBook As System.Windows.Forms.CheckBox
    Friend WithEvents CreateSheet As System.Windows.Forms.CheckBox
    Friend WithEvents SelToClipboard As System.Windows.Forms.CheckBox
    Friend WithEvents DisplayAlert As System.Windows.Forms.CheckBox
    Friend WithEvents DisplayCompleteMessage As System.Windows.Forms.CheckBox
    Friend WithEvents LabelSJISFont As System.Windows.Forms.Label
    Friend WithEvents SJISFont As System.Windows.Forms.TextBox
    Friend WithEvents LabelEnglishFont As System.Windows.Forms.Label
    Friend WithEvents EnglishFont As System.Windows.Forms.TextBox
    Friend WithEvents LabelGBFont As System.Windows.Forms.Label
    Friend WithEvents GBFont As System.Windows.Forms.TextBox
    Friend WithEvents LabelBIG5Font As System.Windows.Forms.Label
    Friend WithEvents BIG5Font As System.Windows.Forms.TextBox
    Friend WithEvents LabelKoreanFont As System.Windows.Forms.Label
    Friend WithEvents KoreanFont As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
