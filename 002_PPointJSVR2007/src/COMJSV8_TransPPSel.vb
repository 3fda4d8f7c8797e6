' Translates the text selected in PowerPoint through an external engine, using the clipboard to
' carry text in and out. JSVRSelTrans sets the MutexTrans state, initializes the engine, then
' either sends the selection to clipboard-only translation or replaces the selected text in place.
' Every exit from it closes the engine and issues the matching MutexTrans "Get" call. RGItemCall
' walks the items of a grouped shape recursively and applies the same copy, JSWordClipTransClip,
' read-back sequence to WordArt and text frames. The settings in regDataNew, w_hWnd and the system
' clipboard are shared by both routines.
Option Strict Off
Option Explicit On
Imports microsoft.Office.Interop
Imports Office = Microsoft.Office.Core
Module COMJSV8_TransPPSel

Public Function TransJBV6SelWithHiddenSheet() As Long
    Dim lResult As Long
    TransJBV6SelWithHiddenSheet = 0


    TransJBV6SelWithHiddenSheet = lResult
End Function

Public Function CanTranslate() As Boolean
    CanTranslate = True

End Function
''' <summary>
''' Returns -1 on an engine failure, a cancel or a selection that is not text. A selection whose
''' shape range is an OLE object skips all translation, reaches errbis and still returns 0.
''' </summary>
Public Function JSVRSelTrans() As Long
    Dim oCompleteDialog As New COMJSV8_CompleteDialog
    Dim oAssertDialog As New COMJSV8_AssertDialog
    Dim bCliped As Boolean
    Dim lRet As Long
    On Error GoTo err

    ' MutexTrans is set before the engine starts, so any new early exit added below must also make
    ' the "Get" call, as both exit labels do.
    lRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)
    lRet = JSWordAppInitial(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 3, 4)
    If (lRet <> 0) Then
        lRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
        JSVRSelTrans = -1   '其它错误,退出
        Exit Function
    End If
    ' From here errors and failed engine calls jump to err, which closes the engine, releases
    ' MutexTrans and returns -1. errbis is the normal exit: it does the same and returns 0.
    On Error GoTo err

    ' Only a text selection is handled; shapes, slides or an empty selection take the error exit.
    If Not (oPPoint.ActiveWindow.Selection.Type = PowerPoint.PpSelectionType.ppSelectionText) Then    '不是PowerPoint的文本内容
        GoTo err   '其它错误,退出

    End If
    ' The confirmation appears only when text will be overwritten in place and alerts are on.
    ' gbCanceled is read after the modal dialog closes.
    If regDataNew.bSelToClipboard = False Then
        If regDataNew.bDisplayAlert = True Then
            oAssertDialog.ShowDialog()
            If gbCanceled = True Then  '用户按取消键
                GoTo err
            End If
        End If
    End If
    Dim oSelection As PowerPoint.Selection
    oSelection = oPPoint.ActiveWindow.Selection
    Dim bTransFinish As Boolean
    With oSelection
        If Not .ShapeRange.Type = Office.MsoShapeType.msoEmbeddedOLEObject And Not .ShapeRange.Type = Office.MsoShapeType.msoLinkedOLEObject Then
            Dim sngFontSize As Single
            sngFontSize = .TextRange.Characters.Font.Size
            ' In clipboard mode the whole range goes to the engine once and the slide is left
            ' unchanged. bCliped later decides whether the completion dialog appears.
            If (regDataNew.bSelToClipboard = True) Then     '是翻译到剪贴板,不是翻译选择文本.

                lRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                .TextRange.Copy()
                bCliped = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)

                If bCliped Then '是否清贴板成功
                Else
                    GoTo err    '其它错误,退出
                End If
            Else
                ' This prescan looks for any line ending in character 11, the line break
                ' PowerPoint uses inside a paragraph. One match is enough, so the scan jumps to
                ' exitAll at the first hit.
                Dim nParagraphsCount As Integer
                nParagraphsCount = .TextRange.Paragraphs.Count
                bTransFinish = False
                For i = nParagraphsCount To 1 Step -1
                    Dim nLinesCount As Integer
                    nLinesCount = .TextRange.Paragraphs(i).Lines.Count
                    For j = nLinesCount To 1 Step -1
                        Dim ncharacterCount As Integer
                        ncharacterCount = .TextRange.Paragraphs(i).Lines(j).Characters.Count
                        Dim nLastchar As Integer
                        If ncharacterCount > 0 Then nLastchar = Asc(.TextRange.Paragraphs(i).Lines(j).Characters(ncharacterCount, 1).Text)
                        If nLastchar = 11 Then  '如果发现有11
                            bTransFinish = True
                            GoTo exitAll
                        End If
                    Next j
                Next i
