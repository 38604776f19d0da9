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
            ' Timer2 polls the database only while the network is there; starting offline counts
            ' as a state change.
            ITT_MAIN.NetworkAvailable = My.Computer.Network.IsAvailable
            ITT_MAIN.NetworkStateChanged = Not ITT_MAIN.NetworkAvailable
        End Sub

        Private Sub MyApplication_NetworkAvailabilityChanged(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.Devices.NetworkAvailableEventArgs) Handles Me.NetworkAvailabilityChanged
            ITT_MAIN.NetworkAvailable = e.IsNetworkAvailable
            ITT_MAIN.NetworkStateChanged = True
        End Sub

    End Class
End Namespace
