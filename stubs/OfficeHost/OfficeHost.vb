' Stand-in for the Office host: does Office's part for one add-in and no more.
'   OfficeHost <add-in assembly> <document> [control ...]
' Registers the engine stand-in with the add-in's own libExciteTrans.so, creates the stand-in
' Application (the type of ThisAddIn's Application) and opens the document in it, starts the
' add-in, loads its ribbon, prints the controls, clicks each named control (printing them again),
' closes the ribbon, shuts the add-in down and prints every open document.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Tools.Ribbon

Module OfficeHost
    Private Const Any As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    <STAThread>
    Function Main(args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: OfficeHost <add-in assembly> <document> [control ...]")
            Return 2
        End If
        Dim addInFile As String = Path.GetFullPath(args(0))
        ExciteEngine.Engine.Register(Path.GetDirectoryName(addInFile))
        Dim types() As Type = Assembly.LoadFrom(addInFile).GetTypes()

        Dim addIn As AddIn = Create(types, GetType(AddIn))
        Dim member As MemberInfo = addIn.GetType().GetMember("Application", Any)(0)
        Dim app As Object
        If TypeOf member Is FieldInfo Then
            app = Activator.CreateInstance(DirectCast(member, FieldInfo).FieldType)
            app.OpenFile(Path.GetFullPath(args(1)))
            DirectCast(member, FieldInfo).SetValue(addIn, app)
        Else
            app = Activator.CreateInstance(DirectCast(member, PropertyInfo).PropertyType)
            app.OpenFile(Path.GetFullPath(args(1)))
            DirectCast(member, PropertyInfo).SetValue(addIn, app)
        End If
        addIn.OnStartup()

        Dim ribbon As OfficeRibbon = Create(types, GetType(OfficeRibbon))
        ribbon.OnLoad()
        PrintControls(ribbon)
        For Each name As String In args.Skip(2)
            Dim button As RibbonButton = Controls(ribbon).OfType(Of RibbonButton)().FirstOrDefault(Function(b) b.Name = name)
            If button Is Nothing Then
                Console.WriteLine("(no button named " & name & ")")
                Continue For
            End If
            Console.WriteLine("click " & name)
            button.PerformClick()
            PrintControls(ribbon)
        Next
        ribbon.OnClose()
        addIn.OnShutdown()
        Console.WriteLine(app.ToText())
        Return 0
    End Function

    Private Function Create(types() As Type, base As Type) As Object
        Return Activator.CreateInstance(types.First(Function(t) base.IsAssignableFrom(t) AndAlso Not t.IsAbstract), True)
    End Function

    Private Function Controls(ribbon As OfficeRibbon) As IEnumerable(Of RibbonControl)
        Dim all As New List(Of RibbonControl)
        Dim walk As Action(Of RibbonControl) =
            Sub(c)
                all.Add(c)
                If TypeOf c Is RibbonGroup Then
                    For Each item As RibbonControl In DirectCast(c, RibbonGroup).Items : walk(item) : Next
                End If
            End Sub
        For Each tab As RibbonTab In ribbon.Tabs
            all.Add(tab)
            For Each group As RibbonGroup In tab.Groups : walk(group) : Next
        Next
        Return all
    End Function

    Private Sub PrintControls(ribbon As OfficeRibbon)
        For Each c As RibbonControl In Controls(ribbon)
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
