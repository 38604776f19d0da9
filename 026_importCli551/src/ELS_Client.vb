''' <summary>
''' Exposed through COM, it takes an ELS5 application object, creates and shows a clientF, and keeps
''' that object's handle for ClientHandle to return.
''' </summary>
<Microsoft.VisualBasic.ComClass("9A62299C-A42E-4709-81A1-B6FC20B60F9F", "F90E7770-D67E-4047-B602-4E19C4B8C769", "584D1614-831B-4438-B01D-22E2954EBFF8")> Public Class ELS_Client
    Public Const ClassId As String = "9A62299C-A42E-4709-81A1-B6FC20B60F9F"
    Public Const InterfaceId As String = "F90E7770-D67E-4047-B602-4E19C4B8C769"
    Public Const EventsId As String = "584D1614-831B-4438-B01D-22E2954EBFF8"

    Function SetELS5AppObject(ByVal ELS5AppObject As els5.ClientFunctions50) As Boolean
        ' When MainInit fails, nothing is stored, so ClientHandle keeps whatever value it held
        ' before.
        If Not MainInit() Then Return False
        ELS5App = ELS5AppObject
        client = New clientF
        client.Show()
        clntHandle = client.Handle
        Return True
    End Function

    ReadOnly Property ClientHandle() As IntPtr
        Get
            Return clntHandle
        End Get
    End Property

End Class
