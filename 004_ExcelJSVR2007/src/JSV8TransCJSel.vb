' Translates the text of selected Excel cells one cell at a time through the JSWord clipboard
' calls. Results are either written back into the selected cells or left on the clipboard by way
' of a temporary hidden worksheet. Handler is the entry point: it makes the MutexTrans "Set" call,
' initialises the engine, sets gstrTransMode before CanTranslate reads it, and chooses a path from
' regDataNew.bSelToClipboard. In clipboard mode, TransJESelWithHiddenSheet copies the selection to
' a new sheet at the same address, JESelTrans translates it there, and the range is then cut.
' Otherwise JESelTransOnly translates the live selection in place.
Imports Microsoft.Office.Interop

Module JSV8TransCJSel

    Sub Handler()
        Dim JSV_CompForm As New COMJSV8_CompleteDialog
        Dim JSV_TransCFmr As New COMJSV8_AssertDialog
        Dim lngRet As Long, lngCode As Long, strMsg As String

        ' On Error Resume Next covers the whole routine, so a failing call is skipped and
        ' execution still reaches the JSWordClose and MutexTrans "Get" calls at the exit label.
        On Error Resume Next

        '//２重起動チェック
        lngRet = JSWordKjdllState(w_hWnd, _
                                L_Select(regDataNew.nCJJC_Sel), _
                                "Set", _
                                "MutexTrans", 1000)

        ' Only this result is tested. A nonzero value pairs the earlier "Set" with a "Get" and
        ' leaves before JSWordClose is called.
        lngRet = JSWordAppInitial(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 2, 2)

        If lngRet <> 0 Then
            lngRet = JSWordKjdllState(w_hWnd, _
                                    L_Select(regDataNew.nCJJC_Sel), _
                                    "Get", _
                                    "MutexTrans", 0)

            Exit Sub
        End If

        ' gstrTransMode must be set before CanTranslate runs, because its protected-sheet test
        ' lets a protected sheet through only when this is "Sel" and clipboard mode is on.
        gstrTransMode = "Sel"
        ' gbCanceled is preset to True, so the alert path below jumps to the exit label unless the
        ' assert dialog sets it to False. With alerts off, the flag is not read.
        gbCanceled = True

        If regDataNew.bSelToClipboard = True Then
            ' The completion dialog appears only when this returns 0. A -1 from a cancel, a failed
            ' cell or a rejected selection shows nothing further here.
            If TransJESelWithHiddenSheet() = 0 Then
                If regDataNew.bDisplayCompleteMessage = True Then
                    JSV_CompForm.ShowDialog()
                End If
            End If
        Else
            If regDataNew.bDisplayAlert = True Then
                JSV_TransCFmr.ShowDialog()
                If gbCanceled Then
                    GoTo JSV8TransCJSel_EXIT
                End If
            End If

            ' JESelTransOnly shows its own failure message, so its return value is not needed
            ' here.
            If CanTranslate() Then
                JESelTransOnly()
            End If
        End If

