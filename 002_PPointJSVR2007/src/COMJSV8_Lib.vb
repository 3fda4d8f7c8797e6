' Holds the add-in's shared global state and helpers: the settings structure, the entry points of
' the native translation DLL, registry helpers, and a builder for unused output file names.
' Settings pass through the registry in a fixed order: RegInit puts defaults into regDataOld,
' RegLoad overwrites them with stored values, and RegSave writes regDataNew back. Every stored
' setting is text. The string and number readers choose the current-user or local-machine hive
' from a handle constant. CreateFileNameEx asks ExistFile whether each candidate name exists and
' counts up until one is free.
Imports pp = Microsoft.Office.Interop.PowerPoint
Imports System.Runtime.InteropServices
Module COMJSV8_Lib

    'MMM ----- UserTypeの宣言 -----
    Public Structure WIN32_FIND_DATA
        Public dwFileAttributes As Long
        Public ftCreationTime As FILETIME
        Public ftLastAccessTime As FILETIME
        Public ftLastWriteTime As FILETIME
        Public nFileSizeHigh As Long
        Public nFileSizeLow As Long
        Public dwReserved0 As Long
        Public dwReserved1 As Long
        Public cFileName() As String
        Public cAlternate() As String

        ''' <summary>
        ''' Both array fields are Nothing until this runs. ReDim takes an upper bound, so cFileName
        ''' gets MAX_PATH + 1 = 261 elements and cAlternate gets 15.
        ''' </summary>
        Public Sub Initialize()
            ReDim cFileName(MAX_PATH)
            ReDim cAlternate(14)
        End Sub
    End Structure
    Public Structure FILETIME
        Public dwLowDateTime As Long
        Public dwHighDateTime As Long
    End Structure

    ''' <summary>
    ''' One full set of user settings. RegLoad and RegSave move the flags as the text "True" or
    ''' "False", the two selectors as decimal text and the fonts as names. They never read or write
    ''' nLeftPos, nTopPos, nPosition, nRowIndex, nVisible, bScreenCut or bFENotes.
    ''' </summary>
    Public Structure RegData

        ' PPtJSVR2007.RegLoad Procでレジストリから読込み、取込む変数 
        Public bCreateBook As Boolean
        Public bCreateSheet As Boolean
        Public bSelToClipboard As Boolean
        Public bDisplayAlert As Boolean
        Public bDisplayCompleteMessage As Boolean
        Public nCJJC_Sel As Integer
        Public nBSR_Sel As Integer
        Public nLeftPos As Long
        Public nTopPos As Long
        Public nPosition As Integer
        Public nRowIndex As Integer
        Public nVisible As Integer
        Public bScreenCut As Boolean
        Public bFENotes As Boolean
        Public szGBFont As String
        Public szBIG5Font As String
        Public szSJISFont As String
        Public szEnglishFont As String
        Public szKoreanFont As String
    End Structure

    ''' <summary>
    ''' regDataOld receives defaults from RegInit and stored values from RegLoad. RegSave writes
    ''' only regDataNew, so changes must go into regDataNew before RegSave is called.
    ''' </summary>
    Public regDataOld As RegData
    Public regDataNew As RegData

    Public Structure Font_Type
        Public Color As Long
        Public Size As Integer
        Public Bold As Integer
        Public Emboss As Integer
        Public Italic As Integer
        Public Shadow As Integer
        Public Subscript As Integer
        Public Superscript As Integer
        Public Underline As Integer
    End Structure
    Public UseLanguage As Integer
    Public nCJ_JCSel As Integer
    Public L_Select_Num As Long
    Public gstrTransMode As String
    Public gbCanceled As Boolean
    Public oPPoint As pp.Application
    Public PPAppName As String
    Public w_hWnd As IntPtr

    Declare Auto Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal LParam As IntPtr) As Long

    ''' <summary>
    ''' These are entry points of the native translation DLL, bound by exact name when first called.
    ''' Parameters marked VBByRefStr pass the VB string by reference, so the native side can read it
    ''' and write a new value back into the caller's variable. Window handles are passed as Integer.
    ''' </summary>
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordClipTrans(ByVal hWnd As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszFn As String, ByVal bmRet As Integer, ByVal nComm As Integer) As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSGetTransResult(ByVal hWnd As Integer, ByVal bmRet As Integer) As Object
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordClipTransClip(ByVal hWnd As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszFn As String, ByVal bmRet As Integer, ByVal nComm As Integer) As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordStart() As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordEnd() As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordAppInitial(ByVal hWnd As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszFn As String, _
                         ByVal nArg As Integer, ByVal nComm As Integer) As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordClose(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszFn As String) As Integer
    End Function

    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordGetImageToClip(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszDir As String, _
                                          <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszFn As String) As Integer

    End Function


    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordClipErase() As Integer
    End Function

    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordKjdllState(ByVal hWnd As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszFn As String, _
                         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszMode As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszKind As String, _
                         ByVal nArg As Integer) As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordGoExciteTransSite(ByVal hWnd As Integer, ByVal nComm As Integer) As Integer
    End Function

    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordCallExciteTransHelp(ByVal hWnd As Integer, ByVal nComm As Integer) As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordExciteLang(ByVal hWnd As Integer, ByVal nComm As Integer) As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordCallVersionDlg(ByVal hWnd As Integer) As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordCallStateDlg(ByVal hWnd As Integer, ByVal nComm As Integer) As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordCallTransRemains() As Integer
    End Function
    <DllImport("ExciteTrans", SetLastError:=True, ExactSpelling:=True)> _
    Public Function JSWordCallTrnsBegin(ByVal hWnd As Integer, ByVal nComm As Integer) As Integer
    End Function
    <DllImport("kernel32", EntryPoint:="FindFirstFileA", SetLastError:=True, ExactSpelling:=True)> _
    Public Function FindFirstFile(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String, _
                                        ByVal lpFindFileData As WIN32_FIND_DATA) As Long
    End Function

    'ＭＭＭ ----- dimension ----- ＭＭＭ

    Public Const MAX_PATH As Short = 260
    Public Const CODE_ABORT As Short = -1
    Public Const CODE_SUCCESS As Short = 0
    Public Const CODE_FAILURE As Short = 1
    ''' <summary>
    ''' Standard Win32 values for the two predefined hives. The helpers compare w_HKey only with
    ''' HKEY_CURRENT_USER, so any other value selects the local-machine hive, not just
    ''' HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002

    Public Const MSG_LICENCEKEYNOSET_A As String = "ライセンスキーが設定されていません。"
    Public Const MSG_LICENCEKEYNOSET_B As String = "ライセンスキー設定後にExcelを再起動してください。"
    Public Const MSG_OB_TITLE As String = "アドイン翻訳"
    Public Const WM_USER As Integer = &H400
    Public Const OFF_MESS_PROGRESS_MAX As Integer = 1
    Public Const OFF_MESS_PROGRESS_POS As Integer = 2

    Public Const PARAGRAPHS_LINE_MAX As Integer = 200        ' 段落の最大行数

    Public Const PARAGRAPHS_FONT_MIN As Integer = 10         ' 段落内の最小フォントサイズ   
    Public Const PF_SIZE_CHANGE_LOOP As Integer = 100        ' フォントサイズ変更時の繰り返し回数。
    Public gbCancelFlag As Boolean
    Public nParagraphLineWidth(210) As Integer
    Public FT_Array(210) As Font_Type

    ''' <summary>
    ''' These arrays are indexed 0 to 10. CreateFileNameEx reads L_Select_LangExt at nCJ_JCSel, so
    ''' that selector must stay in range, or the name builder hits its error path and returns an
    ''' empty string.
    ''' </summary>
    Public L_Select(10) As String
    Public L_Select_Str(10) As String
    Public L_Select_Font(10, 2) As String
    Public L_Select_LangExt(10) As String
    Public L_Select_LangID(10) As Long


    Private Const REGENTRY_POWERPOINT As String = "Software\Quatevel\ExciteOffice\PowerPoint"
    Private Const REGENTRY_TITLE As String = "Software\Quatevel\ExciteOffice"
    Private Const REGENTRY As String = "Software\Quatevel\ExciteOffice"

    ''' <summary>
    ''' When CREATE_NEW_BOOK cannot be read, RegLoad returns early and changes no field. Calling
    ''' this first leaves these defaults in regDataOld in that case.
    ''' </summary>
    Public Sub RegInit()
        On Error Resume Next

        regDataOld.bCreateBook = True
        regDataOld.bCreateSheet = True
        regDataOld.bSelToClipboard = False
        regDataOld.bDisplayAlert = True
        regDataOld.bDisplayCompleteMessage = True
        regDataOld.nCJJC_Sel = 1
        regDataOld.nBSR_Sel = 1
        'nLeftPos,nTopPos,nPosition,nRowIndex,nVisible,bScreenCutはユーザーからの操作がない
        regDataOld.szSJISFont = "ＭＳ 明朝"
        regDataOld.szGBFont = "SimSun"
        regDataOld.szBIG5Font = "MingLiU"
        regDataOld.szEnglishFont = "Times New Roman"
        regDataOld.szKoreanFont = "Gulim"
    End Sub

    ''' <summary>
    ''' Returns True only when the key opens read-only and the value is non-empty; a missing key, a
    ''' missing value and an empty string all return False. If reading or converting the value
    ''' raises an error, control jumps to the handler before strData is assigned, so the caller's
    ''' variable keeps its old content.
    ''' </summary>
    Public Function JL4RegReadString(ByVal strKey As String, ByRef strData As String, _
                                       ByVal w_HKey As Integer, ByVal strRegentry As String) As Boolean
        On Error GoTo COM_CATCH_LABEL

        Dim strTemp As String = ""

        Dim objRegKey As Microsoft.Win32.RegistryKey

        If w_HKey = HKEY_CURRENT_USER Then
            objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, False)
            If Not (objRegKey Is Nothing) Then

                ' GetValue returns Nothing for a missing value. Assigned to a String, Nothing
                ' compares equal to "", so it counts as empty.
                strTemp = objRegKey.GetValue(strKey)
                objRegKey.Close()
                If strTemp <> "" Then
                    JL4RegReadString = True
                Else
                    JL4RegReadString = False
                End If
            Else
                JL4RegReadString = False
            End If

        Else
            objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, False)
            If Not (objRegKey Is Nothing) Then
                strTemp = objRegKey.GetValue(strKey)
                objRegKey.Close()
                If strTemp <> "" Then
                    JL4RegReadString = True
                Else
                    JL4RegReadString = False
                End If
            Else
                JL4RegReadString = False
            End If
        End If
        ' This runs on every path without an error, so a failed read overwrites strData with an
        ' empty string.
        strData = strTemp

        Exit Function

COM_CATCH_LABEL:
        JL4RegReadString = False
    End Function

    ''' <summary>
    ''' Opens the key writable and creates it, with any missing parents, when it is absent, then
    ''' stores strData as a string value. The result is set to True before SetValue, so an error
    ''' raised by SetValue or Close turns it back to False through the handler.
    ''' </summary>
    Public Function JL4RegWriteString(ByVal strKey As String, ByVal strData As String, _
                                        ByVal w_HKey As Long, ByVal strRegentry As String) As Boolean
        On Error GoTo COM_CATCH_LABEL

        Dim objRegKey As Microsoft.Win32.RegistryKey
        If w_HKey = HKEY_CURRENT_USER Then
            objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, True)
            If objRegKey Is Nothing Then
                objRegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(strRegentry)
                If objRegKey Is Nothing Then
                    JL4RegWriteString = False
                End If
            End If
            If Not (objRegKey Is Nothing) Then
                JL4RegWriteString = True
                objRegKey.SetValue(strKey, strData)
                objRegKey.Close()
                Exit Function
            End If
        Else
            objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, True)
            If objRegKey Is Nothing Then
                objRegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strRegentry)
                If objRegKey Is Nothing Then
                    JL4RegWriteString = False
                End If
            End If
            If Not (objRegKey Is Nothing) Then
                JL4RegWriteString = True
                objRegKey.SetValue(strKey, strData)
                objRegKey.Close()
            End If
        End If

        Exit Function

