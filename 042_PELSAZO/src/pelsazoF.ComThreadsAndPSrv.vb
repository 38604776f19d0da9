' Bridges UDP requests and two serial ports to the server. A datagram on udpSock2 is decoded and
' handed to ComSendReceiveThread. That thread either answers directly through HandleUdp2Data or
' forwards the request to xcom1, collects a length-prefixed reply and sends it back encoded over
' udpSock2. ComReceiveThread2 loops forever reading 6-byte transponder frames from xcom2, checks
' and de-duplicates them and passes them to HandleTrsData. SendPSrvAlive and SendPSrvEventData
' contact the server at PSrvIPData:PSrvPort and update PSrvConOk and the success and failure
' counters. The threads coordinate only through shared flags polled with short sleeps and
' DoEvents, so a flag that is set must be cleared on every exit path.
Option Strict Off
Option Explicit On

Imports sylevio
Imports System.Threading
Imports PELSAZO.USINGX

Partial Public Class pelsazoF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on RecvThread, started by udpSock2_DataArrival, and takes its request from udp2Data.
    ''' ComSendReceiveActive stays True from entry until ExitThread, which holds ComReceiveThread2
    ''' back from processing a transponder meanwhile.
    ''' </summary>
    Protected Sub ComSendReceiveThread()
        Dim Error1 As Boolean
        Dim a1 As Boolean
        Dim l1 As Integer
        Dim l2 As Integer = -1
        Dim errKey As String
        Dim lenKey As Integer = 10

        ComSendReceiveActive = True
        Dim rData As String = ""
        HandleUdp2Data(udp2Data, a1, rData)
        ' When HandleUdp2Data sets a1, the answer is already in rData, so the serial exchange is
        ' skipped and rData is encoded and returned at once.
        If a1 = True Then GoTo StartCom

' Spins until comTimerActive clears; xcom1 is not touched while it is set.
WaitPSrvSync:
        If comTimerActive = True Then
            Thread.Sleep(40) : DoEvents()
            GoTo WaitPSrvSync
        End If

        'Wait now if there is no PSrvCon
        If PSrvConOk = False Then
            ' When the server link is down, any status polling flagged by ComStatusPolling2Active
            ' is also waited out.
            Thread.Sleep(40) : DoEvents()
            While ComStatusPolling2Active = True
                Thread.Sleep(40) : DoEvents()
            End While
        End If

WaitSTUActive2:
        ' HandleTrsDataActive is True while ComReceiveThread2 handles a transponder; waiting here
        ' keeps the two threads from working at the same time.
        If HandleTrsDataActive = True Then
            Thread.Sleep(40) : DoEvents()
            GoTo WaitSTUActive2
        End If

        'Port leeren
        Dim Data2 As String
        ' Stale bytes are dropped so the reply read below starts at a frame boundary; each
        ' discarded chunk is logged in red.
        While xcom1.InBufferCount > 0
            Data2 = xcom1.Input
            AddToRtb2("Discarded from xcom1: " & AsciiStr(Data2), Color.Red, True)
            Thread.Sleep(10) : DoEvents()
        End While

        'Daten senden
        xcom1.Output = udp2Data
        ' Cleared once written so the request is not sent twice; DataArrival stores the next
        ' request before starting the next thread.
        udp2Data = ""

        rData = ""
        Dim ReadComCanceled As Boolean = True
        ' The first read window is ALIVE_INTERVAL_5. After each received chunk,
        ' PassThroughTimer(400, 1) re-arms it, so a silence of that length after the last chunk
        ' ends the read.
        PassThroughTimer(ALIVE_INTERVAL_5, 1)
        While PassThroughTimer(0, 2) = False
            Thread.Sleep(4)
            ' CancelProgram leaves through ExitThread, so the flags are still reset.
            If CancelProgram = True Then GoTo ExitThread
            If xcom1.InBufferCount > 0 Then
                Data2 = xcom1.Input

                If rData = "" Then rData = Data2 Else rData = rData & Data2
                l1 = Len(rData)
                ' More than 255 characters counts as a fault and reading stops.
                If l1 > 255 Then Error1 = True : Exit While
                If l1 > 7 Then
                    ' The eighth character holds a length, and the whole frame is that value plus
                    ' lenKey (10), fixed once the buffer first reaches 8 characters. For example,
                    ' Chr(20) at position 8 gives l2 = 30, so the loop stops when exactly 30
                    ' characters are buffered.
                    If l2 = -1 Then l2 = Asc(Mid(rData, 8, 1)) + lenKey
                    ' Only an exact match ends the loop early. A frame that overshoots l2 but
                    ' stays within 255 keeps reading until the timer expires, and is then reported
                    ' below as too many or too few bytes.
                    If l1 = l2 Then ReadComCanceled = False : Exit While
                End If
                PassThroughTimer(400, 1)
            End If
        End While

ReadComError:
        If Error1 = True Then
            errKey = using2I("COM# - Too much bytes (#) received.!", DEVICE_COM_A, l1)
            AddToRtb2(errKey, Color.Red, True)
            GoTo ExitThread
        End If

ReadComCancel:
        If ReadComCanceled = True Then
            ' l1 = 0 means nothing arrived in the window, so this is reported as a timeout rather
            ' than a length error.
            If l1 = 0 Then
                errKey = using1I("COM# - Timeout while waiting for answer", DEVICE_COM_A)
            Else
                errKey = using2I("COM# - Too much or less bytes (#) received.!", DEVICE_COM_A, l1)
            End If
            AddToRtb2(errKey, Color.Red, True)
            GoTo ExitThread
        End If

StartCom:
        ' Both answer paths meet here; rData is encoded with Encode_1_15 and sent to the
        ' RemoteHostIP and RemotePort that udpSock2 currently reports.
        Dim t1 As String = Encode_1_15(rData)
        AddToRtb2(using1I("COM# - Sending answer to ", DEVICE_COM_A) & udpSock2.RemoteHostIP & ":" & udpSock2.RemotePort, Color.DarkViolet, False)
        AddToRtb2("------------------------------------------------------------------------------------", Color.Black, False)
        udpSock2.SendData(t1)

ExitThread:
        ' Every path, including errors and cancel, ends here to re-arm StatusTimer and release
        ' ComSendReceiveActive. A thread aborted by DataArrival never gets here, so DataArrival
        ' does the same reset itself.
        StatusTimer(ALIVE_INTERVAL_5, 1)
        ComSendReceiveActive = False
    End Sub

    ''' <summary>
    ''' Endless loop: each pass reads one 6-byte frame from xcom2, logs it as hex, checks the type
    ''' byte, waits until the other activities are idle, then passes the frame to HandleTrsData with
    ''' duplicate suppression. Every jump to the ComReceiveThread2 label starts a new frame.
    ''' </summary>
    Protected Sub ComReceiveThread2()
        Dim RetryFlag As Boolean
        Dim l4 As Integer
        Dim dData As String
        Dim t1 As String
        Dim a1 As Boolean
        Dim rData As String
        Dim Count1 As Integer
        Dim Error1, Error2 As Boolean
        Dim TrsInfo, TrsNr As String
        Dim LastTrsInfo As String = ""
        Dim LastTrsNr As String = ""

