Namespace My

    ''' <summary>
    ''' The program's start: MainInit (ELS5_FCT) reads els5.ini and els5.lg from the exe's folder and
    ''' starts the database; loginF is the first form, and it stays hidden behind els5F after the
    ''' login until the program ends.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.els5.loginF
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            If Not MainInit(String.Join(" ", e.CommandLine)) Then e.Cancel = True
        End Sub

    End Class
End Namespace
