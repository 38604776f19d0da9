' At startup runs IMPORT1.MainInit and cancels startup, ending the application, when it returns
' False.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            If Not Global.els5import.IMPORT1.MainInit() Then
                e.Cancel = True
            End If
        End Sub

    End Class
End Namespace