ComReceiveThread2Start:
        On Error GoTo ComReceiveThread2Error
ComReceiveThread2:
        rData = ""
        dData = ""
        TrsInfo = ""
        TrsNr = ""
        l4 = 0
        Count1 = 0
        ' Error1 starts True and is cleared only when exactly 6 characters are collected, so a
        ' partial frame that ends in silence counts as an error.
        Error1 = True
        Error2 = False
        Do
            If xcom2.InBufferCount > 0 Then
                Dim Data2 As String = xcom2.Input
                If rData = "" Then rData = Data2 Else rData = rData & Data2
                l4 = Len(rData)
                If l4 > 6 Then Error2 = True : Exit Do
                If l4 = 6 Then Error1 = False : Exit Do
                ' After any input, Count1 = 6 allows six empty 100 ms polls of silence before a
                ' partial frame is given up. Before the first byte arrives Count1 is 0, so the
                ' loop waits without limit.
                Count1 = 6 : Thread.Sleep(20) : DoEvents()
            Else
                If Count1 > 0 Then
                    Count1 = Count1 - 1
                    If Count1 = 0 Then Exit Do
                End If
                Thread.Sleep(100)
            End If
        Loop

ReadComError:
        If Error2 = True Then
            dData = using2I("COM# - Too much bytes (#) received.!", DEVICE_COM_B, l4)
            AddToRtb2(dData, Color.Red, True)
            GoTo ComReceiveThread2
        End If

