' Holds the shared state and helpers for an Excel add-in that translates worksheet text through an
' external translation DLL, using the clipboard to pass text to and from it. Settings live in a
' RegData structure: RegInit fills regDataOld with defaults, RegLoad overwrites it from the
' current user's registry, and RegSave writes regDataNew back, all through the JL4Reg* wrappers
' around Microsoft.Win32.Registry. The Trans* functions walk the shapes or page-setup texts of one
' worksheet and cut each text into lines at line feeds. Each line goes onto the clipboard,
' JSWordClipTransClip is called, and the result is read back to rebuild the text. Before they run,
' oExcel, w_hWnd, regDataNew.nCJJC_Sel and the L_Select and L_Select_Font tables must be filled.
Option Strict Off
Option Explicit On

Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Win32

Module COMJSV8_Lib

    ''' <summary>
    ''' Entry points of the external translation DLL; the only one called here is
    ''' JSWordClipTransClip, with the mode string from L_Select as pszFn and a negative return
    ''' treated as failure.
    ''' </summary>
    Public Declare Function JSWordClipTrans Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal pszFn As String, ByVal bmRet As Integer, ByVal nComm As Integer) As Integer

    Public Declare Function JSGetTransResult Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal bmRet As Integer) As Object

	''' <summary>
	''' The Trans* functions use this as a clipboard round trip: they set the clipboard text, call
	''' it with bmRet 1 and nComm 2, then read the translated text back from the clipboard.
	''' </summary>
	Public Declare Function JSWordClipTransClip Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal pszFn As String, ByVal bmRet As Integer, ByVal nComm As Integer) As Integer

	Public Declare Function JSWordStart Lib "ExciteTrans" () As Integer

	Public Declare Function JSWordEnd Lib "ExciteTrans" () As Integer

	Public Declare Function JSWordAppInitial Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal pszFn As String, ByVal nArg As Integer, ByVal nComm As Integer) As Integer

	Public Declare Function JSWordClose Lib "ExciteTrans" (ByVal pszFn As String) As Integer

	Public Declare Function JSWordGetImageToClip Lib "ExciteTrans" (ByVal pszDir As String, ByVal pszFn As String) As Integer

	Public Declare Function JSWordClipErase Lib "ExciteTrans" () As Integer

	Public Declare Function JSWordKjdllState Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal pszFn As String, ByVal pszMode As String, ByVal pszKind As String, ByVal nArg As Integer) As Integer

	Public Declare Function JSWordGoExciteTransSite Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal nComm As Integer) As Integer

	Public Declare Function JSWordCallExciteTransHelp Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal nComm As Integer) As Integer

	Public Declare Function JSWordExciteLang Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal nComm As Integer) As Integer

	Public Declare Function JSWordCallVersionDlg Lib "ExciteTrans" (ByVal hWnd As Integer) As Integer

	Public Declare Function JSWordCallStateDlg Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal nComm As Integer) As Integer

	Public Declare Function JSWordCallTransRemains Lib "ExciteTrans" () As Integer

	Public Declare Function JSWordCallTrnsBegin Lib "ExciteTrans" (ByVal hWnd As Integer, ByVal nComm As Integer) As Integer

    ''' <summary>
    ''' Win32 helpers for screen size, taskbar position and cursor position; the SM_* and
    ''' ABM_GETTASKBARPOS constants and the RECT, POINTAPI and APPBARDATA structures below are their
    ''' arguments.
    ''' </summary>
    Public Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Long) As Long

    Public Declare Function SHAppBarMessage Lib "shell32.dll" (ByVal dwMessage As Long, ByVal pData As APPBARDATA) As Long

    Public Declare Function GetCursorPos Lib "user32" (ByVal lpPoint As POINTAPI) As Long

	''' <summary>
	''' Indexes for GetSystemMetrics: 0 gives the primary screen width in pixels, 1 its height.
	''' </summary>
	Public Const SM_CXSCREEN As Short = 0
	Public Const SM_CYSCREEN As Short = 1
	''' <summary>
	''' Module-wide result buffers for cursor and rectangle queries, shared by all callers of this
	''' module.
	''' </summary>
	Public wPoint As POINTAPI
	Public wRect As RECT
	Public Structure RECT
		Dim Left As Long
		Dim Top As Long
		Dim Right As Long
		Dim Bottom As Long
	End Structure
	Public Structure POINTAPI
		Dim x As Long
		Dim y As Long
	End Structure
    Public Structure APPBARDATA
        Dim cbSize As Long
        Dim hWnd As Long
        Dim uCallbackMessage As Long
        Dim uEdge As Long
        Dim rc As RECT
        Dim LParam As Long
    End Structure

	''' <summary>
	''' SHAppBarMessage message that fills APPBARDATA.rc with the taskbar rectangle.
	''' </summary>
	Public Const ABM_GETTASKBARPOS As Byte = &H5
	Public Const MAX_PATH As Short = 260
	''' <summary>
	''' User-facing Japanese message strings for completion, refusal and error cases.
	''' </summary>
	Public Const MSG_SHEETTRANSCOMPLETE As String = "シート翻訳が終了しました。"
	Public Const MSG_BOOKTRANSCOMPLETE As String = "ブック翻訳が終了しました。"
	Public Const MSG_CANTTRANSMULTISEL As String = "複数の選択範囲に対して一度に範囲指定翻訳を行うことはできません。"        'クリップボードを使用する場合
	Public Const MSG_NOSHEET As String = "翻訳するシートがありません。"
	Public Const MSG_CHART As String = "このシートは翻訳出来ません"
	Public Const MSG_NOSHEET2 As String = "シートがありません。"
	Public Const MSG_NOBOOK As String = "翻訳するブックがありません。"
	Public Const MSG_CANTTRANSBUTCELLS As String = "セル以外のものは翻訳できません。選択しなおしてください。"
	Public Const MSG_CANTTRANSPROTECTEDSHEETS As String = "シートが保護されているため翻訳できません。"
	Public Const MSG_TRANSABORT As String = "翻訳が中断されました。"
	Public Const MSG_CANTSTARTTRANS As String = "翻訳が開始できません！"
	Public Const MSG_CANTSTARTSERVER As String = "翻訳エンジンが起動できません！"
	Public Const MSG_LICENCEKEYNOSET_A As String = "ライセンスキーが設定されていません。"
	Public Const MSG_LICENCEKEYNOSET_B As String = "ライセンスキー設定後にExcelを再起動してください。"
	Public Const MSG_OB_TITLE As String = "アドイン翻訳"
	Public Const CODE_ABORT As Short = -1
	Public Const CODE_SUCCESS As Short = 0
	Public Const CODE_FAILURE As Short = 1
	''' <summary>
	''' Root-key selectors for the JL4Reg* helpers, which compare only against HKEY_CURRENT_USER and
	''' treat any other value as HKEY_LOCAL_MACHINE; as Integer these handle values are negative.
	''' </summary>
	Public Const HKEY_CURRENT_USER As Integer = &H80000001
	Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
	''' <summary>
	''' REGENTRY_EXCEL holds the per-user settings that RegLoad reads and RegSave writes;
	''' REGENTRY_TITLE is its parent key, used for UseLanguage and TITLE.
	''' </summary>
	Private Const REGENTRY_EXCEL As String = "Software\Quatevel\ExciteOffice\EXCEL"
	Private Const REGENTRY_TITLE As String = "Software\Quatevel\ExciteOffice"
	Private Const REGENTRY As String = "Software\Quatevel\ExciteOffice"
	''' <summary>
	''' Snapshot of the add-in settings; in the registry, booleans are stored as the strings True or
	''' False and numbers as decimal text. nLeftPos, nTopPos, nPosition, nRowIndex, nVisible,
	''' bScreenCut and bFENotes are neither read by RegLoad nor written by RegSave.
	''' </summary>
	Public Structure RegData
		Dim bCreateBook As Boolean
		Dim bCreateSheet As Boolean
		Dim bSelToClipboard As Boolean
		Dim bDisplayAlert As Boolean
		Dim bDisplayCompleteMessage As Boolean
		''' <summary>
		''' Row index into L_Select and L_Select_Font choosing the language pair; those arrays have
		''' upper bound 10, so a value outside 0 to 10 sends the Trans* functions into their error
		''' handlers.
		''' </summary>
		Dim nCJJC_Sel As Integer
		Dim nBSR_Sel As Integer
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
	''' regDataOld receives defaults and loaded values; regDataNew is what RegSave persists and
	''' where the Trans* functions read nCJJC_Sel, so it must be filled before translating.
	''' </summary>
	Public regDataOld As RegData
	Public regDataNew As RegData     '----------------------------------------------------------------
    Public UseLanguage As Integer
    '翻訳を開始する時点での，選択しているフォント切り替え番号
    Public nCJ_JCSel As Integer
    '選択している翻訳元－翻訳先言語の最大番号
    Public L_Select_Num As Long
    '振り分けられた翻訳元－翻訳先言語（日本語-英語，日本語-中国語（簡体）・・）
    Public L_Select(10) As String
    '選択している翻訳元と翻訳先言語の文字列（日本語と英語，日本語と中国語（簡体）・・）
    Public L_Select_Str(10) As String
    ''' <summary>
    ''' Font names per language pair; the Trans* functions apply column 1 of row nCJJC_Sel to the
    ''' translated text.
    ''' </summary>
    Public L_Select_Font(10, 2) As String
	'サブルーチンで直接モードを自動的に判断して用いる時のモード選択
	Public gstrTransMode As String
	'「キャンセル」　フラグ（キャンセルを被った場合にTrue）
	Public gbCanceled As Boolean
	''' <summary>
	''' Must be set before the shape functions run; its Version text is parsed with Val, and
	''' versions below 9 make them return without translating.
	''' </summary>
	Public oExcel As Excel.Application
	Public ExcelAppName As String
	''' <summary>
	''' Window handle passed as hWnd to every DLL translation call.
	''' </summary>
	Public w_hWnd As IntPtr

    ''' <summary>
    ''' Sets default settings in regDataOld. Call it before RegLoad: if CREATE_NEW_BOOK is missing
    ''' or empty, RegLoad returns without touching regDataOld, so these defaults remain.
    ''' </summary>
    Public Sub RegInit()
        On Error Resume Next
        '************************************************
        'ここに書かれている設定項目は, Excelをインストールする際に,
        'デフォルトで書いてくれるであろう値
        '************************************************
        regDataOld.bCreateBook = True
        regDataOld.bCreateSheet = True
        regDataOld.bSelToClipboard = False
        regDataOld.bDisplayAlert = True
        regDataOld.bDisplayCompleteMessage = True
        regDataOld.nCJJC_Sel = 1
        regDataOld.nBSR_Sel = 1
        regDataOld.szSJISFont = "ＭＳ 明朝"
        regDataOld.szGBFont = "SimSun"
        regDataOld.szBIG5Font = "MingLiU"
        regDataOld.szEnglishFont = "Times New Roman"
        regDataOld.szKoreanFont = "Gulim"
    End Sub

    '************************************************
    Function JL4RegReadString(ByVal strKey As String, ByRef strData As String, ByVal w_HKey As Integer, ByVal strRegentry As String) As Boolean
        ' Opens strRegentry read-only under HKCU when w_HKey is HKEY_CURRENT_USER, and under HKLM
        ' for any other value. Returns True only for a non-empty value; a missing key or value
        ' still sets strData to an empty string, while an exception jumps to L0 and leaves strData
        ' untouched.
        Dim rslt As String = ""
        Dim retCode As Boolean

        On Error GoTo L0

        Dim subkey As RegistryKey
        If w_HKey = HKEY_CURRENT_USER Then
            subkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, False)

            If Not subkey Is Nothing Then
                ' CStr of a missing value (Nothing) gives an empty string, which the check below
                ' reports as failure.
                rslt = CStr(subkey.GetValue(strKey))
                subkey.Close()
                If rslt <> "" Then
                    retCode = True
                Else
                    retCode = False
                End If
            Else
                retCode = False
            End If
        Else
            subkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, False)
            If Not subkey Is Nothing Then
                rslt = CStr(subkey.GetValue(strKey))
                subkey.Close()
                If rslt <> "" Then
                    retCode = True
                Else
                    retCode = False
                End If
            Else
                retCode = False
            End If
        End If
        strData = rslt
        Return retCode
L0:
        Return False
    End Function

    '************************************************
    Function JL4RegWriteString(ByVal strKey As String, ByVal strData As String, ByVal w_HKey As Long, ByVal strRegentry As String) As Boolean
        ' Opens the key for writing, creating it when absent, and stores strData as a string
        ' value; any exception, for example when HKLM is not writable for the user, lands on L0
        ' and returns False.
        On Error GoTo L0

        Dim retCode As Boolean
        Dim subkey As RegistryKey
        If w_HKey = HKEY_CURRENT_USER Then
            subkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, True)
            If subkey Is Nothing Then
                subkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(strRegentry)
                If subkey Is Nothing Then
                    retCode = False
                End If
            End If

            If Not subkey Is Nothing Then
                retCode = True
                subkey.SetValue(strKey, strData)
                subkey.Close()
                ' The HKCU branch returns here; the HKLM branch falls through to the shared Return
                ' below.
                Return retCode
            End If
        Else
            subkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, True)
            If subkey Is Nothing Then
                subkey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strRegentry)
                If subkey Is Nothing Then
                    retCode = False
                End If
            End If

            If Not subkey Is Nothing Then
                retCode = True
                subkey.SetValue(strKey, strData)
                subkey.Close()
            End If
        End If
        Return retCode
L0:
        Return False
    End Function

    '************************************************
    Function JL4RegReadLong(ByVal strKey As String, ByRef lData As Long, ByVal w_HKey As Long, ByVal strRegentry As String) As Boolean
        ' Returns True whenever the key opens, even if the value is missing, in which case
        ' CLng(Nothing) yields 0; a value that cannot convert to Long raises, returns False and
        ' leaves lData unchanged.
        Dim rslt As Long
        Dim retCode As Boolean

        On Error GoTo L0

        Dim subkey As RegistryKey
        If w_HKey = HKEY_CURRENT_USER Then
            subkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, False)
            If Not subkey Is Nothing Then
                rslt = CLng(subkey.GetValue(strKey))
                subkey.Close()
                retCode = True
            Else
                retCode = False
            End If
        Else
            subkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, False)
            If Not subkey Is Nothing Then
                rslt = CLng(subkey.GetValue(strKey))
                subkey.Close()
                retCode = True
            Else
                retCode = False
            End If
        End If
        lData = rslt
        Return retCode
L0:
        Return False
    End Function

    '************************************************
    '新版レジストリ読み込み
    '************************************************
    Function RegLoad() As Boolean
        ' Only the first read gates the result: a missing or empty CREATE_NEW_BOOK returns False
        ' before any field changes. After that every listed field is overwritten, so a missing
        ' boolean becomes False, a missing number 0 and a missing font name an empty string.
        On Error Resume Next

        Dim rslt As String
        Dim retCode As Boolean

        rslt = ""
        retCode = JL4RegReadString("CREATE_NEW_BOOK", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If retCode = False Then
            Return False
        End If
        ' StrComp here is a binary comparison, so only the exact text True counts; this is what
        ' RegSave's implicit Boolean-to-String conversion writes.
        If StrComp(rslt, "True") = 0 Then
            regDataOld.bCreateBook = True
        Else
            regDataOld.bCreateBook = False
        End If

        retCode = JL4RegReadString("CREATE_NEW_SHEET", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If StrComp(rslt, "True") = 0 Then
            regDataOld.bCreateSheet = True
        Else
            regDataOld.bCreateSheet = False
        End If

        retCode = JL4RegReadString("SELECTION_TO_CLIPBOARD", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If StrComp(rslt, "True") = 0 Then
            regDataOld.bSelToClipboard = True
        Else
            regDataOld.bSelToClipboard = False
        End If

        retCode = JL4RegReadString("DISPLAY_ALERT", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If StrComp(rslt, "True") = 0 Then
            regDataOld.bDisplayAlert = True
        Else
            regDataOld.bDisplayAlert = False
        End If

        retCode = JL4RegReadString("DISPLAY_COMPLETE_MESSAGE", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If StrComp(rslt, "True") = 0 Then
            regDataOld.bDisplayCompleteMessage = True
        Else
            regDataOld.bDisplayCompleteMessage = False
        End If

        retCode = JL4RegReadString("CJJC_SELECT", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        ' Val reads leading digits, so 3 stays 3, and empty or non-numeric text becomes 0.
        regDataOld.nCJJC_Sel = CInt(Val(rslt))

        retCode = JL4RegReadString("BSR_SELECT", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        regDataOld.nBSR_Sel = CInt(Val(rslt))

        ' Font names are read straight into the regDataOld fields by reference, replacing the
        ' RegInit defaults even when the value is missing.
        retCode = JL4RegReadString("GBFONT", regDataOld.szGBFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        retCode = JL4RegReadString("B5FONT", regDataOld.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        retCode = JL4RegReadString("SJISFONT", regDataOld.szSJISFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        retCode = JL4RegReadString("ENGLISHFONT", regDataOld.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        retCode = JL4RegReadString("KSFONT", regDataOld.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        Return True
    End Function
    '************************************************
    '新版レジストリ書き込み
    '引数：なし。
    '出力：成否のフラグ。
    'レジストリー周りは世界最凶に複雑なので気をつけて頼む
    '************************************************
    Function RegSave() As Boolean
        ' Writes regDataNew, not regDataOld, to the per-user key. With Option Strict Off,
        ' assigning to rslt turns Booleans into True or False and integers into decimal text,
        ' which matches what RegLoad parses. Only the first write is checked; later failures are
        ' ignored and the function still returns True.
        On Error GoTo L0

        Dim rslt As String
        Dim retCode As Boolean


        rslt = regDataNew.bCreateBook
        retCode = JL4RegWriteString("CREATE_NEW_BOOK", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If retCode = False Then
            Return False
        End If

        rslt = regDataNew.bCreateSheet
        retCode = JL4RegWriteString("CREATE_NEW_SHEET", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)

        rslt = regDataNew.bSelToClipboard
        retCode = JL4RegWriteString("SELECTION_TO_CLIPBOARD", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)

        rslt = regDataNew.bDisplayAlert
        retCode = JL4RegWriteString("DISPLAY_ALERT", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)

        rslt = regDataNew.bDisplayCompleteMessage
        retCode = JL4RegWriteString("DISPLAY_COMPLETE_MESSAGE", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)

        rslt = regDataNew.nCJJC_Sel
        retCode = JL4RegWriteString("CJJC_SELECT", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)

        rslt = regDataNew.nBSR_Sel
        retCode = JL4RegWriteString("BSR_SELECT", rslt, HKEY_CURRENT_USER, REGENTRY_EXCEL)

        retCode = JL4RegWriteString("GBFONT", regDataNew.szGBFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        retCode = JL4RegWriteString("B5FONT", regDataNew.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        retCode = JL4RegWriteString("SJISFONT", regDataNew.szSJISFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        retCode = JL4RegWriteString("ENGLISHFONT", regDataNew.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        retCode = JL4RegWriteString("KSFONT", regDataNew.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)

        Return True
L0:
        Return False
    End Function

    '言語を返す-----------------------------------------------------------------

    Function GetTranslateType() As Integer
        ' Returns the UseLanguage number from the parent key, falling back to 1 when it is missing
        ' or empty; non-numeric text gives 0 through Val.
        On Error Resume Next
        Dim rslt As String
        Dim retCode As Boolean

        rslt = "1"
        retCode = JL4RegReadString("UseLanguage", rslt, HKEY_CURRENT_USER, REGENTRY_TITLE)
        If retCode = False Then rslt = "1"
        GetTranslateType = CInt(Val(rslt))
    End Function

    'タイトルを得る

    Function GetTitle() As String
        ' Reads TITLE from the machine-wide key and returns an empty string when it is absent.
        On Error Resume Next
        Dim rslt As String
        Dim retCode As Boolean

        rslt = ""
        retCode = JL4RegReadString("TITLE", rslt, HKEY_LOCAL_MACHINE, REGENTRY_TITLE)
        GetTitle = rslt
    End Function

    'テキストボックスをタンスラ ------------------------------------------------------------------------------------------------

    Function TransTextBox(ByVal TBObj As Excel.Worksheet) As Boolean
        ' Translates each text box that has text, line by line through the clipboard, setting the
        ' font from L_Select_Font before replacing the text. Returns False below Excel 9, on a
        ' negative DLL result or on any error; boxes already processed stay translated.
        Dim b As Boolean, faz As Long, L As Long, e As Long, m As Long, s As Long
        Dim ret As Long, Re As String, f As Long
        Dim te As String
        Dim objShape As Excel.Shape
        Dim TrnsMd As String

        On Error GoTo L1
        ' Version is text such as 12.0; Val and Fix turn it into 12 for the comparison.
        If Fix(Val(oExcel.Application.Version)) < 9 Then
            Return False
        End If

        TrnsMd = L_Select(regDataNew.nCJJC_Sel)
        TrnsMd = Left(TrnsMd, 1)

        On Error GoTo L0
        faz = TBObj.Shapes.Count
        For Each objShape In TBObj.Shapes
            If objShape.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Then
                Re = ""
                e = 1
                ' L is the character count; e walks it as the 1-based start of the current line.
                L = objShape.TextFrame.Characters.Count
                If L > 0 Then
                Do While e <= L
                    b = False
                    ' Scans for the next line feed; if none is found, the For loop leaves m at L +
                    ' 1.
                    For m = e To L
                        If objShape.TextFrame.Characters(m, 1).Text = vbLf Then
                            b = True
                            Exit For
                        End If
                    Next m
                    ' m equal to e means a line feed right at e, so an empty line adds just a line
                    ' feed. Example: for ab, LF, cd with L = 5, the first pass finds m = 3 and
                    ' takes s = 2 characters; the second pass finds no line feed, so m = 6, s = 2
                    ' + 1 = 3, and the read reaches cd at the end.
                    If m > e Then
                        s = m - e
                        If b = False Then
                            s = s + 1
                        End If
                        te = objShape.TextFrame.Characters(e, s).Text
                        'ﾃｷｽﾄｸﾘｽｯﾌﾟﾎﾞｰﾄﾞに転送
                        My.Computer.Clipboard.Clear()
                        My.Computer.Clipboard.SetText(te)
                        '翻訳実施
                        ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 2)
                        ' A negative return from the DLL aborts the whole sheet with False.
                        If ret < 0 Then
                            Return False
                        End If
                        'ﾃｷｽﾄｸﾘｽｯﾌﾟﾎﾞｰﾄﾞから取り出し
                        te = My.Computer.Clipboard.GetText()
                        My.Computer.Clipboard.Clear() 'クリップボードクリア
                        If Len(te) > 0 Then
                            ' Trims the result: f lands on the first NUL character, or one past
                            ' the end, then steps back one and drops a trailing LF and the CR
                            ' before it. Example: Hello, CR, LF has length 7, so f goes 8, 7, 6, 5
                            ' and Left keeps Hello.
                            For f = 1 To Len(te)
                                If Asc(Mid(te, f, 1)) = 0 Then
                                    Exit For
                                End If
                            Next f
                            If f > 0 Then
                                f = f - 1
                            End If
                            If Asc(Mid(te, f, 1)) = 10 Then
                                f = f - 1
                            End If
                            If Asc(Mid(te, f, 1)) = 13 Then
                                f = f - 1
                            End If
                        End If
                        'テキストボックスの内容かえる
                        Re = Re & Left(te, f)
                        ' A line feed is re-added only when more text follows: in the example, 1 +
                        ' 2 = 3 < 5 adds one after ab, while 4 + 3 = 7 adds none after cd.
                        If s + e < L Then
                            Re = Re & vbLf
                        End If
                    Else
                        Re = Re & vbLf
                    End If
                    ' Moves past the line feed, or past the end, which ends the loop.
                    e = m + 1
                Loop
                ' The font is applied to the existing characters before the text is swapped in.
                objShape.TextFrame.Characters.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                objShape.TextFrame.Characters.Text = Re
                End If
            End If
        Next
        Return True
L0:
L1:
        TransTextBox = False
    End Function

    '================================================================================================================================
    Function TransAutoShape(ByVal ASObj As Excel.Worksheet) As Boolean
        ' Runs TransAutoShape_Sub on each text box, AutoShape and callout, stopping at the first
        ' failure; Excel 9 or later is required. Returns True when no such shape fails, including
        ' when the sheet has none.
        On Error GoTo L1
        Dim ret As Boolean
        Dim bNoneTargetShape(10) As Long, bTrans(10) As Long, nBorderColor1(10) As Long, nBorderColor2(10) As Long
        Dim objShape As Excel.Shape
        Dim TrnsMd As String

        If Fix(Val(oExcel.Application.Version)) < 9 Then
            Return False
        End If

        TrnsMd = L_Select(regDataNew.nCJJC_Sel)
        TrnsMd = Left(TrnsMd, 1)

        On Error GoTo L1

        ret = True
        For Each objShape In ASObj.Shapes
            If objShape.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Or objShape.Type = Microsoft.Office.Core.MsoShapeType.msoAutoShape _
             Or objShape.Type = Microsoft.Office.Core.MsoShapeType.msoCallout Then
                If objShape.Type <> Microsoft.Office.Core.MsoShapeType.msoGroup Then
                    ret = TransAutoShape_Sub(objShape)
                    If ret = False Then
                        GoTo L1
                    End If
                End If
            End If
        Next
        Return ret

L1:
        Return False
    End Function

    ''' <summary>
    ''' Does the same line-by-line clipboard translation as TransTextBox for one shape, but writes
    ''' the new text before setting the font, so the font covers the translated characters. Returns
    ''' False on a negative DLL result or any error, and the text is written only at the end, so a
    ''' failure leaves the shape's text unchanged.
    ''' </summary>
    Function TransAutoShape_Sub(ByVal shapeObj As Excel.Shape) As Boolean
        Dim b As Boolean, L As Long, e As Long, m As Long, s As Long
        Dim ret As Long, Re As String, f As Long
        Dim te As String

        On Error GoTo L1

        Re = ""
        e = 1
        L = shapeObj.TextFrame.Characters.Count
        If L > 0 Then
            ' Lines are cut exactly as in TransTextBox: e is the line start, m the next line feed
            ' or L + 1.
            Do While e <= L
                b = False
                For m = e To L
                    If shapeObj.TextFrame.Characters(m, 1).Text = vbLf Then
                        b = True
                        Exit For
                    End If
                Next m
                If m > e Then
                    s = m - e
                    If b = False Then
                        s = s + 1
                    End If
                    te = shapeObj.TextFrame.Characters(e, s).Text
                    'ﾃｷｽﾄｸﾘｽｯﾌﾟﾎﾞｰﾄﾞに転送
                    My.Computer.Clipboard.Clear()
                    My.Computer.Clipboard.SetText(te)
                    '翻訳実施
                    ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 2)
                    If ret < 0 Then
                        Return False
                    End If
                    'ﾃｷｽﾄｸﾘｽｯﾌﾟﾎﾞｰﾄﾞから取り出し
                    te = My.Computer.Clipboard.GetText()
                    My.Computer.Clipboard.Clear() 'クリップボードクリア
                    If Len(te) > 0 Then
                        ' Same NUL, LF and CR trimming as in TransTextBox, leaving f as the length
                        ' to keep.
                        For f = 1 To Len(te)
                            If Asc(Mid(te, f, 1)) = 0 Then
                                Exit For
                            End If
                        Next f
                        If f > 0 Then
                            f = f - 1
                        End If
                        If Asc(Mid(te, f, 1)) = 10 Then
                            f = f - 1
                        End If
                        If Asc(Mid(te, f, 1)) = 13 Then
                            f = f - 1
                        End If
                    End If
                    'テキストボックスの内容かえる
                    Re = Re & Left(te, f)
                    ' A line feed is added only when more text follows, as in TransTextBox.
                    If s + e < L Then
                        Re = Re & vbLf
                    End If
                Else
                    Re = Re & vbLf
                End If
                e = m + 1
            Loop
            shapeObj.TextFrame.Characters.Text = Re
            shapeObj.TextFrame.Characters.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
        End If
        Return True
L1:
        Return False
    End Function

    ''' <summary>
    ''' Translates the text-effect shapes of a late-bound object that has a Shapes collection,
    ''' working on the TextEffect.Text string with Mid instead of Characters. Errors before the
    ''' shape walk go to L2 and return True; errors or a negative DLL result inside it go to L1,
    ''' which returns False only when ret is negative.
    ''' </summary>
    Function TransTextEffect(ByVal TEObj As Object) As Boolean
        Dim b As Boolean, faz As Long, L As Long, e As Long, m As Long, s As Long
        Dim ret As Long, Re As String, f As Long
        Dim te As String
        Dim objShape As Excel.Shape
        Dim TrnsMd As String

        On Error GoTo L2
        If Fix(Val(oExcel.Application.Version)) < 9 Then
            Return False
        End If

        TrnsMd = L_Select(regDataNew.nCJJC_Sel)
        TrnsMd = Left(TrnsMd, 1)

        On Error GoTo L1
        ' ret doubles as the DLL status; starting at 0 means that reaching L1 after the loop, or
        ' through an error without a failed call, returns True.
        ret = False
        faz = TEObj.Shapes.Count
        For Each objShape In TEObj.Shapes
            If objShape.Type = Microsoft.Office.Core.MsoShapeType.msoTextEffect Then
                Re = ""
                e = 1
                L = Len(objShape.TextEffect.Text)
                If L > 0 Then
                Do While e <= L
                    b = False
                    For m = e To L
                        ' Positions here count characters of the Text string, so m and L match
                        ' Mid's 1-based indexing.
                        If Mid(objShape.TextEffect.Text, m, 1) = vbLf Then
                            b = True
                            Exit For
                        End If
                    Next m
                    If m > e Then
                        s = m - e
                        If b = False Then
                            s = s + 1
                        End If
                        te = Mid(objShape.TextEffect.Text, e, s)
                        'ﾃｷｽﾄｸﾘｽｯﾌﾟﾎﾞｰﾄﾞに転送
                        My.Computer.Clipboard.Clear()
                        My.Computer.Clipboard.SetText(te)
                        '翻訳実施
                        ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 2)
                        If ret < 0 Then
                            GoTo L1
                        End If
                        'ﾃｷｽﾄｸﾘｽｯﾌﾟﾎﾞｰﾄﾞから取り出し
                        te = My.Computer.Clipboard.GetText()
                        My.Computer.Clipboard.Clear() 'クリップボードクリア
                        If Len(te) > 0 Then
                            For f = 1 To Len(te)
                                If Asc(Mid(te, f, 1)) = 0 Then
                                    Exit For
                                End If
                            Next f
                            If f > 0 Then
                                f = f - 1
                            End If
                            If Asc(Mid(te, f, 1)) = 10 Then
                                f = f - 1
                            End If
                            If Asc(Mid(te, f, 1)) = 13 Then
                                f = f - 1
                            End If
                        End If
                        'テキストボックスの内容かえる
                        Re = Re & Left(te, f)
                        If s + e < L Then
                            Re = Re & vbLf
                        End If
                    Else
                        Re = Re & vbLf
                    End If
                    e = m + 1
                Loop
                ' Font is set before the text, as in TransTextBox.
                objShape.TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                objShape.TextEffect.Text = Re
                End If
            End If
        Next
' Reached both after the loop finishes and from the error handler.
L1:
        If ret < 0 Then
            Return False
        Else
            Return True
        End If
L2:
        Return True
    End Function

    ''' <summary>
    ''' Translates the six page-setup header and footer texts. Each section is split at line feeds,
    ''' stripped of Excel's &amp;"font" codes, translated through the clipboard and written back
    ''' before the next one, so a failure part way leaves earlier sections translated. A negative
    ''' DLL result returns False through L2; an error also jumps there and returns True unless ret
    ''' is already negative, and an error before PageSetup is read goes to L3 and returns True.
    ''' </summary>
    Function TransHeaderFooter(ByVal ASObj As Excel.Worksheet) As Boolean
        Dim ret As Long
        Dim oKk As Integer, kk As Integer, faz As Long
        Dim b As Boolean, a As Long, L As Long, i As Integer, j As Integer, f As Integer
        Dim te As String, j1 As Long, Re As String, A1 As Long, tq As String
        ' tor is indexed from 1: row 1 holds headers and row 2 footers, columns 1 to 3 hold left,
        ' center and right.
        Dim tor(2, 3) As String
        Dim TrnsMd As String

        On Error GoTo L3
        TrnsMd = L_Select(regDataNew.nCJJC_Sel)
        TrnsMd = Left(TrnsMd, 1)

        On Error GoTo L2
        'ﾍｯﾀﾞｰを格納する
        tor(1, 1) = ASObj.PageSetup.LeftHeader
        tor(1, 2) = ASObj.PageSetup.CenterHeader
        tor(1, 3) = ASObj.PageSetup.RightHeader
        tor(2, 1) = ASObj.PageSetup.LeftFooter
        tor(2, 2) = ASObj.PageSetup.CenterFooter
        tor(2, 3) = ASObj.PageSetup.RightFooter

        For i = 1 To 2
            For j = 1 To 3
                ' Empty sections are skipped, so they are never written back.
                If tor(i, j) <> "" Then
                    Re = ""
                    j1 = 1
                    L = Len(tor(i, j))
                    If L > 0 Then
                    ' j1 plays the role of e and a that of m from TransTextBox.
                    Do While j1 <= L
                        b = False
                        For a = j1 To L
                            If Mid(tor(i, j), a, 1) = vbLf Then
                                b = True
                                Exit For
                            End If
                        Next a
                        If a > j1 Then
                            A1 = a - j1
                            If b = False Then
                                A1 = A1 + 1
                            End If
                            te = Mid(tor(i, j), j1, A1)
                            ' f is the line length before font codes are removed and bounds the
                            ' search below.
                            f = Len(te)
                            'フォント指定（&"～"）を取り除く
                            oKk = 1
                            ' Keeps the text before the first &" code and the text after each
                            ' closing quote up to the next &". Example: &"Arial"Title gives oKk =
                            ' 1 and the closing quote at kk = 8; no further code follows, so
                            ' Mid(te, 9, 6) leaves Title.
                            oKk = InStr(oKk, te, "&""")
                            If oKk > 0 Then
                                tq = ""
                                If oKk > 1 Then
                                    tq = Mid(te, 1, oKk - 1)
                                End If
                                Do While oKk > 0
                                    kk = InStr(oKk + 2, te, """")
                                    ' When the closing quote is the last character (kk + 1 > f),
                                    ' nothing after it is kept and the loop stops.
                                    If kk + 1 <= f Then
                                        oKk = InStr(kk + 1, te, "&""")
                                        If oKk > 0 Then
                                            tq = tq & Mid(te, kk + 1, oKk - kk - 1)
                                        Else
                                            tq = tq & Mid(te, kk + 1, f - kk + 1)
                                            oKk = 0
                                        End If
                                    Else
                                        oKk = 0
                                    End If
                                Loop
                                te = tq
                            End If
                            'ﾃｷｽﾄｸﾘｽｯﾌﾟﾎﾞｰﾄﾞに転送
                            My.Computer.Clipboard.Clear()
                            My.Computer.Clipboard.SetText(te)
                            '翻訳実施
                            ret = JSWordClipTransClip(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 1, 2)
                            If ret < 0 Then
                                GoTo L2
                            End If
                            'ﾃｷｽﾄｸﾘｽｯﾌﾟﾎﾞｰﾄﾞから取り出し
                            te = My.Computer.Clipboard.GetText()
                            My.Computer.Clipboard.Clear() 'クリップボードクリア
                            If Len(te) > 0 Then
                                ' Same NUL, LF and CR trimming as in TransTextBox, with faz as the
                                ' length to keep.
                                For faz = 1 To Len(te)
                                    If Asc(Mid(te, faz, 1)) = 0 Then
                                        Exit For
                                    End If
                                Next faz
                                If faz > 0 Then
                                    faz = faz - 1
                                End If
                                If Asc(Mid(te, faz, 1)) = 10 Then
                                    faz = faz - 1
                                End If
                                If Asc(Mid(te, faz, 1)) = 13 Then
                                    faz = faz - 1
                                End If
                            End If
                            'テキストボックスの内容かえる
                            Re = Re & Left(te, faz)
                            ' A line feed is added only when more text follows, as in
                            ' TransTextBox.
                            If A1 + j1 < L Then
                                Re = Re & vbLf
                            End If
                        Else
                            Re = Re & vbLf
                        End If
                        j1 = a + 1
                    Loop
                    ' Writes the rebuilt text back to the section it came from.
                    Select Case i '1,2 - 上,下
                        Case 1 '上
                            Select Case j
                                Case 1 '左
                                    ASObj.PageSetup.LeftHeader = Re
                                Case 2 '中央
                                    ASObj.PageSetup.CenterHeader = Re
                                Case 3 '右
                                    ASObj.PageSetup.RightHeader = Re
                            End Select
                        Case 2 '下
                                Select Case j
                                    Case 1 '左
                                        ASObj.PageSetup.LeftFooter = Re
                                    Case 2 '中央
                                        ASObj.PageSetup.CenterFooter = Re
                                    Case 3 '右
                                        ASObj.PageSetup.RightFooter = Re
                                End Select
                    End Select
                End If
            End If
            Next
        Next
L2:
        If ret < 0 Then
            Return False
        End If
        Return True
L3:
        Return True
    End Function

End Module
