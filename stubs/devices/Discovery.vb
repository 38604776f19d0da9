' Stand-in for the UDP discovery of an ELS NetManager (beside NetManager.vb, which starts it on its port 19000): on
' 127.0.0.1, port 19001 (type C0) or 19011 (C1, RF NetManager), it answers the "V" broadcast with
' its type, serial number, version and label, and a "P" broadcast for its own type and serial
' number by taking the IP address, mask and gateway (H_ reads them back) and echoing them. Frames
' as over TCP (02 | LEN | AES blocks | CRC lo | CRC hi | 03) with the built-in key AES.Key(False);
' the reply carries the command letter in the other case. Anything else gets no answer.
Option Strict On
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module Discovery

    ' decode, frame and crc are NetManager's own frame helpers, setIp stores its IP parameters.
    Public Sub Start(ByVal typ As Byte, ByVal snr As UInteger, ByVal lock As Object, ByVal decode As Func(Of Byte(), String, Byte()), ByVal frame As Func(Of Byte(), String, Byte()), ByVal crc As Func(Of Byte(), Integer, Integer, Integer), ByVal setIp As Action(Of Byte()))
        Dim u As UdpClient
        Try
            u = New UdpClient(New IPEndPoint(IPAddress.Loopback, If(typ = &HC1, 19011, 19001)))
        Catch ex As SocketException
            Console.WriteLine("Discovery: {0}", ex.Message)
            Return
        End Try
        Dim key As String = New AES128().Key(False)
        Dim id() As Byte = {typ, CByte(snr >> 24), CByte((snr >> 16) And 255UI), CByte((snr >> 8) And 255UI), CByte(snr And 255UI)}
        Dim t As New Thread(Sub()
                                Do
                                    Dim ep As New IPEndPoint(IPAddress.Any, 0)
                                    Dim f() As Byte = u.Receive(ep)
                                    If f.Length < 21 OrElse f(0) <> 2 OrElse f(1) <> f.Length - 3 OrElse f(f.Length - 1) <> 3 OrElse (f.Length - 5) Mod 16 <> 0 Then Continue Do
                                    If crc(f, 2, f(1)) <> 0 Then Continue Do
                                    Dim reply() As Byte = Nothing
                                    SyncLock lock
                                        Dim d() As Byte = decode(f.Skip(2).Take(f.Length - 5).ToArray(), key)
                                        If d Is Nothing Then
                                        ElseIf d.Length = 1 AndAlso d(0) = Asc("V"c) Then
                                            reply = frame(New Byte() {Asc("v"c)}.Concat(id).Concat({1, 6}).Concat(Text.Encoding.ASCII.GetBytes("NETMANAGER ")).ToArray(), key)
                                        ElseIf d.Length = 18 AndAlso d(0) = Asc("P"c) AndAlso d.Skip(1).Take(5).SequenceEqual(id) Then
                                            setIp(d.Skip(6).ToArray())
                                            d(0) = Asc("p"c)
                                            reply = frame(d, key)
                                        End If
                                    End SyncLock
                                    If reply IsNot Nothing Then u.Send(reply, reply.Length, ep)
                                Loop
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

End Module
