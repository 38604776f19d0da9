Imports sylevio
Imports System.Net.Sockets

Partial Public Class pelsazoF
    Inherits Form

    '*** Will be used for udp19021

    Private be As Integer

    Private Function Udp1SendReturnData(xsock As winsock, sData As [String]) As Boolean
        '*****************************************************************************************
        'Purpose  : Sends the encrypted return data via xsock
        'Calls    : AES.Encrypt4, M16C_crc16
        'Called by: HandleUdp1Data
        'Input    : The data to send
        'Output   : Always False
        '*****************************************************************************************
        Dim Errldx As Integer
        Dim Tmp16C_crc16 As Short
        Dim i As Integer
        Dim d_in(15) As Byte
        Dim EncrypCnt As Integer
        Dim ndx As Integer
        Dim AESKey As String
        Dim SendLen As Integer
        Dim s As String
        Dim EncrypData As String
        Dim HexData As String
        Dim HexDataLen As Integer
        Dim TmpCrcvalue As String
        Dim NewCRC16_HByte As Byte
        Dim NewCRC16_LByte As Byte

        On Error GoTo ERR_RTN


        If AESKey32 = "" Then
            AESKey = AES(False)
        Else
            AESKey = AESKey16
        End If

        SendLen = Len(sData)
        HexDataLen = SendLen
CheckSendLen:
        If (HexDataLen Mod 15) <> 0 Then
            sData = sData + Chr(0)
            HexDataLen = Len(sData)
            GoTo CheckSendLen
        End If

        Tmp16C_crc16 = 0
        EncrypCnt = HexDataLen \ 15
        EncrypData = Chr(2) + Chr((EncrypCnt * 16) + 2)
        HexData = ""
        For ndx = 1 To HexDataLen Step 15
            Errldx = Errldx + 1
            If Errldx = EncrypCnt Then
                d_in(0) = 16 + SendLen
            Else
                d_in(0) = 15
                SendLen = SendLen - 15
            End If
            For i = 0 To 14
                d_in(i + 1) = Asc(Mid(sData, ndx + i, 1))
            Next
            AES.Encrypt4(d_in, AESKey, 10)
            For i = 0 To 15
                EncrypData = EncrypData + Chr(d_in(i))
                HexData = HexData & hex0(d_in(i), 2)
                Tmp16C_crc16 = M16C_crc16(d_in(i), Tmp16C_crc16)
            Next i
        Next ndx

        TmpCrcvalue = hex0(Tmp16C_crc16, 4)
        NewCRC16_HByte = valHexStrB(Mid(TmpCrcvalue, 1, 2))
        NewCRC16_LByte = valHexStrB(Mid(TmpCrcvalue, 3, 2))
        EncrypData = EncrypData + Chr(NewCRC16_LByte) + Chr(NewCRC16_HByte) + Chr(3)

        s = "Udp1SendReturnData - DataLen: " & Len(EncrypData)
        AddToRtb1(s, Color.DarkViolet, False)
        xsock.SendData(EncrypData)
EXIT_RTN:
        Return 0
        '*****************************************************************************************
        'Error handling
        '*****************************************************************************************
