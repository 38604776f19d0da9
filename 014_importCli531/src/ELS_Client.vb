' Lets a COM caller hand over a host application object, then creates and shows a form and records
' that form's window handle; call SetELS5AppObject before reading ClientHandle.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("27A64988-8722-4661-B3E7-4B78642DDD67"), _
 Microsoft.VisualBasic.ComClass("27A64988-8722-4661-B3E7-4B78642DDD67", "046657D9-EFCE-4687-9836-3F4F3C8E1CAF", "DE17BAD3-993C-4491-9FF5-68D4BDA2A7D3")> _
Public Class ELS_Client
    Public Const ClassId As String = "27A64988-8722-4661-B3E7-4B78642DDD67"
    Public Const InterfaceId As String = "046657D9-EFCE-4687-9836-3F4F3C8E1CAF"
    Public Const EventsId As String = "DE17BAD3-993C-4491-9FF5-68D4BDA2A7D3"

    Public Function SetELS5AppObject(ByVal ELS5AppObject As els5.ClientFunctions50) As Boolean
        ' If MainInit fails, the function returns False and stores neither the object nor the
        ' form.
        If Not MainInit() Then Exit Function
        ELS5App = ELS5AppObject
        client = New clientF
        client.Show()
        clntHandle = client.Handle()
        SetELS5AppObject = True
    End Function

    Public ReadOnly Property ClientHandle() As IntPtr
        Get
            ' Returns the handle stored by SetELS5AppObject.
            ClientHandle = clntHandle
        End Get
    End Property

End Class
