' Translates the text of the active PowerPoint presentation in place through an external
' translation engine that exchanges text over the system clipboard. TransBook initialises the
' engine and, in interactive runs, may first switch to a saved copy made by CopyPasteAll. It then
' walks slides, shapes, group members and table cells. For each non-blank text it saves
' per-paragraph formatting, sends the text through the clipboard, writes the result back, restores
' the formatting and shrinks fonts until the text fits its pre-translation line count and widths.
' The module-level bBatch flag chooses between an interactive progress dialog and batch mode,
' where progress is posted to w_hWnd and a registry value can stop the run. Each return path makes
' the "Get" MutexTrans state call that pairs with the "Set" made on entry.
Option Strict Off
Option Explicit On
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports office = Microsoft.Office.Core
Module COMJSV8_TransPPBook
    Private iProgressPast As Long
    ''' <summary>
    ''' Slide count of the active presentation, used as the maximum for the dialog's progress bar or
    ''' sent as the batch progress maximum by PostMessage.
    ''' </summary>
    Private iProgressEnd As Long
    ''' <summary>
    ''' Set by callers before TransBook. True skips the copy and confirmation step and the dialog,
    ''' reports progress by PostMessage, polls the registry for a stop request on every slide, and
    ''' forces a Save of the active presentation at the end.
    ''' </summary>
    Public bBatch As Boolean
    '------------------------------------------------------------
    '   翻訳処理
    '------------------------------------------------------------
    Public Function TransBook() As Long
        ' TransBook returns -1 when engine initialisation fails or the copy or confirmation step
        ' is refused or cancelled. It returns 0 otherwise, including when the slide loop ends
        ' early through an engine failure, a runtime error, a cancel or a stop request.
        Dim dlgAssert As New COMJSV8_AssertDialog
        Dim bLangIDCheck As Boolean
        Dim okFlag As Boolean
        Dim valStr As String
        Dim sr As Integer
        Dim i As Integer
        Dim ret As Long
        Dim j As Integer
        Dim k As Integer
        ' Progress dialog whose bSelTransFlag is polled after each DoEvents as the user's cancel
        ' signal.
        Dim dlg As New COMJSV8_TransKeikaDlg
        ' cs holds a character code in the line-break scans, but the table branch reuses it as a
        ' character index in its language check.
        Dim cs As Integer
        Dim rowIndex As Integer
        Dim colIndex As Integer
        Dim paragraphCount As Integer
        Dim posEnd As Integer
        Dim bLineBreak As Boolean
        Dim bBlankText As Boolean
        Dim nParagraphLineCount As Integer
        Dim lines As Integer
        ' Pass counter that caps each font-shrinking loop at PF_SIZE_CHANGE_LOOP passes.
        Dim tim As Integer
        Dim ret2 As Long
        Dim sp As PowerPoint.Shape
        Dim strSaveFullName As String
        ' Errors from the first engine calls are ignored. Failure is read only from
        ' JSWordAppInitial's return value.
        On Error Resume Next
        ' The "Set" MutexTrans state call comes before initialisation. Every later exit, including
        ' the failure exit just below, makes the matching "Get" call with the same key.
        ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)

        ret2 = JSWordAppInitial(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 3, 4)
        ' A nonzero result aborts before any dialog is shown or anything is edited. This path
        ' makes only the MutexTrans call and does not call JSWordClose.
        If ret2 <> 0 Then
            ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
            TransBook = -1
            Exit Function
        End If
        ' Errors from here up to the slide loop, a refused copy and a cancel go to TransBookErr. That
        ' handler closes and returns -1 without saving.
        On Error GoTo TransBookErr
        valStr = ""
        ' Only interactive runs prepare the target. With bCreateBook the work moves to a saved
        ' copy; otherwise bDisplayAlert may show a confirmation. Batch runs edit the active
        ' presentation as it stands.
        If bBatch = False Then
            strSaveFullName = ""
            If regDataNew.bCreateBook = True Then
                ' CopyPasteAll returns False when the source was never saved, the user answers No
                ' or the copy cannot be written. Any of these aborts with -1 before any text is
                ' touched.
                If CopyPasteAll(strSaveFullName) = False Then
                    GoTo TransBookErr
                End If
            ElseIf regDataNew.bDisplayAlert = True Then
                ' This is a modal confirmation. A cancel is reported through the global gbCanceled
                ' and sends the run to TransBookErr with nothing edited.
                dlgAssert.ShowDialog()
                If gbCanceled = True Then
                    GoTo TransBookErr
                End If
            End If
        End If
        ' Cleared here so that only a cancel raised during this run stops the slide and table
        ' loops.
        dlg.bSelTransFlag = False
        If bBatch = False Then            '一括翻訳でもマクロからの起動でもない？
            iProgressEnd = oPPoint.ActivePresentation.Slides.Count
            ' Modeless Show, together with the DoEvents calls in the loops, keeps the dialog
            ' responsive. The bar runs from 0 to the slide count in steps of one, so while slide 3
            ' of 10 is processed it shows 3 of 10.
            dlg.Show()
            dlg.KeikaProgressBar.Minimum = 0
            dlg.KeikaProgressBar.Maximum = iProgressEnd
            dlg.KeikaProgressBar.Step = 1
            dlg.KeikaProgressBar.Visible = True
        Else
            iProgressEnd = oPPoint.ActivePresentation.Slides.Count
            ' In batch mode the maximum is posted once now and the current slide number on each
            ' iteration. Both use WM_USER + 30, and the wParam selector tells them apart.
            ret = PostMessage(w_hWnd, WM_USER + 30, OFF_MESS_PROGRESS_MAX, iProgressEnd)
        End If
        ' From here on a runtime error jumps to TransBook_err, the normal finish path. A mid-run
        ' failure therefore still saves when bCreateBook or bBatch is set, and returns 0.
        On Error GoTo TransBook_err
        ' For evaluates Slides.Count once at entry, and slides are processed strictly in order.
        For sr = 1 To oPPoint.ActivePresentation.Slides.Count
            If bBatch = False Then
                dlg.KeikaProgressBar.Value = sr
                dlg.KeikaProgressBar.Refresh()
                ' DoEvents lets the dialog process a cancel click. Exit For then leaves the slide
                ' loop and falls into TransBook_err, so slides already translated are kept.
                System.Windows.Forms.Application.DoEvents()
                If dlg.bSelTransFlag = True Then Exit For
            Else
                ' The setting is reread for every slide. Writing STOP to it ends the batch run
                ' before the next slide, through the same finish path as a normal end.
                okFlag = JL4RegReadString("FileTransGoSetting", valStr, HKEY_CURRENT_USER, "Software\Quatevel\ExciteOffice")
                If valStr = "STOP" Then Exit For
                ret = PostMessage(w_hWnd, WM_USER + 30, OFF_MESS_PROGRESS_POS, sr)
            End If
            'Slide
            With oPPoint.ActivePresentation.Slides.Item(sr)
                'Shape
                For i = 1 To .Shapes.Count
                    ' Embedded and linked OLE objects are skipped entirely, together with any text
                    ' or table inside them.
                    If .Shapes.Item(i).Type = office.MsoShapeType.msoEmbeddedOLEObject Or .Shapes.Item(i).Type = office.MsoShapeType.msoLinkedOLEObject Then GoTo NextShape_1
                    'Group
                    With .Shapes.Item(i)
                        ' Each group member is handled with the same logic as a top-level shape.
                        ' After the members, the group shape itself still falls through to the
                        ' WordArt, text frame and table checks below.
                        If .Type = office.MsoShapeType.msoGroup Then
                            'Groupの中のShape
                            For Each sp In .GroupItems
                                ' OLE members are skipped by jumping to NextShape_0, the end of
                                ' the member loop.
                                If sp.Type = office.MsoShapeType.msoEmbeddedOLEObject Or sp.Type = office.MsoShapeType.msoLinkedOLEObject Then GoTo NextShape_0
                                ' WordArt text is put on the clipboard as plain text, the engine
                                ' translates the clipboard in place, and the result is read back.
                                ' A return above 0 means success; any other value ends the whole
                                ' run through TransBook_err.
                                If sp.Type = office.MsoShapeType.msoTextEffect Then
                                    My.Computer.Clipboard.Clear()
                                    My.Computer.Clipboard.SetText(sp.TextEffect.Text)
                                    ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                    If ret > 0 Then
                                        sp.TextEffect.Text = My.Computer.Clipboard.GetText()
                                        My.Computer.Clipboard.Clear()
                                        ' Only the font name is switched to the target-language
                                        ' font, so the other WordArt formatting stays as it was.
                                        sp.TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    Else
                                        GoTo TransBook_err
                                    End If
                                    GoTo NextShape_0
                                ElseIf sp.HasTextFrame Then
                                    If sp.TextFrame.HasText Then
                                        ' Blank test: if every character has a code from 0 to 32
                                        ' (spaces, tabs, line and paragraph breaks), bBlankText
                                        ' stays True. A frame holding only two spaces and a
                                        ' paragraph break is therefore left untranslated.
                                        bBlankText = True
                                        For j = 1 To sp.TextFrame.TextRange.Length            '文字領域が全てスペース？
                                            If Asc(sp.TextFrame.TextRange.Characters(j, 1).Text) >= 0 And Asc(sp.TextFrame.TextRange.Characters(j, 1).Text) <= 32 Then
                                            Else
                                                bBlankText = False
                                            End If
                                        Next j
                                        If bBlankText = False Then                '文字領域がスペースでない？
                                            ' The line and paragraph counts are taken before
                                            ' translation. lines becomes the target for the shrink
                                            ' loop, and paragraphCount bounds the restore and
                                            ' shrink loops; the (-1, -1) arguments select every
                                            ' line or paragraph.
                                            lines = sp.TextFrame.TextRange.Lines(-1, -1).Count
                                            paragraphCount = sp.TextFrame.TextRange.Paragraphs(-1, -1).Count
                                            nParagraphLineCount = paragraphCount
                                            ' Replacing the text loses per-paragraph formatting,
                                            ' so the formatting of each paragraph's first
                                            ' character is saved, up to PARAGRAPHS_LINE_MAX
                                            ' paragraphs. Each paragraph's BoundWidth is kept as
                                            ' its width limit for the final shrink step.
                                            For j = 1 To paragraphCount
                                                If j > PARAGRAPHS_LINE_MAX Then Exit For
                                                FT_Array(j).Emboss = sp.TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Emboss
                                                FT_Array(j).Italic = sp.TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Italic
                                                FT_Array(j).Shadow = sp.TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Shadow
                                                FT_Array(j).Subscript = sp.TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Subscript
                                                FT_Array(j).Superscript = sp.TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Superscript
                                                FT_Array(j).Underline = sp.TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Underline
                                                FT_Array(j).Size = sp.TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Size
                                                FT_Array(j).Color = sp.TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Color.RGB
                                                nParagraphLineWidth(j) = sp.TextFrame.TextRange.Paragraphs(j, -1).BoundWidth
                                            Next j
                                            ' Scans for a vertical tab (code 11, PowerPoint's
                                            ' in-paragraph line break) as the last character of
                                            ' any line. posEnd is the line's length, so
                                            ' Characters(posEnd, 1) is that character, and the
                                            ' first hit jumps to ShapeWk with bLineBreak True.
                                            bLineBreak = False
                                            For j = 1 To sp.TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                For k = 1 To sp.TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count
                                                    posEnd = sp.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                    cs = Asc(sp.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(posEnd, 1).Text)
                                                    If cs = 11 Then
                                                        bLineBreak = True
                                                        GoTo ShapeWk
                                                    End If
                                                Next k
                                            Next j
ShapeWk:
                                            ' With manual line breaks, each line is translated on
                                            ' its own so the breaks survive. The walk goes from
                                            ' the last paragraph and line backwards, so pasting a
                                            ' longer or shorter translation does not shift the
                                            ' indexes still to be visited.
                                            If bLineBreak = True Then
                                                For j = sp.TextFrame.TextRange.Paragraphs(-1, -1).Count To 1 Step -1
                                                    For k = sp.TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count To 1 Step -1
                                                        posEnd = sp.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                        cs = Asc(sp.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(posEnd, 1).Text)
                                                        ' A trailing carriage return, vertical tab or line
                                                        ' feed is left out of the copied range. A line of
                                                        ' "Hello" plus a break copies 5 characters, and a
                                                        ' line holding only a break drops to 0 and is
                                                        ' skipped.
                                                        If cs = 13 Or cs = 11 Or cs = 10 Then
                                                            posEnd = posEnd - 1
                                                        End If
                                                        If posEnd > 0 Then
                                                            ' The ClipTransInvoke state is set before each Copy
                                                            ' and clipboard translation. Paste then replaces
                                                            ' exactly the characters that were copied, and the
                                                            ' clipboard is cleared after each line.
                                                            ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                            sp.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, posEnd).Copy()
                                                            ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                            If ret > 0 Then
                                                                sp.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, posEnd).Paste()
                                                                My.Computer.Clipboard.Clear()
                                                            Else
                                                                GoTo TransBook_err
                                                            End If
                                                        End If
                                                    Next k
                                                Next j
                                            Else
                                                ' Without manual breaks the whole frame goes through
                                                ' the clipboard once, and the translated plain text
                                                ' is assigned over it. That resets character
                                                ' formatting, which is why the saved FT_Array values
                                                ' are reapplied below.
                                                ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                sp.TextFrame.TextRange.Copy()
                                                ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                If ret > 0 Then
                                                    sp.TextFrame.TextRange.Text = My.Computer.Clipboard.GetText()
                                                    My.Computer.Clipboard.Clear()
                                                Else
                                                    GoTo TransBook_err
                                                End If
                                            End If
                                            ' The result is tagged with the target language ID. If
                                            ' L_Select ends in "1", the target font goes into the
                                            ' ASCII font slot; otherwise it goes into the East
                                            ' Asian slot.
                                            sp.TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                            If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "1" Then
                                                sp.TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                            Else
                                                sp.TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                            End If
                                            ' Saved formatting is restored paragraph by paragraph.
                                            ' k = j within the cap, and paragraphs beyond
                                            ' PARAGRAPHS_LINE_MAX reuse the last saved entry, so
                                            ' with 3 paragraphs and a larger cap each paragraph
                                            ' gets back its own first-character formatting.
                                            For j = 1 To paragraphCount
                                                If j <= PARAGRAPHS_LINE_MAX Then
                                                    If j > nParagraphLineCount Then
                                                        k = nParagraphLineCount
                                                    Else
                                                        k = j
                                                    End If
                                                Else
                                                    k = PARAGRAPHS_LINE_MAX
                                                End If
                                                sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Emboss = FT_Array(k).Emboss
                                                sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Italic = FT_Array(k).Italic
                                                sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Shadow = FT_Array(k).Shadow
                                                sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Subscript = FT_Array(k).Subscript
                                                sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Superscript = FT_Array(k).Superscript
                                                sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Underline = FT_Array(k).Underline
                                                sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Size = FT_Array(k).Size
                                                sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Color.RGB = FT_Array(k).Color
                                            Next j
                                            '' 見つかったパラグラフをコントロール幅に収める（はみ出ないように）
                                            If lines < sp.TextFrame.TextRange.Lines(-1, -1).Count Then
                                                ' If translation added lines (for example 2 lines
                                                ' became 3), each paragraph's font drops 1 point per
                                                ' pass, but only while it is above
                                                ' PARAGRAPHS_FONT_MIN. This repeats until the line
                                                ' count is back to the pre-translation count or
                                                ' PF_SIZE_CHANGE_LOOP passes have run; at 18 pt,
                                                ' pass 1 gives 17 pt, then the lines are recounted.
                                                tim = 1
                                                Do Until lines >= sp.TextFrame.TextRange.Lines(-1, -1).Count
                                                    If tim > PF_SIZE_CHANGE_LOOP Then Exit Do
                                                    For j = 1 To paragraphCount
                                                        If sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                            sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Size = sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Size - 1
                                                        End If
                                                    Next j
                                                    tim = tim + 1
                                                Loop
                                            End If
                                            ' Next, each of the first PARAGRAPHS_LINE_MAX
                                            ' paragraphs that is now wider than its saved
                                            ' BoundWidth is shrunk on its own. It loses 1 point
                                            ' per pass, under the same floor and the same pass
                                            ' limit.
                                            For j = 1 To sp.TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                If j > PARAGRAPHS_LINE_MAX Then Exit For
                                                If sp.TextFrame.TextRange.Paragraphs(j, -1).BoundWidth > nParagraphLineWidth(j) Then
                                                    tim = 1
                                                    Do Until sp.TextFrame.TextRange.Paragraphs(j, -1).BoundWidth <= nParagraphLineWidth(j)
                                                        If tim > PF_SIZE_CHANGE_LOOP Then Exit Do
                                                        If sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                            sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Size = sp.TextFrame.TextRange.Paragraphs(j, -1).Font.Size - 1
                                                        End If
                                                        tim = tim + 1
                                                    Loop
                                                End If
                                            Next j
                                        End If
                                    End If
                                End If
' Reached after each group member, whether it was translated, found blank or skipped as OLE.
NextShape_0:
                            Next sp
                        End If
                        ' Top-level WordArt is handled exactly like WordArt inside a group. GoTo
                        ' NextShape then skips the table check for this shape.
                        If .Type = office.MsoShapeType.msoTextEffect Then
                            My.Computer.Clipboard.Clear()
                            My.Computer.Clipboard.SetText(.TextEffect.Text)
                            ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                            If ret > 0 Then
                                .TextEffect.Text = My.Computer.Clipboard.GetText()
                                My.Computer.Clipboard.Clear()
                                .TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                            Else
                                GoTo TransBook_err
                            End If
                            GoTo NextShape
                        ' A top-level text frame goes through the same sequence as a group member:
                        ' blank test, save formatting, break scan, translation, language and font
                        ' tagging, restore and shrink.
                        ElseIf .HasTextFrame Then
                            If .TextFrame.HasText Then
                                bBlankText = True
                                For j = 1 To .TextFrame.TextRange.Length            '文字領域が全てスペース？
                                    If Asc(.TextFrame.TextRange.Characters(j, 1).Text) >= 0 And Asc(.TextFrame.TextRange.Characters(j, 1).Text) <= 32 Then
                                    Else
                                        bBlankText = False
                                    End If
                                Next j
                                If bBlankText = False Then                '文字領域がスペースでない？
                                    lines = .TextFrame.TextRange.Lines(-1, -1).Count
                                    paragraphCount = .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                    nParagraphLineCount = paragraphCount
                                    For j = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                        If j > PARAGRAPHS_LINE_MAX Then Exit For
                                        FT_Array(j).Emboss = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Emboss
                                        FT_Array(j).Italic = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Italic
                                        FT_Array(j).Shadow = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Shadow
                                        FT_Array(j).Subscript = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Subscript
                                        FT_Array(j).Superscript = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Superscript
                                        FT_Array(j).Underline = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Underline
                                        FT_Array(j).Size = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Size
                                        FT_Array(j).Color = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Color.RGB
                                        nParagraphLineWidth(j) = .TextFrame.TextRange.Paragraphs(j, -1).BoundWidth
                                    Next j
                                    bLineBreak = False
                                    For j = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                        For k = 1 To .TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count
                                            posEnd = .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                            cs = Asc(.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(posEnd, 1).Text)
                                            If cs = 11 Then
                                                bLineBreak = True
                                                GoTo Shape1Wk
                                            End If
                                        Next k
                                    Next j
Shape1Wk:
                                    If bLineBreak = True Then
                                        For j = .TextFrame.TextRange.Paragraphs(-1, -1).Count To 1 Step -1
                                            For k = .TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count To 1 Step -1
                                                posEnd = .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                cs = Asc(.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(posEnd, 1).Text)
                                                If cs = 13 Or cs = 11 Or cs = 10 Then
                                                    posEnd = posEnd - 1
                                                End If
                                                If posEnd > 0 Then
                                                    ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                    .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, posEnd).Copy()
                                                    ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                    If ret > 0 Then
                                                        .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, posEnd).Paste()
                                                        My.Computer.Clipboard.Clear()
                                                    Else
                                                        GoTo TransBook_err
                                                    End If
                                                End If
                                            Next k
                                        Next j
                                    Else
                                        ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                        .TextFrame.TextRange.Copy()
                                        ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                        If ret > 0 Then
                                            .TextFrame.TextRange.Text = My.Computer.Clipboard.GetText()
                                            My.Computer.Clipboard.Clear()
                                        Else
                                            GoTo TransBook_err
                                        End If
                                    End If
                                    .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                    If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "1" Then
                                        .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    Else
                                        .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    End If
                                    ' Here the loop bound is the paragraph count after
                                    ' translation. If the translation has more paragraphs than
                                    ' nParagraphLineCount, the extra ones within the cap reuse the
                                    ' last saved entry: 2 paragraphs before and 3 after gives
                                    ' paragraph 3 the formatting of FT_Array(2).
                                    For j = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                        If j <= PARAGRAPHS_LINE_MAX Then
                                            If j > nParagraphLineCount Then
                                                k = nParagraphLineCount
                                            Else
                                                k = j
                                            End If
                                        Else
                                            k = PARAGRAPHS_LINE_MAX
                                        End If
                                        .TextFrame.TextRange.Paragraphs(j, -1).Font.Emboss = FT_Array(k).Emboss
                                        .TextFrame.TextRange.Paragraphs(j, -1).Font.Italic = FT_Array(k).Italic
                                        .TextFrame.TextRange.Paragraphs(j, -1).Font.Shadow = FT_Array(k).Shadow
                                        .TextFrame.TextRange.Paragraphs(j, -1).Font.Subscript = FT_Array(k).Subscript
                                        .TextFrame.TextRange.Paragraphs(j, -1).Font.Superscript = FT_Array(k).Superscript
                                        .TextFrame.TextRange.Paragraphs(j, -1).Font.Underline = FT_Array(k).Underline
                                        .TextFrame.TextRange.Paragraphs(j, -1).Font.Size = FT_Array(k).Size
                                        .TextFrame.TextRange.Paragraphs(j, -1).Font.Color.RGB = FT_Array(k).Color
                                    Next j
                                    '' 見つかったパラグラフをコントロール幅に収める（はみ出ないように）
                                    If lines < .TextFrame.TextRange.Lines(-1, -1).Count Then
                                        tim = 1
                                        Do Until lines >= .TextFrame.TextRange.Lines(-1, -1).Count
                                            If tim > PF_SIZE_CHANGE_LOOP Then Exit Do
                                            For j = 1 To paragraphCount
                                                If .TextFrame.TextRange.Paragraphs(j, -1).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                    .TextFrame.TextRange.Paragraphs(j, -1).Font.Size = .TextFrame.TextRange.Paragraphs(j, -1).Font.Size - 1
                                                End If
                                            Next j
                                            tim = tim + 1
                                        Loop
                                    End If
                                    For j = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                        If j > PARAGRAPHS_LINE_MAX Then Exit For
                                        If .TextFrame.TextRange.Paragraphs(j, -1).BoundWidth > nParagraphLineWidth(j) Then
                                            tim = 1
                                            Do Until .TextFrame.TextRange.Paragraphs(j, -1).BoundWidth <= nParagraphLineWidth(j)
                                                If tim > PF_SIZE_CHANGE_LOOP Then Exit Do
                                                If .TextFrame.TextRange.Paragraphs(j, -1).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                    .TextFrame.TextRange.Paragraphs(j, -1).Font.Size = .TextFrame.TextRange.Paragraphs(j, -1).Font.Size - 1
                                                End If
                                                tim = tim + 1
                                            Loop
                                        End If
                                    Next j
                                End If
                            End If
                        ElseIf .HasTable Then
                            ' Tables are walked column by column and, inside each column, row by
                            ' row. Each cell's Shape is treated like a text frame.
                            For colIndex = 1 To .Table.Columns.Count
                                For rowIndex = 1 To .Table.Rows.Count
                                    ' Interactive runs pump messages on every cell so a long table
                                    ' can be cancelled. A cancel here jumps straight to
                                    ' TransBook_err instead of finishing the slide.
                                    If bBatch = False Then
                                        System.Windows.Forms.Application.DoEvents()            ''実行中にユーザインターフェースが使えるようにする
                                        If dlg.bSelTransFlag = True Then GoTo TransBook_err
                                    End If
                                    With .Table.Cell(rowIndex, colIndex).Shape
                                        'Table
                                        If .HasTextFrame Then
                                            If .TextFrame.HasText Then
                                                ' A cell is skipped if any of its characters already
                                                ' carries the target language ID, which this routine
                                                ' sets after translating a cell, so a second pass
                                                ' leaves such cells alone. When the target ID is
                                                ' &H409 the check is not made, and every non-blank
                                                ' cell is translated.
                                                bLangIDCheck = False
                                                If L_Select_LangID(regDataNew.nCJJC_Sel) <> &H409 Then
                                                    For cs = 1 To .TextFrame.TextRange.Characters(-1, -1).Count
                                                        If .TextFrame.TextRange.Characters(cs, -1).LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel) Then
                                                            bLangIDCheck = True
                                                        End If
                                                    Next
                                                End If
                                                If bLangIDCheck = False Then
                                                    bBlankText = True
                                                    For j = 1 To .TextFrame.TextRange.Length            '文字領域が全てスペース？
                                                        If Asc(.TextFrame.TextRange.Characters(j, 1).Text) >= 0 And Asc(.TextFrame.TextRange.Characters(j, 1).Text) <= 32 Then
                                                        Else
                                                            bBlankText = False
                                                        End If
                                                    Next j
                                                    If bBlankText = False Then                '文字領域がスペースでない？
                                                        ' Cell text gets the same pre-translation line,
                                                        ' paragraph, formatting and width capture as a
                                                        ' shape's text frame.
                                                        lines = .TextFrame.TextRange.Lines(-1, -1).Count
                                                        paragraphCount = .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                        nParagraphLineCount = paragraphCount
                                                        For j = 1 To paragraphCount
                                                            If j > PARAGRAPHS_LINE_MAX Then Exit For
                                                            FT_Array(j).Emboss = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Emboss
                                                            FT_Array(j).Italic = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Italic
                                                            FT_Array(j).Shadow = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Shadow
                                                            FT_Array(j).Subscript = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Subscript
                                                            FT_Array(j).Superscript = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Superscript
                                                            FT_Array(j).Underline = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Underline
                                                            FT_Array(j).Size = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Size
                                                            FT_Array(j).Color = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Color.RGB
                                                            nParagraphLineWidth(j) = .TextFrame.TextRange.Paragraphs(j, -1).BoundWidth
                                                        Next j
                                                        bLineBreak = False
                                                        For j = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                            For k = 1 To .TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count
                                                                posEnd = .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                                cs = Asc(.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(posEnd, 1).Text)
                                                                If cs = 11 Then
                                                                    bLineBreak = True
                                                                    GoTo Shape2Wk
                                                                End If
                                                            Next k
                                                        Next j
Shape2Wk:
                                                        ' Lines with manual breaks are translated backwards
                                                        ' one by one, as in the shape branches, so earlier
                                                        ' indexes stay valid after each paste.
                                                        If bLineBreak = True Then
                                                            For j = .TextFrame.TextRange.Paragraphs(-1, -1).Count To 1 Step -1
                                                                For k = .TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count To 1 Step -1
                                                                    posEnd = .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                                    cs = Asc(.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(posEnd, 1).Text)
                                                                    If cs = 13 Or cs = 11 Or cs = 10 Then
                                                                        posEnd = posEnd - 1
                                                                    End If
                                                                    If posEnd > 0 Then
                                                                        ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                                        .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, posEnd).Copy()
                                                                        ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                                        If ret > 0 Then
                                                                            .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, posEnd).Paste()
                                                                            My.Computer.Clipboard.Clear()
                                                                        Else
                                                                            GoTo TransBook_err
                                                                        End If
                                                                    End If
                                                                Next k
                                                            Next j
                                                        Else
                                                            ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                            ' Unlike the shape branches, the whole cell range is
                                                            ' replaced by pasting the clipboard rather than
                                                            ' assigning its text. The saved formatting is still
                                                            ' reapplied afterwards.
                                                            .TextFrame.TextRange.Copy()
                                                            ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                            If ret > 0 Then
                                                                .TextFrame.TextRange.Paste()
                                                                My.Computer.Clipboard.Clear()
                                                            Else
                                                                GoTo TransBook_err
                                                            End If
                                                        End If
                                                        ' Tagging the cell with the target language is what
                                                        ' makes the check at the top of this branch skip it
                                                        ' later.
                                                        .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                                        If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "1" Then
                                                            .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                        Else
                                                            .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                        End If
                                                        ' The restore loop is bounded by the pre-translation
                                                        ' paragraph count, which equals nParagraphLineCount
                                                        ' here, so only the cap branch can change k.
                                                        For j = 1 To paragraphCount
                                                            If j <= PARAGRAPHS_LINE_MAX Then
                                                                If j > nParagraphLineCount Then
                                                                    k = nParagraphLineCount
                                                                Else
                                                                    k = j
                                                                End If
                                                            Else
                                                                k = PARAGRAPHS_LINE_MAX
                                                            End If
                                                            .TextFrame.TextRange.Paragraphs(j, -1).Font.Emboss = FT_Array(k).Emboss
                                                            .TextFrame.TextRange.Paragraphs(j, -1).Font.Italic = FT_Array(k).Italic
                                                            .TextFrame.TextRange.Paragraphs(j, -1).Font.Shadow = FT_Array(k).Shadow
                                                            .TextFrame.TextRange.Paragraphs(j, -1).Font.Subscript = FT_Array(k).Subscript
                                                            .TextFrame.TextRange.Paragraphs(j, -1).Font.Superscript = FT_Array(k).Superscript
                                                            .TextFrame.TextRange.Paragraphs(j, -1).Font.Underline = FT_Array(k).Underline
                                                            .TextFrame.TextRange.Paragraphs(j, -1).Font.Size = FT_Array(k).Size
                                                            .TextFrame.TextRange.Paragraphs(j, -1).Font.Color.RGB = FT_Array(k).Color
                                                        Next j
                                                        '' 見つかったパラグラフをコントロール幅に収める（はみ出ないように）
                                                        If lines < .TextFrame.TextRange.Lines(-1, -1).Count Then
                                                            tim = 1
                                                            Do Until lines >= .TextFrame.TextRange.Lines(-1, -1).Count
                                                                If tim > PF_SIZE_CHANGE_LOOP Then Exit Do
                                                                For j = 1 To paragraphCount
                                                                    If .TextFrame.TextRange.Paragraphs(j, -1).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                                        .TextFrame.TextRange.Paragraphs(j, -1).Font.Size = .TextFrame.TextRange.Paragraphs(j, -1).Font.Size - 1
                                                                    End If
                                                                Next j
                                                                tim = tim + 1
                                                            Loop
                                                        End If
                                                        ' Per-paragraph width shrinking for the cell,
                                                        ' against the widths saved before translation.
                                                        For j = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                            If j > PARAGRAPHS_LINE_MAX Then Exit For
                                                            If .TextFrame.TextRange.Paragraphs(j, -1).BoundWidth > nParagraphLineWidth(j) Then
                                                                tim = 1
                                                                Do Until .TextFrame.TextRange.Paragraphs(j, -1).BoundWidth <= nParagraphLineWidth(j)
                                                                    If tim > PF_SIZE_CHANGE_LOOP Then Exit Do
                                                                    If .TextFrame.TextRange.Paragraphs(j, -1).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                                        .TextFrame.TextRange.Paragraphs(j, -1).Font.Size = .TextFrame.TextRange.Paragraphs(j, -1).Font.Size - 1
                                                                    End If
                                                                    tim = tim + 1
                                                                Loop
                                                            End If
                                                        Next j
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End With
                                Next
                            Next
                        End If
' Reached after each top-level shape that is not OLE, including WordArt, which jumps here
' directly.
NextShape:
                    End With
' OLE shapes jump here, past the shape's With block, to the next shape index.
NextShape_1:
                Next i
            End With
        Next sr
' This is both the normal finish and the target of every GoTo TransBook_err. An engine failure, a
' cancel, a stop request and a runtime error in the loop all end here and return 0.
TransBook_err:
        ' The active presentation is saved only when bCreateBook or bBatch is set. Otherwise the
        ' translated text stays unsaved in the open presentation.
        If regDataNew.bCreateBook = True Or bBatch = True Then                 '訳文ファイルを保存
            oPPoint.ActivePresentation.Save()
        End If
        ' The engine is closed and the "Get" MutexTrans call is made before the dialog is
        ' dismissed, so the order matches the setup done on entry.
        ret = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
        ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
        ' Only interactive runs showed the dialog, so only they hide its bar and call Atoshimatu.
        If bBatch = False Then
            dlg.KeikaProgressBar.Visible = False
            dlg.Atoshimatu()
        End If
        TransBook = 0
        Exit Function
TransBookErr:
        ' Setup failure or cancel: the engine is closed and the state released, and nothing is saved.
        ret = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
        ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
        TransBook = -1
        Exit Function
    End Function
    '------------------------------------------------------------
    '   翻訳書面：開始
    '------------------------------------------------------------
    Private Function CopyPasteAll(ByVal strSaveFullName As String) As Boolean
        ' CopyPasteAll returns True only when a copy of the active presentation was saved beside
        ' it and opened. On Error Resume Next makes a SaveCopyAs failure visible through
        ' Err.Number instead of raising.
        On Error Resume Next
        Dim strPath As String
        Dim strFile As String
        Dim strMsg As String
        Dim strBufFileName As String
        '実行前に現在開いているブックを違う名前で保存し、その保存されたファイルを開く
        strPath = oPPoint.ActiveWindow.Presentation.Path                    'ディレクトリパス取得
        strFile = oPPoint.ActiveWindow.Presentation.Name                      'ファイル名取得
        If strPath = "" Or strFile = "" Then                            'ブックが保存されていない場合
            MsgBox("翻訳を実行する前に現在の文書を保管してください。", MsgBoxStyle.Exclamation, "アドイン翻訳")
            CopyPasteAll = False
            Exit Function
        End If
        ' The copy goes into the source's folder under the name CreateFileNameEx builds from that
        ' folder and the current file name. The full path is shown for confirmation, and answering
        ' No returns False.
        strBufFileName = CreateFileNameEx(strPath, strFile)
        strSaveFullName = strPath & "\" & strBufFileName
        strMsg = "翻訳結果を以下のファイルに作成します。よろしいですか？" & vbCr & vbCr & "訳文ファイル: " & strSaveFullName


        If MsgBox(strMsg, vbQuestion + vbYesNo, "アドイン翻訳") = vbNo Then
            CopyPasteAll = False
            Exit Function
        End If

        ' SaveCopyAs writes the copy while the open presentation stays bound to its own file. Any
        ' error it raises is suppressed by Resume Next and tested just below.
        oPPoint.ActivePresentation.SaveCopyAs(strSaveFullName, PowerPoint.PpSaveAsFileType.ppSaveAsDefault, office.MsoTriState.msoTriStateMixed)
        If Err.Number <> 0 Then
            MsgBox("訳文ファイルの作成に失敗しました。", MsgBoxStyle.OkOnly, "アドイン翻訳")
            CopyPasteAll = False
            Exit Function
        End If
        ' The copy is opened writable and titled, with a window (msoTrue), and the slide loop then
        ' works on ActivePresentation. The result of Open is not checked, so only the
        ' unsaved-source, No and SaveCopyAs cases return False.
        oPPoint.Presentations.Open(strSaveFullName, office.MsoTriState.msoFalse, office.MsoTriState.msoFalse, office.MsoTriState.msoTrue)
        CopyPasteAll = True
    End Function

End Module
