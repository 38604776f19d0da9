<ComClass(ELS_Client.ClassId, ELS_Client.InterfaceId, ELS_Client.EventsId)> _
Public Class ELS_Client

#Region "COM GUIDs"
    Public Const ClassId As String = "AB07B5E6-E073-4861-9822-80E799FDD417"
    Public Const InterfaceId As String = "5E46C2EF-BD1D-4170-9494-A72C5F44D21C"
    Public Const EventsId As String = "0D314DE4-AE4E-4040-8EF2-D7E00160F710"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
    End Sub

    Function SetELS5AppObject(ByVal ELS5AppObject As els5.ClientFunctions50) As Boolean

        ' On startup failure, return before storing the host object or opening a window, so
        ' ClientHandle stays unchanged.
        If MainInit() = False Then Return False

        ELS5App = ELS5AppObject
        client = New clientF()
        client.Show()

        ' Taken after Show so the host embeds the window already shown.
        clntHandle = client.Handle

        Return True

    End Function


    ''' <summary>
    ''' Set only by a successful SetELS5AppObject call.
    ''' </summary>
    ReadOnly Property ClientHandle() As IntPtr
        Get
            Return clntHandle
        End Get
    End Property


End Class
