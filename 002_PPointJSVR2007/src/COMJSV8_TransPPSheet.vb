' Translates the text on the slide selected in PowerPoint one shape at a time: each piece of text
' goes through the clipboard to an external translation call, and the result is written back in
' place. TransSheet starts the engine under a "MutexTrans" state. It may call CopyPaste to work on
' a saved copy that holds only the current slide, then walks the slide's shapes, group items and
' table cells while a modeless progress dialog can cancel the run. For each text frame it saves
' per-paragraph font attributes and widths in FT_Array and nParagraphLineWidth, restores them
' after translation, and shrinks font sizes when the result needs more lines or width. Once the
' engine has started, both exits close it, make the "Get" state call on "MutexTrans" and close the
' progress dialog, but only the 0 exit saves the copy.
Imports System
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports Office = Microsoft.Office.Core

Module COMJSV8_TransPPSheet

    ''' <summary>
    ''' Returns 0 when the walk over the slide finishes, is cancelled from the progress dialog or
    ''' stops on a runtime error. Returns -1 when the engine start fails, the copy or warning step
    ''' stops the run, or a clipboard translation reports failure. It relies on shared state outside
    ''' this function: oPPoint, w_hWnd, regDataNew, gbCanceled, FT_Array and nParagraphLineWidth.
    ''' </summary>
    Public Function TransSheet() As Long

        ' The progress dialog is shown modeless; its bSelTransFlag is polled before each shape and
        ' each table cell as the cancel signal, and Atoshimatu is called on it at both exits after
        ' the engine start.
        Dim objKeikaDlg As New COMJSV8_TransKeikaDlg
        ' Shown only when no separate copy is made and bDisplayAlert is set; its answer is read
        ' from gbCanceled right after it closes.
        Dim objAssertDialog As New COMJSV8_AssertDialog        'アドイン終了アサートダイアログ表示用
        ' ret is reused for the engine start, every translation call and the close; the start
        ' value decides the early return and each translation value decides whether the run goes
        ' on.
        Dim ret As Long
        Dim i As Integer
        Dim j As Integer
        ' k picks which saved paragraph format is put back on a translated paragraph; in the table
        ' branch m takes that role because the cell position already uses w and r.
        Dim k As Integer
        Dim l As Integer
        Dim m As Integer
        Dim u As Integer
        Dim w As Integer
        ' The line and paragraph counts are captured before translation and compared with the live
        ' counts afterward to decide how far to shrink the text.
        Dim nLineBreakCount As Integer
        Dim nParagraphLineCount As Integer
        Dim nChar As Integer
        Dim nChar2 As Integer
        Dim bLangIDCheck As Boolean
        Dim bAlphaNumSymbolsFlag As Boolean
        ' True when some line ends in a vertical tab (code 11), PowerPoint's soft line break
        ' inside a paragraph; it switches translation from one call per frame to one call per
        ' line.
        Dim bCharLastPartLineBreak As Boolean
        Dim strSaveFullName As String
        Dim cell As PowerPoint.Shape
        ' R is the same variable as the lowercase r used for table rows, since Visual Basic names
        ' are not case-sensitive.
        Dim R As Integer
        Dim ret2 As Long

        ' The "Set" of "MutexTrans" comes first, and every later exit makes the matching "Get"
        ' call with 0; errors from these two calls are passed over here.
        On Error Resume Next
        '////////////////////////////////////ature0020
        ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)
        '////////////////////////////////////end0020
        ret = JSWordAppInitial(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 3, 4)    '20091201 add
        ' A nonzero start result ends the run with -1 after the "MutexTrans" state call only;
        ' JSWordClose and the progress dialog, which is not shown yet, are not touched on this
        ' path.
        If ret <> 0 Then
            '////////////////////////////////////ature0020
            ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
            '////////////////////////////////////end0020
            Return -1
        End If
        ' An error while creating the copy or showing the dialog, a refused copy and a cancel end at
        ' ender, which returns -1.
        On Error GoTo ender
        ' CopyPaste takes this ByVal, so the path it builds stays inside CopyPaste; the copy is
        ' reached afterwards as the active presentation.
        strSaveFullName = ""
        ' With bCreateSheet the run works on a saved copy that holds only the current slide;
        ' otherwise the open presentation is changed in place.
        If regDataNew.bCreateSheet Then
            If CopyPaste(strSaveFullName) = False Then
                GoTo ender
            End If
        Else       '片面翻訳モード
            ' In the in-place mode the warning, when enabled, lets the user stop before any shape
            ' is changed; a cancel goes to ender and returns -1.
            If regDataNew.bDisplayAlert Then
                objAssertDialog.ShowDialog()
                If gbCanceled Then
                    GoTo ender
                End If
            End If
        End If

        ' The cancel flag starts False, and the walk below leaves for GSOuter as soon as the
        ' dialog sets it.
        objKeikaDlg.bSelTransFlag = False
        ' Show rather than ShowDialog keeps the loop running while the dialog is open; the
        ' DoEvents calls let it repaint and take the cancel click.
        objKeikaDlg.Show()

        ' From here any runtime error jumps to GSerror, which is the same point as GSOuter, so an
        ' error mid-slide ends the run like a finish: the engine is closed, the copy is saved when
        ' bCreateSheet is set, and 0 is returned.
        On Error GoTo GSerror

        ' Only the slide holding the active window's selection is processed; after CopyPaste has
        ' opened the copy with a window, the active presentation is that copy.
        With oPPoint.ActivePresentation.Slides(oPPoint.ActiveWindow.Selection.SlideRange.SlideIndex)
            ' Shapes are visited by index from 1 to the count taken when the loop starts.
            For i = 1 To .Shapes.Count
                ' DoEvents before each shape lets the progress dialog handle a cancel click, which
                ' is read on the next line.
                System.Windows.Forms.Application.DoEvents()
                If objKeikaDlg.bSelTransFlag Then
                    GoTo GSOuter
                End If
                ' Embedded and linked OLE objects are skipped through the empty Then branch;
                ' everything else goes on to the checks below.
                If (.Shapes(i).Type = Office.MsoShapeType.msoEmbeddedOLEObject) Or (.Shapes(i).Type = Office.MsoShapeType.msoLinkedOLEObject) Then
                Else


                    With .Shapes(i)
                        ' Each item of a group is handled like a top-level shape, except
                        ' that tables inside a group get no handling.
                        If .Type = Office.MsoShapeType.msoGroup Then

                            ' Items are reached through GroupItems without ungrouping, so each
                            ' translated item keeps its place in the group.
                            For Each cell In .GroupItems
                                If (cell.Type = Office.MsoShapeType.msoEmbeddedOLEObject) Or (cell.Type = Office.MsoShapeType.msoLinkedOLEObject) Then
                                Else

                                    ' WordArt: its plain text is placed on the
                                    ' clipboard for the engine, and the result is read back from
                                    ' the clipboard.
                                    If cell.Type = Office.MsoShapeType.msoTextEffect Then

                                        ' The clipboard is cleared before SetText and again after
                                        ' the result is read, so one shape's text is not left
                                        ' there for the next.
                                        My.Computer.Clipboard.Clear()
                                        My.Computer.Clipboard.SetText(cell.TextEffect.Text)
                                        ' Unlike the text-frame branches, no "ClipTransInvoke"
                                        ' state is set before this call, and the text goes onto
                                        ' the clipboard as plain text through SetText instead of
                                        ' through Copy.
                                        ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)    '20091201 add
                                        ' Only a result above zero counts as success. Any other
                                        ' value stops the run at TransFailed, without saving the copy.
                                        If ret > 0 Then
                                            ' The result is read back as plain text, so WordArt
                                            ' keeps its effect settings and only its words change.
                                            cell.TextEffect.Text = My.Computer.Clipboard.GetText
                                            My.Computer.Clipboard.Clear()
                                            ' WordArt takes a single font name, so
                                            ' L_Select_Font(..., 1) replaces it outright; no size
                                            ' or attribute restoring is done for WordArt.
                                            cell.TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                        Else
                                            GoTo TransFailed
                                        End If
                                    ElseIf cell.HasTextFrame Then
                                        If cell.TextFrame.HasText Then
                                            ' The flag starts True and is cleared by any character
                                            ' whose Asc value lies outside 0 to 32, so a frame
                                            ' made only of spaces and control characters such as
                                            ' paragraph marks is left as it is. Asc can give
                                            ' negative values for double-byte characters, so the
                                            ' lower bound keeps them from counting as blank.
                                            bAlphaNumSymbolsFlag = True                 '20100308 tuika for Symbols
                                            For j = 1 To cell.TextFrame.TextRange.Length
                                                ' Example: " " followed by a paragraph mark gives 32
                                                ' and 13, and the frame is skipped; any letter such
                                                ' as "A" (65) clears the flag.
                                                If ((0 <= Asc(cell.TextFrame.TextRange.Characters(j, 1).Text)) And (Asc(cell.TextFrame.TextRange.Characters(j, 1).Text) <= 32)) Then
                                                Else
                                                    bAlphaNumSymbolsFlag = False
                                                End If
                                            Next j
                                            ' A blank frame keeps its text, language ID, fonts and
                                            ' sizes untouched, since everything below sits in the
                                            ' Else branch.
                                            If bAlphaNumSymbolsFlag = True Then
                                            Else

                                                '20101002 チェック
                                                nLineBreakCount = cell.TextFrame.TextRange.Lines(, ).Count          '行頭数１を取得
                                                ' The paragraph count later limits the shrink passes
                                                ' and serves as the fallback index when translation
                                                ' produces more paragraphs than before.
                                                nParagraphLineCount = cell.TextFrame.TextRange.Paragraphs(, ).Count      '段落数を取得
                                                ' Up to PARAGRAPHS_LINE_MAX paragraphs, the format
                                                ' of each paragraph's first character and the
                                                ' paragraph's width are stored by paragraph index;
                                                ' both arrays are shared across frames and
                                                ' overwritten for each one.
                                                For j = 1 To cell.TextFrame.TextRange.Paragraphs(, ).Count
                                                    If j > PARAGRAPHS_LINE_MAX Then
                                                        Exit For
                                                    Else
                                                        ' Only the first character is sampled, so a
                                                        ' paragraph with mixed formatting comes back in that
                                                        ' one character's format.
                                                        FT_Array(j).Emboss = cell.TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Emboss
                                                        FT_Array(j).Italic = cell.TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Italic
                                                        FT_Array(j).Shadow = cell.TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Shadow
                                                        FT_Array(j).Subscript = cell.TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Subscript
                                                        FT_Array(j).Superscript = cell.TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Superscript
                                                        FT_Array(j).Underline = cell.TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Underline
                                                        FT_Array(j).Size = cell.TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Size
                                                        ' Color is stored and put back as a plain RGB value.
                                                        FT_Array(j).Color = cell.TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Color.RGB
                                                        ' BoundWidth is the paragraph's rendered width; it
                                                        ' becomes the limit for the width-based shrink after
                                                        ' translation.
                                                        nParagraphLineWidth(j) = cell.TextFrame.TextRange.Paragraphs(j, 1).BoundWidth

                                                    End If
                                                Next j

                                                ' The search looks at the last character of every
                                                ' laid-out line and stops both loops at the first
                                                ' vertical tab; only whether one exists matters.
                                                bCharLastPartLineBreak = False
                                                For j = 1 To cell.TextFrame.TextRange.Paragraphs(, ).Count       '段落数を取得
                                                    For l = 1 To cell.TextFrame.TextRange.Paragraphs(j, ).Lines(, ).Count
                                                        nChar = cell.TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(, ).Count     '文字数を取得
                                                        ' Characters(nChar, 1) is the line's last character,
                                                        ' so a soft break shows up as code 11 at the end of
                                                        ' the line it closes.
                                                        nChar2 = Asc(cell.TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(nChar, 1).Text)         '取得した文字を取得
                                                        If nChar2 = 11 Then

                                                            bCharLastPartLineBreak = True
                                                            Exit For
                                                        Else

                                                        End If
                                                    Next l
                                                    ' Leaves the paragraph loop as well once the inner
                                                    ' loop has found a soft break.
                                                    If bCharLastPartLineBreak Then
                                                        Exit For
                                                    End If
                                                Next j

                                                ' With soft breaks present, each line is translated
                                                ' on its own so the breaks stay where they were.
                                                ' Lines are walked from the last paragraph and last
                                                ' line backward because pasting a result of
                                                ' different length shifts the positions of
                                                ' everything after it, while earlier lines keep
                                                ' their indices.
                                                If bCharLastPartLineBreak Then
                                                    'rep something column
                                                    For j = cell.TextFrame.TextRange.Paragraphs(, ).Count To 1 Step -1      '段落数を取得
                                                        ' The line count is read per paragraph at the time
                                                        ' the paragraph is reached, after later paragraphs
                                                        ' have already been replaced.
                                                        For l = cell.TextFrame.TextRange.Paragraphs(j, ).Lines(, ).Count To 1 Step -1
                                                            nChar = cell.TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(, ).Count     '文字数を取得
                                                            nChar2 = Asc(cell.TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(nChar, 1).Text)         '取得した文字を取得
                                                            ' A trailing paragraph mark (13), soft break (11) or
                                                            ' line feed (10) is left out of the copied range, so
                                                            ' the break itself is neither translated nor
                                                            ' replaced. Example: "Hello" plus code 11 is 6
                                                            ' characters, and 5 are copied.
                                                            If nChar2 = 13 Or nChar2 = 11 Or nChar2 = 10 Then
                                                                nChar = nChar - 1
                                                            End If
                                                            ' A line that held only a break character drops to
                                                            ' zero characters and is not sent.
                                                            If nChar > 0 Then       '全てセルコメントではない時（処理済み）
                                                                'Edit start for 20100323 Editver3 clip
                                                                ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                                'Edit end   for 20100323 Editver3 clip

                                                                'Edit start for 20100323 tukaizen1 update
                                                                cell.TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(1, nChar).Copy()
                                                                ' Copy puts the line's formatted text on the
                                                                ' clipboard; "ClipTransInvoke" was set to 1 just
                                                                ' before it.
                                                                ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)    '20091201 add
                                                                If ret > 0 Then
                                                                    ' Paste overwrites exactly the copied characters, so
                                                                    ' the break kept out of the range stays after the
                                                                    ' translated line.
                                                                    cell.TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(1, nChar).Paste()
                                                                    My.Computer.Clipboard.Clear()
                                                                Else
                                                                    ' A failure partway leaves the lines already pasted
                                                                    ' in place; TransFailed does not save, and the
                                                                    ' function returns -1.
                                                                    GoTo TransFailed                                '20101002 ex
                                                                End If
                                                                'Edit end   for 20100323 tukaizen1 update
                                                            Else

                                                            End If
                                                        Next l
                                                    Next j

                                                Else

                                                    'Edit start for 20100323 Editver3 clip
                                                    ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                    'Edit end   for 20100323 Editver3 clip

                                                    cell.TextFrame.TextRange.Copy()
                                                    ' Without soft breaks the whole frame, paragraph
                                                    ' marks included, goes through a single call.
                                                    ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)    '20091201 add
                                                    'Edit start for 20100323 E3
                                                    If ret > 0 Then
                                                        ' Assigning Text writes the result as plain text and
                                                        ' collapses the frame's formatting, which is why the
                                                        ' saved paragraph formats are put back further down.
                                                        cell.TextFrame.TextRange.Text = My.Computer.Clipboard.GetText
                                                        My.Computer.Clipboard.Clear()
                                                    Else
                                                        GoTo TransFailed                                '20101002 ex
                                                    End If
                                                    'Edit end   for 20100323 E3
                                                End If
                                                ' The whole range is tagged with the language ID of
                                                ' the current selection, after either kind of
                                                ' translation.
                                                cell.TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)

                                                ' The last character of the L_Select value chooses
                                                ' the font slot: "1" replaces the Latin font
                                                ' (NameAscii), any other character replaces the East
                                                ' Asian font (NameFarEast), and the other slot keeps
                                                ' its font.
                                                If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "1" Then
                                                    cell.TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                Else
                                                    cell.TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                End If
                                                '20091201 add font default

                                                '20101002

                                                For j = 1 To cell.TextFrame.TextRange.Paragraphs(, ).Count
                                                    ' k picks the saved format for translated paragraph
                                                    ' j: its own index while it existed before
                                                    ' translation, the last original paragraph when
                                                    ' translation added paragraphs, and the
                                                    ' PARAGRAPHS_LINE_MAX entry past the saved range.
                                                    ' Example: 3 paragraphs before and 5 after gives k =
                                                    ' 1, 2, 3, 3, 3.
                                                    If j <= PARAGRAPHS_LINE_MAX Then
                                                        If j > nParagraphLineCount Then
                                                            k = nParagraphLineCount
                                                        Else
                                                            k = j
                                                        End If
                                                    Else
                                                        k = PARAGRAPHS_LINE_MAX
                                                    End If
                                                    ' k never exceeds nParagraphLineCount, so only
                                                    ' entries saved from this frame are read.
                                                    cell.TextFrame.TextRange.Paragraphs(j, ).Font.Emboss = FT_Array(k).Emboss
                                                    cell.TextFrame.TextRange.Paragraphs(j, ).Font.Italic = FT_Array(k).Italic
                                                    cell.TextFrame.TextRange.Paragraphs(j, ).Font.Shadow = FT_Array(k).Shadow
                                                    cell.TextFrame.TextRange.Paragraphs(j, ).Font.Subscript = FT_Array(k).Subscript
                                                    cell.TextFrame.TextRange.Paragraphs(j, ).Font.Superscript = FT_Array(k).Superscript
                                                    cell.TextFrame.TextRange.Paragraphs(j, ).Font.Underline = FT_Array(k).Underline
                                                    ' Putting the saved Size back also undoes any size
                                                    ' change from translation, so the shrink passes
                                                    ' below start from the original sizes.
                                                    cell.TextFrame.TextRange.Paragraphs(j, ).Font.Size = FT_Array(k).Size
                                                    cell.TextFrame.TextRange.Paragraphs(j, ).Font.Color.RGB = FT_Array(k).Color

                                                Next j


                                                ' If the translation wraps onto more lines than
                                                ' before, each original paragraph loses one point
                                                ' per pass until the line count is back to the
                                                ' original or PF_SIZE_CHANGE_LOOP passes have run.
                                                ' Example: 4 lines before and 6 after at 18 points,
                                                ' where two passes bring it back to 4 lines, ends at
                                                ' 16 points.
                                                If nLineBreakCount < cell.TextFrame.TextRange.Lines(, ).Count Then
                                                    l = 1
                                                    ' The live line count is re-read on every pass, so
                                                    ' the loop stops as soon as the smaller font brings
                                                    ' the text back to the original number of lines.
                                                    Do While nLineBreakCount < cell.TextFrame.TextRange.Lines(, ).Count
                                                        If l > PF_SIZE_CHANGE_LOOP Then
                                                            Exit Do
                                                        End If
                                                        ' Only the first nParagraphLineCount paragraphs are
                                                        ' cut, from the last of them backward; paragraphs
                                                        ' added by translation beyond that count are not
                                                        ' resized here.
                                                        For j = nParagraphLineCount To 1 Step -1

                                                            ' A size is cut only while it is above
                                                            ' PARAGRAPHS_FONT_MIN; a paragraph already at the
                                                            ' minimum is left as it is while the others keep
                                                            ' shrinking.
                                                            If cell.TextFrame.TextRange.Paragraphs(j, ).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                                cell.TextFrame.TextRange.Paragraphs(j, ).Font.Size = cell.TextFrame.TextRange.Paragraphs(j, ).Font.Size - 1
                                                            End If
                                                        Next j
                                                        l = l + 1
                                                    Loop
                                                End If
                                                '　　　　’2011_12_01
                                                For j = 1 To cell.TextFrame.TextRange.Paragraphs(, ).Count
                                                    ' The second pass works per paragraph and covers
                                                    ' only the first PARAGRAPHS_LINE_MAX, the ones that
                                                    ' have a saved width.
                                                    If j > PARAGRAPHS_LINE_MAX Then
                                                        Exit For
                                                    End If
                                                    ' The width saved for index j is compared with the
                                                    ' paragraph at index j after translation, which
                                                    ' holds different text when the paragraph count
                                                    ' changed.
                                                    If cell.TextFrame.TextRange.Paragraphs(j, ).BoundWidth > nParagraphLineWidth(j) Then
                                                        l = 1
                                                        Do While cell.TextFrame.TextRange.Paragraphs(j, ).BoundWidth > nParagraphLineWidth(j)
                                                            ' Once the size has reached PARAGRAPHS_FONT_MIN the
                                                            ' remaining passes change nothing, and only this
                                                            ' counter ends the loop.
                                                            If l > PF_SIZE_CHANGE_LOOP Then
                                                                Exit Do
                                                            End If

                                                            If cell.TextFrame.TextRange.Paragraphs(j, ).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                                cell.TextFrame.TextRange.Paragraphs(j, ).Font.Size = cell.TextFrame.TextRange.Paragraphs(j, ).Font.Size - 1
                                                            End If
                                                            l = l + 1
                                                        Loop
                                                    End If
                                                Next
                                            End If
                                        End If
                                    ElseIf cell.HasTable Then
                                    End If
                                End If
                            Next
                        End If

                        ' This is a separate If, not an ElseIf of the group test, so a group shape
                        ' is also checked for WordArt and a text frame after its items are done.
                        If .Type = Office.MsoShapeType.msoTextEffect Then
                            My.Computer.Clipboard.Clear()
                            My.Computer.Clipboard.SetText(.TextEffect.Text)
                            ' Same clipboard round trip as for WordArt inside a group, again
                            ' without the "ClipTransInvoke" state call.
                            ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                            If ret > 0 Then
                                .TextEffect.Text = My.Computer.Clipboard.GetText
                                My.Computer.Clipboard.Clear()
                                .TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                            Else
                                ' Shapes earlier on the slide stay translated after this jump;
                                ' with bCreateSheet the copy is left unsaved, and in the in-place
                                ' mode the open presentation keeps the changes.
                                GoTo TransFailed
                            End If
                        ElseIf .HasTextFrame Then
                            If .TextFrame.HasText Then
                                ' Same blank check as for group items: a frame made only of codes
                                ' 0 to 32 keeps its text and formatting.
                                bAlphaNumSymbolsFlag = True                 '20100308 tuika for Symbols
                                For j = 1 To .TextFrame.TextRange.Length
                                    If ((0 <= Asc(.TextFrame.TextRange.Characters(j, 1).Text)) And (Asc(.TextFrame.TextRange.Characters(j, 1).Text) <= 32)) Then
                                    Else
                                        bAlphaNumSymbolsFlag = False
                                    End If
                                Next j
                                If bAlphaNumSymbolsFlag = True Then

                                Else
                                    '       ################################################20101002
                                    nLineBreakCount = .TextFrame.TextRange.Lines(, ).Count          '行頭数１を取得
                                    ' Both counts must be read before any Copy or Paste, since
                                    ' translation changes them.
                                    nParagraphLineCount = .TextFrame.TextRange.Paragraphs(, ).Count      '段落数を取得
                                    ' Entries above this frame's paragraph count keep values from
                                    ' an earlier frame; the restore loop below never reads them.
                                    For j = 1 To .TextFrame.TextRange.Paragraphs(, ).Count
                                        If j > PARAGRAPHS_LINE_MAX Then
                                            Exit For
                                        Else
                                            FT_Array(j).Emboss = .TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Emboss
                                            FT_Array(j).Italic = .TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Italic
                                            FT_Array(j).Shadow = .TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Shadow
                                            FT_Array(j).Subscript = .TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Subscript
                                            FT_Array(j).Superscript = .TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Superscript
                                            FT_Array(j).Underline = .TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Underline
                                            FT_Array(j).Size = .TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Size
                                            FT_Array(j).Color = .TextFrame.TextRange.Paragraphs(j, 1).Characters(1, ).Font.Color.RGB
                                            nParagraphLineWidth(j) = .TextFrame.TextRange.Paragraphs(j, 1).BoundWidth

                                        End If
                                    Next j

                                    bCharLastPartLineBreak = False
                                    For j = 1 To .TextFrame.TextRange.Paragraphs(, ).Count       '段落数を取得
                                        For l = 1 To .TextFrame.TextRange.Paragraphs(j, ).Lines(, ).Count
                                            ' Lines here are laid-out lines in the text box, so a
                                            ' line ended by word wrap ends in an ordinary
                                            ' character and does not count as a break.
                                            nChar = .TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(, ).Count     '文字数を取得
                                            nChar2 = Asc(.TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(nChar, 1).Text)         '取得した文字を取得
                                            If nChar2 = 11 Then

                                                bCharLastPartLineBreak = True
                                                Exit For
                                            Else

                                            End If
                                        Next l
                                        If bCharLastPartLineBreak Then
                                            Exit For
                                        End If
                                    Next j

                                    ' Line-by-line mode makes one engine call per laid-out line
                                    ' with text, compared with a single call for the whole frame
                                    ' otherwise.
                                    If bCharLastPartLineBreak Then
                                        'rep something column
                                        For j = .TextFrame.TextRange.Paragraphs(, ).Count To 1 Step -1      '段落数を取得
                                            For l = .TextFrame.TextRange.Paragraphs(j, ).Lines(, ).Count To 1 Step -1
                                                nChar = .TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(, ).Count     '文字数を取得
                                                nChar2 = Asc(.TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(nChar, 1).Text)         '取得した文字を取得
                                                ' The trailing break is kept out of the range for
                                                ' the same reason as in the group branch, so the
                                                ' break that triggered this mode survives the paste.
                                                If nChar2 = 13 Or nChar2 = 11 Or nChar2 = 10 Then
                                                    nChar = nChar - 1
                                                End If
                                                If nChar > 0 Then       '全てセルコメントではない時（処理済み）
                                                    'Edit start for 20100323 Editver3 clip
                                                    ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                    'Edit end   for 20100323 Editver3 clip

                                                    'Edit start for 20100323 tukaizen1 update
                                                    .TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(1, nChar).Copy()
                                                    ' Every line goes through the same engine arguments;
                                                    ' a single failed line stops the whole run.
                                                    ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)    '20091201 add
                                                    If ret > 0 Then
                                                        ' The translated line replaces only its own
                                                        ' characters, and lines earlier in the frame have
                                                        ' not been touched yet because of the backward
                                                        ' order.
                                                        .TextFrame.TextRange.Paragraphs(j, ).Lines(l, ).Characters(1, nChar).Paste()
                                                        My.Computer.Clipboard.Clear()
                                                    Else
                                                        GoTo TransFailed                                '20101002 ex
                                                    End If
                                                    'Edit end   for 20100323 tukaizen1 update
                                                Else

                                                End If
                                            Next l
                                        Next j

                                    Else

                                        'Edit start for 20100323 Editver3 clip
                                        ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                        'Edit end   for 20100323 Editver3 clip

                                        .TextFrame.TextRange.Copy()
                                        ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)    '20091201 add
                                        'Edit start for 20100323 E3
                                        If ret > 0 Then
                                            ' Assigning Text makes the frame a single run of
                                            ' formatting, which the per-paragraph restore below
                                            ' splits again.
                                            .TextFrame.TextRange.Text = My.Computer.Clipboard.GetText
                                            My.Computer.Clipboard.Clear()
                                        Else
                                            GoTo TransFailed                                '20101002 ex
                                        End If
                                        'Edit end   for 20100323 E3
                                    End If
                                    ' Tagging happens after translation, so the tag marks the
                                    ' translated text.
                                    .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)

                                    ' The font chosen by L_Select_Font(..., 1) replaces one slot
                                    ' for the whole range before the per-paragraph attributes are
                                    ' put back.
                                    If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "1" Then
                                        .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    Else
                                        .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    End If
                                    '20091201 add font default

                                    '20101002

                                    For j = 1 To .TextFrame.TextRange.Paragraphs(, ).Count
                                        ' Same mapping as for group items: own index, then the
                                        ' last original paragraph, then the PARAGRAPHS_LINE_MAX
                                        ' entry.
                                        If j <= PARAGRAPHS_LINE_MAX Then
                                            If j > nParagraphLineCount Then
                                                k = nParagraphLineCount
                                            Else
                                                k = j
                                            End If
                                        Else
                                            ' Paragraphs past PARAGRAPHS_LINE_MAX all share the
                                            ' last saved format.
                                            k = PARAGRAPHS_LINE_MAX
                                        End If
                                        .TextFrame.TextRange.Paragraphs(j, ).Font.Emboss = FT_Array(k).Emboss
                                        .TextFrame.TextRange.Paragraphs(j, ).Font.Italic = FT_Array(k).Italic
                                        .TextFrame.TextRange.Paragraphs(j, ).Font.Shadow = FT_Array(k).Shadow
                                        .TextFrame.TextRange.Paragraphs(j, ).Font.Subscript = FT_Array(k).Subscript
                                        .TextFrame.TextRange.Paragraphs(j, ).Font.Superscript = FT_Array(k).Superscript
                                        .TextFrame.TextRange.Paragraphs(j, ).Font.Underline = FT_Array(k).Underline
                                        .TextFrame.TextRange.Paragraphs(j, ).Font.Size = FT_Array(k).Size
                                        .TextFrame.TextRange.Paragraphs(j, ).Font.Color.RGB = FT_Array(k).Color
                                    Next j

                                    ' The original line count is the target; the loop condition
                                    ' reads the live count, which drops as the font shrinks.
                                    If nLineBreakCount < .TextFrame.TextRange.Lines(, ).Count Then
                                        l = 1
                                        Do While nLineBreakCount < .TextFrame.TextRange.Lines(, ).Count
                                            If l > PF_SIZE_CHANGE_LOOP Then
                                                Exit Do
                                            End If
                                            For j = nParagraphLineCount To 1 Step -1

                                                ' One point per paragraph per pass keeps the
                                                ' original ratios between paragraph sizes until some
                                                ' of them reach PARAGRAPHS_FONT_MIN.
                                                If .TextFrame.TextRange.Paragraphs(j, ).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                    .TextFrame.TextRange.Paragraphs(j, ).Font.Size = .TextFrame.TextRange.Paragraphs(j, ).Font.Size - 1
                                                End If
                                            Next j
                                            l = l + 1
                                        Loop
                                    End If
                                    '　　　　’2011_12_01
                                    For j = 1 To .TextFrame.TextRange.Paragraphs(, ).Count
                                        If j > PARAGRAPHS_LINE_MAX Then
                                            Exit For
                                        End If
                                        If .TextFrame.TextRange.Paragraphs(j, ).BoundWidth > nParagraphLineWidth(j) Then
                                            l = 1
                                            ' A paragraph that fits its saved width on entry is
                                            ' never resized by this pass.
                                            Do While .TextFrame.TextRange.Paragraphs(j, ).BoundWidth > nParagraphLineWidth(j)
                                                If l > PF_SIZE_CHANGE_LOOP Then
                                                    Exit Do
                                                End If
                                                If .TextFrame.TextRange.Paragraphs(j, ).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                    .TextFrame.TextRange.Paragraphs(j, ).Font.Size = .TextFrame.TextRange.Paragraphs(j, ).Font.Size - 1
                                                End If
                                                l = l + 1
                                            Loop
                                        End If
                                    Next
                                End If
                            End If
                        ' Table cells are visited column by column and then row by row, with a
                        ' DoEvents and a cancel check before each cell.
                        ElseIf .HasTable Then
                            For w = 1 To .Table.Columns.Count
                                ' r here is the variable declared as R.
                                For r = 1 To .Table.Rows.Count
                                    System.Windows.Forms.Application.DoEvents()
                                    If objKeikaDlg.bSelTransFlag Then
                                        GoTo GSOuter
                                    End If
                                    ' The nested With makes the dots below refer to the cell's
                                    ' Shape, not to the table shape.
                                    With .Table.Cell(r, w).Shape
                                        If .HasTextFrame Then
                                            If .TextFrame.HasText Then
                                                ' bLangIDCheck marks a cell where at least one
                                                ' character already carries the target language ID;
                                                ' such a cell is skipped. Cells translated below get
                                                ' that ID on all their text, so they are skipped on
                                                ' a later run.
                                                bLangIDCheck = False
                                                ' For target ID 1033 (English, United States) the
                                                ' test is not made, and every cell with text is
                                                ' processed.
                                                If L_Select_LangID(regDataNew.nCJJC_Sel) <> 1033 Then
                                                    With .TextFrame.TextRange
                                                        For u = 1 To .Characters(, ).Count
                                                            ' Every character is checked, and the loop does not
                                                            ' stop at the first match.
                                                            If .Characters(u, ).LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel) Then
                                                                bLangIDCheck = True
                                                            End If
                                                        Next
                                                    End With
                                                End If

                                                ' Only cells that passed the language test reach the
                                                ' blank check and translation.
                                                If bLangIDCheck = False Then
                                                    bAlphaNumSymbolsFlag = True                 '20100308 tuika for Symbols

                                                    ' m indexes characters here because w and r hold the
                                                    ' cell position and l is taken for paragraphs below.
                                                    For m = 1 To .TextFrame.TextRange.Length
                                                        If ((0 <= Asc(.TextFrame.TextRange.Characters(m, 1).Text)) And (Asc(.TextFrame.TextRange.Characters(m, 1).Text) <= 32)) Then
                                                        Else
                                                            bAlphaNumSymbolsFlag = False
                                                        End If
                                                    Next m
                                                    If bAlphaNumSymbolsFlag = True Then
                                                    Else


                                                        '20101002
                                                        nLineBreakCount = .TextFrame.TextRange.Lines(, ).Count          '行頭数１を取得
                                                        nParagraphLineCount = .TextFrame.TextRange.Paragraphs(, ).Count      '段落数を取得
                                                        ' Same per-paragraph save as for shapes, with l as
                                                        ' the paragraph index; one cell's values replace
                                                        ' those of the previous cell.
                                                        For l = 1 To .TextFrame.TextRange.Paragraphs(, ).Count
                                                            If l > PARAGRAPHS_LINE_MAX Then
                                                                Exit For
                                                            Else
                                                                FT_Array(l).Emboss = .TextFrame.TextRange.Paragraphs(l, 1).Characters(1, ).Font.Emboss
                                                                FT_Array(l).Italic = .TextFrame.TextRange.Paragraphs(l, 1).Characters(1, ).Font.Italic
                                                                FT_Array(l).Shadow = .TextFrame.TextRange.Paragraphs(l, 1).Characters(1, ).Font.Shadow
                                                                FT_Array(l).Subscript = .TextFrame.TextRange.Paragraphs(l, 1).Characters(1, ).Font.Subscript
                                                                FT_Array(l).Superscript = .TextFrame.TextRange.Paragraphs(l, 1).Characters(1, ).Font.Superscript
                                                                FT_Array(l).Underline = .TextFrame.TextRange.Paragraphs(l, 1).Characters(1, ).Font.Underline
                                                                FT_Array(l).Size = .TextFrame.TextRange.Paragraphs(l, 1).Characters(1, ).Font.Size
                                                                FT_Array(l).Color = .TextFrame.TextRange.Paragraphs(l, 1).Characters(1, ).Font.Color.RGB
                                                                nParagraphLineWidth(l) = .TextFrame.TextRange.Paragraphs(l, 1).BoundWidth

                                                            End If
                                                        Next l

                                                        bCharLastPartLineBreak = False
                                                        For l = 1 To .TextFrame.TextRange.Paragraphs(, ).Count       '段落数を取得
                                                            For m = 1 To .TextFrame.TextRange.Paragraphs(l, ).Lines(, ).Count
                                                                nChar = .TextFrame.TextRange.Paragraphs(l, ).Lines(m, ).Characters(, ).Count     '文字数を取得
                                                                ' Same soft-break test on the last character of each
                                                                ' line, with m now as the line index.
                                                                nChar2 = Asc(.TextFrame.TextRange.Paragraphs(l, ).Lines(m, ).Characters(nChar, 1).Text)         '取得した文字を取得
                                                                If nChar2 = 11 Then

                                                                    bCharLastPartLineBreak = True
                                                                    Exit For
                                                                Else

                                                                End If
                                                            Next m
                                                            If bCharLastPartLineBreak Then
                                                                Exit For
                                                            End If
                                                        Next l

                                                        If bCharLastPartLineBreak Then
                                                            'rep something column
                                                            For l = .TextFrame.TextRange.Paragraphs(, ).Count To 1 Step -1      '段落数を取得
                                                                ' Backward walk over paragraphs l and lines m, for
                                                                ' the same reason as in the shape branches: pasting
                                                                ' shifts only the text after the pasted line.
                                                                For m = .TextFrame.TextRange.Paragraphs(l, ).Lines(, ).Count To 1 Step -1
                                                                    nChar = .TextFrame.TextRange.Paragraphs(l, ).Lines(m, ).Characters(, ).Count     '文字数を取得
                                                                    nChar2 = Asc(.TextFrame.TextRange.Paragraphs(l, ).Lines(m, ).Characters(nChar, 1).Text)         '取得した文字を取得
                                                                    ' Trailing codes 13, 11 and 10 are kept out of the
                                                                    ' copied range here too.
                                                                    If nChar2 = 13 Or nChar2 = 11 Or nChar2 = 10 Then
                                                                        nChar = nChar - 1
                                                                    End If
                                                                    If nChar > 0 Then       '全てセルコメントではない時（処理済み）
                                                                        'Edit start for 20100323 Editver3 clip
                                                                        ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                                        'Edit end   for 20100323 Editver3 clip

                                                                        'Edit start for 20100323 tukaizen1 update
                                                                        .TextFrame.TextRange.Paragraphs(l, ).Lines(m, ).Characters(1, nChar).Copy()
                                                                        ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)    '20091201 add
                                                                        If ret > 0 Then
                                                                            .TextFrame.TextRange.Paragraphs(l, ).Lines(m, ).Characters(1, nChar).Paste()
                                                                            My.Computer.Clipboard.Clear()
                                                                        Else
                                                                            ' A failed line in a table stops the whole run,
                                                                            ' leaving earlier cells and shapes translated.
                                                                            GoTo TransFailed                                '20101002 ex
                                                                        End If
                                                                        'Edit end   for 20100323 tukaizen1 update
                                                                    Else

                                                                    End If
                                                                Next m
                                                            Next l

                                                        Else

                                                            'Edit start for 20100323 Editver3 clip
                                                            ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                            'Edit end   for 20100323 Editver3 clip

                                                            .TextFrame.TextRange.Copy()
                                                            ' One call for the whole cell when it has no soft
                                                            ' breaks.
                                                            ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)    '20091201 add
                                                            'Edit start for 20100323 E3
                                                            If ret > 0 Then
                                                                ' Unlike the shape branches, the whole-cell result
                                                                ' is written back with Paste, so any formatting the
                                                                ' clipboard result carries is pasted instead of
                                                                ' plain text being assigned.
                                                                .TextFrame.TextRange.Paste()
                                                                My.Computer.Clipboard.Clear()
                                                            Else
                                                                GoTo TransFailed                                '20101002 ex
                                                            End If
                                                            'Edit end   for 20100323 E3
                                                        End If
                                                        ' Tagging the whole cell with the target language ID
                                                        ' is what makes the language test above skip this
                                                        ' cell on a later run when the target is not 1033.
                                                        .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)

                                                        If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "1" Then
                                                            ' Same font slot choice as for shapes, driven by the
                                                            ' last character of the L_Select value.
                                                            .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                        Else
                                                            .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                        End If
                                                        '20091201 add font default

                                                        '20101002

                                                        For l = 1 To .TextFrame.TextRange.Paragraphs(, ).Count
                                                            ' m maps paragraph l to its saved format the same
                                                            ' way k does for shapes.
                                                            If l <= PARAGRAPHS_LINE_MAX Then
                                                                If l > nParagraphLineCount Then
                                                                    m = nParagraphLineCount
                                                                Else
                                                                    m = l
                                                                End If
                                                            Else
                                                                m = PARAGRAPHS_LINE_MAX
                                                            End If
                                                            .TextFrame.TextRange.Paragraphs(l, ).Font.Emboss = FT_Array(m).Emboss
                                                            .TextFrame.TextRange.Paragraphs(l, ).Font.Italic = FT_Array(m).Italic
                                                            .TextFrame.TextRange.Paragraphs(l, ).Font.Shadow = FT_Array(m).Shadow
                                                            .TextFrame.TextRange.Paragraphs(l, ).Font.Subscript = FT_Array(m).Subscript
                                                            .TextFrame.TextRange.Paragraphs(l, ).Font.Superscript = FT_Array(m).Superscript
                                                            .TextFrame.TextRange.Paragraphs(l, ).Font.Underline = FT_Array(m).Underline
                                                            .TextFrame.TextRange.Paragraphs(l, ).Font.Size = FT_Array(m).Size
                                                            .TextFrame.TextRange.Paragraphs(l, ).Font.Color.RGB = FT_Array(m).Color
                                                        Next l

                                                        ' Same line-count shrink as for shapes, with m as
                                                        ' the pass counter and l as the paragraph index.
                                                        If nLineBreakCount < .TextFrame.TextRange.Lines(, ).Count Then
                                                            m = 1
                                                            Do While nLineBreakCount < .TextFrame.TextRange.Lines(, ).Count
                                                                If m > PF_SIZE_CHANGE_LOOP Then
                                                                    Exit Do
                                                                End If
                                                                ' Cuts are limited to the cell's original paragraph
                                                                ' count.
                                                                For l = nParagraphLineCount To 1 Step -1

                                                                    If .TextFrame.TextRange.Paragraphs(l, ).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                                        .TextFrame.TextRange.Paragraphs(l, ).Font.Size = .TextFrame.TextRange.Paragraphs(l, ).Font.Size - 1
                                                                    End If
                                                                Next l
                                                                m = m + 1
                                                            Loop
                                                        End If
                                                        '　　　　　　’2011_12_01
                                                        For l = 1 To .TextFrame.TextRange.Paragraphs(, ).Count
                                                            If l > PARAGRAPHS_LINE_MAX Then
                                                                Exit For
                                                            End If
                                                            ' Width check per paragraph against the width saved
                                                            ' for the same index in this cell.
                                                            If .TextFrame.TextRange.Paragraphs(l, ).BoundWidth > nParagraphLineWidth(l) Then
                                                                m = 1
                                                                Do While .TextFrame.TextRange.Paragraphs(l, ).BoundWidth > nParagraphLineWidth(l)
                                                                    If m > PF_SIZE_CHANGE_LOOP Then
                                                                        Exit Do
                                                                    End If
                                                                    ' A size already at PARAGRAPHS_FONT_MIN stays there,
                                                                    ' and the loop runs out on its pass counter.
                                                                    If .TextFrame.TextRange.Paragraphs(l, ).Font.Size > PARAGRAPHS_FONT_MIN Then
                                                                        .TextFrame.TextRange.Paragraphs(l, ).Font.Size = .TextFrame.TextRange.Paragraphs(l, ).Font.Size - 1
                                                                    End If
                                                                    m = m + 1
                                                                Loop
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End With
                                Next r
                            Next w
                        End If
                    End With
                End If
            Next i
        End With
