Imports System.Reflection

''' <summary>
''' Answers the forms that open while an action runs, so that no test waits on one: an open modal
''' form gets the next answer as its DialogResult; when none is open, a new modeless one is closed.
''' </summary>
Friend Class Dialogs

    Private WithEvents ticker As New Timer With {.Interval = 50}
    Private ReadOnly answers As Queue(Of DialogResult)
    Private ReadOnly present As New List(Of Form)
    Private ReadOnly messages As New List(Of String)

    Private Sub New(ByVal answers() As DialogResult)
        Me.answers = New Queue(Of DialogResult)(answers)
        present.AddRange(Application.OpenForms.Cast(Of Form)())
    End Sub

    ''' <summary>
    ''' Runs action, answering what opens meanwhile (Cancel once the answers run out), and returns
    ''' the message of each form it answered: a message box's text, else the form's caption.
    ''' </summary>
    Public Shared Function Answer(ByVal action As Action, ByVal ParamArray answers() As DialogResult) As List(Of String)
        Dim dialogs As New Dialogs(answers)
        dialogs.ticker.Start()
        Try
            action()
        Finally
            dialogs.ticker.Stop()
        End Try
        Return dialogs.messages
    End Function

    Private Sub ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ticker.Tick
        Dim fresh As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not present.Contains(f)).ToList()
        Dim form As Form = If(fresh.FirstOrDefault(Function(f) f.Modal), fresh.FirstOrDefault())
        If form Is Nothing Then Return
        present.Add(form)
        Dim text As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        messages.Add(If(text Is Nothing, form.Text, CStr(text.GetValue(form))))
        If form.Modal Then
            form.DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.Cancel)
        Else
            form.Close()
        End If
    End Sub

End Class