exitAll:
                If bTransFinish Then    '如果已经经过检查,存在换行符了.
                    ' Lines are translated one at a time from the last paragraph and line
                    ' backwards. Pasting a translation of a different length then cannot shift the
                    ' positions of lines still waiting to be processed.
                    For i = nParagraphsCount To 1 Step -1
                        Dim nLinesCount As Integer
                        nLinesCount = .TextRange.Paragraphs(i).Lines.Count
                        For j = nLinesCount To 1 Step -1
                            Dim ncharacterCount As Integer
                            ncharacterCount = .TextRange.Paragraphs(i).Lines(j).Characters.Count
                            Dim nLastchar As Integer
                            If ncharacterCount > 0 Then nLastchar = Asc(.TextRange.Paragraphs(i).Lines(j).Characters(ncharacterCount, 1).Text)
                            ' A trailing 13, 11 or 10 is left out of the copy so the break
                            ' survives the paste. For example, "Hello" plus character 11 is 6
                            ' characters, so characters 1 to 5 are copied and replaced.
                            If ((nLastchar = 13) Or (nLastchar = 11) Or (nLastchar = 10)) Then
                                ncharacterCount = ncharacterCount - 1
                            End If

                            ' A line holding only a break character drops to 0 here and is
                            ' skipped.
                            If (ncharacterCount > 0) Then
                                lRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                .TextRange.Paragraphs(i).Lines(j).Characters(1, ncharacterCount).Copy()
                                Dim lCopylen As Long
                                lCopylen = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                If lCopylen > 0 Then    '清贴板成功
                                    ' The engine's result on the clipboard is pasted over exactly
                                    ' the characters that were copied, and the clipboard is then
                                    ' emptied for the next line.
                                    .TextRange.Paragraphs(i).Lines(j).Characters(1, ncharacterCount).Paste()
                                    My.Computer.Clipboard.Clear()
                                Else
                                    GoTo err
                                End If
                            End If
                        Next j
                    Next i
                Else
                    ' With no inner line breaks, the whole range is translated in one call and its
                    ' Text is replaced in a single assignment.
                    lRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                    .TextRange.Copy()
                    Dim lCopylen As Long
                    lCopylen = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                    If lCopylen > 0 Then    '清贴板成功
                        .TextRange.Text = My.Computer.Clipboard.GetText
                        My.Computer.Clipboard.Clear()
                    Else
                        GoTo err
                    End If
                End If
            End If
        End If
    End With

errbis:
    lRet = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
    If regDataNew.bSelToClipboard Then
        ' Shown non-modally, and only after a clipboard-mode run whose engine call succeeded.
        If bCliped And regDataNew.bDisplayCompleteMessage Then      '检查是否已经完成翻译
            oCompleteDialog.Show()
        End If
    End If
    JSVRSelTrans = 0
    lRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

    Exit Function
err:
    JSVRSelTrans = -1   '其它错误,退出

    lRet = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
    lRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
    Exit Function

End Function


''' <summary>
''' Translates the text of every item in a grouped shape and recurses into each item. It returns
''' False at the first failure at this level, otherwise True. In clipboard mode nothing on the slide
''' is changed.
''' </summary>
Function RGItemCall(ByVal s As PowerPoint.Shape) As Boolean
    On Error GoTo err
    Dim nParagraphsCount As Integer
    Dim lRet As Long
    For i = 1 To s.GroupItems.Count
        ' OLE items are not translated, but the recursion at the end of the loop still visits
        ' them.
        If s.GroupItems.Item(i).Type = Office.MsoShapeType.msoEmbeddedOLEObject Or s.GroupItems.Item(i).Type = Office.MsoShapeType.msoLinkedOLEObject Then
            '不支持OLE对象

        ElseIf s.GroupItems.Item(i).Type = Office.MsoShapeType.msoTextEffect Then
            ' WordArt text is placed on the clipboard directly as a string, rather than copied
            ' from the shape.
            My.Computer.Clipboard.Clear()
            My.Computer.Clipboard.SetText(s.GroupItems.Item(i).TextEffect.Text)
            If regDataNew.bSelToClipboard Then '是翻译到剪贴板,不是翻译选择文本.
                Dim bCliped As Boolean
                bCliped = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                If bCliped Then '是否清贴板成功
                Else
                    GoTo err    '其它错误,退出
                End If
            Else
                Dim lCopylen As Long
                lCopylen = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                If lCopylen > 0 Then
                    ' In-place mode writes the engine's result back into the WordArt text.
                    s.GroupItems.Item(i).TextEffect.Text = My.Computer.Clipboard.GetText()
                    My.Computer.Clipboard.Clear()
                Else
                    My.Computer.Clipboard.Clear()
                    GoTo err
                End If
            End If
        ElseIf s.GroupItems.Item(i).HasTextFrame Then
            If s.GroupItems.Item(i).TextFrame.HasText Then
                Dim tRange As PowerPoint.TextRange = s.GroupItems.Item(i).TextFrame.TextRange
                nParagraphsCount = tRange.Paragraphs.Count
                For j = 1 To nParagraphsCount
                    ' Each paragraph takes its own round trip through the engine, and its Text is
                    ' replaced with the translation, unless it goes to the clipboard.
                    lRet = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                    tRange.Paragraphs(j).Copy()
                    Dim lCopylen As Long
                    lCopylen = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 4)
                    If lCopylen > 0 Then    '清贴板成功
                        ' In clipboard mode the result is neither written back nor cleared from
                        ' the clipboard.
                        If regDataNew.bSelToClipboard = False Then
                            tRange.Paragraphs(j).Text = My.Computer.Clipboard.GetText()
                            My.Computer.Clipboard.Clear()
                        End If
                    Else
                        My.Computer.Clipboard.Clear()
                        GoTo err
                    End If
                Next j
                tRange = Nothing
            End If
        End If
        ' The recursive result is discarded, so a failure inside a nested item does not stop this
        ' loop or change this call's return value.
        RGItemCall(s.GroupItems.Item(i))
    Next i
    Return (True)
err:
    Return (False)
End Function

End Module
