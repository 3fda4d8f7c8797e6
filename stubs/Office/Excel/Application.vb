' Stand-in for Excel's Application, Workbooks, Workbook, Window and the enumerations the add-in
' names (Microsoft.Office.Interop.Excel). Workbooks live in memory and load from the stand-in's
' text format (DocumentText.vb, stubs/README.md). OpenFile and ToText are the host's two calls.
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetHidden = 0
        xlSheetVeryHidden = 2
    End Enum

    Public Enum XlWindowState
        xlMaximized = -4137
        xlMinimized = -4140
        xlNormal = -4143
    End Enum

    Public Class Application
        Friend ActiveBook As Workbook
        ' The range last copied or cut, and the text it put on the clipboard (Excel's cut-copy mode).
        Friend CopySource As Range
        Friend CopyCut As Boolean
        Friend CopyText As String
        Private ReadOnly _workbooks As New Workbooks()
        Private _newBooks As Integer

        Public ReadOnly Property Version As String = "12.0"
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property WindowState As XlWindowState = XlWindowState.xlMaximized

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _workbooks
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return ActiveBook
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return If(ActiveBook Is Nothing, Nothing, ActiveBook.ActiveSheet)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return ActiveBook.Worksheets
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return If(ActiveBook Is Nothing, Nothing, New Window(Me))
            End Get
        End Property

        ' The active worksheet's selected range; on a chart sheet the chart itself.
        Public ReadOnly Property Selection As Object
            Get
                Dim ws = TryCast(ActiveSheet, Worksheet)
                Return If(ws Is Nothing, ActiveSheet, ws.Sel)
            End Get
        End Property

        ' Host call: opens a workbook file of the text format, as Workbooks.Open would, and makes it active.
        Public Function OpenFile(path As String) As Object
            Dim book = DocumentText.Load(Me, path)
            _workbooks.Items.Add(book)
            book.Activate()
            Return book
        End Function

        ' Host call: every open workbook in the text format.
        Public Function ToText() As String
            Dim sb As New System.Text.StringBuilder()
            For Each book As Workbook In _workbooks.Items
                DocumentText.Write(book, sb)
            Next
            Return sb.ToString()
        End Function

        ' A new empty workbook named as Excel names them (Book1, Book2, ...), made active.
        Friend Function NewBook() As Workbook
            _newBooks += 1
            Dim book As New Workbook(Me, "Book" & _newBooks)
            _workbooks.Items.Add(book)
            book.Activate()
            Return book
        End Function

        ' Copy and Cut put the range's text on the clipboard: cells joined by tabs, rows by CR LF.
        Friend Sub SetCutCopy(source As Range, cut As Boolean)
            Dim rows As New List(Of String)
            For r = source.Row1 To source.Row2
                Dim cols As New List(Of String)
                For c = source.Col1 To source.Col2
                    cols.Add(Cell.Display(source.Sheet.GetValue(r, c)))
                Next
                rows.Add(String.Join(vbTab, cols))
            Next
            CopyText = String.Join(vbCrLf, rows)
            CopySource = source
            CopyCut = cut
            If CopyText = "" Then
                Clipboard.Clear()
            Else
                Clipboard.SetText(CopyText)
            End If
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly Items As New List(Of Workbook)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
    End Class

    Public Class Workbook
        Friend ReadOnly App As Application
        Friend ReadOnly Items As New List(Of SheetBase)
        Friend ActiveObj As SheetBase

        Public Property Name As String

        Friend Sub New(app As Application, name As String)
            Me.App = app
            Me.Name = name
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(Me, True)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me, False)
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveObj
            End Get
        End Property

        Public Sub Activate()
            App.ActiveBook = Me
        End Sub
    End Class

    Public Class Window
        Private ReadOnly App As Application

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public ReadOnly Property RangeSelection As Range
            Get
                Dim ws = TryCast(App.ActiveSheet, Worksheet)
                Return If(ws Is Nothing, Nothing, ws.Sel)
            End Get
        End Property
    End Class

End Namespace
