' The Word add-in's jobs, each through ThisAddIn and the ribbon as the Office host joins them
' (OfficeHost.Session), on a document in the Word stand-in's text format, with a registry of its own
' and the dialogs answered by DialogAnswerer.
Imports Microsoft.Win32
Imports OfficeHost

''' <summary>
''' Each test gets its own temporary folder for doc.txt, the translated copies beside it and the
''' sample tool, plus a registry emptied by Reset.
''' </summary>
Public Class WordTests
    Implements IDisposable

    Private Const Settings As String = "HKEY_CURRENT_USER\Software\Quatevel\ExciteOffice\Word"
    ''' <summary>
    ''' A random folder under the temporary path, also used as HOME for the child host and as the
    ''' sample tool's folder. Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    Private ReadOnly doc As String = IO.Path.Combine(dir, "doc.txt")

    ' Two of each kind of content the full translation reaches.
    Private Const Full As String =
        "p(Heading 1) 見出し一" & vbLf &
        "p 本文一{fn:脚注一}と{en:文末一}と{cm:コメント一}です。" & vbLf &
        "row セル一 | セル二" & vbLf & "row セル三 | セル四" & vbLf &
        "p(Heading 1) 見出し二" & vbLf &
        "p 本文二{fn:脚注二}と{en:文末二}と{cm:コメント二}です。" & vbLf &
        "row 表二 | 表二右" & vbLf &
        "p 絵{pic}と{wordart:ワードアート一}と{wordart:ワードアート二}" & vbLf &
        "p {xe:索引一}" & vbLf & "p {xe:索引二}" & vbLf &
        "toc" & vbLf & "index" & vbLf &
        "textbox 箱一" & vbLf & "textbox 箱二¶箱二の二" & vbLf &
        "header ヘッダー一¶ヘッダー二" & vbLf & "footer フッター一¶フッター二" & vbLf

    Public Sub New()
        TestRegistry.Reset()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' EXCITE_LANGUAGES is process-wide and read by InstalledLanguages on every call, so a
        ' value a test set would change the installed languages for later tests. Unset, it means
        ' all 31.
        Environment.SetEnvironmentVariable("EXCITE_LANGUAGES", Nothing)
        IO.Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' CJJC_SELECT 1 is the pair whose engine code shows as the "[10] " prefix. Its Japanese target
    ''' puts SJISFONT and language 1041 around translated runs.
    ''' </summary>
    Private Function Start(text As String, Optional createBook As String = "True", Optional toClipboard As String = "False") As Session
        IO.File.WriteAllText(doc, text)
        Dim values() As String = {"CREATE_NEW_BOOK", createBook, "SELECTION_TO_CLIPBOARD", toClipboard, "DISPLAY_ALERT", "True",
                                  "DISPLAY_COMPLETE_MESSAGE", "True", "CJJC_SELECT", "1", "SJISFONT", "ＭＳ 明朝"}
        ' Values holds name, value pairs, so the loop steps by two and writes each name with the
        ' string after it.
        For k As Integer = 0 To values.Length - 1 Step 2
            Registry.SetValue(Settings, values(k), values(k + 1))
        Next
        Dim s As New Session(GetType(ThisAddIn).Assembly.Location, doc)
        s.Ribbon.OnLoad()
        Return s
    End Function

    Private Shared Function Text(session As Session) As String
        ' Unlike the Excel tests, the text is compared as returned, without CRLF normalisation.
        Return session.App.ToText()
    End Function

    <Fact>
    Public Sub Startup_TranslatesTheClipboardWhenWordsCommandLineSaysJSALLTRANS_OK()
        Clipboard.SetText("こんにちは")
        Dim host As String = GetType(Session).Assembly.Location
        ' Runs the host as its own program under mono, with doc.txt and args as Word's command
        ' line. Standard output is collected for the usage line.
        Dim run = Function(args As String)
                      Dim p As New Process With {.StartInfo = New ProcessStartInfo("mono", """" & host & """ """ & doc & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True}}
                      p.StartInfo.EnvironmentVariables("OFFICEHOST_ADDIN") = GetType(ThisAddIn).Assembly.Location
                      p.StartInfo.EnvironmentVariables("HOME") = dir ' Mono's user registry for the host
                      p.Start()
                      ' Output is read asynchronously so the child cannot block on a full pipe
                      ' while this process waits for it.
                      Dim out As Threading.Tasks.Task(Of String) = p.StandardOutput.ReadToEndAsync()
                      ' The clipboard is this process's: it answers the host while waiting.
                      Do Until p.WaitForExit(20)
                          ' WaitForExit(20) polls every 20 ms, and DoEvents between polls lets
                          ' this process serve clipboard requests.
                          Application.DoEvents()
                      Loop
                      Return out.Result
                  End Function
        IO.File.WriteAllText(doc, "p 本文" & vbLf)
        ' Each run is a new process, so the engine's counter starts at zero. OK translates the 5
        ' characters of "こんにちは": ceil(5 × 100 / 10000) = 1%. NO translates nothing, so 0%.
        Assert.Contains("翻訳ご利用率： 1%", run("JSALLTRANS OK"))
        Assert.Contains("翻訳ご利用率： 0%", run("JSALLTRANS NO"))
    End Sub

    <Fact>
    Public Sub Load_WritesDefaultsAtFirstRunAndFillsTheRibbonFromTheEngine()
        ' 5 is Japanese (1) plus Simplified Chinese (4), so only pairs 02 and 20 are known, and
        ' the first label is Simplified Chinese to Japanese.
        Environment.SetEnvironmentVariable("EXCITE_LANGUAGES", "5")
        Registry.SetValue(TestRegistry.Machine, "TITLE", "Office Test")
        IO.File.WriteAllText(doc, "p 本文" & vbLf)
        Dim s As New Session(GetType(ThisAddIn).Assembly.Location, doc)
        s.Ribbon.OnLoad()
        ' Reset left no settings, so the first load writes the defaults, CREATE_NEW_BOOK among
        ' them.
        Assert.Equal("True", Registry.GetValue(Settings, "CREATE_NEW_BOOK", Nothing))
        Assert.Equal("Office Test", s.Controls().First(Function(c) c.Name = "COMJSVRAddin").Label)
        Assert.Equal("中国語(簡)→日本語▼", s.Button("TransMethodBtn").Label)
        Assert.Matches("^翻訳ご利用率： \d+%$", s.Button("JUMPEXITEBTN").SuperTip)
        s.Close()
        ' A saved pair beyond the installed ones falls back to the first, and Close keeps that.
        Registry.SetValue(Settings, "CJJC_SELECT", "4")
        s = New Session(GetType(ThisAddIn).Assembly.Location, doc)
        s.Ribbon.OnLoad()
        Assert.Equal("中国語(簡)→日本語▼", s.Button("TransMethodBtn").Label)
        s.Close()
        Assert.Equal("1", Registry.GetValue(Settings, "CJJC_SELECT", Nothing))
    End Sub

    <Fact>
    Public Sub TransMethodBtn_ChosenPairBecomesLabelAndSetting()
        Dim s As Session = Start("p 本文" & vbLf)
        ' Choosing index 3 with OK changes the label. The later cancel keeps it even though index
        ' 0 was chosen, and the setting after Close is "4".
        DialogAnswerer.ClickAnswering(s, "TransMethodBtn", DialogAnswerer.Choose(3, "OK"))
        Assert.Equal("日本語→中国語(簡)▼", s.Button("TransMethodBtn").Label)
        DialogAnswerer.ClickAnswering(s, "TransMethodBtn", DialogAnswerer.Choose(0, "キャンセル"))
        Assert.Equal("日本語→中国語(簡)▼", s.Button("TransMethodBtn").Label)
        s.Close()
        Assert.Equal("4", Registry.GetValue(Settings, "CJJC_SELECT", Nothing))
    End Sub

    <Fact>
    Public Sub EnvSettingBTN_OkKeepsChangesAndCancelDropsThem()
        Dim s As Session = Start("p 本文" & vbLf)
        ' OK keeps the unchecked box and the new font. The second dialog re-checks the box but
        ' cancels, so the registry after Close still holds "False".
        DialogAnswerer.ClickAnswering(s, "EnvSettingBTN", Sub(f)
                                         DirectCast(f.Controls("CreateBook"), CheckBox).Checked = False
                                         f.Controls("SJISFont").Text = "IPAGothic"
                                         DialogAnswerer.Click("OK")(f)
                                     End Sub)
        DialogAnswerer.ClickAnswering(s, "EnvSettingBTN", Sub(f)
                                         DirectCast(f.Controls("CreateBook"), CheckBox).Checked = True
                                         DialogAnswerer.Click("キャンセル")(f)
                                     End Sub)
        s.Close()
        Assert.Equal("False", Registry.GetValue(Settings, "CREATE_NEW_BOOK", Nothing))
        Assert.Equal("IPAGothic", Registry.GetValue(Settings, "SJISFONT", Nothing))
    End Sub

    <Theory>
    <InlineData("JUMPEXITEBTN", "translation site")>
    <InlineData("ExciteHelpBTN", "translation help")>
    <InlineData("VerInfoBTN", "Languages installed: 31")>
    <InlineData("TransStateBTN", "Characters translated:")>
    Public Sub EngineButtons_ShowTheEnginesMessage(control As String, message As String)
        ' Each button reaches an engine call that shows a message box. "Languages installed: 31"
        ' holds because EXCITE_LANGUAGES is unset.
        Dim s As Session = Start("p 本文" & vbLf)
        Dim seen = DialogAnswerer.ClickAnswering(s, control, DialogAnswerer.Click("OK"))
        s.Close()
        Assert.Contains(message, seen.Single())
    End Sub

    <Fact>
    Public Sub RefReibunBTN_StartsTheToolTheMachineKeyNames()
        ' Written before Start, which does not clear the registry, so the add-in finds INSTPATH
        ' and FNBUNREI at the click.
        Dim marker As String = TestRegistry.SampleTool(dir)
        Dim s As Session = Start("p 本文" & vbLf)
        s.Click("RefReibunBTN")
        s.Close()
        ' The tool runs as a separate process, so its marker is polled for rather than expected at
        ' once.
        Assert.True(TestRegistry.Appears(marker))
    End Sub

    <Fact>
    Public Sub ALLTransBTN_TranslatesEveryPartIntoACopyShownBesideTheOriginal()
        Dim s As Session = Start(Full)
        ' An earlier copy keeps its name: the new one takes the next number.
        IO.File.WriteAllText(IO.Path.Combine(dir, "doc_EJ1.txt"), "p 先の訳" & vbLf)
        Dim seen = DialogAnswerer.ClickAnswering(s, "ALLTransBTN", DialogAnswerer.Click("Yes"))
        Assert.Contains("doc_EJ2.txt", seen.Single())
        Dim copy As String = IO.File.ReadAllText(IO.Path.Combine(dir, "doc_EJ2.txt"))
        ' Samples from each kind of content: headings, body, footnotes, endnotes, comments, table
        ' cells, WordArt, index entries, text boxes, headers and footers.
        For Each piece In {"見出し一", "本文一", "脚注一", "文末一", "コメント一", "です。", "セル四", "表二右", "見出し二", "コメント二",
                           "ワードアート一", "ワードアート二", "索引二", "箱一", "箱二の二", "ヘッダー二", "フッター一"}
            Assert.Contains("[10] " & piece, copy)
        Next
        ' The table of contents and the index are rebuilt from the translated headings and
        ' entries, indented under their markers.
        Assert.Contains("toc" & vbLf & "  [10] 見出し一" & vbLf & "  [10] 見出し二" & vbLf & "index" & vbLf & "  [10] 索引一" & vbLf & "  [10] 索引二", copy)
        Assert.Contains("{fefont=ＭＳ 明朝;felang=1041:[10] 本文一}{fn:", copy)
        ' The original file on disk is left unchanged.
        Assert.Equal(Full, IO.File.ReadAllText(doc))
        Assert.Equal("p 先の訳" & vbLf, IO.File.ReadAllText(IO.Path.Combine(dir, "doc_EJ1.txt")))
        Assert.StartsWith("side by side: doc_EJ2.txt | doc.txt", Text(s))

        ' Answering No makes no copy and translates nothing.
        DialogAnswerer.ClickAnswering(s, "ALLTransBTN", DialogAnswerer.Click("No"))
        ' doc.txt, doc_EJ1.txt and doc_EJ2.txt only: No added no copy.
        Assert.Equal(3, IO.Directory.GetFiles(dir).Length)
        s.Close()
    End Sub

    <Fact>
    Public Sub ALLTransBTN_TranslatesInPlaceOnlyAfterTheConfirmation()
        Dim s As Session = Start(Full, createBook:="False")
        ' Cancel at the confirmation leaves the open document without any "[10]".
        DialogAnswerer.ClickAnswering(s, "ALLTransBTN", DialogAnswerer.Click("キャンセル"))
        Assert.DoesNotContain("[10]", Text(s))
        DialogAnswerer.ClickAnswering(s, "ALLTransBTN", DialogAnswerer.Click("継続"))
        Dim result As String = Text(s)
        ' The footnote inside the translated body paragraph is itself translated and wrapped.
        Assert.Contains("p {fefont=ＭＳ 明朝;felang=1041:[10] 本文二}{fn:{fefont=ＭＳ 明朝;felang=1041:[10] 脚注二}}", result)
        Assert.Contains("footer {fefont=ＭＳ 明朝;felang=1041:[10] フッター一}¶{fefont=ＭＳ 明朝;felang=1041:[10] フッター二}", result)
        ' In-place changes stay in the open session; the file on disk still holds Full.
        Assert.Equal(Full, IO.File.ReadAllText(doc))
        s.Close()
    End Sub

    <Fact>
    Public Sub ALLTransBTN_TranslatesTheVisibleTextOfAParagraphThatStartsHidden()
        Dim s As Session = Start("p {hidden:隠し}本文" & vbLf & "p 次" & vbLf, createBook:="False")
        DialogAnswerer.ClickAnswering(s, "ALLTransBTN", DialogAnswerer.Click("継続"))
        ' Only the visible text, translated, remains in the first paragraph.
        Assert.Contains("p {fefont=ＭＳ 明朝;felang=1041:[10] 本文}" & vbLf & "p {fefont=ＭＳ 明朝;felang=1041:[10] 次}", Text(s))
        s.Close()
    End Sub

    <Fact>
    Public Sub Translations_RefusedWhenTheEngineCannotStartThePair()
        Dim s As Session = Start("p 本文" & vbLf & "select 0 2" & vbLf, createBook:="False")
        ' Set after Start, so the click sees only Japanese and Simplified Chinese. Pair "10" needs
        ' English, bit 2, and 5 And 2 = 0, so the engine refuses it before any dialog.
        Environment.SetEnvironmentVariable("EXCITE_LANGUAGES", "5")
        Assert.Empty(DialogAnswerer.ClickAnswering(s, "ALLTransBTN"))
        Assert.Empty(DialogAnswerer.ClickAnswering(s, "SelTransBTN"))
        Assert.DoesNotContain("[10]", Text(s))
        s.Close()
    End Sub

    <Fact>
    Public Sub ALLTransBTN_AbortButtonStopsTheTranslation()
        ' 400 paragraphs give the progress dialog time to appear before the last paragraph and the
        ' footer are reached.
        Dim s As Session = Start(String.Concat(Enumerable.Repeat("p 段落" & vbLf, 400)) & "p 最後" & vbLf & "footer フッター" & vbLf, createBook:="False")
        ' Overrides Start's "True" so that no confirmation comes before the progress dialog.
        Registry.SetValue(Settings, "DISPLAY_ALERT", "False")
        Using answerer As New DialogAnswerer()
            answerer.OnForm("COMJSV8_TransKeikaDlg", DialogAnswerer.Click("中止"))
            s.Click("ALLTransBTN")
        End Using
        Dim result As String = Text(s)
        ' The last paragraph and the footer keep their untranslated text, so the run stopped
        ' before them.
        Assert.Contains("p 最後", result)
        Assert.Contains("footer フッター", result)
        s.Close()
    End Sub

    <Fact>
    Public Sub SelTransBTN_ReplacesTheSelectedParagraphsAfterTheConfirmation()
        Const Three As String = "p 一つ目の段落" & vbLf & "p 二つ目{pic}の段落" & vbLf & "p 三つ目の段落" & vbLf & "select 2 12" & vbLf
        Dim s As Session = Start(Three)
        DialogAnswerer.ClickAnswering(s, "SelTransBTN", DialogAnswerer.Click("キャンセル"))
        Assert.DoesNotContain("[10]", Text(s))
        DialogAnswerer.ClickAnswering(s, "SelTransBTN", DialogAnswerer.Click("継続"))
        ' Text around the picture is translated in pieces, with the picture kept between them. The
        ' rest of the second paragraph stays, and the third paragraph is untouched.
        Assert.Contains("p {fefont=ＭＳ 明朝;felang=1041:[10] 一つ目の段落}" & vbLf & "p {fefont=ＭＳ 明朝;felang=1041:[10] 二つ目}{pic}{fefont=ＭＳ 明朝;felang=1041:[10] の}段落" & vbLf & "p 三つ目の段落", Text(s))
        s.Close()
    End Sub

    <Fact>
    Public Sub SelTransBTN_WithSelToClipboardLeavesTheResultOnTheClipboard()
        Dim s As Session = Start("p 一つ目の段落" & vbLf & "p 二つ目の段落" & vbLf & "select 0 10" & vbLf, toClipboard:="True")
        Dim seen = DialogAnswerer.ClickAnswering(s, "SelTransBTN", DialogAnswerer.Click("OK"))
        Assert.Contains("翻訳完了", seen.Single())
        ' The two selected pieces are joined with CRLF, while the document itself stays
        ' untranslated.
        Assert.Equal("[10] 一つ目の段落" & vbCrLf & "[10] 二つ目", Clipboard.GetText())
        Assert.DoesNotContain("[10]", Text(s))
        s.Close()
    End Sub
End Class
