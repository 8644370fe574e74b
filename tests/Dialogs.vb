' Answers the dialogs that the program opens, as its user would: each InputBox gets the next of
' the answers, each MsgBox its OK; the message of each is kept in Shown, in order.
Friend Class Dialogs
    Implements IDisposable

    Friend ReadOnly Shown As New List(Of String)
    Private ReadOnly answers As Queue(Of String)
    Private stopped As Boolean

    Friend Sub New(ParamArray answers() As String)
        Me.answers = New Queue(Of String)(answers)
        Call New Thread(AddressOf Watch) With {.IsBackground = True}.Start()
    End Sub

    Private Sub Watch()
        Dim answered As New HashSet(Of Form)
        Do Until stopped
            Try
                For Each dialog In Application.OpenForms.Cast(Of Form)().ToArray()
                    If dialog.Modal AndAlso dialog.Visible AndAlso answered.Add(dialog) Then dialog.Invoke(Sub() Answer(dialog))
                Next
            Catch ex As InvalidOperationException  ' a form opened or closed meanwhile
            End Try
            Thread.Sleep(200)
        Loop
    End Sub

    Private Sub Answer(dialog As Form)
        Dim input = dialog.Controls.OfType(Of TextBox)().FirstOrDefault()
        If input Is Nothing Then
            Shown.Add(CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)))
        Else
            Shown.Add(dialog.Controls.OfType(Of Label)().First().Text)
            input.Text = If(answers.Count > 0, answers.Dequeue(), "")
        End If
        dialog.Controls.OfType(Of Button)().First().PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        stopped = True
    End Sub
End Class
