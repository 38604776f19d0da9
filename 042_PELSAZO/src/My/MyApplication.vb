' Routes the application's startup, network, unhandled-exception and shutdown events into shared
' state on PELSAZO1. Startup cancels the run when MainInit fails and records the network state. At
' shutdown, if a restart was requested, a batch file is written and launched to start the program
' again.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            If Not PELSAZO1.MainInit() Then
                e.Cancel = True
                Exit Sub
            End If
            PELSAZO1.NetworkAvailable = My.Computer.Network.IsAvailable
            ' The change flag starts True only when no network is available at startup.
            PELSAZO1.NetworkStateChanged = Not PELSAZO1.NetworkAvailable
        End Sub

        Private Sub MyApplication_NetworkAvailabilityChanged(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.Devices.NetworkAvailableEventArgs) Handles Me.NetworkAvailabilityChanged
            PELSAZO1.NetworkAvailable = e.IsNetworkAvailable
            PELSAZO1.NetworkStateChanged = True
        End Sub

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            PELSAZO1.RestartErrorMsg = e.Exception.Message
            ' Keeps the application running after the error, with the message saved for later use.
            e.ExitApplication = False
        End Sub

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
            If Not PELSAZO1.RestartRequired Then
                Exit Sub
            End If
            Dim batPath As String
            Dim fileNum As Integer = FreeFile()
            batPath = FUNCTIONS1.Add_BS(My.Application.Info.DirectoryPath)
            ' Errors while writing or launching the batch file are skipped rather than stopping
            ' shutdown.
            On Error Resume Next
            ' The batch file names sleepx.exe and pelsazo.exe without a path, so the current
            ' directory must be the program folder.
            ChDrive(batPath)
            ChDir(batPath)
            batPath &= "restart.bat"
            FileOpen(fileNum, batPath, OpenMode.Output, OpenAccess.Write, OpenShare.LockWrite, -1)
            PrintLine(fileNum, "@echo off")
            ' start /wait holds the batch file until sleepx.exe returns before the new instance
            ' starts.
            PrintLine(fileNum, "start /wait sleepx.exe 2")
            ' Carries the current command-line arguments over to the restarted instance.
            If Command() <> "" Then
                PrintLine(fileNum, "start pelsazo.exe " & Command())
            Else
                PrintLine(fileNum, "start pelsazo.exe")
            End If
            FileClose(fileNum)
            ' The path is quoted so folders with spaces work, and Wait False lets shutdown finish
            ' without waiting for the batch file.
            Shell(Chr(34) & batPath & Chr(34), AppWinStyle.MinimizedNoFocus, False, -1)
        End Sub

    End Class
End Namespace
