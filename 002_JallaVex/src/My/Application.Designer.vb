Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.JallaVex.MainPanel
        End Sub

    End Class

End Namespace
