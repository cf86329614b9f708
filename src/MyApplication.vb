Namespace My

    ' The start: My.Application runs GARVEVEL_APP as the main form.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.RALNOLIN.GARVEVEL_APP
        End Sub

    End Class

End Namespace
