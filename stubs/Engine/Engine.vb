' Stand-in for the translation engine behind the add-ins' "ExciteTrans" library: libExciteTrans.so
' (ExciteTrans.c) forwards every call by name to Dispatch below, which does the work in memory.
' Register(directory) binds this engine to the copy of libExciteTrans.so in that directory, the
' one the add-in loaded from there will use. Rules and settings: stubs/README.md, "stubs/Engine".
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class Engine
    ''' <summary>Characters one user may translate; JSWordCallTransRemains gives the share used.</summary>
    Public Const Allowance As Integer = 10000

    Private Delegate Function EngineCall(name As IntPtr, hWnd As Integer, a As IntPtr, b As IntPtr, c As IntPtr, n1 As Integer, n2 As Integer) As Integer
    Private Delegate Sub RegisterCall(call1 As EngineCall)

    <DllImport("libdl.so.2")>
    Private Shared Function dlopen(path As String, flags As Integer) As IntPtr
    End Function

    <DllImport("libdl.so.2")>
    Private Shared Function dlsym(handle As IntPtr, name As String) As IntPtr
    End Function

    Private Shared registered As EngineCall
    Private Shared ReadOnly flags As New Dictionary(Of String, Integer)
    Private Shared translated As Integer

    ''' <summary>
    ''' Loads directory/libExciteTrans.so (the same file an add-in in that directory loads, so the
    ''' same library state) and hands it this engine. Call it before the add-in starts.
    ''' </summary>
    Public Shared Sub Register(directory As String)
        Dim path As String = IO.Path.Combine(IO.Path.GetFullPath(directory), "libExciteTrans.so")
        Dim handle As IntPtr = dlopen(path, 2)
        If handle = IntPtr.Zero Then Throw New DllNotFoundException(path)
        Dim hand As RegisterCall = Marshal.GetDelegateForFunctionPointer(dlsym(handle, "ExciteRegister"), GetType(RegisterCall))
        registered = AddressOf Dispatch
        hand(registered)
    End Sub

    ''' <summary>The installed languages as the add-ins read them: 1 Japanese, 2 English, 4 Simplified
    ''' Chinese, 8 Traditional Chinese, 16 Korean; setting EXCITE_LANGUAGES, all (31) by default.</summary>
    Public Shared Function InstalledLanguages() As Integer
        Dim setting As String = Environment.GetEnvironmentVariable("EXCITE_LANGUAGES")
        Return If(String.IsNullOrEmpty(setting), 31, CInt(setting))
    End Function

    ''' <summary>A pair code is two digits, source then target (0 Japanese, 1 English, 2 Simplified,
    ''' 3 Traditional, 4 Korean), one of them Japanese, both installed.</summary>
    Public Shared Function IsKnownPair(code As String) As Boolean
        If code Is Nothing OrElse Not Regex.IsMatch(code, "^(0[1-4]|[1-4]0)$") Then Return False
        Dim languages As Integer = InstalledLanguages()
        Return (languages And (1 << Val(code(0)))) <> 0 AndAlso (languages And (1 << Val(code(1)))) <> 0
    End Function

    ''' <summary>The translation rule: every line holding more than blanks becomes "[code] line";
    ''' line breaks and blank lines stay as they are.</summary>
    Public Shared Function Translate(text As String, code As String) As String
        Return Regex.Replace(text, "^(?=[^\r\n]*\S)", "[" & code & "] ", RegexOptions.Multiline)
    End Function

    Private Shared Function Dispatch(name As IntPtr, hWnd As Integer, a As IntPtr, b As IntPtr, c As IntPtr, n1 As Integer, n2 As Integer) As Integer
        Try
            Return Run(Marshal.PtrToStringAnsi(name), Marshal.PtrToStringAnsi(a), Marshal.PtrToStringAnsi(b), Marshal.PtrToStringAnsi(c), n1)
        Catch ex As Exception
            Console.Error.WriteLine("engine: " & ex.Message)
            Return -1
        End Try
    End Function

    Private Shared Function Run(name As String, a As String, b As String, c As String, n1 As Integer) As Integer
        Select Case name
            Case "JSWordStart"
                Return 0
            Case "JSWordEnd"
                flags.Clear()
                Return 0
            Case "JSWordAppInitial"
                Return If(IsKnownPair(a), 0, 1)
            Case "JSWordClose"
                Return 0
            Case "JSWordKjdllState"
                ' "Set" keeps the flag's value; "Get" gives it back and clears it.
                Dim value As Integer = 0
                flags.TryGetValue(c, value)
                If b = "Set" Then flags(c) = n1 : Return 0
                flags.Remove(c)
                Return value
            Case "JSWordClipTrans", "JSWordClipTransClip"
                ' Translates the clipboard text in place; gives its new length, 0 when there is none.
                If Not Clipboard.ContainsText() Then Return 0
                Dim text As String = Clipboard.GetText()
                Dim result As String = Translate(text, a)
                translated += text.Length
                Clipboard.SetText(result)
                Return result.Length
            Case "JSWordClipErase"
                Clipboard.Clear()
                Return 0
            Case "JSWordExciteLang"
                Return InstalledLanguages()
            Case "JSWordCallTransRemains"
                Return UsageRate()
            Case "JSWordGoExciteTransSite"
                Return Show("The translation site would open here, for " & AppName(n1) & ".")
            Case "JSWordCallExciteTransHelp"
                Return Show("The translation help would open here, for " & AppName(n1) & ".")
            Case "JSWordCallVersionDlg"
                Return Show("Translation engine stand-in 1.0" & vbCrLf & "Languages installed: " & InstalledLanguages())
            Case "JSWordCallStateDlg"
                Return Show("Characters translated: " & translated & " of " & Allowance & vbCrLf & "Usage: " & UsageRate() & "%")
        End Select
        Return -1
    End Function

    Private Shared Function UsageRate() As Integer
        Return CInt(Math.Min(100, Math.Ceiling(translated * 100.0 / Allowance)))
    End Function

    Private Shared Function AppName(nComm As Integer) As String
        Select Case nComm
            Case 1 : Return "Word"
            Case 2 : Return "Excel"
            Case 4 : Return "PowerPoint"
        End Select
        Return "application " & nComm
    End Function

    Private Shared Function Show(text As String) As Integer
        MsgBox(text, MsgBoxStyle.OkOnly, "Translation engine")
        Return 0
    End Function
End Class