ReadComCancel:
        If Error1 = True Then
            dData = using2I("COM# - Too much or less bytes (#) received.!", DEVICE_COM_B, l4)
            AddToRtb2(dData, Color.Red, True)
            GoTo ComReceiveThread2
        End If

        ' The slicing below expects two hex characters per byte: the type at positions 1-2, the
        ' number at 3-10 and the flag byte at 11-12.
        rData = StringToHex2x(rData, False)
        t1 = using2S("COM# - # received", DEVICE_COM_B, rData)
        AddToRtb2(t1, Color.Blue, False)
        DoEvents()

        ' Without AESKey32, the frame is only shown on the info label and is not processed.
        If AESKey32 = "" Then
            AddToInfoLabel(t1, 1500, 24)
            GoTo ComReceiveThread2
        End If

        AddToMiddleLabel("....................", ALIVE_INTERVAL_30, False, Color.Green)

        TrsInfo = Mid(rData, 1, 2)
        TrsNr = Mid(rData, 3, 8)
        ' a1 is True only when the sixth byte reads "01".
        a1 = (Mid(rData, 11, 2) = "01")

ReadComError2:
        If TrsInfo <> "0C" Then
            'COM1 - Invalid intelligent transponder type (xx) received.!
            t1 = using2S("COM# - Invalid intelligent transponder type (#) received.!", DEVICE_COM_B, TrsInfo)
            AddToRtb2(t1, Color.Red, True)
            GoTo ComReceiveThread2
        End If

        'con to PSrv
        HandleTrsDataActive = True

WaitTimer:
        Thread.Sleep(20) : DoEvents()
        ' Waits for CheckStammNrActive to clear, but stops waiting as soon as ElsConOk is False.
        While CheckStammNrActive = True
            If ElsConOk = False Then Exit While
            Thread.Sleep(40) : DoEvents()
        End While

WaitTimer0:
        If comTimerActive = True Then
            Thread.Sleep(40) : DoEvents()
            GoTo WaitTimer0
        End If

WaitForPing:
        If PSrvConOk = False Then
DoPolling:
            Thread.Sleep(40) : DoEvents()
            If ComStatusPolling2Active = True Then GoTo DoPolling
        End If

WaitCheckTrs:
        ' Waits until any running ComSendReceiveThread has finished its serial exchange.
        If ComSendReceiveActive = True Then
            Thread.Sleep(40) : DoEvents()
            GoTo WaitCheckTrs
        End If

        Dim isNewTrs As Boolean = True
        ' Only a frame whose type and number both equal the last successfully handled one consults
        ' TrsDataTimer; any other frame is treated as new.
        If TrsInfo = LastTrsInfo Then
            If TrsNr = LastTrsNr Then
                'Check if the same transpoder in the last 3 seconds
                isNewTrs = TrsDataTimer(0, 2)
            End If
        End If

        If isNewTrs = False Then
            t1 = "Transponder ignored, because the same in the last 3 seconds"
            AddToRtb2(t1, Color.DarkViolet, False)
            AddToMiddleLabel("<<" & lg(55) & ">>", 1000, False, Color.Black)
            ' Each ignored repeat re-arms the timer with 2000, so a transponder presented again
            ' and again keeps pushing the window out.
            TrsDataTimer(2000, 1)
        Else
            ' Only a successful HandleTrsData updates LastTrsInfo and LastTrsNr and arms 3000. On
            ' failure the last values stay as they were and the timer is armed with 0.
            If HandleTrsData(TrsInfo, TrsNr, a1) = True Then
                LastTrsInfo = TrsInfo
                LastTrsNr = TrsNr
                TrsDataTimer(3000, 1)
            Else
                TrsDataTimer(0, 1)
            End If
        End If

