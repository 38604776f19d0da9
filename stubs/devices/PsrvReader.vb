' Stand-in for a UDP Mifare device (domcom5e's types 26, 28, 48, 50 ...) that reports its events
' to els5psrv, the PSRV of its line (part of the device stand-in program, see NetManager.vb for its
' start). It answers domcom5e like the other devices (Dialogs.vb). A key presented at it (input line
' "key TT SSSSSSSS KT KKKKKKKK", Device.Present) goes out at once as its event dialog: 60 | length |
' packet counter | event counter | serial number 0 | event count 1 (low byte first), then the
' event: code and info (80 00: access, for a key the device keeps; 81 20: wrong key, access
' denied, for another; which els5 and the line read as events 128 and 147) | the time in seconds
' from 1970 (low byte first) | key type | key number | 3 bytes 0; from its type and serial number to
' the plant (01 + plant number), plain (2 zero bytes, then the CRC-16 low byte first), from
' 127.0.0.1 to els5psrv's UDP port (9600 + line number, on the address els5psrv binds).
' Start: an argument PSRV:TT:SSSSSSSS:address:port:plant of devices.exe, e.g.
'   PSRV:48:00001234:<els5psrv's address>:9601:00000007
Option Strict On
Imports System.Net
Imports System.Net.Sockets

Public Class PsrvReader
    Inherits Device

    Private Declare Function CRC16_DataOnTransponder Lib "vbntsvc.dll" (ByRef b As Byte, ByVal len As Integer) As Short

    Private ReadOnly Psrv As IPEndPoint
    Private ReadOnly Plant As UInteger
    Private Count As UInteger = 0

    ' Starts a device for each PSRV: argument and adds it to devs; returns the other arguments.
    Public Shared Function Start(ByVal args() As String, ByVal devs As List(Of Device)) As String()
        Dim mine As Func(Of String, Boolean) = Function(x) x.StartsWith("PSRV:", StringComparison.OrdinalIgnoreCase)
        For Each a As String In args.Where(mine)
            Dim p() As String = Split(a, ":")
            devs.Add(New PsrvReader(Convert.ToByte(p(1), 16), Convert.ToUInt32(p(2), 16), New IPEndPoint(IPAddress.Parse(p(3)), CInt(p(4))), Convert.ToUInt32(p(5), 16)))
        Next
        Return args.Where(Function(x) Not mine(x)).ToArray()
    End Function

    Private Sub New(ByVal t As Byte, ByVal s As UInteger, ByVal psrv As IPEndPoint, ByVal plant As UInteger)
        MyBase.New(t, s, "")
        Me.Psrv = psrv
        Me.Plant = plant
        Console.WriteLine("UDP device {0:X2}{1:X8}, PSRV {2}", t, s, psrv)
    End Sub

    Private Shared Function Le(ByVal v As UInteger) As Byte()
        Return BitConverter.GetBytes(v)
    End Function

    Private Shared Function Be(ByVal v As UInteger) As Byte()
        Return Le(v).Reverse().ToArray()
    End Function

    Public Overrides Sub Present(ByVal keyTyp As Byte, ByVal keyNr As UInteger)
        Dim p As New List(Of Byte) From {1}
        SyncLock Me
            Count += 1UI
            p.AddRange(Be(Plant)) : p.Add(Typ) : p.AddRange(Be(SNr)) : p.AddRange({0, 20, 30, &H60, 28})
            p.AddRange(Le(Count)) : p.AddRange(Le(Count)) : p.AddRange({0, 0}) : p.AddRange(Le(1))
            p.AddRange(If(Keys.Any(Function(k) k.Length > 4 AndAlso Be(keyNr).SequenceEqual(k.Skip(1).Take(4))), New Byte() {128, 0}, New Byte() {129, 32}))
            p.AddRange(Le(CUInt(DateTimeOffset.UtcNow.ToUnixTimeSeconds()))) : p.Add(keyTyp) : p.AddRange(Be(keyNr)) : p.AddRange({0, 0, 0, 0, 0})
        End SyncLock
        Dim b() As Byte = p.ToArray()
        Dim c As Integer = CRC16_DataOnTransponder(b(0), b.Length) And &HFFFF
        p.Add(CByte(c And 255)) : p.Add(CByte(c >> 8))
        Using u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            u.Send(p.ToArray(), p.Count, Psrv)
        End Using
        Console.WriteLine("{0:X2}{1:X8}: key {2:X2}/{3:X8} sent to {4}", Typ, SNr, keyTyp, keyNr, Psrv)
    End Sub

End Class
