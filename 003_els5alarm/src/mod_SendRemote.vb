' Connects this alarm program to two kinds of remote receivers configured in the alarm INI file: a
' plain TCP host that gets one formatted text line per event, and an MKC-IONet I/O device that is
' read and switched over a binary TCP protocol. Initialize_SendDevice reads both INI sections
' through Build_SendDeviceMKC and Build_SendDevice into the module-level SendDeviceMKC and
' SendDevice records. Those records drive Send_RemoteHost, Initialize_MKC_IONet and
' Set_D_OUT_MKC_IONet. Every MKC call opens a fresh socket and runs Connect_MKC_IONet first. That
' call reloads the I/O definitions and the value image bValueData, which Send_D_OUT_MKC_IONet and
' CheckDataValues_MKC_IONet then depend on.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Net
Imports System.Net.Sockets

Module mod_SendRemote

    ''' <summary>
    ''' Table queried by Send_RemoteHost when SendWhat is "PN", reading its Feld1 column by StammNr.
    ''' </summary>
    Public Const TABLE_STAMMS As String = "quadalin.Stamms"

    Public Const MKC_IONET As String = "MKC-IONet"
    Private Const TCP_IP_ON_ALARM As String = "TCP_IP_ON_ALARM"
    Private Const TCP_IP_ON_ALARM_MKC As String = "TCP_IP_ON_ALARM_MKC"
    ''' <summary>
    ''' Milliseconds handed to xTimer1 before each receive loop, so every reply from the MKC device
    ''' has this long to arrive in full.
    ''' </summary>
    Private Const MKC_TIMEOUT As Integer = 8000

    ''' <summary>
    ''' Text-message settings filled by Build_SendDevice from the TCP_IP_ON_ALARM section. SendWhat
    ''' left empty means no valid configuration was read.
    ''' </summary>
    Public Structure SendDeviceType
        Dim SendWhat As String
        Dim SendLength As Integer
        Dim FormatLeft As Boolean
        Dim FormatZero As Boolean
        Dim IncludeDateTime As Boolean
        Dim IncludeDeviceID As Boolean
        Dim IncludeReaderNr As Boolean
        Dim SendReaderLength As Integer
        Dim FormatReaderLeft As Boolean
        Dim FormatReaderZero As Boolean
        Dim IncludeEventNr As Boolean
        Dim FieldSeparator As String
        Dim EndMessageWith As String
        Dim RemoteHost As String
        Dim RemotePort As Integer
        ''' <summary>
        ''' Gives the string fields empty-string values so later concatenation and comparisons in
        ''' Send_RemoteHost work on a freshly reset record.
        ''' </summary>
        Sub Initialize()
            Me.SendWhat = ""
            Me.FieldSeparator = ""
            Me.EndMessageWith = ""
            Me.RemoteHost = ""
        End Sub
    End Structure
    ''' <summary>
    ''' Connection settings for the MKC device. RemoteHost is cleared again by Build_SendDeviceMKC
    ''' when the port is missing or zero.
    ''' </summary>
    Public Structure SendDeviceMKCType
        Dim LocalHost As String
        Dim RemoteHost As String
        Dim RemotePort As Integer
        Sub Initialize()
            Me.LocalHost = ""
            Me.RemoteHost = ""
            Me.RemotePort = 0
        End Sub
    End Structure

    ''' <summary>
    ''' One I/O point from the device's definition packet. ValueOfs is a byte offset into
    ''' bValueData, and IO_Value is the value last copied from there by CheckDataValues_MKC_IONet.
    ''' </summary>
    Structure D_IO_DataStruct
        Dim id As Integer
        Dim rev As Integer
        Dim IO_Name As String
        Dim ValueOfs As Integer
        Dim IO_Value As Integer
    End Structure

    Public SendDevice As SendDeviceType
    Public SendDeviceMKC As SendDeviceMKCType
    ''' <summary>
    ''' Number of device numbers listed in the SendDevice key. sDevice holds them from index 1 to
    ''' this count.
    ''' </summary>
    Public SendDeviceAnz As Integer
    ''' <summary>
    ''' Auto-confirm delay in milliseconds: 0 when unset or "0", otherwise the INI seconds clamped
    ''' to 2..60 and multiplied by 1000.
    ''' </summary>
    Public AutoConfirmAlarm As Integer

    Public SendDeviceAnzMKC As Integer
    Public AutoConfirmAlarmMKC As Integer
    ''' <summary>
    ''' Digital outputs of the MKC device. D_OUT_cnt is also used outside the module to bound output
    ''' numbers, so both are public.
    ''' </summary>
    Public D_OUT_data() As D_IO_DataStruct
    Public D_OUT_cnt As Integer
    Private D_IN_data() As D_IO_DataStruct
    Private D_IO_data() As D_IO_DataStruct
    Private A_IN_data() As D_IO_DataStruct
    Private A_OUT_data() As D_IO_DataStruct
    ''' <summary>
    ''' Raw value image of the MKC device as received in the second handshake packet. It is sent
    ''' back unchanged except for edited output bytes when outputs are switched.
    ''' </summary>
    Dim bValueData() As Byte
    Dim D_IN_cnt As Integer
    Dim D_IO_cnt As Integer
    Dim A_IN_cnt As Integer
    Dim A_OUT_cnt As Integer
    ''' <summary>
    ''' Device numbers allowed to send, as trimmed strings; element 0 is a placeholder so the list
    ''' is 1-based.
    ''' </summary>
    Dim sDevice() As String
    ''' <summary>
    ''' Set when the SendDevice key is exactly "*", which makes Send_RemoteHost skip the device
    ''' filter.
    ''' </summary>
    Dim SendDeviceAll As Boolean

    ''' <summary>
    ''' Resets all MKC arrays and both settings records, then rebuilds whichever configuration has a
    ''' non-empty key. "@" is the default returned for a missing key, so it means "not configured".
    ''' </summary>
    Public Sub Initialize_SendDevice()
        Dim s As String

        D_IN_data = Nothing
        D_OUT_data = Nothing
        D_IO_data = Nothing
        A_IN_data = Nothing
        A_OUT_data = Nothing
        bValueData = Nothing

        SendDevice = Nothing
        SendDeviceMKC = Nothing

        ' The MKC section is enabled only by a RemoteHost key; the port and other keys are read
        ' inside Build_SendDeviceMKC.
        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "RemoteHost", "@")
        If s <> "@" AndAlso s <> "" Then
            SendDeviceMKC.Initialize()
            Build_SendDeviceMKC(s)
        End If

        ' The SendDevice key holds a comma-separated device list or "*", and its presence enables
        ' the text sender.
        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "SendDevice", "@")
        If s <> "@" AndAlso s <> "" Then
            SendDevice.Initialize()
            Build_SendDevice(s)
        End If
    End Sub

    ''' <summary>
    ''' Copies current values out of bValueData into every I/O table at each entry's ValueOfs.
    ''' Digital points take a single byte, analog points a DWORD via BufToDWORD. It must run after
    ''' bValueData has been filled, otherwise the offsets point into a missing or stale array.
    ''' </summary>
    Private Sub CheckDataValues_MKC_IONet()
        Dim i, bufofs As Integer

        If D_IN_cnt > 0 Then
            For i = 0 To D_IN_cnt - 1
                bufofs = D_IN_data(i).ValueOfs
                D_IN_data(i).IO_Value = bValueData(bufofs)
            Next

        End If
        If D_OUT_cnt > 0 Then
            For i = 0 To D_OUT_cnt - 1
                bufofs = D_OUT_data(i).ValueOfs
                D_OUT_data(i).IO_Value = bValueData(bufofs)
            Next

        End If
        If D_IO_cnt > 0 Then
            For i = 0 To D_IO_cnt - 1
                bufofs = D_IO_data(i).ValueOfs
                D_IO_data(i).IO_Value = bValueData(bufofs)
            Next

        End If
        If A_IN_cnt > 0 Then
            For i = 0 To A_IN_cnt - 1
                bufofs = A_IN_data(i).ValueOfs
                A_IN_data(i).IO_Value = BufToDWORD(bValueData, bufofs)
            Next

        End If
        If A_OUT_cnt > 0 Then
            For i = 0 To A_OUT_cnt - 1
                bufofs = A_OUT_data(i).ValueOfs
                A_OUT_data(i).IO_Value = BufToDWORD(bValueData, bufofs)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the MKC handshake on an unconnected socket and returns the device name, or "" if the
    ''' user declines after a failed ping. First a definition packet is read into rBuf, with header
    ''' bytes 0x30 0x00. Then a value packet is read into bValueData, with header bytes 0x30 0x01.
    ''' The definition packet is parsed into the five I/O tables, and their values are filled from
    ''' bValueData. Every protocol or timeout problem is reported with Err.Raise, so callers need an
    ''' error handler.
    ''' </summary>
    Private Function Connect_MKC_IONet(ByVal tcpClient As Socket, ByVal IsInit As Boolean) As String
        Dim NoOfBytesSent As Integer
        Dim NoOfBytesReceived As Integer
        Dim NoOfBytesAvailable As Integer


        Dim MyPing As System.Net.NetworkInformation.Ping = New System.Net.NetworkInformation.Ping
        Dim MyPingReply As System.Net.NetworkInformation.PingReply
        ' A 2000 ms ping tests reachability before the TCP connect, so an absent device is
        ' detected quickly.
        MyPingReply = MyPing.Send(SendDeviceMKC.RemoteHost, 2000)

        If MyPingReply.Status <> Net.NetworkInformation.IPStatus.Success Then
            ' In normal operation a failed ping is an error. Only during initialisation is the
            ' user asked whether to try connecting anyway.
            If Not IsInit Then
                Err.Raise(10000, , "<ping() timed out>")
            End If
            Dim txt As String
            txt = MKC_IONET & vbCrLf & vbCrLf & using1S("Ping(#) timed out.!", SendDeviceMKC.RemoteHost) & vbCrLf & "Continue anyway with connect().?"
            If MsgBox2(txt, vbYesNo Or vbQuestion Or vbDefaultButton2, "") <> vbYes Then
                Return ""
            End If
        End If

        tcpClient.Connect(SendDeviceMKC.RemoteHost, SendDeviceMKC.RemotePort)

        ' Fixed 512-byte buffer for the definition packet. The loop below stops when it is full,
        ' even if the declared length is larger.
        Dim rBuf(511) As Byte
        Dim cnt As Integer

        Dim TimeOut As Boolean
        TimeOut = False
        ' Starts the MKC_TIMEOUT timer. DoEvents keeps the UI responsive while the loop polls
        ' Available, and xTimer1(0, 2) reports expiry.
        xTimer1(MKC_TIMEOUT, 1)
        Do
            DoEvents(False)
            NoOfBytesAvailable = tcpClient.Available
            If NoOfBytesAvailable > 0 Then
                NoOfBytesReceived += tcpClient.Receive(rBuf, NoOfBytesReceived, rBuf.Length - NoOfBytesReceived, SocketFlags.None)
                ' The packet length is the word at offset 4, so at least 6 bytes are needed before
                ' it can be read. Reading stops once that length has arrived or the buffer is
                ' full.
                If NoOfBytesReceived >= 6 AndAlso (BufToWORD(rBuf, &H4) <= NoOfBytesReceived OrElse NoOfBytesReceived >= rBuf.Length) Then Exit Do
            End If
            If xTimer1(0, 2) Then
                TimeOut = True
                Exit Do
            End If
        Loop
        If TimeOut Then
            Err.Raise(10001, , "<receive() timeout>")
        End If

        ' Accepts the packet only when the type bytes are 0x30 0x00 and the declared length equals
        ' exactly what was read. A reply that overran 512 bytes therefore fails here.
        cnt = BufToWORD(rBuf, &H4)
        ' is data okay?
        If rBuf(&H0) <> &H30 OrElse rBuf(&H1) <> &H0 OrElse cnt <> NoOfBytesReceived Then
            Err.Raise(10002, , "<receive() data error>")
        End If

        ' The value packet has no size limit: bValueData is resized on each read to exactly the
        ' bytes received so far. This replaces any image kept from an earlier connection.
        NoOfBytesReceived = 0
        xTimer1(MKC_TIMEOUT, 1)
        Do
            DoEvents(False)
            NoOfBytesAvailable = tcpClient.Available
            If NoOfBytesAvailable > 0 Then
                ReDim Preserve bValueData(NoOfBytesReceived + NoOfBytesAvailable - 1)
                NoOfBytesReceived += tcpClient.Receive(bValueData, NoOfBytesReceived, NoOfBytesAvailable, SocketFlags.None)
                If NoOfBytesReceived >= 6 AndAlso BufToWORD(bValueData, &H4) <= NoOfBytesReceived Then Exit Do
            End If
            If xTimer1(0, 2) Then
                TimeOut = True
                Exit Do
            End If
        Loop
        If TimeOut Then
            Err.Raise(10003, , "<receive() timeout>")
        End If

        ' Anything under 8 bytes is rejected before the header is checked.
        If NoOfBytesReceived < 8 Then
            Err.Raise(10004, , "<receive() data error>")
        End If
        ' Value packet must carry type bytes 0x30 0x01 and its declared length must equal the
        ' received count.
        cnt = BufToWORD(bValueData, &H4)
        ' is data okay?
        If bValueData(&H0) <> &H30 OrElse bValueData(&H1) <> &H1 OrElse cnt <> NoOfBytesReceived Then
            Err.Raise(10005, , "<receive() data error>")
        End If


        ' The device name's size and offset are words at 0x08 and 0x0A of the definition packet.
        ' One byte less than the stored size is read.
        Dim ofsDeviceName, sizeDeviceName As Integer
        Dim deviceName As String
        ofsDeviceName = BufToWORD(rBuf, &HA)
        sizeDeviceName = BufToWORD(rBuf, &H8)
        deviceName = BufToSTRING(rBuf, ofsDeviceName, sizeDeviceName - 1)

        ' Five count/offset pairs follow from 0x0C to 0x1E, for digital in, digital out, digital
        ' in/out, analog in and analog out. Each offset points to a table of 2-byte pointers, one
        ' per element.
        D_IN_cnt = BufToWORD(rBuf, &HC)
        Dim ofsD_IN_AnzData As Integer
        ofsD_IN_AnzData = BufToWORD(rBuf, &HE)

        D_OUT_cnt = BufToWORD(rBuf, &H10)
        Dim ofsD_OUT_AnzData As Integer
        ofsD_OUT_AnzData = BufToWORD(rBuf, &H12)

        D_IO_cnt = BufToWORD(rBuf, &H14)
        Dim ofsD_IO_AnzData As Integer
        ofsD_IO_AnzData = BufToWORD(rBuf, &H16)

        A_IN_cnt = BufToWORD(rBuf, &H18)
        Dim ofsA_IN_AnzData As Integer
        ofsA_IN_AnzData = BufToWORD(rBuf, &H1A)

        A_OUT_cnt = BufToWORD(rBuf, &H1C)
        Dim ofsA_OUT_AnzData As Integer
        ofsA_OUT_AnzData = BufToWORD(rBuf, &H1E)


        Dim i, ofs, ofs2, sizeIOName, ofsIOName As Integer

        ' Each element starts at the offset given by its pointer. The element holds id and rev at
        ' +0 and +2, the name size and a name offset relative to the element at +8 and +A, and the
        ' value offset into bValueData at +C.
        If D_IN_cnt > 0 Then
            ReDim D_IN_data(D_IN_cnt - 1)

            ofs = ofsD_IN_AnzData
            For i = 0 To D_IN_cnt - 1
                ofs2 = BufToWORD(rBuf, ofs)

                D_IN_data(i).id = BufToWORD(rBuf, ofs2)
                D_IN_data(i).rev = BufToWORD(rBuf, ofs2 + 2)
                ' Every element of a group must carry that group's id: 0x3002 for digital in, then
                ' 0x3003 to 0x3006 for the later groups. A mismatch aborts the whole parse.
                If D_IN_data(i).id <> &H3002 Then
                    Err.Raise(10006, , "<data definition - data error 0x3002>")
                End If

                cnt = BufToWORD(rBuf, ofs2 + &H4) ' size of Element
                sizeIOName = BufToWORD(rBuf, ofs2 + &H8)
                ofsIOName = BufToWORD(rBuf, ofs2 + &HA)
                D_IN_data(i).IO_Name = BufToSTRING(rBuf, ofs2 + ofsIOName, sizeIOName - 1)
                D_IN_data(i).ValueOfs = BufToWORD(rBuf, ofs2 + &HC)

                ' Advances to the next 2-byte entry in the pointer table.
                ofs = ofs + 2
            Next
        End If

        ' Same element layout as the digital inputs, with id 0x3003.
        If D_OUT_cnt > 0 Then
            ReDim D_OUT_data(D_OUT_cnt - 1)

            ofs = ofsD_OUT_AnzData
            For i = 0 To D_OUT_cnt - 1
                ofs2 = BufToWORD(rBuf, ofs)

                D_OUT_data(i).id = BufToWORD(rBuf, ofs2)
                D_OUT_data(i).rev = BufToWORD(rBuf, ofs2 + 2)
                If D_OUT_data(i).id <> &H3003 Then
                    Err.Raise(10007, , "<data definition - data error 0x3003>")
                End If

                cnt = BufToWORD(rBuf, ofs2 + &H4) ' size of Element
                sizeIOName = BufToWORD(rBuf, ofs2 + &H8)
                ofsIOName = BufToWORD(rBuf, ofs2 + &HA)
                D_OUT_data(i).IO_Name = BufToSTRING(rBuf, ofs2 + ofsIOName, sizeIOName - 1)
                D_OUT_data(i).ValueOfs = BufToWORD(rBuf, ofs2 + &HC)

                ofs = ofs + 2
            Next
        End If

        ' Same layout, id 0x3004.
        If D_IO_cnt > 0 Then
            ReDim D_IO_data(D_IO_cnt - 1)

            ofs = ofsD_IO_AnzData
            For i = 0 To D_IO_cnt - 1
                ofs2 = BufToWORD(rBuf, ofs)

                D_IO_data(i).id = BufToWORD(rBuf, ofs2)
                D_IO_data(i).rev = BufToWORD(rBuf, ofs2 + 2)
                If D_IO_data(i).id <> &H3004 Then
                    Err.Raise(10008, , "<data definition - data error 0x3004>")
                End If

                cnt = BufToWORD(rBuf, ofs2 + &H4)
                sizeIOName = BufToWORD(rBuf, ofs2 + &H8)
                ofsIOName = BufToWORD(rBuf, ofs2 + &HA)
                D_IO_data(i).IO_Name = BufToSTRING(rBuf, ofs2 + ofsIOName, sizeIOName - 1)
                D_IO_data(i).ValueOfs = BufToWORD(rBuf, ofs2 + &HC)

                ofs = ofs + 2
            Next
        End If

        ' Same layout, id 0x3005. Values are read as DWORDs by CheckDataValues_MKC_IONet.
        If A_IN_cnt > 0 Then
            ReDim A_IN_data(A_IN_cnt - 1)

            ofs = ofsA_IN_AnzData
            For i = 0 To A_IN_cnt - 1
                ofs2 = BufToWORD(rBuf, ofs)

                A_IN_data(i).id = BufToWORD(rBuf, ofs2)
                A_IN_data(i).rev = BufToWORD(rBuf, ofs2 + 2)
                If A_IN_data(i).id <> &H3005 Then
                    Err.Raise(10009, , "<data definition - data error 0x3005>")
                End If

                cnt = BufToWORD(rBuf, ofs2 + &H4)
                sizeIOName = BufToWORD(rBuf, ofs2 + &H8)
                ofsIOName = BufToWORD(rBuf, ofs2 + &HA)
                A_IN_data(i).IO_Name = BufToSTRING(rBuf, ofs2 + ofsIOName, sizeIOName - 1)
                A_IN_data(i).ValueOfs = BufToWORD(rBuf, ofs2 + &HC)

                ofs = ofs + 2
            Next
        End If

        ' Same layout, id 0x3006.
        If A_OUT_cnt > 0 Then
            ReDim A_OUT_data(A_OUT_cnt - 1)

            ofs = ofsA_OUT_AnzData
            For i = 0 To A_OUT_cnt - 1
                ofs2 = BufToWORD(rBuf, ofs)

                A_OUT_data(i).id = BufToWORD(rBuf, ofs2)
                A_OUT_data(i).rev = BufToWORD(rBuf, ofs2 + 2)
                If A_OUT_data(i).id <> &H3006 Then
                    Err.Raise(10010, , "<data definition - data error 0x3006>")
                End If

                cnt = BufToWORD(rBuf, ofs2 + &H4)
                sizeIOName = BufToWORD(rBuf, ofs2 + &H8)
                ofsIOName = BufToWORD(rBuf, ofs2 + &HA)
                A_OUT_data(i).IO_Name = BufToSTRING(rBuf, ofs2 + ofsIOName, sizeIOName - 1)
                A_OUT_data(i).ValueOfs = BufToWORD(rBuf, ofs2 + &HC)

                ofs = ofs + 2
            Next
        End If

        ' Loads IO_Value for every parsed entry now that both packets are in memory.
        CheckDataValues_MKC_IONet()

        Erase rBuf
        Return deviceName
    End Function

    ''' <summary>
    ''' Startup check of the MKC device. It connects, switches off every digital output that is
    ''' currently on, and shows a summary of the device name and I/O counts. Any error is shown to
    ''' the user and logged, and the function then returns False.
    ''' </summary>
    Public Function Initialize_MKC_IONet() As Boolean
        On Error GoTo L1

        Dim tcpClient As Socket

        tcpClient = New Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)

        ' With a LocalHost address configured, the socket is bound to it with port 0, so the
        ' system picks the port but traffic leaves through that interface.
        If SendDeviceMKC.LocalHost <> "" Then
            Dim hostIPAddress As IPAddress = IPAddress.Parse(SendDeviceMKC.LocalHost)
            Dim hostIPEndpoint As IPEndPoint = New IPEndPoint(hostIPAddress, 0)

            tcpClient.Bind(hostIPEndpoint)
        End If

        Dim deviceName As String

        deviceName = Connect_MKC_IONet(tcpClient, True)

        Dim i As Integer, bufofs As Integer

        Dim SendOut As Boolean = False
        ' An output reads as on when its IO_Value is nonzero. Its value byte is set to 0, and the
        ' following byte is set to 1 to mark it changed. Only if at least one output was on is the
        ' image sent.
        For i = 0 To D_OUT_cnt - 1
            If D_OUT_data(i).IO_Value Then
                bufofs = D_OUT_data(i).ValueOfs
                bValueData(bufofs) = 0
                bValueData(bufofs + 1) = 1
                SendOut = True
            End If
        Next
        If SendOut Then
            Send_D_OUT_MKC_IONet(tcpClient)
        End If
        tcpClient.Close()
        tcpClient = Nothing

        ' An empty name means the user chose not to connect after the ping failed, so no summary
        ' is shown.
        If deviceName <> "" Then
            Dim txt As String
            txt = using1S("MKC #", AddChr34(deviceName))
            txt = txt & vbCrLf & using2S("IP-Address: # - Port: #", SendDeviceMKC.RemoteHost, SendDeviceMKC.RemotePort)
            txt = txt & vbCrLf & vbCrLf
            txt = txt & "Digital-IN = " & D_IN_cnt & ", Digital-OUT = " & D_OUT_cnt & ", Digital-IO = " & D_IO_cnt & vbCrLf
            txt = txt & "Analog-IN = " & A_IN_cnt & ", Analog-OUT = " & A_OUT_cnt
            MsgBox1(txt, vbInformation, "")
        End If
        Return True
' Reached through Resume L0 after an error. Resume Next here stops a failing Close on a broken
' socket from raising again.
L0:
        On Error Resume Next
        tcpClient.Close()
        tcpClient = Nothing
        Return False
L1:
        Dim nrErr As Integer
        Dim ErrMsg As String, ErrTxt As String
        ' Only the low 16 bits of the error number are shown. The module's own codes such as 10002
        ' are below 65536 and pass through unchanged.
        nrErr = (Err.Number And &HFFFF&)
        ErrMsg = Err.Description
        ErrTxt = MKC_IONET & vbCrLf
        ErrTxt = ErrTxt & "IP-Address: " & SendDeviceMKC.RemoteHost & " - Port: " & SendDeviceMKC.RemotePort & vbCrLf
        ErrTxt = ErrTxt & lg(46) & ": " & nrErr & " - " & ErrMsg
        MsgBox1(ErrTxt, vbExclamation, "")
        WriteDebugFile(ErrTxt)
        Resume L0
    End Function

    ''' <summary>
    ''' Sends the whole value image, including edited output bytes and change flags, on an
    ''' already-handshaken socket. It then waits for the device's reply image. The reply must have
    ''' the 0x30 0x01 header, a matching length and exactly the size of bValueData. It then replaces
    ''' bValueData, and IO_Value is refreshed from it.
    ''' </summary>
    Private Sub Send_D_OUT_MKC_IONet(ByVal tcpClient As Socket)
        Dim NoOfBytesSent As Integer
        Dim NoOfBytesReceived As Integer
        Dim NoOfBytesAvailable As Integer
        Dim rBuf() As Byte
        Dim cnt As Integer

        NoOfBytesSent = tcpClient.Send(bValueData, 0, bValueData.Length, SocketFlags.None)

        rBuf = Nothing
        Dim TimeOut As Boolean
        TimeOut = False
        xTimer1(MKC_TIMEOUT, 1)
        Do
            DoEvents(False)
            NoOfBytesAvailable = tcpClient.Available
            If NoOfBytesAvailable > 0 Then
                ' The reply buffer grows with each read, as in the handshake, and reading stops
                ' once the declared length at offset 4 has arrived.
                ReDim Preserve rBuf(NoOfBytesReceived + NoOfBytesAvailable - 1)
                NoOfBytesReceived += tcpClient.Receive(rBuf, NoOfBytesReceived, NoOfBytesAvailable, SocketFlags.None)
                If NoOfBytesReceived >= 6 AndAlso BufToWORD(rBuf, &H4) <= NoOfBytesReceived Then Exit Do
            End If
            If xTimer1(0, 2) Then
                TimeOut = True
                Exit Do
            End If
        Loop
        If TimeOut Then
            Err.Raise(10011, , "<receive() timeout>")
        End If

        If NoOfBytesReceived < 8 Then
            Err.Raise(10012, , "<receive() data error>")
        End If
        cnt = BufToWORD(rBuf, &H4)
        ' is data okay?
        If rBuf(&H0) <> &H30 OrElse rBuf(&H1) <> &H1 OrElse cnt <> NoOfBytesReceived Then
            Err.Raise(10013, , "<receive() data error>")
        End If
        ' A size mismatch is rejected so the copy below cannot leave the image partly old and
        ' partly new.
        If rBuf.Length <> bValueData.Length Then
            Err.Raise(10014, , "<receive() data error>")
        End If

        Array.Copy(rBuf, 0, bValueData, 0, bValueData.Length)

        CheckDataValues_MKC_IONet()
    End Sub

    ''' <summary>
    ''' Switches one digital output, numbered from 0, on or off over a new connection. Each call
    ''' repeats the full handshake, so the output list and values are always current. It returns
    ''' True both when the output was switched and when it already had the requested state. An
    ''' out-of-range number or any error returns False with the reason in TcpErrMsg.
    ''' </summary>
    Public Function Set_D_OUT_MKC_IONet(ByVal DOutNo As Integer, ByVal DOutSet As Boolean, ByRef TcpErrMsg As String) As Boolean
        On Error GoTo L1

        Dim tcpClient As Socket

        tcpClient = New Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)

        ' The range check comes after connecting because D_OUT_cnt is reloaded by the handshake.
        Connect_MKC_IONet(tcpClient, False)

        If DOutNo < 0 OrElse DOutNo >= D_OUT_cnt Then
            TcpErrMsg = using1I("<D-OUT: # not available>", DOutNo)
            tcpClient.Close()
            tcpClient = Nothing
            Return False
        End If

        Dim bufofs As Integer
        Dim ValGleich As Boolean

        bufofs = D_OUT_data(DOutNo).ValueOfs
        ValGleich = False
        ' Any nonzero value byte counts as on. The byte is only written, and ValGleich stays
        ' False, when the current state differs from the request.
        If DOutSet Then
            If bValueData(bufofs) Then
                ValGleich = True
            Else
                bValueData(bufofs) = 1
            End If
        Else
            If bValueData(bufofs) = 0 Then
                ValGleich = True
            Else
                bValueData(bufofs) = 0
            End If
        End If
        ' The byte after the value is set to 1 to flag this output as changed for the device.
        If Not ValGleich Then
            bValueData(bufofs + 1) = 1
            Send_D_OUT_MKC_IONet(tcpClient)
        End If
        tcpClient.Close()
        tcpClient = Nothing
        Return True
L0:
        On Error Resume Next
        tcpClient.Close()
        tcpClient = Nothing
        Return False
L1:
        Dim nrErr As Integer
        Dim ErrMsg As String
        nrErr = (Err.Number And &HFFFF&)
        ErrMsg = Err.Description
        TcpErrMsg = lg(46) & ": " & nrErr & " - " & ErrMsg
        WriteDebugFile(TcpErrMsg)
        Resume L0
    End Function


    ''' <summary>
    ''' Builds one text line for an alarm event and sends it over TCP to SendDevice.RemoteHost. It
    ''' returns False without a message when the SendWhat "PN" lookup reports an error. The socket
    ''' part runs under an error handler that puts the error number and text into TcpErrMsg.
    ''' </summary>
    Public Function Send_RemoteHost(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal erDatum As String, ByVal EreignisNr As Integer, ByVal EreignisText As String, _
                         ByVal EreignisInfo As String, ByVal KartenNr As String, ByVal LeserNr As String, ByRef TcpErrMsg As String) As Boolean
        Dim i As Integer, s As String
        Dim sDatum As String, sDevID As String, sReaderNr As String
        Dim sText As String, sEventNr As String
        Dim tr1 As String, tr2 As String, tr3 As String
        Dim sEndMsg As String, tr4 As String, tr5 As String
        Dim b As Boolean
        Dim bErr As Boolean
        Dim wSock As sylevio.xsock

        ' Unless "*" was configured, only device numbers listed in sDevice are sent. Others return
        ' False with the fixed marker string in TcpErrMsg.
        If SendDeviceAll Then
            ' Übertragung für alle Geräte
        Else
            ' nur die ausgewählten
            b = False
            For i = 1 To SendDeviceAnz
                If sDevice(i) = CStr(DeviceNr) Then
                    b = True
                    Exit For
                End If
            Next
            If Not b Then
                TcpErrMsg = "°°°°°°°°°°"
                Return False
            End If
        End If

        sDatum = "" : sDevID = "" : sReaderNr = "" : sEventNr = ""
        tr1 = "" : tr2 = "" : tr3 = "" : tr4 = ""
        sText = "" : s = ""
        ' SendWhat picks the payload: event text (merged with EreignisInfo through Format2 unless
        ' the marker string is passed), card number, EreignisInfo as a name, or Feld1 from the
        ' Stamms table. NA and PN send nothing when StammNr is 0 or less, and any other SendWhat
        ' leaves the payload empty.
        Select Case SendDevice.SendWhat
            Case "ER"
                ' Ereignismeldung senden
                If EreignisInfo = "°°°°°°°°°°" Then
                    sText = EreignisText
                Else
                    sText = Format2(EreignisText, EreignisInfo)
                End If
            Case "KA"   ' Kartennummer
                sText = KartenNr
            Case "NA"   ' Namen senden - allerdings kein Name aus der Tabelle "Stamms", sondern aus dem Ereignis !
                If StammNr > 0 Then
                    sText = EreignisInfo
                End If
            Case "PN"   ' Namen senden - aus Tabelle "Stamms" - Feld1
                If StammNr > 0 Then
                    sText = Get_Field(TABLE_STAMMS, "Feld1", "where StammNr=" & StammNr, bErr)
                    If bErr Then Return False
                End If
        End Select

        ' Auf Länge bringen
        If SendDevice.SendLength <> 0 Then
            ' Pads or cuts the payload to SendLength. Right-aligned versions keep the rightmost
            ' characters, left-aligned ones the leftmost, as the str0S family below shows.
            If SendDevice.FormatLeft Then
                If SendDevice.FormatZero Then
                    sText = str0SLeft(sText, SendDevice.SendLength)
                Else
                    sText = strSpaceSLeft(sText, SendDevice.SendLength)
                End If
            Else
                If SendDevice.FormatZero Then
                    sText = str0S(sText, SendDevice.SendLength)
                Else
                    sText = strSpaceS(sText, SendDevice.SendLength)
                End If
            End If
        End If

        ' Each optional field is followed by FieldSeparator. For example, with only IncludeEventNr
        ' set, separator ";", event 7 and text "Door", the line becomes the event number as
        ' formatted by str0 to 3 places, then ";Door", then EndMessageWith.
        tr5 = SendDevice.FieldSeparator
        If SendDevice.IncludeDateTime Then
            tr1 = tr5
            ' Only the first 16 characters of the passed date string are sent.
            sDatum = Mid(erDatum, 1, 16)
        End If
        If SendDevice.IncludeDeviceID Then
            tr2 = tr5
            sDevID = str0(DeviceNr, 5)
        End If
        If SendDevice.IncludeReaderNr Then
            tr3 = tr5
            ' Reader number is padded like the payload when SendReaderLength is nonzero, and sent
            ' as passed otherwise.
            i = SendDevice.SendReaderLength
            If i <> 0 Then
                If SendDevice.FormatReaderLeft Then
                    If SendDevice.FormatReaderZero Then
                        sReaderNr = str0SLeft(LeserNr, i)
                    Else
                        sReaderNr = strSpaceSLeft(LeserNr, i)
                    End If
                Else
                    If SendDevice.FormatReaderZero Then
                        sReaderNr = str0S(LeserNr, i)
                    Else
                        sReaderNr = strSpaceS(LeserNr, i)
                    End If
                End If
            Else
                sReaderNr = LeserNr
            End If
        End If
        If SendDevice.IncludeEventNr Then
            tr4 = tr5
            sEventNr = str0(EreignisNr, 3)
        End If
        ' tr5 is reused here for the terminator bytes built in Build_SendDevice.
        tr5 = SendDevice.EndMessageWith
        s = sDatum & tr1 & sDevID & tr2 & sReaderNr & tr3 & sEventNr & tr4 & sText & tr5

        ' The error handler is enabled only now, so failures before this point are not written to
        ' TcpErrMsg.
        On Error GoTo L1

        ' Opening the port connects (with 5-second timeouts), Output sends the line, and closing
        ' the port ends the connection, with one connection per message.
        wSock = New sylevio.xsock
        With wSock
            .xProtocol = sylevio.xsock.ProtocolEnum.TCP_NONBLOCK
            .ConnectTimeout = 5
            .ReceiveTimeout = 5
            .Settings = SendDevice.RemoteHost
            .CommPort = SendDevice.RemotePort
            .PortOpen = True
            .Output = s
            .PortOpen = False
        End With

        wSock.QueryUnload()
        wSock = Nothing

        Return True
