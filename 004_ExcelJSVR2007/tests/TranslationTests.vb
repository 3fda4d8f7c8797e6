' The Excel ribbon's three translations (TranslateBtn in book, sheet and range mode), through the
' ribbon as the Office host joins it, on a workbook in the Excel stand-in's text format. The engine
' stand-in writes "[01] " before each line for the pair Japanese to English (CJJC_SELECT 2), whose
' target font is the English one.
Imports Microsoft.Win32
Imports OfficeHost

''' <summary>
''' Each test gets a fresh instance, so the constructor's Reset and the Dispose below bracket every
''' test. Every test drives TranslateBtn through Start and Translate, then compares Text against
''' expected renderings built from the constants below.
''' </summary>
Public Class TranslationTests
    Implements IDisposable

    Private Const Settings As String = "HKEY_CURRENT_USER\Software\Quatevel\ExciteOffice\EXCEL"
    ''' <summary>
    ''' One temporary workbook file per test. GetTempFileName creates it empty, Start overwrites it,
    ''' and Dispose deletes it.
    ''' </summary>
    Private ReadOnly file As String = IO.Path.GetTempFileName()

    ' Two worksheets and a chart sheet behind a hidden first sheet, which no command can activate.
    Private Const Doc As String = "book: Test.xlsx
sheet: Hidden
visible: hidden
text A1: Secret
sheet: Sheet1
active: yes
selection: A1:A2
text A1: Hello
text A2: Good morning\nSee you
number B1: 42
text B2: Outside
textbox Text 1: First\nSecond
autoshape Box 2: Box
wordart Art 3: Title
wordart Art 4: Sub\nTitle
picture Pic 5:
leftheader: &""Arial""Left
rightfooter: Foot
chart: Chart1
sheet: Sheet2
text A1: Second
text C3: Third
callout Note 1: Note
centerheader: Head
"

    ''' <summary>
    ''' Sheet1 as Text renders it when untouched, without its "sheet:" and "active:" lines, which
    ''' each test prepends because where the sheet sits and whether it is active depend on the test.
    ''' The selection shows as absolute $A$1:$A$2.
    ''' </summary>
    Private Const Sheet1 As String = "selection: $A$1:$A$2
text A1: Hello
number B1: 42
text A2: Good morning\nSee you
text B2: Outside
textbox Text 1: First\nSecond
autoshape Box 2: Box
wordart Art 3: Title
wordart Art 4: Sub\nTitle
picture Pic 5: 
leftheader: &""Arial""Left
rightfooter: Foot
"

    ''' <summary>
    ''' Every non-blank line of each text cell, shape and header or footer gains the "[01] " prefix.
    ''' Cells and shapes also gain the English font, because pair 2 targets English. The number in
    ''' B1 and the picture are left alone, the header loses its &amp;"Arial" code, and the selection
    ''' collapses to $A$1.
    ''' </summary>
    Private Const Sheet1Translated As String = "selection: $A$1
text A1 [Times New Roman]: [01] Hello
number B1: 42
text A2 [Times New Roman]: [01] Good morning\n[01] See you
text B2 [Times New Roman]: [01] Outside
textbox Text 1 [Times New Roman]: [01] First\n[01] Second
autoshape Box 2 [Times New Roman]: [01] Box
wordart Art 3 [Times New Roman]: [01] Title
wordart Art 4 [Times New Roman]: [01] Sub\n[01] Title
picture Pic 5: 
leftheader: [01] Left
rightfooter: [01] Foot
"

    ''' <summary>
    ''' Unlike Sheet1, this sheet is never active, so it carries its own "sheet:" line and can be
    ''' inserted as a whole.
    ''' </summary>
    Private Const Sheet2 As String = "sheet: Sheet2
selection: $A$1
text A1: Second
text C3: Third
callout Note 1: Note
centerheader: Head
"

    Private Const Sheet2Translated As String = "sheet: Sheet2