ERR_RTN:
        s = "Udp1SendReturnData - Error: " & (Err.Number And &HFFFF) & " - " & Err.Description
        AddToRtb1(s, Color.DarkViolet, True)
        Resume EXIT_RTN
    End Function
    '*************************************************************************
    'End of Udp1SendReturnData
    '*************************************************************************

    Private Function HandleUdp1Data(xdata As String) As Boolean
        '*********************************************************************
        'Purpose: handles the udp data
        'Called by: udpSock1_DataArrival
        'Calls:
        '       Udp1SendReturnData,
        '       Send_Command,
        '       ChangeIP
        'Input: xdata (received data)
        'Output: logging only
        '*********************************************************************
        Dim Data_In01(15) As Byte
        Dim Data_In02(15) As Byte
        Dim Data_In03(15) As Byte
        Dim EncrypCnt As Integer
        Dim LogText As String
        Dim Tmp16C_crc16 As Short
        Dim CRCHighByte As Byte
        Dim CRCLowByte As Byte
        Dim i As Integer
        Dim AESKey As String
        Dim DataLen As Integer
        Dim HdrDataLen As Integer
        Dim Data1 As String
        Dim xChar As String
        Dim xByte As Byte
        Dim ndx As Integer
        Dim c As Integer
        Dim Sn As Integer
        Dim Ty As Byte
        Dim SendData As String
        Dim doCnt As Integer
        Dim rc As Integer
        Dim ErrNumber As Integer
        Dim ErrText As String
        Dim ConvData1 As String = ""
        Dim ComBusySet As Boolean = False


        On Error GoTo ERR_RTN
        '*******************************************************************
        DataLen = Len(xdata)
        HdrDataLen = DataLen - 5
        If (HdrDataLen Mod 16) <> 0 Then
            Return 0
        End If

        EncrypCnt = HdrDataLen \ 16
        If EncrypCnt > 3 Then
            Return 0
        End If

        HdrDataLen = HdrDataLen + 2
        If Mid(xdata, 1, 1) <> Chr(2) Then Return 0
        If Mid(xdata, 2, 1) <> Chr(HdrDataLen) Then Return 0
        Tmp16C_crc16 = 0
        '*******************************************************************
        'Now returning to origin-data ( 1 Encryprecord equals 15 bytes )
        '*******************************************************************
        Data1 = Chr(2) + Chr(HdrDataLen)
        ndx = 3
        For i = 1 To EncrypCnt
            For c = 0 To 15
                Select Case i
                    Case 1
                        Data_In01(c) = Asc(Mid(xdata, ndx, 1))
                        Tmp16C_crc16 = M16C_crc16(Data_In01(c), Tmp16C_crc16)
                    Case 2
                        Data_In02(c) = Asc(Mid(xdata, ndx, 1))
                        Tmp16C_crc16 = M16C_crc16(Data_In02(c), Tmp16C_crc16)
                    Case 3
                        Data_In03(c) = Asc(Mid(xdata, ndx, 1))
                        Tmp16C_crc16 = M16C_crc16(Data_In03(c), Tmp16C_crc16)
                End Select
                ndx = ndx + 1
            Next c
        Next i
        CRCHighByte = Asc(Mid(xdata, ndx, 1))
        CRCLowByte = Asc(Mid(xdata, ndx + 1, 1))
        Tmp16C_crc16 = M16C_crc16(CRCHighByte, Tmp16C_crc16)
        Tmp16C_crc16 = M16C_crc16(CRCLowByte, Tmp16C_crc16)
        If Tmp16C_crc16 <> 0 Then Return 0
        If Mid(xdata, DataLen, 1) <> Chr(3) Then
            Return 0
        End If
        AESKey = AES(False)
        AES.Decrypt4(Data_In01, AESKey, 10)
        If EncrypCnt > 1 Then AES.Decrypt4(Data_In02, AESKey, 10)
        If EncrypCnt > 2 Then AES.Decrypt4(Data_In03, AESKey, 10)

        xByte = Data_In01(0)
        Select Case EncrypCnt
            Case 1
                If (xByte And &HF0) <> &H10 Then
                    LogText = "AES"
                    GoTo verderror
                End If
                ndx = xByte And &HF
                If ndx = 0 Then
                    LogText = "AES"
                    GoTo verderror
                End If
            Case 2
                If xByte <> &HF Then
                    LogText = "AES"
                    GoTo verderror
                End If
                xByte = Data_In02(0)
                If (xByte And &HF0) <> &H10 Then
                    LogText = "AES"
                    GoTo verderror
                End If
                ndx = xByte And &HF
                If ndx = 0 Then
                    LogText = "AES"
                    GoTo verderror
                End If
                ndx = ndx + 15
            Case 3
                If xByte <> &HF Then
                    LogText = "AES"
                    GoTo verderror
                End If
                xByte = Data_In02(0)
                If xByte <> &HF Then
                    LogText = "AES"
                    GoTo verderror
                End If
                xByte = Data_In03(0)
                If (xByte And &HF0) <> &H10 Then
                    LogText = "AES"
                    GoTo verderror
                End If
                ndx = xByte And &HF
                If ndx = 0 Then
                    LogText = "AES"
                    GoTo verderror
                End If
                ndx = ndx + 30
        End Select
        ConvData1 = ""
        For i = 1 To EncrypCnt
            If i = EncrypCnt Then
                If (ndx Mod 15) = 0 Then
                    c = 15
                Else
                    c = (ndx Mod 15)
                End If
            Else
                c = 15
            End If
            Select Case i
                Case 1
                    For c = 1 To c
                        ConvData1 = ConvData1 + Chr(Data_In01(c))
                    Next c
                Case 2
                    For c = 1 To c
                        ConvData1 = ConvData1 + Chr(Data_In02(c))
                    Next c
                Case 3
                    For c = 1 To c
                        ConvData1 = ConvData1 + Chr(Data_In03(c))
                    Next c
            End Select
        Next i
        AddToRtb1("Decoded HexData: " & StringToHex2x(ConvData1, False), Color.Black, False)
        AddToRtb1("Decoded AsciiData: " & AsciiStr(ConvData1), Color.Black, False)

        xChar = Chr(Data_In01(1))
        'Handle Data
        '*****************************************************************************************
        'DeviceInquiry
        '*****************************************************************************************
        Select Case xChar

            Case "D"
                If ndx <> 8 Then
                    LogText = "LEN"
                    GoTo verderror
                End If
                Ty = Data_In01(2)
                Select Case hex0(Ty, 2)
                    '????? IM LOADER IST DIE BAUDRATE IMMER 38400 ??
                    Case "3F"
                        If xcom1.Settings <> "38400,n,8,1" Then
                            xcom1.PortOpen = False
                            xcom1.Settings = "38400,n,8,1"
                            xcom1.PortOpen = True
                        End If
                    Case Else
                        LogText = "TYP"
                        GoTo verderror
                End Select
                Sn = Extract_DeviceSNr(3, Data_In01)
                SendData = ""
                ComSendReceiveActive = True
                ComBusySet = True
                DoEvents()
                For doCnt = 1 To 4
                    rc = domcom.Send_Command(Ty, Sn, "R", -1, 0, 400, 0, False, False, False, False, False, SendData)
                    ConvData1 = "StatusRequest -> " & hex0(Ty, 2) & "." & hex0(Sn, 8) & " - rc = " & rc
                    AddToRtb1(ConvData1, Color.DarkViolet, False)
                    If rc = 0 Then
                        SendData = "d" & Chr(Data_In01(2)) & Chr(Data_In01(3)) & Chr(Data_In01(4)) & Chr(Data_In01(5)) & Chr(Data_In01(6)) & Chr(Data_In01(7)) & Chr(Data_In01(8))
                        SendData = SendData & PELSAZO_TypSNr5 & Chr(My.Application.Info.Version.Major And 255) & Chr(My.Application.Info.Version.Minor And 255)
                        Udp1SendReturnData(udpSock1, SendData)
                        Exit For
                    End If
                    Pause(200)
                Next doCnt
                ComSendReceiveActive = False
                DoEvents()

            Case "P"
                If ndx <> 18 Then
                    LogText = "LEN"
                    GoTo verderror
                End If
                Ty = Data_In01(2)
                Sn = Extract_DeviceSNr(3, Data_In01)
                If (Ty <> PELSAZO_Typ) Or (Sn <> PELSAZO_SNr) Then Return 0

                SendData = "p" & PELSAZO_TypSNr5
                For c = 7 To 15
                    SendData = SendData + Chr(Data_In01(c))
                Next c
                For c = 1 To 3
                    SendData = SendData + Chr(Data_In02(c))
                Next c
                Udp1SendReturnData(udpSock1, SendData)
                Dim tmpipa As String = Data_In01(7) & "." & Data_In01(8) & "." & Data_In01(9) & "." & Data_In01(10)
                Dim tmpsna As String = Data_In01(11) & "." & Data_In01(12) & "." & Data_In01(13) & "." & Data_In01(14)
                Dim tmpdga As String = Data_In01(15) & "." & Data_In02(1) & "." & Data_In02(2) & "." & Data_In02(3)
                If tmpsna = "0.0.0.0" Then
                    tmpsna = "255.255.255.0"
                End If
                If tmpdga = "0.0.0.0" Then
                    tmpdga = ""
                End If
                LogText = ""
                Dim Tmp_NetRestartRequired As Boolean
                Dim Tmp_done As Boolean = GET_CHANGE_IP1.ChangeIP(LocalHostIP, tmpipa, tmpsna, tmpdga, Tmp_NetRestartRequired, LogText)
                If LogText <> "" Then
                    AddToRtb1(LogText, Color.DarkViolet, True)
                End If
                If LocalHostIP <> tmpipa Then
                    ConvData1 = using2S("IP-Address (#) could not be changed to #.!", LocalHostIP, tmpipa)
                    AddToRtb1(ConvData1, Color.DarkViolet, True)
                    Return 0
                Else
                    If tmpdga = "" Then
                        tmpdga = "0.0.0.0"
                    End If
                End If

                WriteIniString(ITT_Inifile, "Settings", "IP_Address", tmpipa)
                WriteIniString(ITT_Inifile, "Settings", "IP_SubnetMask", tmpsna)
                WriteIniString(ITT_Inifile, "Settings", "IP_Gateway", tmpdga)

                IP_Address = tmpipa
                IP_Address4 = Hex2StringToString(IPF.IpToString4Hex(IP_Address))
                IP_SubnetMask = tmpsna
                IP_SubnetMask4 = Hex2StringToString(IPF.IpToString4Hex(IP_SubnetMask))
                If tmpdga = "" Then
                    tmpdga = "0.0.0.0"
                End If
                IP_Gateway = tmpdga
                IP_Gateway4 = Hex2StringToString(IPF.IpToString4Hex(IP_Gateway))

                If Tmp_done Then
                    LocalHostIP = tmpipa
                    If Tmp_NetRestartRequired Then
                        LogText = lg(26) & " -> " & tmpipa & " - " & tmpsna & " - " & tmpdga
                        LogText = LogText & ControlChars.NewLine & "(" & lg(27) & ")"
                        MsgBox(LogText, vbExclamation)
                        CancelProgramRequest = True     'Set as global parameter
                    End If
                End If
                '*******************************************************************************************
                NetworkStateChanged = True
                itt4ConfigDone = True
            Case "V"
                If ndx <> 1 Then
                    LogText = "LEN"
                    GoTo verderror
                End If
                SendData = "v" & PELSAZO_TypSNr5 & (Chr(My.Application.Info.Version.Major And 255) & Chr(My.Application.Info.Version.Minor And 255))
                SendData = SendData & StringS("0", 11)
                Udp1SendReturnData(udpSock1, SendData)

            Case Else
                LogText = "CMD"
                GoTo verderror
        End Select
        Return 0