JSV8TransCJSel_EXIT:

        ' Reached from both paths, including a cancel in the assert dialog.
        JSWordClose(L_Select(regDataNew.nCJJC_Sel))

        lngRet = JSWordKjdllState(w_hWnd, _
                                L_Select(regDataNew.nCJJC_Sel), _
                               "Get", _
                               "MutexTrans", 0)

    End Sub

    'Checklick="TRUE" の時は ClipTrans非表示で範囲選択呼び出し
    Public Function TransJESelWithHiddenSheet() As Long
        Dim sheet As Excel.Worksheet
        Dim strSheetName As String
        Dim strWhere As String
        Dim lngRet As Long


        On Error GoTo JESelectHidden_Error

        ' Drawing and alerts are switched off so the sheet handling below is not shown and the
        ' sheet deletion asks for no confirmation. Every exit from this function turns both back
        ' on.
        oExcel.Application.ScreenUpdating = False
        oExcel.Application.DisplayAlerts = False

        '選択範囲のコピペシート非表示

        ' 削除
        '//2007 Date:2010/2/27 ------------------------------------------------------
        On Error Resume Next
        ' Errors are ignored here because the temporary sheet exists only if an earlier run left
        ' it behind, very hidden, after cutting its range.
        oExcel.Worksheets("QuatevelSoftwareTemporarySheet").Visible = Excel.XlSheetVisibility.xlSheetHidden
        oExcel.Worksheets("QuatevelSoftwareTemporarySheet").Delete()
        On Error GoTo JESelectHidden_Error
        '//--------------------------------------------------------------------------
        oExcel.Application.DisplayAlerts = True

        '翻訳処理を開始する
        If CanTranslate() Then
            ' A selection over 10000 cells goes to the size message; for example, 100 rows by 101
            ' columns is 10100 cells and is refused. When CanTranslate is False, control falls
            ' through the End If into the first error block, which shows the failure message and
            ' returns -1.
            If oExcel.ActiveWindow.RangeSelection.Count > 10000 Then
                GoTo JESelectHidden_Error2
            Else
                lngRet = JSWordKjdllState(w_hWnd, _
                                    L_Select(regDataNew.nCJJC_Sel), _
                                   "Set", "ClipTransInvoke", 1)
                ' The selection is copied before the new sheet is added, since adding a sheet
                ' changes the active sheet.
                oExcel.Selection.Copy()

                'シート名称・アドレスの控え。
                strSheetName = oExcel.ActiveSheet.Name
                strWhere = oExcel.ActiveWindow.RangeSelection.Address()

                '新しいシートを追加し、名前を変更する。
                sheet = oExcel.Worksheets.Add()
                ' This fixed name is what the deletion at the start of the next run looks for.
                sheet.Name = "QuatevelSoftwareTemporarySheet"
                sheet.Visible = True

                'pasteします
                sheet.Paste(sheet.Range(strWhere))

                ' JESelTrans reads ActiveSheet, so the temporary sheet must be active when it is
                ' called. Its cells are overwritten in place with the translations.
                sheet.Activate()
                lngRet = JESelTrans(strWhere)

                ' The translated range is selected and cut, which leaves it on the clipboard. The
                ' original sheet's cells are not changed by this path.
                sheet.Activate()
                sheet.Range(strWhere).Select()
                sheet.Range(strWhere).Cut()

                oExcel.Worksheets(strSheetName).Activate()

                ' Very hidden keeps the sheet out of the Unhide list. It stays in the workbook
                ' until the next run deletes it.
                sheet.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden

                oExcel.Application.ScreenUpdating = True

                ' Passes on JESelTrans's 0 or -1 unchanged.
                TransJESelWithHiddenSheet = lngRet
                Exit Function
            End If
        End If

JESelectHidden_Error:
        ' Reached both from raised errors and from a failed CanTranslate. Screen and alert
        ' settings are restored before the message is shown.
        If oExcel.Application.DisplayAlerts = False Then
            oExcel.Application.DisplayAlerts = True
        End If
        If oExcel.Application.ScreenUpdating = False Then
            oExcel.Application.ScreenUpdating = True
        End If
        MsgBox("選択された範囲の翻訳に失敗しました。セル単位で範囲選択してください。", MsgBoxStyle.OkOnly, "アドイン翻訳")
        TransJESelWithHiddenSheet = -1
        Exit Function

