' The Word stand-in's document text format (UTF-8, one line per body paragraph, table row, text
' box, header, footer, table of contents or index), read by Documents.Open and written by Save and
' ToText. stubs/README.md describes it.
Namespace Microsoft.Office.Interop.Word

    ''' <summary>
    ''' Fills a Document's main story, text boxes, header and footer from the line format. Each
    ''' character goes in with a matching Fmt entry, so a story's Text and Fmts stay the same
    ''' length. Write walks those two lists back into lines. Word itself opens and saves .doc or
    ''' .docx files, not this format. The select line is applied last, once all text exists.
    ''' </summary>
    Friend Module DocumentText

        Sub Read(d As Document, text As String)
            Dim table As Table = Nothing, row As Integer, list As TableOfContents = Nothing, sel() As String = {"0", "0"}
            For Each line As String In text.Replace(vbCr, "").Split(ChrW(10))
                If line.StartsWith("  ") AndAlso list IsNot Nothing Then list.Entries.Add(line.Substring(2)) : Continue For
                list = Nothing
                Dim sp As Integer = If(line.StartsWith("p("), line.IndexOf(")"c) + 1, line.IndexOf(" "c))
                Dim kind As String = If(sp <= 0, line, line.Substring(0, sp))
                Dim rest As String = If(sp <= 0 OrElse sp >= line.Length, "", line.Substring(sp + 1))
                If kind <> "row" Then table = Nothing
                Select Case kind
                    Case "row"
                        If table Is Nothing Then table = New Table(d.Main) : row = 0
                        row += 1
                        For Each c As String In rest.Split({" | "}, StringSplitOptions.None)
                            Dim f As New Fmt With {.Cell = New Cell(table, row)}
                            Parse(d.Main, c, f)
                            ' Each cell here ends with ChrW(7) alone. In Word, a cell's range text
                            ' ends with ChrW(13) followed by ChrW(7).
                            Append(d.Main, ChrW(7), f)
                        Next
                    Case "textbox"
                        Dim box As New Shape(d)
                        d.Boxes.Add(box)
                        Parse(box.TextFrame.Own, rest, New Fmt)
                        Append(box.TextFrame.Own, ChrW(13), New Fmt)
                    Case "header", "footer"
                        Dim s As Story = If(kind = "header", d.HeaderStory, d.FooterStory)
                        Parse(s, rest, New Fmt)
                        Append(s, ChrW(13), New Fmt)
                    Case "select"
                        sel = rest.Split(" "c)
                    Case "toc", "index"
                        list = If(kind = "toc", New TableOfContents(d.Main), New Index(d.Main))
                        ' In this stub, a table of contents or index is a single ChrW(1) character
                        ' in the main story, with its entries held on the object. In Word it is a
                        ' field, and its result text appears in the document.
                        Append(d.Main, ChrW(1), New Fmt, list)
                        Append(d.Main, ChrW(13), New Fmt)
                    Case Else
                        If kind = "p" OrElse kind.StartsWith("p(") Then
                            Dim f As New Fmt With {.Style = If(kind = "p", "Normal", kind.Substring(2, kind.Length - 3))}
                            Parse(d.Main, rest, f)
                            Append(d.Main, ChrW(13), f)
                        End If
                End Select
            Next
            d.ActiveWindow.Selection.SetRange(CInt(sel(0)), CInt(sel(1)))
        End Sub

        Private Sub Append(s As Story, ch As Char, f As Fmt, Optional obj As Object = Nothing)
            Dim g As Fmt = f.Clone()
            g.Obj = obj
            s.Text.Append(ch)
            s.Fmts.Add(g)
        End Sub

        ' Text with ¶ (paragraph mark), ↵ (manual line break) and {attributes:text} runs.
        Private Sub Parse(s As Story, text As String, f As Fmt)
            Dim k As Integer = 0
            While k < text.Length
                If text(k) <> "{"c Then
                    Append(s, If(text(k) = "¶"c, ChrW(13), If(text(k) = "↵"c, ChrW(11), text(k))), f)
                    k += 1
                    Continue While
                End If
                Dim j As Integer = k, depth As Integer = 0
                Do
                    If text(j) = "{"c Then depth += 1
                    If text(j) = "}"c Then depth -= 1
                    j += 1
                Loop Until depth = 0 OrElse j >= text.Length
                Dim inner As String = text.Substring(k + 1, j - k - 2)
                Dim colon As Integer = inner.IndexOf(":"c)
                Dim body As String = If(colon < 0, "", inner.Substring(colon + 1))
                Dim g As Fmt = f.Clone(), obj As Object = Nothing, effect As TextEffectFormat = Nothing
                For Each a As String In If(colon < 0, inner, inner.Substring(0, colon)).Split(";"c)
                    Dim kv() As String = a.Split({"="c}, 2)
                    Select Case kv(0)
                        Case "hidden" : g.Hidden = True
                        Case "italic" : g.Italic = True
                        Case "xe" : g.Entry = True
                        Case "font" : g.Font = kv(1)
                        Case "fefont" : g.FarEastFont = kv(1)
                        Case "lang" : g.Lang = CInt(kv(1))
                        Case "felang" : g.FarEastLang = CInt(kv(1))
                        Case "fn" : obj = New Footnote(s)
                        Case "en" : obj = New Endnote(s)
                        Case "cm" : obj = New Comment(s)
                        Case "pic" : obj = New InlineShape(s, Nothing)
                        Case "wordart"
                            effect = New TextEffectFormat
                            obj = New InlineShape(s, effect)
                    End Select
                Next
                If TypeOf obj Is Footnote Then
                    Parse(DirectCast(obj, Footnote).Own, body, New Fmt)
                    Append(s, If(TypeOf obj Is Comment, ChrW(5), ChrW(2)), f, obj)
                ElseIf obj IsNot Nothing Then
                    If effect IsNot Nothing Then effect.Text = body : effect.FontName = g.Font
                    Append(s, ChrW(1), f, obj)
                Else
                    Parse(s, body, g)
                End If
                k = j
            End While
        End Sub

        Function Write(d As Document) As String
            Dim sb As New System.Text.StringBuilder, m As Story = d.Main, k As Integer = 0
            While k < m.Text.Length
                Dim f As Fmt = m.Fmts(k)
                If f.Cell IsNot Nothing Then
                    Dim t As Table = f.Cell.Table, row As Integer = -1
                    While k < m.Text.Length AndAlso m.Fmts(k).Cell IsNot Nothing AndAlso m.Fmts(k).Cell.Table Is t
                        Dim c As Cell = m.Fmts(k).Cell, e As Integer = k
                        While e < m.Text.Length AndAlso m.Fmts(e).Cell Is c AndAlso m.Text(e) <> ChrW(7)
                            e += 1
                        End While
                        If c.RowIndex <> row Then
                            If row <> -1 Then sb.AppendLine()
                            sb.Append("row ")
                            row = c.RowIndex
                        Else
                            sb.Append(" | ")
                        End If
                        sb.Append(Runs(m, k, e))
                        k = If(e < m.Text.Length AndAlso m.Text(e) = ChrW(7), e + 1, e)
                    End While
                    sb.AppendLine()
                ElseIf TypeOf f.Obj Is TableOfContents Then
                    sb.AppendLine(If(TypeOf f.Obj Is Index, "index", "toc"))
                    For Each entry As String In DirectCast(f.Obj, TableOfContents).Entries
                        sb.AppendLine("  " & entry)
                    Next
                    k += If(k + 1 < m.Text.Length AndAlso m.Text(k + 1) = ChrW(13), 2, 1)
                Else
                    Dim e As Integer = k
                    While e < m.Text.Length AndAlso m.Text(e) <> ChrW(13)
                        e += 1
                    End While
                    sb.Append("p").Append(If(f.Style = "Normal", "", "(" & f.Style & ")")).Append(" ").AppendLine(Runs(m, k, e))
                    k = e + 1
                End If
            End While
            For Each box As Shape In d.Boxes
                sb.AppendLine("textbox " & Runs(box.TextFrame.Own))
            Next
            If d.HeaderStory.Text.Length > 0 Then sb.AppendLine("header " & Runs(d.HeaderStory))
            If d.FooterStory.Text.Length > 0 Then sb.AppendLine("footer " & Runs(d.FooterStory))
            Return sb.ToString()
        End Function

        ' A whole story, less the paragraph mark that ends it.
        Private Function Runs(s As Story) As String
            Return Runs(s, 0, If(s.Text.Length > 0 AndAlso s.Text(s.Text.Length - 1) = ChrW(13), s.Text.Length - 1, s.Text.Length))
        End Function

        Private Function Runs(s As Story, a As Integer, b As Integer) As String
            Dim sb As New System.Text.StringBuilder, k As Integer = a
            While k < b
                Dim f As Fmt = s.Fmts(k)
                If TypeOf f.Obj Is Footnote Then
                    Dim kind As String = If(TypeOf f.Obj Is Comment, "cm", If(TypeOf f.Obj Is Endnote, "en", "fn"))
                    sb.Append("{" & kind & ":" & Runs(DirectCast(f.Obj, Footnote).Own, 0, DirectCast(f.Obj, Footnote).Own.Text.Length) & "}")
                    k += 1
                ElseIf TypeOf f.Obj Is InlineShape Then
                    Dim effect As TextEffectFormat = DirectCast(f.Obj, InlineShape).Effect
                    sb.Append(If(effect Is Nothing, "{pic}", "{wordart" & If(effect.FontName <> "", ";font=" & effect.FontName, "") & ":" & effect.Text & "}"))
                    k += 1
                Else
                    Dim key As String = Attrs(f), e As Integer = k
                    While e < b AndAlso s.Fmts(e).Obj Is Nothing AndAlso Attrs(s.Fmts(e)) = key
                        e += 1
                    End While
                    Dim txt As String = s.Text.ToString(k, e - k).Replace(ChrW(13), "¶").Replace(ChrW(11), "↵")
                    sb.Append(If(key = "", txt, "{" & key & ":" & txt & "}"))
                    k = e
                End If
            End While
            Return sb.ToString()
        End Function

        Private Function Attrs(f As Fmt) As String
            Dim a As New List(Of String)
            If f.Hidden Then a.Add("hidden")
            If f.Italic Then a.Add("italic")
            If f.Entry Then a.Add("xe")
            If f.Font <> "" Then a.Add("font=" & f.Font)
            If f.FarEastFont <> "" Then a.Add("fefont=" & f.FarEastFont)
            If f.Lang <> 0 Then a.Add("lang=" & f.Lang)
            If f.FarEastLang <> 0 Then a.Add("felang=" & f.FarEastLang)
            Return String.Join(";", a)
        End Function

    End Module

End Namespace
