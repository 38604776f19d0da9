Namespace My
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.belbeza.belbezaF
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' A failed MainInit cancels startup, so the main form is never shown.
            If Not ITT_MAIN.MainInit Then
                e.Cancel = True
            End If
        End Sub

    End Class
End Namespace
