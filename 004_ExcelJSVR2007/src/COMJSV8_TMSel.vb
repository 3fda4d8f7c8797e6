''' <summary>
''' Modal picker that lists the language entries from the shared L_Select_Str array and reports OK
''' or Cancel through DialogResult, leaving the chosen entry selected in TMListBox. On load it opens
''' at the mouse cursor, moved left or up so it stays on the primary screen. It then fills the list
''' and preselects the entry numbered by nCJ_JCSel. Double-clicking an item closes it with OK, like
''' the OK button.
''' </summary>
Public Class COMJSV8_TMSel

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub COMJSVR_TMSel_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Any error below jumps to the empty handler, so the form still opens, perhaps with no
        ' selection.
        On Error GoTo JscFormLoadError

        '変数定義
        ' フォームの表示位置計算用
        Dim nMax_X As Long
        Dim nMax_Y As Long
        Dim nPos_X As Long
        Dim nPos_Y As Long

        ' レジストリ情報(各種)
        Dim i As Integer

        'フォームのサイズ取得
        nMax_X = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        nMax_Y = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height

        'マウスの座標取得
        nPos_Y = System.Windows.Forms.Cursor.Position.Y
        nPos_X = System.Windows.Forms.Cursor.Position.X

        'フォームの表示位置取得
        If nPos_X + Me.Width > nMax_X Then
            Me.Left = nMax_X - Me.Width
        Else
            Me.Left = nPos_X
        End If
        If nPos_Y + Me.Height > nMax_Y Then
            Me.Top = nMax_Y - Me.Height
        Else
            Me.Top = nPos_Y
        End If

        ' 2) レジストリ情報

        ' 1> 言語情報

        ' リストボックスの要素を初期化します。
        TMListBox.Items.Clear()

        '選択しているカスタムメニューの言語のみを表示
        For i = 1 To L_Select_Num
            TMListBox.Items.Add(L_Select_Str(i))
        Next

        ' 選択属性
        TMListBox.SelectedIndex = nCJ_JCSel - 1


        Exit Sub

        '　例外が発生したときの処理
JscFormLoadError:

    End Sub

    Private Sub TMListBox_DoubleClick(sender As System.Object, e As System.EventArgs) Handles TMListBox.DoubleClick
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
