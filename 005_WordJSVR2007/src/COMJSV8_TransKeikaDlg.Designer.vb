<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class COMJSV8_TransKeikaDlg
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(COMJSV8_TransKeikaDlg))
        Me.Label1 = New System.Windows.Forms.Label
        Me.AbortBTN = New System.Windows.Forms.Button
        Me.KeikaProgressBar = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(28, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "現在、翻訳中．．．"
        '
        'AbortBTN
        '
        Me.AbortBTN.Location = New System.Drawing.Point(200, 19)
        Me.AbortBTN.Name = "AbortBTN"
        Me.AbortBTN.Size = New System.Drawing.Size(62, 24)
        Me.AbortBTN.TabIndex = 1
        Me.AbortBTN.Text = "中止"
        Me.AbortBTN.UseVisualStyleBackColor = True
        '
        'KeikaProgressBar
        '
        Me.KeikaProgressBar.Location = New System.Drawing.Point(30, 54)
        Me.KeikaProgressBar.Name = "KeikaProgressBar"
        Me.KeikaProgressBar.Size = New System.Drawing.Size(232, 12)
        Me.KeikaProgressBar.TabIndex = 2
        Me.KeikaProgressBar.Visible = False
        '
        'COMJSV8_TransKeikaDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 78)
        Me.Controls.Add(Me.KeikaProgressBar)
        Me.Controls.Add(Me.AbortBTN)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "COMJSV8_TransKeikaDlg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Word翻訳"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents AbortBTN As System.Windows.Forms.Button
    Friend WithEvents KeikaProgressBar As System.Windows.Forms.ProgressBar
End Class
