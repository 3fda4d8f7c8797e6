' Test helper: answers the dialogs a ribbon click opens, since a modal dialog blocks the test.
' A Windows Forms timer walks Application.OpenForms; each modal form, as it is shown, gets the next
' answer in line (OnForm adds answers for a named form, modal or not), and its texts go into Seen.
' A modal form with no answer left is closed. 002's and 005's tests link this file.
Imports System.Windows.Forms

Public Class DialogAnswerer
    Implements IDisposable

    ''' <summary>Each dialog answered: its title, then the texts it shows.</summary>
    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly answers As Queue(Of Action(Of Form))
    Private ReadOnly named As New Dictionary(Of String, Action(Of Form))
    Private ReadOnly answered As New HashSet(Of Form)
    Private WithEvents timer As New Timer With {.Interval = 50}

    Public Sub New(ParamArray answers() As Action(Of Form))
        Me.answers = New Queue(Of Action(Of Form))(answers)
        timer.Start()
    End Sub

    ''' <summary>Clicks a ribbon control with these answers ready; gives what each dialog showed.</summary>
    Public Shared Function ClickAnswering(session As OfficeHost.Session, control As String, ParamArray answers() As Action(Of Form)) As List(Of String)
        Using answerer As New DialogAnswerer(answers)
            session.Click(control)
            Return answerer.Seen
        End Using
    End Function

    ''' <summary>Answers the form of this class name each time it is shown, modal or not.</summary>
    Public Sub OnForm(formName As String, answer As Action(Of Form))
        named(formName) = answer
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles timer.Tick
        Dim open As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
        answered.RemoveWhere(Function(f) Not open.Contains(f))
        For Each form As Form In open
            If answered.Contains(form) OrElse Not (form.Modal OrElse named.ContainsKey(form.Name)) Then Continue For
            answered.Add(form)
            Seen.Add(Describe(form))
            Try
                If named.ContainsKey(form.Name) Then
                    named(form.Name)(form)
                ElseIf answers.Count > 0 Then
                    answers.Dequeue()(form)
                Else
                    form.Close()
                End If
            Catch ex As Exception
                Seen.Add("answer failed: " & ex.Message)
                form.Close()
            End Try
        Next
    End Sub

    Private Shared Function Describe(form As Form) As String
        Dim texts As New List(Of String) From {form.Text}
        ' Mono's message box draws its text instead of holding it in a control.
        Dim field = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        If field IsNot Nothing Then texts.Add(CStr(field.GetValue(form)))
        For Each c As Control In All(Of Control)(form)
            If TypeOf c Is ListBox Then
                texts.Add(String.Join(", ", DirectCast(c, ListBox).Items.Cast(Of Object)()))
            ElseIf c.Text <> "" Then
                texts.Add(c.Text)
            End If
        Next
        Return String.Join(" | ", texts)
    End Function

    ''' <summary>Every control of type T on the form, nested ones included.</summary>
    Public Shared Function All(Of T As Control)(parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then found.Add(c)
            found.AddRange(All(Of T)(c))
        Next
        Return found
    End Function

    ''' <summary>Clicks the button whose text, without its access-key ampersand, is this text.</summary>
    Public Shared Function Click(text As String) As Action(Of Form)
        Return Sub(form) All(Of Button)(form).First(Function(b) b.Text.Replace("&", "").Trim() = text).PerformClick()
    End Function

    ''' <summary>Picks item index of the form's first list (list box or combo box), then clicks the button.</summary>
    Public Shared Function Choose(index As Integer, buttonText As String) As Action(Of Form)
        Return Sub(form)
                   Dim list As Control = All(Of Control)(form).First(Function(c) TypeOf c Is ListControl)
                   DirectCast(list, ListControl).SelectedIndex = index
                   Click(buttonText)(form)
               End Sub
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