COM_CATCH_LABEL:
        JL4RegWriteString = False
    End Function

    ''' <summary>
    ''' Unlike the string reader, this succeeds whenever the key opens, even if the value is
    ''' missing: GetValue gives Nothing, which converts to 0, so lData becomes 0 and the result is
    ''' True. A value that cannot convert to a number jumps to the handler, returns False and leaves
    ''' lData unchanged.
    ''' </summary>
    Public Function JL4RegReadLong(ByVal strKey As String, ByRef lData As Long, _
                                    ByVal w_HKey As Long, ByVal strRegentry As String) As Boolean
        Dim lTemp As Long = 0
        On Error GoTo COM_CATCH_LABEL

        Dim objRegKey As Microsoft.Win32.RegistryKey

        If w_HKey = HKEY_CURRENT_USER Then
            objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, False)
            If Not (objRegKey Is Nothing) Then

                lTemp = objRegKey.GetValue(strKey)
                objRegKey.Close()
                JL4RegReadLong = True
            Else
                JL4RegReadLong = False
            End If

        Else
            objRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, False)
            If Not (objRegKey Is Nothing) Then
                lTemp = objRegKey.GetValue(strKey)
                objRegKey.Close()
                JL4RegReadLong = True
            Else
                JL4RegReadLong = False
            End If
        End If
        lData = lTemp

        Exit Function

