Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Save_Cleaner.Form1
        End Sub
    End Class
End Namespace
