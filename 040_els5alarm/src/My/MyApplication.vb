' Hooks application startup and cancels it when ALARM1.MainInit returns False.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Startup fires before the startup form is created, so a False result ends the
            ' application before any form loads.
            If Not Global.els5alarm.ALARM1.MainInit() Then
                e.Cancel = True
            End If
        End Sub

    End Class

End Namespace
