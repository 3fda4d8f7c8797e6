' What the PowerPoint add-in's tests share: a presentation file of their own in the stand-in's
' text format, the add-in started on it as the Office host does (OfficeHost.Session) with a clean
' registry and the settings a test needs, and clicks whose dialogs DialogAnswerer answers.
Imports Microsoft.Win32
Imports OfficeHost

Public MustInherit Class AddInTest
    Implements IDisposable

    Protected Const Settings As String = "HKEY_CURRENT_USER\Software\Quatevel\ExciteOffice\PowerPoint"
    Protected ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    Protected ReadOnly Deck As String = IO.Path.Combine(Folder, "deck.txt")

    Public Sub New()
        TestRegistry.Reset()
        IO.File.WriteAllText(Deck, Presentation(2, "view slide=2"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("EXCITE_LANGUAGES", Nothing)
        IO.Directory.Delete(Folder, True)
    End Sub

    ''' <summary>The head lines, then n slides, each with two text frames (paragraphs of their own
    ''' format, a line break), two WordArt, an OLE object, two groups and two tables.</summary>
    Protected Shared Function Presentation(n As Integer, ParamArray head() As String) As String
        Dim text As String = String.Join(vbLf, head) & vbLf
        For i As Integer = 1 To n
            text &= ("slide~textbox width=300~run size=18;color=255;italic | Text #a\r~run size=14;underline | Text #b~" &
                     "placeholder width=300~run size=20 | Line #a\vLine #b\rLine #c~wordart font=Impact | Art #a~wordart font=Impact | Art #b~" &
                     "ole | Object #~group~textbox width=300~run size=12 | Grouped #a~wordart font=Arial | Grouped art #~end~" &
                     "group~textbox width=300~run size=12 | Grouped #b~end~" &
                     "table width=200~row~cell~run size=12 | Cell #a~cell~run size=12 | Cell #b~end~" &
                     "table width=200~row~cell~run size=12 | Cell #c~end~").Replace("#", CStr(i)).Replace("~", vbLf)
        Next
        Return text
    End Function

    ''' <summary>The lines of a presentation's text that hold text a translation reaches.</summary>
    Protected Shared Function Translatable(text As String) As List(Of String)
        Return text.Split(CChar(vbLf)).Where(Function(l) l.Contains(" | ") AndAlso Not l.TrimStart().StartsWith("ole")).ToList()
    End Function

    ''' <summary>Starts the add-in on the deck with these settings ("NAME=value") saved over the
    ''' defaults an earlier run wrote, and loads its ribbon.</summary>
    Protected Function Start(ParamArray saved() As String) As Session
        If saved.Length > 0 Then
            Start().Close()
            For Each setting As String In saved
                Registry.SetValue(Settings, setting.Split("="c)(0), setting.Split("="c)(1))
            Next
        End If
        Dim s As New Session(GetType(ThisAddIn).Assembly.Location, Deck)
        s.Ribbon.OnLoad()
        Return s
    End Function
End Class
