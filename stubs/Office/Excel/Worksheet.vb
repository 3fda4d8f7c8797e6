' Stand-in for Excel's Sheets, Worksheet and Chart (Microsoft.Office.Interop.Excel): a workbook's
' sheets in memory. A worksheet holds cells, shapes, its page setup, protection, visibility and
' its own selection; a chart sheet holds nothing a translation reads.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ' Sheets of a workbook; Worksheets is the same list without chart sheets.
    Public Class Sheets
        Private ReadOnly Book As Workbook
        Private ReadOnly OnlyWorksheets As Boolean

        Friend Sub New(book As Workbook, onlyWorksheets As Boolean)
            Me.Book = book
            Me.OnlyWorksheets = onlyWorksheets
        End Sub

        Private Function List() As List(Of SheetBase)
            Return Book.Items.Where(Function(s) Not OnlyWorksheets OrElse TypeOf s Is Worksheet).ToList()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List().Count
            End Get
        End Property

        ' 1-based index or sheet name.
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Dim items = List()
                If TypeOf Index Is String Then
                    Dim found = items.FirstOrDefault(Function(s) String.Equals(s.Name, Index, StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New COMException("Subscript out of range: " & CStr(Index))
                    Return found
                End If
                Return items(CInt(Index) - 1)
            End Get
        End Property

        ' A new worksheet before the active sheet, made active.
        Public Function Add() As Worksheet
            Dim ws As New Worksheet(Book)
            Dim n = 1
            While Book.Items.Any(Function(s) String.Equals(s.Name, "Sheet" & n, StringComparison.OrdinalIgnoreCase))
                n += 1
            End While
            ws.Name = "Sheet" & n
            Book.Items.Insert(Math.Max(0, Book.Items.IndexOf(Book.ActiveObj)), ws)
            ws.Activate()
            Return ws
        End Function

        ' With no destination Excel copies the sheets into a new workbook, which becomes active.
        Public Sub Copy()
            Dim nb = Book.App.NewBook()
            For Each s In List()
                Dim c = s.CloneTo(nb)
                If s Is Book.ActiveObj OrElse nb.ActiveObj Is Nothing Then nb.ActiveObj = c
            Next
        End Sub
    End Class

    ' What worksheets and chart sheets share (not a type of Excel's own).
    Public MustInherit Class SheetBase
        Friend Book As Workbook
        Private _name As String

        Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                If Book.Items.Any(Function(s) s IsNot Me AndAlso String.Equals(s.Name, value, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New COMException("Cannot rename a sheet to the same name as another sheet: " & value)
                End If
                _name = value
            End Set
        End Property

        ' A hidden sheet cannot be activated.
        Public Sub Activate()
            If Visible <> XlSheetVisibility.xlSheetVisible Then Throw New COMException("Activate method failed: the sheet is hidden")
            Book.ActiveObj = Me
            Book.Activate()
        End Sub

        ' Removes the sheet; when it was active, the next visible sheet becomes active.
        Public Sub Delete()
            Dim i = Book.Items.IndexOf(Me)
            Book.Items.Remove(Me)
            If Book.ActiveObj Is Me Then
                Book.ActiveObj = Book.Items.Skip(i).Concat(Book.Items.Take(i).Reverse()).FirstOrDefault(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible)
            End If
        End Sub

        Friend MustOverride Function CloneTo(book As Workbook) As SheetBase
    End Class

    Public Class Chart
        Inherits SheetBase

        Friend Sub New(book As Workbook)
            Me.Book = book
        End Sub

        Friend Overrides Function CloneTo(book As Workbook) As SheetBase
            Dim c As New Chart(book) With {.Visible = Visible}
            book.Items.Add(c)
            c.Name = Name
            Return c
        End Function
    End Class

    Public Class Worksheet
        Inherits SheetBase
        Friend Const MaxRows As Integer = 1048576, MaxCols As Integer = 16384
        ' Cells by (row - 1) * MaxCols + (column - 1), so they sort row by row.
        Friend ReadOnly Store As New SortedDictionary(Of Long, Cell)
        Friend Sel As Range
        Friend IsProtected As Boolean
        Private ReadOnly _shapes As New Shapes()
        Private ReadOnly _pageSetup As New PageSetup()

        Friend Sub New(book As Workbook)
            Me.Book = book
            Sel = New Range(Me, 1, 1, 1, 1)
        End Sub

        Public ReadOnly Property ProtectContents As Boolean
            Get
                Return IsProtected
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return _shapes
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return _pageSetup
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols)
            End Get
        End Property

        ' From the first to the last row and column that hold a value or a font; A1 when none do.
        Public ReadOnly Property UsedRange As Range
            Get
                If Store.Count = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Dim rows = Store.Keys.Select(Function(k) CInt(k \ MaxCols) + 1)
                Dim cols = Store.Keys.Select(Function(k) CInt(k Mod MaxCols) + 1)
                Return New Range(Me, rows.Min(), cols.Min(), rows.Max(), cols.Max())
            End Get
        End Property

        ' An address such as "A1", "$B$2:$C$5".
        Public ReadOnly Property Range(Cell1 As Object) As Range
            Get
                Dim parts = CStr(Cell1).Replace("$", "").ToUpperInvariant().Split(":"c)
                Dim a = ParseCell(parts(0)), b = ParseCell(parts(parts.Length - 1))
                Return New Range(Me, Math.Min(a.Item1, b.Item1), Math.Min(a.Item2, b.Item2), Math.Max(a.Item1, b.Item1), Math.Max(a.Item2, b.Item2))
            End Get
        End Property

        Private Shared Function ParseCell(s As String) As Tuple(Of Integer, Integer)
            Dim col = 0, i = 0
            While i < s.Length AndAlso Char.IsLetter(s(i))
                col = col * 26 + AscW(s(i)) - 64
                i += 1
            End While
            Dim row = Integer.Parse(s.Substring(i))
            If col < 1 OrElse col > MaxCols OrElse row < 1 OrElse row > MaxRows Then Throw New COMException("Bad cell address: " & s)
            Return Tuple.Create(row, col)
        End Function

        ' Pastes the clipboard at Destination's top-left cell (or the selection's): the copied
        ' cells with their fonts while the clipboard still holds what Copy or Cut put there (a cut
        ' empties its source), else the clipboard's text split at tabs and line breaks.
        Public Sub Paste(Optional Destination As Object = Nothing)
            Dim dest As Range = If(Destination, Sel)
            Dim app = Book.App
            Dim text = System.Windows.Forms.Clipboard.GetText()
            Dim src = app.CopySource
            If src IsNot Nothing AndAlso text = app.CopyText Then
                Dim copied As New List(Of Tuple(Of Integer, Integer, Cell))
                For r = src.Row1 To src.Row2
                    For c = src.Col1 To src.Col2
                        Dim cell As Cell = Nothing
                        If src.Sheet.Store.TryGetValue(Key(r, c), cell) Then copied.Add(Tuple.Create(r - src.Row1, c - src.Col1, cell))
                        If app.CopyCut Then src.Sheet.Store.Remove(Key(r, c))
                    Next
                Next
                For Each t In copied
                    Store(Key(dest.Row1 + t.Item1, dest.Col1 + t.Item2)) = New Cell With {.Value = t.Item3.Value, .FontName = t.Item3.FontName}
                Next
                If app.CopyCut Then app.CopySource = Nothing
            Else
                Dim lines = text.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
                For r = 0 To lines.Length - 1
                    Dim fields = lines(r).Split(CChar(vbTab))
                    For c = 0 To fields.Length - 1
                        SetValue(dest.Row1 + r, dest.Col1 + c, fields(c))
                    Next
                Next
            End If
        End Sub

        ' Copies the sheet before or after another, as "Name (2)", and activates the copy.
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim target As SheetBase = If(Before, After)
            Dim tb = target.Book, n = 2
            While tb.Items.Any(Function(s) String.Equals(s.Name, Name & " (" & n & ")", StringComparison.OrdinalIgnoreCase))
                n += 1
            End While
            Dim c = CType(CloneTo(tb, Name & " (" & n & ")"), Worksheet)
            tb.Items.Remove(c)
            tb.Items.Insert(tb.Items.IndexOf(target) + If(Before Is Nothing, 1, 0), c)
            c.Activate()
        End Sub

        Friend Overrides Function CloneTo(book As Workbook) As SheetBase
            Return CloneTo(book, Name)
        End Function

        Private Overloads Function CloneTo(book As Workbook, newName As String) As SheetBase
            Dim c As New Worksheet(book) With {.Visible = Visible, .IsProtected = IsProtected}
            book.Items.Add(c)
            c.Name = newName
            c.Sel = New Range(c, Sel.Row1, Sel.Col1, Sel.Row2, Sel.Col2)
            For Each kv In Store
                c.Store(kv.Key) = New Cell With {.Value = kv.Value.Value, .FontName = kv.Value.FontName}
            Next
            For Each s As Shape In _shapes
                c.Shapes.Items.Add(New Shape(c) With {.Name = s.Name, .Type = s.Type, .Text = s.Text, .FontName = s.FontName})
            Next
            Array.Copy(_pageSetup.Parts, c.PageSetup.Parts, 6)
            Return c
        End Function

        Friend Shared Function Key(row As Integer, col As Integer) As Long
            Return CLng(row - 1) * MaxCols + col - 1
        End Function

        Friend Function GetValue(row As Integer, col As Integer) As Object
            Dim cell As Cell = Nothing
            Return If(Store.TryGetValue(Key(row, col), cell), cell.Value, Nothing)
        End Function

        Private Function GetCell(row As Integer, col As Integer) As Cell
            CheckWritable()
            Dim cell As Cell = Nothing
            If Not Store.TryGetValue(Key(row, col), cell) Then
                cell = New Cell()
                Store(Key(row, col)) = cell
            End If
            Return cell
        End Function

        Friend Sub SetValue(row As Integer, col As Integer, value As Object)
            GetCell(row, col).Value = Cell.Parse(value)
        End Sub

        Friend Sub SetFont(row As Integer, col As Integer, name As String)
            GetCell(row, col).FontName = name
        End Sub

        ' Cells and shapes of a protected sheet are read-only.
        Friend Sub CheckWritable()
            If IsProtected Then Throw New COMException("The cell or chart is on a protected sheet and is read-only.")
        End Sub
    End Class

    ' One cell's content: Nothing, a String, a Double or a Date; and its font name, if set.
    Friend Class Cell
        Public Value As Object
        Public FontName As String

        ' The text Excel shows: numbers in general format, dates as yyyy/M/d.
        Friend Shared Function Display(value As Object) As String
            If TypeOf value Is Date Then
                Dim d = CDate(value)
                Return d.ToString(If(d.TimeOfDay = TimeSpan.Zero, "yyyy\/M\/d", "yyyy\/M\/d H:mm"), Globalization.CultureInfo.InvariantCulture)
            End If
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        ' A value as Excel stores it: text that reads as a number or a date becomes one, as when typed.
        Friend Shared Function Parse(value As Object) As Object
            If Not TypeOf value Is String Then Return If(value Is Nothing OrElse TypeOf value Is Date, value, CDbl(value))
            Dim s = CStr(value), d As Double, t As Date
            If s = "" Then Return Nothing
            If Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return d
            If Date.TryParseExact(s.Trim(), {"yyyy/M/d", "yyyy/M/d H:mm"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, t) Then Return t
            Return s
        End Function
    End Class

End Namespace
