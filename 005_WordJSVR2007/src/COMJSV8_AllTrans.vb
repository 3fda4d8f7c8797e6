' Translates the text of the active Word document in place through an external engine reached by
' the JSWord* calls. Main prepares the engine and the window settings, can switch to a saved copy,
' then hands body paragraphs, table cells, text boxes, text effects and headers/footers, in that
' order, to ATOneParagraphProc, and restores the settings afterwards. Each piece of text is copied
' to the clipboard and the engine call is made; the clipboard result that ATResTextEdit reads is
' then written back over the range. Interactive runs cancel through TransKeikaDlg.bSelTransFlag;
' batch runs poll a registry value and post progress to w_hWnd. The FE* arrays carry note and
' comment positions from ATFECStartEnd to ATOneParagraphProc.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Module COMJSV8_AllTrans
    ''' <summary>
    ''' Win32 PostMessage queues the message for w_hWnd and returns without waiting. It is used only
    ''' for progress in batch runs, and wParam chooses which progress value lParam carries.
    ''' </summary>
    Private Declare Auto Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal LParam As IntPtr) As Long

    ''' <summary>
    ''' Progress messages go out as WM_USER + 22. wParam is OFF_MESS_PROGRESS_MAX when lParam holds
    ''' the total, and OFF_MESS_PROGRESS_POS when it holds the current position.
    ''' </summary>
    Private Const WM_USER As Integer = &H400
    Private Const OFF_MESS_PROGRESS_MAX As Integer = 1
    Private Const OFF_MESS_PROGRESS_POS As Integer = 2
    Private iProgressPast As Long
    Private iProgressEnd As Long
    ''' <summary>
    ''' True selects the batch path in Main and its helpers: no assert dialog, no copy of the
    ''' document and no progress dialog. Cancel is read from the registry instead of the dialog
    ''' flag, and progress is sent by PostMessage.
    ''' </summary>
    Public bBatch As Boolean
    ''' <summary>
    ''' Main and TransTables share this running progress position. Main adds one per body paragraph
    ''' and TransTables one per table, and the count runs against the maximum that Main posts
    ''' (paragraphs + tables + shapes).
    ''' </summary>
    Private NowPostion As Long
    ''' <summary>
    ''' JL4RegReadString fills this from the FileTransGoSetting value on each batch check. The text
    ''' STOP ends the run at the next check.
    ''' </summary>
    Private Go_Or_Stop As String
    '----- 2008.07.18 add start 複数回でBook_JCtlごとファイル作成-----
    Dim strGenbunFullName, nEncode As Object
    ''' <summary>
    ''' File name only, with no folder, of the copy that CreateFileClone saves in the original's
    ''' folder.
    ''' </summary>
    Dim strSaveName As String
    ''' <summary>
    ''' After CreateFileClone, DocNew is the copy being translated and DocOld is the reopened
    ''' original. DoubleWindowDisp shows the two together.
    ''' </summary>
    Dim DocOld, DocNew As Word.Document
    '----- 2008.07.18 add end -----
    Dim FNPos(100) As Long
    ''' <summary>
    ''' FESel, FENPos, FENEPos, FENIndex and FEJudg are parallel per-slot arrays. They hold the
    ''' footnote, endnote and comment references of the piece ATOneParagraphProc is working on.
    ''' Slots 1 to FEC_Total are used, and FEC_Total is capped at 100 so it stays within bounds.
    ''' FESel holds the kind: 1 footnote, 2 endnote, 3 comment.
    ''' </summary>
    Dim FESel(100) As Integer
    ''' <summary>
    ''' Document position where each slot's reference mark starts. Slots are filled in ascending
    ''' order of this value.
    ''' </summary>
    Dim FENPos(100) As Long
    ''' <summary>
    ''' Document position where each slot's reference mark ends. Only the last slot's value is read,
    ''' to see whether that reference closes the piece.
    ''' </summary>
    Dim FENEPos(100) As Long
    ''' <summary>
    ''' Index of the note or comment within the collection of its kind for the working range. It is
    ''' used later to reach the body text.
    ''' </summary>
    Dim FENIndex(100) As Long
    ''' <summary>
    ''' 1 when text lies between this reference and the next one (or the end of the piece) and must
    ''' be translated; 0 when nothing lies between them.
    ''' </summary>
    Dim FEJudg(100) As Integer

    ''' <summary>
    ''' Runs one whole translation. Every path, including cancel, failure and an exception, ends at
    ''' ExitMain, so the MutexTrans state set first is read back last. From the view change onward,
    ''' completed and cancelled runs both pass through EndTrans, which puts back the settings
    ''' changed here.
    ''' </summary>
    Public Sub Main()
        Dim bRet As Boolean
        Dim Response As Long

        '----------------------------------------------
        ' Form宣言
        '----------------------------------------------
        Dim AssertDlg As COMJSV8_AssertDialog = New COMJSV8_AssertDialog
        Dim TransKeikaDlg As COMJSV8_TransKeikaDlg
        TransKeikaDlg = New COMJSV8_TransKeikaDlg
        Dim CompDlg As COMJSV8_CompleteDialog
        CompDlg = New COMJSV8_CompleteDialog
        Dim i As Long
        Dim wksAllPara As Long
        Dim wksAllTable As Long
        Dim wksAllShape As Long

        '-----------
        Dim intRet As Long
        Dim wks_ShowAllSw As Boolean
        Dim wks_ShowFieldCode As Boolean
        Dim wks_REPLACE_SW As Boolean
        Dim wksViewType As Object

        '-------20080131T---------start
        Dim regctlSw As Boolean
        '-------20080131T---------end
        '======================================================================
        Try
            ' This Set happens before anything else and is paired with the Get of the same name at
            ' ExitMain.
            Response = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)

            ' Ｖ－ＳＥＯＵＬ　起動処理（Accelerator -> VR2005 Word Window Handle)
            Response = JSWordAppInitial(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 1)
            If Response <> CODE_SUCCESS Then
                GoTo ExitMain
            End If

            ' Assert module.
            If bBatch = False Then
                ' The assert dialog is shown only in interactive runs, and only when no copy is
                ' being made and alerts are enabled. gbCanceled is read after the dialog closes,
                ' and a cancel ends the run after JSWordClose.
                If regDataNew.bCreateBook = False And regDataNew.bDisplayAlert Then
                    AssertDlg.ShowDialog()
                    If gbCanceled Then
                        intRet = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
                        GoTo ExitMain
                    End If
                End If
            End If

            ' Ｗｏｒｄがオープンされていないので処理を中止する。
            If oWord.Documents.Count = 0 Then
                Beep()
                intRet = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
                GoTo ExitMain
            End If

            ' ファイルのコピーを作成し、そのファイルで処理を行うか？
            If bBatch = False Then
                ' CreateFileClone leaves the copy as the active document. Every later use of
                ' oWord.ActiveDocument in Main therefore works on the copy, and the original file
                ' keeps its text.
                If regDataNew.bCreateBook Then
                    Dim p_FullName As String
                    Dim p_Name As String
                    p_FullName = oWord.ActiveDocument.FullName
                    ' ファイルのコピーを作成
                    If CreateFileClone() = False Then
                        intRet = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
                        GoTo ExitMain
                    End If
                    p_Name = oWord.ActiveDocument.Name
                End If
            End If

            ' The original view type is saved here and restored after EndTrans, or on an error.
            wksViewType = oWord.ActiveWindow.View.Type
            oWord.ActiveWindow.View.Type = Word.WdViewType.wdPrintView

            ' ReplaceSelection makes TypeText in ATOneParagraphProc replace the selected source
            ' text instead of inserting in front of it. The flag records that this run turned the
            ' option on, and only then is it turned off again.
            wks_REPLACE_SW = False
            If oWord.Options.ReplaceSelection = False Then
                oWord.Options.ReplaceSelection = True
                wks_REPLACE_SW = True
            End If

            '■■■　全分のＳｈｏｗＡＬＬをＯＮとする　■■■
            '■■■   処理終了後、元に戻す        　 ■■■
            wks_ShowAllSw = False
            ' As with ReplaceSelection, each wks_ flag is set only when this run changes the
            ' setting. A setting the user already had on therefore stays on afterwards.
            If oWord.ActiveDocument.ActiveWindow.View.ShowAll = False Then
                oWord.ActiveDocument.ActiveWindow.View.ShowAll = True
                wks_ShowAllSw = True
            End If

            '■■■　全分のShowFieldCodesをON　とする　■■■
            '■■■    処理終了後、元（OFF)に戻す      ■■■
            wks_ShowFieldCode = False
            If oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = False Then
                oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = True
                wks_ShowFieldCode = True
            End If

            '========================================
            oWord.ActiveDocument.ShowRevisions = False

            ' The table and shape counts only feed the progress maximum. wksAllPara is read again
            ' after every paragraph, because writing a translation can change the paragraph count.
            wksAllPara = oWord.ActiveDocument.Paragraphs.Count
            wksAllTable = oWord.ActiveDocument.Tables.Count
            wksAllShape = oWord.ActiveDocument.Shapes.Count

            If bBatch = False Then
                '表示
                TransKeikaDlg.Show()
            Else
                ' Batch runs announce the progress maximum once. For example, 40 paragraphs, 2
                ' tables and 3 shapes post 45, while NowPostion advances only per body paragraph
                ' and per table.
                PostMessage(w_hWnd, WM_USER + 22, OFF_MESS_PROGRESS_MAX, CType(wksAllPara + wksAllTable + wksAllShape, IntPtr))
            End If
            ' i is the 1-based paragraph index. The loop stops when i reaches the count read at
            ' the end of the previous pass, so paragraphs added by a translation are visited as
            ' the loop goes on.
            i = 0
            NowPostion = 0
            While i < wksAllPara
                i = i + 1
                NowPostion = NowPostion + 1
                ' Cancel is checked once per paragraph. In interactive runs, DoEvents lets the
                ' progress dialog handle a click that sets bSelTransFlag; in batch runs the
                ' registry value is read each time. Either way the jump goes to EndTrans, so the
                ' work done so far is kept and the settings are restored.
                If bBatch = False Then
                    Application.DoEvents()
                    If TransKeikaDlg.bSelTransFlag = True Then
                        GoTo EndTrans
                    End If
                Else
                    regctlSw = JL4RegReadString("FileTransGoSetting", Go_Or_Stop, HKEY_CURRENT_USER, "Software\Quatevel\jSeoulV8")
                    If Go_Or_Stop = "STOP" Then
                        GoTo EndTrans
                    End If
                    PostMessage(w_hWnd, WM_USER + 22, OFF_MESS_PROGRESS_POS, CType(NowPostion, IntPtr))
                End If

                Dim MaisuuCount As Long

                Dim buhin As Boolean
                Dim wStyle As Word.Style
                ' A paragraph is left untranslated if its style name cannot be read, or if its
                ' local style name begins with Code (for example a style named Code Block). Names
                ' shorter than four characters are not compared.
                wStyle = oWord.ActiveDocument.Paragraphs(i).Range.Style
                Dim wStr As String
                Dim MojiStr As String
                Try
                    wStr = wStyle.NameLocal
                Catch ex As Exception
                    GoTo STYLE_ERROR
                End Try
                If Len(wStr) >= 4 Then
                    MojiStr = Left(wStr, 4)
                    If MojiStr = "Code" Then
                        GoTo STYLE_ERROR
                    End If
                End If
                Dim wCnt As Integer
                ' buhin is True when the paragraph holds at least one inline shape, and wCnt is
                ' passed along with it. ATOneParagraphProc then translates the text around the
                ' shapes piece by piece instead of the whole paragraph at once.
                wCnt = oWord.ActiveDocument.Paragraphs(i).Range.InlineShapes.Count
                buhin = False
                If wCnt >= 1 Then
                    buhin = True
                End If

                Dim wksInTable As Object
                ' Paragraphs inside tables are skipped here, because TransTables handles them
                ' later with IsTable set.
                wksInTable = oWord.ActiveDocument.Paragraphs(i).Range.Information(Word.WdInformation.wdWithInTable)
                ' ShowAll is put back on before every paragraph is processed.
                If oWord.ActiveDocument.ActiveWindow.View.ShowAll = False Then
                    oWord.ActiveDocument.ActiveWindow.View.ShowAll = True
                End If
                If Not wksInTable Then
                    ' IsTBox, IsTable and IsHorF are all False for body text. A False result ends
                    ' the body loop and goes straight to EndTrans, skipping tables, text boxes,
                    ' text effects and headers/footers.
                    bRet = ATOneParagraphProc(oWord.ActiveDocument.Paragraphs(i), i, wCnt, MaisuuCount, buhin, False, False, False)
                    If bRet = False Then
                        GoTo EndTrans
                    End If
                    GoTo NEXTLOOP
                End If
