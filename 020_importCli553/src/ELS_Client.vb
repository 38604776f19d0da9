<ComClass("F3CA9954-9BBE-44f0-85D2-5792BC5A5917", "0C9F96B7-5D86-4351-A451-F998CA439061", "0C6CD6F1-C135-4774-8D73-57A912DAB107")> _
Public Class ELS_Client

#Region "COM GUIDs"

    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "F3CA9954-9BBE-44f0-85D2-5792BC5A5917"
    Public Const InterfaceId As String = "0C9F96B7-5D86-4351-A451-F998CA439061"
    Public Const EventsId As String = "0C6CD6F1-C135-4774-8D73-57A912DAB107"

#End Region


    Function SetELS5AppObject(ByVal ELS5AppObject As els5.ClientFunctions50) As Boolean
        ' If MainInit fails, the app object is not stored, no window opens, and the host gets
        ' False.
        If MainInit() Then
            ELS5App = ELS5AppObject
            client = New clientF
            client.Show()

            ' The handle is read after Show, so ClientHandle reports a window only after a
            ' successful call.
            clntHandle = client.Handle
            Return True
        End If
        Return False
    End Function
    ReadOnly Property ClientHandle() As IntPtr
        Get
            Return clntHandle
        End Get
    End Property
End Class
