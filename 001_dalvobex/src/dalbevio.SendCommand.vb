' Sends commands to attached devices over a serial port or TCP, and dials or hangs up a
' Hayes-style modem for remote links. Send_Command is the entry point. It sorts DeviceTyp into
' shared family flags and settles whether a short acknowledge, a data request or both are sent. It
' then opens the port, routes the "&" and "%" commands to the modem routines, scales the timeouts
' and picks serial settings before calling the request routines. Send_BI_Command and
' Send_KDS_Command send a frame that the caller has already built in sendbuf, poll the line, and
' validate the reply into recvbuf. Option Compare Text makes every string comparison here
' case-insensitive, including Select Case on cmd1.
Option Compare Text
Option Strict On
Option Explicit On
Imports skwcomm4.xcomm
Imports sylevio.xsock

Partial Public Class domcom


#Region "shared vars jetzt"

#End Region

#Region "owncom"
    ''' <summary>
    ''' Returns True only when recv appears in the collected reply. retinfo gathers any echo plus
    ''' the reply with doubled line ends removed. It returns False on cancel, on a comm error
    ''' (retinfo then holds the error text) or on a runtime error.
    ''' </summary>
    Private Function Modem_Send(ByVal send As String, ByVal recv As String, ByVal xwait As Integer, ByRef retinfo As String) As Boolean
        retinfo = ""
        If CancelRequest Then Exit Function
        Clear_Comm()
        'receive is a fix string !!!!
        On Error GoTo xErrHandler
        Dim xData As String
        Dim send1 As String
        ' A reply counts as finished only when the received text ends with recv plus CRLF. For
        ' recv "OK" the data must end in "OK" & vbCrLf, so a bare "OK" without a line end keeps
        ' waiting.
        Dim recv1 As String = recv & vbCrLf : Dim length_recv1 As Integer = Len(recv1)
        Dim retcount As Integer
        If send = "+++" Then
            ' The escape sequence is sent as three single "+" characters with no line end: 1400 ms
            ' of silence before, 300 ms between each. retinfo is preset to "+++" so the escape
            ' shows in the returned text.
            Pause(1400)
            send1 = send
            Comm_Output = "+"
            Pause(300)
            Comm_Output = "+"
            Pause(300)
            Comm_Output = "+"
            retinfo = send
        Else
            send1 = send & vbCrLf
            Comm_Output = send1
        End If

        Dim loop_ok As Boolean
        Do
            ' Each outer pass re-arms the full xwait. A second pass only happens when the received
            ' text was exactly the echo of the command.
            xTimer(xwait, 1)
            loop_ok = True
            xData = ""
            Do
                System.Windows.Forms.Application.DoEvents()
                retcount = Get_CommData(xData)
                If retcount < 0 Then
                    retinfo = xData
                    Exit Function
                ElseIf retcount > 0 Then
                    If Right(xData, length_recv1) = recv1 Then
                        loop_ok = False : Exit Do
                    Else
                        ' Once partial data has arrived, the wait is re-armed with 400 instead of
                        ' xwait, so a short gap after the first characters ends the pass.
                        xTimer(400, 1)
                    End If
                Else
                    System.Windows.Forms.Application.DoEvents()
                End If
                If xTimer(0, 2) = True Then
                    ' On expiry with a cancel pending, a bare line end is sent to stop the modem,
                    ' and the function returns False with empty retinfo.
                    If CancelRequest Then
                        Comm_Output = vbCrLf : retinfo = ""
                        Exit Function
                    End If
                    Exit Do
                End If
            Loop
            If xData <> "" Then
                ' A trailing CR is completed to CRLF so that an echo can compare equal to send1,
                ' which always ends in CRLF.
                If Right(xData, 1) = Chr(13) Then xData = xData & Chr(10)
            End If
            If loop_ok = False Then Exit Do
            ' If the echo alone came back, it is kept in retinfo and the loop waits again for the
            ' real reply. Any other unmatched text ends the waiting.
            If xData = send1 Then
                retinfo = RemoveDblCrLf(xData)
            Else
                Exit Do
            End If
        Loop
        xData = RemoveDblCrLf(xData)
        ' This final test looks for recv anywhere in the text. A reply that timed out without the
        ' line-end tail still succeeds if recv occurs in it.
        If InStr(1, xData, recv, vbTextCompare) = 0 Then
            retinfo = RemoveDblCrLf(retinfo & xData) : Exit Function
        End If
        retinfo = RemoveDblCrLf(retinfo & xData)
        Modem_Send = True
        Exit Function
xExit:
        Exit Function
' Any runtime error resumes at xExit, so the function returns False with retinfo as far as it got.
xErrHandler:
        Dim ErrNr As Integer = Err.Number
        Dim ErrMsg As String = Err.Description
        Resume xExit
    End Function
    ''' <summary>
    ''' sendbuf(0) holds the dial string length plus 200, and the characters follow in sendbuf(1)
    ''' onward. For example, 212 gives a 12-character string. A value of 200 or less returns -20.
    ''' sendbuf(0) is lowered in place, so calling again on the same buffer finds 12 and fails with
    ''' -20.
    ''' </summary>
    Private Function Modem_Connect(ByVal DeviceTyp As Byte, ByRef retinfo As String) As Integer
        Dim ret_code As Integer
        Dim retinfo2, s1 As String
        retinfo2 = ""
        retinfo = ""
        If sendbuf(0) <= 200 Then ret_code = -20 : GoTo ErrorExit
        sendbuf(0) = CByte(sendbuf(0) - 200)
        s1 = ""
        Dim i1 As Integer
        For i1 = 1 To sendbuf(0)
            s1 = s1 & Chr(sendbuf(i1))
        Next
        ' The modem gets three tries to answer AT with OK. After the third failure the result is
        ' -21.
        For i1 = 1 To 3
            If Modem_Send("AT", "OK", WAIT_OK, retinfo) Then Exit For
            If i1 = 3 Then ret_code = -21 : GoTo ErrorExit
        Next
        Pause(100)
        ' A CONNECT sets IsModem, which makes later Send_Command calls multiply their timeouts
        ' until a "&" or "%" command clears it.
        If Modem_Send(s1, "CONNECT", WAIT_CONNECT, retinfo) = True Then
            IsModem = True
            Return 0
        End If
        ' Without CONNECT, a bare line end is sent and whatever the modem still reports is
        ' appended before returning -22.
        Modem_Send("", "", WAIT_OK, retinfo2)
        retinfo = RemoveDblCrLf(retinfo & retinfo2) : ret_code = -22
ErrorExit:
        Return ret_code
    End Function
    ''' <summary>
    ''' Tries the escape up to three times. After each successful escape it tries ATH up to three
    ''' times. The first OK to ATH returns 0 with that reply; otherwise the result is -23.
    ''' </summary>
    Private Function Modem_Disconnect(ByVal DeviceTyp As Byte, ByRef retinfo As String) As Integer
        Dim ret_code As Integer
        Dim retinfo1, retinfo2 As String
        retinfo1 = "" : retinfo2 = ""
        For i1 As Integer = 1 To 3
            If Modem_Send("+++", "OK", 4000, retinfo1) = True Then
                For i2 As Integer = 1 To 3
                    If Modem_Send("ATH", "OK", 4000, retinfo2) = True Then
                        retinfo = retinfo2 : Return 0
                    End If
                Next
            End If
        Next
        ' Modem_Send clears its retinfo on every call, so this holds only the text of the last
        ' escape and hangup attempts.
        retinfo = RemoveDblCrLf(retinfo1 & retinfo2) : ret_code = -23
        Return ret_code
    End Function
#End Region

#Region "old Com-Object"
#End Region

#Region "sendet ein Kommando an das Displaybox"

    ''' <summary>
    ''' Returns 0 on success, or a negative or device code from the path taken: -9 when no TCP or
    ''' comm object exists, -6 when the port will not open, the modem codes, or the retcode of the
    ''' request routines.
    ''' </summary>
    Function Send_Command(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal cmd1 As String, ByVal xblock As Integer, ByVal timeout1 As Integer, ByVal timeout2 As Integer, ByVal waitdata As Integer, ByVal ShortAck As Boolean, ByVal IncludeDataRequest As Boolean, ByVal IsHandheld As Boolean, ByVal SendViaTCP As Boolean, ByVal UseIRDongle As Boolean, ByRef retinfo As String) As Integer
        Dim ComSettings As String, retcode As Integer
        Dim AllreadyWaited As Integer
        Dim DoConnect, DoDisconnect As Boolean

        ' The family flags are shared fields, reset on every call so that an earlier device's
        ' classification cannot carry over.
        IsOemDevice = False : IsButReader = False : IsButDevice = False : IsKdsDevice = False : IsPtgDevice = False
        IsDallevex = False : IsProDevice = False
        IsAcmReader = False : IsAcmDevice = False : IsAcm3Reader = False : IsAcm3Device = False

        If DeviceTyp = 8 Or DeviceTyp = 9 Then IsOemDevice = True
        ' A handheld whose HandheldTyp is 8 or 9 also counts as OEM, whatever DeviceTyp says.
        If IsOemDevice = False Then If IsHandheld Then If HandheldTyp = 8 Or HandheldTyp = 9 Then IsOemDevice = True
        If IsOemDevice = False Then
            IsButReader = CBool(DeviceTyp = TYP_BUTLER_READER)
            If IsButReader = True Then
                ' A butler reader is rewritten to type 22, so the request routines below receive
                ' 22 rather than the reader type.
                DeviceTyp = 22
                IsButDevice = True
            Else
                ' Types from 64 through TYP_PRO_F are Pro devices and skip the Select below.
                IsProDevice = Not (DeviceTyp < 64 Or DeviceTyp > TYP_PRO_F)
                If IsProDevice = False Then
                    Select Case DeviceTyp
                        Case 21 : IsOemDevice = True
                        Case 22 : IsButDevice = True
                        Case 23 : IsKdsDevice = True
                        Case 24 : IsPtgDevice = True
                        Case TYP_BSL_PRO_20, &H21, &H22 : IsProDevice = True
                        Case &H31, &H33 'ACM500 pro reader
                            ' Reader variants force IsHandheld False. This enables the pause
                            ' before the data request and changes what the request routines
                            ' receive.
                            IsAcmReader = True : IsAcmDevice = True : IsHandheld = False
                        Case &H32, &H34 'ACM500 wake up reader
                            IsAcmDevice = True
                        Case &H35, &H3B, &H3D 'ACM500 pro reader 3
                            IsAcmReader = True : IsAcmDevice = True : IsAcm3Reader = True : IsAcm3Device = True : IsHandheld = False
                        Case &H36, &H3C, &H3E, &H3F 'ACM500 wake up reader 3
                            IsAcmDevice = True : IsAcm3Device = True
                        Case Else
                            ' Any type not matched above counts as Dallevex only within &HC0 to
                            ' &HCF. Otherwise all flags stay False and the default 9600,e,8,1
                            ' settings apply.
                            IsDallevex = Not (DeviceTyp < TYP_DALLEVEX_0 Or DeviceTyp > TYP_DALLEVEX_F)
                    End Select
                End If
            End If
        End If
        ' For the recognized families, a short acknowledge survives only for Pro, ACM or OEM
        ' devices with cmd1 ">". In every other case it is either dropped in favor of the data
        ' request or, with no data request wanted, the call returns 0 without sending anything.
        ' Unrecognized types keep ShortAck as given.
        If IsProDevice Or IsAcmDevice Or IsOemDevice Or IsDallevex _
                                           Or IsPtgDevice Or IsButDevice Or IsKdsDevice Then
            If ShortAck Then
                If IsProDevice Or IsAcmDevice Or IsOemDevice Then
                    If cmd1 <> ">" Then
                        If IncludeDataRequest = False Then
                            Return 0
                        Else
                            ShortAck = False
                        End If
                    End If
                Else
                    If IncludeDataRequest = False Then
                        Return 0
                    Else
                        ShortAck = False
                    End If
                End If
            End If
        End If
        Select Case cmd1
            ' "&" dials and "%" hangs up. Both clear IsModem first, so a failed dial leaves the
            ' link treated as direct.
            Case "&" : DoConnect = True : IsModem = False
            Case "%" : DoDisconnect = True : IsModem = False
        End Select

        retinfo = "" : Crypto_Handheld = False : CancelRequest = False : IsTCP = SendViaTCP
        If IsTCP Then
            If TcpObject Is Nothing Then Return -9
        Else
            If ComObject Is Nothing Then Return -9
        End If
        ' The port is opened lazily. Over TCP a settle wait follows: 2 for ">" and 20 otherwise.
        If Comm_PortOpen = False Then
            If Open_Comm(retinfo) = False Then Return -6
            If IsTCP Then
                If cmd1 = ">" Then
                    DoWait(2)
                Else
                    DoWait(20)
                End If
                System.Windows.Forms.Application.DoEvents()
            End If
        End If

        If DoConnect Then
            Return Modem_Connect(DeviceTyp, retinfo)
        ElseIf DoDisconnect Then
            Return Modem_Disconnect(DeviceTyp, retinfo)
        End If

        Dim xBlock1 As Integer
        ' A block of -1 becomes 0 only for the short acknowledge. Send_Data_Request still receives
        ' the original xblock.
        If xblock = -1 Then xBlock1 = 0 Else xBlock1 = xblock

        ' Timeouts are scaled for slow links. For a modem, timeout1 500 and timeout2 1000 become
        ' 2000 and 6000. Over TCP, families other than KDS double only timeout2; KDS and
        ' unrecognized types get double timeout1 and triple timeout2.
        If IsModem Or IsTCP Then
            If IsModem Then
                timeout1 = timeout1 * 4 : timeout2 = timeout2 * 6
            ElseIf IsTCP Then
                If IsProDevice Or IsAcmDevice Or IsOemDevice Or IsDallevex Or IsButDevice Or IsPtgDevice Then
                    timeout2 = timeout2 * 2
                Else
                    timeout1 = timeout1 * 2 : timeout2 = timeout2 * 3
                End If
            End If
        Else
            ' The first matching flag wins in the order OEM, butler, KDS, PTG, ACM, Dallevex, Pro.
            ' Settings are written only when they differ from the current ones.
            If IsOemDevice Then
                ComSettings = OEM_ComSettings
                If Comm_Settings <> ComSettings Then Comm_Settings = ComSettings
            ElseIf IsButDevice Then
                ComSettings = BUT_ComSettings
                If Comm_Settings <> ComSettings Then Comm_Settings = ComSettings
            ElseIf IsKdsDevice Then
                ComSettings = KDS_ComSettings
                If Comm_Settings <> ComSettings Then Comm_Settings = ComSettings
            ElseIf IsPtgDevice Then
                ComSettings = PTG_ComSettings
                If Comm_Settings <> ComSettings Then Comm_Settings = ComSettings
            ElseIf IsAcmDevice Then
                ComSettings = ACM_ComSettings
                If Comm_Settings <> ComSettings Then Comm_Settings = ComSettings
            ElseIf IsDallevex Then
                ComSettings = THK_ComSettings
                If Comm_Settings <> ComSettings Then Comm_Settings = ComSettings
            ElseIf IsProDevice Then
                ComSettings = PRO_ComSettings
                If Comm_Settings <> ComSettings Then Comm_Settings = ComSettings
            Else
                If Comm_Settings <> "9600,e,8,1" Then Comm_Settings = "9600,e,8,1"
            End If
        End If
        If ShortAck Then
            If Send_ShortAck_Request(cmd1, xBlock1, timeout1, DeviceTyp, DeviceSNr, IsHandheld, UseIRDongle, retcode, AllreadyWaited, retinfo) = False Then
                ' Codes 5 and 8 from the short acknowledge are tolerated when a data request
                ' follows. Any other failure is returned at once.
                If retcode = 5 Or retcode = 8 Then
                    If IncludeDataRequest = False Then Return retcode
                Else
                    Return retcode
                End If
            End If
            If IncludeDataRequest Then
                If IsHandheld = False Then
                    ' The pause before the data request depends on the command: F adds 1000, G
                    ' 3000, H 1200, others the time the acknowledge reported. Lowercase letters
                    ' match too.
                    Select Case cmd1
                        Case "F" : Pause(waitdata + 1000)
                        Case "G" : Pause(waitdata + 3000)
                        Case "H" : Pause(waitdata + 1200)
                        Case Else : Pause(waitdata + AllreadyWaited)
                    End Select
                End If
            Else
                ' Without a data request, the call waits the reported time, or 2 or 20 if none was
                ' reported, and then returns 0.
                If AllreadyWaited > 0 Then
                    DoWait(AllreadyWaited)
                Else
                    If cmd1 = ">" Then
                        DoWait(2)
                    Else
                        DoWait(20)
                    End If
                End If
                System.Windows.Forms.Application.DoEvents()
                Return 0
            End If
        End If
        ' The data request uses the scaled timeout2 and the original xblock.
        If Send_Data_Request(cmd1, xblock, timeout2, DeviceTyp, DeviceSNr, IsHandheld, UseIRDongle, retcode, retinfo) = True Then Return 0
        Return retcode
    End Function

    ''' <summary>
    ''' Returns True only for a reply of the expected length that echoes the command, passes the
    ''' command checks and the XOR checksum. xdata then holds the payload bytes for that command.
    ''' Otherwise retcode is -5 (timeout or reader error), -8 (bad frame), 2 or 20 (device
    ''' refusals), or the negative comm error.
    ''' </summary>
    Private Function Send_BI_Command(ByVal cmd1 As String, ByVal xwait As Integer, ByRef retcode As Integer, ByRef xdata As String, ByRef retinfo As String) As Boolean
        Dim send_string, recv_string, xdata1 As String
        Dim i1, xlen As Integer
        send_string = "" : recv_string = ""
        Dim s_rec_len As Integer
        Dim exitloop, done As Boolean
        retcode = 0 : xdata = ""

        ' Command byte &HA expects a 12-byte reply; every other command expects 6 bytes.
        If sendbuf(1) = &HA Then s_rec_len = 12 Else s_rec_len = 6
        Dim s1_len, chksum As Integer
        chksum = 0
        For i1 = 1 To sendbuf(0)
            ' The last byte of the frame is overwritten with the XOR of the bytes before it. For
            ' bytes &H01, &H02, &H04 with sendbuf(0)=4, sendbuf(4) becomes &H07.
            If i1 < sendbuf(0) Then chksum = chksum Xor sendbuf(i1) Else sendbuf(i1) = CByte(chksum)
            send_string = send_string & Chr(sendbuf(i1))
        Next
        Clear_Comm()
        ' With an AES index set, the frame is encoded before sending. The reply is decoded in
        ' 16-character units and appended to recv_string.
        If DallevexAESIndex > 0 Then
            send_string = THK_Encode_1_15(send_string)

            Comm_Output = send_string
            xTimer(xwait, 1)
            exitloop = True
            System.Windows.Forms.Application.DoEvents()
            Dim recv_string1 As String = ""
            recv_string = ""

            Do
                xlen = Get_CommData(recv_string1)
                If xlen < 0 Then
                    retinfo = recv_string1
                    retcode = xlen
                    Exit Function
                ElseIf xlen > 0 Then
                    i1 = Len(recv_string1)
                    If i1 > 240 Then
                        ' More than 240 raw characters stores the marker "LEN". Its length of 3
                        ' cannot match 6 or 12 and "L" is no status byte, so it ends as retcode -8
                        ' with the marker in hex in retinfo. "AES" below takes the same path.
                        recv_string = "LEN" : s1_len = Len(recv_string) : exitloop = False : Exit Do
                    End If
                    ' Raw data is decoded only when its length is a multiple of 16. The raw buffer
                    ' is then cleared, so partial units keep accumulating until complete.
                    If i1 Mod 16 = 0 Then
                        xdata1 = THK_Decode_1_15(recv_string1, done)
                        If xdata1 = "" Then
                            recv_string = "AES" : s1_len = Len(recv_string) : exitloop = False : Exit Do
                        End If
                        recv_string = recv_string & xdata1 : s1_len = Len(recv_string)
                        recv_string1 = ""
                        ' The loop ends early only when the decoder reports done and enough
                        ' decoded bytes exist. Otherwise each new chunk re-arms the full xwait.
                        If done = True Then If s1_len >= s_rec_len Then exitloop = False : Exit Do
                    End If
                    xTimer(xwait, 1)
                Else
                    System.Windows.Forms.Application.DoEvents()
                End If
                If xTimer(0, 2) Then
                    Exit Do
                End If
            Loop
        Else
            ' While a programming reader is active, the raw outgoing and incoming strings are
            ' raised as events. The encrypted path does not raise them.
            If _ProgReaderActive Then RaiseEvent BI_BeforeSendData(send_string)
            Comm_Output = send_string
            System.Windows.Forms.Application.DoEvents()
            xTimer(xwait, 1)
            exitloop = True
            recv_string = ""
            Do
                xlen = Get_CommData(recv_string)
                If xlen < 0 Then
                    retinfo = recv_string
                    retcode = xlen
                    Exit Function
                ElseIf xlen > 0 Then
                    s1_len = Len(recv_string)
                    If s1_len >= s_rec_len Then
                        exitloop = False : Exit Do
                    End If
                    xTimer(xwait, 1)
                Else
                    System.Windows.Forms.Application.DoEvents()
                End If
                If xTimer(0, 2) Then
                    Exit Do
                End If
            Loop
            If _ProgReaderActive Then RaiseEvent BI_ReceivedData(recv_string)
        End If

        Dim blockok As Boolean
        If exitloop = True Then
            ' On timeout, a 6-byte reply to a 12-byte command that starts with &H85 is read as
            ' status 20. Anything else gives -5 with a hex dump.
            If s_rec_len = 12 And s1_len = 6 Then If Asc(Mid(recv_string, 1, 1)) = &H85 Then retcode = 20 : Exit Function
            retinfo = HexAsciiStr(recv_string) : retcode = -5
        Else
            ' recvbuf(0) is a byte, so the length is clipped to 255 and recvbuf holds the reply
            ' 1-based.
            If s1_len > 255 Then s1_len = 255
            recvbuf(0) = CByte(s1_len)
            For i1 = 1 To s1_len
                recvbuf(i1) = CByte(Asc(Mid(recv_string, i1, 1)))
            Next
            blockok = s1_len = s_rec_len
            If blockok = True Then blockok = recvbuf(1) = sendbuf(1)
            If blockok = False Then
                ' A frame of the wrong length or command byte is checked for a status in byte 1:
                ' &H85 gives 20, &H86 and &H88 give 2, &H87 gives -5. &H81 to &H84 and all others
                ' fall through to -8.
                Select Case recvbuf(1)
                    Case &H81, &H82, &H83, &H84
                    Case &H85 : retcode = 20 : Exit Function
                    Case &H86 : retcode = 2 : Exit Function
                    Case &H87 : retcode = -5 : Exit Function
                    Case &H88 : retcode = 2 : Exit Function
                End Select
            End If
            ' For most commands, bytes 2 and 3 must echo the request. Some commands instead check
            ' byte 2 against a fixed value or against the request minus 1, and refuse with 2 on
            ' mismatch. cmd1 "9" skips these checks.
            If blockok = True AndAlso cmd1 <> "9" Then
                Select Case sendbuf(1)
                    Case &H46, &H51, &H56, &H5C, &H5D, &H5F
                        'programming card, program card command
                    Case &H55
                        'programming card
                        blockok = recvbuf(2) = BI_CMD_TESTMODE_RDR_ON
                        If blockok = True Then
                        Else : retcode = 2 : Exit Function
                        End If
                    Case &H5E
                        'read fixed segment
                        blockok = recvbuf(2) = sendbuf(2) - 1
                        If blockok = True Then
                        Else : retcode = 2 : Exit Function
                        End If
                    Case &H50 'read cmac of fixed segment 
                        blockok = recvbuf(2) = sendbuf(2)
                        If blockok = True Then
                        Else : retcode = 2 : Exit Function
                        End If
                    Case Else
                        blockok = recvbuf(2) = sendbuf(2)
                        If blockok = True Then blockok = recvbuf(3) = sendbuf(3)
                End Select
            End If
            If blockok = True Then
                ' The reply checksum is the XOR of all bytes but the last, the same rule used for
                ' sending.
                Dim CalcCheckSum As Integer : CalcCheckSum = 0
                For i1 = 1 To s1_len - 1
                    CalcCheckSum = CalcCheckSum Xor recvbuf(i1)
                Next
                blockok = recvbuf(s1_len) = CalcCheckSum
            End If
            If blockok = False Then
                recv_string = "" : For i1 = 1 To s1_len : recv_string = recv_string & Chr(recvbuf(i1)) : Next
                retinfo = HexAsciiStr(recv_string) : retcode = -8
            Else
                If cmd1 = "9" Then
                    ' For cmd1 "9", bytes 2 to 5 are returned.
                    xdata = Chr(CInt(recvbuf(2))) & Chr(CInt(recvbuf(3))) & Chr(CInt(recvbuf(4))) & Chr(CInt(recvbuf(5)))
                Else
                    Select Case sendbuf(1)
                        Case &H1, &H8 'drv_cmd_stop
                            xdata = Chr(CInt(recvbuf(4)))
                        Case &HA
                            xdata = Chr(CInt(recvbuf(4))) & Chr(CInt(recvbuf(5))) & Chr(CInt(recvbuf(6))) & Chr(CInt(recvbuf(7)))
                            xdata = xdata & Chr(CInt(recvbuf(8))) & Chr(CInt(recvbuf(9))) & Chr(CInt(recvbuf(10))) & Chr(CInt(recvbuf(11)))
                        Case &H18
                            ' Command &H18 returns no payload. It waits out the remaining timer in
                            ' 100-unit steps while keeping the UI responsive.
                            Do Until xTimer(0, 2) = True
                                DoWait(100) : System.Windows.Forms.Application.DoEvents()
                            Loop
                        Case &H46
                            xdata = Chr(CInt(recvbuf(2))) & Chr(CInt(recvbuf(3))) & Chr(CInt(recvbuf(4))) & Chr(CInt(recvbuf(5)))
                        Case &H56  'special for testmode SI_CMD_TESTMODE_RDR_GET(1); 
                            ' Test-mode replies map byte 2 to a one-character code: &H20→5, &H40→2
                            ' (or &HF2 when byte 5 is &HFF), &H60→3, &H80→4, &HFF with bytes 3 to
                            ' 5 all &HFF→1. Other values give 1 only while a programming reader is
                            ' active, else refusal 2.
                            Select Case recvbuf(2)
                                Case &H20 : xdata = Chr(&H5)
                                Case &H40 : xdata = Chr(&H2) : If recvbuf(5) = &HFF Then xdata = Chr(&HF2)
                                Case &H60 : xdata = Chr(&H3)
                                Case &H80 : xdata = Chr(&H4)
                                Case &HFF
                                    If recvbuf(3) = &HFF And recvbuf(4) = &HFF And recvbuf(5) = &HFF Then
                                        xdata = Chr(&H1)
                                    Else
                                        If _ProgReaderActive Then
                                            xdata = Chr(&H1)
                                        Else
                                            retcode = 2
                                            Exit Function
                                        End If
                                    End If
                                Case Else
                                    If _ProgReaderActive Then
                                        xdata = Chr(&H1)
                                    Else
                                        retcode = 2
                                        Exit Function
                                    End If
                            End Select
                        Case &H51
                            ' The subcommand in byte 2 must echo the request. Subcommand 1 returns
                            ' three bytes and 2 returns two; anything else is refused with 2.
                            If recvbuf(2) = sendbuf(2) Then
                                If recvbuf(2) = 1 Then
                                    xdata = Chr(CInt(recvbuf(3))) & Chr(CInt(recvbuf(4))) & Chr(CInt(recvbuf(5)))
                                ElseIf recvbuf(2) = 2 Then
                                    xdata = Chr(CInt(recvbuf(3))) & Chr(CInt(recvbuf(4)))
                                Else : retcode = 2 : Exit Function
                                End If
                            Else : retcode = 2 : Exit Function
                            End If
                        Case &H5D
                            If recvbuf(2) = sendbuf(2) - 1 Then
                                ' All three data bytes at &HFF yield an empty xdata rather than
                                ' three &HFF characters.
                                If recvbuf(3) = &HFF And recvbuf(4) = &HFF And recvbuf(5) = &HFF Then
                                    xdata = ""
                                Else
                                    xdata = Chr(CInt(recvbuf(3))) & Chr(CInt(recvbuf(4))) & Chr(CInt(recvbuf(5)))
                                End If
                            Else : retcode = 2 : Exit Function
                            End If
                        Case &H5F 'read fixed segment
                            If recvbuf(2) = sendbuf(2) - 1 Then
                                xdata = Chr(CInt(recvbuf(3))) & Chr(CInt(recvbuf(4)))
                            Else : retcode = 2 : Exit Function
                            End If
                        Case Else
                            ' Commands without their own case, including &H5E and &H50, return
                            ' bytes 4 and 5.
                            xdata = Chr(CInt(recvbuf(4))) & Chr(CInt(recvbuf(5)))
                    End Select
                End If
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Sends sendbuf unchanged, with no checksum added, and waits for more than 10 characters.
    ''' Success needs exactly 11 bytes. xdata becomes bytes 7 to 9 passed through hex0, six
    ''' characters in all. Timeout gives -5 and a bad frame gives -8.
    ''' </summary>
    Private Function Send_KDS_Command(ByVal cmd1 As String, ByVal xwait As Integer, ByRef retcode As Integer, ByRef xdata As String, ByRef retinfo As String) As Boolean
        Dim send_string, recv_string As String
        Dim i1, xlen As Integer
        send_string = "" : recv_string = ""
        Dim s_cmd_len As Integer
        retcode = 0 : xdata = ""
        Clear_Comm()
        For s_cmd_len = 1 To sendbuf(0)
            send_string = send_string & Chr(sendbuf(s_cmd_len))
        Next
        Comm_Output = send_string
        System.Windows.Forms.Application.DoEvents()
        xTimer(xwait, 1)
        Dim exitloop, blockok As Boolean : exitloop = True
        recv_string = ""
        Do
            xlen = Get_CommData(recv_string)
            If xlen < 0 Then
                retinfo = recv_string
                retcode = xlen
                Exit Function
            ElseIf xlen > 0 Then
                i1 = Len(recv_string)
                ' The wait ends as soon as more than 10 characters have arrived. A longer burst
                ' then fails the 11-byte test below.
                If i1 > 10 Then
                    exitloop = False : Exit Do
                Else
                    xTimer(xwait, 1)
                End If
            Else
                System.Windows.Forms.Application.DoEvents()
            End If
            If xTimer(0, 2) Then
                Exit Do
            End If
        Loop
        If exitloop = True Then
            retinfo = HexAsciiStr(recv_string) : retcode = -5
        Else
            If i1 > 255 Then i1 = 255
            recvbuf(0) = CByte(i1)
            For s_cmd_len = 1 To i1
                recvbuf(s_cmd_len) = CByte(Asc(Mid(recv_string, s_cmd_len, 1)))
            Next
            ' The reply must start with byte 109, echo request bytes 2 to 6, and end with the same
            ' byte as sendbuf(11).
            blockok = CBool(i1 = 11)
            If blockok = True Then blockok = CBool(recvbuf(1) = CByte(109))
            If blockok = True Then blockok = CBool(recvbuf(2) = sendbuf(2))
            If blockok = True Then blockok = CBool(recvbuf(3) = sendbuf(3))
            If blockok = True Then blockok = CBool(recvbuf(4) = sendbuf(4))
            If blockok = True Then blockok = CBool(recvbuf(5) = sendbuf(5))
            If blockok = True Then blockok = CBool(recvbuf(6) = sendbuf(6))
            Dim xchk As Integer
            If blockok = True Then
                ' The checksum in byte 10 is the sum of bytes 2 to 9 kept to the low 8 bits. For
                ' example, a sum of &H2A5 must show &HA5.
                xchk = 0
                For s_cmd_len = 2 To i1 - 2
                    xchk = xchk + recvbuf(s_cmd_len)
                Next
                xchk = xchk And &HFF
                blockok = CBool(recvbuf(i1 - 1) = xchk)
            End If
            If blockok = True Then blockok = CBool(recvbuf(i1) = sendbuf(11))
            If blockok = False Then
                recv_string = ""
                For s_cmd_len = 1 To i1
                    recv_string = recv_string & Chr(recvbuf(s_cmd_len))
                Next
                retinfo = HexAsciiStr(recv_string) : retcode = -8 : Exit Function
            End If
            xdata = hex0(CInt(recvbuf(7)), 2) & hex0(CInt(recvbuf(8)), 2) & hex0(CInt(recvbuf(9)), 2)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Only "M" and "R" build a frame; any other command gives -1. A failed exchange passes on
    ''' Send_KDS_Command's retcode.
    ''' </summary>
    Private Function SendToKDS(ByVal cmd1 As String, ByVal xwait As Integer, ByVal block As Integer, ByVal DeviceSNr As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        'cmd1 can be M or R
        Dim xdata As String = ""
        Select Case cmd1
            Case "M", "R" : Build_KDS_Command(cmd1, DeviceSNr, block)
            Case Else : retcode = -1 : Exit Function
        End Select

        If Send_KDS_Command(cmd1, xwait, retcode, xdata, retinfo) = False Then Exit Function
        Select Case cmd1
            ' After a valid reply, "M" still reports -4 with False. "R" returns True with the hex
            ' data in retinfo.
            Case "M" : retcode = -4 : Exit Function
            Case "R" : retinfo = xdata
            Case Else : retcode = -1 : Exit Function
        End Select
        Return True
    End Function
#End Region

End Class