verderror:
        SendData = "e" & PELSAZO_TypSNr5 & LogText
        Udp1SendReturnData(udpSock1, SendData)
EXIT_RTN:
        Return 0
ERR_RTN:
        ErrText = Err.Description
        ErrNumber = Err.Number And &HFFFF
        If ErrNumber = 6 Then
            Resume Next
        End If
        AddToRtb1(using2S("Udp1HandleData - Error: # - #", ErrNumber, ErrText), Color.Red, True)
        If ComBusySet Then ComSendReceiveActive = False
        udpSock1.xClose()
        Resume EXIT_RTN
    End Function
    '*************************************************************************
    'End of HandleUdp1Data
    '*************************************************************************

    Private Sub udpSock1_DataArrival(bytesTotal As Integer) Handles udpSock1.DataArrival
        '*********************************************************************
        'Purpose: Arrival Event
        'Called by: udpSock1 (automatic)
        'Calls: HandleUdp1Data
        'Input: bytesTotal (# data bytes)
        'Output: logging only
        '*********************************************************************
        Dim xdata As String = ""
        udpSock1.GetData(xdata)
        AddToRtb1(using1I("DataArrival - Bytes: #", bytesTotal), Color.Black, False)
        AddToRtb1("RemoteHostIP: " & udpSock1.RemoteHostIP, Color.Black, False)
        AddToRtb1("RemotePort: " & udpSock1.RemotePort, Color.Black, False)
        If Not Show_udp19021F Then
            AddToRtb1("Nothing done...", Color.DarkGreen, False)
            AddToRtb1("INFO: Broadcast no more active.!", Color.DarkGreen, False)
        Else
            HandleUdp1Data(xdata)
        End If
        AddToRtb1("------------------------------------------------------------------------------------", Color.Black, False)
    End Sub
    Private Sub udpSock1_xError(Number As Integer, Description As String, Source As String) Handles udpSock1.xError
        AddToRtb1(using2S("udpSock1_Error - Number: # - Description: #", Number, Description) & " - Source: " & Source, Color.DarkRed, True)
    End Sub
    Private Sub udpSock1_Close() Handles udpSock1.Close
        AddToRtb1("udpSock1_Close", Color.Blue, False)
    End Sub

    Private Sub tcpListenerSocket_ConnectionRequest(Handle As Integer) Handles tcpListenerSocket.ConnectionRequest
        AddToRtb3("tcpListenerSocket - ConnectionRequest - " & Handle, Color.Blue, False)
        If Not tcpSocket Is Nothing Then
            Dim reqSocket As Socket
            reqSocket = tcpListenerSocket.Accept(Handle)
            AddToRtb3("tcpListenerSocket - ConnectionRequest cancelled.!", Color.Red, False)
            reqSocket.Shutdown(SocketShutdown.Both)
            reqSocket.Close()
            reqSocket = Nothing
        Else
            TcpCheckConnectionDurationTimer(ALIVE_INTERVAL_5, 1)
            tcpSocket = New winsock
            tcpSocket.AcceptedSocket = tcpListenerSocket.Accept(Handle)
        End If
    End Sub
    Private Sub tcpListenerSocket_xError(Number As Integer, Description As String, Source As String) Handles tcpListenerSocket.xError
        AddToRtb3(using2S("tcpListenerSocket_Error - Number: # - Description: #", Number, Description) & " - Source: " & Source, Color.DarkRed, True)
        CloseTcpListenerRequired = True
        tcpListenerCloseTimer.Interval = 500
        tcpListenerCloseTimer.Enabled = True
    End Sub
    Private Sub tcpListenerSocket_Close() Handles tcpListenerSocket.Close
        AddToRtb3("tcpListenerSocket_Close", Color.Blue, False)
    End Sub

    Private Function TcpSendReturnData(xsock As winsock, sData As [String]) As Boolean
        '*****************************************************************************************
        'Purpose  : Sends the encrypted return data via xsock
        'Calls    : AES.Encrypt4, M16C_crc16
        'Input    : The data to send
        'Output   : Always False
        '*****************************************************************************************
        Dim Errldx As Integer
        Dim Tmp16C_crc16 As Short
        Dim i As Integer
        Dim d_in(15) As Byte
        Dim EncrypCnt As Integer
        Dim ndx As Integer
        Dim AESKey As String
        Dim SendLen As Integer
        Dim s As String
        Dim EncrypData As String
        Dim HexData As String
        Dim HexDataLen As Integer
        Dim TmpCrcvalue As String
        Dim NewCRC16_HByte As Byte
        Dim NewCRC16_LByte As Byte

        On Error GoTo ERR_RTN


        If AESKey32 = "" Then
            AESKey = AES(False)
        Else
            AESKey = AESKey16
        End If

        SendLen = Len(sData)
        HexDataLen = SendLen