' Runtime errors after the progress dialog is shown land here and fall through into GSOuter, so
' they are handled exactly like a finished or cancelled run.
GSerror:
GSOuter:
        ' The engine is closed on the 0 exit and on the -1 exit alike, whenever the start
        ' succeeded.
        ret = JSWordClose(L_Select(regDataNew.nCJJC_Sel))       '/////////////////////////////////////////////////////20090804 add
        '////////////////////////////////////ature0020
        ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
        '////////////////////////////////////end0020
        objKeikaDlg.Atoshimatu()
        ' Only the copy made by CopyPaste is saved, as the active presentation; in the in-place
        ' mode nothing is saved here.
        If regDataNew.bCreateSheet Then
            oPPoint.ActivePresentation.Save()
        End If
        ' 0 covers a full walk, a cancel and a runtime error alike.
        Return 0
' The engine reported failure, or the copy or the warning stopped the run. The same cleanup runs
' as at the finish, but nothing is saved and -1 is returned.
TransFailed: '20101002 ex
ender:
        ' Also reached before the progress dialog is shown, when CopyPaste returns False or the
        ' warning is cancelled; JSWordClose and Atoshimatu are still called.
        ret = JSWordClose(L_Select(regDataNew.nCJJC_Sel))       '/////////////////////////////////////////////////////20090804 add
        '////////////////////////////////////ature0020
        ret2 = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
        '////////////////////////////////////end0020
        objKeikaDlg.Atoshimatu()
        ' -1 covers both a stop before any change and a failure after some shapes were translated,
        ' so the value alone does not tell them apart.
        Return -1
    End Function

    ''' <summary>
    ''' Makes a saved copy of the active presentation in the original folder, opens it, trims it to
    ''' the selected slide and saves it. True means the copy is open and active; False means the
    ''' user was shown a reason or declined, or a slide deletion failed.
    ''' </summary>
    Private Function CopyPaste(ByVal strSaveFullName As String) As Boolean
        Dim nSlideNo As Long
        Dim i As Integer
        Dim strMsg As String
        Dim strPath As String
        Dim strName As String

        'TEC5特別対応（TEC6ではアクティブウィンドウは不要）
        nSlideNo = oPPoint.ActiveWindow.Selection.SlideRange.SlideIndex

        ' Path and name come from the original presentation; if either is empty, the user is asked
        ' to save first and nothing is copied.
        strPath = oPPoint.ActiveWindow.Presentation.Path            'Path取得（PPT\WORD共通）
        strName = oPPoint.ActiveWindow.Presentation.Name                 'FileName取得（PPT/WORD共通）
        If strPath = "" Or strName = "" Then
            MsgBox("翻訳を実行する前に現在の文書を保管してください。", vbExclamation, "アドイン翻訳")
            CopyPaste = False
            Exit Function
        End If

        ' CreateFileNameEx returns only a file name, which is joined to the original folder with a
        ' backslash.
        strSaveFullName = CreateFileNameEx(strPath, strName)
        strSaveFullName = strPath & "\" & strSaveFullName
        ' The prompt shows the full target path, and No returns False before anything is written.
        strMsg = "翻訳結果を以下のファイルに作成します。よろしいですか？" & vbCr & vbCr & "訳文ファイル: " & strSaveFullName

        If MsgBox(strMsg, vbYesNo + vbQuestion, "アドイン翻訳") = vbNo Then
            CopyPaste = False
            Exit Function
        End If

        Try
            ' SaveCopyAs writes the file without changing which file the open presentation is tied
            ' to; msoTriStateMixed is passed as the font-embedding argument.
            oPPoint.ActivePresentation.SaveCopyAs(strSaveFullName, PowerPoint.PpSaveAsFileType.ppSaveAsDefault, Office.MsoTriState.msoTriStateMixed)
        Catch
            ' A failed save is reported in a message box and returns False, with nothing opened.
            MsgBox("訳文ファイルの作成に失敗しました。", vbOKOnly, "アドイン翻訳")
            CopyPaste = False
            Exit Function
        End Try
        ' The copy is opened read-write, with a title and with a window, so it becomes the active
        ' presentation for every later ActivePresentation call.
        oPPoint.Presentations.Open(strSaveFullName, False, False, True)

        Dim delSold As Integer              '削除開始

        ' Deleting slide nSlideNo + 1 repeatedly removes every slide after the current one,
        ' because each deletion moves the next slide into that index. The For bound is fixed when
        ' the loop starts, so it runs once per original trailing slide. Example: 5 slides with
        ' slide 2 current gives three deletions of slide 3.
        delSold = nSlideNo + 1
        For i = nSlideNo + 1 To oPPoint.ActivePresentation.Slides.Count
            Try
                oPPoint.ActivePresentation.Slides(delSold).Delete()
            Catch ex As Exception
                CopyPaste = False
                Exit Function
            End Try
        Next
        ' Slide 1 is then deleted nSlideNo - 1 times, leaving only the current slide at index 1;
        ' in the example one deletion leaves the original slide 2.
        For i = 1 To nSlideNo - 1
            oPPoint.ActivePresentation.Slides(1).Delete()
        Next
        ' The trimmed copy is saved before True is returned, so the file already holds just the
        ' one slide when translation starts.
        oPPoint.ActivePresentation.Save()
        CopyPaste = True

    End Function

End Module
