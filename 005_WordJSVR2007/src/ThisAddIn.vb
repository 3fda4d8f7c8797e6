' Prepares the add-in when Word loads it and ends the native library when the add-in closes. At
' startup it starts the library, stores the Word application in the shared oWord, and reads the
' selected language number. It then fills the ten language tables and copies that number into
' regDataNew.nCJJC_Sel, which the translation routine uses to pick its table row. The font entries
' copy regDataNew's font names as they are at startup, so later changes to regDataNew do not reach
' the tables.
Partial Public Class ThisAddIn
    Private Sub ThisAddIn_Startup() Handles Me.Startup

        JSWordStart()
        oWord = Me.Application
        'UseLanguage Selected In Dictionary Registry
        UseLanguage = GetTranslateType()
        oWord.CustomizationContext = oWord.ActiveDocument

        ' Row n of every L_Select table describes the same language pair; row 0 is left unset.
        L_Select(1) = "ExciteTJ77"
        L_Select(2) = "ExciteCJ71"
        L_Select(3) = "ExciteJE71"
        L_Select(4) = "ExciteEJ71"
        L_Select(5) = "ExciteCE71"
        L_Select(6) = "ExciteEC71"
        L_Select(7) = "ExciteKJ73"
        L_Select(8) = "ExciteJK73"
        L_Select(9) = "ExciteJ6S"
        L_Select(10) = "ExciteJC"

        L_Select_Str(1) = "日本語 --> 英語"
        L_Select_Str(2) = "中国語 --> 日本語"
        L_Select_Str(3) = "日本語 --> 英語"
        L_Select_Str(4) = "英語 --> 日本語"
        L_Select_Str(5) = "中国語 --> 英語"
        L_Select_Str(6) = "英語 --> 中国語"
        L_Select_Str(7) = "韓国語 --> 日本語"
        L_Select_Str(8) = "日本語 --> 韓国語"
        L_Select_Str(9) = "日本語 --> 日本語"
        L_Select_Str(10) = "日本語 --> 中国語"

        L_Select_Font(1, 2) = ""
        L_Select_Font(1, 1) = regDataNew.szEnglishFont

        L_Select_Font(2, 2) = ""
        L_Select_Font(2, 1) = regDataNew.szSJISFont

        L_Select_Font(3, 2) = ""
        L_Select_Font(3, 1) = regDataNew.szEnglishFont

        L_Select_Font(4, 2) = ""
        L_Select_Font(4, 1) = regDataNew.szSJISFont

        L_Select_Font(5, 2) = ""
        L_Select_Font(5, 1) = regDataNew.szEnglishFont

        L_Select_Font(6, 2) = ""
        L_Select_Font(6, 1) = regDataNew.szGBFont

        L_Select_Font(7, 2) = ""
        L_Select_Font(7, 1) = regDataNew.szSJISFont

        L_Select_Font(8, 2) = ""
        L_Select_Font(8, 1) = regDataNew.szKoreanFont

        L_Select_Font(9, 2) = ""
        L_Select_Font(9, 1) = regDataNew.szSJISFont

        L_Select_Font(10, 2) = ""
        L_Select_Font(10, 1) = regDataNew.szGBFont

        ' The column 1 values are Windows language IDs: 1033 English (US), 1041 Japanese, 1042
        ' Korean and 2052 Simplified Chinese; column 2 is always 0.
        L_Select_LangID(1, 2) = 0
        L_Select_LangID(1, 1) = 1033
        L_Select_LangID(2, 2) = 0
        L_Select_LangID(2, 1) = 1041
        L_Select_LangID(3, 2) = 0
        L_Select_LangID(3, 1) = 1033
        L_Select_LangID(4, 2) = 0
        L_Select_LangID(4, 1) = 1041
        L_Select_LangID(5, 2) = 0
        L_Select_LangID(5, 1) = 1033
        L_Select_LangID(6, 2) = 0
        L_Select_LangID(6, 1) = 2052
        L_Select_LangID(7, 2) = 0
        L_Select_LangID(7, 1) = 1041
        L_Select_LangID(8, 2) = 0
        L_Select_LangID(8, 1) = 1042
        L_Select_LangID(9, 2) = 0
        L_Select_LangID(9, 1) = 1041
        L_Select_LangID(10, 2) = 0
        L_Select_LangID(10, 1) = 2052

        L_Select_LangExt(1) = "_4"
        L_Select_LangExt(2) = "_1_8"
        L_Select_LangExt(3) = "_3_4"
        L_Select_LangExt(4) = "_4_1_8"
        L_Select_LangExt(5) = "_5_4"
        L_Select_LangExt(6) = "_6_5"
        L_Select_LangExt(7) = "_7_10"
        L_Select_LangExt(8) = "_8_7"
        L_Select_LangExt(9) = "_9_1"
        L_Select_LangExt(10) = "_10_9"

        ' Every later native call reads its pair name from L_Select at this index, so a stored
        ' value of 0 picks the unset row 0, and a value above 10 is out of the array's range.
        regDataNew.nCJJC_Sel = UseLanguage

        ''外部起動のオプション
        Try
            Dim strCommand As String
            Dim strConfirm As String
            ' These are the third and fourth entries of the host process command line; when there
            ' are fewer arguments, the index raises an exception and the empty Catch skips the
            ' translation.
            strCommand = System.Environment.GetCommandLineArgs(2)
            strConfirm = System.Environment.GetCommandLineArgs(3)
            If strCommand = "JSALLTRANS" Then
                If strConfirm = "OK" Then
                    ' The whole-document translation starts only when the third argument is
                    ' "JSALLTRANS" and the fourth is "OK".
                    JSWordClipTrans(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 0, 1)
                End If
            End If
        Catch
        End Try

    End Sub

    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        ' Ends the native library that JSWordStart started during startup.
        JSWordEnd()
    End Sub
End Class
