Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ZalriTia.IPConfigF
        End Sub

    End Class

End Namespace
