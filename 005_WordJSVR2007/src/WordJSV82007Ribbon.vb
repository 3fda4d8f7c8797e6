' Ribbon event handlers for a Word add-in that calls a translation engine and sets up the state
' that the translation routines share. Load runs first. It starts the engine session and loads the
' registry settings into regDataNew, creating them if needed. It finds Word's main window handle,
' asks the engine which language bundle is usable, and fills the 1-based L_Select tables of
' translation directions (codes, labels, fonts, language IDs, suffixes). The buttons run
' whole-document or selection translation, switch the chosen direction in nCJ_JCSel, open dialogs
' or start a reference program, and refresh the usage tooltip after each translation. Close saves
' regDataNew and ends the engine session.
Imports Microsoft.Office.Tools.Ribbon
Imports COMJSV8_Lib
Imports COMJSV8_AllTrans
Imports COMJSV8_SelTrans
Imports COMJSV8_TMSel
Imports COMJSV8EnvDialog

Partial Public Class WordJSV82007Ribbon

    ''' <summary>
    ''' ANSI FindWindow from the Win32 API: returns the handle of a top-level window matching the
    ''' class and title, or zero when none matches; passing vbNullString as the title matches any
    ''' title.
    ''' </summary>
    Private Declare Function FindWindow Lib "USER32.DLL" Alias "FindWindowA" (ByVal lpClassName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr

    ''' <summary>
    ''' Ends the add-in session: settings are written before the engine is shut down, so RegSave
    ''' still runs while the session is open.
    ''' </summary>
    Private Sub WordJSV82007Ribbon_Close(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Close
        ' An error in either call jumps straight to Err_Proc and the handler returns quietly; if
        ' RegSave raises, JSWordEnd is not reached.
        On Error GoTo Err_Proc
        RegSave()
        JSWordEnd()
Err_Proc:

    End Sub

    ''' <summary>
    ''' Initialises the session and the direction tables; every later handler reads the variables
    ''' set here, so this order of steps must be kept.
    ''' </summary>
    Private Sub WordJSV82007Ribbon_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles Me.Load
        On Error GoTo Err_Proc
        ' Cleared before any other setup so later code starts from a known value of bBatch.
        bBatch = False

        ' Started before any other JSWord call, since the language query and usage query below go
        ' through the same engine.
        JSWordStart() '追加 
        'レジストリ情報の取得
        If RegLoad() = False Then
            ' No stored settings: RegInit is called, regDataNew takes regDataOld's value, and
            ' RegSave writes it back so the next load finds data.
            RegInit()
            regDataNew = regDataOld
            RegSave()
        Else
            ' Stored settings were read into regDataOld; regDataNew starts from the same values
            ' and is the copy that handlers change and Close saves.
            regDataNew = regDataOld
        End If
        ' OpusApp is the window class of Word's main window; with several Word windows open,
        ' FindWindow returns the first one it finds, and the handle is zero if none is found.
        w_hWnd = FindWindow("OpusApp", vbNullString)
        'ここでのみJSWordExciteLangを呼ぶ。それ以降は、言語選択自体はできないからです。
        UseLanguage = JSWordExciteLang(w_hWnd, 1)
        ' Taken from the registry before the tables exist; it is checked against L_Select_Num only
        ' after the Select Case below.
        nCJ_JCSel = regDataNew.nCJJC_Sel
        WordAppName = GetTitle()
        ' The ribbon group label shows the same title string that is stored in WordAppName.
        COMJSVRAddin.Label = GetTitle()

        ' Each odd value from 3 to 31 adds one pair of directions for each set bit: 2 English, 4
        ' simplified Chinese, 8 traditional Chinese, 16 Korean, listed in that bit order; a value
        ' matching no case fills nothing and leaves L_Select_Num as it was.
        Select Case UseLanguage
            Case 3
                ' Value 3 = 1 + 2: English only, so two directions, index 1 for English to
                ' Japanese and index 2 for the reverse.
                L_Select_Num = 2
                ' Direction code: first digit is the source, second the target, with 0 Japanese, 1
                ' English, 2 simplified Chinese, 3 traditional Chinese, 4 Korean; "10" is English
                ' to Japanese.
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select_Str(1) = "英語→日本語"
                L_Select_Str(2) = "日本語→英語"
                ' Column 1 holds the target-language font and column 2 the source font: for
                ' English to Japanese the Japanese font comes first.
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                ' Same column order as the fonts: (i,1) is the target language ID and (i,2) the
                ' source, so 1041 is in column 1 for every direction into Japanese.
                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1033    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041

                ' Suffix letters read source then target, for example _EJ for English to Japanese.
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"

            ' Value 5 = 1 + 4: simplified Chinese only, so index 1 here means "20", not "10" as in
            ' case 3.
            Case 5
                L_Select_Num = 2
                L_Select(1) = "20"
                L_Select(2) = "02"
                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 2052    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 2052
                L_Select_LangID(2, 2) = 1041

                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"

            ' Value 7 = 1 + 2 + 4: English pair first, then simplified Chinese, four directions in
            ' all.
            Case 7
                L_Select_Num = 4
                L_Select(1) = "10"
                L_Select(2) = "01"
                L_Select(3) = "20"
                L_Select(4) = "02"
                ' Labels carry trailing spaces that vary by case; since the button label is built
                ' from this text, the padding also shows on the ribbon.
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1033    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052
                L_Select_LangID(4, 2) = 1041

                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"


            ' Value 9 = 1 + 8: traditional Chinese only, using the BIG5 font slot and ID 1028.
            Case 9
                L_Select_Num = 2
                L_Select(1) = "30"
                L_Select(2) = "03"
                L_Select_Str(1) = "中国語(繁)→日本語"
                L_Select_Str(2) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1028    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1028
                L_Select_LangID(2, 2) = 1041

                L_Select_LangExt(1) = "_CTJ"
                L_Select_LangExt(2) = "_JCT"

            ' Value 11 = 1 + 2 + 8: English pair at indexes 1-2, traditional Chinese at 3-4.
            Case 11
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1033    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028
                L_Select_LangID(4, 2) = 1041

                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
            ' Value 13 = 1 + 4 + 8: simplified then traditional Chinese, with no English entries.
            Case 13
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 2052    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 2052
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028
                L_Select_LangID(4, 2) = 1041

                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
            ' Value 15 = 1 + 2 + 4 + 8: English, simplified and traditional Chinese, six
            ' directions.
            Case 15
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1033    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052
                L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041
                L_Select_LangID(5, 2) = 1028
                L_Select_LangID(6, 1) = 1028
                L_Select_LangID(6, 2) = 1041

                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_CTJ"
                L_Select_LangExt(6) = "_JCT"

            ' Value 17 = 1 + 16: Korean only, using the Korean font slot and ID 1042.
            Case 17
                L_Select_Num = 2
                L_Select(1) = "40"
                L_Select(2) = "04"
                L_Select_Str(1) = "韓国語→日本語"
                L_Select_Str(2) = "日本語→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1042    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1042
                L_Select_LangID(2, 2) = 1041

                L_Select_LangExt(1) = "_KJ"
                L_Select_LangExt(2) = "_JK"
            ' Value 19 = 1 + 2 + 16: English pair, then Korean at indexes 3-4.
            Case 19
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1033    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042
                L_Select_LangID(4, 2) = 1041

                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_KJ"
                L_Select_LangExt(4) = "_JK"

            ' Value 21 = 1 + 4 + 16: simplified Chinese pair, then Korean.
            Case 21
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 2052    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 2052
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042
                L_Select_LangID(4, 2) = 1041

                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_KJ"
                L_Select_LangExt(4) = "_JK"
            ' Value 23 = 1 + 2 + 4 + 16: English, simplified Chinese and Korean, six directions.
            Case 23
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1033    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052
                L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041
                L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042
                L_Select_LangID(6, 2) = 1041

                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_KJ"
                L_Select_LangExt(6) = "_JK"
            ' Value 25 = 1 + 8 + 16: traditional Chinese pair, then Korean.
            Case 25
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1028    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1028
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042
                L_Select_LangID(4, 2) = 1041

                L_Select_LangExt(1) = "_CTJ"
                L_Select_LangExt(2) = "_JCT"
                L_Select_LangExt(3) = "_KJ"
                L_Select_LangExt(4) = "_JK"
            ' Value 27 = 1 + 2 + 8 + 16: English, traditional Chinese and Korean, six directions.
            Case 27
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1033    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028
                L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041
                L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042
                L_Select_LangID(6, 2) = 1041

                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
                L_Select_LangExt(5) = "_KJ"
                L_Select_LangExt(6) = "_JK"
            ' Value 29 = 1 + 4 + 8 + 16: both Chinese pairs and Korean, six directions.
            Case 29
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 2052    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 2052
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028
                L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041
                L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042
                L_Select_LangID(6, 2) = 1041

                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
                L_Select_LangExt(5) = "_KJ"
                L_Select_LangExt(6) = "_JK"
            ' Value 31 sets every bit: eight directions, the largest case, so each L_Select array
            ' must accept indexes 1 to 8.
            Case 31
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

                L_Select_LangID(1, 1) = 1041    ' 1041:日本語 1033:英語
                L_Select_LangID(1, 2) = 1033    ' 2052:中国語(簡) 1028:中国語(繁) 1042:韓国語
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052
                L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041
                L_Select_LangID(5, 2) = 1028
                L_Select_LangID(6, 1) = 1028
                L_Select_LangID(6, 2) = 1041
                L_Select_LangID(7, 1) = 1041
                L_Select_LangID(7, 2) = 1042
                L_Select_LangID(8, 1) = 1042
                L_Select_LangID(8, 2) = 1041

                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_CTJ"
                L_Select_LangExt(6) = "_JCT"
                L_Select_LangExt(7) = "_KJ"
                L_Select_LangExt(8) = "_JK"
        End Select

        ' The saved selection is a position, not a direction code, and positions shift between
        ' bundles. Example: a stored 5 with bundle 3 (L_Select_Num 2) is out of range, so it
        ' becomes 1 and is written back to regDataNew for Close to save.
        If nCJ_JCSel < 1 Or nCJ_JCSel > L_Select_Num Then
            nCJ_JCSel = 1
            regDataNew.nCJJC_Sel = nCJ_JCSel
        End If

        ' The button shows the current direction's label followed by a down arrow.
        TransMethodBtn.Label = L_Select_Str(nCJ_JCSel) & "▼"

        'TransPreParationsにGOは必要ないが、ExJSWordCallTransRemainsも走らないとご利用率が取れないため、
        '苦肉の策でダミー
        JL4RegWriteString("TransPreParations", "GO", HKEY_CURRENT_USER, "Software\Quatevel\ExciteOffice\WORD")

        ' Returns the usage percentage; a negative result leaves the tooltip as it was.
        Dim n As Integer = JSWordCallTransRemains()
        If n >= 0 Then
            JUMPEXITEBTN.SuperTip = "翻訳ご利用率： " + CStr(n) + "%"
        End If

' Any error above jumps here and Load ends silently, leaving whatever was already set in place.
Err_Proc:


    End Sub

    ''' <summary>
    ''' Lets the user pick a direction from a modal list; Cancel keeps the current selection.
    ''' </summary>
    Private Sub TransMethodBtn_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TransMethodBtn.Click
        On Error GoTo Err_Proc
        Dim dlgTransMethod As New COMJSV8_TMSel
        dlgTransMethod.ShowDialog()
        If (dlgTransMethod.DialogResult = Windows.Forms.DialogResult.OK) Then
            ' The list's zero-based index plus one gives the 1-based L_Select position, which
            ' assumes the dialog lists directions in L_Select order; for example the second row
            ' gives 2.
            nCJ_JCSel = dlgTransMethod.TMListBox.SelectedIndex + 1
            regDataNew.nCJJC_Sel = nCJ_JCSel
            TransMethodBtn.Label = L_Select_Str(nCJ_JCSel) & "▼"
        End If
        ' Disposed only after TMListBox has been read, since its values would be gone afterwards.
        dlgTransMethod.Dispose()