' Both labels fall through to re-reading the paragraph count for the next pass.
STYLE_ERROR:
NEXTLOOP:
                wksAllPara = oWord.ActiveDocument.Paragraphs.Count
            End While

            ' テーブル処理
            If TransTables(oWord.ActiveDocument, TransKeikaDlg) = False Then
                GoTo EndTrans
            End If

            '=======================================
            ' シェープのテキストボックス翻訳
            If TransTextBox(oWord.ActiveDocument.Shapes, TransKeikaDlg) = False Then
                GoTo EndTrans
            End If

            ' テキストエフェクトシェープのテキストボックス翻訳
            If TransTextEffect() = False Then
                GoTo EndTrans
            End If

            ' ヘッダーフッター処理
            If TransHeaderFooter(TransKeikaDlg) = False Then
                GoTo EndTrans
            End If

' Reached after completion, cancel or failure in any part. The engine is closed first; then tables
' of contents and indexes are updated so they are rebuilt from the translated text.
EndTrans:
            intRet = JSWordClose(L_Select(regDataNew.nCJJC_Sel))

            i = oWord.ActiveDocument.TablesOfContents.Count
            If i >= 1 Then
                Dim TempTblTOC As Long
                For TempTblTOC = 1 To i
                    oWord.ActiveDocument.TablesOfContents(TempTblTOC).Update()
                Next TempTblTOC
            End If
            i = oWord.ActiveDocument.Indexes.Count
            If i >= 1 Then
                Dim TempIndex As Long
                For TempIndex = 1 To i
                    oWord.ActiveDocument.Indexes(TempIndex).Update()
                Next TempIndex
            End If
            ' ShowAll is turned off only when this run turned it on.
            If wks_ShowAllSw = True Then
                oWord.ActiveDocument.ActiveWindow.View.ShowAll = False
            End If
            oWord.ActiveWindow.View.Type = wksViewType
            ' When a copy was made, the translated copy is saved. Otherwise the translated
            ' document is left unsaved.
            If regDataNew.bCreateBook = True Then
                oWord.ActiveDocument.Save()
            End If

            If bBatch = False Then
                ' Atoshimatu on the progress dialog is called only in interactive runs here, while
                ' the exception handler below calls it in either mode.
                TransKeikaDlg.Atoshimatu()
            End If

            ' Moves the cursor to the start of the document.
            oWord.Selection.HomeKey(Unit:=Word.WdUnits.wdStory, Extend:=Word.WdMovementType.wdMove)

            ' Field codes are turned off only if this run turned them on and they are still shown.
            If wks_ShowFieldCode And oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = True Then
                oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = False
            End If

            If wks_REPLACE_SW = True Then
                oWord.Options.ReplaceSelection = False
            End If

            ' The undo list is emptied, so the translation cannot be stepped back through Word's
            ' undo.
            oWord.ActiveDocument.UndoClear()

            ''< 2008.07.18 add start >
            If bBatch = False And regDataNew.bCreateBook = True Then
                Call DoubleWindowDisp()
            End If
            ''< 2008.07.18 add end >

        Catch ex As Exception
            ' Cleanup after an exception follows EndTrans, but it does not update tables of
            ' contents or indexes and does not save the copy. Its own errors are swallowed, so the
            ' message box is still shown and ExitMain still runs.
            Try
                intRet = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
                TransKeikaDlg.Atoshimatu()

                If wks_ShowFieldCode And oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = True Then
                    oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = False
                End If

                If wks_REPLACE_SW = True Then
                    oWord.Options.ReplaceSelection = False
                End If
                If wks_ShowAllSw = True Then
                    oWord.ActiveDocument.ActiveWindow.View.ShowAll = False
                End If
                oWord.ActiveDocument.UndoClear()
                oWord.ActiveWindow.View.Type = wksViewType
            Catch
            End Try
            ' The exception text is shown in a message box in both interactive and batch runs.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "アドイン翻訳")
            GoTo ExitMain
        End Try
