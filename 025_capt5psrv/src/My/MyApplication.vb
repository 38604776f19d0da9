' Connects application startup to the module. A failed MainInit cancels startup, and a second
' launch passes its argument to the running window, which is then retitled, cleared and reloaded.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Cancelling here keeps the form from opening when no file argument was given.
            If Not Global.capt5psrv.CAPTPSRV1.MainInit() Then e.Cancel = True
        End Sub

        Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            ' A call with anything other than exactly one argument is ignored, and the current
            ' content stays shown.
            If Not (e.CommandLine.Count = 1) Then Exit Sub
            Global.capt5psrv.CAPTPSRV1.CaptPSrv_LogFile = e.CommandLine(0)
            With My.Forms.captpsrvF
                If .WindowState = FormWindowState.Minimized Then
                    .WindowState = FormWindowState.Normal
                    Me.DoEvents()
                End If
                Global.capt5psrv.CAPTPSRV1.AppTitle = Format(Now, "H:mm:ss") & " - " & Format(Now, "dd.MM.yyyy") & " (Review: ELS5 PSRV)"
                .Text = Global.capt5psrv.CAPTPSRV1.AppTitle
                .rtText1.Clear()
            End With
            Global.capt5psrv.CAPTPSRV1.Load_KBildRTF()
        End Sub

    End Class
End Namespace
