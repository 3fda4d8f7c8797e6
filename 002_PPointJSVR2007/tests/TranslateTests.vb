' TranslateBtn's three modes (presentation, slide, selection) through the ribbon as the Office
' host joins it, on presentations of two slides, with the engine stand-in's rule: each line gets
' the pair code in front ("[10] " for English to Japanese, the first pair).
Imports OfficeHost

''' <summary>
''' Each test writes its deck, starts the add-in, clicks TranslateBtn while answering its dialogs,
''' and then reads either the session's live text or the file that was saved.
''' </summary>
Public Class TranslateTests
    Inherits AddInTest

    ''' <summary>
    ''' This is the name the first translated copy of deck.txt gets: the base name, then "_EJ" and a
    ''' counter.
    ''' </summary>
    Private ReadOnly copy As String = IO.Path.Combine(Folder, "deck_EJ1.txt")

    ''' <summary>
    ''' This gives the presentation as it stands in the session, in the deck's text format. That
    ''' lets in-place changes be checked before Close.
    ''' </summary>
    Private Shared Function Text(s As Session) As String
        Return s.App.ToText()
    End Function

    <Fact>
    Public Sub Presentation_IntoANamedCopyAfterTheQuestion()
        ' An empty file already holds deck_EJ1.txt, so the copy must be written as deck_EJ2.txt.
        IO.File.WriteAllText(copy, "")
        Dim original As String = IO.File.ReadAllText(Deck)
        Dim s As Session = Start()
        Dim seen = DialogAnswerer.ClickAnswering(s, "TranslateBtn", DialogAnswerer.Click("Yes"))
        s.Close()
        ' The counter passes the name already taken.
        Dim saved As String = IO.File.ReadAllText(IO.Path.Combine(Folder, "deck_EJ2.txt"))
        Assert.Contains("訳文ファイル: " & Folder & "\deck_EJ2.txt", seen.Single())
        ' Translating into a copy leaves the deck on disk byte for byte as it was.
        Assert.Equal(original, IO.File.ReadAllText(Deck))
        Assert.All(Translatable(saved), Sub(l) Assert.Contains(" | [10] ", l))
        ' Translatable skips ole lines, so this check alone shows that the OLE object's text stays
        ' untranslated.
        Assert.Contains("ole | Object 2", saved)
        ' The format of each paragraph comes back; the language and the Japanese font are set.
        Assert.Matches("run size=\d+;color=255;lang=1041;ascii=Arial;fareast=ＭＳ 明朝;italic \| \[10\] Text 1a\\r", saved)
        ' The second run had no color in the source, yet the output gives it color=0. Its size may
        ' change, but underline is kept.
        Assert.Matches("run size=\d+;color=0;lang=1041;ascii=Arial;fareast=ＭＳ 明朝;underline \| \[10\] Text 1b", saved)
        Assert.Contains("wordart font=ＭＳ 明朝 | [10] Grouped art 2", saved)
        ' Each line around a line break (\v) gets its own prefix, and the paragraph end \r is
        ' kept.
        Assert.Contains("| [10] Line 2a\v[10] Line 2b\r" & vbLf, saved)
    End Sub

    <Fact>
    Public Sub Presentation_NamedWithoutExtensionKeepsItsNameInTheCopy()
        Dim name As String = IO.Path.Combine(Folder, "deck")
        IO.File.Move(Deck, name)
        ' The session is built by hand because Start() always opens the Deck path.
        Dim s As New Session(GetType(ThisAddIn).Assembly.Location, name)
        s.Ribbon.OnLoad()
        Assert.Contains("訳文ファイル: " & Folder & "\deck_EJ1", DialogAnswerer.ClickAnswering(s, "TranslateBtn", DialogAnswerer.Click("Yes")).Single())
        s.Close()
        ' The copy's name keeps the extensionless form, with nothing added after the counter.
        Assert.Contains("| [10] Text 1a", IO.File.ReadAllText(name & "_EJ1"))
    End Sub

    <Fact>
    Public Sub Presentation_InPlaceAfterTheConfirmation()
        ' With CREATE_NEW_BOOK=False the presentation is translated in place. Start saves this
        ' value over the defaults that a first run wrote.
        Dim s As Session = Start("CREATE_NEW_BOOK=False")
        Dim seen = DialogAnswerer.ClickAnswering(s, "TranslateBtn", DialogAnswerer.Click("継続"))
        Assert.Contains("元の文書は失われます", seen.Single())
        Assert.All(Translatable(Text(s)), Sub(l) Assert.Contains(" | [10] ", l))
        s.Close()
        ' In place, no copy file is written.
        Assert.False(IO.File.Exists(copy))
    End Sub

    <Fact>
    Public Sub Presentation_NeverSavedIsRefused()
        ' The "presentation untitled" head makes the deck count as never saved.
        IO.File.WriteAllText(Deck, Presentation(2, "presentation untitled"))
        Dim s As Session = Start()
        Dim seen = DialogAnswerer.ClickAnswering(s, "TranslateBtn", DialogAnswerer.Click("OK"))
        Assert.Contains("翻訳を実行する前に現在の文書を保管してください。", seen.Single())
        Assert.DoesNotContain("[10]", Text(s))
        s.Close()
    End Sub

    <Fact>
    Public Sub Presentation_AbortButtonStopsIt()
        ' Forty slides keep the translation running long enough for the abort to arrive.
        ' DISPLAY_ALERT=False skips the warning, so no other dialog gets in the way.
        IO.File.WriteAllText(Deck, Presentation(40))
        Dim s As Session = Start("CREATE_NEW_BOOK=False", "DISPLAY_ALERT=False")
        ' Once the first slide is done, the progress dialog's abort button is clicked.
        Dim result As String = Nothing
        Using watch As New Timer With {.Interval = 10}
            AddHandler watch.Tick, Sub()
                                       Dim dialog As Form = Application.OpenForms("COMJSV8_TransKeikaDlg")
                                       ' The handler acts once only, guarded by result, and only
                                       ' after "Cell 1c", the last text of slide 1, has been
                                       ' translated.
                                       If dialog Is Nothing OrElse result IsNot Nothing OrElse Not Text(s).Contains("[10] Cell 1c") Then Exit Sub
                                       result = Text(s)
                                       DialogAnswerer.Click("中止")(dialog)
                                   End Sub
            watch.Start()
            s.Click("TranslateBtn")
        End Using
        Dim final As String = Text(s)
        s.Close()
        Assert.Contains("| [10] Text 1a", final)
        ' The last slide must still hold its source text.
        Assert.Contains("| Text 40a", final)
        ' After the abort, the progress dialog must be closed.
        Assert.Null(Application.OpenForms("COMJSV8_TransKeikaDlg"))
    End Sub

    <Fact>
    Public Sub Presentation_SizesLoweredToKeepLinesAndWidths()
        ' Width model: an ASCII character is half its size wide. "[10] abcdefghij" (15) at 20 points
        ' takes 150 of 100 and a second line: 13 points keeps one line. "[10] Hi" (7) is wider than
        ' "Hi" (2) at any size: it stops at the floor of 10.
        IO.File.WriteAllText(Deck, Presentation(1) & "slide" & vbLf & "textbox width=100" & vbLf & "run size=20 | abcdefghij" & vbLf &
                                   "textbox width=400" & vbLf & "run size=20 | Hi" & vbLf)
        Dim s As Session = Start("CREATE_NEW_BOOK=False", "DISPLAY_ALERT=False")
        s.Click("TranslateBtn")
        Dim result As String = Text(s)
        s.Close()
        ' Under the width model, "[10] abcdefghij" at 13 points is 15 × 13 / 2 = 97.5 wide, which
        ' fits in 100. At 14 points it would be 105 and no longer fit.
        Assert.Contains("run size=13;color=0;lang=1041;ascii=Arial;fareast=ＭＳ 明朝 | [10] abcdefghij", result)
        ' Keeping "[10] Hi" as wide as "Hi" at 20 points (2 × 20 / 2 = 20) would need about 5.7
        ' points. That is below the floor, so the size stays at 10.
        Assert.Contains("run size=10;color=0;lang=1041;ascii=Arial;fareast=ＭＳ 明朝 | [10] Hi", result)
    End Sub

    <Fact>
    Public Sub Slide_OnASavedOneSlideCopy()
        ' The slide in view has slides before and after it.
        IO.File.WriteAllText(Deck, Presentation(3, "view slide=2"))
        ' BSR_SELECT=2 is the slide scope. With Yes, a copy holding only the slide in view is
        ' saved as deck_EJ1.txt.
        Dim s As Session = Start("BSR_SELECT=2")
        DialogAnswerer.ClickAnswering(s, "TranslateBtn", DialogAnswerer.Click("Yes"))
        s.Close()
        Dim saved As String = IO.File.ReadAllText(copy)
        ' Exactly one "slide" line means that the slides before and after the one in view were
        ' left out.
        Assert.Equal(1, saved.Split(CChar(vbLf)).Count(Function(l) l = "slide"))
        Assert.Contains("| [10] Text 2a", saved)
        Assert.All(Translatable(saved), Sub(l) Assert.Contains(" | [10] ", l))
    End Sub

    <Fact>
    Public Sub Slide_InPlaceAfterTheConfirmationOnlyTheCurrentSlide()
        ' CREATE_NEW_SHEET=False makes the slide scope work in place, after the same warning as
        ' the whole presentation.
        Dim s As Session = Start("BSR_SELECT=2", "CREATE_NEW_SHEET=False")
        Assert.Contains("元の文書は失われます", DialogAnswerer.ClickAnswering(s, "TranslateBtn", DialogAnswerer.Click("継続")).Single())
        ' Splitting on the slide lines gives the head, then slide 1, then slide 2 (the slide in
        ' view).
        Dim slides As String() = Text(s).Split({vbLf & "slide" & vbLf}, StringSplitOptions.None)
        s.Close()
        Assert.All(Translatable(slides(1)), Sub(l) Assert.DoesNotContain("[10]", l))
        Assert.All(Translatable(slides(2)), Sub(l) Assert.Contains(" | [10] ", l))
    End Sub

    <Fact>
    Public Sub Selection_ReplacedInPlaceAfterTheConfirmation()
        ' The second shape of slide 1, "Line 1a" line break "Line 1b", paragraph "Line 1c".
        IO.File.WriteAllText(Deck, Presentation(2, "view slide=1;shape=2;start=1;length=23"))
        Dim s As Session = Start("BSR_SELECT=3")
        Assert.Contains("元の文書は失われます", DialogAnswerer.ClickAnswering(s, "TranslateBtn", DialogAnswerer.Click("継続")).Single())
        Dim result As String = Text(s)
        s.Close()
        Assert.Contains("| [10] Line 1a\v[10] Line 1b\r" & vbLf, result)
        Assert.Contains("| [10] Line 1c" & vbLf, result)
        ' Only the two paragraphs of the selection change anywhere in the deck.
        Assert.Equal(2, Translatable(result).Where(Function(l) l.Contains("[10]")).Count())
    End Sub

    <Theory>
    <InlineData("No", "view slide=2", "BSR_SELECT=1")>
    <InlineData("キャンセル", "view slide=2", "CREATE_NEW_BOOK=False")>
    <InlineData("No", "view slide=2", "BSR_SELECT=2")>
    <InlineData("キャンセル", "view slide=2", "BSR_SELECT=2", "CREATE_NEW_SHEET=False")>
    <InlineData("キャンセル", "view slide=1;shape=2;start=1;length=7", "BSR_SELECT=3")>
    <InlineData(Nothing, "view slide=2", "BSR_SELECT=3")>
    Public Sub EachModeStoppedBeforeTranslatingReleasesTheTranslationState(answer As String, view As String, ParamArray settings() As String)
        ' Declined copy, cancelled warning, or (no answer) a selection that is not text.
        IO.File.WriteAllText(Deck, Presentation(2, view))
        ' Each row stops before any text changes: a declined copy, a cancelled warning, or a
        ' selection that is not text. In the last row nothing is selected, so no dialog needs an
        ' answer.
        Dim s As Session = Start(settings)
        DialogAnswerer.ClickAnswering(s, "TranslateBtn", DialogAnswerer.Click(answer))
        Assert.DoesNotContain("[10]", Text(s))
        ' Take reads MutexTrans and clears it. A value of 0 shows that the stopped mode released
        ' the translation state.
        Assert.Equal(0, EngineState.Take("MutexTrans"))
        s.Close()
    End Sub

    <Fact>
    Public Sub Selection_ToTheClipboardWithTheCompletionMessage()
        ' Length 15 covers "Text 2a", the paragraph end and "Text 2b" (7 + 1 + 7).
        IO.File.WriteAllText(Deck, Presentation(2, "view slide=2;shape=1;start=1;length=15"))
        Dim s As Session = Start("BSR_SELECT=3", "SELECTION_TO_CLIPBOARD=True")
        Dim seen As List(Of String)
        Using answerer As New DialogAnswerer()
            ' The completion dialog is answered by its form name, because OnForm answers it
            ' whether or not it is shown modally.
            answerer.OnForm("COMJSV8_CompleteDialog", DialogAnswerer.Click("OK"))
            s.Click("TranslateBtn")
            Dim deadline As Date = Now.AddSeconds(5)
            ' The message may come after Click returns, so messages are pumped for up to five
            ' seconds until it has been seen.
            Do While answerer.Seen.Count = 0 AndAlso Now < deadline
                Application.DoEvents()
            Loop
            seen = answerer.Seen
        End Using
        ' The translated paragraphs reach the clipboard joined by CRLF, and the presentation
        ' itself is left as it was (checked below).
        Assert.Equal("[10] Text 2a" & vbCrLf & "[10] Text 2b", Clipboard.GetText())
        Assert.Contains("クリップボードに出力しました", seen.Single())
        Assert.DoesNotContain("[10]", Text(s))
        s.Close()
    End Sub
End Class
