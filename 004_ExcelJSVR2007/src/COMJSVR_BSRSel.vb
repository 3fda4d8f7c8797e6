''' <summary>
''' Modal picker whose BSRListBox choice is returned through DialogResult. On load it opens at the
''' mouse cursor, moved left or up so it stays on the primary screen, then selects the item numbered
''' by regDataNew.nBSR_Sel. OK and a double-click on an item both close it with OK, and Cancel
''' closes it with Cancel.
''' </summary>
Public Class COMJSVR_BSRSel
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub COMJSVRBSRSel_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Try

            'フォームの表示位置計算用
            Dim nMax_X As Long
            Dim nMax_Y As Long
            Dim nPos_X As Long
            Dim nPos_Y As Long


            'フォームのサイズ取得
            nMax_X = Screen.PrimaryScreen.Bounds.Width
            nMax_Y = Screen.PrimaryScreen.Bounds.Height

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


            'レジストリ情報


            '初期選択位置表示
            BSRListBox.SelectedIndex = regDataNew.nBSR_Sel - 1

            '　例外が発生したときの処理
        Catch ex As Exception

        End Try

    End Sub

    Private Sub BSRListBox_DoubleClick(sender As System.Object, e As System.EventArgs) Handles BSRListBox.DoubleClick

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub
End Class