ExitMain:

        ' Every exit path reaches this Get, the counterpart of the Set made at the start of Main.
        intRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
    End Sub

    '***************************************************************************
    '* Function Name: Private Function ATOneParagraphProc() As Boolean
    '* Argument     :
    '* Return Value :                         ( True - At One Paragraph Proc )
    '* Function     :
    '* Maintenance  :                         ( ERR )
    '***************************************************************************
    Private Function ATOneParagraphProc(ByVal MyParagraph As Word.Paragraph, ByVal i As Long, _
                                    ByVal ShapeCount As Long, ByVal imgLoop As Long, _
                                    ByVal imgFlag As Boolean, ByVal IsTBox As Boolean, ByVal IsTable As Boolean, ByVal IsHorF As Boolean) As Boolean
        ' Translates one paragraph in place and returns True; it returns False after any runtime
        ' error or an engine call that gives no result. The paragraph is cut into pieces around
        ' its inline shapes, and each piece is trimmed of leading and trailing control characters
        ' and skipped if it is empty or blank. Text boxes and headers/footers go through
        ' SelLangTrans. Other text is typed over the selection, and footnote, endnote and comment
        ' references split it further so that each segment and each note body is translated
        ' separately.
        Dim bDownAllow As Boolean
        Dim wks_Start As Long
        Dim wks_End As Long
        Dim z As Long
        Dim i_TMP As Long
        Dim strChar As String
        Dim MaisuuCount As Long
        Dim nMaisuu As Integer
        Dim nho As Integer
        Dim mae As Integer
        Dim aida As Integer
        Dim strRet As String
        Dim Handan As Boolean
        Dim FEC_Count As Long
        Dim FN_Count As Long
        Dim EN_Count As Long

        Dim FEC_Total As Integer
        Dim ronri(2, 3) As Integer
        Dim FEC_Select As Integer

        Dim FN_Index As Long
        Dim EN_Index As Long
        Dim FEC_Index As Long
        Dim intRet As Long
        Dim Response As Long

        Dim strTextProc As String
        Dim StartStr As Long
        Dim fecPos As Long
        Dim wkRange As Word.Range

        ' Any error jumps to Err_Exec and returns False, which every caller turns into ending its
        ' part of the run.
        On Error GoTo Err_Exec

        ' Copy and Paste
        Dim Wks_MyRange As Word.Range
        Dim wksTopPos As Long
        Dim wksHeight As Long
        Dim wksWidth As Long
        Dim wks_Length As Long
        ' imgLoop is reused as the loop counter. With imgFlag, pass 0 takes the text from the
        ' paragraph start to the first shape, pass k from the end of shape k to the start of shape
        ' k+1, and the last pass runs up to the paragraph end. For a paragraph spanning 100 to 160
        ' with shapes at 120-121 and 140-141, the pieces are 100-120, 121-140 and 141-160. Without
        ' imgFlag, every caller passes ShapeCount 0, so one pass covers the whole paragraph.
        For imgLoop = 0 To ShapeCount
            nho = 0 ' コメント修正

            If imgFlag = True Then
                If imgLoop = 0 Then
                    wksTopPos = MyParagraph.Range.Start

                    wksHeight = MyParagraph.Range.InlineShapes.Item(imgLoop + 1).Range.Start

                Else
                    wksTopPos = MyParagraph.Range.InlineShapes.Item(imgLoop).Range.End
                    If imgLoop < ShapeCount Then
                        wksHeight = MyParagraph.Range.InlineShapes.Item(imgLoop + 1).Range.Start
                    Else
                        wksHeight = MyParagraph.Range.End
                    End If
                End If
                Wks_MyRange = MyParagraph.Range
                Wks_MyRange.SetRange(wksTopPos, wksHeight)
            Else
                ' Add Start 2008.08.18
                ' インラインオブジェクトのスズメ対策
                If MyParagraph.Range.InlineShapes.Count > 0 Then
                    Dim Inloop As Long

                    ' Each inline shape's height and width are read before it is cut. They are
                    ' written back to the shape at the same index after it is pasted at the
                    ' collapsed position Inloop - 1.
                    For Inloop = 1 To MyParagraph.Range.InlineShapes.Count
                        wksHeight = MyParagraph.Range.InlineShapes.Item(Inloop).Height
                        wksWidth = MyParagraph.Range.InlineShapes.Item(Inloop).Width
                        MyParagraph.Range.InlineShapes.Item(Inloop).Select()

                        oWord.Selection.Cut()
                        MyParagraph.Range.Select()
                        oWord.Selection.SetRange(Inloop - 1, Inloop - 1)

                        oWord.Selection.Paste()

                        MyParagraph.Range.InlineShapes.Item(Inloop).Height = wksHeight
                        MyParagraph.Range.InlineShapes.Item(Inloop).Width = wksWidth
                    Next
                    Wks_MyRange = MyParagraph.Range
                Else
                    Wks_MyRange = MyParagraph.Range
                End If
                ' Add End 2008.08.18
            End If

            ' 段落全体を操作対象とする
            Wks_MyRange.TextRetrievalMode.IncludeHiddenText = False

            strTextProc = Wks_MyRange.Text
            ' A piece of at most two characters that starts with a control character, such as a
            ' lone paragraph mark, is skipped.
            If Len(strTextProc) <= 2 And Left(strTextProc, 1) < Space(1) Then
                Continue For
            End If
            ' 段落ポジョン設定 header文字タイプした時のエラー修正
            ' From Start
            Dim nCharCount As Long
            Dim k As Long
            nCharCount = 0
            ' Counts the leading control characters, stopping at the first character that is not
            ' one. Chr(2) and Chr(7) also stop the count, so they stay in the range. For Chr(12) &
            ' "abc" & Chr(13) the count is 1.
            For k = 1 To Len(strTextProc)
                If (Mid(strTextProc, k, 1) >= Chr(0) And Mid(strTextProc, k, 1) < Space(1)) And Not Mid(strTextProc, k, 1) = Chr(2) And Not Mid(strTextProc, k, 1) = Chr(7) Then
                    nCharCount = k
                Else
                    Exit For
                End If
            Next
            ' From End
            Wks_MyRange.TextRetrievalMode.IncludeHiddenText = True
            ' The start moves past the counted characters, and this move is made with hidden text
            ' included in the range.
            If nCharCount > 0 Then
                Wks_MyRange.MoveStart(Unit:=Word.WdUnits.wdCharacter, Count:=nCharCount)
            End If

            ' nCharCount is reused for the trailing count. bDownAllow is passed on to
            ' ATResTextEdit; it starts True and is cleared only by a table piece that ends in
            ' Chr(2).
            nCharCount = 0
            ' スタート処理を行わないものはここで設定
            bDownAllow = True
            ' Counts trailing control characters from the end; LF (10) is stepped over without
            ' adding to the count. The first other character stops the scan. In a table cell, a
            ' final Chr(7) adds one so it is trimmed too, and a Chr(2) there clears bDownAllow.
            ' For body text "abc" & Chr(13) the count is 1, and the end moves back one character.
            For k = Len(Wks_MyRange.Text) To 1 Step -1
                If (Mid(Wks_MyRange.Text, k, 1) >= Chr(0) And Mid(Wks_MyRange.Text, k, 1) < Space(1)) And Not Mid(Wks_MyRange.Text, k, 1) = Chr(2) And Not Mid(Wks_MyRange.Text, k, 1) = Chr(7) Then
                    If Asc(Mid(Wks_MyRange.Text, k, 1)) <> 10 Then
                        nCharCount += 1
                    End If
                Else
                    If IsTable = False Then
                        Exit For
                    Else
                        If Asc(Mid(Wks_MyRange.Text, k, 1)) = 2 Then
                            bDownAllow = False
                        End If
                    End If
                    If Asc(Mid(Wks_MyRange.Text, k, 1)) = 7 Then ' header cellは一つですよ。修正
                        ' For ... Stepのところ 
                        nCharCount += 1
                    End If

                    Exit For
                End If
            Next

            ' A negative count pulls the end back over the trailing characters counted above.
            If nCharCount > 0 Then
                Wks_MyRange.MoveEnd(Unit:=Word.WdUnits.wdCharacter, Count:=-nCharCount)
            End If
            ' The range's text is read again with hidden text left out; an empty piece is skipped.
            Wks_MyRange.TextRetrievalMode.IncludeHiddenText = False
            ' 変更10月１７日
            strTextProc = Wks_MyRange.Text
            ' From Start
            If strTextProc = "" Then
                ' トリコモ現象が起きるときは必ずこういう処理を織り込む
                Continue For
            End If
            ' From End
            Dim allSpace As Boolean
            ' A piece made only of characters at or below a space, such as tabs and spaces, is
            ' skipped. An ideographic space counts as content in this test.
            allSpace = True
            For nMaisuu = 1 To Len(strTextProc)
                If Mid(strTextProc, nMaisuu, 1) > Space(1) Then
                    allSpace = False
                    Exit For
                End If
            Next nMaisuu
            If allSpace = True Then
                Continue For
            End If

            Dim Range_Dum As Word.Range
            Range_Dum = Wks_MyRange

            ' Font.Hidden is -1 when the first character is hidden and 9999999 (wdUndefined) when
            ' its state is mixed. Leading hidden characters are deleted, so the translation written
            ' over the range does not take their hidden format; the visible text stays.
            While Wks_MyRange.Characters(1).Font.Hidden = 9999999 Or Wks_MyRange.Characters(1).Font.Hidden = -1
                Wks_MyRange.Characters(1).Delete()
            End While

            '***** Add Start 2008.09.04 *****
            If (IsTBox = True) Or (IsHorF = True) Then
                Wks_MyRange.Select()
                Handan = False
                wks_Length = Len(Wks_MyRange.Text)
                For nMaisuu = 1 To wks_Length
                    strChar = Mid(Wks_MyRange.Text, nMaisuu, 1)
                    If (strChar >= Chr(0)) And (strChar < Space(1)) Then
                        ' コントロールコードのみで構成されている場合の考慮。
                    ElseIf strChar = ChrW(&H3000) Then
                        ' 全角スペース
                    ElseIf strChar = ChrW(&H20) Then
                        ' 半角スペース
                    Else
                        Handan = True
                        Exit For
                    End If
                Next
                ' A piece longer than 1200 characters that contains a line break Chr(11) is
                ' translated line by line, from its end toward its start. Working backward means
                ' replacing a later line does not shift the positions of the earlier lines still
                ' to be done. Other pieces are translated whole.
                If Handan = True Then
                    Dim KaiGyoSw As Boolean
                    wks_Start = Wks_MyRange.Start
                    wks_End = Wks_MyRange.End
                    KaiGyoSw = False
                    ' Document positions map to string indexes as position - wks_Start + 1. For a
                    ' range starting at 200, position 203 is character 4 of the text.
                    For nMaisuu = wks_End To wks_Start Step -1
                        If Mid(Wks_MyRange.Text, nMaisuu - wks_Start + 1, 1) = Chr(11) Then
                            KaiGyoSw = True
                            Exit For
                        End If
                    Next
                    If KaiGyoSw = True And (Len(Wks_MyRange.Text) > 1200) Then
                        For nMaisuu = wks_End To wks_Start Step -1
                            Dim Mojisuu As Long
                            Dim start_Temp As Long
                            Dim intMaisuu As Long
                            Mojisuu = nMaisuu
                            ' Searches back from Mojisuu for an earlier Chr(11) or for the range
                            ' start. The line to translate runs from just after that break, or
                            ' from the start itself, up to Mojisuu.
                            For intMaisuu = Mojisuu To wks_Start Step -1
                                If Mid(Wks_MyRange.Text, intMaisuu - wks_Start + 1, 1) = Chr(11) And intMaisuu <> Mojisuu Or intMaisuu = wks_Start Then
                                    If (intMaisuu > wks_Start) Then
                                        start_Temp = intMaisuu + 1
                                    Else
                                        start_Temp = intMaisuu
                                    End If
                                    oWord.Selection.SetRange(start_Temp, Mojisuu)
                                    ' An empty selection that starts on a break is not translated,
                                    ' and the outer loop continues from there. A line that still
                                    ' begins with a break has that break dropped before
                                    ' translation.
                                    If Left(oWord.Selection.Text, 1) = Chr(11) And start_Temp = Mojisuu Then
                                        If start_Temp - 1 >= wks_Start Then
                                            nMaisuu = start_Temp
                                        End If
                                        Exit For
                                    Else
                                        If Left(oWord.Selection.Text, 1) = Chr(11) Then
                                            start_Temp = start_Temp + 1
                                            oWord.Selection.SetRange(start_Temp, Mojisuu)
                                        End If
                                        If Not SelLangTrans(oWord.Selection.Range, bDownAllow, i, MaisuuCount, IsTBox, IsTable, IsHorF) Then
                                            GoTo Err_Exec
                                        End If
                                        ' The outer counter moves to the line's start, and Next
                                        ' then steps back one more, so work continues with the
                                        ' text before that line.
                                        nMaisuu = start_Temp
                                        Exit For
                                    End If
                                End If
                            Next intMaisuu
                        Next nMaisuu
                    Else
                        If Not SelLangTrans(Wks_MyRange, bDownAllow, i, MaisuuCount, IsTBox, IsTable, IsHorF) Then
                            GoTo Err_Exec
                        End If
                    End If
                End If
                '***** Add End 2008.09.04 *****
            Else
                ' For body and table text, the piece is selected because the result is typed over
                ' the selection. wkRange keeps the selected range so the note bodies can be
                ' reached later.
                Wks_MyRange.Select()
                wkRange = oWord.Selection.Range
                FN_Count = oWord.Selection.Footnotes.Count
                EN_Count = oWord.Selection.Endnotes.Count
                FEC_Count = oWord.Selection.Comments.Count ' Add 2008.08.18 Comment Count
                ' At most 100 references are handled per piece, matching the slot arrays; any
                ' beyond that are not counted in FEC_Total.
                FEC_Total = FN_Count + EN_Count + FEC_Count
                If FEC_Total > 100 Then
                    FEC_Total = 100
                End If
                If IsTBox = True Then
                    FEC_Total = 0
                End If
                ' Without references, the whole piece is translated at once. This happens only if
                ' it has a character other than a control character or space, and
                ' ChkStrAlphaNumeric does not find it to be only ASCII and ideographic spaces.
                If FEC_Total = 0 Then
                    Handan = False
                    wks_Length = Len(Wks_MyRange.Text)
                    For nMaisuu = 1 To wks_Length
                        strChar = Mid(Wks_MyRange.Text, nMaisuu, 1)
                        If (strChar >= Chr(0)) And (strChar < Space(1)) Then
                            ' コントロールコードのみで構成されている場合の考慮。
                        ElseIf strChar = ChrW(&H3000) Then
                            ' 全角スペース
                        ElseIf strChar = ChrW(&H20) Then
                            ' 半角スペース
                        Else
                            Handan = True
                            Exit For
                        End If
                    Next
                    If Handan = True Then
                        If Not ChkStrAlphaNumeric(Wks_MyRange.Text) Then
                            ' ClipTransInvoke is set before the copy and again before the engine
                            ' call. The source is copied to the clipboard and given the index 1
                            ' language and font. TypeText then writes the clipboard result over
                            ' the still-selected range, which replaces it because Main turned
                            ' ReplaceSelection on.
                            intRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                            Wks_MyRange.Copy()

                            ' 言語チェックスイッチ
                            Call ATSelLangFont(Wks_MyRange, True)

                            ' 言語チェックスイッチON
                            intRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)

                            ' クリップボードテキストを翻訳テキストへ
                            Response = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 0, 1)

                            ' A result of zero or less gives the range the index 2 language, font
                            ' and italics, and the paragraph fails.
                            If Response > 0 Then

                                strRet = ATResTextEdit(bDownAllow)

                                oWord.Selection.TypeText(strRet)
                            Else
                                ' 言語チェックスイッチOFF
                                Call ATSelLangFont(Wks_MyRange, False)
                                GoTo Err_Exec
                            End If

                        End If

                    End If
                Else

                    ' Proc Start 2008.08.26
                    FN_Index = 1
                    ' Each kind keeps its own 1-based index. Each pass of the loop below fills
                    ' slot i_TMP with whichever remaining kind has the earliest reference, so the
                    ' slots end up in document order. ATFECStartEnd sets a kind's count to 0 once
                    ' its last item is taken, which changes FEC_Select.
                    EN_Index = 1
                    FEC_Index = 1
                    For i_TMP = 1 To FEC_Total
                        ' FEC_Select names which kinds still have items: 1 all three, 2 footnotes
                        ' and endnotes, 3 footnotes and comments, 4 endnotes and comments, and 5
                        ' to 7 a single kind.
                        If FN_Count > 0 And EN_Count > 0 And FEC_Count > 0 Then
                            FEC_Select = 1
                        ElseIf FN_Count > 0 And EN_Count > 0 Then
                            FEC_Select = 2
                        ElseIf FN_Count > 0 And FEC_Count > 0 Then
                            FEC_Select = 3
                        ElseIf EN_Count > 0 And FEC_Count > 0 Then
                            FEC_Select = 4
                        ElseIf FN_Count > 0 Then
                            FEC_Select = 5
                        ElseIf EN_Count > 0 Then
                            FEC_Select = 6
                        ElseIf FEC_Count > 0 Then
                            FEC_Select = 7
                        End If

                        Select Case FEC_Select
                            Case 1
                                ' Row 1 of ronri holds the kind and row 2 its next reference
                                ' start, and the pair swap sorts the three by position. With a
                                ' footnote at 50, an endnote at 30 and a comment at 40, ronri(1,1)
                                ' ends as 2 and the endnote fills the slot. On a tie, the lower
                                ' kind number stays first.
                                ronri(1, 1) = 1
                                ronri(1, 2) = 2
                                ronri(1, 3) = 3
                                ronri(2, 1) = Wks_MyRange.Footnotes(FN_Index).Reference.Start
                                ronri(2, 2) = Wks_MyRange.Endnotes(EN_Index).Reference.Start
                                ronri(2, 3) = Wks_MyRange.Comments(FEC_Index).Reference.Start
                                For nho = 1 To 2
                                    For mae = nho + 1 To 3
                                        If ronri(2, nho) > ronri(2, mae) Then
                                            aida = ronri(2, nho)
                                            ronri(2, nho) = ronri(2, mae)
                                            ronri(2, mae) = aida
                                            aida = ronri(1, nho)
                                            ronri(1, nho) = ronri(1, mae)
                                            ronri(1, mae) = aida
                                        End If
                                    Next mae
                                Next nho

                                Select Case ronri(1, 1)
                                    Case 1
                                        Call ATFECStartEnd(Wks_MyRange, i_TMP, FN_Index, FN_Count, 1)
                                    Case 2
                                        Call ATFECStartEnd(Wks_MyRange, i_TMP, EN_Index, EN_Count, 2)
                                    Case 3
                                        Call ATFECStartEnd(Wks_MyRange, i_TMP, FEC_Index, FEC_Count, 3)
                                End Select
                            Case 2
                                ' With two kinds left, the earlier reference wins; on equal
                                ' positions, the second kind named is taken.
                                If Wks_MyRange.Footnotes(FN_Index).Reference.Start < Wks_MyRange.Endnotes(EN_Index).Reference.Start Then
                                    Call ATFECStartEnd(Wks_MyRange, i_TMP, FN_Index, FN_Count, 1)
                                Else
                                    Call ATFECStartEnd(Wks_MyRange, i_TMP, EN_Index, EN_Count, 2)
                                End If
                            Case 3
                                If Wks_MyRange.Footnotes(FN_Index).Reference.Start < Wks_MyRange.Comments(FEC_Index).Reference.Start Then
                                    Call ATFECStartEnd(Wks_MyRange, i_TMP, FN_Index, FN_Count, 1)
                                Else
                                    Call ATFECStartEnd(Wks_MyRange, i_TMP, FEC_Index, FEC_Count, 3)
                                End If
                            Case 4
                                If Wks_MyRange.Endnotes(EN_Index).Reference.Start < Wks_MyRange.Comments(FEC_Index).Reference.Start Then
                                    Call ATFECStartEnd(Wks_MyRange, i_TMP, EN_Index, EN_Count, 2)
                                Else
                                    Call ATFECStartEnd(Wks_MyRange, i_TMP, FEC_Index, FEC_Count, 3)
                                End If
                            Case 5
                                Call ATFECStartEnd(Wks_MyRange, i_TMP, FN_Index, FN_Count, 1)
                            Case 6
                                Call ATFECStartEnd(Wks_MyRange, i_TMP, EN_Index, EN_Count, 2)
                            Case 7
                                Call ATFECStartEnd(Wks_MyRange, i_TMP, FEC_Index, FEC_Count, 3)
                        End Select
                    Next

                    ' FEJudg marks which segments need translating. The last slot's segment runs
                    ' to the end of the range and is empty when the reference ends there. An
                    ' earlier slot's segment is empty when the next reference starts right after
                    ' this one's start, so references at 50 and 51 give slot 1 the value 0.
                    If Wks_MyRange.End = FENEPos(FEC_Total) Then
                        FEJudg(FEC_Total) = 0
                    Else
                        FEJudg(FEC_Total) = 1
                    End If

                    If FEC_Total > 1 Then
                        For z = 1 To FEC_Total - 1
                            If FENPos(z) + 1 = FENPos(z + 1) Then
                                FEJudg(z) = 0
                            Else
                                FEJudg(z) = 1
                            End If
                        Next z
                    End If

                    ' Slots are handled from last to first, so replacing the text after a later
                    ' reference does not move the positions recorded for earlier ones. Each
                    ' segment starts one position after its reference start and runs to the next
                    ' reference start or the range end. For references at 50 and 80 in a range
                    ' ending at 120, the segments are 51-80 and 81-120.
                    For z = FEC_Total To 1 Step -1
                        If FEJudg(z) = 1 Then
                            Wks_MyRange = Range_Dum
                            Wks_MyRange.Select()

                            If z = FEC_Total Then
                                fecPos = Wks_MyRange.End
                            Else
                                fecPos = FENPos(z + 1)
                            End If
                            StartStr = FENPos(z) + 1
                            Wks_MyRange.SetRange(StartStr, fecPos)

                            If Not ChkStrAlphaNumeric(Wks_MyRange.Text) Then
                                intRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                Wks_MyRange.Copy()

                                ' 言語チェックスイッチ
                                Call ATSelLangFont(Wks_MyRange, True)

                                ' クリップボードテキストを翻訳テキストへ
                                Response = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 0, 1)
                                If Response > 0 Then
                                    strRet = ATResTextEdit(bDownAllow)
                                    Wks_MyRange.Text = strRet
                                Else
                                    ' 言語チェックスイッチOFF
                                    Call ATSelLangFont(Wks_MyRange, False)
                                    GoTo Err_Exec
                                End If
                            End If
                        End If

                        ' The note or comment body is then checked. Unless it is ASCII-only text,
                        ' it is copied, given the index 1 language and font by ATFEC_Proc, sent to
                        ' the engine and replaced by the result. The body is reached through
                        ' wkRange with the index recorded in FENIndex.
                        Select Case FESel(z)
                            Case 1
                                Handan = ChkStrAlphaNumeric(wkRange.Footnotes(FENIndex(z)).Range.Text)
                            Case 2
                                Handan = ChkStrAlphaNumeric(wkRange.Endnotes(FENIndex(z)).Range.Text)
                            Case 3
                                Handan = ChkStrAlphaNumeric(wkRange.Comments(FENIndex(z)).Range.Text)
                        End Select

                        If Not Handan Then
                            intRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                            Select Case FESel(z)
                                Case 1
                                    wkRange.Footnotes(FENIndex(z)).Range.Copy()
                                Case 2
                                    wkRange.Endnotes(FENIndex(z)).Range.Copy()
                                Case 3
                                    wkRange.Comments(FENIndex(z)).Range.Copy()
                            End Select
                            Call ATFEC_Proc(wkRange, FESel(z), FENIndex(z), True)


                            Response = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 0, 1)
                            ' On failure the body gets the index 2 language and font plus italics,
                            ' and the paragraph fails.
                            If Response > 0 Then
                                strRet = ATResTextEdit(bDownAllow)
                                Select Case FESel(z)
                                    Case 1
                                        wkRange.Footnotes(FENIndex(z)).Range.Text = strRet
                                    Case 2
                                        wkRange.Endnotes(FENIndex(z)).Range.Text = strRet
                                    Case 3
                                        wkRange.Comments(FENIndex(z)).Range.Text = strRet
                                End Select
                            Else
                                ' 言語チェックスイッチOFF
                                Call ATFEC_Proc(wkRange, FESel(z), FENIndex(z), False)
                                '********************************************************
                                Select Case FESel(z)
                                    Case 1
                                        wkRange.Footnotes(FENIndex(z)).Range.Font.Italic = True
                                    Case 2
                                        wkRange.Endnotes(FENIndex(z)).Range.Font.Italic = True
                                    Case 3
                                        wkRange.Comments(FENIndex(z)).Range.Font.Italic = True
                                End Select
                                '********************************************************
                                GoTo Err_Exec
                            End If
                        End If
                        ' Proc End 2008.08.26
                    Next
                    ' Text before the first reference is translated last, from the start of
                    ' wkRange to the first reference start. For a piece starting at 10 with its
                    ' first reference at 50, that is 10-50.
                    If wkRange.Start < FENPos(1) Then
                        Wks_MyRange = wkRange
                        fecPos = FENPos(1)
                        StartStr = Wks_MyRange.Start
                        Wks_MyRange.SetRange(StartStr, fecPos)

                        If Not ChkStrAlphaNumeric(Wks_MyRange.Text) Then
                            intRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                            Wks_MyRange.Copy()

                            ' 言語チェックスイッチ
                            Call ATSelLangFont(Wks_MyRange, True)

                            Response = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 0, 1)

                            If Response > 0 Then
                                strRet = ATResTextEdit(bDownAllow)
                                Wks_MyRange.Text = strRet
                            Else
                                ' 言語チェックスイッチOFF
                                Call ATSelLangFont(Wks_MyRange, False)
                                GoTo Err_Exec
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Reached when every pass has finished or been skipped.
        ATOneParagraphProc = True
        Exit Function
