' The PowerPoint ribbon's jobs but the translations, each through the ribbon as the Office host
' joins it.
Imports Microsoft.Win32
Imports OfficeHost

''' <summary>
''' Each test gets a fresh registry and a two-slide deck from AddInTest, and starts the add-in with
''' Start(), which also loads the ribbon.
''' </summary>
Public Class RibbonTests
    Inherits AddInTest


    <Fact>
    Public Sub LoadAndClose_DefaultsAtFirstRunTablesFromTheEngineSettingsSaved()
        ' The engine reads this variable to decide which pairs count as installed. Under this
        ' value the first pair is 中国語(簡)→日本語 and a saved pair 4 is not installed.
        ' AddInTest.Dispose clears the variable so later tests see the default.
        Environment.SetEnvironmentVariable("EXCITE_LANGUAGES", "5")
        ' The TITLE value under the machine key becomes the label of the ribbon group
        ' COMPPJSVRAddin, checked below.
        Registry.SetValue(TestRegistry.Machine, "TITLE", "Office Test")
        ' The first start on a reset registry is where Load writes the defaults, such as
        ' CREATE_NEW_BOOK=True.
        Dim s As Session = Start()
        Assert.Equal("True", Registry.GetValue(Settings, "CREATE_NEW_BOOK", Nothing))
        Assert.Equal("Office Test", s.Controls().First(Function(c) c.Name = "COMPPJSVRAddin").Label)
        Assert.Equal("中国語(簡)→日本語▼", s.Button("TransMethodBtn").Label)
        Assert.Equal("プレゼンテーション翻訳▼", s.Button("BSRSelBtn").Label)
        ' The pattern is anchored at both ends, so the superTip must be exactly the usage-rate
        ' text, a number and a percent sign.
        Assert.Matches("^翻訳ご利用率： \d+%$", s.Button("JUMPEXITEBTN").SuperTip)
        s.Close()

        ' A saved pair beyond the installed ones falls back to the first, and Close saves that.
        Registry.SetValue(Settings, "CJJC_SELECT", "4")
        ' Scope 3 is the range scope, and its label is checked with its exact trailing spaces.
        Registry.SetValue(Settings, "BSR_SELECT", "3")
        s = Start()
        Assert.Equal("中国語(簡)→日本語▼", s.Button("TransMethodBtn").Label)
        Assert.Equal("範囲指定翻訳       ▼", s.Button("BSRSelBtn").Label)
        s.Close()
        ' Close writes back the fallback pair, so the saved 4 becomes 1.
        Assert.Equal("1", Registry.GetValue(Settings, "CJJC_SELECT", Nothing))
    End Sub

    <Fact>
    Public Sub TransMethodBtn_ChosenPairBecomesLabelAndSetting()
        Dim s As Session = Start()
        ' Choose(7, "OK") selects list index 7, the eighth pair. The single dialog seen includes
        ' the list's items, so the pair name must be among them.
        Dim seen = DialogAnswerer.ClickAnswering(s, "TransMethodBtn", DialogAnswerer.Choose(7, "OK"))
        Assert.Contains("日本語→韓国語", seen.Single())
        ' A cancelled choice, even with index 0 selected, must leave the label at the pair chosen
        ' before.
        DialogAnswerer.ClickAnswering(s, "TransMethodBtn", DialogAnswerer.Choose(0, "キャンセル"))
        Assert.Equal("日本語→韓国語     ▼", s.Button("TransMethodBtn").Label)
        s.Close()
        ' The setting is one more than the list index: index 7 is stored as "8".
        Assert.Equal("8", Registry.GetValue(Settings, "CJJC_SELECT", Nothing))
    End Sub

    <Fact>
    Public Sub BSRSelBtn_ChosenScopeBecomesLabelAndSetting()
        Dim s As Session = Start()
        ' Index 1 with OK gives scope "2". The cancelled index 2 that follows must not change it.
        DialogAnswerer.ClickAnswering(s, "BSRSelBtn", DialogAnswerer.Choose(1, "OK"))
        DialogAnswerer.ClickAnswering(s, "BSRSelBtn", DialogAnswerer.Choose(2, "キャンセル"))
        Dim chosen = s.Button("BSRSelBtn").Label
        s.Close()
        Assert.Equal("2", Registry.GetValue(Settings, "BSR_SELECT", Nothing))
        ' The chosen scope's label is the one Load gives for it.
        s = Start()
        ' Both the click and Load must produce the same label text for scope 2.
        Assert.Equal(s.Button("BSRSelBtn").Label, chosen)
        s.Close()
    End Sub

    <Fact>
    Public Sub EnvSettingBTN_OkKeepsChangesForTheNextLoadAndCancelDropsThem()
        Dim s As Session = Start()
        DialogAnswerer.ClickAnswering(s, "EnvSettingBTN", Sub(f)
                                         DirectCast(f.Controls("CreateSheet"), CheckBox).Checked = False
                                         f.Controls("EnglishFont").Text = "DejaVu Serif"
                                         DialogAnswerer.Click("OK")(f)
                                     End Sub)
        ' The edits are checked in the registry only after Close.
        s.Close()
        Assert.Equal("False", Registry.GetValue(Settings, "CREATE_NEW_SHEET", Nothing))
        Assert.Equal("DejaVu Serif", Registry.GetValue(Settings, "ENGLISHFONT", Nothing))

        s = Start()
        Dim shown As Boolean
        DialogAnswerer.ClickAnswering(s, "EnvSettingBTN", Sub(f)
                                         ' This records whether the dialog opened with the font
                                         ' saved in the first session.
                                         shown = f.Controls("EnglishFont").Text = "DejaVu Serif"
                                         DirectCast(f.Controls("CreateSheet"), CheckBox).Checked = True
                                         ' Cancel must drop the checkbox change, so
                                         ' CREATE_NEW_SHEET stays "False".
                                         DialogAnswerer.Click("キャンセル")(f)
                                     End Sub)
        s.Close()
        Assert.True(shown)
        Assert.Equal("False", Registry.GetValue(Settings, "CREATE_NEW_SHEET", Nothing))
    End Sub

    <Theory>
    <InlineData("JUMPEXITEBTN", "translation site would open here, for PowerPoint")>
    <InlineData("ExciteHelpBTN", "translation help would open here, for PowerPoint")>
    <InlineData("VerInfoBTN", "Languages installed: 31")>
    <InlineData("TransStateBTN", "Characters translated:")>
    Public Sub EngineButtons_ShowTheEnginesMessage(control As String, message As String)
        Dim s As Session = Start()
        ' Each button shows one message box closed with OK. Only a fragment of its text is
        ' matched.
        Dim seen = DialogAnswerer.ClickAnswering(s, control, DialogAnswerer.Click("OK"))
        s.Close()
        Assert.Contains(message, seen.Single())
    End Sub

    <Fact>
    Public Sub RefReibunBTN_StartsTheToolTheMachineKeyNames()
        ' The tool is prepared inside the test's own folder, which AddInTest.Dispose deletes
        ' afterwards.
        Dim marker As String = TestRegistry.SampleTool(Folder)
        Dim s As Session = Start()
        s.Click("RefReibunBTN")
        s.Close()
        Assert.True(TestRegistry.Appears(marker))
    End Sub
End Class
