' Stand-in for Word's text model (Microsoft.Office.Interop.Word): stories of characters, each with
' its own formatting, and the Range, Selection, Font and collection objects the add-in reaches.
' A Range is a start and end in one story that follows every later edit of that story, as Word's do.
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Word

    Public Enum WdUnits
        wdCharacter = 1
        wdStory = 6
    End Enum

    Public Enum WdMovementType
        wdMove = 0
        wdExtend = 1
    End Enum

    Public Enum WdInformation
        wdWithInTable = 12
    End Enum

    Public Enum WdLanguageID
        wdLanguageNone = 0
        wdChineseTaiwan = 1028
        wdEnglishUS = 1033
        wdJapanese = 1041
        wdKorean = 1042
        wdSimplifiedChinese = 2052
    End Enum

    ' The formatting of one character, and what it carries: the table cell it stands in, and for the
    ' special characters the note, comment or inline shape they anchor.
    Friend Class Fmt
        Public Font As String = ""
        Public FarEastFont As String = ""
        Public Lang As Integer
        Public FarEastLang As Integer
        Public Italic As Boolean
        Public Hidden As Boolean
        Public Entry As Boolean
        Public Style As String = "Normal"
        Public Cell As Cell
        Public Obj As Object

        Public Function Clone() As Fmt
            Dim f As Fmt = MemberwiseClone()
            f.Obj = Nothing
            Return f
        End Function
    End Class

    ' One run of text: the body, a note, a text box, a header or footer. Edits are logged so that
    ' every Range of the story can catch up with them.
    Friend Class Story
        Public ReadOnly Doc As Document
        Public ReadOnly Text As New System.Text.StringBuilder
        Public ReadOnly Fmts As New List(Of Fmt)
        Public ReadOnly Edits As New List(Of Integer())

        Public Sub New(doc As Document)
            Me.Doc = doc
        End Sub

        ' Replaces [a, b) with s; the new characters take the formatting of the first one replaced
        ' (or of the one before an insertion point), as typing over a selection does.
        Public Sub Replace(a As Integer, b As Integer, s As String)
            Dim f As Fmt = If(Fmts.Count = 0, New Fmt, Fmts(Math.Max(0, Math.Min(If(a < b, a, a - 1), Fmts.Count - 1))))
            Text.Remove(a, b - a).Insert(a, s)
            Fmts.RemoveRange(a, b - a)
            For k As Integer = 0 To s.Length - 1
                Fmts.Insert(a + k, f.Clone())
            Next
            Edits.Add({a, b, s.Length})
        End Sub

        ' The range from the first to the last character that matches.
        Public Function Span(match As Func(Of Fmt, Boolean)) As Range
            Dim first As Integer = Fmts.FindIndex(Function(f) match(f)), last As Integer = Fmts.FindLastIndex(Function(f) match(f))
            Return New Range(Me, first, last + 1)
        End Function

        ' Paragraph spans: each ends after a paragraph mark or an end-of-cell mark.
        Public Function ParagraphSpans() As List(Of Integer())
            Dim spans As New List(Of Integer())
            Dim p As Integer = 0
            For k As Integer = 0 To Text.Length - 1
                If Text(k) = ChrW(13) OrElse Text(k) = ChrW(7) Then spans.Add({p, k + 1}) : p = k + 1
            Next
            If p < Text.Length Then spans.Add({p, Text.Length})
            Return spans
        End Function
    End Class

    ' A 1-based collection as Word's, indexed by its Default Item.
    Public Class Coll(Of T)
        Implements IEnumerable(Of T)
        Friend ReadOnly List As New List(Of T)

        Friend Sub New(Optional items As IEnumerable(Of T) = Nothing)
            If items IsNot Nothing Then List.AddRange(items)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return List(index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return List.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class TextRetrievalMode
        Public Property IncludeHiddenText As Boolean = True
    End Class

    Public Class Style
        Public ReadOnly Property NameLocal As String

        Friend Sub New(name As String)
            NameLocal = name
        End Sub
    End Class

    Public Class Range
        Friend ReadOnly S As Story
        Private _start, _end, _seen As Integer
        Public ReadOnly Property TextRetrievalMode As New TextRetrievalMode

        Friend Sub New(story As Story, start As Integer, [end] As Integer)
            S = story
            _seen = story.Edits.Count
            SetRange(start, [end])
        End Sub

        ' Catches up with the story's edits: positions after an edited span shift by its change in
        ' length; positions inside it move to its start (a start) or its new end (an end).
        Private Sub Follow()
            While _seen < S.Edits.Count
                Dim e() As Integer = S.Edits(_seen)
                _seen += 1
                _start = Shift(_start, e, e(0))
                _end = Math.Max(_start, Shift(_end, e, e(0) + e(2)))
            End While
        End Sub

        Private Shared Function Shift(x As Integer, e() As Integer, inside As Integer) As Integer
            If x <= e(0) Then Return x
            If x >= e(1) Then Return x + e(2) - (e(1) - e(0))
            Return inside
        End Function

        Public ReadOnly Property Start As Integer
            Get
                Follow()
                Return _start
            End Get
        End Property

        Public ReadOnly Property [End] As Integer
            Get
                Follow()
                Return _end
            End Get
        End Property

        Public Sub SetRange(Start As Integer, [End] As Integer)
            Follow()
            _start = Math.Max(0, Math.Min(Start, S.Text.Length))
            _end = Math.Max(_start, Math.Min([End], S.Text.Length))
        End Sub

        Public Function MoveStart(Optional Unit As WdUnits = WdUnits.wdCharacter, Optional Count As Integer = 1) As Integer
            SetRange(Start + Count, [End])
            Return Count
        End Function

        Public Function MoveEnd(Optional Unit As WdUnits = WdUnits.wdCharacter, Optional Count As Integer = 1) As Integer
            SetRange(Start, Math.Max(Start, [End] + Count))
            Return Count
        End Function

        Friend Function Chars() As IEnumerable(Of Fmt)
            Return S.Fmts.Skip(Start).Take([End] - Start)
        End Function

        Public Property Text As String
            Get
                Dim sb As New System.Text.StringBuilder
                For k As Integer = Start To [End] - 1
                    If TextRetrievalMode.IncludeHiddenText OrElse Not S.Fmts(k).Hidden Then sb.Append(S.Text(k))
                Next
                Return sb.ToString()
            End Get
            Set(value As String)
                Dim a As Integer = Start
                S.Replace(a, [End], If(value, ""))
                _seen = S.Edits.Count
                _start = a
                _end = a + If(value, "").Length
            End Set
        End Property

        Public Sub Delete()
            Text = ""
        End Sub

        Public ReadOnly Property Characters As Coll(Of Range)
            Get
                Return New Coll(Of Range)(Enumerable.Range(Start, [End] - Start).Select(Function(k) New Range(S, k, k + 1)))
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public Property LanguageID As WdLanguageID
            Get
                Return Same(Function(f) f.Lang, 9999999)
            End Get
            Set(value As WdLanguageID)
                For Each f As Fmt In Chars() : f.Lang = value : Next
            End Set
        End Property

        Public Property LanguageIDFarEast As WdLanguageID
            Get
                Return Same(Function(f) f.FarEastLang, 9999999)
            End Get
            Set(value As WdLanguageID)
                For Each f As Fmt In Chars() : f.FarEastLang = value : Next
            End Set
        End Property

        ' The value all characters share, or Word's "undefined" when they differ.
        Friend Function Same(Of V)(getter As Func(Of Fmt, V), undefined As V) As V
            Dim values = Chars().Select(getter).Distinct().ToList()
            Return If(values.Count = 1, values(0), undefined)
        End Function

        Public ReadOnly Property Style As Object
            Get
                Return New Style(If(Start < S.Fmts.Count, S.Fmts(Start).Style, "Normal"))
            End Get
        End Property

        Public Function Information(Type As WdInformation) As Object
            Return Start < S.Fmts.Count AndAlso S.Fmts(Start).Cell IsNot Nothing
        End Function

        Public ReadOnly Property Paragraphs As Coll(Of Paragraph)
            Get
                Dim a As Integer = Start, b As Integer = [End]
                Return New Coll(Of Paragraph)(From p In S.ParagraphSpans()
                                               Where (p(0) < b AndAlso p(1) > a) OrElse (a = b AndAlso p(0) <= a AndAlso a < p(1))
                                               Select New Paragraph(New Range(S, p(0), p(1))))
            End Get
        End Property

        Friend Function Anchored(Of T)() As Coll(Of T)
            Return New Coll(Of T)(Chars().Select(Function(f) f.Obj).OfType(Of T)())
        End Function

        Public ReadOnly Property InlineShapes As Coll(Of InlineShape)
            Get
                Return Anchored(Of InlineShape)()
            End Get
        End Property

        Public ReadOnly Property Footnotes As Coll(Of Footnote)
            Get
                Return New Coll(Of Footnote)(Anchored(Of Footnote)().Where(Function(n) n.GetType() Is GetType(Footnote)))
            End Get
        End Property

        Public ReadOnly Property Endnotes As Coll(Of Endnote)
            Get
                Return Anchored(Of Endnote)()
            End Get
        End Property

        Public ReadOnly Property Comments As Coll(Of Comment)
            Get
                Return Anchored(Of Comment)()
            End Get
        End Property

        Public ReadOnly Property Cells As Coll(Of Cell)
            Get
                Return New Coll(Of Cell)(Chars().Select(Function(f) f.Cell).Where(Function(c) c IsNot Nothing).Distinct())
            End Get
        End Property

        Public Sub [Select]()
            S.Doc.ActiveWindow.Selection.R = New Range(S, Start, [End])
        End Sub

        ' Paragraph marks reach the clipboard as CR LF, as Word copies text.
        Public Sub Copy()
            Clipboard.Clear()
            If Text <> "" Then Clipboard.SetText(Text.Replace(vbCr, vbCrLf))
        End Sub
    End Class

    Public Class Font
        Private ReadOnly R As Range

        Friend Sub New(range As Range)
            R = range
        End Sub

        Private Sub SetAll(setter As Action(Of Fmt))
            For Each f As Fmt In R.Chars() : setter(f) : Next
        End Sub

        Public Property Name As String
            Get
                Return R.Same(Function(f) f.Font, "")
            End Get
            Set(value As String)
                SetAll(Sub(f) f.Font = value)
            End Set
        End Property

        Public Property NameFarEast As String
            Get
                Return R.Same(Function(f) f.FarEastFont, "")
            End Get
            Set(value As String)
                SetAll(Sub(f) f.FarEastFont = value)
            End Set
        End Property

        ' True is -1, False 0 and mixed 9999999 (wdUndefined), as Word's.
        Public Property Italic As Integer
            Get
                Return R.Same(Function(f) CInt(f.Italic), 9999999)
            End Get
            Set(value As Integer)
                SetAll(Sub(f) f.Italic = value <> 0)
            End Set
        End Property

        Public Property Hidden As Integer
            Get
                Return R.Same(Function(f) CInt(f.Hidden), 9999999)
            End Get
            Set(value As Integer)
                SetAll(Sub(f) f.Hidden = value <> 0)
            End Set
        End Property
    End Class

    Public Class Paragraph
        Private ReadOnly R As Range

        Friend Sub New(range As Range)
            R = range
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(R.S, R.Start, R.End)
            End Get
        End Property
    End Class

    Public Class Selection
        Friend R As Range

        Friend Sub New(story As Story)
            R = New Range(story, 0, 0)
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(R.S, R.Start, R.End)
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                Return R.Text
            End Get
        End Property

        Public Sub SetRange(Start As Integer, [End] As Integer)
            R.SetRange(Start, [End])
        End Sub

        Public ReadOnly Property Footnotes As Coll(Of Footnote)
            Get
                Return R.Footnotes
            End Get
        End Property

        Public ReadOnly Property Endnotes As Coll(Of Endnote)
            Get
                Return R.Endnotes
            End Get
        End Property

        Public ReadOnly Property Comments As Coll(Of Comment)
            Get
                Return R.Comments
            End Get
        End Property

        ' Typed text replaces the selection when Options.ReplaceSelection is on, else goes in
        ' before it; the selection ends up after the typed text.
        Public Sub TypeText(Text As String)
            If Not R.S.Doc.App.Options.ReplaceSelection Then R.SetRange(R.Start, R.Start)
            R.Text = Text
            R.SetRange(R.End, R.End)
        End Sub

        Public Sub Cut()
            R.Copy()
            R.Delete()
        End Sub

        Public Sub Paste()
            R.Text = Clipboard.GetText().Replace(vbCrLf, vbCr)
            R.SetRange(R.End, R.End)
        End Sub

        Public Function HomeKey(Optional Unit As WdUnits = WdUnits.wdCharacter, Optional Extend As WdMovementType = WdMovementType.wdMove) As Integer
            R = New Range(R.S, 0, If(Extend = WdMovementType.wdExtend, R.End, 0))
            Return 0
        End Function
    End Class

End Namespace