JESelectHidden_Error2:
        If oExcel.Application.DisplayAlerts = False Then
            oExcel.Application.DisplayAlerts = True
        End If
        If oExcel.Application.ScreenUpdating = False Then
            oExcel.Application.ScreenUpdating = True
        End If
        MsgBox("選択された範囲が大きすぎます。（最大10000セル）", MsgBoxStyle.OkOnly, "アドイン翻訳")
        TransJESelWithHiddenSheet = -1

    End Function

    ''' <summary>
    ''' Returns False when there is no workbook, the selection cannot be read, the active sheet is
    ''' hidden, or the sheet is protected outside clipboard selection mode. Only the no-workbook and
    ''' protected cases show a message here.
    ''' </summary>
    Public Function CanTranslate() As Boolean
        '翻訳するブック・シート・セルの存在チェック
        Dim selection As Excel.Range
        Dim sheet As Excel.Worksheet

        If oExcel.Workbooks.Count = 0 Then
            MsgBox("翻訳するシートがありません。", MsgBoxStyle.Critical, "アドイン翻訳")
            CanTranslate = False
            Exit Function
        End If
        Try
            ' An exception while reading Selection is turned into False without a message.
            selection = oExcel.Selection
        Catch ex As Exception
            CanTranslate = False
            Exit Function
        End Try
        sheet = oExcel.ActiveSheet
        If sheet.Visible = Excel.XlSheetVisibility.xlSheetHidden Or sheet.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden Then
            CanTranslate = False
            Exit Function
        ElseIf oExcel.ActiveSheet.ProtectContents = True And (regDataNew.bSelToClipboard = True And StrComp(gstrTransMode, "Sel") = 0) = False Then
            MsgBox("シートが保護されているため翻訳できません。", MsgBoxStyle.Critical, "アドイン翻訳")
            CanTranslate = False
            Exit Function
        End If

        selection = oExcel.Selection

        CanTranslate = True
    End Function

    ''' <summary>
    ''' Translates every non-empty, non-numeric cell at the given address on the active sheet in
    ''' place. Returns 0, or -1 after a cancel or any failed cell.
    ''' </summary>
    Function JESelTrans(ByVal wStrHanni As String) As Long
        Dim startRange As Excel.Range
        Dim sh As Excel.Worksheet
        Dim lngRet As Long, lngRetCode As Long
        Dim strTextBuf As String, StrError As String
        Dim i As Integer
        Dim TKDlg As New COMJSV8_TransKeikaDlg
        Dim JSV_CompForm As New COMJSV8_CompleteDialog
        Dim flgTransOK As Boolean

        sh = oExcel.ActiveSheet
        sh.UsedRange.Select()

        flgTransOK = True

        TKDlg.Show()

        Dim selrange As Excel.Range

        My.Computer.Clipboard.Clear()
        Try

            For Each selrange In sh.Range(wStrHanni)

                Try
                    ' Show scrolls the cell into view, and DoEvents lets the progress dialog
                    ' process input. When bSelTransFlag is True, the loop ends and the result is
                    ' -1.
                    selrange.Show()

                    Application.DoEvents()

                    If TKDlg.bSelTransFlag = True Then
                        flgTransOK = False
                        Exit For
                    End If

                    ' Text is the displayed text, so cells that look empty are skipped. Cells
                    ' whose Value is numeric are skipped too: a cell holding 12 is left as is,
                    ' while "abc" is sent.
                    If selrange.Text <> "" And IsNumeric(selrange.Value) = False Then
                        '２バイト以上ならば

                        lngRet = JSWordKjdllState(w_hWnd, _
                                                L_Select(regDataNew.nCJJC_Sel), _
                                               "Set", "ClipTransInvoke", 1)

                        selrange.Copy()

                        lngRetCode = JSWordClipTransClip(w_hWnd, _
                                                         L_Select(regDataNew.nCJJC_Sel), _
                                                         1, _
                                                         2)

                        ' A positive result is treated as success and the clipboard text is read
                        ' back. Zero or less marks a failure and stops the loop.
                        If lngRetCode > 0 Then
                            Try

                                '20100722
                                selrange.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)

                                strTextBuf = My.Computer.Clipboard.GetText()

                                ' Each CR (code 13) becomes a space while LF is kept. For example,
                                ' "ab"+CR+LF+"cd" is written as "ab "+LF+"cd".
                                For i = 1 To Len(strTextBuf)
                                    If Asc(Mid(strTextBuf, i, 1)) = 13 Then
                                        Mid(strTextBuf, i, 1) = " "
                                    End If
                                Next

                                selrange.Value = strTextBuf
                                My.Computer.Clipboard.Clear()
                            Catch ex As Exception
                                '翻訳に失敗したセルがあるかもしれない
                                flgTransOK = False
                            End Try
                        Else
                            '翻訳に失敗したセルがあるかもしれない
                            flgTransOK = False
                            Exit For
                        End If

                    End If
                Catch ex As Exception
                    ' An error in one cell makes the result -1, but the loop moves on to the next
                    ' cell. JESelTransOnly stops instead.
                    flgTransOK = False
                End Try
            Next

        Catch ex As Exception
            ' Only an error outside the per-cell handler reaches here, such as one from
            ' sh.Range(wStrHanni) itself. The message is shown, and the return value is still
            ' decided by flgTransOK.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Excel アドイン")

        End Try

        ' Atoshimatu is called on every way out of the loop, including cancel and caught errors.
        TKDlg.Atoshimatu()

        If flgTransOK Then
            JESelTrans = 0
        Else
            JESelTrans = -1
        End If

    End Function
    '//****************************************************************************
    '// ファンクション  JESelTransOnly
    '// 機能     範囲選択をして処理します
    '// 機能説明 
    '//   範囲選択
    '//
    '//
    '//
    '// 返値     戻 値 |  説 明
    '//      0       正常終了
    '//      <>      異常終了（0以外の適当な整数）
    '// 機能詳細
    '//
    '//　とりあえずセルの数だけループ
    '//  ただし、処理中にパスワードダイアログが出て
    '//  ファイルが更新中であってもマニュアル優先でループを止めます。
    '//
    '//****************************************************************************
    ' 20/04/13 内部変数の宣言を変更
    ' 20/04/13 エラー処理追加
    Function JESelTransOnly() As Integer
        ' Works directly on the current selection and writes each translated value into the
        ' selected cell itself. Unlike JESelTrans, it shows its own failure message.
        Dim sheet As Excel.Worksheet
        Dim lngRet As Long, lngRetCode As Long
        Dim strTextBuf As String, StrError As String
        Dim objRange As Excel.Range
        Dim lngHanniPos As Long
        Dim i As Integer
        Dim TKDlg As New COMJSV8_TransKeikaDlg
        Dim JSV_CompForm As New COMJSV8_CompleteDialog
        Dim flgTransFailed As Boolean

        flgTransFailed = False
        sheet = oExcel.ActiveSheet

        Dim selection As Excel.Range
        selection = oExcel.Selection
        ' The 10000-cell limit is checked on the live selection before any cell is touched; a
        ' selection of 10001 cells returns -1 at once.
        If selection.Cells.Count > 10000 Then
            MsgBox("選択された範囲が大きすぎます。（最大10000セル）", MsgBoxStyle.OkOnly, "アドイン翻訳")
            JESelTransOnly = -1
            Exit Function
        End If

        Dim flgCanceled As Boolean = False

        TKDlg.Show()

        'クリップボードクリア
        strTextBuf = JSWordClipErase()

        Dim selrange As Excel.Range

        Try
            For Each selrange In selection
                Try

                    selrange.Show()

                    Application.DoEvents()

                    '取消しボタンチェック 
                    If TKDlg.bSelTransFlag = True Then
                        ' Cancel leaves flgTransFailed False, so the function returns 0 with no
                        ' failure message.
                        GoTo JESelectTransChu_EXIT
                    End If

                    ' Same skip rule as JESelTrans: cells with empty displayed text or a numeric
                    ' Value are left alone.
                    If selrange.Text <> "" And IsNumeric(selrange.Value) = False Then
                        '２バイト以上ならば
                        lngRet = JSWordKjdllState(w_hWnd, _
                                                L_Select(regDataNew.nCJJC_Sel), _
                                               "Set", "ClipTransInvoke", 1)
                        selrange.Copy()
                        lngRetCode = JSWordClipTransClip(w_hWnd, _
                                                         L_Select(regDataNew.nCJJC_Sel), _
                                                         1, _
                                                         2)

                        If lngRetCode > 0 Then
                            Try
                                strTextBuf = My.Computer.Clipboard.GetText
                                ' Same CR-to-space rule as JESelTrans. Here the font changes only
                                ' when clipboard mode is on, and it is set together with the
                                ' value.
                                For i = 1 To Len(strTextBuf)
                                    If Asc(Mid(strTextBuf, i, 1)) = 13 Then
                                        Mid(strTextBuf, i, 1) = " "
                                    End If
                                Next
                                '20100722
                                If regDataNew.bSelToClipboard = True Then
                                    selrange.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    selrange.Value = strTextBuf
                                Else
                                    selrange.Value = strTextBuf
                                End If
                                My.Computer.Clipboard.Clear()
                            Catch ex As Exception
                                '翻訳に失敗したセルがあるかもしれない
                                flgTransFailed = True
                            End Try
                        Else
                            '翻訳に失敗したセルがあるかもしれない
                            flgTransFailed = True
                            Exit For
                        End If
                    End If
                Catch ex As Exception
                    ' Unlike JESelTrans, a per-cell error here ends the loop, so the remaining
                    ' cells keep their text.
                    flgTransFailed = True
                    Exit For
                End Try
            Next

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Excel アドイン")
        End Try

JESelectTransChu_EXIT:

        TKDlg.Atoshimatu()

        ' A cancel reaches here with flgTransFailed as it was, so a failure in a cell before the
        ' cancel still shows the message and returns -1.
        If Not flgTransFailed Then
            JESelTransOnly = 0
        Else
            MsgBox("選択された範囲の翻訳に失敗しました。セル単位で範囲選択してください。", MsgBoxStyle.OkOnly, "アドイン翻訳")
            JESelTransOnly = -1
        End If

    End Function

End Module
