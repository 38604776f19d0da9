Namespace My

    ' The start: AUFENTHALT1.MainInit (command line, atom, texts, database), then aufenthaltF.
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.aufenthalt5.aufenthaltF
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            If Not Global.aufenthalt5.AUFENTHALT1.MainInit() Then
                e.Cancel = True
            End If
        End Sub
    End Class
End Namespace