ExitComReceiveThread2:
        HandleTrsDataActive = False

RetryFromReadComError:
        ' Only the error handler sets RetryFlag. Errors while reopening xcom2 are ignored, and
        ' jumping to ComReceiveThread2Start installs the error handler again before the next
        ' frame.
        If RetryFlag = True Then
            On Error Resume Next
            RetryFlag = False
            If xcom2.PortOpen = False Then xcom2.PortOpen = True
            On Error GoTo 0
            GoTo ComReceiveThread2Start
        End If
        GoTo ComReceiveThread2

ComReceiveThread2Error:
        ' Err.Number is masked to its low 16 bits for the log.
        AddToRtb2(using2S("ComReceiveThread2 - Error: # - #", CStr(Err.Number And &HFFFF), Err.Description), Color.Red, True)
        xWait0 = 1000
        RetryFlag = True
        ' Resume passes through the clearing of HandleTrsDataActive. RetryFlag makes the restart
        ' reopen xcom2 and re-arm the handler.
        Resume ExitComReceiveThread2
    End Sub

    ''' <summary>
    ''' Returns the seconds from an "hh:mm:ss" time up to the current TimeString, as two characters
    ''' with the high byte first. A time later than now is taken as the previous day: "23:59:50" at
    ''' "00:00:10" gives 10 + 86400 - 86390 = 20, which is returned as Chr(0) &amp; Chr(20).
    ''' </summary>
    Private Function TimeDiff16(ByVal tx As String) As String
        'Timeformat: 00:00:00
        Dim t1 As Integer = valI(Mid(tx, 1, 2))
        Dim t2 As Integer = valI(Mid(tx, 4, 2))
        Dim t3 As Integer = valI(Mid(tx, 7, 2))
        Dim timeInSec As Integer = t1 * 60 * 60 + t2 * 60 + t3
        Dim wx As String = TimeString

        t1 = valI(Mid(wx, 1, 2))
        t2 = valI(Mid(wx, 4, 2))
        t3 = valI(Mid(wx, 7, 2))
        Dim systemTimeInSec As Integer = t1 * 60 * 60 + t2 * 60 + t3
        If timeInSec > systemTimeInSec Then systemTimeInSec = systemTimeInSec + 60 * 60 * 24

        Dim Diff As Integer = systemTimeInSec - timeInSec
        ' Capped at 65535 so the value fits the two output bytes.
        If Diff > 65535 Then Diff = 65535

        Dim t4 As String = hex0(Diff, 4)
        wx = ""
        Dim i1 As Integer
        For i1 = 1 To 4 Step 2
            wx = wx & Chr(valHexStrB(Mid(t4, i1, 2)))
        Next i1
        Return wx
    End Function

    ''' <summary>
    ''' Tests the server by opening a connection to PSrvIPData:PSrvPort (xProtocol 0, ConnectTimeout
    ''' 5) and closing it again; no data is sent. The outcome sets PSrvConOk and increments either
    ''' PSrvConOkCnt or PSrvConFailedCnt.
    ''' </summary>
    Private Function SendPSrvAlive() As Boolean
        On Error GoTo SendError1
        Dim errorNumber As Integer
        Dim xsock1 As New xsock

        With xsock1
            .xProtocol = 0
            .ConnectTimeout = 5
            .Settings = PSrvIPData
            .CommPort = PSrvPort
            .PortOpen = True
        End With
        Thread.Sleep(10)
        AddToRtb2("SendPSrvAlive ok.", Color.Black, False)
        ' Reached only when opening raised no error; the error path resumes at ExitSendPSrvAlive
        ' with the result still False.
        SendPSrvAlive = True

