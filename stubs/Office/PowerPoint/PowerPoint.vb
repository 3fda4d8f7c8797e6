' Stand-in for PowerPoint's object model (Microsoft.Office.Interop.PowerPoint): presentations of
' slides of shapes (text frames, WordArt, groups, tables, OLE objects and pictures), the window's
' selection, and the members the PowerPoint add-in (002) calls. Presentations live in memory and
' load from and save to the text format of PresentationText.vb; text lays out in lines by the
' width model of TextFrame.Layout. Both are described in stubs/README.md.
Imports System.Windows.Forms
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpSelectionType
        ppSelectionNone = 0
        ppSelectionSlides = 1
        ppSelectionShapes = 2
        ppSelectionText = 3
    End Enum

    Public Enum PpSaveAsFileType
        ppSaveAsDefault = 11
    End Enum

    Public Class Application
        ''' <summary>
        ''' The version is fixed at "12.0" in this stub, whatever is installed, unlike PowerPoint,
        ''' which reports the version actually running.
        ''' </summary>
        Public ReadOnly Property Version As String = "12.0"
        Public ReadOnly Property Presentations As New Presentations(Me)
        Friend ReadOnly Windows As New List(Of DocumentWindow)

        Public ReadOnly Property ActiveWindow As DocumentWindow
            Get
                If Windows.Count = 0 Then Throw New InvalidOperationException("No presentation is open.")
                ' This stub takes the window opened last as the active one, unlike PowerPoint,
                ' which gives the window that has the focus.
                Return Windows(Windows.Count - 1)
            End Get
        End Property

        Public ReadOnly Property ActivePresentation As Presentation
            Get
                Return ActiveWindow.Presentation
            End Get
        End Property

        ''' <summary>Stand-in only: opens a presentation file as Presentations.Open does.</summary>
        Public Function OpenFile(path As String) As Object
            Return Presentations.Open(path)
        End Function

        ''' <summary>Stand-in only: every open presentation in the text format, each after a "#" line
        ''' naming it.</summary>
        Public Function ToText() As String
            Dim text As New Text.StringBuilder
            For Each p As Presentation In Presentations.List
                text.Append("# ").AppendLine(If(p.FullName = "", p.Name, p.FullName)).Append(PresentationText.Write(p))
            Next
            Return text.ToString()
        End Function
    End Class

    Public Class Presentations
        Inherits Items(Of Presentation)
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        ''' <summary>Reads the file; with WithWindow the presentation gets a window and becomes the
        ''' active one; with Untitled it is held as never saved.</summary>
        Public Function Open(FileName As String, Optional [ReadOnly] As MsoTriState = MsoTriState.msoFalse,
                             Optional Untitled As MsoTriState = MsoTriState.msoFalse,
                             Optional WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            Dim path As String = IO.Path.GetFullPath(Presentation.Native(FileName))
            Dim p As New Presentation(app, path)
            Dim window As New DocumentWindow(p)
            PresentationText.Read(IO.File.ReadAllText(path), p, window)
            ' The ReadOnly argument is ignored in this stub, so a presentation opened read-only
            ' can still be saved over its file, unlike PowerPoint, which opens it read-only.
            If Untitled <> MsoTriState.msoFalse Then p.FullName = ""
            List.Add(p)
            If WithWindow <> MsoTriState.msoFalse Then app.Windows.Add(window)
            Return p
        End Function
    End Class

    ''' <summary>A 1-based collection as Office's: Count, Item (default) and For Each.</summary>
    Public Class Items(Of T)
        Implements IEnumerable
        Friend ReadOnly List As New List(Of T)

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

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Presentation
        Friend ReadOnly Application As Application
        Public ReadOnly Property Slides As New Slides
        ''' <summary>Empty while the presentation has never been saved.</summary>
        Friend FullName As String

        Friend Sub New(app As Application, fullName As String)
            Application = app
            Me.FullName = fullName
        End Sub

        Public ReadOnly Property Path As String
            Get
                Return If(FullName = "", "", IO.Path.GetDirectoryName(FullName))
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                ' Every never-saved presentation is named "Presentation1" here, unlike PowerPoint,
                ' which numbers untitled presentations in turn.
                Return If(FullName = "", "Presentation1", IO.Path.GetFileName(FullName))
            End Get
        End Property

        ''' <summary>Windows paths as PowerPoint takes them: a backslash separates folders.</summary>
        Friend Shared Function Native(path As String) As String
            Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        Friend Function Window() As DocumentWindow
            Return Application.Windows.Find(Function(w) w.Presentation Is Me)
        End Function

        Public Sub Save()
            If FullName = "" Then Throw New InvalidOperationException("The presentation has never been saved.")
            IO.File.WriteAllText(FullName, PresentationText.Write(Me))
        End Sub

        Public Sub SaveCopyAs(FileName As String, Optional FileFormat As PpSaveAsFileType = PpSaveAsFileType.ppSaveAsDefault,
                              Optional EmbedTrueTypeFonts As MsoTriState = MsoTriState.msoTriStateMixed)
            ' FileFormat and EmbedTrueTypeFonts are ignored in this stub, which always writes the
            ' text format, unlike PowerPoint, which writes the format asked for.
            IO.File.WriteAllText(Native(FileName), PresentationText.Write(Me))
        End Sub
    End Class

    Public Class DocumentWindow
        Public ReadOnly Property Presentation As Presentation
        ''' <summary>The slide in view (1-based), and the selected shape and text in it, if any.</summary>
        Friend ViewSlide As Integer = 1
        Friend SelectedShape As Shape
        Friend SelectedText As TextRange

        Friend Sub New(p As Presentation)
            Presentation = p
        End Sub

        Public ReadOnly Property Selection As Selection
            Get
                Return New Selection(Me)
            End Get
        End Property
    End Class

    Public Class Selection
        Private ReadOnly window As DocumentWindow

        Friend Sub New(window As DocumentWindow)
            Me.window = window
        End Sub

        Public ReadOnly Property Type As PpSelectionType
            Get
                If window.SelectedText IsNot Nothing Then Return PpSelectionType.ppSelectionText
                If window.SelectedShape IsNot Nothing Then Return PpSelectionType.ppSelectionShapes
                ' This stub never gives ppSelectionNone; with nothing selected it reports slides,
                ' unlike PowerPoint, which can report that nothing is selected.
                Return PpSelectionType.ppSelectionSlides
            End Get
        End Property

        Public ReadOnly Property SlideRange As SlideRange
            Get
                Dim slides As Slides = window.Presentation.Slides
                Return New SlideRange(slides(Math.Max(1, Math.Min(window.ViewSlide, slides.Count))))
            End Get
        End Property

        Public ReadOnly Property ShapeRange As ShapeRange
            Get
                If window.SelectedShape Is Nothing Then Throw New InvalidOperationException("No shape is selected.")
                Return New ShapeRange(window.SelectedShape)
            End Get
        End Property

        Public ReadOnly Property TextRange As TextRange
            Get
                If window.SelectedText Is Nothing Then Throw New InvalidOperationException("No text is selected.")
                Return window.SelectedText
            End Get
        End Property
    End Class

    Public Class SlideRange
        Private ReadOnly slide As Slide

        Friend Sub New(slide As Slide)
            Me.slide = slide
        End Sub

        Public ReadOnly Property SlideIndex As Integer
            Get
                Return slide.SlideIndex
            End Get
        End Property
    End Class

    Public Class ShapeRange
        Private ReadOnly shape As Shape

        Friend Sub New(shape As Shape)
            Me.shape = shape
        End Sub

        Public ReadOnly Property Type As MsoShapeType
            Get
                Return shape.Type
            End Get
        End Property
    End Class

    Public Class Slides
        Inherits Items(Of Slide)
    End Class

    Public Class Slide
        Private ReadOnly parent As Slides
        Public ReadOnly Property Shapes As New Shapes

        Friend Sub New(parent As Slides)
            Me.parent = parent
        End Sub

        Friend ReadOnly Property SlideIndex As Integer
            Get
                Return parent.List.IndexOf(Me) + 1
            End Get
        End Property

        Public Sub Delete()
            parent.List.Remove(Me)
        End Sub
    End Class

    ''' <summary>A slide's shapes; a group's items (GroupItems) are a Shapes too.</summary>
    Public Class Shapes
        Inherits Items(Of Shape)
    End Class

    Public Class Shape
        Public ReadOnly Property Type As MsoShapeType
        ''' <summary>The width text lays out in, in points; a table's is its columns' width.</summary>
        Friend Width As Single
        Private ReadOnly frame As TextFrame
        Private ReadOnly effect As TextEffectFormat
        Private ReadOnly items As Shapes
        Private ReadOnly tableValue As Table
        ''' <summary>An OLE object's or picture's content, kept as read, never touched.</summary>
        Friend Content As String = ""

        Friend Sub New(type As MsoShapeType, width As Single)
            Me.Type = type
            Me.Width = width
            Select Case type
                Case MsoShapeType.msoTextEffect : effect = New TextEffectFormat
                Case MsoShapeType.msoGroup : items = New Shapes
                Case MsoShapeType.msoTable : tableValue = New Table(width)
                Case MsoShapeType.msoTextBox, MsoShapeType.msoPlaceholder, MsoShapeType.msoAutoShape : frame = New TextFrame(Me)
            End Select
        End Sub

        Public ReadOnly Property HasTextFrame As MsoTriState
            Get
                Return If(frame Is Nothing, MsoTriState.msoFalse, MsoTriState.msoTrue)
            End Get
        End Property

        Public ReadOnly Property HasTable As MsoTriState
            Get
                Return If(tableValue Is Nothing, MsoTriState.msoFalse, MsoTriState.msoTrue)
            End Get
        End Property

        Public ReadOnly Property TextFrame As TextFrame
            Get
                Return Have(frame, "a text frame")
            End Get
        End Property

        Public ReadOnly Property TextEffect As TextEffectFormat
            Get
                Return Have(effect, "WordArt")
            End Get
        End Property

        Public ReadOnly Property GroupItems As Shapes
            Get
                Return Have(items, "a group")
            End Get
        End Property

        Public ReadOnly Property Table As Table
            Get
                Return Have(tableValue, "a table")
            End Get
        End Property

        Private Function Have(Of T)(value As T, what As String) As T
            If value Is Nothing Then Throw New InvalidOperationException("This shape is not " & what & ".")
            Return value
        End Function
    End Class

    Public Class TextEffectFormat
        Public Property Text As String = ""
        Public Property FontName As String = "Arial"
    End Class

    Public Class Table
        Friend ReadOnly Cells As New List(Of List(Of Cell))
        Private ReadOnly columnWidth As Single

        Friend Sub New(columnWidth As Single)
            Me.columnWidth = columnWidth
        End Sub

        Friend Function AddRow() As List(Of Cell)
            Cells.Add(New List(Of Cell))
            Return Cells(Cells.Count - 1)
        End Function

        Friend Function NewCell() As Cell
            Return New Cell(New Shape(MsoShapeType.msoTextBox, columnWidth))
        End Function

        Public ReadOnly Property Rows As New Count(Function() Cells.Count)
        Public ReadOnly Property Columns As New Count(Function() If(Cells.Count = 0, 0, Cells(0).Count))

        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Return Cells(Row - 1)(Column - 1)
        End Function
    End Class

    ''' <summary>A table's Rows or Columns, as far as the add-in reads them: their Count.</summary>
    Public Class Count
        Private ReadOnly counter As Func(Of Integer)

        Friend Sub New(counter As Func(Of Integer))
            Me.counter = counter
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return counter()
            End Get
        End Property
    End Class

    Public Class Cell
        Public ReadOnly Property Shape As Shape

        Friend Sub New(shape As Shape)
            Me.Shape = shape
        End Sub
    End Class

    ''' <summary>One character of a text frame with its formatting.</summary>
    Friend Class Chr
        Public Ch As Char
        Public Size As Single = 18
        Public Color As Integer
        Public Lang As Integer = 1033
        Public Ascii As String = "Arial"
        Public FarEast As String = "ＭＳ Ｐゴシック"
        ''' <summary>One bit a style, in the order of StyleNames.</summary>
        Public Styles As Integer
        Public Shared ReadOnly StyleNames As String() = {"italic", "underline", "shadow", "emboss", "subscript", "superscript"}

        Public Function Clone(c As Char) As Chr
            Dim copy As Chr = DirectCast(MemberwiseClone(), Chr)
            copy.Ch = c
            Return copy
        End Function

        ''' <summary>The width model: a character above U+00FF is as wide as its size in points, any
        ''' other half as wide; the breaks (CR, LF, vertical tab) take no width.</summary>
        Public Function Width() As Single
            If Ch = vbCr OrElse Ch = vbLf OrElse Ch = ChrW(11) Then Return 0
            Return If(AscW(Ch) > 255, Size, Size / 2)
        End Function
    End Class

    Public Class TextFrame
        Private ReadOnly shape As Shape
        Friend ReadOnly Chars As New List(Of Chr)
        ''' <summary>Ranges kept over edits (the window's selected text).</summary>
        Friend ReadOnly Tracked As New List(Of TextRange)

        Friend Sub New(shape As Shape)
            Me.shape = shape
        End Sub

        Public ReadOnly Property HasText As MsoTriState
            Get
                Return If(Chars.Count > 0, MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
        End Property

        Public ReadOnly Property TextRange As TextRange
            Get
                Return New TextRange(Me, 0, -1, 0)
            End Get
        End Property

        ''' <summary>Paragraphs end after each CR.</summary>
        Friend Function Paragraphs() As List(Of Integer())
            Dim spans As New List(Of Integer()), start As Integer = 0
            For i As Integer = 0 To Chars.Count - 1
                If Chars(i).Ch = vbCr Then spans.Add({start, i + 1}) : start = i + 1
            Next
            If start < Chars.Count Then spans.Add({start, Chars.Count})
            Return spans
        End Function

        ''' <summary>Lines: a line ends after a CR or vertical tab, and before a character that would
        ''' take it past the shape's width (the width model of Chr.Width); each line holds at least
        ''' one character. Gives {start, end, width in points} for each line.</summary>
        Friend Function Layout() As List(Of Single())
            Dim lines As New List(Of Single()), start As Integer = 0, width As Single = 0
            For i As Integer = 0 To Chars.Count - 1
                Dim w As Single = Chars(i).Width()
                If i > start AndAlso w > 0 AndAlso width + w > shape.Width Then
                    lines.Add({start, i, width}) : start = i : width = 0
                End If
                width += w
                If Chars(i).Ch = vbCr OrElse Chars(i).Ch = ChrW(11) Then lines.Add({start, i + 1, width}) : start = i + 1 : width = 0
            Next
            If start < Chars.Count Then lines.Add({start, Chars.Count, width})
            Return lines
        End Function

        ''' <summary>Replaces count characters at start with text, formatted as the first character
        ''' replaced (or the one before); tracked ranges follow the edit.</summary>
        Friend Sub Replace(start As Integer, count As Integer, text As String)
            Dim model As Chr = If(start < Chars.Count, Chars(start), If(start > 0, Chars(start - 1), New Chr))
            Chars.RemoveRange(start, count)
            Chars.InsertRange(start, text.Select(Function(c) model.Clone(c)))
            Dim delta As Integer = text.Length - count
            For Each r As TextRange In Tracked
                Dim s As Integer = r.Start, e As Integer = r.Start + r.Length
                If s >= start + count Then
                    s += delta : e += delta
                ElseIf e > start Then
                    s = Math.Min(s, start) : e = If(e >= start + count, e + delta, start + text.Length)
                End If
                r.Move(s, e - s)
            Next
        End Sub
    End Class

    ''' <summary>A span of a text frame. Characters, Lines and Paragraphs(Start, Length) take units of
    ''' the span (clipped to it), 1-based: both left out (-1) give all, Start alone gives one. Count
    ''' is the number of units of the kind that made the range.</summary>
    Public Class TextRange
        Private ReadOnly frame As TextFrame
        Private rangeStart, rangeLength As Integer
        Private ReadOnly unit As Integer  ' 0 characters, 1 lines, 2 paragraphs

        Friend Sub New(frame As TextFrame, start As Integer, length As Integer, unit As Integer)
            Me.frame = frame : rangeStart = start : rangeLength = length : Me.unit = unit
        End Sub

        ''' <summary>Keeps this range over later edits of its frame.</summary>
        Friend Function Track() As TextRange
            frame.Tracked.Add(Me)
            Return Me
        End Function

        Friend Sub Move(start As Integer, length As Integer)
            rangeStart = start : rangeLength = length
        End Sub

        ''' <summary>0-based start in the frame; a frame's whole range (length -1) follows its text.</summary>
        Friend ReadOnly Property Start As Integer
            Get
                Return rangeStart
            End Get
        End Property

        Public ReadOnly Property Length As Integer
            Get
                Return If(rangeLength < 0, frame.Chars.Count, rangeLength)
            End Get
        End Property

        Private Function Spans(kind As Integer) As List(Of Integer())
            Dim e As Integer = rangeStart + Length, result As New List(Of Integer())
            If kind = 0 Then
                For i As Integer = rangeStart To e - 1 : result.Add({i, i + 1}) : Next
                Return result
            End If
            Dim all As IEnumerable(Of Integer()) = If(kind = 2, frame.Paragraphs(),
                frame.Layout().Select(Function(l) New Integer() {CInt(l(0)), CInt(l(1))}))
            For Each s As Integer() In all
                If s(1) > rangeStart AndAlso s(0) < e Then result.Add({Math.Max(s(0), rangeStart), Math.Min(s(1), e)})
            Next
            Return result
        End Function

        Private Function Part(kind As Integer, first As Integer, count As Integer) As TextRange
            Dim s As List(Of Integer()) = Spans(kind)
            If first = -1 AndAlso count = -1 Then first = 1 : count = s.Count
            If first < 1 Then first = 1
            If count = -1 Then count = 1
            Dim last As Integer = Math.Min(first + count - 1, s.Count)
            If first > last Then Return New TextRange(frame, rangeStart + Length, 0, kind)
            Return New TextRange(frame, s(first - 1)(0), s(last - 1)(1) - s(first - 1)(0), kind)
        End Function

        Public Function Characters(Optional Start As Integer = -1, Optional Length As Integer = -1) As TextRange
            Return Part(0, Start, Length)
        End Function

        Public Function Lines(Optional Start As Integer = -1, Optional Length As Integer = -1) As TextRange
            Return Part(1, Start, Length)
        End Function

        Public Function Paragraphs(Optional Start As Integer = -1, Optional Length As Integer = -1) As TextRange
            Return Part(2, Start, Length)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Spans(unit).Count
            End Get
        End Property

        Friend Function Chars() As List(Of Chr)
            Return frame.Chars.GetRange(rangeStart, Length)
        End Function

        ''' <summary>Set: the new text takes the formatting of the first character replaced; CR LF (as
        ''' the clipboard holds line ends) becomes CR.</summary>
        Public Property Text As String
            Get
                Return New String(Chars().Select(Function(c) c.Ch).ToArray())
            End Get
            Set(value As String)
                Dim t As String = value.Replace(vbCrLf, vbCr)
                frame.Replace(rangeStart, Length, t)
                If rangeLength >= 0 Then rangeLength = t.Length
            End Set
        End Property

        ''' <summary>Puts the text on the clipboard with each CR as CR LF.</summary>
        Public Sub Copy()
            ' Only plain text reaches the clipboard here, unlike PowerPoint, which also puts the
            ' text's formatting on it.
            Clipboard.SetText(Text.Replace(vbCr, vbCrLf))
        End Sub

        ''' <summary>Replaces the range with the clipboard's text, as Text does; gives the new text.</summary>
        Public Function Paste() As TextRange
            ' Only the clipboard's plain text is pasted here, taking the formatting of the first
            ' character replaced, unlike PowerPoint, which can paste formatted content.
            Text = Clipboard.GetText()
            Return Me
        End Function

        Public Property LanguageID As Integer
            Get
                Return Font.First().Lang
            End Get
            Set(value As Integer)
                For Each c As Chr In Chars() : c.Lang = value : Next
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        ''' <summary>The widest of the range's lines, in points (width model of TextFrame.Layout).</summary>
        Public ReadOnly Property BoundWidth As Single
            Get
                Dim e As Integer = rangeStart + Length, widest As Single = 0
                For Each l As Single() In frame.Layout()
                    Dim w As Single = 0
                    For i As Integer = CInt(Math.Max(l(0), rangeStart)) To CInt(Math.Min(l(1), e)) - 1
                        w += frame.Chars(i).Width()
                    Next
                    widest = Math.Max(widest, w)
                Next
                Return widest
            End Get
        End Property
    End Class

    ''' <summary>A range's font: reading gives the first character's, setting sets every character's.</summary>
    Public Class Font
        Private ReadOnly range As TextRange

        Friend Sub New(range As TextRange)
            Me.range = range
        End Sub

        Friend Function First() As Chr
            Dim c As List(Of Chr) = range.Chars()
            Return If(c.Count > 0, c(0), New Chr)
        End Function

        Friend Sub SetAll(change As Action(Of Chr))
            For Each c As Chr In range.Chars() : change(c) : Next
        End Sub

        Private Function Style(bit As Integer) As MsoTriState
            ' A range with mixed styles reads as its first character's style in this stub, unlike
            ' PowerPoint, which gives msoTriStateMixed.
            Return If((First().Styles And bit) <> 0, MsoTriState.msoTrue, MsoTriState.msoFalse)
        End Function

        Private Sub SetStyle(bit As Integer, value As MsoTriState)
            SetAll(Sub(c) c.Styles = If(value <> MsoTriState.msoFalse, c.Styles Or bit, c.Styles And Not bit))
        End Sub

        Public Property Size As Single
            Get
                Return First().Size
            End Get
            Set(value As Single)
                SetAll(Sub(c) c.Size = value)
            End Set
        End Property

        Public Property NameAscii As String
            Get
                Return First().Ascii
            End Get
            Set(value As String)
                SetAll(Sub(c) c.Ascii = value)
            End Set
        End Property

        Public Property NameFarEast As String
            Get
                Return First().FarEast
            End Get
            Set(value As String)
                SetAll(Sub(c) c.FarEast = value)
            End Set
        End Property

        Public Property Italic As MsoTriState
            Get
                Return Style(1)
            End Get
            Set(value As MsoTriState)
                SetStyle(1, value)
            End Set
        End Property

        Public Property Underline As MsoTriState
            Get
                Return Style(2)
            End Get
            Set(value As MsoTriState)
                SetStyle(2, value)
            End Set
        End Property

        Public Property Shadow As MsoTriState
            Get
                Return Style(4)
            End Get
            Set(value As MsoTriState)
                SetStyle(4, value)
            End Set
        End Property

        Public Property Emboss As MsoTriState
            Get
                Return Style(8)
            End Get
            Set(value As MsoTriState)
                SetStyle(8, value)
            End Set
        End Property

        Public Property Subscript As MsoTriState
            Get
                Return Style(16)
            End Get
            Set(value As MsoTriState)
                SetStyle(16, value)
            End Set
        End Property

        Public Property Superscript As MsoTriState
            Get
                Return Style(32)
            End Get
            Set(value As MsoTriState)
                SetStyle(32, value)
            End Set
        End Property

        Public ReadOnly Property Color As ColorFormat
            Get
                Return New ColorFormat(Me)
            End Get
        End Property
    End Class

    Public Class ColorFormat
        Private ReadOnly font As Font

        Friend Sub New(font As Font)
            Me.font = font
        End Sub

        Public Property RGB As Integer
            Get
                Return font.First().Color
            End Get
            Set(value As Integer)
                font.SetAll(Sub(c) c.Color = value)
            End Set
        End Property
    End Class

End Namespace
