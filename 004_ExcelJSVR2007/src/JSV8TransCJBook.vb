' Translates every sheet of the active Excel workbook through an external translation engine, cell
' by cell via the clipboard. Handler checks the book, opens the engine, optionally copies the book
' into a new workbook, counts used cells for progress, then for each sheet calls JESelTransBook
' and the shape, text-effect and header/footer translators. JESelTransBook shares the module
' counters iProgressPast and iProgressEnd with Handler, which zeroes them before each run. bBatch
' is set before Handler is called and chooses between an interactive progress dialog and posted
' window messages with a registry-based stop request.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Module JSV8TransCJBook

    ''' <summary>
    ''' WM_USER + 30 is the custom message posted to w_hWnd; its wParam says whether lParam is the
    ''' progress maximum (1) or the current position (2).
    ''' </summary>
    Private Const WM_USER As ULong = &H400 'ユーザー定義メッセージの開始番号
    Private Const WM_OFFICE_MESS As ULong = WM_USER + 30
    Private Const OFF_MESS_PROGRESS_MAX As Long = 1  'プログレスバー最大値設定
    Private Const OFF_MESS_PROGRESS_POS As Long = 2  'プログレスバー現在値設定

    Private Declare Auto Function PostMessage Lib "user32" Alias "PostMessageA" _
        (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal LParam As IntPtr) As Long

    ''' <summary>
    ''' Cells already handled on earlier sheets; this is added to the in-sheet index when the batch
    ''' progress position is posted.
    ''' </summary>
    Private iProgressPast As Long
    ''' <summary>
    ''' Total used cells over the translatable sheets, sent once as the batch progress maximum.
    ''' </summary>
    Private iProgressEnd As Long
    Public bBatch As Boolean

    Public Sub Handler()
        Dim i As Long
        Dim objWorksheetKai As Excel.Worksheet
        Dim objWorksheetActive As Excel.Worksheet
        Dim TKDlg As COMJSV8_TransKeikaDlg
        Dim l As Long
        Dim bFlag As Boolean
        Dim objRangeKai As Excel.Range
        Dim objWorksheetFirst As Excel.Worksheet
        Dim astrfilenameS(260) As String
        Dim astrfilenameD(260) As String
        Dim aiVisible(260) As Long
        Dim objDialog As COMJSV8_AssertDialog
        Dim strSheetname As String
        Dim oBook As Excel.Workbook

        Dim srcBook As Excel.Workbook

        Dim lngRet As Long

        TKDlg = New COMJSV8_TransKeikaDlg

        objDialog = New COMJSV8_AssertDialog

        gstrTransMode = "Book"

        If oExcel.Workbooks.Count = 0 Then
            MsgBox("翻訳するブックがありません。", MsgBoxStyle.Critical, "アドイン翻訳")
            Exit Sub
        End If

        ' Probes the active workbook by adding a hidden sheet and deleting it again with alerts
        ' off; if this throws, alerts are restored and the run stops before the engine is touched.
        Try
            oExcel.Application.DisplayAlerts = False
            objWorksheetActive = oExcel.ActiveSheet
            objWorksheetKai = oExcel.Worksheets.Add()
            objWorksheetKai.Visible = Excel.XlSheetVisibility.xlSheetHidden
            objWorksheetActive.Activate()
            objWorksheetKai.Delete()
            oExcel.Application.DisplayAlerts = True
        Catch ex As Exception
            If Not oExcel.Application.DisplayAlerts Then
                oExcel.Application.DisplayAlerts = True
            End If
            MsgBox("ブック翻訳に失敗しました。", MsgBoxStyle.OkOnly, "アドイン翻訳")
            Exit Sub
        End Try

        ' Left True so that, unless the confirmation dialog clears it, the check after ShowDialog
        ' treats the run as cancelled.
        gbCanceled = True

        ' The MutexTrans state is set here and read back with Get both on the
        ' initialisation-failure exit and on the final exit.
        l = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)

        l = JSWordAppInitial(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 2, 2)
        If l Then
            l = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
            Exit Sub
        End If

        If bBatch Then
            oBook = oExcel.ActiveWorkbook
        Else
            If regDataNew.bCreateBook Then
                Try
                    srcBook = oExcel.ActiveWorkbook
                    bFlag = True
                    oExcel.Application.ScreenUpdating = False
                    ' Every sheet is made visible before copying, with its old state kept in
                    ' aiVisible by sheet index; that state is then reapplied to both the copy and
                    ' the source book.
                    For i = 1 To oExcel.Worksheets.Count
                        objWorksheetFirst = oExcel.Worksheets(i)
                        aiVisible(i) = objWorksheetFirst.Visible
                        objWorksheetFirst.Visible = True
                    Next
                    l = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                    ' Worksheets.Copy with no destination creates a new workbook holding the
                    ' copies and makes it active, so the translation works on the copy.
                    oExcel.ActiveWorkbook.Worksheets.Copy()
                    oBook = oExcel.ActiveWorkbook
                    oBook.Activate()
                    oBook = oExcel.ActiveWorkbook
                    For i = 1 To oExcel.Worksheets.Count
                        objWorksheetFirst = oExcel.Worksheets(i)
                        objWorksheetFirst.Visible = aiVisible(i)
                    Next

                    For i = 1 To oExcel.Worksheets.Count
                        objWorksheetFirst = srcBook.Worksheets(i)
                        objWorksheetFirst.Visible = aiVisible(i)
                    Next
                    oExcel.Application.ScreenUpdating = True
                Catch ex As Exception
                    If Not oExcel.Application.ScreenUpdating Then
                        oExcel.Application.ScreenUpdating = True
                    End If
                    MsgBox("ブック翻訳に失敗しました。", MsgBoxStyle.OkOnly, "アドイン翻訳")
                    l = -1
                    GoTo JSV8TransCJBook_EXIT
                End Try

            Else
                If regDataNew.bDisplayAlert Then
                    objDialog.ShowDialog()
                    If gbCanceled Then
                        l = -1
                        GoTo JSV8TransCJBook_EXIT
                    End If
                    oBook = oExcel.ActiveWorkbook
                Else
                    oBook = oExcel.ActiveWorkbook
                End If
            End If

        End If

'通し番号カウント
        iProgressPast = 0
        iProgressEnd = 0
        ' This first pass sums the UsedRange cell counts of the sheets that CanTranslate accepts;
        ' for example, used ranges A1:B3 and A1:C2 give 6 + 6 = 12. A sheet that throws is
        ' skipped.
        For i = 1 To oExcel.ActiveWorkbook.Sheets.Count
            Try
                objWorksheetFirst = oExcel.ActiveWorkbook.Sheets(i)
                objWorksheetFirst.Activate()
                objWorksheetFirst.Cells.Select()
                If CanTranslate() Then
                    objRangeKai = objWorksheetFirst.UsedRange
                    iProgressEnd = iProgressEnd + objRangeKai.Count
                End If
            Catch exc As Exception

            End Try
        Next i

        If Not bBatch Then
            TKDlg.Show()
        Else
            lngRet = PostMessage(w_hWnd, WM_OFFICE_MESS, OFF_MESS_PROGRESS_MAX, iProgressEnd)
        End If

        strSheetname = ""
        For i = 1 To oExcel.ActiveWorkbook.Sheets.Count
            Try

                objWorksheetKai = oExcel.ActiveWorkbook.Sheets(i)

                objWorksheetKai.Activate()

                ' The first sheet reached is remembered so that it can be reactivated after the
                ' loop.
                If strSheetname = "" Then
                    strSheetname = objWorksheetKai.Name
                End If
                objWorksheetKai.Cells.Select()

                If CanTranslate() Then
                    l = JESelTransBook(TKDlg)
                    oExcel.ActiveSheet.Range("A1").Select()

                    ' -1 means the dialog was cancelled, a stop was asked or a cell failed; l keeps
                    ' -1, so no completion message is shown.
                    If l = -1 Then
                        Exit For
                    End If

                Else
                    oExcel.ActiveSheet.Range("A1").Select()
                End If
                ' Shapes, text effects and headers/footers are handled for every sheet, including
                ' sheets CanTranslate rejects; a False from any of them ends the sheet loop.
                bFlag = TransAutoShape(objWorksheetKai)

                If Not bFlag Then
                    Exit For
                End If
                bFlag = TransTextEffect(objWorksheetKai)

                If Not bFlag Then
                    Exit For
                End If
                bFlag = TransHeaderFooter(objWorksheetKai)
                If Not bFlag Then
                    Exit For
                End If

            Catch exc As Exception
            End Try
        Next i

        If strSheetname <> "" Then
            oExcel.Worksheets.Item(strSheetname).Activate()
        End If

' Reached by falling through or by the GoTo on copy failure or cancel; the engine is closed on
' every path that gets here.
JSV8TransCJBook_EXIT:
        JSWordClose(L_Select(regDataNew.nCJJC_Sel))

        If Not bBatch Then
            TKDlg.Atoshimatu()
        End If

'完了ダイアログ
        If Not bBatch Then
            If l <> -1 Then
                oExcel.Application.WindowState = Excel.XlWindowState.xlNormal
                MsgBox("ブック翻訳が終了しました。", MsgBoxStyle.Information, "アドイン翻訳")
            End If
        End If

        l = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Returns -1 on dialog cancel, a STOP request, a failed translation or an error, without
    ''' advancing iProgressPast; 0 once every cell is done.
    ''' </summary>
    Public Function JESelTransBook(ByVal TKDlg As COMJSV8_TransKeikaDlg) As Long
        On Error GoTo L0

        Dim lngRet As Long
        Dim objWorksheetFirst As Excel.Worksheet 'ワークシートオブジェクト 処理実行ワークシート
        Dim objRangeKai As Excel.Range 'レンジオブジェクト(4224文字以下)：文書階層セル(左端)
        Dim str As String 'String変数
        Dim strGoSetting As String
        Dim iCount As Long 'Long変数 文書のNo
        Dim bFlag As Boolean
        Dim objRange As Excel.Range

        Dim k As Integer
        Dim str0 As String

        objWorksheetFirst = oExcel.ActiveSheet
        objRange = objWorksheetFirst.UsedRange

        strGoSetting = ""
        bFlag = True

        iCount = 0
        For Each objRangeKai In objRange

            iCount = iCount + 1
            ' Interactively, each cell is scrolled into view and DoEvents lets the progress dialog
            ' process clicks, so a set bSelTransFlag aborts the sheet.
            If Not bBatch Then
                objRangeKai.Show()
                System.Windows.Forms.Application.DoEvents()
                If TKDlg.bSelTransFlag Then
                    Return -1
                End If
            Else
                ' In batch mode the FileTransGoSetting registry value is reread for every cell.
                ' The posted position is iProgressPast + iCount; for example, 12 cells on earlier
                ' sheets and the 3rd cell here give 15.
                bFlag = JL4RegReadString("FileTransGoSetting", strGoSetting, HKEY_CURRENT_USER, "Software\Quatevel\jSeoulV8")
                If strGoSetting = "STOP" Then
                    Return -1
                End If
                lngRet = PostMessage(w_hWnd, WM_OFFICE_MESS, OFF_MESS_PROGRESS_POS, iProgressPast + iCount)
            End If
            ' Only cells that show text and whose value is not numeric are sent: the clipboard is
            ' cleared, the cell is copied, and the engine translates clipboard to clipboard.
            If objRangeKai.Text <> "" And Not IsNumeric(objRangeKai.Value) Then
                'バイリンガル用セル挿入
                str = JSWordClipErase()
                objRangeKai.Copy()

                'アドイン翻訳
                lngRet = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 2)

                ' A result of zero or less ends the sheet with -1.
                If lngRet > 0 Then

                    str0 = My.Computer.Clipboard.GetText()

                    ' Each carriage return (code 13) becomes a space, so a CR LF pair in the
                    ' result ends up in the cell as a space followed by a line feed.
                    For k = 1 To Len(str0)
                        If Asc(Mid(str0, k, 1)) = 13 Then
                            Mid(str0, k, 1) = " "
                        End If
                    Next

                    objRangeKai.Value = str0
                    ' The cell font is switched to the one L_Select_Font gives for the current
                    ' language selection.
                    objRangeKai.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    My.Computer.Clipboard.Clear()
                Else
                    Return -1
                End If

            End If

        Next

        ' Adding this sheet's cell count here lets the next sheet's posted positions continue from
        ' the running total.
        iProgressPast = iProgressPast + iCount
        JESelTransBook = 0

        Exit Function
L0:
        Return -1
    End Function

End Module