ExitSendPSrvAlive:
        If xsock1 IsNot Nothing Then
            If xsock1.PortOpen = True Then xsock1.PortOpen = False
            xsock1 = Nothing
        End If

        PSrvConOk = SendPSrvAlive
        If PSrvConOk = False Then
            PSrvConFailedCnt = PSrvConFailedCnt + 1
            Exit Function
        End If
        PSrvConOkCnt = PSrvConOkCnt + 1
        Exit Function

SendError1:
        errorNumber = (Err.Number And &HFFFF)
        ' A refused connection (10061) is logged with the third AddToRtb2 argument False; every
        ' other error passes True.
        Dim WithMsg As Boolean = (errorNumber <> 10061) 'WSAECONNREFUSED
        AddToRtb2("SendPSrvAlive - Error: " & errorNumber & " - " & Err.Description, Color.Red, WithMsg)
        Resume ExitSendPSrvAlive
    End Function

    ''' <summary>
    ''' Sends one event record to the server and interprets the single-byte reply. The return value
    ''' becomes PSrvConOk, and WaitRequired is set only for codes 11 and 107.
    ''' </summary>
    Private Function SendPSrvEventData(ByVal xstat As Integer, ByVal sData As String, ByRef WaitRequired As Boolean) As Boolean
        Dim ReturnCode As Byte
        Dim blockNr As Integer
        Dim RemoteData As String
        Dim sockID As Integer
        Dim vimg(15) As Byte
        Dim sockRec As Integer

        WaitRequired = False
        Dim UDPSocket As xsock = Nothing
        On Error GoTo SendError1
        ' Each send attempt pushes the alive timer out to ALIVE_INTERVAL_30; the exit path lowers
        ' it to ALIVE_INTERVAL_5 again on failure.
        PSrvAliveInterval = ALIVE_INTERVAL_30
        PSrvAliveTimer(PSrvAliveInterval, 1)

        Dim i As Integer
        Dim dLen As Integer = Len(sData)
        Dim sLen As Integer = dLen

        'fill zeros
        While sLen Mod 15 <> 0
            sData = sData & vbNullChar
            sLen = Len(sData)
        End While
        RemoteData = Chr(xstat)
        sockRec = sLen \ 15

        ' The packet is Chr(xstat) followed by one encrypted 16-byte block per 15 data bytes. Byte
        ' 0 of a block is 15 for a full block, and for the last block it is 16 plus that block's
        ' real byte count. Example: 20 bytes pad to 30, giving two blocks; the first gets 15 and
        ' leaves dLen = 5, the second gets 21, and the packet is 1 + 32 = 33 characters. An empty
        ' sData sends only Chr(xstat).
        For sockID = 1 To sLen Step 15
            blockNr = blockNr + 1
            If blockNr = sockRec Then
                vimg(0) = CByte(16 + dLen)
            Else
                vimg(0) = 15
                dLen = dLen - 15
            End If

            For i = 0 To 14
                ' Storing the Integer from Asc into a Byte relies on Option Strict Off.
                vimg(i + 1) = Asc(Mid(sData, sockID + i, 1))
            Next i

            AES.Encrypt4(vimg, AESKey16, 10)
            For i = 0 To 15
                RemoteData = RemoteData & Chr(vimg(i))
            Next i
        Next sockID

        UDPSocket = New xsock
        With UDPSocket
            .xProtocol = 0
            .ConnectTimeout = 5
            .Settings = PSrvIPData
            .CommPort = PSrvPort
            .PortOpen = True
        End With

        Dim sendData As String = ""
        ' Waits for the SendEventTimer window (armed with 2000) and keeps only the first input
        ' that arrives.
        SendEventTimer(2000, 1)
        AddToRtb2("EventData -> Host: " & PSrvIPData & ":" & PSrvPort & " - DataLen: " & Len(RemoteData), Color.DarkViolet, False)
        UDPSocket.Output = RemoteData
        While SendEventTimer(0, 2) = False
            DoEvents()
            If UDPSocket.InBufferCount > 0 Then
                sendData = UDPSocket.xInput
                Exit While
            End If
        End While

