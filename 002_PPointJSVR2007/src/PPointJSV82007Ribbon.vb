' Runs a PowerPoint ribbon for a translation add-in. On load it restores saved settings, finds the
' PowerPoint main window by its class name, asks the translation library which language packs are
' installed, and fills shared tables of translation directions, labels, fonts and language IDs.
' The buttons then read and change the shared settings object regDataNew and the current direction
' index nCJ_JCSel, open choice dialogs, and send the whole presentation, the current slide or a
' selected range to translation routines in the imported modules. The window handle w_hWnd found
' at load is passed to the later library calls that open the help, usage and version windows. On
' close the settings are saved before the library is shut down, so choices made on the ribbon
' carry over to the next load.
Imports System.Windows.Forms

Imports Microsoft.Office.Interop
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Imports COMJSV8_Lib
Imports COMJSV8_TransPPSel
Imports COMJSV8_TransPPSheet
Imports COMJSV8_TransPPBook
Imports COMJSV8_TMSel
Imports COMJSV8EnvDialog
Imports COMJSVR_BSRSel

Partial Public Class PPointJSV82007Ribbon

#Region " Private Declarations and Functions "
    '<------------------------------------
    Private Declare Function FindWindow Lib "USER32.DLL" _
            Alias "FindWindowA" (ByVal lpClassName As String, _
                                <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr


    ' <----------------------------------
#End Region

#Region " PPointJSV82007Ribbon Code "

    ''' <summary>
    ''' Closes the session begun in Load. Because of On Error, a failure in RegSave jumps past
    ''' JSWordEnd as well, and the handler ends without raising anything to the host.
    ''' </summary>
    Private Sub PPointJSV82007Ribbon_Close(sender As Object, e As EventArgs) Handles Me.Close

        On Error GoTo ExitClose

        ' Writes regDataNew, including any direction or mode picked through the ribbon, so the
        ' next Load finds it. It runs before JSWordEnd, which is the counterpart of the
        ' JSWordStart call in Load.
        RegSave()

        JSWordEnd()

ExitClose:

    End Sub

    ''' <summary>
    ''' Startup order matters here. The library is started and the settings are loaded first, then
    ''' the window handle and installed language packs are found, then the direction tables are
    ''' built, and only after that are the labels taken from those tables. Any runtime error jumps
    ''' to ExitLoad and skips every later step, which can leave labels and tables unset.
    ''' </summary>
    Private Sub PPointJSV82007Ribbon_Load(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles Me.Load

        On Error GoTo ExitLoad

        Dim strNum As String


        ' Clears the shared batch flag at each load before anything else runs.
        bBatch = False

        ' レジストリ読込み
        JSWordStart()

        ' When no saved settings can be read, RegInit fills in defaults and they are saved at
        ' once, so the next load takes the Else branch.
        If RegLoad() = False Then
            ' 初期化
            RegInit()
            ' 新しいレジストリ値を設定
            regDataNew = regDataOld
            RegSave()
        Else
            ' Both branches end with regDataNew taken from regDataOld. From here on the handlers
            ' change only regDataNew, and that is what Close saves.
            regDataNew = regDataOld
        End If

        ' Takes the major version from the text before the first dot. For example, "14.0" has its
        ' dot at position 3, so Left(…, 2) gives "14". If the text had no dot, InStr would return
        ' 0, Left would get -1 and raise an error, and the On Error jump would end Load here.
        strNum = Left(oPPoint.Version, InStr(1, oPPoint.Version, ".") - 1)
        ' ユーザーがどのバージョンを起動しているか調べる
        Select Case strNum
            ' Each major version has its own main-window class name. Any version other than 12 or
            ' 14 leaves w_hWnd at its earlier value.
            Case "12"
                w_hWnd = FindWindow("PP12FRAMECLASS", vbNullString) ' office 12
            Case "14"
                w_hWnd = FindWindow("PPTFrameClass", vbNullString) ' office 14
        End Select

        ' The result selects one table below. The case values match sums of 1 plus 2 for English,
        ' 4 for Simplified Chinese, 8 for Traditional Chinese and 16 for Korean. For example, 11 =
        ' 1 + 2 + 8 is the English and Traditional Chinese case. A value that matches no case
        ' leaves every L_Select array as it was.
        UseLanguage = JSWordExciteLang(w_hWnd, 4) ' ユーザー翻訳言語調査
        ' <----------------
        nCJ_JCSel = regDataNew.nCJJC_Sel

        ' The same title text is used for the shared PPAppName and for the ribbon group label.
        PPAppName = GetTitle()

        COMPPJSVRAddin.Label = GetTitle()

        ' Every case fills parallel 1-based arrays with L_Select_Num entries, set out in pairs. An
        ' odd slot is "foreign to Japanese" and the even slot after it is "Japanese to foreign".
        ' Slot i holds the direction code, the menu text, two fonts, the locale ID and a name
        ' suffix. Tables with more than one pack always list English, Simplified Chinese,
        ' Traditional Chinese, then Korean.
        Select Case UseLanguage
            Case 3 ' PPワード1.0Eのみ 
                'MCD表示番号
                L_Select_Num = 2
                ' In these two-digit codes the first digit is the source and the second the
                ' target: 0 is Japanese, 1 English, 2 Simplified Chinese, 3 Traditional Chinese, 4
                ' Korean. So "10" is English to Japanese.
                L_Select(1) = "10"
                L_Select(2) = "01"
                'MCD表示文字
                L_Select_Str(1) = "英語→日本語"
                L_Select_Str(2) = "日本語→英語"
                'MCD設定フォント内部保持番号
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                ' Column 1 holds the target language's font and column 2 the source's. In row 1
                ' (English to Japanese), column 1 is the SJIS font and column 2 the English font.
                ' Row 2 swaps them.
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                ' The ID is the target language's locale: 1041 Japanese for row 1 (into Japanese)
                ' and 1033 English for row 2.
                L_Select_LangID(2) = 1033 'EN
                '言語指定文字
                L_Select_LangExt(1) = "_EJ"
                ' The suffix follows the same source-then-target order as the code: "_EJ" for
                ' English to Japanese, "_JE" for the reverse.
                L_Select_LangExt(2) = "_JE"
                ' <-----------------------
            Case 5 ' PPワード1.0Cのみ 
                'MCD表示番号
                L_Select_Num = 2
                ' The Simplified Chinese pair uses digit 2, the GB font setting and locale 2052.
                L_Select(1) = "20"
                L_Select(2) = "02"
                'MCD表示文字
                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                'MCD設定フォント内部保持番号
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 2052 'GB
                '言語指定文字
                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
                ' <-----------------------
            Case 7 ' PPワード1.0E/Cあり
                'MCD表示番号
                L_Select_Num = 4
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "20"
                L_Select(4) = "02"
                'MCD表示文字
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                'MCD設定フォント内部保持番号
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 1033 'EN
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 2052 'GB
                '言語指定文字
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
                ' <-----------------------
            Case 9 ' PPワード1.0Tのみ 
                'MCD表示番号
                L_Select_Num = 2
                ' The Traditional Chinese pair uses digit 3, the BIG5 font setting and locale
                ' 1028.
                L_Select(1) = "30"
                L_Select(2) = "03"
                'MCD表示文字
                L_Select_Str(1) = "中国語(繁)→日本語"
                L_Select_Str(2) = "日本語→中国語(繁)"
                'MCD設定フォント内部保持番号
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 1028 'TW
                '言語指定文字
                L_Select_LangExt(1) = "_CTJ"
                L_Select_LangExt(2) = "_JCT"
                ' <-----------------------
            Case 11 ' PPワード1.0E/Tあり
                'MCD表示番号
                L_Select_Num = 4
                ' Slot numbers depend on which packs are installed. Slot 3 is Simplified Chinese
                ' to Japanese under case 7 but Traditional Chinese to Japanese here, so a saved
                ' nCJ_JCSel can point to a different direction after the pack set changes.
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "30"
                L_Select(4) = "03"
                'MCD表示文字
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"
                'MCD設定フォント内部保持番号
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 1033 'EN
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 1028 'TW
                '言語指定文字
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
                ' <-----------------------
            Case 13 ' PPワード1.0C/Tあり
                'MCD表示番号
                L_Select_Num = 4
                L_Select(1) = "20"
                L_Select(2) = "02"
                L_Select(3) = "30"
                L_Select(4) = "03"
                'MCD表示文字
                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"
                'MCD設定フォント内部保持番号
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 2052 'GB
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 1028 'TW
                '言語指定文字
                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
                ' <-----------------------
            Case 15 ' PPワード1.0E/C/Tあり
                'MCD表示番号
                L_Select_Num = 6
                ' With three packs the table grows to six slots. The pairs stay in the fixed
                ' English, Simplified, Traditional order, each followed by its reverse.
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "20"
                L_Select(4) = "02"
                L_Select(5) = "30"
                L_Select(6) = "03"
                'MCD表示文字
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "中国語(繁)→日本語"
                L_Select_Str(6) = "日本語→中国語(繁)"
                'MCD設定フォント内部保持番号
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
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 1033 'EN
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 2052 'GB
                L_Select_LangID(5) = 1041 'JP
                L_Select_LangID(6) = 1028 'TW
                '言語指定文字
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_CTJ"
                L_Select_LangExt(6) = "_JCT"
                ' <-----------------------
            Case 17 ' PPワード1.0Kのみ 
                'MCD表示番号
                L_Select_Num = 2
                ' The Korean pair uses digit 4, the Korean font setting and locale 1042.
                L_Select(1) = "40"
                L_Select(2) = "04"
                'MCD表示文字
                L_Select_Str(1) = "韓国語→日本語"
                L_Select_Str(2) = "日本語→韓国語"
                'MCD設定フォント内部保持番号
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 1042 'KOR
                '言語指定文字
                L_Select_LangExt(1) = "_KJ"
                L_Select_LangExt(2) = "_JK"
                ' <-----------------------
            Case 19 ' PPワード1.0E/Kあり
                'MCD表示番号
                L_Select_Num = 4
                ' Korean always takes the last pair in a combined table. Here that is slots 3 and
                ' 4, because only English comes before it.
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "40"
                L_Select(4) = "04"
                'MCD表示文字
                L_Select_Str(1) = "英語→日本語    "
                L_Select_Str(2) = "日本語→英語    "
                L_Select_Str(3) = "韓国語→日本語"
                L_Select_Str(4) = "日本語→韓国語"
                'MCD設定フォント内部保持番号
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 1033 'EN
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 1042 'KOR
                '言語指定文字
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_KJ"
                L_Select_LangExt(4) = "_JK"
                ' <-----------------------
            Case 21 ' PPワード1.0C/Kあり
                'MCD表示番号
                L_Select_Num = 4
                L_Select(1) = "20"
                L_Select(2) = "02"
                L_Select(3) = "40"
                L_Select(4) = "04"
                'MCD表示文字
                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "韓国語→日本語     "
                L_Select_Str(4) = "日本語→韓国語     "
                'MCD設定フォント内部保持番号
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 2052 'GB
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 1042 'KOR
                '言語指定文字
                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_KJ"
                L_Select_LangExt(4) = "_JK"
                ' <-----------------------
            Case 23 ' PPワード1.0E/C/Kあり
                'MCD表示番号
                L_Select_Num = 6
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "20"
                L_Select(4) = "02"
                L_Select(5) = "40"
                L_Select(6) = "04"
                'MCD表示文字
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "韓国語→日本語     "
                L_Select_Str(6) = "日本語→韓国語     "
                'MCD設定フォント内部保持番号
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
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 1033 'EN
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 2052 'GB
                L_Select_LangID(5) = 1041 'JP
                L_Select_LangID(6) = 1042 'KOR
                '言語指定文字
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_KJ"
                L_Select_LangExt(6) = "_JK"
                ' <-----------------------
            Case 25 ' PPワード1.0T/Kあり
                'MCD表示番号
                L_Select_Num = 4
                ' With no English pack, Traditional Chinese moves up to slots 1 and 2 and Korean
                ' takes 3 and 4.
                L_Select(1) = "30"
                L_Select(2) = "03"
                L_Select(3) = "40"
                L_Select(4) = "04"
                'MCD表示文字
                L_Select_Str(1) = "中国語(繁)→日本語"
                L_Select_Str(2) = "日本語→中国語(繁)"
                L_Select_Str(3) = "韓国語→日本語     "
                L_Select_Str(4) = "日本語→韓国語     "
                'MCD設定フォント内部保持番号
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 1028 'TW
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 1042 'KOR
                '言語指定文字
                L_Select_LangExt(1) = "_CTJ"
                L_Select_LangExt(2) = "_JCT"
                L_Select_LangExt(3) = "_KJ"
                L_Select_LangExt(4) = "_JK"
                ' <-----------------------
            Case 27 ' PPワード1.0E/T/Kあり
                'MCD表示番号
                L_Select_Num = 6
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "30"
                L_Select(4) = "03"
                L_Select(5) = "40"
                L_Select(6) = "04"
                'MCD表示文字
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Str(5) = "韓国語→日本語     "
                L_Select_Str(6) = "日本語→韓国語     "
                'MCD設定フォント内部保持番号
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
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 1033 'EN
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 1028 'TW
                L_Select_LangID(5) = 1041 'JP
                L_Select_LangID(6) = 1042 'KOR
                '言語指定文字
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
                L_Select_LangExt(5) = "_KJ"
                L_Select_LangExt(6) = "_JK"
                ' <-----------------------
            Case 29 ' PPワード1.0C/T/Kあり
                'MCD表示番号
                L_Select_Num = 6
                L_Select(1) = "20"
                L_Select(2) = "02"
                L_Select(3) = "30"
                L_Select(4) = "03"
                L_Select(5) = "40"
                L_Select(6) = "04"
                'MCD表示文字
                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Str(5) = "韓国語→日本語     "
                L_Select_Str(6) = "日本語→韓国語     "
                'MCD設定フォント内部保持番号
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
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 2052 'GB
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 1028 'TW
                L_Select_LangID(5) = 1041 'JP
                L_Select_LangID(6) = 1042 'KOR
                '言語指定文字
                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
                L_Select_LangExt(5) = "_KJ"
                L_Select_LangExt(6) = "_JK"
                ' <-----------------------
            Case 31 ' PPワード1.0E/C/T/Kあり
                'MCD表示番号
                L_Select_Num = 8
                ' With all four packs there are eight slots: English 1–2, Simplified 3–4,
                ' Traditional 5–6, Korean 7–8. This is the only case that uses slots 7 and 8.
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "20"
                L_Select(4) = "02"
                L_Select(5) = "30"
                L_Select(6) = "03"
                L_Select(7) = "40"
                L_Select(8) = "04"
                'MCD表示文字
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "中国語(繁)→日本語"
                L_Select_Str(6) = "日本語→中国語(繁)"
                L_Select_Str(7) = "韓国語→日本語     "
                L_Select_Str(8) = "日本語→韓国語     "
                'MCD設定フォント内部保持番号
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
                '言語指定ID
                L_Select_LangID(1) = 1041 'JP
                L_Select_LangID(2) = 1033 'EN
                L_Select_LangID(3) = 1041 'JP
                L_Select_LangID(4) = 2052 'GB
                L_Select_LangID(5) = 1041 'JP
                L_Select_LangID(6) = 1028 'TW
                L_Select_LangID(7) = 1041 'JP
                L_Select_LangID(8) = 1042 'KOR
                '言語指定文字
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_CTJ"
                L_Select_LangExt(6) = "_JCT"
                L_Select_LangExt(7) = "_KJ"
                L_Select_LangExt(8) = "_JK"
                ' <-----------------------
        End Select

        ' ユーザーによって追加された言語コードが欠けている場合の処置
        If nCJ_JCSel > L_Select_Num Then
            ' Keeps the saved index inside the table just built. For example, a saved 5 from a
            ' six-slot table, loaded where only four slots exist, becomes 1. The corrected value
            ' is also written into regDataNew so Close saves it.
            nCJ_JCSel = 1
            regDataNew.nCJJC_Sel = nCJ_JCSel
        End If

        ' メニュー文字列設定
        TransMethodBtn.Label = L_Select_Str(nCJ_JCSel) & "▼"

        ' メニュー文字列設定
        Select Case regDataNew.nBSR_Sel
            ' Mode 1 translates the whole presentation, 2 the current slide and 3 a selected
            ' range, matching the dispatch in TranslateBtn_Click. Any other value leaves the label
            ' as designed.
            Case 1
                BSRSelBtn.Label = "プレゼンテーション翻訳▼"
            Case 2
                BSRSelBtn.Label = "スライド翻訳           ▼"
            Case 3
                BSRSelBtn.Label = "範囲指定翻訳       ▼"
        End Select

        ' プレゼン翻訳準備完了をレジストリへ書き込む
        JL4RegWriteString("TransPreParations", "GO", HKEY_CURRENT_USER, "Software\Quatevel\ExciteOffice\PowerPoint")

        ' JSWordCallTransRemains reports usage as a percentage. A negative result leaves the
        ' tooltip unchanged. The same refresh runs again after each translation.
        Dim nRemainTime As Integer
        nRemainTime = JSWordCallTransRemains()
        If nRemainTime >= 0 Then
            JUMPEXITEBTN.SuperTip = "翻訳ご利用率： " & CStr(nRemainTime) & "%"
        End If

ExitLoad:
    End Sub

    ''' <summary>
    ''' Lets the user pick another translation direction. Both the shared index and the saved
    ''' settings are updated, so later translations and the next load use the new choice.
    ''' </summary>
    Private Sub TransMethodBtn_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TransMethodBtn.Click
        ' 翻訳方法別名 (非活性 BtnヒューチャーEの場合)
        ' サブルーチン：
        ' 機能： 翻訳方法を指定する 

        On Error GoTo OverErr
        Dim infTMSelDialog As New COMJSV8_TMSel

        infTMSelDialog.ShowDialog() ' 翻訳方法指定ダイアログ呼び出し
        If infTMSelDialog.DialogResult = DialogResult.OK Then
            ' The list position is 0-based and the tables are 1-based, so list item n becomes
            ' table slot n + 1. For example, the third item (index 2) selects slot 3.
            nCJ_JCSel = infTMSelDialog.TMListBox.SelectedIndex + 1
            regDataNew.nCJJC_Sel = nCJ_JCSel
            TransMethodBtn.Label = L_Select_Str(nCJ_JCSel) & "▼"
        End If
        infTMSelDialog.Dispose()
' Any error, including one raised while the dialog is open, lands here, skips Dispose and is not
' reported.
OverErr:
    End Sub


    ''' <summary>
    ''' Calls the whole-presentation routine directly, without the mode check in TranslateBtn_Click.
    ''' Any error ends the handler silently.
    ''' </summary>
    Private Sub ALLTransBTN_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        ' 全文翻訳ボタン（非活性 画面上にない）
        ' サブルーチン：
        ' 機能： 全文翻訳ルーチン呼び出し

        On Error GoTo OverErr

        TransBook() ' 全文翻訳ルーチン呼び出し

OverErr:
    End Sub

    ''' <summary>
    ''' Same as ALLTransBTN_Click but for the current slide, using Try with an empty Catch instead
    ''' of On Error.
    ''' </summary>
    Private Sub SlideTransBTN_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        ' スライド翻訳ボタン（非活性 画面上にない）
        ' サブルーチン：
        ' 機能： スライド翻訳ルーチン呼び出し


        Try
            TransSheet() ' スライド翻訳ルーチン呼び出し

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the selected-range routine. Errors are dropped at the label.
    ''' </summary>
    Private Sub SelTransBTN_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)
        ' 範囲指定翻訳ボタン（非活性 画面上にない）
        ' サブルーチン：
        ' 機能： 範囲指定翻訳ルーチン呼び出し

        On Error GoTo OverErr

        JSVRSelTrans() ' 範囲指定翻訳ルーチン呼び出し

OverErr:
    End Sub

    ''' <summary>
    ''' Only shows the settings dialog and disposes it. This handler reads no result from it and
    ''' does not touch regDataNew or the labels.
    ''' </summary>
    Private Sub EnvSettingBTN_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles EnvSettingBTN.Click
        ' 翻訳設定ボタン
        ' サブルーチン：
        ' 機能： 翻訳設定 

        On Error GoTo OverErr
        Dim infEnvDialog As New COMJSV8EnvDialog


        infEnvDialog.ShowDialog() ' 翻訳設定ダイアログ呼び出し
        infEnvDialog.Dispose()

OverErr:
    End Sub

    ''' <summary>
    ''' Switches between the three translation modes. On OK, the mode number is the list index plus
    ''' 1, so the first item is mode 1, the one TranslateBtn_Click sends to the whole-presentation
    ''' routine.
    ''' </summary>
    Private Sub BSRSelBtn_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles BSRSelBtn.Click
        ' 翻訳方式選択ボタン
        ' サブルーチン：
        ' 機能： 翻訳方法を指定する

        Try
            ' 翻訳方法指定処理
            ' 各種パラメータ
            Dim infBSRSelDialog As New COMJSVR_BSRSel
            infBSRSelDialog.ShowDialog()
            If infBSRSelDialog.DialogResult = DialogResult.OK Then
                ' 翻訳方式設定
                regDataNew.nBSR_Sel = infBSRSelDialog.BSRListBox.SelectedIndex + 1
                ' The new label is taken from the dialog item's text, while Load takes it from
                ' fixed strings chosen by nBSR_Sel. The two can therefore differ in wording or
                ' padding.
                BSRSelBtn.Label = infBSRSelDialog.BSRListBox.Items(infBSRSelDialog.BSRListBox.SelectedIndex).ToString & "▼"
            End If
            infBSRSelDialog.Dispose()
        Catch ex As Exception
            '----------- TERMINATE ---------------
        End Try
    End Sub

    ''' <summary>
    ''' Runs the translation for the mode picked with BSRSelBtn, then refreshes the usage tooltip.
    ''' </summary>
    Private Sub TranslateBtn_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TranslateBtn.Click
        ' 翻訳実行ボタン
        ' サブルーチン：
        ' 機能： 翻訳実行ルーチン呼び出し

        Dim nRemainTime As Integer
        Try
            ' A mode outside 1–3 runs no translation, but the usage tooltip is still refreshed.
            Select Case regDataNew.nBSR_Sel
                Case 1
                    ' Each helper catches its own exceptions, so a failed translation does not
                    ' stop the tooltip refresh below.
                    ALLTrans()
                Case 2
                    SlideTrans()
                Case 3
                    PartTrans()
            End Select

            ' Rereads the usage percentage after the translation so the tooltip shows the new
            ' value.
            nRemainTime = JSWordCallTransRemains()
            If nRemainTime >= 0 Then
                JUMPEXITEBTN.SuperTip = "翻訳ご利用率： " & CStr(nRemainTime) & "%"
            End If
        Catch ex As Exception
            '----------- TERMINATE ---------------
        End Try
    End Sub

    ''' <summary>
    ''' Calls TransBook for the whole presentation and drops any exception, so the caller always
    ''' goes on.
    ''' </summary>
    Private Sub ALLTrans()
        ' 全文翻訳ルーチン（メインシュルーチンの一機能）
        ' サブルーチン：
        ' 機能： 翻訳の実行

        Try
            TransBook() ' 全文翻訳ルーチン呼び出し

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Calls TransSheet for the current slide and drops any exception.
    ''' </summary>
    Private Sub SlideTrans()
        ' スライド翻訳ルーチン（メインシュルーチンの一機能）
        ' サブルーチン：
        ' 機能： 翻訳の実行


        Try
            TransSheet() ' スライド翻訳ルーチン呼び出し

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Calls JSVRSelTrans for the selected range and drops any exception.
    ''' </summary>
    Private Sub PartTrans()
        ' 範囲指定翻訳ルーチン（メインシュルーチンの一機能）
        ' サブルーチン：
        ' 機能： 翻訳の実行

        Try
            JSVRSelTrans() ' 範囲指定翻訳ルーチン呼び出し

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Uses the window handle found in Load, which stays unset or stale if the PowerPoint version
    ''' matched neither known class. The fixed argument 4 is the same one passed to the other
    ''' library calls in this class.
    ''' </summary>
    Private Sub JUMPEXITEBTN_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles JUMPEXITEBTN.Click
        ' エキサイト翻訳サイトへジャンプボタン
        ' サブルーチン：
        ' 機能： ブラウザでエキサイト翻訳サイトを起動する

        JSWordGoExciteTransSite(w_hWnd, 4) ' エキサイト翻訳サイトへジャンプ処理
    End Sub

    ''' <summary>
    ''' Opens the library's help window for the PowerPoint window found at load. There is no error
    ''' handling, so a failure here reaches the ribbon host.
    ''' </summary>
    Private Sub ExciteHelpBTN_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles ExciteHelpBTN.Click
        ' ヘルプボタン
        ' サブルーチン：
        ' 機能： エキサイト翻訳のヘルプを起動する 

        JSWordCallExciteTransHelp(w_hWnd, 4) ' エキサイト翻訳のヘルプ起動処理

    End Sub

    ''' <summary>
    ''' Opens the library's version window, passing only the window handle.
    ''' </summary>
    Private Sub VerInfoBTN_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles VerInfoBTN.Click
        ' バージョン情報ボタン
        ' サブルーチン：
        ' 機能： ExciteOfficeの製品情報表示

        JSWordCallVersionDlg(w_hWnd)

    End Sub

    ''' <summary>
    ''' Opens the usage-status window, passing the same handle and fixed argument as the other
    ''' library calls.
    ''' </summary>
    Private Sub TransStateBTN_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TransStateBTN.Click
        ' ご利用状況ボタン
        ' サブルーチン：
        ' 機能：ExciteOfficeのご利用状況を問い合わせる

        JSWordCallStateDlg(w_hWnd, 4)

    End Sub

    ''' <summary>
    ''' Starts an external example-sentence program whose path is built from two values in the
    ''' add-in's machine-wide registry key.
    ''' </summary>
    Private Sub RefReibunBTN_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles RefReibunBTN.Click
        ' 文例ボタン
        ' サブルーチン：
        ' 機能: 文例参照を起動する

        Dim sInstPath, sExec, sCommand As String
        Dim szReg As String

        Try
            szReg = "HKEY_LOCAL_MACHINE\SOFTWARE\QUATEVEL\ExciteOffice"
            ' Registry.GetValue returns Nothing when the key or value is missing, and CStr keeps
            ' it empty. The & on the next line treats Nothing as empty text.
            sInstPath = CStr(My.Computer.Registry.GetValue(szReg, "INSTPATH", Nothing))
            sExec = CStr(My.Computer.Registry.GetValue(szReg, "FNBUNREI", Nothing))
            sCommand = sInstPath & sExec

            ' When both values are missing the joined command is empty and nothing starts. If only
            ' one exists, that part alone is run, and any launch failure is swallowed by the Catch
            ' below.
            If sCommand <> vbNullString Then
                ' With Wait set to False, Shell returns at once. The ribbon is not blocked while
                ' the program runs.
                Shell(sCommand, vbNormalFocus, False)
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
