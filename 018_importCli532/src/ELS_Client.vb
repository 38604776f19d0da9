' COM-visible entry point that stores the host application object, creates and shows the client
' window, and exposes that window's handle through shared state in ELS_CLI_1.
Option Strict On
Option Explicit On
<Microsoft.VisualBasic.ComClass("344E404D-86A9-4343-9C2B-099FE9576435", "8628BBDB-84E9-4026-A5BA-91B86448E49D", "7AE5BDDE-BE40-4183-9B35-CC8865C39979")> _
Public Class ELS_Client

    Public Const ClassId As String = "344E404D-86A9-4343-9C2B-099FE9576435"
    Public Const InterfaceId As String = "8628BBDB-84E9-4026-A5BA-91B86448E49D"
    Public Const EventsId As String = "7AE5BDDE-BE40-4183-9B35-CC8865C39979"

    Public Function SetELS5AppObject(ByVal ELS5AppObject As els5.ClientFunctions50) As Boolean


        ' If initialization fails, return False before storing the host object or creating the
        ' window.
        If Not ELS_CLI_1.MainInit Then Return False

        ELS_CLI_1.ELS5App = ELS5AppObject

        ELS_CLI_1.client = New importCli532.clientF
        ELS_CLI_1.client.Show()

        ' The handle is captured after Show, and ClientHandle returns this cached value.
        ELS_CLI_1.clntHandle = ELS_CLI_1.client.Handle

        Return True


    End Function

    Public ReadOnly Property ClientHandle() As IntPtr
        Get
            Return ELS_CLI_1.clntHandle
        End Get
    End Property

End Class
