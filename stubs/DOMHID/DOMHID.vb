' Stand-in for DOMHID.dll, the USB HID link of the handhelds (vendor id 8801). It finds one
' handheld when the setting ELS5_USB_HID (environment, host:port of the device stand-in on this
' machine, stubs/devices) is given, and carries the bytes of its channel to and from there over
' TCP. DeviceComm has the serial-port surface that domcom5e uses on its USB_Object.
Option Strict On
Imports System.Net.Sockets

Public Class FindDevices

    Private ReadOnly Names As New List(Of String)
    Private ReadOnly Target As String

    Public Sub New(ByVal VendorId As Integer, ByVal ProductId As Integer)
        Target = Environment.GetEnvironmentVariable("ELS5_USB_HID")
        If Target <> "" Then Names.Add(String.Format("HID\VID_{0:X4}&PID_{1:X4}\1", VendorId, ProductId))
    End Sub

    Public Function GetFoundCount() As Integer
        Return Names.Count
    End Function

    Public Function GetFoundNames() As String()
        Return Names.ToArray()
    End Function

    Public Function OpenDevice(ByVal Index As Integer) As DeviceComm
        Dim p() As String = Target.Split(":"c)
        Return New DeviceComm(p(0), CInt(p(1)))
    End Function

End Class

Public Class DeviceComm

    Private ReadOnly Host As String
    Private ReadOnly Port As Integer
    Private Client As TcpClient

    Friend Sub New(ByVal h As String, ByVal p As Integer)
        Host = h : Port = p
        PortOpen = True
    End Sub

    Public Property PortOpen As Boolean
        Get
            Return Client IsNot Nothing
        End Get
        Set(ByVal value As Boolean)
            If value And Client Is Nothing Then Client = New TcpClient(Host, Port)
            If Not value Then Close()
        End Set
    End Property

    Public ReadOnly Property InBufferCount As Integer
        Get
            Return Client.Available
        End Get
    End Property

    ' One character a byte (the ANSI code, Chr/Asc), as the serial objects hand them.
    Public ReadOnly Property Input As String
        Get
            Dim b(Client.Available - 1) As Byte
            Dim n As Integer = Client.GetStream().Read(b, 0, b.Length)
            Return New String(b.Take(n).Select(Function(x) Chr(x)).ToArray())
        End Get
    End Property

    Public WriteOnly Property Output As String
        Set(ByVal value As String)
            Dim b() As Byte = value.Select(Function(c) CByte(Asc(c) And 255)).ToArray()
            Client.GetStream().Write(b, 0, b.Length)
        End Set
    End Property

    Public Sub Close()
        If Client IsNot Nothing Then Client.Close()
        Client = Nothing
    End Sub

End Class
