''' <summary>
''' Reads the TCP/IP-on-alarm settings from the alarm ini file into two module-level configurations,
''' one for sending a formatted alarm line to a remote host and one for an MKC IONet I/O device, and
''' then uses them. Initialize_SendDevice has to run first: it drops the cached I/O tables and calls
''' the two Build_ routines, which fill SendDevice, SendDeviceMKC, the auto-confirm times and the
''' list of device numbers. Send_RemoteHost checks that list, builds one line from the enabled
''' fields and writes it over a socket that it opens and closes for that one call.
''' Initialize_MKC_IONet and Set_D_OUT_MKC_IONet each open a new socket and call Connect_MKC_IONet,
''' which fills bValueData and the five point tables. They may then write the changed value block
''' back through Send_D_OUT_MKC_IONet, which replaces bValueData with the device's reply. Failures
''' inside the socket work are raised as numbered Err codes, which the public callers turn into
''' message text.
''' </summary>
Module mod_SendRemote

    ''' <summary>
    ''' Table read by the "PN" branch of Send_RemoteHost, which looks up Feld1 for the alarm's
    ''' StammNr.
    ''' </summary>
    Public Const TABLE_STAMMS = "quadalin.Stamms"
    ''' <summary>
    ''' Used as the title line of the MKC message boxes.
    ''' </summary>
    Public Const MKC_IONET = "MKC-IONet"
    ''' <summary>
    ''' Ini section for the plain remote-host sender that Build_SendDevice reads.
    ''' </summary>
    Private Const TCP_IP_ON_ALARM = "TCP_IP_ON_ALARM"
    ''' <summary>
    ''' Ini section for the MKC device that Build_SendDeviceMKC reads.
    ''' </summary>
    Private Const TCP_IP_ON_ALARM_MKC = "TCP_IP_ON_ALARM_MKC"
    ''' <summary>
    ''' Passed to xTimer1 before each polling receive loop; the loop ends with a timeout error when
    ''' that timer reports expiry.
    ''' </summary>
    Private Const MKC_TIMEOUT = 8000    '[8 sec]
    ''' <summary>
    ''' Settings of the remote-host sender, filled by Build_SendDevice and read field by field by
    ''' Send_RemoteHost when it assembles a message.
    ''' </summary>
    Public Structure SendDeviceType
        Public SendWhat As String
        ''' <summary>
        ''' Width of the info field. 0 means the field is sent unpadded; Build_SendDevice clamps it
        ''' to the range 0..80.
        ''' </summary>
        Public SendLength As Integer
        ''' <summary>
        ''' Together with FormatZero this picks one of the four pad helpers at the end of the
        ''' module: left or right aligned, with zero or space fill.
        ''' </summary>
        Public FormatLeft As Boolean
        Public FormatZero As Boolean
        Public IncludeDateTime As Boolean
        Public IncludeDeviceID As Boolean
        Public IncludeReaderNr As Boolean
        ''' <summary>
        ''' Width of the reader number, clamped to 0..20. At 0 the reader number is sent exactly as
        ''' it was passed in.
        ''' </summary>
        Public SendReaderLength As Integer
        Public FormatReaderLeft As Boolean
        Public FormatReaderZero As Boolean
        Public IncludeEventNr As Boolean
        Public FieldSeparator As String
        ''' <summary>
        ''' Built by Build_SendDevice from a comma list of character codes and appended after the
        ''' info field.
        ''' </summary>
        Public EndMessageWith As String
        Public RemoteHost As String
        Public RemotePort As Integer
        ''' <summary>
        ''' Only the strings are reset here. Numbers and flags keep whatever the surrounding New
        ''' left them at, so later "" comparisons on these strings work.
        ''' </summary>
        Public Sub Initialize()
            Me.SendWhat = ""
            Me.FieldSeparator = ""
            Me.EndMessageWith = ""
            Me.RemoteHost = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Connection data for the MKC device. Build_SendDeviceMKC clears RemoteHost again when no
    ''' valid port is configured.
    ''' </summary>
    Public Structure SendDeviceMKCType
        Public LocalHost As String
        Public RemoteHost As String
        Public RemotePort As Integer
        Public Sub Initialize()
            Me.LocalHost = ""
            Me.RemoteHost = ""
            Me.RemotePort = 0
        End Sub
    End Structure

    Public SendDevice As SendDeviceType
    Public SendDeviceMKC As SendDeviceMKCType
    ''' <summary>
    ''' Number of entries in the SendDevice ini list, which is also the upper bound of sDevice.
    ''' </summary>
    Public SendDeviceAnz As Integer
    ''' <summary>
    ''' Auto-confirm time in milliseconds, between 2000 and 60000, or 0 when it is not configured or
    ''' set to "0".
    ''' </summary>
    Public AutoConfirmAlarm As Integer
    ''' <summary>
    ''' Set to 1 only at the end of Build_SendDeviceMKC, which is reached only after a non-zero port
    ''' has been read.
    ''' </summary>
    Public SendDeviceAnzMKC As Integer
    Public AutoConfirmAlarmMKC As Integer

    ''' <summary>
    ''' Digital-output points from the last MKC connect. Set_D_OUT_MKC_IONet uses the DOutNo
    ''' argument directly as an index here.
    ''' </summary>
    Public D_OUT_data() As D_IO_DataStruct
    Public D_OUT_cnt As Integer


    ''' <summary>
    ''' One I/O point from the device's definition telegram. ValueOfs is the byte offset of the
    ''' point's value inside bValueData, and IO_Value is refreshed from there by
    ''' CheckDataValues_MKC_IONet.
    ''' </summary>
    Public Structure D_IO_DataStruct
        Public id As Integer
        Public rev As Integer
        Public IO_Name As String
        Public ValueOfs As Integer
        Public IO_Value As Integer
    End Structure

    Private D_IN_data() As D_IO_DataStruct
    Private D_IO_data() As D_IO_DataStruct
    Private A_IN_data() As D_IO_DataStruct
    Private A_OUT_data() As D_IO_DataStruct
    ''' <summary>
    ''' Raw value telegram from the device. It is also sent back whole when outputs change, so its
    ''' length and layout must stay exactly as received.
    ''' </summary>
    Private bValueData() As Byte
    Private D_IN_cnt As Integer
    Private D_IO_cnt As Integer
    Private A_IN_cnt As Integer
    Private A_OUT_cnt As Integer
    ''' <summary>
    ''' Device numbers from the SendDevice list, 1-based. Index 0 only holds a placeholder.
    ''' </summary>
    Private sDevice() As String
    ''' <summary>
    ''' True when the SendDevice list is the single entry "*", which lets every DeviceNr through in
    ''' Send_RemoteHost.
    ''' </summary>
    Private SendDeviceAll As Boolean

    ''' <summary>
    ''' A key that is missing makes SearchIniString return the "@" default given here. A missing key
    ''' and an empty value both leave the matching configuration at its New state, so the sender it
    ''' feeds stays unconfigured.
    ''' </summary>
    Public Sub Initialize_SendDevice()
        D_IN_data = Nothing
        D_OUT_data = Nothing
        D_IO_data = Nothing
        A_IN_data = Nothing
        A_OUT_data = Nothing
        bValueData = Nothing
        SendDevice = New SendDeviceType()
        SendDeviceMKC = New SendDeviceMKCType()
        Dim sSendDevice As String = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "RemoteHost", "@")
        If sSendDevice <> "@" AndAlso sSendDevice <> "" Then
            SendDeviceMKC.Initialize()
            Build_SendDeviceMKC(sSendDevice)
        End If
        sSendDevice = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "SendDevice", "@")
        If sSendDevice <> "@" AndAlso sSendDevice <> "" Then
            SendDevice.Initialize()
            Build_SendDevice(sSendDevice)
        End If
    End Sub

    ''' <summary>
    ''' Copies every point's current value out of bValueData. Digital kinds take the single byte at
    ''' ValueOfs, and analog kinds take a DWORD starting at ValueOfs through BufToDWORD. It must
    ''' only run when bValueData and the tables come from the same device exchange, because a
    ''' ValueOfs beyond the buffer throws.
    ''' </summary>
    Private Sub CheckDataValues_MKC_IONet()
        Dim i As Integer, ValueOfs As Integer
        If D_IN_cnt > 0 Then
            For i = 0 To D_IN_cnt - 1
                ValueOfs = D_IN_data(i).ValueOfs
                D_IN_data(i).IO_Value = bValueData(ValueOfs)
            Next
        End If
        If D_OUT_cnt > 0 Then
            For i = 0 To D_OUT_cnt - 1
                ValueOfs = D_OUT_data(i).ValueOfs
                D_OUT_data(i).IO_Value = bValueData(ValueOfs)
            Next
        End If
        If D_IO_cnt > 0 Then
            For i = 0 To D_IO_cnt - 1
                ValueOfs = D_IO_data(i).ValueOfs
                D_IO_data(i).IO_Value = bValueData(ValueOfs)
            Next
        End If
        If A_IN_cnt > 0 Then
            For i = 0 To A_IN_cnt - 1
                ValueOfs = A_IN_data(i).ValueOfs
                A_IN_data(i).IO_Value = BufToDWORD(bValueData, ValueOfs)
            Next
        End If
        If A_OUT_cnt > 0 Then
            For i = 0 To A_OUT_cnt - 1
                ValueOfs = A_OUT_data(i).ValueOfs
                A_OUT_data(i).IO_Value = BufToDWORD(bValueData, ValueOfs)
            Next
        End If
    End Sub
    'Return Value
    '   = "" - connect cancelled after failed ping
    '   <> "" - MKC-Name
    Private Function Connect_MKC_IONet(ByVal tcpClient As System.Net.Sockets.Socket, ByVal IsInit As Boolean) As String
        Dim iData, wData As Integer
        Dim iOfs As Integer, ofsData As Integer, ofsMKC_Name As Integer
        Dim cId, cRev, cLen, cNameDef, cValueDef, cNameLen, cNameOfs As Integer
        Dim RxData() As Byte, BentDone As Boolean, index As Integer
        Dim sMKC_Name As String, RX_avail As Integer, RX_bytes As Integer
        Dim myPing As New System.Net.NetworkInformation.Ping()
        ' The ping has a 2000 ms limit and runs before any connect attempt.
        Dim myReply As System.Net.NetworkInformation.PingReply = myPing.Send(SendDeviceMKC.RemoteHost, 2000)
        myPing = Nothing
        If myReply.Status <> Net.NetworkInformation.IPStatus.Success Then
            ' From Set_D_OUT_MKC_IONet (IsInit False) a failed ping is an immediate error with no
            ' dialog. During initialisation the user may choose to connect anyway. Answering
            ' anything but Yes returns "", which makes Initialize_MKC_IONet skip its summary box.
            If Not IsInit Then
                Err.Raise(10000, , "<ping() timed out>")
            End If
            Dim TitleInfo1 As String = MKC_IONET & vbNewLine & vbNewLine
            TitleInfo1 &= USINGX.using1S("Ping(#) timed out.!", SendDeviceMKC.RemoteHost) & vbNewLine
            TitleInfo1 &= "Continue anyway with connect().?"
            Dim resp = MsgBox2(TitleInfo1, vbQuestion Or vbYesNo Or vbDefaultButton2, "")
            If resp <> MsgBoxResult.Yes Then Return ""
        End If

        Call tcpClient.Connect(SendDeviceMKC.RemoteHost, SendDeviceMKC.RemotePort)
        ' The whole definition telegram has to fit in these 512 bytes; the loop below also stops
        ' once the buffer is full.
        ReDim RxData(512 - 1)
        BentDone = False
        RX_bytes = 0
        ' Arms the timeout that is polled with xTimer1(0, 2) inside the loop; expiry sets
        ' BentDone.
        xTimer1(MKC_TIMEOUT, 1)
        Do
            ' The loop polls Available rather than blocking in Receive, and DoEvents keeps the UI
            ' responsive while it waits.
            DoEvents(False)
            RX_avail = tcpClient.Available
            If RX_avail > 0 Then
                RX_bytes += tcpClient.Receive(RxData, RX_bytes, RxData.Length - RX_bytes, System.Net.Sockets.SocketFlags.None)
                ' At least 6 bytes are needed before the length word at offset 4 can be read. The
                ' loop exits once that length has arrived or the buffer is full. For example, with
                ' a length word of 300 the loop exits as soon as RX_bytes reaches 300.
                If RX_bytes >= 6 AndAlso (BufToWORD(RxData, 4) <= RX_bytes OrElse RX_bytes >= RxData.Length) Then Exit Do
            End If
            If xTimer1(0, 2) Then
                BentDone = True
                Exit Do
            End If
        Loop
        If BentDone Then
            Err.Raise(10001, , "<receive() timeout>")
        End If
        wData = BufToWORD(RxData, 4)
        ' The length word must match the byte count exactly, so surplus bytes beyond the declared
        ' length also count as a data error.
        If RxData(0) <> 48 OrElse RxData(1) <> 0 OrElse wData <> RX_bytes Then
            Err.Raise(10002, , "<receive() data error>")
        End If
        ' Restarting RX_bytes at 0 makes the first ReDim Preserve size bValueData to the first
        ' chunk. Each later chunk grows it by exactly the bytes available, so its final length
        ' equals the received byte count, which Send_D_OUT_MKC_IONet later compares against.
        RX_bytes = 0
        xTimer1(MKC_TIMEOUT, 1)
        Do
            DoEvents(False)
            RX_avail = tcpClient.Available
            If RX_avail > 0 Then
                ReDim Preserve bValueData(RX_bytes + RX_avail - 1)
                RX_bytes += tcpClient.Receive(bValueData, RX_bytes, RX_avail, System.Net.Sockets.SocketFlags.None)
                If RX_bytes >= 6 AndAlso BufToWORD(bValueData, 4) <= RX_bytes Then Exit Do
            End If
            If xTimer1(0, 2) Then
                BentDone = True
                Exit Do
            End If
        Loop
        If BentDone Then
            Err.Raise(10003, , "<receive() timeout>")
        End If
        ' The value telegram must at least cover an 8-byte header before its type and length are
        ' checked.
        If RX_bytes < 8 Then
            Err.Raise(10004, , "<receive() data error>")
        End If
        wData = BufToWORD(bValueData, 4)
        If bValueData(0) <> 48 OrElse bValueData(1) <> 1 OrElse wData <> RX_bytes Then
            Err.Raise(10005, , "<receive() data error>")
        End If
        ' Header words of the definition telegram sit at fixed offsets. The words at 12, 16, 20,
        ' 24 and 28 are the counts of the five point kinds. The words at 14, 18, 22, 26 and 30 are
        ' the offsets of each kind's pointer table, held in cNameDef, cValueDef, cId, cRev and
        ' cLen in that order.
        ofsMKC_Name = BufToWORD(RxData, 8)
        ofsData = BufToWORD(RxData, 10)
        ' The device name is read from the offset in word 10, with the value of word 8 minus one
        ' passed as the BufToSTRING bound.
        sMKC_Name = BufToSTRING(RxData, ofsData, ofsMKC_Name - 1)
        D_IN_cnt = BufToWORD(RxData, 12)
        cNameDef = BufToWORD(RxData, 14)
        D_OUT_cnt = BufToWORD(RxData, 16)
        cValueDef = BufToWORD(RxData, 18)
        D_IO_cnt = BufToWORD(RxData, 20)
        cId = BufToWORD(RxData, 22)
        A_IN_cnt = BufToWORD(RxData, 24)
        cRev = BufToWORD(RxData, 26)
        A_OUT_cnt = BufToWORD(RxData, 28)
        cLen = BufToWORD(RxData, 30)
        ' Each pointer-table entry is a 2-byte offset to a definition record. In a record, word 0
        ' is the id, word 2 the rev, word 8 the name length, word 10 the name offset relative to
        ' the record, and word 12 the value offset in bValueData. For example, if the word at
        ' cNameDef is 100, the first record starts at byte 100 and its name at 100 plus cNameOfs.
        If D_IN_cnt > 0 Then
            ReDim D_IN_data(D_IN_cnt - 1)
            iOfs = cNameDef
            For index = 0 To D_IN_cnt - 1
                iData = BufToWORD(RxData, iOfs)
                D_IN_data(index).id = BufToWORD(RxData, iData)
                D_IN_data(index).rev = BufToWORD(RxData, iData + 2)
                ' Each kind has its own expected id, 0x3002 through 0x3006 in table order. A wrong
                ' id aborts the whole connect with a distinct error number that shows which table
                ' was bad.
                If D_IN_data(index).id <> &H3002S Then
                    Err.Raise(10006, , "<data definition - data error 0x3002>")
                End If
                wData = BufToWORD(RxData, iData + 4)
                cNameLen = BufToWORD(RxData, iData + 8)
                cNameOfs = BufToWORD(RxData, iData + 10)
                D_IN_data(index).IO_Name = BufToSTRING(RxData, iData + cNameOfs, cNameLen - 1)
                D_IN_data(index).ValueOfs = BufToWORD(RxData, iData + 12)
                iOfs += 2
            Next
        End If
        If D_OUT_cnt > 0 Then
            ReDim D_OUT_data(D_OUT_cnt - 1)
            iOfs = cValueDef
            For index = 0 To D_OUT_cnt - 1
                iData = BufToWORD(RxData, iOfs)
                D_OUT_data(index).id = BufToWORD(RxData, iData)
                D_OUT_data(index).rev = BufToWORD(RxData, iData + 2)
                If D_OUT_data(index).id <> &H3003S Then
                    Err.Raise(10007, , "<data definition - data error 0x3003>")
                End If
                wData = BufToWORD(RxData, iData + 4)
                cNameLen = BufToWORD(RxData, iData + 8)
                cNameOfs = BufToWORD(RxData, iData + 10)
                D_OUT_data(index).IO_Name = BufToSTRING(RxData, iData + cNameOfs, cNameLen - 1)
                D_OUT_data(index).ValueOfs = BufToWORD(RxData, iData + 12)
                iOfs += 2
            Next
        End If
        If D_IO_cnt > 0 Then
            ReDim D_IO_data(D_IO_cnt - 1)
            iOfs = cId
            For index = 0 To D_IO_cnt - 1
                iData = BufToWORD(RxData, iOfs)
                D_IO_data(index).id = BufToWORD(RxData, iData)
                D_IO_data(index).rev = BufToWORD(RxData, iData + 2)
                If D_IO_data(index).id <> &H3004S Then
                    Err.Raise(10008, , "<data definition - data error 0x3004>")
                End If
                wData = BufToWORD(RxData, iData + 4)
                cNameLen = BufToWORD(RxData, iData + 8)
                cNameOfs = BufToWORD(RxData, iData + 10)
                D_IO_data(index).IO_Name = BufToSTRING(RxData, iData + cNameOfs, cNameLen - 1)
                D_IO_data(index).ValueOfs = BufToWORD(RxData, iData + 12)
                iOfs += 2
            Next
        End If
        If A_IN_cnt > 0 Then
            ReDim A_IN_data(A_IN_cnt - 1)
            iOfs = cRev
            For index = 0 To A_IN_cnt - 1
                iData = BufToWORD(RxData, iOfs)
                A_IN_data(index).id = BufToWORD(RxData, iData)
                A_IN_data(index).rev = BufToWORD(RxData, iData + 2)
                If A_IN_data(index).id <> &H3005S Then
                    Err.Raise(10009, , "<data definition - data error 0x3005>")
                End If
                wData = BufToWORD(RxData, iData + 4)
                cNameLen = BufToWORD(RxData, iData + 8)
                cNameOfs = BufToWORD(RxData, iData + 10)
                A_IN_data(index).IO_Name = BufToSTRING(RxData, iData + cNameOfs, cNameLen - 1)
                A_IN_data(index).ValueOfs = BufToWORD(RxData, iData + 12)
                iOfs += 2
            Next
        End If
        If A_OUT_cnt > 0 Then
            ReDim A_OUT_data(A_OUT_cnt - 1)
            iOfs = cLen
            For index = 0 To A_OUT_cnt - 1
                iData = BufToWORD(RxData, iOfs)
                A_OUT_data(index).id = BufToWORD(RxData, iData)
                A_OUT_data(index).rev = BufToWORD(RxData, iData + 2)
                If A_OUT_data(index).id <> &H3006S Then
                    Err.Raise(10010, , "<data definition - data error 0x3006>")
                End If
                wData = BufToWORD(RxData, iData + 4)
                cNameLen = BufToWORD(RxData, iData + 8)
                cNameOfs = BufToWORD(RxData, iData + 10)
                A_OUT_data(index).IO_Name = BufToSTRING(RxData, iData + cNameOfs, cNameLen - 1)
                A_OUT_data(index).ValueOfs = BufToWORD(RxData, iData + 12)
                iOfs += 2
            Next
        End If
        ' Runs only after both telegrams are parsed, since the ValueOfs entries index the value
        ' telegram.
        Call CheckDataValues_MKC_IONet()
        RxData = Nothing
        Return sMKC_Name
    End Function

    ''' <summary>
    ''' Connects once at startup, optionally from a fixed local address. Any digital output reported
    ''' as non-zero has its value byte set to 0 and is sent back, then a summary of the point counts
    ''' is shown. It returns True on success. After any raised error it shows and logs the message,
    ''' and closes the socket via L0, leaving the default False.
    ''' </summary>
    Public Function Initialize_MKC_IONet() As Boolean
        On Error GoTo L1
        Dim sMKC_Name As String, ValueOfs As Integer, AnyDO_ist1 As Boolean
        Dim ex_Number As Integer, ex_Description As String, TitleInfo1 As String
        Dim tcpClient As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
        Dim i As Integer
        ' LocalHost is only non-empty when Build_SendDeviceMKC found it among the local addresses.
        ' Binding to port 0 lets the system pick the port while fixing the outgoing interface.
        If SendDeviceMKC.LocalHost <> "" Then
            Dim ipAddress As System.Net.IPAddress = System.Net.IPAddress.Parse(SendDeviceMKC.LocalHost)
            Dim Sender As New System.Net.IPEndPoint(ipAddress, 0)
            tcpClient.Bind(Sender)
        End If
        sMKC_Name = Connect_MKC_IONet(tcpClient, True)
        AnyDO_ist1 = False
        ' For each output that is on, this writes 0 into its value byte and 1 into the byte after
        ' it. That is the same pair Set_D_OUT_MKC_IONet writes, so all outputs that are on get one
        ' combined request to go to 0.
        For i = 0 To D_OUT_cnt - 1
            If D_OUT_data(i).IO_Value <> 0 Then
                ValueOfs = D_OUT_data(i).ValueOfs
                bValueData(ValueOfs) = 0
                bValueData(ValueOfs + 1) = 1
                AnyDO_ist1 = True
            End If
        Next
        ' The block is only sent back when at least one output byte was changed, saving a round
        ' trip otherwise.
        If AnyDO_ist1 Then
            Send_D_OUT_MKC_IONet(tcpClient)
        End If
        tcpClient.Close()
        tcpClient = Nothing
        If sMKC_Name <> "" Then
            TitleInfo1 = USINGX.using1S("MKC #", AddChr34(sMKC_Name)) & vbNewLine
            TitleInfo1 &= USINGX.using2S("IP-Address: # - Port: #", SendDeviceMKC.RemoteHost, SendDeviceMKC.RemotePort) & vbNewLine & vbNewLine
            TitleInfo1 &= "Digital-IN = " & D_IN_cnt & ", Digital-OUT = " & D_OUT_cnt & ", Digital-IO = " & D_IO_cnt & vbNewLine
            TitleInfo1 &= "Analog-IN = " & A_IN_cnt & ", Analog-OUT = " & A_OUT_cnt
            MsgBox1(TitleInfo1, vbInformation, "")
        End If
        Return True