Err_Exec:
        ATOneParagraphProc = False
        Exit Function
    End Function
    '***************************************************************************
    '* Function Name: Private Function ChkStrAlphaNumeric() As Boolean
    '* Argument     :
    '* Return Value :                         ( True          ) FFFEの時FALSEを返す
    '* Function     :
    '* Maintenance  :
    '*                                        ( ERR ) 2007/02/16
    '***************************************************************************
    Private Function ChkStrAlphaNumeric(ByVal chkStr As String) As Boolean
        ' True means the text needs no translation: every character is between Chr(32) and
        ' Chr(127) or is an ideographic space. For example, "Total 42" gives True, and any other
        ' character gives False. An empty string gives True, since the loop does not run. When the
        ' first character of L_Select(...) is "1", the result is always False, so all text goes to
        ' the engine. Errors give False.
        Dim j As Integer
        Dim strTemp As String
        Dim AsciiOnlySw As Boolean

        If Left(L_Select(regDataNew.nCJJC_Sel), 1) = "1" Then
            ChkStrAlphaNumeric = False
            Exit Function
        End If
        On Error GoTo Err_Exec
        ' 項目に関するtrue/false判断
        AsciiOnlySw = True
        For j = 1 To chkStr.Length
            '***** Add Start 2008.09.17 *****
            strTemp = Mid(chkStr, j, 1)
            If ((strTemp >= Chr(32) And strTemp <= Chr(127)) Or strTemp = "　") Then
            Else
                AsciiOnlySw = False
                Exit For
            End If
            '***** Add End 2008.09.17 *****
        Next

        ChkStrAlphaNumeric = AsciiOnlySw

        Exit Function
