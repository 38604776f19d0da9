' Hooks application startup. The first launch runs MainInit and cancels startup when it returns
' False. A later launch hands its argument to the running instance, which resets the form and
' reloads the log file.
Namespace My

  Partial Friend Class MyApplication

    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
      If capt4clisrv.MainInit() = False Then e.Cancel = True
    End Sub

    Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
      'Es kann nur eine Instanz laufen. 

      If e.CommandLine.Count <> 1 Then
        'Anzahl ist falsch. mach nichts
      Else
        ' The single argument is used as given; MainInit strips quotes, but no quotes are removed
        ' here.
        capt4clisrv.CaptCliSrv_LogFile = e.CommandLine.Item(0)

        With Global.capt4clisrv.captclisrvF
          If (.WindowState = System.Windows.Forms.FormWindowState.Minimized) Then
            .WindowState = System.Windows.Forms.FormWindowState.Normal
            ' Lets the form process the restore before its contents change.
            DoEvents()
          End If
          capt4clisrv.AppTitle = Format(Now, "H:mm:ss") & " - " & Format(Now, "dd.MM.yyyy") & " (Review: ELS4 CLISRV)"
          .Text = capt4clisrv.AppTitle
          ' Clearing first means that if the load fails, the text box is left empty rather than
          ' showing the previous file.
          .rtText1.Clear()
        End With

        capt4clisrv.Load_KBildRTF()
      End If
    End Sub
  End Class


End Namespace