Err_Proc:

    End Sub

    ''' <summary>
    ''' Runs whole-document translation, then refreshes the usage tooltip; any exception is caught
    ''' and ignored, so a failure leaves the ribbon unchanged.
    ''' </summary>
    Private Sub ALLTransBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles ALLTransBTN.Click
        Try
            Call COMJSV8_AllTrans.Main() '全文翻訳実行処理をCALLする

            ' Queried after the translation so the tooltip shows the usage including this run; a
            ' negative value leaves it untouched.
            Dim n As Integer = JSWordCallTransRemains()
            If n >= 0 Then
                JUMPEXITEBTN.SuperTip = "翻訳ご利用率： " + CStr(n) + "%"
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ALLTransBTN_Click, but COMJSV8_SelTrans.Main translates the current selection.
    ''' </summary>
    Private Sub SelTransBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles SelTransBTN.Click
        Try
            Call COMJSV8_SelTrans.Main() '文字列選択翻訳実行処理をCALLする

            Dim n As Integer = JSWordCallTransRemains()
            If n >= 0 Then
                JUMPEXITEBTN.SuperTip = "翻訳ご利用率： " + CStr(n) + "%"
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the environment settings dialog modally; its result is not examined here, and
    ''' exceptions are caught and ignored.
    ''' </summary>
    Private Sub EnvSettingBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles EnvSettingBTN.Click
        Try
            Dim dlgEnvSetting As New COMJSV8EnvDialog
            dlgEnvSetting.ShowDialog()
            dlgEnvSetting.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uses w_hWnd captured in Load; it is zero if FindWindow found no Word window then.
    ''' </summary>
    Private Sub JUMPEXITEBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles JUMPEXITEBTN.Click
        JSWordGoExciteTransSite(w_hWnd, 1)
    End Sub

    ''' <summary>
    ''' Same handle and flag value 1 as the other engine dialog calls.
    ''' </summary>
    Private Sub ExciteHelpBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles ExciteHelpBTN.Click
        JSWordCallExciteTransHelp(w_hWnd, 1)
    End Sub

    ''' <summary>
    ''' Opens the engine's version dialog for the Word window found at load time.
    ''' </summary>
    Private Sub VerInfoBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles VerInfoBTN.Click
        JSWordCallVersionDlg(w_hWnd)
    End Sub

    ''' <summary>
    ''' Opens the engine's status dialog with the same handle.
    ''' </summary>
    Private Sub TransStateBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TransStateBTN.Click
        JSWordCallStateDlg(w_hWnd, 1)
    End Sub

    ''' <summary>
    ''' Launches the example-sentence reference program whose location is stored in the registry.
    ''' </summary>
    Private Sub RefReibunBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles RefReibunBTN.Click
        '文例参照の起動
        Try
            Dim strLibinfo As String
            Dim strFNLib As String
            ' Registry.GetValue takes the full hive path; it returns Nothing when the key is
            ' missing, and the default (Nothing here) when a value is missing.
            Dim strRegKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\QUATEVEL\ExciteOffice"
            '文例インストールパスの取得
            strLibinfo = My.Computer.Registry.GetValue(strRegKey, "INSTPATH", Nothing)
            '文例のフィル名
            strFNLib = My.Computer.Registry.GetValue(strRegKey, "FNBUNREI", Nothing)
            ' Joined by plain concatenation, so INSTPATH must already end with a path separator
            ' for the file name to be found.
            Dim s As String = strLibinfo + strFNLib
            ' In VB string comparison Nothing equals an empty string, so if both values are
            ' missing nothing is launched; if only one is missing, the other alone is tried.
            If s <> Nothing Then
                ' Wait is False, so Shell returns at once and the -1 timeout has no effect; a
                ' launch failure is caught and ignored.
                Shell(s, AppWinStyle.NormalFocus, False, -1)
            End If
        Catch
        End Try
    End Sub
End Class