Err_Exec:
        ChkStrAlphaNumeric = False
    End Function

    ''' <summary>
    ''' Translates one range in place for the text box and header/footer path. ASCII-only text is
    ''' left alone and counts as success. Otherwise the range is copied, given the index 1 language
    ''' and font, sent to the engine, and its Text is replaced by ATResTextEdit's result. A result
    ''' of zero or less gives the range the index 2 language, font and italics and returns False, as
    ''' does any error.
    ''' </summary>
    Private Function SelLangTrans(ByVal WMyRange As Word.Range, ByVal bDownAllow As Boolean, ByVal i As Long, ByVal paraCount As Long, ByVal IsTBox As Boolean, ByVal IsTable As Boolean, ByVal IsHorF As Boolean) As Boolean
        Dim strRet As String
        Dim Response As Long
        Dim intRet As Long
        On Error GoTo Err_Exec
        If Not ChkStrAlphaNumeric(WMyRange.Text) Then
            intRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
            WMyRange.Copy()

            ' 言語チェックスイッチ
            Call ATSelLangFont(WMyRange, True)

            Response = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 0, 1)

            If Response > 0 Then
                strRet = ATResTextEdit(bDownAllow)
                WMyRange.Text = strRet

                '*********************************************************************************************
                If WMyRange.Paragraphs.Count > 2 Then
                    i = i + (WMyRange.Paragraphs.Count - 1)
                    paraCount = paraCount + WMyRange.Paragraphs.Count
                End If
                '*********************************************************************************************
            Else
                ' 言語チェックスイッチOFF
                Call ATSelLangFont(WMyRange, False)
                GoTo Err_Exec
            End If
        End If
        SelLangTrans = True
        Exit Function
Err_Exec:
        SelLangTrans = False
    End Function

    '***************************************************************************
    '* Function Name: Private Sub ATSelLangFont()
    '* Argument     :
    '* Return Value :
    '* Function     :
    '* Maintenance  :
    '*                                        ( ERR ) 2007/02/14
    '***************************************************************************
    Private Sub ATSelLangFont(ByVal WMyRange As Word.Range, ByVal bTargetLang As Boolean)
        ' With bTargetLang True, applies the index 1 language and font, using the East Asian properties
        ' unless the last character of L_Select(...) is "1". With bTargetLang False, applies index 2,
        ' decides by the first character instead, and also sets italics. Errors are ignored.
        On Error GoTo Err_Exec

        If bTargetLang = True Then
            If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "1" Then
                WMyRange.LanguageIDFarEast = CType(L_Select_LangID(regDataNew.nCJJC_Sel, 1), Word.WdLanguageID)
                WMyRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
            Else
                WMyRange.LanguageID = CType(L_Select_LangID(regDataNew.nCJJC_Sel, 1), Word.WdLanguageID)
                WMyRange.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
            End If
        Else
            If Left(L_Select(regDataNew.nCJJC_Sel), 1) <> "1" Then
                WMyRange.LanguageIDFarEast = CType(L_Select_LangID(regDataNew.nCJJC_Sel, 2), Word.WdLanguageID)
                WMyRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 2)
            Else
                WMyRange.LanguageID = CType(L_Select_LangID(regDataNew.nCJJC_Sel, 2), Word.WdLanguageID)
                WMyRange.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 2)
            End If

            ' 翻訳文に「斜体」をセット
            WMyRange.Font.Italic = True
        End If

        Exit Sub
Err_Exec:
    End Sub

    '***************************************************************************
    '* Function Name: Private Function ATResTextEdit()
    '* Argument     :
    '* Return Value :                         ( True - Complete )
    '* Function     :
    '* Maintenance  :                         ( ERR )
    '***************************************************************************
    Private Function ATResTextEdit(ByVal bDownAllow As Boolean) As String
        ' Builds the text to write back from the clipboard. It reads the clipboard and clears it,
        ' so a later read cannot return this text again, then trims trailing control characters
        ' with LE_ControlCut. With bDownAllow, each LF becomes Chr(11) and each CR a space, one
        ' for one, so "a" & vbCrLf & "b" becomes "a", a space, Chr(11), "b". Any error returns "".
        Dim i As Long
        Dim wksBuf As String


        On Error GoTo Err_Exec

        ATResTextEdit = ""
        wksBuf = My.Computer.Clipboard.GetText()
        My.Computer.Clipboard.Clear()

        '***** Add Start 2008.09.19 *****
        wksBuf = LE_ControlCut(wksBuf)
        '***** Add End 2008.09.19 *****

        If bDownAllow = True Then
            ' CRコードをVTコードに変更
            For i = 1 To Len(wksBuf)
                If Asc(Mid$(wksBuf, i, 1)) = 10 Then
                    Mid$(wksBuf, i, 1) = Chr(11)
                End If
                If Asc(Mid$(wksBuf, i, 1)) = 13 Then
                    Mid$(wksBuf, i, 1) = ChrW(&H20)
                End If
            Next i
        End If

        ' テキスト出力
        ATResTextEdit = wksBuf

        Exit Function
Err_Exec:
        ATResTextEdit = ""
    End Function
    ''' <summary>
    ''' Returns the text without its trailing characters below Chr(32); for "text" &amp; vbCrLf
    ''' &amp; vbTab, three are dropped, leaving "text". Text made only of such characters becomes
    ''' "", empty text stays empty, and on error the input is returned unchanged.
    ''' </summary>
    Function LE_ControlCut(ByVal PstrText As String) As String
        On Error GoTo LE_ControlCut_Err
        Dim ChrSpaceSuu As Long

        Dim I As Long

        ChrSpaceSuu = 0
        For I = Len(PstrText) To 1 Step -1
            If Mid(PstrText, I, 1) >= Chr(32) Then
                Exit For
            End If
            ChrSpaceSuu = ChrSpaceSuu + 1
        Next

        If ChrSpaceSuu > 0 Then
            LE_ControlCut = Left(PstrText, Len(PstrText) - ChrSpaceSuu)
        Else
            LE_ControlCut = PstrText
        End If
        Exit Function
