Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.年間家計簿印刷.Form1
        End Sub
    End Class
End Namespace
