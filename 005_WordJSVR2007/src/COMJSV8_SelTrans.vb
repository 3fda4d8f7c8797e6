''' <summary>
''' Translates the current Word selection through the native library, either in place or by leaving
''' the result on the clipboard. Main sets the MutexTrans state, opens the chosen language pair with
''' JSWordAppInitial and asks for confirmation when needed. It then walks the selection paragraph by
''' paragraph and, inside each one, the text runs between inline shapes. Each run is trimmed of
''' control characters, copied to the clipboard and passed to JSWordClipTransClip; in place mode
''' then replaces the run with the clipboard text and the target font and language. Every path ends
''' at PG_END with a "Get" MutexTrans call.
''' </summary>
Module COMJSV8_SelTrans

    Sub Main()

        Dim frmTransLog As COMJSV8_TransKeikaDlg
        Dim bFoundChar As Boolean

        Dim AssertDlg As COMJSV8_AssertDialog
        AssertDlg = New COMJSV8_AssertDialog
        Dim cDlg As COMJSV8_CompleteDialog
        Dim bDisplayCompleteFlag As Boolean

        Dim lngOLS As Long
        Dim lngOLE As Long
        Dim strSrcWordSelTemp As String

        Dim nCharCount As Object

        Dim i As Long
        Dim hh As Long
        Dim nParagraphCount As Long

        Dim Rng1 As Microsoft.Office.Interop.Word.Range
        Dim rngSel As Microsoft.Office.Interop.Word.Range

        Dim j As Long
        Dim k As Integer

        Dim imgFlag As Boolean
        Dim lngTCount As Long

        frmTransLog = New COMJSV8_TransKeikaDlg
        cDlg = New COMJSV8_CompleteDialog
        ' 翻訳 開始

        On Error GoTo PG_END

        ' With no document open, Main beeps and jumps straight to PG_END, so initialization is
        ' skipped but the closing state call still runs.
        If oWord.Documents.Count = 0 Then
            Beep()
            GoTo PG_END
        End If

        Dim retWordStatus As Long

        ' This status is overwritten at once; only the JSWordAppInitial result decides whether
        ' translation runs.
        retWordStatus = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)

        retWordStatus = JSWordAppInitial(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 1)

        If retWordStatus = CODE_SUCCESS Then

            ' The confirmation appears only for in-place translation with alerts on; cancelling
            ' goes to PG_END2, so the language pair is still closed.
            If (regDataNew.bSelToClipboard = False) Then
                If (regDataNew.bDisplayAlert) Then
                    AssertDlg.ShowDialog()
                    If gbCanceled Then
                        GoTo PG_END2
                    End If
                End If
            End If

            ' From here on, failing Word calls are skipped instead of aborting, so variables keep
            ' their previous values and the loop carries on.
            On Error Resume Next

            rngSel = oWord.ActiveWindow.Selection.Range
            If (regDataNew.bSelToClipboard) Then
                nParagraphCount = 1
            Else
                nParagraphCount = rngSel.Paragraphs.Count
            End If

            frmTransLog.Show()
            bDisplayCompleteFlag = False
            j = 0
            ' j runs from 1 to nParagraphCount; DoEvents lets the progress dialog raise its stop
            ' flag between pieces.
            Do Until j >= nParagraphCount
                j = j + 1
                System.Windows.Forms.Application.DoEvents()
                If frmTransLog.bSelTransFlag Then
                    Exit Do
                Else
                End If

                If (regDataNew.bSelToClipboard) Then
                    Rng1 = rngSel
                Else
                    If nParagraphCount = 1 Then
                        Rng1 = rngSel
                    Else
                        ' Only the last paragraph is clipped to the selection end; earlier
                        ' paragraphs use their full range, including a first paragraph that the
                        ' selection starts partway into.
                        If j = nParagraphCount Then
                            Rng1 = rngSel
                            Rng1.SetRange(Rng1.Paragraphs.Item(j).Range.Start, Rng1.End)
                        Else
                            Rng1 = rngSel.Paragraphs.Item(j).Range
                        End If
                    End If
                End If
                ' RngX below is the same object as Rng1, and as rngSel when assigned from it, so
                ' narrowing RngX moves Rng1. These bounds restore it at PG_NEXT.
                lngOLS = Rng1.Start
                lngOLE = Rng1.End

                lngTCount = Rng1.InlineShapes.Count '図表の個数
                imgFlag = False
                ' Inline shapes split a piece into runs only in in-place mode; in clipboard mode
                ' RngX is the whole piece each time.
                If lngTCount >= 1 And Not regDataNew.bSelToClipboard Then
                    imgFlag = True
                End If
                Dim RngX As Microsoft.Office.Interop.Word.Range
                Dim lngStart As Long
                ' Counts down so that text replaced in a later run does not move the shapes that
                ' bound earlier runs. With 2 shapes, i=2 covers the end of shape 2 to Rng1.End,
                ' i=1 covers shape 1's end to shape 2's start, and i=0 covers Rng1.Start to shape
                ' 1's start. With no shapes the loop runs once, with i=0.
                For i = lngTCount To 0 Step -1
                    If imgFlag Then
                        If i = 0 Then
                            lngStart = Rng1.Start
                            hh = Rng1.InlineShapes.Item(i + 1).Range.Start
                        Else
                            lngStart = Rng1.InlineShapes.Item(i).Range.End
                            If i < lngTCount Then
                                hh = Rng1.InlineShapes.Item(i + 1).Range.Start
                            Else
                                hh = Rng1.End
                            End If
                        End If
                        RngX = Rng1
                        RngX.SetRange(lngStart, hh)
                    Else
                        RngX = Rng1
                    End If

                    RngX.TextRetrievalMode.IncludeHiddenText = False
                    strSrcWordSelTemp = RngX.Text
                    ' Skips a run of at most two characters that starts with a control character,
                    ' such as an empty paragraph whose text is only its mark.
                    If Len(strSrcWordSelTemp) <= 2 And Left(strSrcWordSelTemp, 1) < Chr(&H20) Then
                    Else
                        'Beginの「つめ」
                        nCharCount = 0
                        ' Counts the leading characters below a space so MoveStart can skip them;
                        ' for example, two tabs followed by "abc" give 2.
                        For k = 1 To Len(strSrcWordSelTemp)
                            If Mid(strSrcWordSelTemp, k, 1) < Chr(&H20) Then
                                nCharCount = k
                            Else
                                Exit For
                            End If
                        Next
                        RngX.TextRetrievalMode.IncludeHiddenText = True
                        If nCharCount Then
                            RngX.MoveStart(Unit:=Microsoft.Office.Interop.Word.WdUnits.wdCharacter, Count:=nCharCount)
                        End If

                        'Endの「つめ」
                        nCharCount = 0
                        bFoundChar = True
                        ' Trailing characters are measured on Rng1's text rather than RngX's. A
                        ' character 2 or 7, or any character from a space upward, stops the count,
                        ' and line feeds are passed without being counted. So text ending in "abc"
                        ' and a carriage return gives 1, and MoveEnd then drops that mark.
                        For k = Len(Rng1.Text) To 1 Step -1
                            If Mid(Rng1.Text, k, 1) >= vbNullChar And Mid(Rng1.Text, k, 1) < Chr(&H20) And (Mid(Rng1.Text, k, 1) <> Chr(&H2)) And (Mid(Rng1.Text, k, 1) <> Chr(&H7)) Then
                                If Asc(Mid(Rng1.Text, k, 1)) <> &HA Then
                                    nCharCount = nCharCount + 1
                                End If
                            Else
                                Exit For
                            End If
                        Next
                        If nCharCount > 0 Then
                            RngX.MoveEnd(Unit:=Microsoft.Office.Interop.Word.WdUnits.wdCharacter, Count:=-nCharCount)
                        End If

                        RngX.TextRetrievalMode.IncludeHiddenText = False
                        strSrcWordSelTemp = RngX.Text

                        ' A run that is empty after trimming goes straight to PG_NEXT, which
                        ' restores the range without calling the library.
                        If strSrcWordSelTemp = "" Then
                            GoTo PG_NEXT
                        End If
                        ' Sets the invoke state and then copies the run; the in-place branch reads
                        ' the translated text back from the clipboard after JSWordClipTransClip.
                        retWordStatus = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                        RngX.Copy()
                        If regDataNew.bSelToClipboard Then
                            ' In clipboard mode a negative result ends the whole run through
                            ' PG_END2; any other result counts as a completed translation.
                            If JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 0, 1) < 0 Then
                                GoTo PG_END2
                            End If
                            bDisplayCompleteFlag = True

                        Else
                            ' In-place mode needs a positive result; zero or a negative result
                            ' marks the run italic and ends translation.
                            hh = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 0, 1)
                            If hh > 0 Then
                                Dim strSrcWordSel As String
                                strSrcWordSel = My.Computer.Clipboard.GetText
                                ' Line feeds become vertical tabs, which are Word's manual line
                                ' breaks, and carriage returns become spaces, so the inserted text
                                ' adds no paragraphs; "A", CR, LF, "B" becomes "A", space,
                                ' vertical tab, "B".
                                For k = 1 To Len(strSrcWordSel)
                                    If Asc(Mid(strSrcWordSel, k, 1)) = &HA Then
                                        Mid(strSrcWordSel, k, 1) = Chr(&HB)
                                    End If
                                    If Asc(Mid(strSrcWordSel, k, 1)) = &HD Then
                                        Mid(strSrcWordSel, k, 1) = Chr(&H20)
                                    End If
                                Next k
                                ' Font.Hidden of -1 (True) or 9999999 (wdUndefined) deletes the
                                ' piece once translated, and the result is then inserted at that spot.
                                If RngX.Characters.Item(1).Font.Hidden = 9999999 Or RngX.Characters.Item(1).Font.Hidden = -1 Then
                                    RngX.Delete()
                                End If
                                RngX.Text = strSrcWordSel
                                ' The choice depends on the pair name's last character: row 4,
                                ' whose name ends in "1", sets LanguageID 1041 and Font.Name,
                                ' while row 8, whose name ends in "3", sets LanguageIDFarEast 1042
                                ' and NameFarEast.
                                If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "1" Then
                                    RngX.LanguageIDFarEast = CInt(L_Select_LangID(regDataNew.nCJJC_Sel, 1))
                                    RngX.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                Else
                                    RngX.LanguageID = CInt(L_Select_LangID(regDataNew.nCJJC_Sel, 1))
                                    RngX.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                End If
                                My.Computer.Clipboard.Clear()
                                bDisplayCompleteFlag = True
                            Else
                                RngX.Font.Italic = -1
                                GoTo PG_END2
                            End If
                        End If
                    End If
PG_NEXT:
                    RngX.SetRange(lngOLS, lngOLE)

                Next i

            Loop

PG_END2:

            ' Closes the pair opened by JSWordAppInitial and tidies the progress dialog; the
            ' completion dialog appears only in clipboard mode, after at least one successful
            ' translation, and only when that message is enabled.
            hh = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
            frmTransLog.Atoshimatu()

            If regDataNew.bSelToClipboard Then
                If bDisplayCompleteFlag = True And regDataNew.bDisplayCompleteMessage = True Then
                    cDlg.ShowDialog()
                End If
            End If

            GoTo PG_END
        End If
PG_END:

        ' Reached on every exit, including the no-document and failed-initialization paths, and
        ' passes "Get" and 0 where the opening call passed "Set" and 1000.
        retWordStatus = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

    End Sub

End Module