LE_ControlCut_Err:
        LE_ControlCut = PstrText
    End Function
    '***************************************************************************
    '* Function Name: Private Sub ATFEC_Proc(bTargetLang As Boolean)
    '* Argument     :
    '* Return Value :
    '* Function     :
    '* Maintenance  :
    '*                                        ( ERR )
    '***************************************************************************
    Private Sub ATFEC_Proc(ByVal WMyRange As Word.Range, ByVal WFESel As Long, ByVal WFENIndex As Long, _
                         ByVal bTargetLang As Boolean)
        ' Works like ATSelLangFont, but for the note or comment selected by WFESel (1 footnote, 2
        ' endnote, 3 comment) and WFENIndex. As there, bTargetLang False chooses by the first character of
        ' L_Select(...); no italics are set here. Errors are ignored.
        Dim wksLangID As Long
        Dim wksFontName As String

        On Error GoTo Err_Exec

        If bTargetLang = True Then
            wksLangID = L_Select_LangID(regDataNew.nCJJC_Sel, 1)
            wksFontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)

            If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "1" Then
                Select Case WFESel
                    Case 1
                        WMyRange.Footnotes(WFENIndex).Range.LanguageIDFarEast = wksLangID
                        WMyRange.Footnotes(WFENIndex).Range.Font.NameFarEast = wksFontName
                    Case 2
                        WMyRange.Endnotes(WFENIndex).Range.LanguageIDFarEast = wksLangID
                        WMyRange.Endnotes(WFENIndex).Range.Font.NameFarEast = wksFontName
                    Case 3
                        WMyRange.Comments(WFENIndex).Range.LanguageIDFarEast = wksLangID
                        WMyRange.Comments(WFENIndex).Range.Font.NameFarEast = wksFontName
                End Select
            Else
                Select Case WFESel
                    Case 1
                        WMyRange.Footnotes(WFENIndex).Range.LanguageID = wksLangID
                        WMyRange.Footnotes(WFENIndex).Range.Font.Name = wksFontName
                    Case 2
                        WMyRange.Endnotes(WFENIndex).Range.LanguageID = wksLangID
                        WMyRange.Endnotes(WFENIndex).Range.Font.Name = wksFontName
                    Case 3
                        WMyRange.Comments(WFENIndex).Range.LanguageID = wksLangID
                        WMyRange.Comments(WFENIndex).Range.Font.Name = wksFontName
                End Select
            End If
        Else
            wksLangID = L_Select_LangID(regDataNew.nCJJC_Sel, 2)
            wksFontName = L_Select_Font(regDataNew.nCJJC_Sel, 2)

            If Left(L_Select(regDataNew.nCJJC_Sel), 1) <> "1" Then
                Select Case WFESel
                    Case 1
                        WMyRange.Footnotes(WFENIndex).Range.LanguageIDFarEast = wksLangID
                        WMyRange.Footnotes(WFENIndex).Range.Font.NameFarEast = wksFontName
                    Case 2
                        WMyRange.Endnotes(WFENIndex).Range.LanguageIDFarEast = wksLangID
                        WMyRange.Endnotes(WFENIndex).Range.Font.NameFarEast = wksFontName
                    Case 3
                        WMyRange.Comments(WFENIndex).Range.LanguageIDFarEast = wksLangID
                        WMyRange.Comments(WFENIndex).Range.Font.NameFarEast = wksFontName
                End Select
            Else
                Select Case WFESel
                    Case 1
                        WMyRange.Footnotes(WFENIndex).Range.LanguageID = wksLangID
                        WMyRange.Footnotes(WFENIndex).Range.Font.Name = wksFontName
                    Case 2
                        WMyRange.Endnotes(WFENIndex).Range.LanguageID = wksLangID
                        WMyRange.Endnotes(WFENIndex).Range.Font.Name = wksFontName
                    Case 3
                        WMyRange.Comments(WFENIndex).Range.LanguageID = wksLangID
                        WMyRange.Comments(WFENIndex).Range.Font.Name = wksFontName
                End Select
            End If
        End If


        Exit Sub
