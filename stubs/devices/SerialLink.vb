' Serial side of the device stand-in: the locks and readers on a serial line, as 042_PELSAZO
' reaches its device on COM A. The line is a pty, the free end of a socat pair whose other end
' stands for the COM port. Standard frames read from it (41 | type | SNr | cmd | LEN | ..., LEN
' unscrambled in byte 8) are answered by Device.vb as on a TCP line; bytes before a frame start
' are dropped. PRO frames are not served here. A handheld (04, 05) on the line answers the "A"
' that the PC sends alone before each frame with "a". A modem on the line (els5's modem devices 0A/0B)
' answers its Hayes commands: a printable line that starts with AT gets CONNECT when it dials (D),
' else OK; "+++" gets OK. Frames pass between them as on a line with no modem.
' Start: an argument of NetManager.vb that is a path, e.g. mono devices.exe 0 3F:00000042 /tmp/pelsazo-ttyS6
Option Strict On
Imports System.IO
Imports System.Threading

Public Module SerialLink

    Public Sub Start(ByVal path As String, ByVal devs As List(Of Device))
        Dim s As New FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Dim th As New Thread(Sub()
                                 Dim buf As New List(Of Byte)
                                 Dim b(511) As Byte
                                 Do
                                     Dim n As Integer = s.Read(b, 0, b.Length)
                                     If n <= 0 Then Exit Do
                                     buf.AddRange(b.Take(n))
                                     If buf.Count = 1 AndAlso buf(0) = &H41 AndAlso devs.Any(Function(d) d.Typ = 4 Or d.Typ = 5) Then
                                         buf.Clear()
                                         s.WriteByte(&H61) : s.Flush()
                                     End If
                                     Do
                                         While buf.Count > 0 AndAlso buf(0) <> &H41 AndAlso buf(0) <> &H61 AndAlso buf(0) <> &H2B
                                             buf.RemoveAt(0)
                                         End While
                                         Dim t As String = Text.Encoding.GetEncoding(28591).GetString(buf.ToArray())
                                         Dim e As Integer = t.IndexOf(vbCr)
                                         Dim l As String = If(e < 0, t, t.Substring(0, e))
                                         If t.StartsWith("+") Then
                                             If t = "+" OrElse t = "++" Then Exit Do
                                             buf.RemoveRange(0, If(t.StartsWith("+++"), 3, 1))
                                             If t.StartsWith("+++") Then Modem(s, "OK")
                                             Continue Do
                                         ElseIf (l.StartsWith("AT", StringComparison.OrdinalIgnoreCase) OrElse l.ToUpper() = "A") AndAlso l.All(Function(c) c >= " "c And c < ChrW(127)) Then
                                             If e < 0 Then Exit Do
                                             buf.RemoveRange(0, e + 1)
                                             Modem(s, If(l.Substring(2).ToUpper().Contains("D"), "CONNECT", "OK"))
                                             Continue Do
                                         End If
                                         While buf.Count > 0 AndAlso buf(0) <> &H41
                                             buf.RemoveAt(0)
                                         End While
                                         If buf.Count < 8 OrElse buf.Count < buf(7) + 10 Then Exit Do
                                         Dim f() As Byte = buf.Take(buf(7) + 10).ToArray()
                                         buf.RemoveRange(0, f.Length)
                                         Dim reply() As Byte = Nothing
                                         For Each d As Device In devs
                                             If reply Is Nothing Then reply = d.Answer(f)
                                         Next
                                         If reply IsNot Nothing Then s.Write(reply, 0, reply.Length) : s.Flush()
                                     Loop
                                 Loop
                             End Sub)
        th.IsBackground = True
        th.Start()
    End Sub

    Private Sub Modem(ByVal s As Stream, ByVal answer As String)
        Dim b() As Byte = Text.Encoding.ASCII.GetBytes(answer & vbCrLf)
        s.Write(b, 0, b.Length) : s.Flush()
    End Sub

End Module
