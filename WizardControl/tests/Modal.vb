''' <summary>
''' Answers the modal boxes an action opens, so that no test waits on one: each answer in turn
''' gets the next modal form shown, and gives the result that closes it. Returns the boxes' titles.
''' </summary>
Public Module Modal

    Public Function Answering(ByVal action As Action, ByVal ParamArray answers() As Func(Of Form, DialogResult)) As String()
        Dim answered As New List(Of Form)
        Dim titles As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f))
                If box Is Nothing OrElse answered.Count = answers.Length Then Return
                answered.Add(box)
                titles.Add(box.Text)
                box.DialogResult = answers(answered.Count - 1)(box)
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return titles.ToArray()
    End Function

End Module
