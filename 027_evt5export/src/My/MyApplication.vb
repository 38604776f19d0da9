' Runs the export's MainInit at startup and cancels the application launch when it returns False.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            If Not evt5export.EVTEXPORT1.MainInit() Then
                e.Cancel = True
            End If
        End Sub

    End Class

End Namespace
