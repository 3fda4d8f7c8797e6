' Stand-in for the Office host: does Office's part for one add-in and no more.
'   OfficeHost <add-in assembly> <document> [control ...]
' Registers the engine stand-in with the add-in's own libExciteTrans.so, creates the stand-in
' Application (the type of ThisAddIn's Application) and opens the document in it, starts the
' add-in, loads its ribbon, prints the controls, clicks each named control (printing them again),
' closes the ribbon, shuts the add-in down and prints every open document and the clipboard's
' text. Tests drive an add-in
' through the same steps with Session.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Tools.Ribbon

Module OfficeHost
    <STAThread>
    Function Main(args() As String) As Integer
        ' Word reads its own command line (GetCommandLineArgs: program, document, options): start.sh
        ' names the Word add-in in OFFICEHOST_ADDIN so that the process's words are Word's.
        If Environment.GetEnvironmentVariable("OFFICEHOST_ADDIN") <> "" Then args = {Environment.GetEnvironmentVariable("OFFICEHOST_ADDIN")}.Concat(args).ToArray()
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: OfficeHost <add-in assembly> <document> [control ...]")
            Return 2
        End If
        Dim session As New Session(args(0), args(1))
        session.Ribbon.OnLoad()
        PrintControls(session)
        For Each name As String In args.Skip(2)
            If session.Button(name) Is Nothing Then
                Console.WriteLine("(no button named " & name & ")")
                Continue For
            End If
            Console.WriteLine("click " & name)
            session.Click(name)
            ' A dialog left open without waiting for it (modeless) stays up until the user closes it.
            Do While Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Any(Function(f) f.Visible)
                Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            PrintControls(session)
        Next
        session.Close()
        Console.WriteLine(session.App.ToText())
        If Windows.Forms.Clipboard.ContainsText() Then Console.WriteLine("clipboard: " & Windows.Forms.Clipboard.GetText())
        Return 0
    End Function

    Private Sub PrintControls(session As Session)
        For Each c As RibbonControl In session.Controls()
            Dim line As String = c.Name & ": " & c.Label
            If TypeOf c Is RibbonButton Then
                Dim b As RibbonButton = c
                If b.ScreenTip <> "" Then line &= " | tip: " & b.ScreenTip
                If b.SuperTip <> "" Then line &= " | " & b.SuperTip
            End If
            Console.WriteLine(line)
        Next
    End Sub
End Module

''' <summary>One add-in in the host: the stand-in Application with the document open, the started
''' ThisAddIn and its ribbon (created, not yet loaded).</summary>
Public Class Session
    Public ReadOnly App As Object
    Public ReadOnly AddIn As AddIn
    Public ReadOnly Ribbon As OfficeRibbon

    Public Sub New(addInFile As String, document As String)
        addInFile = Path.GetFullPath(addInFile)
        Dim folder As String = Path.GetDirectoryName(addInFile)
        ExciteEngine.Engine.Register(folder)
        ' As Office does for an add-in, its own folder serves the assemblies it names, whatever
        ' version the name asks for.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e)
                Dim file As String = Path.Combine(folder, New AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(file), Assembly.LoadFrom(file), Nothing)
            End Function
        Dim types() As Type = Assembly.LoadFrom(addInFile).GetTypes()
        AddIn = Create(types, GetType(AddIn))
        Dim field As FieldInfo = AddIn.GetType().GetField("Application", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        App = Activator.CreateInstance(field.FieldType)
        App.OpenFile(Path.GetFullPath(document))
        field.SetValue(AddIn, App)
        AddIn.OnStartup()
        Ribbon = Create(types, GetType(OfficeRibbon))
    End Sub

    Private Shared Function Create(types() As Type, base As Type) As Object
        Return Activator.CreateInstance(types.First(Function(t) base.IsAssignableFrom(t) AndAlso Not t.IsAbstract), True)
    End Function

    ''' <summary>The ribbon's tabs, groups and controls, in the order Office shows them.</summary>
    Public Function Controls() As List(Of RibbonControl)
        Dim all As New List(Of RibbonControl)
        Dim walk As Action(Of RibbonControl) =
            Sub(c)
                all.Add(c)
                If TypeOf c Is RibbonGroup Then
                    For Each item As RibbonControl In DirectCast(c, RibbonGroup).Items : walk(item) : Next
                End If
            End Sub
        For Each tab As RibbonTab In Ribbon.Tabs
            all.Add(tab)
            For Each group As RibbonGroup In tab.Groups : walk(group) : Next
        Next
        Return all
    End Function

    Public Function Button(name As String) As RibbonButton
        Return Controls().OfType(Of RibbonButton)().FirstOrDefault(Function(b) b.Name = name)
    End Function

    Public Sub Click(name As String)
        Button(name).PerformClick()
    End Sub

    ''' <summary>Closes the ribbon and shuts the add-in down, as Office does on exit.</summary>
    Public Sub Close()
        Ribbon.OnClose()
        AddIn.OnShutdown()
    End Sub
End Class
