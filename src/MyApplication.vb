Namespace My
    ' The start: My.Application runs with Form1 as its main form.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            MainForm = Form1
        End Sub
    End Class
End Namespace