selection: $A$1
text A1 [Times New Roman]: [01] Second
text C3 [Times New Roman]: [01] Third
callout Note 1 [Times New Roman]: [01] Note
centerheader: [01] Head
"

    ''' <summary>
    ''' The hidden sheet, which appears unchanged in every expected result, whatever the mode.
    ''' </summary>
    Private Const Hidden As String = "sheet: Hidden
visible: hidden
selection: $A$1
text A1: Secret
"

    Public Sub New()
        ' Empties both registry hives and the clipboard, so settings, machine keys and clipboard
        ' text from an earlier test cannot reach this one.
        TestRegistry.Reset()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(file)
    End Sub

    ' Saves the settings RegLoad reads, then opens the workbook and loads the ribbon.
    Private Function Start(document As String, mode As Integer, Optional newBook As Boolean = False, Optional newSheet As Boolean = False,
                           Optional toClipboard As Boolean = False, Optional alert As Boolean = True) As Session
        ' BSR_SELECT takes the test's mode, 1 book, 2 sheet or 3 range. CJJC_SELECT 2 and
        ' ENGLISHFONT produce the "[01] " prefix and the Times New Roman font the expectations
        ' check.
        Dim values As New Dictionary(Of String, Object) From {
            {"CREATE_NEW_BOOK", newBook}, {"CREATE_NEW_SHEET", newSheet}, {"SELECTION_TO_CLIPBOARD", toClipboard},
            {"DISPLAY_ALERT", alert}, {"DISPLAY_COMPLETE_MESSAGE", True}, {"CJJC_SELECT", 2}, {"BSR_SELECT", mode},
            {"ENGLISHFONT", "Times New Roman"}, {"SJISFONT", "ＭＳ 明朝"}}
        For Each kv In values
            ' Each value is stored as its string form, e.g. True becomes "True" and 2 becomes "2".
            Registry.SetValue(Settings, kv.Key, CStr(kv.Value))
        Next
        ' The multi-line constants may carry the source file's CRLF endings, and the workbook
        ' format is read line by line on LF.
        IO.File.WriteAllText(file, document.Replace(vbCrLf, vbLf))
        Dim s As New Session(GetType(ThisAddIn).Assembly.Location, file)
        ' The ribbon is loaded before any test sends a click.
        s.Ribbon.OnLoad()
        Return s
    End Function

    ''' <summary>
    ''' Installs the answers, which are given in order to the dialogs the click opens. It returns
    ''' the text of each dialog seen, read before the answerer is disposed, so tests can count the
    ''' messages.
    ''' </summary>
    Private Function Translate(s As Session, ParamArray answers() As Action(Of Form)) As List(Of String)
        Using answerer As New DialogAnswerer(answers)
            s.Click("TranslateBtn")
            Return answerer.Seen
        End Using
    End Function

    Private Shared Function Text(s As Session) As String
        ' Normalised to LF so it compares equal with expectations passed through Lf.
        Return CStr(s.App.ToText()).Replace(vbCrLf, vbLf)
    End Function

    Private Shared Function Lf(s As String) As String
        Return s.Replace(vbCrLf, vbLf)
    End Function

    <Fact>
    Public Sub Book_IntoANewWorkbook_TranslatesItsVisibleSheetsAndLeavesTheSource()
        ' Before is captured so the assertion proves the source book is untouched and the new book
        ' is only appended after it.
        Dim s As Session = Start(Doc, 1, newBook:=True)
        Dim before As String = Text(s)
        Dim seen = Translate(s, DialogAnswerer.Click("OK"))
        Assert.Contains("ブック翻訳が終了しました。", seen.Single())
        ' The new Book1 copies the hidden sheet as it is, leaves the chart sheet out, and holds
        ' the translated Sheet1, still active, and Sheet2.
        Assert.Equal(before & Lf("book: Book1" & vbLf & Hidden & "sheet: Sheet1" & vbLf & "active: yes" & vbLf & Sheet1Translated & Sheet2Translated & vbLf), Text(s))
    End Sub

    <Fact>
    Public Sub Book_InPlace_AfterTheConfirmation()
        Dim s As Session = Start(Doc, 1)
        ' Two answers: continue at the confirmation, then OK at the completion message. The chart
        ' sheet keeps its place between the translated sheets.
        Dim seen = Translate(s, DialogAnswerer.Click("継続"), DialogAnswerer.Click("OK"))
        Assert.Equal(2, seen.Count)
        Assert.Contains("翻訳確認", seen(0))
        Assert.Contains("ブック翻訳が終了しました。", seen(1))
        Assert.Equal(Lf("book: Test.xlsx" & vbLf & Hidden & "sheet: Sheet1" & vbLf & "active: yes" & vbLf & Sheet1Translated & "chart: Chart1" & vbLf & Sheet2Translated & vbLf), Text(s))
    End Sub

    <Fact>
    Public Sub Book_AbortInTheProgressDialog_StopsWithoutTheCompletionMessage()
        ' 3000 cells make the run long enough for the progress dialog to appear and be aborted.
        Dim cells = Enumerable.Range(1, 3000).Select(Function(i) "text A" & i & ": line " & i)
        Dim s As Session = Start("sheet: Big" & vbLf & String.Join(vbLf, cells) & vbLf & "textbox T: Box" & vbLf, 1)
        Dim seen As List(Of String)
        Using answerer As New DialogAnswerer(DialogAnswerer.Click("継続"))
            ' This answer is tied to the progress form by name, wherever it appears, while the
            ' first answer goes to the confirmation.
            answerer.OnForm("COMJSV8_TransKeikaDlg", DialogAnswerer.Click("中止"))
            s.Click("TranslateBtn")
            seen = answerer.Seen
        End Using
        Assert.Equal(2, seen.Count)
        Assert.Contains("現在、翻訳中", seen(1))
        Dim after As String = Text(s)
        ' The last cell and the text box keep their text without prefix or font, so the abort came
        ' before the run reached them.
        Assert.Contains("text A3000: line 3000" & vbLf, after)
        Assert.Contains("textbox T: Box" & vbLf, after)
    End Sub

    ' Declining the confirmation, or a book too large to copy (over 260 sheets), ends the command
    ' with the engine's translation lock released.
    <Theory>
    <InlineData(False, "キャンセル", "翻訳確認")>
    <InlineData(True, "OK", "ブック翻訳に失敗しました。")>
    Public Sub Book_StoppedBeforeTranslating_ReleasesTheTranslationLock(newBook As Boolean, answer As String, message As String)
        ' 261 sheets, one more than the copy limit. The in-place case is stopped at the
        ' confirmation, the new-book case by the failure message.
        Dim sheets = Enumerable.Range(1, 261).Select(Function(i) "sheet: S" & i & vbLf & "text A1: Hello " & i)
        Dim s As Session = Start(String.Join(vbLf, sheets) & vbLf, 1, newBook:=newBook)
        Assert.Contains(message, Translate(s, DialogAnswerer.Click(answer)).Single())
        Assert.Equal(0, EngineState.Take("MutexTrans"))
        s.Close()
    End Sub

    ' TransTextBox, which translates a sheet's text boxes line by line, reports their success.
    <Fact>
    Public Sub TransTextBox_AllBoxesTranslated_ReturnsTrue()
        Dim s As Session = Start(Doc, 2)
        ' Calls the library's Shared TransTextBox by reflection on the active sheet, with no click
        ' and no dialogs.
        Dim library = GetType(ThisAddIn).Assembly.GetType("ExcelJSVR2007.COMJSV8_Lib")
        Assert.True(library.GetMethod("TransTextBox").Invoke(Nothing, {s.App.ActiveSheet}))
        Assert.Contains("textbox Text 1 [Times New Roman]: [01] First\n[01] Second" & vbLf, Text(s))
        s.Close()
    End Sub

    <Fact>
    Public Sub Sheet_IntoACopyAfterTheActiveSheet()
        ' The copy "Sheet1 (2)" is inserted right after Sheet1 and becomes active, while Sheet1
        ' itself loses its active line and keeps its text.
        Dim s As Session = Start(Doc, 2, newSheet:=True)
        Dim seen = Translate(s, DialogAnswerer.Click("OK"))
        Assert.Contains("シート翻訳が終了しました。", seen.Single())
        Assert.Equal(Lf("book: Test.xlsx" & vbLf & Hidden & "sheet: Sheet1" & vbLf & Sheet1 & "sheet: Sheet1 (2)" & vbLf & "active: yes" & vbLf & Sheet1Translated &
                        "chart: Chart1" & vbLf & Sheet2 & vbLf), Text(s))
    End Sub

    <Fact>
    Public Sub Sheet_InPlace_AfterTheConfirmation()
        Dim s As Session = Start(Doc, 2)
        ' Only the active sheet is translated; Sheet2 stays as it was.
        Dim seen = Translate(s, DialogAnswerer.Click("継続"), DialogAnswerer.Click("OK"))
        Assert.Equal(2, seen.Count)
        Assert.Contains("翻訳確認", seen(0))
        Assert.Contains("シート翻訳が終了しました。", seen(1))
        Assert.Equal(Lf("book: Test.xlsx" & vbLf & Hidden & "sheet: Sheet1" & vbLf & "active: yes" & vbLf & Sheet1Translated & "chart: Chart1" & vbLf & Sheet2 & vbLf), Text(s))
    End Sub

    <Fact>
    Public Sub Range_InPlace_AfterTheConfirmation()
        Dim s As Session = Start(Doc, 3)
        ' The confirmation is the only dialog here; range mode in place shows no completion
        ' message.
        Dim seen = Translate(s, DialogAnswerer.Click("継続"))
        Assert.Contains("翻訳確認", seen.Single())
        ' Only A1 and A2, the selected cells, gain the prefix. No font is added, and the selection
        ' keeps $A$1:$A$2.
        Dim translated As String = Sheet1.Replace("text A1: Hello", "text A1: [01] Hello").Replace("text A2: Good morning\nSee you", "text A2: [01] Good morning\n[01] See you")
        Assert.Equal(Lf("book: Test.xlsx" & vbLf & Hidden & "sheet: Sheet1" & vbLf & "active: yes" & vbLf & translated & "chart: Chart1" & vbLf & Sheet2 & vbLf), Text(s))
    End Sub

    ' The clipboard route works on a copy in a hidden sheet, so even a protected sheet is read.
    <Fact>
    Public Sub Range_ToTheClipboard_ThroughTheHiddenSheet()
        ' Only Sheet1 has a "selection:" line in Doc, so this protects just that sheet.
        Dim s As Session = Start(Doc.Replace("selection:", "protected: yes" & vbLf & "selection:"), 3, toClipboard:=True)
        Dim before As String = Text(s)
        Dim seen = Translate(s, DialogAnswerer.Click("OK"))
        Assert.Contains("翻訳結果をクリップボードに出力しました。", seen.Single())
        ' Cells are joined with CRLF, while the line break inside A2 stays LF.
        Assert.Equal("[01] Hello" & vbCrLf & "[01] Good morning" & vbLf & "[01] See you", Clipboard.GetText())
        ' The user's sheet is left as it was; the work sheet stays, very hidden, before it.
        Dim work As String = "sheet: QuatevelSoftwareTemporarySheet" & vbLf & "visible: veryhidden" & vbLf & "selection: $A$1:$A$2" & vbLf &
            "text A1 [Times New Roman]: [01] Hello" & vbLf & "text A2 [Times New Roman]: [01] Good morning\n[01] See you" & vbLf
        Assert.Equal(before.Replace("sheet: Sheet1" & vbLf, work & "sheet: Sheet1" & vbLf), Text(s))
        ' The next run deletes the work sheet before it makes a new one of the same name.
        Clipboard.Clear()
        ' The second run must end with the same single work sheet and refill the cleared
        ' clipboard.
        Translate(s, DialogAnswerer.Click("OK"))
        Assert.Equal(before.Replace("sheet: Sheet1" & vbLf, work & "sheet: Sheet1" & vbLf), Text(s))
        Assert.StartsWith("[01] Hello", Clipboard.GetText())
    End Sub

    <Theory>
    <InlineData(3, False, "protected", "シートが保護されているため翻訳できません。")>
    <InlineData(3, False, "large", "選択された範囲が大きすぎます。（最大10000セル）")>
    <InlineData(3, True, "large", "選択された範囲が大きすぎます。（最大10000セル）")>
    <InlineData(2, False, "chart", "このシートは翻訳出来ません")>
    Public Sub Refusals_LeaveTheWorkbookWithTheirMessage(mode As Integer, toClipboard As Boolean, kind As String, message As String)
        ' "large" selects A1:Z400, 26 × 400 = 10400 cells, over the 10000 limit. "protected"
        ' replaces the selection line. "chart" adds "active: yes" under the chart sheet.
        Dim change As String = If(kind = "protected", "protected: yes", If(kind = "large", "selection: A1:Z400", "active: yes"))
        Dim document As String = If(kind = "chart", Doc.Replace("chart: Chart1", "chart: Chart1" & vbLf & change), Doc.Replace("selection: A1:A2", change))
        ' With alerts off, no confirmation is shown, so the refusal is the only dialog.
        Dim s As Session = Start(document, mode, toClipboard:=toClipboard, alert:=False)
        Dim before As String = Text(s)
        Dim seen = Translate(s)
        Assert.Contains(message, seen.Single())
        ' A refusal changes nothing in the workbook.
        Assert.Equal(before, Text(s))
    End Sub

    <Theory>
    <InlineData(1, "翻訳するブックがありません。")>
    <InlineData(2, "翻訳するシートがありません。")>
    <InlineData(3, "翻訳するシートがありません。")>
    Public Sub NoWorkbook_IsRefused(mode As Integer, message As String)
        Dim s As Session = Start(Doc, mode, alert:=False)
        ' Replaces the add-in's private Application field with a newly created instance of the
        ' field's type. OnStartup is then run again so the add-in picks up that object instead of
        ' the one holding the opened file.
        Dim field = s.AddIn.GetType().GetField("Application", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        field.SetValue(s.AddIn, Activator.CreateInstance(field.FieldType))
        s.AddIn.OnStartup()
        Assert.Contains(message, Translate(s).Single())
    End Sub
End Class