' On error, returns the default False after releasing the socket object.
L0:
        On Error Resume Next
        wSock.QueryUnload()
        wSock = Nothing
        Exit Function
L1:
        Dim nrErr As Integer
        Dim ErrMsg As String
        nrErr = (Err.Number And &HFFFF&)
        ErrMsg = Err.Description
        TcpErrMsg = lg(46) & ": " & nrErr & " - " & ErrMsg
        WriteDebugFile(TcpErrMsg)
        Resume L0
    End Function


    ''' <summary>
    ''' Checks the license key stored in the TCP_IP_ON_ALARM section. It looks first under License_
    ''' followed by ANLAGEN_NR, then under Anlagen_Nr_ALT, and remembers which number matched. Only
    ''' an 8-character value is evaluated. Anything else returns False.
    ''' </summary>
    Public Function Check_TcpIpOnAlarm_IniFile() As Boolean
        Dim KeyCode As Boolean
        Dim s As String, s1 As String, s2 As String
        Dim li1 As Integer, x As Integer, y As Integer, z As Integer
        Dim tmpAnlagenNr As Integer

        tmpAnlagenNr = ANLAGEN_NR

        s1 = using1I("License_#", ANLAGEN_NR)
        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, s1, "@")
        If s = "@" Then
            s1 = using1I("License_#", Anlagen_Nr_ALT)
            s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, s1, "@")
            If s <> "@" Then
                tmpAnlagenNr = Anlagen_Nr_ALT
            End If
        End If

        ' The key is parsed as hex and XORed with two values derived from the matched number: a
        ' fixed hex constant plus the number, and a fixed hex string rotated left by the number
        ' Mod 8 (e.g. 10 rotates by 2). It is valid only when the result is exactly 1.
        If Len(s) = 8 Then
            li1 = valHexStrI(s)
            s1 = Hex(84)
            s2 = Hex(65)
            x = valHexStrI(s1 & s2 & "0000")
            x = x + tmpAnlagenNr
            y = tmpAnlagenNr Mod 8
            z = valHexStrI(RotateStringLeft("21972302", y))
            KeyCode = (Hex(li1 Xor x Xor z) = "1")
        End If
        Return KeyCode
    End Function

    ''' <summary>
    ''' Fills SendDeviceMKC from the MKC section. A missing or zero port clears RemoteHost and
    ''' beeps, leaving the device unconfigured, and SendDeviceAnzMKC stays unset.
    ''' </summary>
    Private Sub Build_SendDeviceMKC(ByVal RemoteHost As String)
        Dim s As String
        SendDeviceMKC.RemoteHost = LCase(RemoteHost)
        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "RemotePort", "@")
        If s = "@" Then
            SendDeviceMKC.RemoteHost = ""
            Beep()
            Exit Sub
        End If
        SendDeviceMKC.RemotePort = valI(s)
        If SendDeviceMKC.RemotePort = 0 Then
            SendDeviceMKC.RemoteHost = ""
            Beep()
            Exit Sub
        End If
        ' Same rule as AutoConfirmAlarm: e.g. "90" becomes 60000 ms, "1" becomes 2000 ms, and a
        ' missing key or "0" leaves 0.
        AutoConfirmAlarmMKC = 0
        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "AutoConfirmAlarm", "@")
        If s <> "@" AndAlso s <> "0" Then
            AutoConfirmAlarmMKC = valI(s)
            If AutoConfirmAlarmMKC > 60 Then
                AutoConfirmAlarmMKC = 60
            ElseIf AutoConfirmAlarmMKC < 2 Then
                AutoConfirmAlarmMKC = 2
            End If
            AutoConfirmAlarmMKC = AutoConfirmAlarmMKC * 1000
        End If

        SendDeviceMKC.LocalHost = ""
        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "LocalHost", "@")
        ' LocalHost is only accepted if its address, resolved through IP_FCT, equals one of the
        ' addresses Get_RemoteIP("", row) returns for rows 0 to 3. Otherwise it stays empty and
        ' the socket is not bound.
        If s <> "@" AndAlso s <> "" Then
            Dim ipFct As IP_FCT
            Dim RemoteIPAdd As String
            Dim LocalIPAdd As String
            Dim row As Integer

            ipFct = New IP_FCT
            RemoteIPAdd = ipFct.Get_RemoteIP(s, 0)
            If RemoteIPAdd <> "" Then
                LocalIPAdd = ""
                row = 0
                Do
                    LocalIPAdd = ipFct.Get_RemoteIP("", row)
                    If LocalIPAdd = "" Then
                        Exit Do
                    End If
                    If LocalIPAdd = RemoteIPAdd Then
                        SendDeviceMKC.LocalHost = RemoteIPAdd
                        Exit Do
                    End If
                    row += 1
                    If row > 3 Then
                        Exit Do
                    End If
                Loop
            End If

            ipFct = Nothing
        End If

        SetForegroundWindowIfOnOrOff = False
        ' A missing key is written back as "0" so the option appears in the INI file. Only "1"
        ' turns it on.
        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "SetForegroundWindowIfOnOrOff", "@")
        If s = "@" Then
            WriteIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "SetForegroundWindowIfOnOrOff", "0")
        Else
            SetForegroundWindowIfOnOrOff = (s = "1")
        End If

        ' Reached only with a valid host and port, marking one MKC device as configured.
        SendDeviceAnzMKC = 1
    End Sub

    ''' <summary>
    ''' Fills SendDevice from the TCP_IP_ON_ALARM section and builds the device filter from the
    ''' SendDevice list. An invalid SendWhat, or a missing host or port, beeps and stops early with
    ''' SendWhat empty, and then no device list is built.
    ''' </summary>
    Private Sub Build_SendDevice(ByVal SendDev As String)
        Dim i As Integer, s As String
        Dim sa() As String, anz As Integer

        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "SendWhat", "@")
        Select Case UCase(s)
            Case "ER", "KA", "NA", "PN"
                SendDevice.SendWhat = UCase(s)
            Case Else
                Beep()
                Exit Sub
        End Select

        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "RemoteHost", "@")
        If s = "@" Then
            SendDevice.SendWhat = ""
            Beep()
            Exit Sub
        End If
        SendDevice.RemoteHost = LCase(s)

        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "RemotePort", "@")
        If s = "@" Then
            SendDevice.SendWhat = ""
            SendDevice.RemoteHost = ""
            Beep()
            Exit Sub
        End If
        SendDevice.RemotePort = valI(s)
        If SendDevice.RemotePort = 0 Then
            SendDevice.SendWhat = ""
            SendDevice.RemoteHost = ""
            Beep()
            Exit Sub
        End If

        ' SendLength is clamped to 0..80, with 0 when unparsable. Alignment keys are read only for
        ' a positive length.
        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "SendLength", "@")
        If s <> "@" Then
            SendDevice.SendLength = StringToInt(s, 0, 0, 80)
        End If
        If SendDevice.SendLength > 0 Then
            s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "FormatLeft", "@")
            SendDevice.FormatLeft = (s = "1")

            s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "FormatZero", "@")
            SendDevice.FormatZero = (s = "1")
        End If


        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "IncludeDateTime", "@")
        SendDevice.IncludeDateTime = (s = "1")

        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "IncludeDeviceID", "@")
        SendDevice.IncludeDeviceID = (s = "1")

        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "IncludeReaderNr", "@")
        SendDevice.IncludeReaderNr = (s = "1")
        If SendDevice.IncludeReaderNr Then
            ' Reader length is clamped to 0..20 in the same way.
            s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "SendReaderLength", "@")
            If s <> "@" Then
                SendDevice.SendReaderLength = StringToInt(s, 0, 0, 20)
            End If
            If SendDevice.SendReaderLength > 0 Then
                s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "FormatReaderLeft", "@")
                SendDevice.FormatReaderLeft = (s = "1")

                s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "FormatReaderZero", "@")
                SendDevice.FormatReaderZero = (s = "1")
            End If
        End If


        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "IncludeEventNr", "@")
        SendDevice.IncludeEventNr = (s = "1")

        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "FieldSeparator", "@")
        If s <> "@" Then
            SendDevice.FieldSeparator = s
        End If

        ' EndMessageWith is a comma list of character codes, e.g. "13,10" gives CR followed by LF.
        ' Items that do not parse become 256 and are skipped. Codes above 256 are clamped to 256
        ' and also skipped, and negatives become 0.
        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "EndMessageWith", "@")
        If s <> "@" Then
            sa = Split(s, ",", -1, CompareMethod.Text)
            s = ""
            For i = 1 To UBound(sa) + 1
                If i = 1 Then
                    Dim iA As Integer
                    iA = StringToInt(sa(0), 256, 0, 256)
                    If iA <> 256 Then s = Chr(iA)
                Else
                    Dim iA As Integer
                    iA = StringToInt(sa(i - 1), 256, 0, 256)
                    If iA <> 256 Then s = s & Chr(iA)
                End If
                ' The record is updated on each pass, so after the loop it holds the full
                ' terminator.
                SendDevice.EndMessageWith = s
            Next
        End If

        AutoConfirmAlarm = 0
        s = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "AutoConfirmAlarm", "@")
        If s <> "@" AndAlso s <> "0" Then
            AutoConfirmAlarm = valI(s)
            If AutoConfirmAlarm > 60 Then
                AutoConfirmAlarm = 60
            ElseIf AutoConfirmAlarm < 2 Then
                AutoConfirmAlarm = 2
            End If
            AutoConfirmAlarm = AutoConfirmAlarm * 1000
        End If

        ' A lone "*" enables every device. Otherwise each trimmed entry goes into sDevice from
        ' index 1, e.g. "3, 7" gives "3" and "7".
        sa = Split(SendDev, ",", -1, CompareMethod.Text)
        anz = UBound(sa) + 1
        SendDeviceAnz = anz
        If anz = 1 And Trim(sa(0)) = "*" Then
            SendDeviceAll = True
            Exit Sub
        End If
        ReDim sDevice(anz)
        sDevice(0) = "<unused>"
        For i = 1 To anz
            sDevice(i) = Trim(sa(i - 1))
        Next
    End Sub

    ''' <summary>
    ''' Converts with CInt and falls back to DefaultValue on any conversion error. When MinValue and
    ''' MaxValue are both 0 the value is returned unclamped. Otherwise it is limited to the range,
    ''' e.g. "120" with 0..80 gives 80.
    ''' </summary>
    Private Function StringToInt(ByVal s As String, ByVal DefaultValue As Integer, ByVal MinValue As Integer, ByVal MaxValue As Integer) As Integer
        Dim i As Integer

        On Error GoTo L1
        i = CInt(s)
L0:
        If MinValue = 0 And MaxValue = 0 Then
            Return i
        Else
            Return MinI(MaxI(i, MinValue), MaxValue)
        End If
L1:
        i = DefaultValue
        Resume L0
    End Function

    ''' <summary>
    ''' Moves the first character to the end cnt times, e.g. "ABCD" by 1 gives "BCDA". A count
    ''' larger than the length simply wraps around.
    ''' </summary>
    Private Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String
        Dim s1 As String, s2 As String
        Dim i, l As Integer
        l = Len(s)
        If l = 0 Then
            Return ""
        ElseIf cnt = 0 Or l = 1 Then
            Return s
        End If
        s2 = s
        For i = 1 To cnt
            s1 = Mid(s2, 1, 1)
            s2 = Mid(s2, 2) & s1
        Next
        Return s2
    End Function


    ''' <summary>
    ''' Right-aligns with leading zeros and keeps the rightmost characters: "42" at 5 gives "00042",
    ''' "123456" at 4 gives "3456".
    ''' </summary>
    Private Function str0S(ByVal s As String, ByVal stellen As Integer) As String
        Dim ret As String
        ret = Right(StringS("0", stellen) & Trim(s), stellen)
        Return ret
    End Function

    ''' <summary>
    ''' Left-aligns with trailing zeros and keeps the leftmost characters: "42" at 5 gives "42000",
    ''' "123456" at 4 gives "1234".
    ''' </summary>
    Private Function str0SLeft(ByVal s As String, ByVal stellen As Integer) As String
        Dim ret As String
        ret = Left(Trim(s) & StringS("0", stellen), stellen)
        Return ret
    End Function

    ''' <summary>
    ''' Right-aligns with leading spaces, cutting from the left when the text is too long.
    ''' </summary>
    Private Function strSpaceS(ByVal s As String, ByVal stellen As Integer) As String
        Dim ret As String
        ret = Right(StringS(" ", stellen) & Trim(s), stellen)
        Return ret
    End Function

    ''' <summary>
    ''' Left-aligns with trailing spaces, cutting from the right when the text is too long.
    ''' </summary>
    Private Function strSpaceSLeft(ByVal s As String, ByVal stellen As Integer) As String
        Dim ret As String
        ret = Left(Trim(s) & StringS(" ", stellen), stellen)
        Return ret
    End Function

End Module