CheckSendLen:
        If (HexDataLen Mod 15) <> 0 Then
            sData = sData + Chr(0)
            HexDataLen = Len(sData)
            GoTo CheckSendLen
        End If

        Tmp16C_crc16 = 0
        EncrypCnt = HexDataLen \ 15
        EncrypData = Chr(2) + Chr((EncrypCnt * 16) + 2)
        HexData = ""
        For ndx = 1 To HexDataLen Step 15
            Errldx = Errldx + 1
            If Errldx = EncrypCnt Then
                d_in(0) = 16 + SendLen
            Else
                d_in(0) = 15
                SendLen = SendLen - 15
            End If
            For i = 0 To 14
                d_in(i + 1) = Asc(Mid(sData, ndx + i, 1))
            Next
            AES.Encrypt4(d_in, AESKey, 10)
            For i = 0 To 15
                EncrypData = EncrypData + Chr(d_in(i))
                HexData = HexData & hex0(d_in(i), 2)
                Tmp16C_crc16 = M16C_crc16(d_in(i), Tmp16C_crc16)
            Next i
        Next ndx

        TmpCrcvalue = hex0(Tmp16C_crc16, 4)
        NewCRC16_HByte = valHexStrB(Mid(TmpCrcvalue, 1, 2))
        NewCRC16_LByte = valHexStrB(Mid(TmpCrcvalue, 3, 2))
        EncrypData = EncrypData + Chr(NewCRC16_LByte) + Chr(NewCRC16_HByte) + Chr(3)

        s = "TcpSendReturnData - DataLen: " & Len(EncrypData)
        AddToRtb3(s, Color.DarkViolet, False)
        xsock.SendData(EncrypData)
EXIT_RTN:
        Return 0
        '*****************************************************************************************
        'Error handling
        '*****************************************************************************************
ERR_RTN:
        s = "TcpSendReturnData - Error: " & (Err.Number And &HFFFF) & " - " & Err.Description
        AddToRtb3(s, Color.DarkViolet, True)
        Resume EXIT_RTN
    End Function
    '*************************************************************************
    'End of TcpSendReturnData
    '*************************************************************************

End Class