ReadUdpError:
        If sendData = "" Then
            AddToRtb2("<els4psrv> - No ReturnCode received.!", Color.DarkViolet, False)
            GoTo ExitSendPSrvEventData
        End If

        ' A valid answer is exactly one character; anything else is logged and the call fails.
        If Len(sendData) <> 1 Then
            AddToRtb2("<els4psrv> - Unknown Return Code: " & StringToHex2x(sendData, True) _
                    & "(" & AsciiStr(sendData) & ") received.!", Color.DarkViolet, True)
            GoTo ExitSendPSrvEventData
        End If

ReadUdpOk:
        ReturnCode = Asc(sendData)
        ' Any code other than 107 resets the count, so EventMode is switched off only after more
        ' than three answered 107 replies in a row. On the fourth, the count reaches 4, is reset,
        ' and EventMode is written as "0" to ITT_Inifile. Sends with no reply leave the count
        ' unchanged.
        If ReturnCode <> 107 Then
            InactiveDeviceCount = 0
        End If

        ' The result becomes True for 0, 11, 103, 105, 106 and 107. For 1, 2, 3, 101, 102, 104 and
        ' unknown codes it stays False, and the link counts as failed.
        Select Case ReturnCode
            Case 0 'ACK
                SendPSrvEventData = True
            Case 1 'File busy
                AddToRtb2("<els4psrv> - " & "'File busy' received.!", Color.DarkViolet, True)
            Case 2 'File overflow
                AddToRtb2("<els4psrv> - " & "'File overflow' received.!", Color.DarkViolet, True)
            Case 3 'File other error
                AddToRtb2("<els4psrv> - " & "'File other error' received.!", Color.DarkViolet, True)
            Case 11 'Socket next busy
                AddToRtb2("<els4psrv> - " & "'Socket next busy' received.!", Color.DarkViolet, False)
                WaitRequired = True
                SendPSrvEventData = True
            Case 101 'Unknown IP-Address
                AddToRtb2("<els4psrv> - " & "'Unknown IP-Address' received.!", Color.DarkViolet, True)
            Case 102 'Wrong device type
                AddToRtb2("<els4psrv> - " & "'Wrong device type' received.!", Color.DarkViolet, True)
            Case 103 'Invalid device type
                AddToRtb2("<els4psrv> - " & "'Invalid device type' received.!", Color.DarkViolet, True)
                SendPSrvEventData = True
            Case 104 'Wrong device serial no.
                AddToRtb2("<els4psrv> - " & "'Wrong device serial no.' received.!", Color.DarkViolet, True)
            Case 105 'Invalid data
                AddToRtb2("<els4psrv> - " & "'Invalid data' received.!", Color.DarkViolet, True)
                SendPSrvEventData = True
            Case 106 'Wrong modulo
                AddToRtb2("<els4psrv> - " & "'Wrong modulo' received.!", Color.DarkViolet, True)
                SendPSrvEventData = True
            Case 107 'Inactive device
                AddToRtb2("<els4psrv> - " & "'Inactive device' received.!", Color.DarkViolet, True)
                WaitRequired = True
                SendPSrvEventData = True
                If EventMode = True Then
                    InactiveDeviceCount = InactiveDeviceCount + 1
                    If InactiveDeviceCount > 3 Then
                        InactiveDeviceCount = 0
                        EventMode = False
                        WriteIniString(ITT_Inifile, "Settings", "EventMode", "0")
                        AddToRtb2("Switching off EventMode (Inactive device)", Color.Blue, True)
                    End If
                End If
            Case Else
                AddToRtb2("<els4psrv> - Unknown Return Code: " & ReturnCode & " received.!", Color.DarkViolet, True)
        End Select

ExitSendPSrvEventData:
        ' Every path, errors included, ends here. The socket is closed, PSrvConOk follows the
        ' result, a failure lowers the alive interval to ALIVE_INTERVAL_5, and PSrvConDone is set.
        If UDPSocket IsNot Nothing Then
            If UDPSocket.PortOpen = True Then UDPSocket.PortOpen = False
            UDPSocket = Nothing
        End If

        PSrvConOk = SendPSrvEventData
        If PSrvConOk = False Then
            PSrvAliveInterval = ALIVE_INTERVAL_5
            PSrvAliveTimer(PSrvAliveInterval, 1)
            PSrvConFailedCnt = PSrvConFailedCnt + 1
        Else
            PSrvConOkCnt = PSrvConOkCnt + 1
        End If
        PSrvConDone = True
        Exit Function

