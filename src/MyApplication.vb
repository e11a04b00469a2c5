Namespace My
    ' Visual Basic's application framework starts the program with Form1 as its main form.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Check_LoTW_User.Form1
        End Sub
    End Class
End Namespace
