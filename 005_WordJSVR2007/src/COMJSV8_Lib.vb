''' <summary>
''' Holds the add-in's shared state and its registry settings. The native translation library is
''' reached through the Declare entry points, and their status results are compared with the CODE_
''' constants. RegData is kept as two module-wide copies: RegInit fills regDataOld with defaults and
''' RegLoad then overwrites it from the current user's Word subkey, while RegSave writes regDataNew
''' back to that subkey. Every read and write goes through the JL4Reg helpers, which pick the
''' current user hive for HKEY_CURRENT_USER and local machine for any other value. The L_Select
''' tables and the language number in regDataNew.nCJJC_Sel choose the language pair for every native
''' call.
''' </summary>
Module COMJSV8_Lib

    Public Const MAX_PATH As Short = 260
    ''' <summary>
    ''' Status codes for the native calls; the selection translation goes ahead only when
    ''' JSWordAppInitial returns CODE_SUCCESS.
    ''' </summary>
    Public Const CODE_ABORT As Short = -1
    Public Const CODE_SUCCESS As Short = 0
    Public Const CODE_FAILURE As Short = 1

    ''' <summary>
    ''' Hive selectors for the registry helpers, which compare only against HKEY_CURRENT_USER and
    ''' send any other value to the local machine hive.
    ''' </summary>
    Public Const HKEY_CURRENT_USER = &H80000001
    Public Const HKEY_LOCAL_MACHINE = &H80000002

    ''' <summary>
    ''' Subkey for the per-user Word settings that RegLoad and RegSave handle; REGENTRY below is the
    ''' parent subkey read by GetTranslateType and GetTitle.
    ''' </summary>
    Private Const REGENTRY_WORD = "Software\Quatevel\ExciteOffice\Word"
    Private Const REGENTRY_TITLE = "Software\Quatevel\ExciteOffice"

    Private Const REGENTRY = "Software\Quatevel\ExciteOffice"

    Public Const MSG_LICENCEKEYNOSET_A = "ライセンスキーが設定されていません。"
    Public Const MSG_LICENCEKEYNOSET_B = "ライセンスキー設定後にExcelを再起動してください。"
    Public Const MSG_OB_TITLE = "アドイン翻訳"


    ''' <summary>
    ''' Most entry points take the host window handle, a language pair name taken from L_Select and
    ''' a numeric argument, and return an Integer status.
    ''' </summary>
    Declare Function JSWordClipTrans Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal pszFn As String, ByVal bmRet As Integer, ByVal nComm As Integer) As Integer
    Declare Function JSGetTransResult Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal bmRet As Integer) As Object
    Declare Function JSWordClipTransClip Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal pszFn As String, ByVal bmRet As Integer, ByVal nComm As Integer) As Integer
    Declare Function JSWordStart Lib "ExciteTrans" () As Integer
    Declare Function JSWordEnd Lib "ExciteTrans" () As Integer
    Declare Function JSWordAppInitial Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal pszFn As String, ByVal nArg As Integer, ByVal nComm As Integer) As Integer
    Declare Function JSWordClose Lib "ExciteTrans" (ByVal pszFn As String) As Integer
    Declare Function JSWordGetImageToClip Lib "ExciteTrans" (ByVal pszDir As String, ByVal pszFn As String) As Integer
    Declare Function JSWordClipErase Lib "ExciteTrans" () As Integer
    Declare Function JSWordKjdllState Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal pszFn As String, ByVal pszMode As String, ByVal pszKind As String, ByVal nArg As Integer) As Integer
    Declare Function JSWordGoExciteTransSite Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal nComm As Integer) As Integer
    Declare Function JSWordCallExciteTransHelp Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal nComm As Integer) As Integer
    Declare Function JSWordExciteLang Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal nComm As Integer) As Integer
    Declare Function JSWordCallVersionDlg Lib "ExciteTrans" (ByVal hWnd As Integer) As Integer
    Declare Function JSWordCallStateDlg Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal nComm As Integer) As Integer
    Declare Function JSWordCallTransRemains Lib "ExciteTrans" () As Integer
    Declare Function JSWordCallTrnsBegin Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal nComm As Integer) As Integer

    ''' <summary>
    ''' Each field is stored as a separate string value, so field order has no effect on the
    ''' registry; the position, row, visibility and notes fields are not read by RegLoad or written
    ''' by RegSave.
    ''' </summary>
    Structure RegData
        Dim bCreateBook As Boolean
        Dim bCreateSheet As Boolean
        Dim bSelToClipboard As Boolean
        Dim bDisplayAlert As Boolean
        Dim bDisplayCompleteMessage As Boolean
        Dim nCJJC_Sel As Integer
        Dim nLeftPos As Long
        Dim nTopPos As Long
        Dim nPosition As Integer
        Dim nRowIndex As Integer
        Dim nVisible As Integer
        Dim bScreenCut As Boolean
        Dim bFENotes As Boolean
        Dim szGBFont As String
        Dim szBIG5Font As String
        Dim szSJISFont As String
        Dim szEnglishFont As String
        Dim szKoreanFont As String
    End Structure
    ''' <summary>
    ''' regDataOld receives the defaults and the loaded values; regDataNew is what RegSave writes
    ''' and what startup and the translation routine read.
    ''' </summary>
    Public regDataOld As RegData
    Public regDataNew As RegData
    Public UseLanguage As Integer

    ''' <summary>
    ''' Language-pair tables indexed 1 to 10 by nCJJC_Sel and filled at startup; L_Select holds the
    ''' pair name for the native calls, and column 1 of the font and language ID tables holds the
    ''' values applied to translated text.
    ''' </summary>
    Public L_Select(10) As String
    Public L_Select_Str(10) As String
    Public L_Select_Font(10, 2) As String
    Public L_Select_LangID(10, 2) As Long
    Public L_Select_LangExt(10) As String
    Public nCJ_JCSel As Integer


    ''' <summary>
    ''' Sets defaults only in regDataOld, and nCJJC_Sel defaults to 1, the first table row; it
    ''' should run before RegLoad so that the defaults stay in place when the first read fails.
    ''' </summary>
    Public Sub RegInit()

        On Error Resume Next

        regDataOld.bCreateBook = True
        regDataOld.bCreateSheet = True
        regDataOld.bSelToClipboard = False
        regDataOld.bDisplayAlert = True
        regDataOld.bDisplayCompleteMessage = True
        regDataOld.nCJJC_Sel = 1
        regDataOld.bScreenCut = True
        regDataOld.szSJISFont = "ＭＳ 明朝"
        regDataOld.szGBFont = "SimSun"
        regDataOld.szBIG5Font = "MingLiU"
        regDataOld.szEnglishFont = "Times New Roman"
        regDataOld.szKoreanFont = "Gulim"

    End Sub

    ''' <summary>
    ''' Returns True only when the subkey opens and the value is non-empty text. A missing subkey or
    ''' value leaves strData empty. If an exception occurs, the result is False and strData keeps
    ''' the value it had before the call.
    ''' </summary>
    Function JL4RegReadString(ByVal strKey As String, ByRef strData As String, ByVal w_HKey As Integer, ByVal strRegentry As String) As Boolean
        On Error GoTo PG_ERR
        Dim w_Ret As String
        Dim objRegSft As Microsoft.Win32.RegistryKey

        w_Ret = ""
        If w_HKey = HKEY_CURRENT_USER Then
            objRegSft = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, False)
            If Not (objRegSft Is Nothing) Then
                w_Ret = objRegSft.GetValue(strKey)
                objRegSft.Close()
                If w_Ret <> "" Then
                    JL4RegReadString = True
                Else
                    JL4RegReadString = False
                End If
            Else
                JL4RegReadString = False
            End If
        Else
            objRegSft = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, False)
            If Not (objRegSft Is Nothing) Then
                w_Ret = objRegSft.GetValue(strKey)
                objRegSft.Close()
                If w_Ret <> "" Then
                    JL4RegReadString = True
                Else
                    JL4RegReadString = False
                End If
            Else
                JL4RegReadString = False
            End If
        End If
        strData = w_Ret
        Exit Function
PG_ERR:
        JL4RegReadString = False
    End Function

    ''' <summary>
    ''' Opens the subkey for writing and creates it when absent, then stores strData as a string
    ''' value.
    ''' </summary>
    Function JL4RegWriteString(ByVal strKey As String, ByVal strData As String, ByVal w_HKey As Long, ByVal strRegentry As String) As Boolean
        On Error GoTo PG_ERR
        Dim objRegSft As Microsoft.Win32.RegistryKey

        If w_HKey = HKEY_CURRENT_USER Then
            objRegSft = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, True)
            If (objRegSft Is Nothing) Then
                objRegSft = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(strRegentry)
                If (objRegSft Is Nothing) Then
                    JL4RegWriteString = False
                End If
            End If
            If Not (objRegSft Is Nothing) Then
                ' The True result is set before SetValue, and an exception from SetValue jumps to
                ' PG_ERR, which turns the result back to False.
                JL4RegWriteString = True
                objRegSft.SetValue(strKey, strData)
                objRegSft.Close()
            End If
        Else
            objRegSft = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, True)
            If (objRegSft Is Nothing) Then
                objRegSft = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strRegentry)
                If (objRegSft Is Nothing) Then
                    JL4RegWriteString = False
                End If
            End If
            If Not (objRegSft Is Nothing) Then
                JL4RegWriteString = True
                objRegSft.SetValue(strKey, strData)
                objRegSft.Close()
            End If
        End If
        Exit Function
PG_ERR:
        JL4RegWriteString = False
    End Function


    ''' <summary>
    ''' Returns True whenever the subkey opens, even if the value is absent; in that case GetValue
    ''' gives Nothing and lData becomes 0, and a missing subkey also gives 0. A value that cannot
    ''' convert to Long raises an exception, so the result is False and lData keeps its previous
    ''' value.
    ''' </summary>
    Function JL4RegReadLong(ByVal strKey As String, ByRef lData As Long, ByVal w_HKey As Long, ByVal strRegentry As String) As Boolean
        On Error GoTo PG_ERR
        Dim w_Ret As Long
        Dim objRegSft As Microsoft.Win32.RegistryKey
        If w_HKey = HKEY_CURRENT_USER Then
            objRegSft = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, False)
            If Not (objRegSft Is Nothing) Then
                w_Ret = objRegSft.GetValue(strKey)
                objRegSft.Close()
                JL4RegReadLong = True
            Else
                JL4RegReadLong = False
            End If
        Else
            objRegSft = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, False)
            If Not (objRegSft Is Nothing) Then
                w_Ret = objRegSft.GetValue(strKey)
                objRegSft.Close()
                JL4RegReadLong = True
            Else
                JL4RegReadLong = False
            End If
        End If
        lData = w_Ret
        Exit Function
PG_ERR:
        JL4RegReadLong = False
    End Function

    ''' <summary>
    ''' Only the first read decides the result: a missing or empty CREATE_NEW_BOOK returns False and
    ''' leaves every default from RegInit in place. After that first read, results are ignored, so a
    ''' missing value becomes False, 0 or an empty font name.
    ''' </summary>
    Public Function RegLoad() As Boolean

        On Error Resume Next

        Dim w_ret As Boolean
        Dim strData As String
        strData = ""
        w_ret = JL4RegReadString("CREATE_NEW_BOOK", strData, HKEY_CURRENT_USER, REGENTRY_WORD)
        If w_ret <> True Then
            RegLoad = False
            Exit Function
        End If
        ' The flags are stored as the text that CStr gives, so only text equal to "True" under
        ' StrComp sets a flag, and an empty string or any other text gives False.
        If StrComp(strData, "True") = 0 Then
            regDataOld.bCreateBook = True
        Else
            regDataOld.bCreateBook = False
        End If

        w_ret = JL4RegReadString("CREATE_NEW_SHEET", strData, HKEY_CURRENT_USER, REGENTRY_WORD)
        If StrComp(strData, "True") = 0 Then
            regDataOld.bCreateSheet = True
        Else
            regDataOld.bCreateSheet = False
        End If

        w_ret = JL4RegReadString("SELECTION_TO_CLIPBOARD", strData, HKEY_CURRENT_USER, REGENTRY_WORD)
        If StrComp(strData, "True") = 0 Then
            regDataOld.bSelToClipboard = True
        Else
            regDataOld.bSelToClipboard = False
        End If

        w_ret = JL4RegReadString("DISPLAY_ALERT", strData, HKEY_CURRENT_USER, REGENTRY_WORD)
        If StrComp(strData, "True") = 0 Then
            regDataOld.bDisplayAlert = True
        Else
            regDataOld.bDisplayAlert = False
        End If

        w_ret = JL4RegReadString("DISPLAY_COMPLETE_MESSAGE", strData, HKEY_CURRENT_USER, REGENTRY_WORD)
        If StrComp(strData, "True") = 0 Then
            regDataOld.bDisplayCompleteMessage = True
        Else
            regDataOld.bDisplayCompleteMessage = False
        End If

        w_ret = JL4RegReadString("CJJC_SELECT", strData, HKEY_CURRENT_USER, REGENTRY_WORD)
        ' Val reads leading digits, so "3" gives 3, while an empty or non-numeric string gives 0,
        ' which lies outside the 1 to 10 table rows.
        regDataOld.nCJJC_Sel = Val(strData)

        w_ret = JL4RegReadString("SCREEN_CUT", strData, HKEY_CURRENT_USER, REGENTRY_WORD)
        If StrComp(strData, "True") = 0 Then
            regDataOld.bScreenCut = True
        Else
            regDataOld.bScreenCut = False
        End If

        ' The font fields are passed ByRef, so each read writes straight into regDataOld.
        w_ret = JL4RegReadString("GBFONT", regDataOld.szGBFont, HKEY_CURRENT_USER, REGENTRY_WORD)
        w_ret = JL4RegReadString("B5FONT", regDataOld.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_WORD)
        w_ret = JL4RegReadString("SJISFONT", regDataOld.szSJISFont, HKEY_CURRENT_USER, REGENTRY_WORD)
        w_ret = JL4RegReadString("ENGLISHFONT", regDataOld.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_WORD)
        w_ret = JL4RegReadString("KSFONT", regDataOld.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_WORD)
        RegLoad = True
    End Function

    ''' <summary>
    ''' Writes regDataNew as strings, with flags stored as "True" or "False" to match RegLoad's
    ''' comparison. Only the first write can stop the save; the results of later writes are ignored,
    ''' so the function still returns True after those.
    ''' </summary>
    Public Function RegSave() As Boolean
        On Error GoTo PG_ERR
        Dim w_ret As Boolean
        Dim strData As String

        strData = CStr(regDataNew.bCreateBook)
        w_ret = JL4RegWriteString("CREATE_NEW_BOOK", strData, HKEY_CURRENT_USER, REGENTRY_WORD)
        If w_ret <> True Then
            RegSave = False
            Exit Function
        End If

        strData = CStr(regDataNew.bCreateSheet)
        w_ret = JL4RegWriteString("CREATE_NEW_SHEET", strData, HKEY_CURRENT_USER, REGENTRY_WORD)

        strData = CStr(regDataNew.bSelToClipboard)
        w_ret = JL4RegWriteString("SELECTION_TO_CLIPBOARD", strData, HKEY_CURRENT_USER, REGENTRY_WORD)

        strData = CStr(regDataNew.bDisplayAlert)
        w_ret = JL4RegWriteString("DISPLAY_ALERT", strData, HKEY_CURRENT_USER, REGENTRY_WORD)

        strData = CStr(regDataNew.bDisplayCompleteMessage)
        w_ret = JL4RegWriteString("DISPLAY_COMPLETE_MESSAGE", strData, HKEY_CURRENT_USER, REGENTRY_WORD)

        strData = CStr(regDataNew.nCJJC_Sel)
        w_ret = JL4RegWriteString("CJJC_SELECT", strData, HKEY_CURRENT_USER, REGENTRY_WORD)

        strData = CStr(regDataNew.bScreenCut)
        w_ret = JL4RegWriteString("SCREEN_CUT", strData, HKEY_CURRENT_USER, REGENTRY_WORD)

        w_ret = JL4RegWriteString("GBFONT", regDataNew.szGBFont, HKEY_CURRENT_USER, REGENTRY_WORD)
        w_ret = JL4RegWriteString("B5FONT", regDataNew.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_WORD)
        w_ret = JL4RegWriteString("SJISFONT", regDataNew.szSJISFont, HKEY_CURRENT_USER, REGENTRY_WORD)
        w_ret = JL4RegWriteString("ENGLISHFONT", regDataNew.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_WORD)
        w_ret = JL4RegWriteString("KSFONT", regDataNew.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_WORD)
        RegSave = True
        Exit Function
PG_ERR:
        RegSave = False
    End Function

    ''' <summary>
    ''' Globals shared with startup and the translation routine: oWord is set at startup, w_hWnd is
    ''' passed as the window handle to the native calls, and gbCanceled is checked after the
    ''' confirmation dialog closes.
    ''' </summary>
    Public gstrTransMode As String
    Public gbCanceled As Boolean
    Public oWord As Microsoft.Office.Interop.Word.Application
    Public L_Select_Num As Long
    Public WordAppName As String
    Public w_hWnd As IntPtr

    '辞書選択で選ばれた現在の言語
    Function GetTranslateType() As Integer
        'Get UseLanguage From Registry
        On Error Resume Next
        Dim w_ret As Boolean
        Dim w_Trtype As String
        ' 1 when the key or value is missing or empty.
        w_Trtype = "1"
        ' On a missing value the helper empties w_Trtype, which is why "1" is set again on False;
        ' a stored "7" yields 7, but a stored non-numeric text returns True and Val turns it into
        ' 0.
        w_ret = JL4RegReadString("UseLanguage", w_Trtype, HKEY_CURRENT_USER, REGENTRY)
        If w_ret = False Then w_Trtype = "1"
        GetTranslateType = Val(w_Trtype)

    End Function

    'タイトル文字列を取得
    Function GetTitle() As String
        'Get Title From Registry
        On Error Resume Next
        Dim w_ret As Boolean
        Dim w_strTemp As String

        w_strTemp = ""
        ' Unlike the other settings, the title is read from the local machine hive; the result is
        ' empty when the subkey or value is missing.
        w_ret = JL4RegReadString("TITLE", w_strTemp, HKEY_LOCAL_MACHINE, REGENTRY)
        GetTitle = w_strTemp

    End Function
End Module