COM_CATCH_LABEL:
        JL4RegReadLong = False
    End Function

    ''' <summary>
    ''' Only CREATE_NEW_BOOK decides the result. If it cannot be read, the function returns False
    ''' with regDataOld untouched; otherwise it returns True whatever the later reads do. On Error
    ''' Resume Next lets any failing step be skipped so the next one still runs.
    ''' </summary>
    Public Function RegLoad() As Boolean
        On Error Resume Next

        Dim bolRet As Boolean 'レジストリスレジストリ読込み成功フラグ（True:読み込み済み）
        Dim strRegValue As String = "" ' 読込んだレジストリ値


        'レジストリ読込み
        ' CREATE_NEW_BOOK
        bolRet = JL4RegReadString("CREATE_NEW_BOOK", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        If bolRet = False Then
            'レジストリの読込ができなかった
            RegLoad = False
            Exit Function
        End If
        ' Only the exact text "True", which is what RegSave writes for a True flag, turns a flag
        ' on. Any other text, including an empty value, turns it off.
        If StrComp(strRegValue, "True") = 0 Then
            regDataOld.bCreateBook = True
        Else
            regDataOld.bCreateBook = False
        End If

        'レジストリ読込み CREATE_NEW_SHEET
        bolRet = JL4RegReadString("CREATE_NEW_SHEET", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        If StrComp(strRegValue, "True") = 0 Then
            regDataOld.bCreateSheet = True
        Else
            regDataOld.bCreateSheet = False
        End If

        ' SELECTION_TO_CLIPBOARD
        bolRet = JL4RegReadString("SELECTION_TO_CLIPBOARD", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        If StrComp(strRegValue, "True") = 0 Then
            regDataOld.bSelToClipboard = True
        Else
            regDataOld.bSelToClipboard = False
        End If

        ' DISPLAY_ALERT
        bolRet = JL4RegReadString("DISPLAY_ALERT", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        If StrComp(strRegValue, "True") = 0 Then
            regDataOld.bDisplayAlert = True
        Else
            regDataOld.bDisplayAlert = False
        End If

        ' DISPLAY_COMPLETE_MESSAGE
        bolRet = JL4RegReadString("DISPLAY_COMPLETE_MESSAGE", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        If StrComp(strRegValue, "True") = 0 Then
            regDataOld.bDisplayCompleteMessage = True
        Else
            regDataOld.bDisplayCompleteMessage = False
        End If

        ' CJJC_SELECT
        bolRet = JL4RegReadString("CJJC_SELECT", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        ' Val reads the leading number of the text, so "2" gives 2, and an empty or non-numeric
        ' value gives 0.
        regDataOld.nCJJC_Sel = Val(strRegValue)

        ' BSR_SELECT
        bolRet = JL4RegReadString("BSR_SELECT", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        regDataOld.nBSR_Sel = Val(strRegValue)

        ' Font names are read straight into the fields. A failed read leaves a field empty rather
        ' than holding its RegInit default, because the reader clears its output.
        bolRet = JL4RegReadString("GBFONT", regDataOld.szGBFont, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        bolRet = JL4RegReadString("B5FONT", regDataOld.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        bolRet = JL4RegReadString("SJISFONT", regDataOld.szSJISFont, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        bolRet = JL4RegReadString("ENGLISHFONT", regDataOld.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        bolRet = JL4RegReadString("KSFONT", regDataOld.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)

        RegLoad = True
    End Function

    ''' <summary>
    ''' Writes each field that RegLoad reads as text under REGENTRY_POWERPOINT. Only a failed write
    ''' of CREATE_NEW_BOOK returns False through the result check; later write results are ignored.
    ''' An error raised anywhere reaches the handler and also returns False.
    ''' </summary>
    Public Function RegSave() As Boolean
        On Error GoTo COM_CATCH_LABEL

        'レジストリ書き込み 
        Dim bolRet As Boolean '成功フラグ（True:書き込み成功）
        Dim strRegValue As String '書込むレジストリ値

        'レジストリ書込み CREATE_NEW_BOOK
        strRegValue = regDataNew.bCreateBook
        bolRet = JL4RegWriteString("CREATE_NEW_BOOK", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        If bolRet = False Then
            RegSave = False
            Exit Function
        End If

        'レジストリ書込み CREATE_NEW_SHEET
        strRegValue = regDataNew.bCreateSheet
        bolRet = JL4RegWriteString("CREATE_NEW_SHEET", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)

        'レジストリ書込み SELECTION_TO_CLIPBOARD
        strRegValue = regDataNew.bSelToClipboard
        bolRet = JL4RegWriteString("SELECTION_TO_CLIPBOARD", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)

        'レジストリ書込み DISPLAY_ALERT
        strRegValue = regDataNew.bDisplayAlert
        bolRet = JL4RegWriteString("DISPLAY_ALERT", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)

        'レジストリ書込み DISPLAY_COMPLETE_MESSAGE
        strRegValue = regDataNew.bDisplayCompleteMessage
        bolRet = JL4RegWriteString("DISPLAY_COMPLETE_MESSAGE", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)

        'レジストリ書込み　CJJC_SELECT
        strRegValue = regDataNew.nCJJC_Sel
        bolRet = JL4RegWriteString("CJJC_SELECT", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)

        'レジストリ書込み BSR_SELECT
        strRegValue = regDataNew.nBSR_Sel
        bolRet = JL4RegWriteString("BSR_SELECT", strRegValue, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)

        bolRet = JL4RegWriteString("GBFONT", regDataNew.szGBFont, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        bolRet = JL4RegWriteString("B5FONT", regDataNew.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        bolRet = JL4RegWriteString("SJISFONT", regDataNew.szSJISFont, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        bolRet = JL4RegWriteString("ENGLISHFONT", regDataNew.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)
        bolRet = JL4RegWriteString("KSFONT", regDataNew.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_POWERPOINT)

        RegSave = True
        Exit Function

COM_CATCH_LABEL:
        RegSave = False
    End Function

    Public Function GetTranslateType() As Integer
        On Error Resume Next

        Dim bolRet As Boolean 'レジストリスレジストリ読込み成功フラグ（True:読み込み済み）
        Dim strRegValue As String ' 読込んだレジストリ値

        'レジストリ読込み
        ' UseLanguage
        ' 1 when the key or value is missing or empty.
        strRegValue = "1"
        bolRet = JL4RegReadString("UseLanguage", strRegValue, HKEY_CURRENT_USER, REGENTRY)
        If bolRet = False Then strRegValue = "1"
        ' Val converts the text, and non-numeric text gives 0, not the default 1.
        GetTranslateType = Val(strRegValue)
    End Function

    ''' <summary>
    ''' Reads TITLE from the local-machine hive under REGENTRY_TITLE. Because the reader clears its
    ''' output on failure, a missing or empty value gives an empty string.
    ''' </summary>
    Public Function GetTitle() As String
        On Error Resume Next

        Dim bolRet As Boolean 'レジストリスレジストリ読込み成功フラグ（True:読み込み済み）
        Dim strRegValue As String = "" ' 読込んだレジストリ値

        'レジストリ読込み
        ' TITLE
        bolRet = JL4RegReadString("TITLE", strRegValue, HKEY_LOCAL_MACHINE, REGENTRY_TITLE)
        GetTitle = strRegValue
    End Function

    ''' <summary>
    ''' Returns the first free name in strPath formed as base + language suffix + counter +
    ''' extension, with the counter starting at 1. Example: for "report.pptx" with
    ''' L_Select_LangExt(nCJ_JCSel) = "_x", it tries "report_x1.pptx", then "report_x2.pptx" if the
    ''' first exists. Any error returns an empty string.
    ''' </summary>
    Public Function CreateFileNameEx(ByVal strPath As String, ByVal strName As String) As String
        On Error GoTo COM_CATCH_LABEL
        'MMM ----- dimension -----
        Dim lngCnt As Long
        Dim lngDot As Long
        Dim lngLen As Long
        Dim strFileName As String = ""
        Dim strExtName As String
        Dim bolRet As Boolean

        'ファイルの存在チェック
        'ファイル名にドットを含む場合もあるので、
        '一番右側にあるドットの位置を調べる
        lngLen = Len(strName)
        ' Scans from the end and stops at position 2, so a leading dot as in ".pptx" is not taken
        ' as the extension. Example: "report.v2.pptx" has dots at 7 and 10, and the scan stops at
        ' 10. With no dot the whole name is the base and the extension is empty.
        For lngDot = lngLen To 2 Step -1
            If Mid(strName, lngDot, 1) = "." Then
                Exit For
            End If
        Next lngDot
        ' With no dot, the loop ends with lngDot = 1, because Next steps past 2; setting it to
        ' lngLen + 1 makes the whole name the base and strExtName empty. An empty strName leaves
        ' lngDot at 0, so Left gets length -1, which raises an error and returns an empty string.
        If lngDot = 1 Then lngDot = lngLen + 1
        strExtName = Right(strName, lngLen - lngDot + 1)


        ' Stops at the first candidate that ExistFile reports absent. ExistFile also answers False
        ' on any error, so a missing or unreadable directory gives the name with counter 1.
        For lngCnt = 1 To 32767

            ' Format with no pattern writes the counter without padding, so names run ...9 then
            ' ...10.
            strFileName = Left(strName, lngDot - 1) & L_Select_LangExt(nCJ_JCSel) & Format(lngCnt)

            ' When the name had no dot, strExtName is empty, so appending it adds nothing.
            If lngDot > 1 Then
                strFileName = strFileName & strExtName
            End If
            '戻り値True:同名ファイルが存在 False:同名ファイルがない
            bolRet = ExistFile(strPath, strFileName, strExtName)
            If bolRet = False Then
                Exit For
            End If

        Next lngCnt

        CreateFileNameEx = strFileName
        Exit Function

COM_CATCH_LABEL:
        CreateFileNameEx = ""

    End Function


    ''' <summary>
    ''' Returns True when strPath holds a file whose full path equals strPath joined with
    ''' strName. Any error, such as a missing directory, returns False, which reads as "no such
    ''' file".
    ''' </summary>
    Public Function ExistFile(ByVal strPath As String, ByVal strName As String, ByVal strExtName As String) As Boolean
        On Error GoTo COM_CATCH_LABEL
        Dim strFileName As String
        Dim strTarget As String
        Dim strFilter As String
        Dim lngRC As Long

        ExistFile = False
        ' Only names ending in the extension are listed, so strExtName must be the extension of
        ' strName.
        strFilter = "*" & strExtName
        strTarget = My.Computer.FileSystem.CombinePath(strPath, strName)
        'ファイル取得

        lngRC = -1
        ' GetFiles returns full paths built from strPath, and each one is compared with strTarget
        ' as exact text, so a different spelling of the same path counts as a different file. An
        ' empty strExtName makes the filter "*", which lists every file in the folder.
        For Each strFileName In My.Computer.FileSystem.GetFiles(strPath, FileIO.SearchOption.SearchTopLevelOnly, strFilter)
            If strFileName = strTarget Then
                lngRC = 1
                Exit For
            End If
        Next

        If lngRC = -1 Then
            Return False
        Else
            Return True
        End If

' Reached only when an error is raised, since the normal path returns above.
COM_CATCH_LABEL:
        ExistFile = False

    End Function

End Module