Err_Exec:
    End Sub

    '***************************************************************************
    '* Function Name: Private Sub ATFECStartEnd()
    '* Argument     :
    '* Return Value :
    '* Function     :
    '* Maintenance  :
    '*                                         ( Add 2007/11/16 )
    '***************************************************************************
    Private Sub ATFECStartEnd(ByVal WMyRange As Word.Range, ByVal WSlot As Long, _
                            ByRef WFENIndex As Long, ByRef FEC_Count As Long, ByVal WFESel As Integer)
        ' Records kind, reference start and end, and note index in slot WSlot, then advances WFENIndex.
        ' When WFENIndex passes the count, the count is set to 0, which drops that kind from the
        ' caller's choice. If the lookup raises, only FESel(WSlot) has been set, and WFENIndex does not
        ' move.
        On Error GoTo Err_Exec

        FESel(WSlot) = WFESel
        Select Case WFESel
            Case 1
                FENPos(WSlot) = WMyRange.Footnotes(WFENIndex).Reference.Start
                FENEPos(WSlot) = WMyRange.Footnotes(WFENIndex).Reference.End
            Case 2
                FENPos(WSlot) = WMyRange.Endnotes(WFENIndex).Reference.Start
                FENEPos(WSlot) = WMyRange.Endnotes(WFENIndex).Reference.End
            Case 3
                FENPos(WSlot) = WMyRange.Comments(WFENIndex).Reference.Start
                FENEPos(WSlot) = WMyRange.Comments(WFENIndex).Reference.End
        End Select
        FENIndex(WSlot) = WFENIndex
        ' Example: with two footnotes, the first call records index 1 and moves to 2. The second
        ' records 2 and moves to 3, which passes the count, so footnotes drop out of the caller's
        ' choice.
        WFENIndex = WFENIndex + 1
        If WFENIndex > FEC_Count Then
            FEC_Count = 0
        End If
        Exit Sub
Err_Exec:
    End Sub
    ''' <summary>
    ''' Builds name + language suffix + counter + extension and takes the first counter, from 1 to
    ''' 32767, whose file is not found in strPath. Example: "report.docx" with suffix S tries
    ''' "reportS1.docx", then "reportS2.docx", and so on. strExtName returns the extension
    ''' including the dot, "" when the name has none. If every candidate exists, the last one is
    ''' returned; on error the result is "".
    ''' </summary>
    Private Function CreateFileNameEx(ByVal strPath As String, ByVal strName As String, ByRef strExtName As String) As String
        Dim i As Long
        Dim f As Long
        Dim wkTemp As String
        wkTemp = ""
        On Error GoTo CreateFileNameEx_Err
        ' Scans back for the last dot but never checks position 1. For "report.docx", f stops at
        ' 7, so the extension is ".docx" and the base is "report". With no dot, the loop leaves f
        ' at 1, which is changed to Len + 1, so the extension is "" and the base is the whole
        ' name; a name such as ".profile" is handled the same way.
        For f = Len(strName) To 2 Step -1
            If Mid(strName, f, 1) = "." Then
                Exit For
            End If
        Next
        If f = 1 Then f = Len(strName) + 1
        strExtName = Right(strName, Len(strName) - f + 1)
        For i = 1 To 32767
            ' Each candidate is the base, L_Select_LangExt(nCJ_JCSel) and the counter with no
            ' padding, so the tenth try uses 10.
            wkTemp = Left(strName, f - 1) + L_Select_LangExt(nCJ_JCSel) + Format(i)
            If f > 1 Then
                wkTemp = wkTemp + strExtName
            End If
            ' ExistFile lists only files ending in the same extension, and every candidate carries
            ' that extension.
            If ExistFile(strPath, wkTemp, strExtName) = False Then
                Exit For
            End If
        Next
        CreateFileNameEx = wkTemp
        Exit Function
CreateFileNameEx_Err:
        CreateFileNameEx = ""
    End Function

    ''' <summary>
    ''' Lists the files directly in strPath that match "*" &amp; strExtName and compares each full
    ''' path with strPath and strName joined by the system's separator. Any error, such as a missing folder, returns
    ''' False.
    ''' </summary>
    Public Function ExistFile(ByVal strPath As String, ByVal strName As String, ByVal strExtName As String) As Boolean
        Dim MyFileName As String
        Dim NoExiteCount As Long
        Dim wkFile As String
        On Error GoTo ExistFile_Err

        ExistFile = False
        ' The search pattern limits the listing to the extension; with an empty extension it is
        ' "*" and every file is listed.
        wkFile = "*" + strExtName
        MyFileName = System.IO.Path.Combine(strPath, strName)
        ' NoExiteCount stays -1 unless a listed full path equals the combined path exactly. The
        ' jump leaves the For Each at the first match.
        NoExiteCount = -1
        For Each foundFile As String In My.Computer.FileSystem.GetFiles( _
           strPath, _
           Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, _
           wkFile)
            If foundFile = MyFileName Then
                NoExiteCount = 1
                GoTo ExistFile_Next
            End If
        Next

ExistFile_Next:
        If NoExiteCount = -1 Then
            ExistFile = False
        Else
            ExistFile = True
        End If
        Exit Function

ExistFile_Err:
        ExistFile = False
    End Function
    '***************************************************************************
    '* Function Name: Private Sub TransTextEffect() As Boolean
    '* Argument     :
    '* Return Value :                         ( True - Complete )
    '* Function     :                         テキストエフェクトのテキスト翻訳
    '* Maintenance  :                         ( ERR )
    '***************************************************************************
    Private Function TransTextEffect() As Boolean
        ' Every inline shape of picture type is tried. Its TextEffect text is put on the clipboard
        ' directly, sent to the engine, and replaced by the result in the index 1 font. An error
        ' on one shape is swallowed by the inner Catch, and the loop goes on to the next shape.
        ' Only a negative engine result stops the loop and returns False; a result of 0 goes on to
        ' read the clipboard.
        Try
            ' WORDのドキュメントにあるシェープをすべて取得
            For Each oInlineShape As Word.InlineShape In oWord.ActiveDocument.InlineShapes
                Try
                    'テキストエフェクトのインラインシェイプか判断
                    If oInlineShape.Type = Word.WdInlineShapeType.wdInlineShapePicture Then
                        Dim oTextEffect As Word.TextEffectFormat
                        Dim bufText As String

                        'テキストエフェクトオブジェクトを取得
                        oTextEffect = oInlineShape.TextEffect

                        ' クリップボードテキストクリア
                        My.Computer.Clipboard.Clear()

                        ' クリップボードにテキストを設定
                        My.Computer.Clipboard.SetText(oTextEffect.Text())

                        ' クリップボードテキストを翻訳テキストへ
                        If JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 0, 1) < 0 Then
                            GoTo Err_Exec
                        End If

                        ' bDownAllow False keeps CR and LF in the result as they come from the
                        ' clipboard, except for the trailing ones LE_ControlCut removes.
                        bufText = ATResTextEdit(False)

                        ' フォント名設定
                        oTextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)

                        'テキストを取得したテキストに設定する
                        oTextEffect.Text = bufText

                        oTextEffect = Nothing
                    End If
                Catch
                End Try

            Next oInlineShape

Exit_Ret:
            TransTextEffect = True
            Exit Function

Err_Exec:
            TransTextEffect = False
        Catch
            TransTextEffect = False
        End Try
    End Function

    '***************************************************************************
    '* Function Name: Private Sub TransTables(ByVal TTObj As Object) As Boolean
    '* Argument     : TTObj テーブル翻訳対象オブジェクト
    '* Return Value :                         ( True - Complete )
    '* Function     :                         テーブル内のテキストを翻訳
    '* Maintenance  :                         ( ERR ) 0216
    '***************************************************************************
    Private Function TransTables(ByVal TTObj As Object, ByVal TransKeikaDlg As COMJSV8_TransKeikaDlg) As Boolean
        ' Translates every paragraph of every table cell with IsTable set, table by table. A first
        ' pass adds up the paragraphs of all cells. A second pass checks cancel and posts progress
        ' once per table, then works through each cell's paragraphs. Cancel, a failed paragraph or
        ' a runtime error returns False.
        On Error GoTo ErrorExit

        Dim W_Tables As Long
        Dim W_CellParas As Long
        Dim twi As Long
        Dim WCell As Word.Cell
        Dim wksCell As Word.Cell
        Dim wksTable As Word.Table
        Dim wksAllPara As Long
        Dim twl As Long
        Dim bRet As Boolean
        Dim bRegRet As Boolean
        Dim buhin As Boolean
        Dim wksParaCnt As Integer

        ' テーブルの総数を取得
        W_Tables = TTObj.Tables.Count

        ' テーブルが存在する場合
        If W_Tables >= 1 Then
            Dim wksAllparaCount As Long
            wksAllparaCount = 0
            wksAllPara = 0 '< 2008.07.18 add >
            For twi = 1 To W_Tables
                wksTable = TTObj.Tables(twi)
                For Each WCell In wksTable.Range.Cells
                    wksCell = WCell
                    wksAllparaCount = wksAllparaCount + wksCell.Range.Paragraphs.Count
                Next
            Next
            For twi = 1 To W_Tables
                ' Progress and cancel are handled per table, not per cell. In batch runs the
                ' position continues from where the body loop in Main left it.
                NowPostion = NowPostion + 1
                If bBatch = False Then
                    Application.DoEvents()
                    If TransKeikaDlg.bSelTransFlag = True Then
                        GoTo ErrorExit
                    End If
                Else
                    bRegRet = JL4RegReadString("FileTransGoSetting", Go_Or_Stop, HKEY_CURRENT_USER, "Software\Quatevel\jSeoulV8")
                    If Go_Or_Stop = "STOP" Then
                        GoTo ErrorExit
                    End If
                    PostMessage(w_hWnd, WM_USER + 22, OFF_MESS_PROGRESS_POS, CType(NowPostion, IntPtr))
                End If
                wksTable = TTObj.Tables(twi)
                For Each WCell In wksTable.Range.Cells
                    wksCell = WCell
                    ' パラグラフの総数を取得
                    W_CellParas = wksCell.Range.Paragraphs.Count

                    twl = 0
                    ' A cell's paragraph count is read once, before its paragraphs are processed.
                    ' twl is the 1-based index within the cell and is passed as i.
                    While twl < W_CellParas
                        twl = twl + 1
                        wksAllPara = wksAllPara + 1 '< 2008.07.18 >

                        ' A paragraph with inline shapes is split around them in
                        ' ATOneParagraphProc, as in the body loop.
                        wksParaCnt = wksCell.Range.Paragraphs.Item(twl).Range.InlineShapes.Count
                        buhin = False
                        If wksParaCnt >= 1 Then
                            buhin = True
                        End If
                        bRet = ATOneParagraphProc(wksCell.Range.Paragraphs.Item(twl), twl, wksParaCnt, wksAllparaCount, buhin, False, True, False)
                        If bRet = False Then
                            GoTo ErrorExit
                        End If
                    End While
                Next
            Next
        End If

        TransTables = True
        Exit Function
