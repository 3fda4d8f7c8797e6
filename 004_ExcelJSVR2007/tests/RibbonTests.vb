' The Excel ribbon's jobs but the translations, each through the ribbon as the Office host joins it
' (OfficeHost.Session), with a registry of its own and its dialogs answered by DialogAnswerer.
Imports Microsoft.Win32
Imports OfficeHost

''' <summary>
''' Unlike the PowerPoint tests, this class sets itself up: a temporary one-sheet book and a reset
''' registry for each test.
''' </summary>
Public Class RibbonTests
    Implements IDisposable

    Private Const Settings As String = "HKEY_CURRENT_USER\Software\Quatevel\ExciteOffice\EXCEL"
    ''' <summary>
    ''' GetTempFileName creates the file, which the constructor then overwrites and Dispose deletes.
    ''' </summary>
    Private ReadOnly book As String = IO.Path.GetTempFileName()

    Public Sub New()
        TestRegistry.Reset()
        IO.File.WriteAllText(book, "sheet: Sheet1" & vbLf & "text A1: Hello" & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' This clears the language variable that the load test sets, so the next test sees the
        ' default.
        Environment.SetEnvironmentVariable("EXCITE_LANGUAGES", Nothing)
        IO.File.Delete(book)
    End Sub

    ''' <summary>
    ''' Start takes no settings. Tests change the registry between sessions instead.
    ''' </summary>
    Private Function Start() As Session
        Dim s As New Session(GetType(ThisAddIn).Assembly.Location, book)
        s.Ribbon.OnLoad()
        Return s
    End Function

    <Fact>
    Public Sub Load_WritesDefaultsAtFirstRunAndFillsTheRibbonFromTheEngine()
        Environment.SetEnvironmentVariable("EXCITE_LANGUAGES", "5")
        Registry.SetValue(TestRegistry.Machine, "TITLE", "Office Test")
        Dim s As Session = Start()
        Assert.Equal("True", Registry.GetValue(Settings, "CREATE_NEW_BOOK", Nothing))
        Assert.Equal("Office Test", s.Controls().First(Function(c) c.Name = "COMJSVRAddin").Label)
        Assert.Equal("中国語(簡)→日本語▼", s.Button("TransMethodBtn").Label)
        Assert.Equal("ブック翻訳      ▼", s.Button("BSRSelBtn").Label)
        Assert.Matches("^翻訳ご利用率： \d+%$", s.Button("JUMPEXITEBTN").SuperTip)
        s.Close()

        ' A saved pair beyond the installed ones falls back to the first.
        Registry.SetValue(Settings, "CJJC_SELECT", "4")
        ' Scope 2 is the sheet scope, so the label must show sheet translation.
        Registry.SetValue(Settings, "BSR_SELECT", "2")
        s = Start()
        Assert.Equal("中国語(簡)→日本語▼", s.Button("TransMethodBtn").Label)
        Assert.Equal("シート翻訳     ▼", s.Button("BSRSelBtn").Label)
        s.Close()
        ' Close writes back the fallback pair, so the saved 4 becomes 1.
        Assert.Equal("1", Registry.GetValue(Settings, "CJJC_SELECT", Nothing))
    End Sub

    <Fact>
    Public Sub TransMethodBtn_ChosenPairBecomesLabelAndSetting()
        Dim s As Session = Start()
        ' Index 3 with OK selects the fourth pair. It is stored as "4" and shown on the label at
        ' once.
        Dim seen = DialogAnswerer.ClickAnswering(s, "TransMethodBtn", DialogAnswerer.Choose(3, "OK"))
        Assert.Contains("日本語→中国語(簡)", seen.Single())
        Assert.Equal("日本語→中国語(簡)▼", s.Button("TransMethodBtn").Label)
        ' After the cancel, the label must still show the pair chosen before.
        DialogAnswerer.ClickAnswering(s, "TransMethodBtn", DialogAnswerer.Choose(0, "キャンセル"))
        Assert.Equal("日本語→中国語(簡)▼", s.Button("TransMethodBtn").Label)
        s.Close()
        Assert.Equal("4", Registry.GetValue(Settings, "CJJC_SELECT", Nothing))
    End Sub

    <Fact>
    Public Sub BSRSelBtn_ChosenScopeBecomesLabelAndSetting()
        Dim s As Session = Start()
        DialogAnswerer.ClickAnswering(s, "BSRSelBtn", DialogAnswerer.Choose(2, "OK"))
        ' Spaces are removed so that only the text is checked, not the label's padding.
        Assert.Equal("範囲指定翻訳▼", s.Button("BSRSelBtn").Label.Replace(" ", ""))
        DialogAnswerer.ClickAnswering(s, "BSRSelBtn", DialogAnswerer.Choose(1, "キャンセル"))
        s.Close()
        ' Index 2 with OK gives "3". The later cancel with index 1 must not change it.
        Assert.Equal("3", Registry.GetValue(Settings, "BSR_SELECT", Nothing))
    End Sub

    <Fact>
    Public Sub EnvSettingBTN_OkKeepsChangesForTheNextLoadAndCancelDropsThem()
        Dim s As Session = Start()
        ' This builds one set of edits that can end with either button.
        Dim edit = Function(font As String, button As String) As Action(Of Form)
                       Return Sub(f)
                                  DirectCast(f.Controls("CreateBook"), CheckBox).Checked = False
                                  DirectCast(f.Controls("SelToClipboard"), CheckBox).Checked = True
                                  f.Controls("SJISFont").Text = font
                                  DialogAnswerer.Click(button)(f)
                              End Sub
                   End Function
        ' The settings button in Excel is EnvSettingBTN_New.
        DialogAnswerer.ClickAnswering(s, "EnvSettingBTN_New", edit("IPAGothic", "OK"))
        s.Close()
        Assert.Equal("False", Registry.GetValue(Settings, "CREATE_NEW_BOOK", Nothing))
        Assert.Equal("True", Registry.GetValue(Settings, "SELECTION_TO_CLIPBOARD", Nothing))
        Assert.Equal("IPAGothic", Registry.GetValue(Settings, "SJISFONT", Nothing))

        s = Start()
        Dim shown As Boolean
        DialogAnswerer.ClickAnswering(s, "EnvSettingBTN_New", Sub(f)
                                             ' This checks that both the saved font and the
                                             ' unchecked CreateBook came back in the new session.
                                             shown = f.Controls("SJISFont").Text = "IPAGothic" AndAlso Not DirectCast(f.Controls("CreateBook"), CheckBox).Checked
                                             DirectCast(f.Controls("CreateBook"), CheckBox).Checked = True
                                             DialogAnswerer.Click("キャンセル")(f)
                                         End Sub)
        s.Close()
        Assert.True(shown)
        ' The cancelled re-check must leave CREATE_NEW_BOOK at "False".
        Assert.Equal("False", Registry.GetValue(Settings, "CREATE_NEW_BOOK", Nothing))
    End Sub

    <Theory>
    <InlineData("JUMPEXITEBTN", "translation site")>
    <InlineData("ExciteHelpBTN", "translation help")>
    <InlineData("VerInfoBTN", "Languages installed: 31")>
    <InlineData("TransStateBTN", "Characters translated:")>
    Public Sub EngineButtons_ShowTheEnginesMessage(control As String, message As String)
        Dim s As Session = Start()
        ' Each engine button shows one message box closed with OK. Only a fragment of its text is
        ' matched.
        Dim seen = DialogAnswerer.ClickAnswering(s, control, DialogAnswerer.Click("OK"))
        s.Close()
        Assert.Contains(message, seen.Single())
    End Sub

    <Fact>
    Public Sub RefReibunBTN_StartsTheToolTheMachineKeyNames()
        ' There is no test folder here, so the tool gets its own temporary directory, which this
        ' test does not delete.
        Dim dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        Dim marker As String = TestRegistry.SampleTool(dir)
        Dim s As Session = Start()
        s.Click("RefReibunBTN")
        s.Close()
        Assert.True(TestRegistry.Appears(marker))
    End Sub
End Class
