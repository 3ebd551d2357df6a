Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ThemeCopyWinForms.ThemeCopyWinForms
        End Sub
    End Class
End Namespace
