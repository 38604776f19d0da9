Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ELS5PDAGateway.elspdaF
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            If Not Global.ELS5PDAGateway.ELSPDA.MainInit() Then e.Cancel = True
        End Sub

    End Class
End Namespace