ErrorExit:
        TransTables = False
    End Function

    '***************************************************************************
    '* Function Name: Private Function CreateFileClone() As Boolean
    '* Argument     :
    '* Return Value :                         ( True - Complete )
    '* Function     :                         訳文ファイルを作成し、そのファイルを翻訳対象とする
    '* Maintenance  :                         ( ERR )
    '***************************************************************************
    Private Function CreateFileClone() As Boolean
        ' Saves the active document under the name CreateFileNameEx gives, in its own folder, and
        ' opens the original again beside it, so translation works on the copy (DocNew) and the
        ' original (DocOld) is not changed. Returns False when the document has never been saved,
        ' the user answers No, or the copy cannot be written.
        Dim strPath As String
        Dim strFile As String
        Dim strExtName As String
        Dim strMsg As String

        ' On Error Resume Next lets each step run on after an error; only SaveAs is checked
        ' through Err.Number.
        On Error Resume Next
        DocOld = oWord.ActiveDocument
        strPath = DocOld.Path
        strFile = DocOld.Name
        ' An unsaved document has an empty Path, so there is no folder to put the copy in.
        If strPath = "" Or strFile = "" Then
            MsgBox("翻訳を実行する前に現在の文書を保管してください。", MsgBoxStyle.Exclamation, "アドイン翻訳")
            CreateFileClone = False
            Exit Function
        End If
        strGenbunFullName = DocOld.FullName
        strExtName = ""
        ' CreateFileNameEx gives the copy's name and also returns the extension through
        ' strExtName. The user confirms the full path before anything is written.
        strSaveName = CreateFileNameEx(strPath, strFile, strExtName)
        strMsg = "翻訳結果を以下のファイルに作成します。よろしいですか？" & vbCr & vbCr & "訳文ファイル: " & strPath & "\" & strSaveName
        If MsgBox(strMsg, vbQuestion + vbYesNo, "アドイン翻訳") = vbNo Then
            CreateFileClone = False
            Exit Function
        End If

        ' SaveAs gives the open document the copy's name; the original file is then opened again.
        DocOld.SaveAs(FileName:=strPath & "\" & strSaveName)
        If Err.Number <> 0 Then
            MsgBox("訳文ファイルの作成に失敗しました。", MsgBoxStyle.OkOnly, "アドイン翻訳")
            CreateFileClone = False
            Exit Function
        End If
        ' The Document object now stands for the copy, so it becomes DocNew, and the original is
        ' opened again as DocOld. DocNew is activated so Main's later oWord.ActiveDocument calls
        ' reach the copy.
        DocNew = DocOld
        DocOld = oWord.Documents.Open(FileName:=strGenbunFullName)
        DocNew.Activate()
        CreateFileClone = True
    End Function

    '***************************************************************************
    '* Function Name: Private Function TransTextBox() As Boolean
    '* Argument     : TBObj 翻訳対象のシェープ
    '* Return Value :                         ( True - Complete )
    '* Function     :                         テキストボックス内のテキストを翻訳
    '* Maintenance  :                         ( ERR )
    '***************************************************************************
    Private Function TransTextBox(ByVal TBObj As Object, ByVal TransKeikaDlg As COMJSV8_TransKeikaDlg) As Boolean
        ' Translates every paragraph of every text box with IsTBox set. Cancel is checked once per
        ' shape, as TransTables does per table; cancel or a failed paragraph returns False.
        On Error GoTo ErrorExit

        Dim objShape As Word.Shape

        For Each objShape In TBObj
            If bBatch = False Then
                Application.DoEvents()
                If TransKeikaDlg.bSelTransFlag = True Then
                    GoTo ErrorExit
                End If
            End If
            ' Only shapes of type msoTextBox are translated, using their TextFrame's text range;
            ' other shapes are passed over. In batch runs this loop makes no registry check and
            ' posts no progress.
            If objShape.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Then
                If TransParagraphs(objShape.TextFrame.TextRange, True, False) = False Then
                    GoTo ErrorExit
                End If
            End If
        Next

        TransTextBox = True
        Exit Function
ErrorExit:
        TransTextBox = False
    End Function

    '***************************************************************************
    '* Function Name: Private Function TransHeaderFooter() As Boolean
    '* Argument     :
    '* Return Value :                         ( True - Complete )
    '* Function     :                         ヘッダー・フッターのテキストを翻訳
    '* Maintenance  :                         ( ERR )
    '***************************************************************************
    Private Function TransHeaderFooter(ByVal TransKeikaDlg As COMJSV8_TransKeikaDlg) As Boolean
        ' Translates every paragraph of each section's headers and footers (primary, first page
        ' and even pages) with IsHorF set. Cancel is checked before each one; cancel or a failed
        ' paragraph returns False.
        On Error GoTo ErrorExit

        Dim wksSection As Word.Section
        Dim wksHF As Word.HeaderFooter
        Dim hfi As Integer

        For Each wksSection In oWord.ActiveDocument.Sections
            ' 1 to 3 are the headers, 4 to 6 the footers.
            For hfi = 1 To 6
                If bBatch = False Then
                    Application.DoEvents()
                    If TransKeikaDlg.bSelTransFlag = True Then
                        GoTo ErrorExit
                    End If
                End If
                If hfi <= 3 Then
                    wksHF = wksSection.Headers(hfi)
                Else
                    wksHF = wksSection.Footers(hfi - 3)
                End If
                ' Headers and footers whose Exists is False are skipped.
                If wksHF.Exists Then
                    If TransParagraphs(wksHF.Range, False, True) = False Then
                        GoTo ErrorExit
                    End If
                End If
            Next hfi
        Next

        TransHeaderFooter = True
        Exit Function
ErrorExit:
        TransHeaderFooter = False
    End Function

    ''' <summary>
    ''' Runs ATOneParagraphProc on each paragraph of a text box or header/footer range, re-reading
    ''' the count after each as the body loop in Main does. False when a paragraph fails.
    ''' </summary>
    Private Function TransParagraphs(ByVal TRange As Word.Range, ByVal IsTBox As Boolean, ByVal IsHorF As Boolean) As Boolean
        Dim twl As Long
        Dim W_Paras As Long
        Dim wksParaCnt As Integer

        W_Paras = TRange.Paragraphs.Count
        twl = 0
        While twl < W_Paras
            twl = twl + 1
            wksParaCnt = TRange.Paragraphs.Item(twl).Range.InlineShapes.Count
            ' The inline-shape count serves both as ShapeCount and, through the >= 1 test, as
            ' imgFlag. IsTable is always False here.
            If ATOneParagraphProc(TRange.Paragraphs.Item(twl), twl, wksParaCnt, 0, wksParaCnt >= 1, IsTBox, False, IsHorF) = False Then
                Return False
            End If
            W_Paras = TRange.Paragraphs.Count
        End While
        Return True
    End Function

    '***************************************************************************
    '* Function Name: Private Sub DoubleWindowDisp()
    '* Function     :                         原文と訳文を並べて表示
    '* Maintenance  :                         ( ERR )
    '***************************************************************************
    Private Sub DoubleWindowDisp()
        ' Shows the translated copy and the original side by side; the copy stays active.
        On Error Resume Next
        DocNew.Activate()
        ' Errors are ignored, so if either document cannot be reached, the windows are left as
        ' they are.
        oWord.Windows.CompareSideBySideWith(DocOld)
    End Sub

End Module