' Reached only by Resume L0 from the handler; the normal path has already returned True.
L0:
        On Error Resume Next
        tcpClient.Close()
        tcpClient = Nothing
        Exit Function
L1:
        ' Only the low 16 bits are kept, so codes raised here such as 10003 appear unchanged in
        ' the message.
        ex_Number = Err.Number And &HFFFF
        ex_Description = Err.Description
        TitleInfo1 = MKC_IONET & vbNewLine
        TitleInfo1 &= "IP-Address: " & SendDeviceMKC.RemoteHost & " - Port: " & SendDeviceMKC.RemotePort & vbNewLine
        TitleInfo1 &= lg(46) & ": " & ex_Number & " - " & ex_Description
        MsgBox1(TitleInfo1, vbExclamation, "")
        Call WriteDebugFile(TitleInfo1)
        Resume L0
    End Function

    ''' <summary>
    ''' Sends the whole bValueData block, waits for a type-1 reply of exactly the same length,
    ''' copies it over bValueData and refreshes every IO_Value. Faults raise Err 10011 to 10014 into
    ''' the caller's handler.
    ''' </summary>
    Private Sub Send_D_OUT_MKC_IONet(ByVal tcpClient As System.Net.Sockets.Socket)
        Dim RxData() As Byte, LenB As Integer, RX_avail As Integer, RX_bytes As Integer
        Dim BentDone As Boolean
        Call tcpClient.Send(bValueData, 0, bValueData.Length, System.Net.Sockets.SocketFlags.None)
        RxData = Nothing
        BentDone = False
        RX_bytes = 0
        xTimer1(MKC_TIMEOUT, 1)
        Do
            DoEvents(False)
            RX_avail = tcpClient.Available
            If RX_avail > 0 Then
                ' RxData grows by exactly the available bytes, so its length equals the bytes
                ' received when the loop ends.
                ReDim Preserve RxData(RX_bytes + RX_avail - 1)
                RX_bytes += tcpClient.Receive(RxData, RX_bytes, RX_avail, System.Net.Sockets.SocketFlags.None)
                If RX_bytes >= 6 AndAlso BufToWORD(RxData, 4) <= RX_bytes Then Exit Do
            End If
            If xTimer1(0, 2) Then
                BentDone = True
                Exit Do
            End If
        Loop
        If BentDone Then
            Err.Raise(10011, , "<receive() timeout>")
        End If
        If RX_bytes < 8 Then
            Err.Raise(10012, , "<receive() data error>")
        End If
        LenB = BufToWORD(RxData, 4)
        If RxData(0) <> 48 OrElse RxData(1) <> 1 OrElse LenB <> RX_bytes Then
            Err.Raise(10013, , "<receive() data error>")
        End If
        ' A reply of a different length would no longer match the ValueOfs offsets taken from the
        ' definition telegram, so it is rejected before copying.
        If RxData.Length <> bValueData.Length Then
            Err.Raise(10014, , "<receive() data error>")
        End If
        System.Array.Copy(RxData, 0, bValueData, 0, bValueData.Length)
        Call CheckDataValues_MKC_IONet()
    End Sub

    ''' <summary>
    ''' Each call reconnects with IsInit False, so a failed ping is an error here rather than a
    ''' question. The point tables and counts are therefore always fresh from this connect. It
    ''' returns True when the output is already in the requested state or after a successful send.
    ''' It returns False with TcpErrMsg set on a bad index or any raised error.
    ''' </summary>
    Public Function Set_D_OUT_MKC_IONet(ByVal DOutNo As Integer, ByVal DOutSet As Boolean, ByRef TcpErrMsg As String) As Boolean
        On Error GoTo L1
        Dim ex_Number As Integer, ex_Description As String, ValueOfs As Integer, DO_IstStatus As Boolean
        Dim tcpClient As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
        Call Connect_MKC_IONet(tcpClient, False)
        ' The range check must follow the connect, because D_OUT_cnt comes from this connect's
        ' definition telegram. With D_OUT_cnt = 4, DOutNo 0 to 3 pass and 4 returns False.
        If DOutNo < 0 OrElse DOutNo >= D_OUT_cnt Then
            TcpErrMsg = USINGX.using1I("<D-OUT: # not available>", DOutNo)
            tcpClient.Close()
            tcpClient = Nothing
            Return False
        End If
        ValueOfs = D_OUT_data(DOutNo).ValueOfs
        DO_IstStatus = False
        ' DO_IstStatus True means nothing needs to be sent. Any non-zero value byte counts as set,
        ' and only an exact 0 counts as reset.
        If DOutSet Then
            If bValueData(ValueOfs) <> 0 Then
                DO_IstStatus = True
            Else
                bValueData(ValueOfs) = 1
            End If
        Else
            If bValueData(ValueOfs) = 0 Then
                DO_IstStatus = True
            Else
                bValueData(ValueOfs) = 0
            End If
        End If
        If Not DO_IstStatus Then
            ' As in Initialize_MKC_IONet, the byte after the value is set to 1 before the whole
            ' block is sent.
            bValueData(ValueOfs + 1) = 1
            Call Send_D_OUT_MKC_IONet(tcpClient)
        End If
        tcpClient.Close()
        tcpClient = Nothing
        Return True
L0:
        On Error Resume Next
        tcpClient.Close()
        tcpClient = Nothing
        Exit Function
L1:
        ex_Number = Err.Number And &HFFFF
        ex_Description = Err.Description
        TcpErrMsg = lg(46) & ": " & ex_Number & " - " & ex_Description
        Call WriteDebugFile(TcpErrMsg)
        Resume L0
    End Function
    '****************************************************************************************************
    '* F U N C T I O N    S e n d _ R e m o t e H o s t
    'Datum/Zeit/Name      erst. 11.04.03 18:13  [ 11.04.03 18:13, V1.01.37]
    '****************************************************************************************************
    Public Function Send_RemoteHost(ByVal StammNr As Integer, ByVal DeviceNr As Integer, ByVal erDatum As String, ByVal EreignisNr As Integer, ByVal EreignisText As String, ByVal EreignisInfo As String, ByVal KartenNr As String, ByVal LeserNr As String, ByRef TcpErrMsg As String) As Boolean
        Dim bFehler As Boolean
        Dim FehlerNr As Integer, FehlerText As String, i As Integer
        Dim sFieldSep As String, sDatum As String, sDatumSep As String, DevIDx As String, DevIDSep As String
        Dim LeserNrx As String, LeserSep As String, EreignisNrx As String, EreignisSep As String
        Dim sEreignisInfo2 As String, sTextEND As String
        Dim oSock As sylevio.xsock, sSendData As String, bDeviceOK As Boolean
        ' This is a text comparison of CStr(DeviceNr) with the trimmed ini entries. For example,
        ' the list "3, 12" gives sDevice(1) = "3" and sDevice(2) = "12", so DeviceNr 12 matches.
        If SendDeviceAll = False Then
            bDeviceOK = False
            For i = 1 To SendDeviceAnz
                If sDevice(i) = CStr(DeviceNr) Then
                    bDeviceOK = True
                    Exit For
                End If
            Next
            If bDeviceOK = False Then
                TcpErrMsg = ".........."
                Return False
            End If
        End If
        sDatum = "" : DevIDx = "" : sEreignisInfo2 = "" : EreignisNrx = "" : LeserNrx = ""
        sDatumSep = "" : DevIDSep = "" : LeserSep = "" : EreignisSep = ""
        ' SendWhat selects the info field. ER sends the event text, run through Format2 with the
        ' info unless the info is the "..........", placeholder. KA sends the card number. NA
        ' sends the info only when StammNr > 0. PN sends Feld1 from the Stamms table for that
        ' StammNr. Any other SendWhat leaves the field empty.
        Select Case SendDevice.SendWhat
            Case "ER"
                If EreignisInfo = ".........." Then
                    sEreignisInfo2 = EreignisText
                Else
                    sEreignisInfo2 = Format2(EreignisText, EreignisInfo)
                End If
            Case "KA"
                sEreignisInfo2 = KartenNr
            Case "NA"
                If StammNr > 0 Then
                    sEreignisInfo2 = EreignisInfo
                End If
            Case "PN"
                If StammNr > 0 Then
                    sEreignisInfo2 = Get_Field(TABLE_STAMMS, "Feld1", "where StammNr=" & StammNr, bFehler)
                    If bFehler Then Return False    'Fehler <> "NichtGefunden"
                End If
        End Select
        ' A non-zero SendLength forces the info field to exactly that width. Longer text is cut:
        ' the right-aligned helpers keep the last characters and the left-aligned ones keep the
        ' first.
        If SendDevice.SendLength Then
            If SendDevice.FormatLeft Then
                If SendDevice.FormatZero Then
                    sEreignisInfo2 = str0SLeft(sEreignisInfo2, SendDevice.SendLength)
                Else
                    sEreignisInfo2 = strSpaceSLeft(sEreignisInfo2, SendDevice.SendLength)
                End If
            Else
                If SendDevice.FormatZero Then
                    sEreignisInfo2 = str0S(sEreignisInfo2, SendDevice.SendLength)
                Else
                    sEreignisInfo2 = strSpaceS(sEreignisInfo2, SendDevice.SendLength)
                End If
            End If
        End If
        'Format String
        sFieldSep = SendDevice.FieldSeparator
        ' The first 16 characters of erDatum are sent as the date field.
        If SendDevice.IncludeDateTime Then
            sDatumSep = sFieldSep
            sDatum = Mid(erDatum, 1, 16)
        End If
        If SendDevice.IncludeDeviceID Then
            DevIDSep = sFieldSep
            DevIDx = str0(DeviceNr, 5)
        End If
        ' The reader number uses the same four padding choices as the info field, but with its own
        ' width and flags.
        If SendDevice.IncludeReaderNr Then
            LeserSep = sFieldSep
            With SendDevice
                Select Case .SendReaderLength
                    Case 0
                        LeserNrx = LeserNr
                    Case Else
                        If .FormatReaderLeft Then
                            If .FormatReaderZero Then
                                LeserNrx = str0SLeft(LeserNr, .SendReaderLength)
                            Else
                                LeserNrx = strSpaceSLeft(LeserNr, .SendReaderLength)
                            End If
                        Else
                            If .FormatReaderZero Then
                                LeserNrx = str0S(LeserNr, .SendReaderLength)
                            Else
                                LeserNrx = strSpaceS(LeserNr, .SendReaderLength)
                            End If
                        End If
                End Select
            End With
        End If
        If SendDevice.IncludeEventNr Then
            EreignisSep = sFieldSep
            EreignisNrx = str0(EreignisNr, 3)
        End If
        sTextEND = SendDevice.EndMessageWith
        ' The field order is date, device id, reader number, event number, info, terminator. Each
        ' enabled field brings its own trailing separator and a disabled field adds nothing, so no
        ' empty separators appear. For example, with only the date and event number enabled and
        ' ";" as separator, the line is date;event;info followed by EndMessageWith.
        sSendData = sDatum & sDatumSep & DevIDx & DevIDSep & LeserNrx & LeserSep & EreignisNrx & EreignisSep & sEreignisInfo2 & sTextEND
        'Start IP-Connection and send data
        On Error GoTo L1
        ' The xsock object is configured for TCP with 5 as the connect and receive timeouts,
        ' opened on RemoteHost and RemotePort, given the whole line as Output, then closed.
        oSock = New sylevio.xsock
        With oSock
            .xProtocol = 0 'TCP = 0
            .ConnectTimeout = 5
            .ReceiveTimeout = 5
            .Settings = SendDevice.RemoteHost
            .CommPort = SendDevice.RemotePort
            .PortOpen = True
            .Output = sSendData
            .PortOpen = False
        End With
        oSock.QueryUnload()
        oSock = Nothing
        ' On success control falls through into L0. There oSock is already Nothing, and the error
        ' from the second QueryUnload is ignored under On Error Resume Next.
        Send_RemoteHost = True
L0:
        On Error Resume Next
        oSock.QueryUnload()
        oSock = Nothing
        Exit Function
L1:
        FehlerNr = Err.Number And &HFFFF
        FehlerText = Err.Description
        TcpErrMsg = lg(46) & ": " & FehlerNr & " - " & FehlerText
        Call WriteDebugFile(TcpErrMsg)
        Resume L0
    End Function

    ''' <summary>
    ''' Reads the License_ key for Anlagen_Nr and returns True only when it is exactly 8 characters
    ''' and combines with values derived from Anlagen_Nr to give 1. A missing key or any other
    ''' length falls off the end and returns the default False.
    ''' </summary>
    Public Function Check_TcpIpOnAlarm_IniFile() As Boolean
        Dim i As Integer, DB As Integer, DS As Integer, SIP As Integer, ix As Integer, s2 As String, s3 As String, s4 As String
        s4 = USINGX.using1I("License_#", Anlagen_Nr)
        s3 = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, s4, "@")
        DB = Len(s3)
        If DB = 8 Then
            i = valHexStrI(s3)
            s4 = Hex(84)        'T
            s2 = Hex(65)        'A
            DS = valHexStrI(s4 & s2 & "0000")
            DS += Anlagen_Nr
            ix = Anlagen_Nr Mod 8
            s2 = "21972302"
            s2 = RotateStringLeft(s2, ix)
            SIP = valHexStrI(s2)
            s4 = Hex(i Xor DS Xor SIP)
            Return s4 = "1"
        End If
    End Function

    ''' <summary>
    ''' A missing or zero port clears RemoteHost again and leaves the rest unset, so the MKC sender
    ''' stays unconfigured and SendDeviceAnzMKC is not set.
    ''' </summary>
    Private Sub Build_SendDeviceMKC(ByVal RemoteHost As String)
        Dim sData As String, sLocalHost As String
        SendDeviceMKC.RemoteHost = LCase(RemoteHost)
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "RemotePort", "@")
        If sData = "@" Then
            SendDeviceMKC.RemoteHost = ""
            Beep()
            Exit Sub
        Else
            SendDeviceMKC.RemotePort = valI(sData)
            If SendDeviceMKC.RemotePort = 0 Then
                SendDeviceMKC.RemoteHost = ""
                Beep()
                Exit Sub
            End If
        End If
        AutoConfirmAlarmMKC = 0
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "AutoConfirmAlarm", "@")
        ' The value is clamped to 2..60 seconds and stored in milliseconds. For example, "90"
        ' gives 60000, "1" gives 2000, and "0" or a missing key gives 0.
        If sData <> "@" AndAlso sData <> "0" Then
            AutoConfirmAlarmMKC = valI(sData)
            If AutoConfirmAlarmMKC > 60 Then
                AutoConfirmAlarmMKC = 60
            ElseIf AutoConfirmAlarmMKC < 2 Then
                AutoConfirmAlarmMKC = 2
            End If
            AutoConfirmAlarmMKC = AutoConfirmAlarmMKC * 1000  '[milisec]
        End If
        SendDeviceMKC.LocalHost = ""
        sLocalHost = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "LocalHost", "@")
        ' The configured name or address is resolved with Get_RemoteIP. It is accepted only if it
        ' equals one of the entries Get_RemoteIP returns for an empty host at indexes 0 to 3, and
        ' the search stops at the first empty entry. Otherwise LocalHost stays "" and no bind is
        ' done.
        If sLocalHost <> "@" AndAlso sLocalHost <> "" Then
            Dim IPx = New IP_FCT, rtnStr As String
            rtnStr = IPx.Get_RemoteIP(sLocalHost, 0)
            If rtnStr <> "" Then
                Dim xrtnStr = "", ixIP As Integer
                For ixIP = 0 To 3
                    xrtnStr = IPx.Get_RemoteIP("", ixIP)
                    If xrtnStr = "" Then Exit For
                    If xrtnStr = rtnStr Then
                        SendDeviceMKC.LocalHost = rtnStr
                        Exit For
                    End If
                Next
            End If
            IPx = Nothing
        End If
        SetForegroundWindowIfOnOrOff = False
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "SetForegroundWindowIfOnOrOff", "@")
        ' A missing key is written back as "0", so it appears in the ini file; only "1" enables
        ' the option.
        If sData = "@" Then
            WriteIniString(Alarm_IniFile, TCP_IP_ON_ALARM_MKC, "SetForegroundWindowIfOnOrOff", "0")
        Else
            SetForegroundWindowIfOnOrOff = (sData = "1")
        End If
        SendDeviceAnzMKC = 1
    End Sub
    ''' <summary>
    ''' Validates the settings in order: SendWhat, RemoteHost, RemotePort. The first failure beeps
    ''' and clears what was already set, so Send_RemoteHost finds no SendWhat and no host. Only
    ''' after these three pass are the optional formatting keys, the end characters, the
    ''' auto-confirm time and the device list read.
    ''' </summary>
    Private Sub Build_SendDevice(ByVal SendDev As String)
        Dim sCTRL() As String, sData As String, value As Integer, i As Integer
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "SendWhat", "@")
        Select Case UCase(sData)
            Case "ER", "KA", "NA", "PN" '..DevID, Ereignis_Nr, Ereignis, Info(Strassenname), PIN, Datum/Zeit
                SendDevice.SendWhat = UCase(sData)
            Case Else
                Beep()
                Exit Sub
        End Select
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "RemoteHost", "@")
        If sData = "@" Then
            SendDevice.SendWhat = ""
            Beep()
            Exit Sub
        Else
            SendDevice.RemoteHost = LCase(sData)
        End If
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "RemotePort", "@")
        If sData = "@" Then
            SendDevice.SendWhat = ""
            SendDevice.RemoteHost = ""
            Beep()
            Exit Sub
        Else
            SendDevice.RemotePort = valI(sData)
            If SendDevice.RemotePort = 0 Then
                SendDevice.SendWhat = ""
                SendDevice.RemoteHost = ""
                Beep()
                Exit Sub
            End If
        End If
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "SendLength", "@")
        If sData <> "@" Then
            ' An unreadable value becomes 0 and a readable one is clamped to 0..80. For example,
            ' "120" gives 80, "abc" gives 0 and "-5" gives 0.
            SendDevice.SendLength = StringToInt(sData, 0, 0, 80)
        End If
        If SendDevice.SendLength > 0 Then
            sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "FormatLeft", "@")
            SendDevice.FormatLeft = sData = "1"
            sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "FormatZero", "@")
            SendDevice.FormatZero = sData = "1"
        End If
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "IncludeDateTime", "@")
        SendDevice.IncludeDateTime = (sData = "1")
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "IncludeDeviceID", "@")
        SendDevice.IncludeDeviceID = (sData = "1")
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "IncludeReaderNr", "@")
        SendDevice.IncludeReaderNr = (sData = "1")
        If SendDevice.IncludeReaderNr Then
            sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "SendReaderLength", "@")
            If sData <> "@" Then
                SendDevice.SendReaderLength = StringToInt(sData, 0, 0, 20)
            End If
            If SendDevice.SendReaderLength > 0 Then
                sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "FormatReaderLeft", "@")
                SendDevice.FormatReaderLeft = sData = "1"
                sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "FormatReaderZero", "@")
                SendDevice.FormatReaderZero = sData = "1"
            End If
        End If
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "IncludeEventNr", "@")
        SendDevice.IncludeEventNr = (sData = "1")
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "FieldSeparator", "@")
        If sData <> "@" Then
            SendDevice.FieldSeparator = sData
        End If
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "EndMessageWith", "@")
        If sData <> "@" Then
            ' Each comma entry is a character code. For example, "13,10" becomes Chr(13) &
            ' Chr(10). An unreadable entry defaults to 256, and anything above 256 is clamped to
            ' 256; both are skipped. A negative entry clamps to 0 and adds Chr(0).
            sCTRL = Split(sData, ",", -1, CompareMethod.Text)
            sData = ""
            For i = 1 To UBound(sCTRL) + 1
                If i = 1 Then
                    value = StringToInt(sCTRL(0), &H100S, 0, &H100S) 'Keine Daten gültig (with Value 256)
                    If value <> &H100S Then sData = Chr(value)
                Else
                    value = StringToInt(sCTRL(i - 1), &H100S, 0, &H100S) 'Keine Daten gültig (with Value 256)
                    If value <> &H100S Then sData &= Chr(value)
                End If
                SendDevice.EndMessageWith = sData
            Next
        End If
        AutoConfirmAlarm = 0
        sData = SearchIniString(Alarm_IniFile, TCP_IP_ON_ALARM, "AutoConfirmAlarm", "@")
        ' Same 2..60 second clamp and millisecond conversion as the MKC auto-confirm setting.
        If sData <> "@" AndAlso sData <> "0" Then
            AutoConfirmAlarm = valI(sData)
            If AutoConfirmAlarm > 60 Then
                AutoConfirmAlarm = 60
            ElseIf AutoConfirmAlarm < 2 Then
                AutoConfirmAlarm = 2
            End If
            AutoConfirmAlarm = AutoConfirmAlarm * 1000  '[milisec]
        End If
        ' "*" counts as the wildcard only when it is the single entry; in a longer list it is
        ' stored and compared as plain text. The list is copied into sDevice from index 1 so
        ' Send_RemoteHost can loop from 1 to SendDeviceAnz.
        sCTRL = Split(SendDev, ",", -1, CompareMethod.Text)
        SendDeviceAnz = UBound(sCTRL) + 1
        If SendDeviceAnz = 1 And Trim(sCTRL(0)) = "*" Then
            SendDeviceAll = True
        Else
            ReDim sDevice(SendDeviceAnz)
            sDevice(0) = "<unused>"
            For i = 1 To SendDeviceAnz
                sDevice(i) = Trim(sCTRL(i - 1))
            Next
        End If
    End Sub
    'Error für input undefined (aktiv).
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
    ''' Moves the first character to the end cnt times. For example, "ABCD" with cnt 1 gives "BCDA",
    ''' and cnt 4 gives "ABCD" again. An empty string gives "", and a cnt of 0 or less, or a single
    ''' character, returns s unchanged.
    ''' </summary>
    Private Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String
        Dim i As Integer, sLeft As String, sRight As String, sOut As String, ln As Integer
        ln = Len(s)
        If ln = 0 Then
            Return ""
        ElseIf cnt = 0 Or ln = 1 Then
            Return s
        End If
        sOut = s
        For i = 1 To cnt
            sLeft = Mid(sOut, 1, 1)
            sRight = Mid(sOut, 2)
            sOut = sRight & sLeft
        Next
        Return sOut
    End Function

    ''' <summary>
    ''' Prepends the StringS fill for "0" to the trimmed text and keeps the rightmost stellen
    ''' characters. Longer text loses its leading characters: for example, "123456" with stellen 4
    ''' gives "3456".
    ''' </summary>
    Private Function str0S(ByVal s As String, ByVal stellen As Integer) As String
        Return Right(StringS("0", stellen) & Trim(s), stellen)
    End Function
    ''' <summary>
    ''' Appends the fill after the trimmed text and keeps the leftmost stellen characters. For
    ''' example, "123456" with stellen 4 gives "1234".
    ''' </summary>
    Private Function str0SLeft(ByVal s As String, ByVal stellen As Integer) As String
        Return Left(Trim(s) & StringS("0", stellen), stellen)
    End Function
    ''' <summary>
    ''' Same as str0S, but the fill comes from StringS for a space, giving right-aligned text.
    ''' </summary>
    Private Function strSpaceS(ByVal s As String, ByVal stellen As Integer) As String
        Return Right(StringS(" ", stellen) & Trim(s), stellen)
    End Function
    ''' <summary>
    ''' Same as str0SLeft, but with space fill, giving left-aligned text.
    ''' </summary>
    Private Function strSpaceSLeft(ByVal s As String, ByVal stellen As Integer) As String
        Return Left(Trim(s) & StringS(" ", stellen), stellen)
    End Function

End Module
