' COM-visible entry point: SetELS5AppObject must succeed first, storing the ELS5 object, showing
' the client form and saving its window handle for ClientHandle.
Option Strict Off
Option Explicit On

Imports System

<ComClass(ELS_Client.ClassId, ELS_Client.InterfaceId, ELS_Client.EventsId)> Public Class ELS_Client

    ''' <summary>
    ''' These GUIDs fix the COM identities, so changing them breaks existing registrations.
    ''' </summary>
    Public Const ClassId As String = "00296F2C-0BF9-4780-AD7C-C0D5FE27703C"
    Public Const InterfaceId As String = "9C6E75C1-2015-4217-830C-657EE1C3E6F1"
    Public Const EventsId As String = "D8C2A19F-9C6A-4047-849B-1205F621D158"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function SetELS5AppObject(ByVal ELS5AppObject As els5.ClientFunctions50) As Boolean
        ' ELS5 knihovnu pouziva i klient pres toto
        Dim Init As Boolean

        ' If MainInit fails, nothing is stored or shown and the function returns False by default.
        Init = MainInit()

        If Init = True Then
            ELS5App = ELS5AppObject
            client = New clientF
            client.Show()
            clntHandle = client.Handle

            SetELS5AppObject = True
        End If

    End Function


    Public ReadOnly Property ClientHandle() As IntPtr
        Get
            ClientHandle = clntHandle
        End Get
    End Property
End Class
