' Stand-in for Excel's Range, Font, Shapes, Shape, TextFrame, Characters, TextEffectFormat and
' PageSetup (Microsoft.Office.Interop.Excel), over a worksheet held in memory.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel

    ' A rectangle of cells; For Each gives its cells one by one, row by row.
    Public Class Range
        Implements IEnumerable
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer

        Friend Sub New(sheet As Worksheet, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            Me.Sheet = sheet
            Me.Row1 = row1 : Me.Col1 = col1 : Me.Row2 = row2 : Me.Col2 = col2
        End Sub

        ' Overflows past Integer, as Excel 2007's Count does for a whole sheet.
        Public ReadOnly Property Count As Integer
            Get
                Return CInt(CLng(Row2 - Row1 + 1) * (Col2 - Col1 + 1))
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        ' The first cell's value; setting it sets every cell.
        Public Property Value As Object
            Get
                ' For a range of more than one cell this gives only the first cell's value, unlike
                ' Excel, which returns a two-dimensional array of all the values.
                Return Sheet.GetValue(Row1, Col1)
            End Get
            Set(v As Object)
                ForEachCell(Sub(r, c) Sheet.SetValue(r, c, v))
            End Set
        End Property

        Public ReadOnly Property Text As String
            Get
                ' Uses the first cell only; Excel gives Null for a range of several cells whose
                ' displayed texts differ.
                Return Cell.Display(Value)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Dim cell As Cell = Nothing
                Sheet.Store.TryGetValue(Worksheet.Key(Row1, Col1), cell)
                ' Reads only the first cell's font and gives Nothing for a cell that has none,
                ' unlike Excel, which reports the default font's name, or Null across cells of
                ' mixed fonts.
                Return New Font(If(cell Is Nothing, Nothing, cell.FontName), Sub(name) ForEachCell(Sub(r, c) Sheet.SetFont(r, c, name)))
            End Get
        End Property

        Public Function Address() As String
            Dim a = "$" & ColumnName(Col1) & "$" & Row1
            If Row1 = Row2 AndAlso Col1 = Col2 Then Return a
            Return a & ":$" & ColumnName(Col2) & "$" & Row2
        End Function

        Friend Shared Function ColumnName(col As Integer) As String
            Dim s = ""
            While col > 0
                s = ChrW(65 + (col - 1) Mod 26) & s
                col = (col - 1) \ 26
            End While
            Return s
        End Function

        Public Sub [Select]()
            ' Sets the sheet's selection even when the sheet is not active, and activates nothing;
            ' Excel raises an error when a range on an inactive sheet is selected.
            Sheet.Sel = Me
        End Sub

        ' Scrolls the window to the range; the stand-in has no window to scroll.
        Public Sub Show()
        End Sub

        Public Sub Copy()
            Sheet.Book.App.SetCutCopy(Me, False)
        End Sub

        Public Sub Cut()
            Sheet.Book.App.SetCutCopy(Me, True)
        End Sub

        Private Sub ForEachCell(action As Action(Of Integer, Integer))
            For r = Row1 To Row2
                For c = Col1 To Col2
                    action(r, c)
                Next
            Next
        End Sub

        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            For r = Row1 To Row2
                For c = Col1 To Col2
                    Yield New Range(Sheet, r, c, r, c)
                Next
            Next
        End Function
    End Class

    Public Class Font
        Private ReadOnly _name As String
        Private ReadOnly _setName As Action(Of String)

        Friend Sub New(name As String, setName As Action(Of String))
            _name = name
            _setName = setName
        End Sub

        Public Property Name As Object
            Get
                Return _name
            End Get
            Set(value As Object)
                _setName(CStr(value))
            End Set
        End Property
    End Class

    Public Class Shapes
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of Shape)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    ' A text box, autoshape, callout, WordArt (msoTextEffect) or picture: one text in one font.
    Public Class Shape
        Friend ReadOnly Sheet As Worksheet
        Friend Text As String = ""
        Friend FontName As String

        Friend Sub New(sheet As Worksheet)
            Me.Sheet = sheet
        End Sub

        Public Property Name As String
        Public Property Type As MsoShapeType

        Public ReadOnly Property TextFrame As TextFrame
            Get
                Return New TextFrame(Me)
            End Get
        End Property

        Public ReadOnly Property TextEffect As TextEffectFormat
            Get
                Return New TextEffectFormat(Me)
            End Get
        End Property

        Friend Sub SetText(value As String)
            Sheet.CheckWritable()
            Text = value
        End Sub

        Friend Sub SetFont(value As String)
            Sheet.CheckWritable()
            FontName = value
        End Sub
    End Class

    Public Class TextFrame
        Private ReadOnly Shape As Shape

        Friend Sub New(shape As Shape)
            Me.Shape = shape
        End Sub

        ' Characters from Start (1-based) for Length characters; with no arguments, all of them.
        Public Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            Return New Characters(Shape, If(Start Is Nothing, 1, CInt(Start)), If(Length Is Nothing, Integer.MaxValue \ 2, CInt(Length)))
        End Function
    End Class

    Public Class Characters
        Private ReadOnly Shape As Shape
        Private ReadOnly Start, Length As Integer

        Friend Sub New(shape As Shape, start As Integer, length As Integer)
            Me.Shape = shape
            Me.Start = start
            Me.Length = length
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Len(Text)
            End Get
        End Property

        ' Setting replaces these characters in the shape's text.
        Public Property Text As String
            Get
                Return Mid(Shape.Text, Start, Length)
            End Get
            Set(value As String)
                Shape.SetText(Left(Shape.Text, Start - 1) & value & Mid(Shape.Text, Start + Len(Text)))
            End Set
        End Property

        ' The shape's font (the stand-in keeps one font per shape).
        Public ReadOnly Property Font As Font
            Get
                ' Setting Name changes the font of the shape's whole text, where Excel changes
                ' only these characters.
                Return New Font(Shape.FontName, AddressOf Shape.SetFont)
            End Get
        End Property
    End Class

    Public Class TextEffectFormat
        Private ReadOnly Shape As Shape

        Friend Sub New(shape As Shape)
            Me.Shape = shape
        End Sub

        Public Property Text As String
            Get
                Return Shape.Text
            End Get
            Set(value As String)
                Shape.SetText(value)
            End Set
        End Property

        Public Property FontName As String
            Get
                Return Shape.FontName
            End Get
            Set(value As String)
                Shape.SetFont(value)
            End Set
        End Property
    End Class

    ' The six header and footer texts, as Excel keeps them (font codes such as &"Arial" included).
    Public Class PageSetup
        Friend ReadOnly Parts(5) As String
        Friend Shared ReadOnly Keys As String() = {"leftheader", "centerheader", "rightheader", "leftfooter", "centerfooter", "rightfooter"}

        Public Sub New()
            For i = 0 To 5
                Parts(i) = ""
            Next
        End Sub

        Public Property LeftHeader As String
            Get
                Return Parts(0)
            End Get
            Set(value As String)
                Parts(0) = value
            End Set
        End Property

        Public Property CenterHeader As String
            Get
                Return Parts(1)
            End Get
            Set(value As String)
                Parts(1) = value
            End Set
        End Property

        Public Property RightHeader As String
            Get
                Return Parts(2)
            End Get
            Set(value As String)
                Parts(2) = value
            End Set
        End Property

        Public Property LeftFooter As String
            Get
                Return Parts(3)
            End Get
            Set(value As String)
                Parts(3) = value
            End Set
        End Property

        Public Property CenterFooter As String
            Get
                Return Parts(4)
            End Get
            Set(value As String)
                Parts(4) = value
            End Set
        End Property

        Public Property RightFooter As String
            Get
                Return Parts(5)
            End Get
            Set(value As String)
                Parts(5) = value
            End Set
        End Property
    End Class

End Namespace
