' Stand-in for PowerPoint's file format: the plain UTF-8 text format the PowerPoint stand-in
' reads and writes (stubs/README.md, "Presentation text format"). One item a line, leading blanks
' ignored, "#" lines are comments:
'   presentation [untitled]          untitled: held as never saved (no path, no name)
'   view slide=N[;shape=M[;start=S;length=L]]   the window: slide in view, selected shape, text
'   slide
'   textbox|placeholder|autoshape width=W       a shape with a text frame, then its runs
'   run size=18;color=0;lang=1033;ascii=Arial;fareast=F[;italic;underline;shadow;emboss;subscript;superscript] | text
'   wordart font=F | text
'   ole|link|picture | content      embedded or linked OLE object, picture: kept as they are
'   group ... end                   the group's items between
'   table width=W  row  cell (runs)  cell ...  row ...  end    W: each column's width
' Attributes (after the first word, before " | ") are name=value items split at ";".
' Run text escapes: \r paragraph end (CR), \v line break (vertical tab), \n LF, \t tab, \\.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    ''' <summary>
    ''' Reads a presentation from the line format above into a Presentation and its window, and
    ''' Write turns one back into that format. PowerPoint itself opens and saves binary or Open XML
    ''' files and has no such text format. Read keeps a stack of shape lists, so that lines after a
    ''' group or table line go into it until its end line. The view line is applied only after the
    ''' loop, because it indexes slides that must all exist by then.
    ''' </summary>
    Friend Module PresentationText

        Private ReadOnly kinds As New Dictionary(Of String, MsoShapeType) From {
            {"textbox", MsoShapeType.msoTextBox}, {"placeholder", MsoShapeType.msoPlaceholder},
            {"autoshape", MsoShapeType.msoAutoShape}, {"wordart", MsoShapeType.msoTextEffect},
            {"ole", MsoShapeType.msoEmbeddedOLEObject}, {"link", MsoShapeType.msoLinkedOLEObject},
            {"picture", MsoShapeType.msoPicture}, {"group", MsoShapeType.msoGroup}, {"table", MsoShapeType.msoTable}}

        Public Sub Read(text As String, p As Presentation, window As DocumentWindow)
            Dim containers As New Stack(Of Shapes), frame As TextFrame = Nothing, table As Table = Nothing
            Dim view As Dictionary(Of String, String) = Nothing
            For Each raw As String In text.Split({vbLf}, StringSplitOptions.None)
                Dim line As String = raw.TrimEnd(vbCr).TrimStart()
                If line = "" OrElse line.StartsWith("#") Then Continue For
                Dim bar As Integer = line.IndexOf(" | ")
                Dim head As String = If(bar < 0, line, line.Substring(0, bar))
                Dim body As String = If(bar < 0, "", Unescape(line.Substring(bar + 3)))
                Dim word As String = head.Split(" "c)(0)
                Dim attrs As Dictionary(Of String, String) = Attributes(head.Substring(word.Length))
                Select Case word
                    Case "presentation"
                        ' An untitled presentation gets an empty FullName in this stub. In
                        ' PowerPoint, an unsaved presentation's FullName is its window name, such
                        ' as Presentation1.
                        If attrs.ContainsKey("untitled") Then p.FullName = ""
                    Case "view"
                        view = attrs
                    Case "slide"
                        Dim slide As New Slide(p.Slides)
                        p.Slides.List.Add(slide)
                        containers.Clear() : containers.Push(slide.Shapes)
                    Case "end"
                        containers.Pop()
                    Case "row"
                        table.AddRow()
                    Case "cell"
                        Dim cell As Cell = table.NewCell()
                        table.Cells(table.Cells.Count - 1).Add(cell)
                        frame = cell.Shape.TextFrame
                    Case "run"
                        Dim c As New Chr
                        c.Size = CSng(Val(Get1(attrs, "size", "18")))
                        c.Color = CInt(Val(Get1(attrs, "color", "0")))
                        c.Lang = CInt(Val(Get1(attrs, "lang", "1033")))
                        c.Ascii = Get1(attrs, "ascii", c.Ascii)
                        c.FarEast = Get1(attrs, "fareast", c.FarEast)
                        For bit As Integer = 0 To Chr.StyleNames.Length - 1
                            If attrs.ContainsKey(Chr.StyleNames(bit)) Then c.Styles = c.Styles Or (1 << bit)
                        Next
                        frame.Chars.AddRange(body.Select(Function(ch) c.Clone(ch)))
                    Case Else
                        If Not kinds.ContainsKey(word) Then Throw New FormatException("Unknown line: " & line)
                        Dim shape As New Shape(kinds(word), CSng(Val(Get1(attrs, "width", "720"))))
                        containers.Peek().List.Add(shape)
                        Select Case shape.Type
                            Case MsoShapeType.msoTextEffect
                                shape.TextEffect.Text = body
                                shape.TextEffect.FontName = Get1(attrs, "font", "Arial")
                            Case MsoShapeType.msoGroup
                                containers.Push(shape.GroupItems)
                            Case MsoShapeType.msoTable
                                table = shape.Table
                                containers.Push(New Shapes)
                            Case MsoShapeType.msoEmbeddedOLEObject, MsoShapeType.msoLinkedOLEObject, MsoShapeType.msoPicture
                                shape.Content = body
                            Case Else
                                frame = shape.TextFrame
                        End Select
                End Select
            Next
            If view Is Nothing Then Exit Sub
            window.ViewSlide = CInt(Get1(view, "slide", "1"))
            If Not view.ContainsKey("shape") Then Exit Sub
            window.SelectedShape = p.Slides(window.ViewSlide).Shapes(CInt(view("shape")))
            If view.ContainsKey("start") Then
                window.SelectedText = New TextRange(window.SelectedShape.TextFrame, CInt(view("start")) - 1, CInt(Get1(view, "length", "0")), 0).Track()
            End If
        End Sub

        Public Function Write(p As Presentation) As String
            Dim text As New Text.StringBuilder
            If p.FullName = "" Then text.AppendLine("presentation untitled")
            Dim window As DocumentWindow = p.Window()
            If window IsNot Nothing Then
                text.Append("view slide=").Append(window.Selection.SlideRange.SlideIndex)
                Dim shape As Shape = window.SelectedShape
                Dim slides As List(Of Slide) = p.Slides.List
                Dim onSlide As Slide = slides.Find(Function(s) s.Shapes.List.Contains(shape))
                If shape IsNot Nothing AndAlso onSlide IsNot Nothing Then
                    text.Append(";shape=").Append(onSlide.Shapes.List.IndexOf(shape) + 1)
                    If window.SelectedText IsNot Nothing Then
                        text.Append(";start=").Append(window.SelectedText.Start + 1).Append(";length=").Append(window.SelectedText.Length)
                    End If
                End If
                text.AppendLine()
            End If
            For Each slide As Slide In p.Slides
                text.AppendLine("slide")
                WriteShapes(text, slide.Shapes, "")
            Next
            Return text.ToString()
        End Function

        Private Sub WriteShapes(text As Text.StringBuilder, shapes As Shapes, indent As String)
            For Each shape As Shape In shapes
                Dim word As String = kinds.First(Function(k) k.Value = shape.Type).Key
                text.Append(indent).Append(word)
                Select Case shape.Type
                    Case MsoShapeType.msoTextEffect
                        text.Append(" font=").Append(shape.TextEffect.FontName).Append(" | ").AppendLine(Escape(shape.TextEffect.Text))
                    Case MsoShapeType.msoEmbeddedOLEObject, MsoShapeType.msoLinkedOLEObject, MsoShapeType.msoPicture
                        text.Append(" | ").AppendLine(Escape(shape.Content))
                    Case MsoShapeType.msoGroup
                        text.AppendLine()
                        WriteShapes(text, shape.GroupItems, indent & "  ")
                        text.Append(indent).AppendLine("end")
                    Case MsoShapeType.msoTable
                        text.Append(" width=").Append(shape.Width).AppendLine()
                        For Each row As List(Of Cell) In shape.Table.Cells
                            text.Append(indent).AppendLine("  row")
                            For Each cell As Cell In row
                                text.Append(indent).AppendLine("    cell")
                                WriteRuns(text, cell.Shape.TextFrame, indent & "      ")
                            Next
                        Next
                        text.Append(indent).AppendLine("end")
                    Case Else
                        text.Append(" width=").Append(shape.Width).AppendLine()
                        WriteRuns(text, shape.TextFrame, indent & "  ")
                End Select
            Next
        End Sub

        ''' <summary>A run a line: the characters of one format, up to and with a paragraph's CR.</summary>
        Private Sub WriteRuns(text As Text.StringBuilder, frame As TextFrame, indent As String)
            Dim i As Integer = 0
            While i < frame.Chars.Count
                Dim format As String = Format1(frame.Chars(i)), j As Integer = i
                Do
                    j += 1
                Loop While j < frame.Chars.Count AndAlso frame.Chars(j - 1).Ch <> vbCr AndAlso Format1(frame.Chars(j)) = format
                Dim run As New String(frame.Chars.GetRange(i, j - i).Select(Function(c) c.Ch).ToArray())
                text.Append(indent).Append("run ").Append(format).Append(" | ").AppendLine(Escape(run))
                i = j
            End While
        End Sub

        Private Function Format1(c As Chr) As String
            Dim f As String = "size=" & c.Size & ";color=" & c.Color & ";lang=" & c.Lang & ";ascii=" & c.Ascii & ";fareast=" & c.FarEast
            For bit As Integer = 0 To Chr.StyleNames.Length - 1
                If (c.Styles And (1 << bit)) <> 0 Then f &= ";" & Chr.StyleNames(bit)
            Next
            Return f
        End Function

        ''' <summary>Items split at ";": name=value, or a name alone.</summary>
        Private Function Attributes(head As String) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            For Each item As String In head.Split(";"c)
                Dim t As String = item.Trim()
                If t = "" Then Continue For
                Dim eq As Integer = t.IndexOf("="c)
                If eq < 0 Then result(t) = "" Else result(t.Substring(0, eq)) = t.Substring(eq + 1)
            Next
            Return result
        End Function

        Private Function Get1(attrs As Dictionary(Of String, String), name As String, otherwise As String) As String
            Return If(attrs.ContainsKey(name), attrs(name), otherwise)
        End Function

        Private ReadOnly escapes As String(,) = {{"\", "\\"}, {vbCr, "\r"}, {vbLf, "\n"}, {ChrW(11), "\v"}, {vbTab, "\t"}}

        Private Function Escape(s As String) As String
            For i As Integer = 0 To escapes.GetUpperBound(0)
                s = s.Replace(escapes(i, 0), escapes(i, 1))
            Next
            Return s
        End Function

        Private Function Unescape(s As String) As String
            Dim result As New Text.StringBuilder, i As Integer = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i + 1 < s.Length Then
                    Dim pair As String = s.Substring(i, 2)
                    For k As Integer = 0 To escapes.GetUpperBound(0)
                        If escapes(k, 1) = pair Then result.Append(escapes(k, 0)) : i += 2 : Continue While
                    Next
                End If
                result.Append(s(i)) : i += 1
            End While
            Return result.ToString()
        End Function

    End Module

End Namespace