SendError1:
        AddToRtb2("SendPSrvEventData - Error: " & (Err.Number And &HFFFF) & " - " & Err.Description, Color.Red, True)
        Resume ExitSendPSrvEventData
    End Function

    ''' <summary>
    ''' Reads one datagram, decodes it with Decode_1_15 and starts a new ComSendReceiveThread for
    ''' it, aborting any previous one so only one runs at a time.
    ''' </summary>
    Private Sub udpSock2_DataArrival(ByVal bytesTotal As Integer) Handles udpSock2.DataArrival
        Dim udpData As String = ""
        udpSock2.GetData(udpData)
        AddToRtb2(using1I("DataArrival - Bytes: #", bytesTotal), Color.Black, False)
        AddToRtb2("RemoteHostIP: " & udpSock2.RemoteHostIP, Color.Black, False)
        AddToRtb2("RemotePort: " & udpSock2.RemotePort, Color.Black, False)

        Dim LastAESBlockDone As Boolean
        Dim rData As String = Decode_1_15(udpData, LastAESBlockDone)
        ' An empty decode result is treated as a decryption failure, and the raw data is logged in
        ' hex and ASCII.
        If rData = "" Then
            AddToRtb2("DataArrival - AES-Error.!", Color.DarkViolet, True)
            AddToRtb2("HexData: " & StringToHex2x(udpData, False), Color.DarkViolet, False)
            AddToRtb2("AsciiData: " & AsciiStr(udpData), Color.DarkViolet, False)
            GoTo ExitDataArrival
        End If

        If LastAESBlockDone = False Then
            AddToRtb2("DataArrival - LastAESBlockDone-Error.!", Color.DarkViolet, True)
            GoTo ExitDataArrival
        End If

        If RecvThread IsNot Nothing Then
            If RecvThread.IsAlive = True Then
                ' An aborted thread does not reach its ExitThread label, so StatusTimer and
                ' ComSendReceiveActive are reset here instead.
                RecvThread.Abort()
                AddToRtb2("DataArrival - Last ComSendReceiveThread has been cancelled.!", Color.DarkViolet, True)
                StatusTimer(ALIVE_INTERVAL_5, 1)
                ComSendReceiveActive = False
                Thread.Sleep(40) : DoEvents()
            End If
            RecvThread = Nothing
        End If

        ' udp2Data must be set before Start, because the new thread reads it first thing.
        udp2Data = rData
        RecvThread = New Thread(AddressOf ComSendReceiveThread)
        RecvThread.IsBackground = True
        RecvThread.Start()
        Thread.Sleep(0)
        ' While the server link is down, the alive timer is kept at the short ALIVE_INTERVAL_5.
        If PSrvConOk = False Then
            PSrvAliveInterval = ALIVE_INTERVAL_5
            PSrvAliveTimer(PSrvAliveInterval, 1)
        End If

ExitDataArrival:
        Exit Sub

    End Sub

    Private Sub udpSock2_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) Handles udpSock2.xError
        AddToRtb2(using2S("udpSock2_Error - Number: # - Description: #", Number, Description) & " - Source: " & Source, Color.DarkRed, True)
        ' Only 10048 stores a RestartErrorMsg; every other error is just logged.
        If Number = 10048 Then
            'Error in Function Bind - Address already in use
            RestartErrorMsg = "Error in Function Bind - Address already in use.!"
        End If
    End Sub

    ''' <summary>
    ''' Only logs the event; the socket is not reopened here.
    ''' </summary>
    Private Sub udpSock2_Close() Handles udpSock2.Close
        AddToRtb2("udpSock2_Close", Color.Blue, False)
    End Sub

End Class
