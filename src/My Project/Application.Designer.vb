Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.EldeBex.LpInstM.FormHello
        End Sub
    End Class
End Namespace
