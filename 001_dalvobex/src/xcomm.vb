Option Strict On
Option Explicit On

Imports System.IO.Ports

Namespace Global.skwcomm4

    ''' <summary>
    ''' Serial port object of the device links: COM port number, settings "baud,parity,data,stop"
    ''' ("9600,e,8,1"), open/close, and raw bytes in and out, one character a byte. On Linux,
    ''' COMn is the device /dev/ttyS(n-1).
    ''' Mono's SerialPort sets the modem lines (ioctl TIOCMGET) when it opens a port, which a pty
    ''' rejects ("Inappropriate ioctl for device"). Such a port is opened through Mono's own serial
    ''' helper with the same settings and no modem lines; Fd is its handle while it is open so.
    ''' </summary>
    Public Class xcomm

        Public Enum HandshakeEnum
            None = 0
            comNone = 0
            RTS = 2
            RtsCts = 2
        End Enum

        Private ReadOnly Port As New SerialPort()
        Private xCommPort As Integer = 1
        Private xSettings As String = "9600,n,8,1"
        Private Fd As Integer = -1

        Private Declare Function open_serial Lib "MonoPosixHelper" (ByVal portName As String) As Integer
        Private Declare Function close_serial Lib "MonoPosixHelper" (ByVal fd As Integer) As Integer
        Private Declare Function set_attributes Lib "MonoPosixHelper" (ByVal fd As Integer, ByVal baudRate As Integer, ByVal parity As Parity, ByVal dataBits As Integer, ByVal stopBits As StopBits, ByVal handshake As Handshake) As Boolean
        Private Declare Function get_bytes_in_buffer Lib "MonoPosixHelper" (ByVal fd As Integer, ByVal input As Integer) As Integer
        Private Declare Function read_serial Lib "MonoPosixHelper" (ByVal fd As Integer, ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
        Private Declare Function write_serial Lib "MonoPosixHelper" (ByVal fd As Integer, ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer, ByVal timeout As Integer) As Integer

        ' A pty has no parity bits and at times refuses them (EINVAL): then it is set without.
        Private Function SetAttributes() As Boolean
            Return set_attributes(Fd, Port.BaudRate, Port.Parity, Port.DataBits, Port.StopBits, Port.Handshake) OrElse
                set_attributes(Fd, Port.BaudRate, Parity.None, Port.DataBits, Port.StopBits, Port.Handshake)
        End Function

        Public Property CommPort() As Integer
            Get
                Return xCommPort
            End Get
            Set(ByVal value As Integer)
                xCommPort = value
            End Set
        End Property

        Public Property Settings() As String
            Get
                Return xSettings
            End Get
            Set(ByVal value As String)
                Dim p() As String = Split(value, ",")
                If UBound(p) < 3 Then Err.Raise(380, "xcomm", "Invalid property value: " & value)
                Port.BaudRate = CInt(p(0))
                Select Case LCase(Trim(p(1)))
                    Case "e" : Port.Parity = Parity.Even
                    Case "o" : Port.Parity = Parity.Odd
                    Case "m" : Port.Parity = Parity.Mark
                    Case "s" : Port.Parity = Parity.Space
                    Case Else : Port.Parity = Parity.None
                End Select
                Port.DataBits = CInt(p(2))
                Select Case Trim(p(3))
                    Case "2" : Port.StopBits = StopBits.Two
                    Case "1.5" : Port.StopBits = StopBits.OnePointFive
                    Case Else : Port.StopBits = StopBits.One
                End Select
                xSettings = value
                If Fd >= 0 AndAlso Not SetAttributes() Then Throw New System.IO.IOException("COM" & xCommPort & ": " & value)
            End Set
        End Property

        Public Property Handshaking() As HandshakeEnum
            Get
                If Port.Handshake = Handshake.RequestToSend Then Return HandshakeEnum.RtsCts
                Return HandshakeEnum.None
            End Get
            Set(ByVal value As HandshakeEnum)
                If value = HandshakeEnum.RtsCts Then
                    Port.Handshake = Handshake.RequestToSend
                Else
                    Port.Handshake = Handshake.None
                End If
            End Set
        End Property

        Public Property DTREnable() As Boolean
            Get
                Return Port.DtrEnable
            End Get
            Set(ByVal value As Boolean)
                Port.DtrEnable = value
            End Set
        End Property

        Public Property RTSEnable() As Boolean
            Get
                Return Port.RtsEnable
            End Get
            Set(ByVal value As Boolean)
                Port.RtsEnable = value
            End Set
        End Property

        Public Property PortOpen() As Boolean
            Get
                Return Port.IsOpen OrElse Fd >= 0
            End Get
            Set(ByVal value As Boolean)
                If value = PortOpen Then Exit Property
                If value Then
                    If Environment.OSVersion.Platform = PlatformID.Unix Then
                        Port.PortName = "/dev/ttyS" & (xCommPort - 1)
                    Else
                        Port.PortName = "COM" & xCommPort
                    End If
                    Try
                        Port.Open()
                    Catch ex As System.IO.IOException When Environment.OSVersion.Platform = PlatformID.Unix
                        Fd = open_serial(Port.PortName)
                        If Fd >= 0 AndAlso SetAttributes() Then Exit Property
                        If Fd >= 0 Then close_serial(Fd)
                        Fd = -1
                        Throw
                    End Try
                ElseIf Fd >= 0 Then
                    close_serial(Fd)
                    Fd = -1
                Else
                    Port.Close()
                End If
            End Set
        End Property

        ''' <summary>Number of received bytes not yet read.</summary>
        Public ReadOnly Property InBufferCount() As Integer
            Get
                If Fd < 0 Then Return Port.BytesToRead
                Dim n As Integer = get_bytes_in_buffer(Fd, 1)
                If n < 0 Then Throw New System.IO.IOException("COM" & xCommPort & ": no input count")
                Return n
            End Get
        End Property

        ''' <summary>All received bytes, one character each.</summary>
        Public ReadOnly Property Input() As String
            Get
                Dim n As Integer = InBufferCount
                If n = 0 Then Return ""
                Dim b(n - 1) As Byte
                If Fd >= 0 Then n = read_serial(Fd, b, 0, n) Else n = Port.Read(b, 0, n)
                ' The helper's handle does not block: a read that finds nothing (the bytes counted
                ' were taken meanwhile by another thread on this port) gives -1.
                If n <= 0 Then Return ""
                Dim s As New System.Text.StringBuilder(n)
                For i As Integer = 0 To n - 1
                    s.Append(Chr(b(i)))
                Next
                Return s.ToString()
            End Get
        End Property

        ''' <summary>Sends the characters, one byte each.</summary>
        Public WriteOnly Property Output() As String
            Set(ByVal value As String)
                Dim b(Len(value) - 1) As Byte
                For i As Integer = 0 To Len(value) - 1
                    b(i) = CByte(Asc(value(i)) And &HFF)
                Next
                If Fd < 0 Then
                    Port.Write(b, 0, b.Length)
                ElseIf write_serial(Fd, b, 0, b.Length, Port.WriteTimeout) < 0 Then
                    Throw New System.IO.IOException("COM" & xCommPort & ": write failed")
                End If
            End Set
        End Property

    End Class

End Namespace
