' Stand-in for Word's Application, Documents, Document, Window and the document's parts the add-in
' reaches (Microsoft.Office.Interop.Word): tables, text boxes, inline pictures and WordArt,
' footnotes, endnotes, comments, headers and footers, tables of contents and indexes. Documents
' live in memory and load from and save to the text format in DocumentText.vb (stubs/README.md).
' OpenFile and ToText are the host's two calls.
Imports System.IO
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Word

    Public Enum WdViewType
        wdNormalView = 1
        wdOutlineView = 2
        wdPrintView = 3
    End Enum

    Public Enum WdInlineShapeType
        wdInlineShapePicture = 3
    End Enum

    Public Enum WdHeaderFooterIndex
        wdHeaderFooterPrimary = 1
        wdHeaderFooterFirstPage = 2
        wdHeaderFooterEvenPages = 3
    End Enum

    Public Class Application
        Friend Active As Document
        Friend SideBySide As Document()
        Private ReadOnly _documents As New Documents(Me)

        ''' <summary>
        ''' Version is a fixed value in this stub, whereas Word reports the version of the running
        ''' application.
        ''' </summary>
        Public ReadOnly Property Version As String = "12.0"
        Public ReadOnly Property Options As New Options
        Public Property CustomizationContext As Object

        Public ReadOnly Property Documents As Documents
            Get
                Return _documents
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As Document
            Get
                If Active Is Nothing Then Throw New InvalidOperationException("This command is not available because no document is open.")
                Return Active
            End Get
        End Property

        ''' <summary>
        ''' Each document has exactly one window here, so this is always the active document's only
        ''' window; in Word a document can have several windows.
        ''' </summary>
        Public ReadOnly Property ActiveWindow As Window
            Get
                Return ActiveDocument.ActiveWindow
            End Get
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return ActiveWindow.Selection
            End Get
        End Property

        Public ReadOnly Property Windows As Windows
            Get
                Return New Windows(Me, _documents.Select(Function(d) d.ActiveWindow))
            End Get
        End Property

        Public Function OpenFile(path As String) As Object
            Return Documents.Open(path)
        End Function

        ' Every open document: a line naming it, then its text.
        Public Function ToText() As String
            Dim sb As New System.Text.StringBuilder
            If SideBySide IsNot Nothing Then sb.AppendLine("side by side: " & SideBySide(0).Name & " | " & SideBySide(1).Name)
            For Each d As Document In _documents
                sb.AppendLine("== " & d.FullName).Append(DocumentText.Write(d))
            Next
            Return sb.ToString()
        End Function
    End Class

    Public Class Options
        Public Property ReplaceSelection As Boolean = True
    End Class

    Public Class Documents
        Inherits Coll(Of Document)
        Private ReadOnly App As Application

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        ' Opens the file (or returns it when already open) and makes it the active document.
        Public Function Open(FileName As Object) As Document
            Dim full As String = Path.GetFullPath(CStr(FileName).Replace("\"c, "/"c))
            Dim d As Document = List.FirstOrDefault(Function(x) x.FullName = full)
            If d Is Nothing Then
                d = New Document(App, full)
                DocumentText.Read(d, File.ReadAllText(full))
                List.Add(d)
            End If
            d.Activate()
            Return d
        End Function
    End Class

    Public Class Window
        Public ReadOnly Property View As New View
        Public ReadOnly Property Selection As Selection

        Friend Sub New(doc As Document)
            Selection = New Selection(doc.Main)
        End Sub
    End Class

    Public Class View
        Public Property Type As WdViewType = WdViewType.wdPrintView
        Public Property ShowAll As Boolean
        Public Property ShowFieldCodes As Boolean
    End Class

    Public Class Windows
        Inherits Coll(Of Window)
        Private ReadOnly App As Application

        Friend Sub New(app As Application, items As IEnumerable(Of Window))
            MyBase.New(items)
            Me.App = app
        End Sub

        ' Shows the active document's window and the given document's side by side.
        Public Function CompareSideBySideWith(Document As Object) As Boolean
            ' Only the pair is recorded, for ToText to report, and True comes back every time;
            ' Word arranges the two windows on screen.
            App.SideBySide = {App.ActiveDocument, DirectCast(Document, Document)}
            Return True
        End Function
    End Class

    Public Class Document
        Friend ReadOnly App As Application
        Friend ReadOnly Main As Story
        Friend ReadOnly Boxes As New List(Of Shape)
        Friend ReadOnly HeaderStory, FooterStory As Story
        Private _fullName As String

        Public ReadOnly Property ActiveWindow As Window
        Public Property ShowRevisions As Boolean = True

        Friend Sub New(app As Application, fullName As String)
            Me.App = app
            _fullName = fullName
            Main = New Story(Me)
            HeaderStory = New Story(Me)
            FooterStory = New Story(Me)
            ActiveWindow = New Window(Me)
        End Sub

        Public ReadOnly Property FullName As String
            Get
                Return _fullName
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(_fullName)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return IO.Path.GetDirectoryName(_fullName)
            End Get
        End Property

        Public Sub Activate()
            App.Active = Me
        End Sub

        Public Sub Save()
            File.WriteAllText(_fullName, DocumentText.Write(Me))
        End Sub

        Public Sub SaveAs(Optional FileName As Object = Nothing)
            If FileName IsNot Nothing Then _fullName = IO.Path.GetFullPath(CStr(FileName).Replace("\"c, "/"c))
            Save()
        End Sub

        ' The stand-in keeps no undo list, so there is nothing to clear.
        Public Sub UndoClear()
        End Sub

        Public ReadOnly Property Content As Range
            Get
                Return New Range(Main, 0, Main.Text.Length)
            End Get
        End Property

        Public ReadOnly Property Paragraphs As Coll(Of Paragraph)
            Get
                Return Content.Paragraphs
            End Get
        End Property

        Public ReadOnly Property Tables As Coll(Of Table)
            Get
                Return New Coll(Of Table)(Main.Fmts.Where(Function(f) f.Cell IsNot Nothing).Select(Function(f) f.Cell.Table).Distinct())
            End Get
        End Property

        Public ReadOnly Property InlineShapes As Coll(Of InlineShape)
            Get
                Return Content.InlineShapes
            End Get
        End Property

        Public ReadOnly Property Shapes As Coll(Of Shape)
            Get
                Return New Coll(Of Shape)(Boxes)
            End Get
        End Property

        Public ReadOnly Property TablesOfContents As Coll(Of TableOfContents)
            Get
                Return New Coll(Of TableOfContents)(Content.Anchored(Of TableOfContents)().Where(Function(t) Not TypeOf t Is Index))
            End Get
        End Property

        Public ReadOnly Property Indexes As Coll(Of Index)
            Get
                Return Content.Anchored(Of Index)()
            End Get
        End Property

        Public ReadOnly Property Sections As Coll(Of Section)
            Get
                ' Every document has exactly one section here, built anew on each call, while a
                ' Word document can hold several sections.
                Return New Coll(Of Section)({New Section(Me)})
            End Get
        End Property
    End Class

    Public Class Table
        Friend ReadOnly Main As Story

        Friend Sub New(main As Story)
            Me.Main = main
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return Main.Span(Function(f) f.Cell IsNot Nothing AndAlso f.Cell.Table Is Me)
            End Get
        End Property
    End Class

    Public Class Cell
        Friend ReadOnly Table As Table
        Public ReadOnly Property RowIndex As Integer

        Friend Sub New(table As Table, row As Integer)
            Me.Table = table
            RowIndex = row
        End Sub

        ' From the cell's first character through its end-of-cell mark.
        Public ReadOnly Property Range As Range
            Get
                Return Table.Main.Span(Function(f) f.Cell Is Me)
            End Get
        End Property
    End Class

    ' A note's reference is its mark in the body; its Range is its own text.
    Public Class Footnote
        Friend ReadOnly Own As Story
        Friend ReadOnly Main As Story

        Friend Sub New(main As Story)
            Me.Main = main
            Own = New Story(main.Doc)
        End Sub

        Public ReadOnly Property Reference As Range
            Get
                Return Main.Span(Function(f) f.Obj Is Me)
            End Get
        End Property

        Public ReadOnly Property Range As Range
            Get
                Return New Range(Own, 0, Own.Text.Length)
            End Get
        End Property
    End Class

    Public Class Endnote
        Inherits Footnote

        Friend Sub New(main As Story)
            MyBase.New(main)
        End Sub
    End Class

    Public Class Comment
        Inherits Footnote

        Friend Sub New(main As Story)
            MyBase.New(main)
        End Sub
    End Class

    Public Class TextEffectFormat
        Public Property Text As String
        Public Property FontName As String = ""
    End Class

    ' An inline picture, or inline WordArt when it has a text effect.
    Public Class InlineShape
        Friend ReadOnly Main As Story
        Friend ReadOnly Effect As TextEffectFormat
        Public Property Height As Single = 72
        Public Property Width As Single = 72

        Friend Sub New(main As Story, effect As TextEffectFormat)
            Me.Main = main
            Me.Effect = effect
        End Sub

        Public ReadOnly Property Type As WdInlineShapeType
            Get
                ' Every inline shape reports wdInlineShapePicture in this stub, WordArt included,
                ' whereas Word reports each inline shape's own kind.
                Return WdInlineShapeType.wdInlineShapePicture
            End Get
        End Property

        Public ReadOnly Property TextEffect As TextEffectFormat
            Get
                If Effect Is Nothing Then Throw New InvalidOperationException("This member can only be accessed for a WordArt object.")
                Return Effect
            End Get
        End Property

        Public ReadOnly Property Range As Range
            Get
                Return Main.Span(Function(f) f.Obj Is Me)
            End Get
        End Property

        Public Sub [Select]()
            Range.Select()
        End Sub
    End Class

    ' A floating shape; text boxes hold their own text.
    Public Class Shape
        ''' <summary>
        ''' Type is fixed at msoTextBox for every floating shape in this stub, while Word reports
        ''' each shape's own type.
        ''' </summary>
        Public ReadOnly Property Type As MsoShapeType = MsoShapeType.msoTextBox
        Public ReadOnly Property TextFrame As TextFrame

        Friend Sub New(doc As Document)
            TextFrame = New TextFrame(New Story(doc))
        End Sub
    End Class

    Public Class TextFrame
        Friend ReadOnly Own As Story

        Friend Sub New(own As Story)
            Me.Own = own
        End Sub

        Public ReadOnly Property TextRange As Range
            Get
                Return New Range(Own, 0, Own.Text.Length)
            End Get
        End Property
    End Class

    Public Class Section
        Private ReadOnly Doc As Document

        Friend Sub New(doc As Document)
            Me.Doc = doc
        End Sub

        Public ReadOnly Property Headers(Index As WdHeaderFooterIndex) As HeaderFooter
            Get
                Return New HeaderFooter(If(Index = WdHeaderFooterIndex.wdHeaderFooterPrimary, Doc.HeaderStory, Nothing))
            End Get
        End Property

        Public ReadOnly Property Footers(Index As WdHeaderFooterIndex) As HeaderFooter
            Get
                Return New HeaderFooter(If(Index = WdHeaderFooterIndex.wdHeaderFooterPrimary, Doc.FooterStory, Nothing))
            End Get
        End Property
    End Class

    ' The stand-in's sections have a primary header and footer only.
    Public Class HeaderFooter
        Private ReadOnly Own As Story

        Friend Sub New(own As Story)
            Me.Own = own
        End Sub

        Public ReadOnly Property Exists As Boolean
            Get
                ' Exists is true here only for a primary header or footer that holds text; in Word
                ' the primary header and footer always exist.
                Return Own IsNot Nothing AndAlso Own.Text.Length > 0
            End Get
        End Property

        Public ReadOnly Property Range As Range
            Get
                Return New Range(Own, 0, Own.Text.Length)
            End Get
        End Property
    End Class

    ' Lists the body's headings (paragraph styles starting "Heading" or "見出し"); Update rebuilds it.
    Public Class TableOfContents
        Friend ReadOnly Main As Story
        Friend ReadOnly Entries As New List(Of String)

        Friend Sub New(main As Story)
            Me.Main = main
        End Sub

        ''' <summary>
        ''' Update only refills the Entries list here and leaves the body text as it is, whereas
        ''' Word's Update rewrites the table in the document.
        ''' </summary>
        Public Overridable Sub Update()
            Entries.Clear()
            For Each p In Main.ParagraphSpans()
                Dim style As String = Main.Fmts(p(0)).Style
                If style.StartsWith("Heading") OrElse style.StartsWith("見出し") Then Entries.Add(New Range(Main, p(0), p(1) - 1).Text)
            Next
        End Sub
    End Class

    ' Lists the body's index entries (text marked as an entry), sorted; Update rebuilds it.
    Public Class Index
        Inherits TableOfContents

        Friend Sub New(main As Story)
            MyBase.New(main)
        End Sub

        Public Overrides Sub Update()
            Entries.Clear()
            Dim term As String = ""
            For k As Integer = 0 To Main.Text.Length
                If k < Main.Text.Length AndAlso Main.Fmts(k).Entry Then
                    term &= Main.Text(k)
                ElseIf term <> "" Then
                    If Not Entries.Contains(term) Then Entries.Add(term)
                    term = ""
                End If
            Next
            Entries.Sort(StringComparer.Ordinal)
        End Sub
    End Class

End Namespace
