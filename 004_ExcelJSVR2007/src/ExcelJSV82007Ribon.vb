' Ribbon code that connects a translation add-in to the spreadsheet application's ribbon. Load
' starts the translation library with JSWordStart and loads the stored settings, creating them
' first if they are missing. It then asks the library which language pairs are available for the
' main window and fills the shared L_Select tables of direction codes, labels and fonts, and sets
' the ribbon labels from the saved choices. The direction and scope dialogs write the user's picks
' into regDataNew and onto the button labels, and TranslateBtn_Click runs the book, sheet or range
' handler for the stored scope. Close calls RegSave and then ends the library with JSWordEnd, the
' counterpart of the start call in Load.
Imports Microsoft.Office.Core
Imports System.Windows.Forms
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Tools.Ribbon

Partial Public Class ExcelJSV82007Ribon

    ''' <summary>
    ''' Win32 lookup of a top-level window by class name; passing Nothing as the window name matches
    ''' any title, and the result is a zero handle when no window of that class exists.
    ''' </summary>
    Private Declare Function FindWindow Lib "USER32.DLL" Alias "FindWindowA" (ByVal lpClassName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr

    ''' <summary>
    ''' Saves the settings first, then releases the library session opened in Load. Because of On
    ''' Error GoTo L0, an error raised by RegSave jumps past JSWordEnd, so in that case the end call
    ''' is not reached.
    ''' </summary>
    Private Sub ExcelJSV82007Ribon_Close(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Close
        On Error GoTo L0
        'レジストリ更新
        RegSave()
        JSWordEnd()
L0:
    End Sub

    ''' <summary>
    ''' Sets up everything the other handlers read: the library session, regDataNew, the window
    ''' handle w_hWnd, UseLanguage and the direction tables. Any runtime error jumps to L0 and skips
    ''' every later step, so labels set further down keep their designer text.
    ''' </summary>
    Private Sub ExcelJSV82007Ribon_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles Me.Load
        On Error GoTo L0
        ' Cleared before any translation can be started from this ribbon.
        JSV8TransCJBook.bBatch = False
        JSWordStart()
        ' When RegLoad reports failure, RegInit runs and the result is saved straight away, so the
        ' next load finds stored values. In both branches regDataNew then starts from regDataOld
        ' and is the copy the ribbon handlers change during the session.
        If RegLoad() = False Then
            RegInit()
            regDataNew = regDataOld
            RegSave()
        Else
            regDataNew = regDataOld
        End If

        'Excelのウィンドウハンドルの取得
        w_hWnd = FindWindow("XLMAIN", Nothing)
        ' w_hWnd comes from a class-name search for XLMAIN just above. The library returns the
        ' available language set for that window; the same 2 is also passed to the site, help and
        ' state calls further down.
        UseLanguage = JSWordExciteLang(w_hWnd, 2)
        ' The direction index is one-based to match the L_Select tables, and it is checked against
        ' L_Select_Num only after the Select below has filled them.
        nCJ_JCSel = regDataNew.nCJJC_Sel

        'EXCELのタイトル取得
        ExcelAppName = GetTitle()

        ' Each case value equals 1 plus 2 for English, 4 for Simplified Chinese, 8 for Traditional
        ' Chinese and 16 for Korean, as the case comments show; for example 23 = 1+2+4+16 gives
        ' English, Simplified Chinese and Korean. Every case fills entries 1 to L_Select_Num in
        ' pairs, foreign-to-Japanese first, in the order English, Simplified, Traditional, Korean.
        ' A value with no case leaves all the tables as they were.
        Select Case UseLanguage
            Case 3  'JapaneseEnglish
                L_Select_Num = 2
                ' Within one language the two codes are the same digits swapped, here "10" then
                ' "01". Index i of L_Select, L_Select_Str and L_Select_Font always describes the
                ' same direction.
                L_Select(1) = "10"
                L_Select(2) = "01"

                ' English to Japanese, then Japanese to English; these texts become the
                ' TransMethodBtn label with the arrow appended.
                L_Select_Str(1) = "英語→日本語"
                L_Select_Str(2) = "日本語→英語"

                ' Column 1 holds the font of the language after the arrow and column 2 the one
                ' before it. Row 1 (English to Japanese) therefore gets szSJISFont then
                ' szEnglishFont, and row 2 swaps them.
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
            Case 5   'JapaneseChineseSim
                ' Simplified Chinese pairs use digit 2 in their codes and szGBFont.
                L_Select_Num = 2
                L_Select(1) = "20"
                L_Select(2) = "02"

                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
            Case 7    'JapaneseEng_ChineseSim
                ' Four directions: the English pair fills rows 1 and 2 and the Simplified Chinese
                ' pair rows 3 and 4.
                L_Select_Num = 4
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "20"
                L_Select(4) = "02"

                ' The trailing spaces are part of the label text and are kept on the ribbon
                ' button.
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 9   'JapaneseChineseTra
                ' Traditional Chinese pairs use digit 3 in their codes and szBIG5Font.
                L_Select_Num = 2
                L_Select(1) = "30"
                L_Select(2) = "03"

                L_Select_Str(1) = "中国語(繁)→日本語"
                L_Select_Str(2) = "日本語→中国語(繁)"

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont
            Case 11   'JapaneseEng_Chinese_Tra
                L_Select_Num = 4
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "30"
                L_Select(4) = "03"

                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 13  'JapaneseChinese_SimTra
                L_Select_Num = 4
                L_Select(1) = "20"
                L_Select(2) = "02"
                L_Select(3) = "30"
                L_Select(4) = "03"

                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 15   'JapaneseEng_ChineseSim_Tra
                ' With three foreign languages the table grows to six rows, and rows 5 and 6 hold
                ' the Traditional Chinese pair.
                L_Select_Num = 6
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "20"
                L_Select(4) = "02"
                L_Select(5) = "30"
                L_Select(6) = "03"

                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "中国語(繁)→日本語"
                L_Select_Str(6) = "日本語→中国語(繁)"

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szBIG5Font
                L_Select_Font(6, 1) = regDataNew.szBIG5Font
                L_Select_Font(6, 2) = regDataNew.szSJISFont
            Case 17  'JapaneseKorean
                ' Korean pairs use digit 4 in their codes and szKoreanFont.
                L_Select_Num = 2
                L_Select(1) = "40"
                L_Select(2) = "04"

                L_Select_Str(1) = "韓国語→日本語"
                L_Select_Str(2) = "日本語→韓国語"

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
            Case 19   'JapaneseEng_Korean
                L_Select_Num = 4
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "40"
                L_Select(4) = "04"

                L_Select_Str(1) = "英語→日本語   "
                L_Select_Str(2) = "日本語→英語   "
                L_Select_Str(3) = "韓国語→日本語"
                L_Select_Str(4) = "日本語→韓国語"

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 21   'JapaneseChineseSim_Korean
                L_Select_Num = 4
                L_Select(1) = "20"
                L_Select(2) = "02"
                L_Select(3) = "40"
                L_Select(4) = "04"

                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "韓国語→日本語     "
                L_Select_Str(4) = "日本語→韓国語     "

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 23  'JapaneseEng_ChineseSim_Korean
                L_Select_Num = 6
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "20"
                L_Select(4) = "02"
                L_Select(5) = "40"
                L_Select(6) = "04"

                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "韓国語→日本語     "
                L_Select_Str(6) = "日本語→韓国語     "

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szSJISFont
            Case 25  'JapaneseChineseTra_Korean
                L_Select_Num = 4
                L_Select(1) = "30"
                L_Select(2) = "03"
                L_Select(3) = "40"
                L_Select(4) = "04"

                L_Select_Str(1) = "中国語(繁)→日本語"
                L_Select_Str(2) = "日本語→中国語(繁)"
                L_Select_Str(3) = "韓国語→日本語     "
                L_Select_Str(4) = "日本語→韓国語     "

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 27  'JapaneseEng_ChineseTra_Korean
                L_Select_Num = 6
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "30"
                L_Select(4) = "03"
                L_Select(5) = "40"
                L_Select(6) = "04"

                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Str(5) = "韓国語→日本語     "
                L_Select_Str(6) = "日本語→韓国語     "

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szSJISFont
            Case 29  'JapaneseChinese_SimTra_Korean
                L_Select_Num = 6
                L_Select(1) = "20"
                L_Select(2) = "02"
                L_Select(3) = "30"
                L_Select(4) = "03"
                L_Select(5) = "40"
                L_Select(6) = "04"

                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Str(5) = "韓国語→日本語     "
                L_Select_Str(6) = "日本語→韓国語     "

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szSJISFont
            Case 31  'JapaneseEng_ChineseSim_ChineseTra_Korean
                ' All four foreign languages give eight directions, the largest L_Select_Num any
                ' case sets, so the tables are indexed from 1 up to 8.
                L_Select_Num = 8
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "20"
                L_Select(4) = "02"
                L_Select(5) = "30"
                L_Select(6) = "03"
                L_Select(7) = "40"
                L_Select(8) = "04"

                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "中国語(繁)→日本語"
                L_Select_Str(6) = "日本語→中国語(繁)"
                L_Select_Str(7) = "韓国語→日本語     "
                L_Select_Str(8) = "日本語→韓国語     "

                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szBIG5Font
                L_Select_Font(6, 1) = regDataNew.szBIG5Font
                L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_Font(7, 1) = regDataNew.szSJISFont
                L_Select_Font(7, 2) = regDataNew.szKoreanFont
                L_Select_Font(8, 1) = regDataNew.szKoreanFont
                L_Select_Font(8, 2) = regDataNew.szSJISFont
        End Select

        ' A saved index can exceed the directions of the current language set: 5 saved under case
        ' 31 but only 2 rows under case 3. It falls back to 1, and the reset is written into
        ' regDataNew as well.
        If nCJ_JCSel > L_Select_Num Then
            nCJ_JCSel = 1
            regDataNew.nCJJC_Sel = nCJ_JCSel
        End If
        ' The group label takes a fresh GetTitle result rather than the ExcelAppName value read
        ' above.
        COMJSVRAddin.Label = GetTitle()
        ' Shows the active direction plus the arrow; index 2 under case 3 gives Japanese to
        ' English.
        TransMethodBtn.Label = L_Select_Str(nCJ_JCSel) + "▼"
        ' nBSR_Sel is the translation scope: 1 whole book, 2 sheet, 3 specified range, the same
        ' numbering TranslateBtn_Click dispatches on. Any other value leaves the designer label in
        ' place.
        Select Case regDataNew.nBSR_Sel
            Case 1
                BSRSelBtn.Label = "ブック翻訳      ▼"
            Case 2
                BSRSelBtn.Label = "シート翻訳     ▼"
            Case 3
                BSRSelBtn.Label = "範囲指定翻訳▼"
        End Select
        'プレパレーションの作成
        JL4RegWriteString("TransPreParations", "GO", HKEY_CURRENT_USER, "Software\Quatevel\ExciteOffice\EXCEL")
        'プレパレーションの呼出を行う
        Dim nTransRemain As Integer = JSWordCallTransRemains()
        ' The call follows the "GO" value written to the per-user key just above. A result of zero
        ' or more is shown in the supertip as the usage percentage, and a negative result leaves
        ' the supertip unchanged.
        If nTransRemain >= 0 Then
            JUMPEXITEBTN.SuperTip = "翻訳ご利用率： " + CStr(nTransRemain) + "%"
        End If
L0:
    End Sub

    ''' <summary>
    ''' Shows the settings dialog modally. Dispose is called explicitly because a form shown with
    ''' ShowDialog is only hidden, not disposed, when it closes.
    ''' </summary>
    Private Sub EnvSettingBTN_New_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles EnvSettingBTN_New.Click
        On Error GoTo L0
        Dim dlg As New COMJSV8EnvDialog()
        dlg.ShowDialog()
        dlg.Dispose()
L0:
    End Sub


    ''' <summary>
    ''' Runs the range handler and discards any exception without a message. No Handles clause is
    ''' attached here, and TranslateBtn_Click reaches the same handler through PartTrans.
    ''' </summary>
    Private Sub PartTransBTN_New_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        Try
            JSV8TransCJSel.Handler()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Sheet counterpart of the handler above, also discarding exceptions.
    ''' </summary>
    Private Sub SheetTransBTN_New_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        Try
            JSV8TransCJSheet.Handler()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Book counterpart, also discarding exceptions.
    ''' </summary>
    Private Sub ALLTransBTN_New_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        Try
            JSV8TransCJBook.Handler()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' On OK, the zero-based SelectedIndex becomes the one-based table index, so the third row
    ''' gives 3. The choice goes into nCJ_JCSel and regDataNew and is kept for the rest of the
    ''' session.
    ''' </summary>
    Private Sub TransMethodBtn_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TransMethodBtn.Click
        On Error GoTo L0
        Dim dlg As New COMJSV8_TMSel()
        dlg.ShowDialog()
        If dlg.DialogResult = DialogResult.OK Then
            nCJ_JCSel = dlg.TMListBox.SelectedIndex + 1
            regDataNew.nCJJC_Sel = nCJ_JCSel
            TransMethodBtn.Label = L_Select_Str(nCJ_JCSel) + "▼"
        End If
        dlg.Dispose()
L0:
    End Sub

    ''' <summary>
    ''' Works the same way for the scope: SelectedIndex plus 1 gives 1 book, 2 sheet or 3 range. The
    ''' button copies the chosen list item's text plus the arrow instead of using fixed strings.
    ''' </summary>
    Private Sub BSRSelBtn_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles BSRSelBtn.Click
        Try
            Dim dlg As New COMJSVR_BSRSel()
            dlg.ShowDialog()
            If dlg.DialogResult = DialogResult.OK Then
                regDataNew.nBSR_Sel = dlg.BSRListBox.SelectedIndex + 1
                BSRSelBtn.Label = dlg.BSRListBox.Items(dlg.BSRListBox.SelectedIndex).ToString + "▼"
            End If
            dlg.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the handler for the stored scope, then queries the usage percentage again so the
    ''' supertip reflects the work just done. A scope outside 1 to 3 translates nothing but still
    ''' refreshes the supertip.
    ''' </summary>
    Private Sub TranslateBtn_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TranslateBtn.Click
        Try
            Select Case regDataNew.nBSR_Sel
                Case 1
                    ALLTrans()
                Case 2
                    SheetTrans()
                Case 3
                    PartTrans()
            End Select
            'プレパレーションの呼出を行う
            Dim nTransRemain As Integer = JSWordCallTransRemains()
            If nTransRemain >= 0 Then
                JUMPEXITEBTN.SuperTip = "翻訳ご利用率： " + CStr(nTransRemain) + "%"
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each of these wrappers swallows its handler's exceptions. Because of that, the supertip
    ''' refresh in TranslateBtn_Click still runs after a failed translation.
    ''' </summary>
    Private Sub PartTrans()
        Try
            JSV8TransCJSel.Handler()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Sheet-scope wrapper, scope value 2.
    ''' </summary>
    Private Sub SheetTrans()
        Try
            JSV8TransCJSheet.Handler()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Book-scope wrapper, scope value 1.
    ''' </summary>
    Private Sub ALLTrans()
        Try
            JSV8TransCJBook.Handler()
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Passes the window handle found at load and the same 2 used for the language query. Like the
    ''' three handlers below it has no error trap, so an exception from the library call is not
    ''' caught in this method.
    ''' </summary>
    Private Sub JUMPEXITEBTN_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles JUMPEXITEBTN.Click
        JSWordGoExciteTransSite(w_hWnd, 2)
    End Sub

    ''' <summary>
    ''' Help request for the same window and 2.
    ''' </summary>
    Private Sub ExciteHelpBTN_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles ExciteHelpBTN.Click
        JSWordCallExciteTransHelp(w_hWnd, 2)
    End Sub

    ''' <summary>
    ''' Version dialog; only the window handle is passed.
    ''' </summary>
    Private Sub VerInfoBTN_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles VerInfoBTN.Click
        JSWordCallVersionDlg(w_hWnd)
    End Sub

    ''' <summary>
    ''' State dialog, with the same handle and 2 as the other library calls.
    ''' </summary>
    Private Sub TransStateBTN_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TransStateBTN.Click
        JSWordCallStateDlg(w_hWnd, 2)
    End Sub

    ''' <summary>
    ''' Starts an external program whose folder and file name are read from two values under a
    ''' machine-wide registry key.
    ''' </summary>
    Private Sub RefReibunBTN_Click(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles RefReibunBTN.Click
        Try
            Dim strPath As String, strFile As String
            Dim strMainKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\QUATEVEL\ExciteOffice"

            ' GetValue returns Nothing when the key is absent and the given default, also Nothing,
            ' when a value is missing. CStr keeps Nothing in both cases.
            strPath = CStr(My.Computer.Registry.GetValue(strMainKey, "INSTPATH", Nothing))
            strFile = CStr(My.Computer.Registry.GetValue(strMainKey, "FNBUNREI", Nothing))
            ' The file name is appended with no separator, so the INSTPATH value must already end
            ' with a backslash for the path to resolve.
            Dim strExecute As String = strPath + strFile

            ' Visual Basic compares Nothing and the empty string as equal, so the launch is
            ' skipped when both values are missing or empty. If only one is set, the other counts
            ' as empty.
            If strExecute <> Nothing Then
                ' Shell starts the program and returns without waiting for it. A missing file
                ' raises an exception, which the Catch discards.
                Shell(strExecute, AppWinStyle.NormalFocus)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
