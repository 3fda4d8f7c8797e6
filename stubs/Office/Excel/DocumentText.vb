' The Excel stand-in's document format (stubs/README.md): a workbook as plain UTF-8 text, one
' "keyword [name] [[font]]: value" per line. Load reads a file; Write prints a workbook.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel

    Friend Module DocumentText
        Private ReadOnly ShapeKeys As String() = {"textbox", "autoshape", "callout", "wordart", "picture"}
        Private ReadOnly ShapeTypes As MsoShapeType() = {MsoShapeType.msoTextBox, MsoShapeType.msoAutoShape, MsoShapeType.msoCallout, MsoShapeType.msoTextEffect, MsoShapeType.msoPicture}

        Friend Function Load(app As Application, path As String) As Workbook
            Dim book As New Workbook(app, IO.Path.GetFileName(path))
            Dim sheet As SheetBase = Nothing
            Dim n = 0
            For Each line In IO.File.ReadAllLines(path, Text.Encoding.UTF8)
                n += 1
                If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
                Dim p = line.IndexOf(":"c)
                If p < 0 Then Throw New FormatException(path & " line " & n & ": no colon")
                Dim head = line.Substring(0, p).Trim(), value = line.Substring(p + 1)
                If value.StartsWith(" ") Then value = value.Substring(1)
                value = Unescape(value)
                Dim sp = head.IndexOf(" "c)
                Dim key = If(sp < 0, head, head.Substring(0, sp)).ToLowerInvariant(), name = If(sp < 0, "", head.Substring(sp + 1).Trim())
                Dim font As String = Nothing
                If name.EndsWith("]") AndAlso name.Contains("[") Then
                    font = name.Substring(name.LastIndexOf("["c) + 1).TrimEnd("]"c)
                    name = name.Substring(0, name.LastIndexOf("["c)).Trim()
                End If
                Dim ws = TryCast(sheet, Worksheet)
                Select Case key
                    Case "book" : book.Name = value
                    Case "sheet", "chart"
                        sheet = If(key = "sheet", CType(New Worksheet(book), SheetBase), New Chart(book))
                        book.Items.Add(sheet)
                        sheet.Name = value
                        If book.ActiveObj Is Nothing Then book.ActiveObj = sheet
                    Case "visible" : sheet.Visible = If(value = "hidden", XlSheetVisibility.xlSheetHidden, If(value = "veryhidden", XlSheetVisibility.xlSheetVeryHidden, XlSheetVisibility.xlSheetVisible))
                    Case "active" : book.ActiveObj = sheet
                    Case "protected" : ws.IsProtected = (value = "yes")
                    Case "selection" : ws.Sel = ws.Range(value)
                    Case "text", "number", "date"
                        Dim r = ws.Range(name)
                        ws.Store(Worksheet.Key(r.Row1, r.Col1)) = New Cell With {.FontName = font, .Value = If(value = "", Nothing,
                            If(key = "number", CObj(Double.Parse(value, Globalization.CultureInfo.InvariantCulture)),
                            If(key = "date", CObj(Date.Parse(value, Globalization.CultureInfo.InvariantCulture)), value)))}
                    Case Else
                        Dim i = Array.IndexOf(PageSetup.Keys, key), t = Array.IndexOf(ShapeKeys, key)
                        If i >= 0 Then
                            ws.PageSetup.Parts(i) = value
                        ElseIf t >= 0 Then
                            ws.Shapes.Items.Add(New Shape(ws) With {.Name = name, .Type = ShapeTypes(t), .Text = value, .FontName = font})
                        Else
                            Throw New FormatException(path & " line " & n & ": unknown keyword " & key)
                        End If
                End Select
            Next
            If book.Items.Count = 0 Then Throw New FormatException(path & ": no sheet")
            Return book
        End Function

        Friend Sub Write(book As Workbook, sb As Text.StringBuilder)
            sb.AppendLine("book: " & book.Name)
            For Each sheet In book.Items
                Dim ws = TryCast(sheet, Worksheet)
                sb.AppendLine(If(ws Is Nothing, "chart: ", "sheet: ") & sheet.Name)
                If sheet.Visible <> XlSheetVisibility.xlSheetVisible Then sb.AppendLine("visible: " & If(sheet.Visible = XlSheetVisibility.xlSheetHidden, "hidden", "veryhidden"))
                If sheet Is book.ActiveObj Then sb.AppendLine("active: yes")
                If ws Is Nothing Then Continue For
                If ws.IsProtected Then sb.AppendLine("protected: yes")
                sb.AppendLine("selection: " & ws.Sel.Address())
                For Each kv In ws.Store
                    Dim v = kv.Value.Value
                    If v Is Nothing AndAlso kv.Value.FontName Is Nothing Then Continue For
                    Dim addr = Range.ColumnName(CInt(kv.Key Mod Worksheet.MaxCols) + 1) & (kv.Key \ Worksheet.MaxCols + 1)
                    Dim text = If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture).Replace(" 00:00:00", ""), Cell.Display(v))
                    sb.AppendLine(If(TypeOf v Is Date, "date ", If(TypeOf v Is Double, "number ", "text ")) & addr & FontTag(kv.Value.FontName) & ": " & Escape(text))
                Next
                For Each s As Shape In ws.Shapes
                    sb.AppendLine(ShapeKeys(Array.IndexOf(ShapeTypes, s.Type)) & " " & s.Name & FontTag(s.FontName) & ": " & Escape(s.Text))
                Next
                For i = 0 To 5
                    If ws.PageSetup.Parts(i) <> "" Then sb.AppendLine(PageSetup.Keys(i) & ": " & Escape(ws.PageSetup.Parts(i)))
                Next
            Next
            sb.AppendLine()
        End Sub

        Private Function FontTag(font As String) As String
            Return If(font Is Nothing, "", " [" & font & "]")
        End Function

        ' Backslash, line feed, carriage return and tab are written \\, \n, \r and \t.
        Private Function Escape(s As String) As String
            Return s.Replace("\", "\\").Replace(vbLf, "\n").Replace(vbCr, "\r").Replace(vbTab, "\t")
        End Function

        Private Function Unescape(s As String) As String
            Dim sb As New Text.StringBuilder()
            Dim i = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i + 1 < s.Length Then
                    i += 1
                    sb.Append(If(s(i) = "n"c, vbLf, If(s(i) = "r"c, vbCr, If(s(i) = "t"c, vbTab, s(i).ToString()))))
                Else
                    sb.Append(s(i))
                End If
                i += 1
            End While
            Return sb.ToString()
        End Function
    End Module

End Namespace
