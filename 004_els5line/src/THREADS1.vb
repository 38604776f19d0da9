' Sends one short command to each of many network devices in parallel, with one background thread
' per device, and collects the replies. Callers fill the per-device slots in dcSendStruc in a
' fixed order. First ClearDCThreadsSendStrucAll or SetDCThreadsSendDataAll, then
' SetDCThreadSendStruc for each device, with keys stored earlier by THREADS1_SetAESKeyBuf32.
' RunDCThreads then starts DCSendThread for every queued slot, waits, repeats passes after
' timeouts and reports failures, after which GetDCThreadResult and GetDCThreadRecvData read each
' slot. DCSendThread builds a checksummed frame, scrambles it with Crypto, optionally wraps it in
' 15-byte AES blocks, sends it over UDP or TCP, and then unwraps and checks the reply. Threads and
' caller share dcSendStruc, ThreadCount, the socket array and the AES1 and AES2 instances, each
' guarded by its own SyncLock object.
Imports Microsoft.VisualBasic.Compatibility

Module THREADS1

    ''' <summary>
    ''' Sentinel kept in result while a slot's thread has not written its outcome; RunDCThreads
    ''' turns a still-present sentinel into -5 after aborting a thread, and DCSendThread also leaves
    ''' it for an unknown command, which RunDCThreads then logs as an unknown return code.
    ''' </summary>
    Public Const THREAD_RESULT_NONE = -1234

    ''' <summary>
    ''' Base of the Winsock error numbers below; DCSendThread also passes it as a Poll timeout in
    ''' microseconds, so each error poll waits 10 ms.
    ''' </summary>
    Private Const WSABASEERR = 10000

    ' Windows Sockets definitions of regularly occurring error conditions.
    Private Const WSAEWOULDBLOCK = (WSABASEERR + 35)
    ''' <summary>
    ''' Tolerated during the wait after Send; any other socket error there is recorded.
    ''' </summary>
    Private Const WSAEINPROGRESS = (WSABASEERR + 36)
    ''' <summary>
    ''' Used for connect, receive and abort timeouts alike; the result code, -6 for connect and -5
    ''' otherwise, tells them apart.
    ''' </summary>
    Private Const WSAETIMEDOUT = (WSABASEERR + 60)
    ''' <summary>
    ''' Reported when the error poll during connect signals a socket error.
    ''' </summary>
    Private Const WSAECONNREFUSED = (WSABASEERR + 61)
    Private Const WSANOTINITIALISED = (WSABASEERR + 93)

    ''' <summary>
    ''' One socket and one thread per device index, sized like DEVICE1.xDevice; all loops start at
    ''' 1, so element 0 stays empty. A socket is closed and cleared by its own thread at dc_END, or
    ''' by RunDCThreads after aborting that thread.
    ''' </summary>
    Private SendSocks() As Net.Sockets.Socket
    Private SendThreads() As Threading.Thread

    ''' <summary>
    ''' Request and reply slot for one device, shared between the caller and that device's send
    ''' thread. The caller writes the request fields before RunDCThreads; the thread writes result,
    ''' recvData, ErrNumber and ErrDesc under DCSyncLock1 when it ends.
    ''' </summary>
    Private Structure dcSendStrucType
        Dim cmd As String                   ' dc command to execute
        Dim block As Integer                ' block to be fetched C8X/Q8X-command
        Dim dataLen As Integer              ' data-length (X8 command)
        Dim dataAdr As Integer              ' data-address (X8 command)
        Dim xdata() As Byte                 ' data to be send x8- command
        ''' <summary>
        ''' Sixteen characters with one key byte each, set by THREADS1_SetAESKeyBuf32; when empty,
        ''' SetDCThreadSendStruc refuses the device, and DCSendThread would send a device frame over
        ''' TCP without AES.
        ''' </summary>
        Dim AESKey16 As String
        Dim IsDallevexCmd As Boolean
        ''' <summary>
        ''' Reset to 600 by ClearDCThreadsSendStrucAll; RunDCThreads adds 200 per timeout retry, and
        ''' DCSendThread sets 1200 for Dallevex type CF.
        ''' </summary>
        Dim WaitReceive As Integer          ' number of milliseconds to wait for receive data
        Dim result As Integer               ' <THREAD_RESULT_NONE>= thread task not done, <0>= thread task successful, else error code
        Dim recvData As String
        Dim ErrNumber As Integer            ' winsock-error or own error number of failed operation
        Dim ErrDesc As String               ' error description of failed operation
    End Structure

    Private dcSendStruc() As dcSendStrucType
    ''' <summary>
    ''' Number of started send threads that have not finished; incremented before each Start and
    ''' decremented at the end of DCSendThread, both under DCSyncLock2, and polled by RunDCThreads
    ''' to learn when all are done.
    ''' </summary>
    Private ThreadCount As Integer
    ''' <summary>
    ''' Limit read from the ini file and clamped to 0..128; DCThreadsAvailable refuses threading
    ''' when the qualifying device count exceeds it.
    ''' </summary>
    Private MaxAcmThreads As Integer
    ''' <summary>
    ''' Ini flag; when set, Udp3 devices add to the thread count and qualify for device commands in
    ''' SetDCThreadSendStruc.
    ''' </summary>
    Private NetManagerDCSDevice As Boolean

    ''' <summary>
    ''' AES serves the ELS2 key operations, AES1 only Encode_1_15 and AES2 only Decode_1_15;
    ''' DCSendThread calls the latter two under AESSyncLock1 and AESSyncLock2 so parallel send
    ''' threads do not share an instance in the middle of a block.
    ''' </summary>
    Private AES As AES128 = New AES128
    Private AES1 As AES128 = New AES128
    Private AES2 As AES128 = New AES128
    Private AESSyncLock1 As New Object
    Private AESSyncLock2 As New Object
    ''' <summary>
    ''' DCSyncLock1 guards slot writes from threads and DCSyncLock2 guards ThreadCount; CRCSyncLock1
    ''' and CRCSyncLock2 serialize the M16C_crc16 loops for outgoing and incoming Dallevex frames.
    ''' </summary>
    Private DCSyncLock1 As New Object
    Private DCSyncLock2 As New Object
    Private CRCSyncLock1 As New Object
    Private CRCSyncLock2 As New Object


    ''' <summary>
    ''' Must run before the other routines here, and again whenever the device list changes size,
    ''' because every array is sized from UBound(DEVICE1.xDevice) and indexed by device number.
    ''' </summary>
    Public Sub THREADS1_Initialize()

        Dim i As Integer
        Dim UBnd As Integer

        ' Old arrays are dropped so the ReDim below starts from fresh slots; stored AES keys are
        ' lost as well and have to be set again.
        If dcSendStruc IsNot Nothing Then
            SendThreads = Nothing
            SendSocks = Nothing
            dcSendStruc = Nothing
        End If

        UBnd = UBound(DEVICE1.xDevice)
        ReDim dcSendStruc(UBnd)
        ReDim SendSocks(UBnd)
        ReDim SendThreads(UBnd)

        For i = 1 To UBnd
            SendSocks(i) = Nothing
            SendThreads(i) = Nothing
        Next

        ' A missing or zero MaxAcmThreads writes and uses 32, negatives become 0 and values above
        ' 128 become 128. With 0, any positive device count exceeds the limit, so
        ' DCThreadsAvailable returns False.
        UBnd = valI(SearchIniString(LINE_Inifile, "Settings", "MaxAcmThreads", "0"))
        If UBnd = 0 Then
            WriteIniString(LINE_Inifile, "Settings", "MaxAcmThreads", "32")
            UBnd = 32
        End If
        If UBnd < 0 Then
            UBnd = 0
        End If
        If UBnd > 128 Then
            UBnd = 128
        End If
        MaxAcmThreads = UBnd

        ' Only the exact text 1 turns the flag on.
        NetManagerDCSDevice = SearchIniString(LINE_Inifile, "Settings", "NetManagerDCSDevice", "0") = "1"

    End Sub


    ''' <summary>
    ''' Returns False while modem programming is active, when the device count is 0, or when it
    ''' exceeds MaxAcmThreads. Dallevex commands count all Udp2 devices, device commands count Udp2
    ''' minus Udp4 devices, and both add Udp3 devices when NetManagerDCSDevice is set. Example: 10
    ''' Udp2, 3 Udp4 and 2 Udp3 with the flag on give 9 for device commands and 12 for Dallevex
    ''' commands, both allowed under the default limit of 32.
    ''' </summary>
    Public Function DCThreadsAvailable(Optional ByVal IsDallevexCmd As Boolean = False) As Boolean

        Dim AvailThreads As Integer

        DCThreadsAvailable = False

        If ModemProgIsActive Then
            Exit Function
        End If

        If IsDallevexCmd Then
            AvailThreads = DALLEVEX1.Udp2DeviceCnt
        Else
            AvailThreads = DALLEVEX1.Udp2DeviceCnt - DALLEVEX1.Udp4DeviceCnt
        End If
        If NetManagerDCSDevice Then
            incrI(AvailThreads, DALLEVEX1.Udp3DeviceCnt)
        End If

        If AvailThreads = 0 Or AvailThreads > MaxAcmThreads Then
            Exit Function
        End If

        DCThreadsAvailable = True

    End Function


    ''' <summary>
    ''' Resets slots 1..ActiveDevices to no command, block -1, address -1, no payload, a 600 ms
    ''' receive wait and result THREAD_RESULT_NONE; AESKey16 is left alone, so keys survive from run
    ''' to run.
    ''' </summary>
    Public Sub ClearDCThreadsSendStrucAll()

        Dim i As Integer

        For i = 1 To ActiveDevices
            dcSendStruc(i).cmd = ""
            dcSendStruc(i).block = -1
            dcSendStruc(i).dataLen = 0
            dcSendStruc(i).dataAdr = -1
            dcSendStruc(i).xdata = Nothing
            dcSendStruc(i).IsDallevexCmd = False
            dcSendStruc(i).WaitReceive = 600
            dcSendStruc(i).result = THREAD_RESULT_NONE
            dcSendStruc(i).recvData = ""
            dcSendStruc(i).ErrNumber = 0
            dcSendStruc(i).ErrDesc = ""
        Next
    End Sub


    ''' <summary>
    ''' Queues cmd for device Index and returns True only when every check passes; on False the slot
    ''' is not touched. dataLen, dataAdr and xdata are not set here, so an X8 payload has to be in
    ''' place already from SetDCThreadsSendDataAll.
    ''' </summary>
    Public Function SetDCThreadSendStruc(ByVal Index As Integer, ByVal cmd As String, ByVal block As Integer, Optional ByVal IsDallevexCmd As Boolean = False) As Boolean

        Dim i As Integer

        SetDCThreadSendStruc = False

        If DCThreadsAvailable(IsDallevexCmd) = False Then
            Exit Function
        End If

        If xDevice(Index).IP_Adresse = "" Then
            Exit Function
        End If

        If IsDallevexCmd = True Then
            If xDevice(Index).IsUdp2Device = False Then
                Exit Function
            End If
            ' Avoid sending the same command to the same IP twice
            If xDevice(Index).DallevexTyp.Value = "C1" Then
                If Index > 1 Then
                    For i = 1 To Index - 1
                        If StrEqual(xDevice(i).IP_Adresse, xDevice(Index).IP_Adresse) Then
                            If dcSendStruc(i).cmd = cmd Then
                                Exit Function
                            End If
                        End If
                    Next
                End If
            End If
        Else
            ' Device commands go only to DeviceTyp2 32, 34, 36, 3C or 3E, and only to a Udp2
            ' device, or to a Udp3 device while NetManagerDCSDevice is set.
            Select Case xDevice(Index).DeviceTyp2.Value
                Case "32", "34", "36", "3C", "3E"
                    If xDevice(Index).IsUdp2Device = False Then
                        If xDevice(Index).IsUdp3Device = False Then
                            Exit Function
                        ElseIf NetManagerDCSDevice = False Then
                            Exit Function
                        End If
                    End If
                Case Else
                    Exit Function
            End Select
        End If

        ' A device without a key is not queued, so device commands queued here take the encrypted
        ' UDP path in DCSendThread.
        If dcSendStruc(Index).AESKey16 = "" Then
            Exit Function
        End If

        dcSendStruc(Index).cmd = cmd
        dcSendStruc(Index).block = block
        dcSendStruc(Index).IsDallevexCmd = IsDallevexCmd

        SetDCThreadSendStruc = True

    End Function


    ''' <summary>
    ''' Prepares X8 payloads. It clears all slots, fetches the EEPROM data length, address and bytes
    ''' from domcom once, and copies them into the slot of every device of a matching type. Because
    ''' it clears cmd, it has to run before SetDCThreadSendStruc, not after.
    ''' </summary>
    Public Sub SetDCThreadsSendDataAll()

        Dim i As Integer
        Dim j As Integer
        Dim E_Len As Byte
        Dim E_Adr As Integer
        Dim B() As Byte
        Dim DeviceELSTyp1 As String

        If DCThreadsAvailable() = False Then
            Exit Sub
        End If

        ClearDCThreadsSendStrucAll()

        domcom.Get_EpromAddr(E_Len, E_Adr)
        ' B and xdata are 1-based: bytes 1..E_Len hold the data and element 0 is left unset,
        ' matching Insert_BufArray, which copies from index 1.
        ReDim B(E_Len)
        domcom.Get_EpromHexBuf(E_Len, B)

        For i = 1 To ActiveDevices

            If xDevice(i).IP_Adresse = "" Then
                GoTo Continue_i
            End If

            DeviceELSTyp1 = xDevice(i).DeviceTyp2.Value
            ' Type 3F is accepted here in addition to the types SetDCThreadSendStruc allows.
            If DeviceELSTyp1 <> "32" And DeviceELSTyp1 <> "34" And DeviceELSTyp1 <> "36" And DeviceELSTyp1 <> "3C" And DeviceELSTyp1 <> "3E" And DeviceELSTyp1 <> "3F" Then
                GoTo Continue_i
            End If

            dcSendStruc(i).dataLen = E_Len
            dcSendStruc(i).dataAdr = E_Adr
            ReDim dcSendStruc(i).xdata(E_Len)
            For j = 1 To E_Len
                dcSendStruc(i).xdata(j) = B(j)
            Next

Continue_i:
        Next

    End Sub


    ''' <summary>
    ''' Meaningful after RunDCThreads: 0 success, -4 reply without data, -5 receive timeout, -6
    ''' connect or socket failure, -8 invalid reply, 1 or 2 device status, THREAD_RESULT_NONE for an
    ''' unknown command.
    ''' </summary>
    Public Function GetDCThreadResult(ByVal index As Integer) As Integer

        GetDCThreadResult = dcSendStruc(index).result

    End Function


    ''' <summary>
    ''' Hex text for C, S8X and R² replies, a version string for Q, and for Dallevex commands the
    ''' reply bytes after the 6-byte header; D and X8 replies leave it as it was.
    ''' </summary>
    Public Function GetDCThreadRecvData(ByVal Index As Integer) As String

        GetDCThreadRecvData = dcSendStruc(Index).recvData

    End Function


    ''' <summary>
    ''' Callers hold DCSyncLock2, so the caller's increments and the threads' decrements do not
    ''' interleave.
    ''' </summary>
    Private Sub SetThreadCount(ByVal incr As Boolean)

        If incr Then
            ThreadCount += 1
        Else
            ThreadCount -= 1
        End If

    End Sub


    ''' <summary>
    ''' Starts one DCSendThread per queued slot, waits for all of them, then classifies each result.
    ''' Passes repeat for slots whose command is still set, as long as some result asked for another
    ''' pass, with at most MaxDialogRetry extra passes. DisableIfError chooses between
    ''' SetNoConnection and OnlineStatus 1 for failing devices, and FirstIndex sets where the
    ''' circular start order begins. The return value is False when threading is unavailable, after
    ''' results -6, 1, an unknown code, status 2 on commands other than X8, or when retries run out.
    ''' </summary>
    Public Function RunDCThreads(ByVal DisableIfError As Boolean, _
                        Optional ByVal FirstIndex As Integer = 1, _
                        Optional ByVal IsDallevexCmd As Boolean = False) As Boolean

        Dim ThreadLine As String
        Dim ApplicLine As String
        Dim recvData As String
        Dim LastCmd As String
        Dim MilliSecs As Integer
        Dim RetryCount As Integer
        Dim DeviceIndex As Integer
        Dim timeout As Boolean
        Dim FatalCommErrOccured As Boolean
        Dim DeviceSetOffline As Boolean
        Dim DeviceSetOnlineError As Boolean
        Dim PortString As String
        Dim ActLastDevice As Integer
        Dim ActFirstDevice As Integer

        RunDCThreads = False    ' <False> if more than MaxDialogRetry, else <True>.

        If DCThreadsAvailable(IsDallevexCmd) = False Then
            Exit Function
        End If

        Dim ThreadSuccess As Boolean = True

        RetryCount = 0

        ' Start order is circular. With ActiveDevices 5 and FirstIndex 3, ActLastDevice becomes 2
        ' and the loops below visit 3, 4, 5, 1, 2; FirstIndex 1 gives ActLastDevice 5 and the
        ' order 1..5. A FirstIndex above ActiveDevices is lowered to the last device.
        If FirstIndex > ActiveDevices Then
            FirstIndex = ActiveDevices
        End If

        ActFirstDevice = FirstIndex
        ActLastDevice = ActFirstDevice - 1
        If ActLastDevice < 1 Then
            ActLastDevice = ActiveDevices
        End If

        CloseSockets()

        Do

            ' Each pass restarts the count and the timeout flag; timeout is set again below by any
            ' result that wants another pass.
            ThreadCount = 0
            ThreadLine = ""
            timeout = False

            ' The debug pass walks the same circular order as the start loop to build one log line
            ' listing every command, and starts the stopwatch before the threads run.
            If DebugOn Then
                DeviceIndex = ActLastDevice
                Do
                    DeviceIndex += 1
                    If DeviceIndex > ActiveDevices Then
                        DeviceIndex = 1
                    End If
                    If xDevice(DeviceIndex).IP_Adresse <> "" Then
                        If dcSendStruc(DeviceIndex).cmd <> "" Then
                            If ThreadLine = "" Then
                                ThreadLine = "Send_ThreadCommand"
                            End If
                            If dcSendStruc(DeviceIndex).IsDallevexCmd = True Then
                                ThreadLine = ThreadLine & " (" & xDevice(DeviceIndex).DallevexTyp.Value & ", " & xDevice(DeviceIndex).DallevexSNr.Value
                                ThreadLine = ThreadLine & ", " & dcSendStruc(DeviceIndex).cmd & ")"
                            Else
                                ThreadLine = ThreadLine & " (" & xDevice(DeviceIndex).DeviceTyp1.Value & ", " & xDevice(DeviceIndex).DeviceSNr.Value
                                ThreadLine = ThreadLine & ", " & dcSendStruc(DeviceIndex).cmd & ", " & dcSendStruc(DeviceIndex).block & ")"
                            End If
                        End If
                    End If
                Loop Until DeviceIndex = ActLastDevice
                If ThreadLine <> "" Then
                    If DebugOn = True Then
                        ThreadStoppuhr(1)
                    End If
                End If
            End If

            DeviceIndex = ActLastDevice
            Do
                DeviceIndex += 1
                If DeviceIndex > ActiveDevices Then
                    DeviceIndex = 1
                End If
                If xDevice(DeviceIndex).IP_Adresse <> "" Then
                    If dcSendStruc(DeviceIndex).cmd <> "" Then
                        ' The result is reset before Start, so a thread killed before it writes
                        ' its slot is recognised below as unfinished.
                        dcSendStruc(DeviceIndex).result = THREAD_RESULT_NONE
                        SendThreads(DeviceIndex) = New Threading.Thread(AddressOf DCSendThread)
                        SendThreads(DeviceIndex).IsBackground = True
                        ' The count is raised before Start, so a thread's decrement at its end
                        ' cannot run first and drop the count to zero early.
                        SyncLock DCSyncLock2
                            SetThreadCount(True)
                        End SyncLock
                        SendThreads(DeviceIndex).Start(DeviceIndex)
                        ' The short pause spaces out thread starts; with 32 queued devices it adds
                        ' about 0.1 s per pass.
                        System.Threading.Thread.Sleep(3)
                    End If
                End If
            Loop Until DeviceIndex = ActLastDevice

            ' When no slot is queued the function returns ThreadSuccess at once, skipping thread
            ' cleanup and Commit; on the first pass that value is True.
            If ThreadCount = 0 Then
                GoTo end_runDCThreads
            End If

            ' Both branches arm the same 20000 ms limit, because the per-device terms are
            ' multiplied by 0.
            If DebugOn = True Then
                ThreadTimer(20000 + (510 * 0), 1)
            Else
                ThreadTimer(20000 + (1020 * 0), 1)
            End If

            ' Pumps the message loop while waiting; the wait ends when every thread has
            ' decremented ThreadCount or the 20 s limit passes.
            Do While ThreadTimer(0, 2) = False
                DoEvents(True)
                If ThreadCount = 0 Then
                    Exit Do
                End If
            Loop

            ' Threads still running after the limit are aborted and joined, their sockets closed,
            ' and a slot without a result is marked as a receive timeout (-5, WSAETIMEDOUT), so
            ' the handling below treats it like any other timeout.
            If ThreadCount > 0 Then
                For DeviceIndex = 1 To ActiveDevices
                    If SendThreads(DeviceIndex) IsNot Nothing AndAlso SendThreads(DeviceIndex).ThreadState <> Threading.ThreadState.Stopped Then
                        SendThreads(DeviceIndex).Abort()
                        SendThreads(DeviceIndex).Join()
                        If SendSocks(DeviceIndex) IsNot Nothing Then
                            SendSocks(DeviceIndex).Close()
                            SendSocks(DeviceIndex) = Nothing
                        End If
                        If dcSendStruc(DeviceIndex).result = THREAD_RESULT_NONE Then
                            dcSendStruc(DeviceIndex).result = -5
                            dcSendStruc(DeviceIndex).ErrNumber = WSAETIMEDOUT
                            dcSendStruc(DeviceIndex).ErrDesc = "<recv() timed out>"
                        End If
                    End If
                Next
            End If

            If DebugOn = True Then
                MilliSecs = ThreadStoppuhr(2)
                ThreadLine = ThreadLine & vbTab & " - " & MilliSecs & " mSek."
                onlineF.AddToText(ThreadLine, 6, True, False)
            End If

            ' Slots without an address or command are skipped. ErrNumber 0 means the thread ended
            ' without error (results 0 and -4), so the command is cleared and the device is not
            ' sent again.
            For DeviceIndex = 1 To ActiveDevices

                If xDevice(DeviceIndex).IP_Adresse = "" Then
                    GoTo Continue_DeviceIndex
                End If
                If dcSendStruc(DeviceIndex).cmd = "" Then
                    GoTo Continue_DeviceIndex
                End If

                If dcSendStruc(DeviceIndex).ErrNumber = 0 Then
                    dcSendStruc(DeviceIndex).cmd = ""
                    GoTo Continue_DeviceIndex
                End If

                ' Builds the device label used in every message below.
                If dcSendStruc(DeviceIndex).IsDallevexCmd = True Then
                    ApplicLine = using2S(lg(260), xDevice(DeviceIndex).DallevexTyp.Value, xDevice(DeviceIndex).DallevexSNr.Value)
                    ApplicLine = RenameToRFOrITTNM(xDevice(DeviceIndex).DallevexTyp.Value, ApplicLine)
                    ApplicLine = ApplicLine & " " & LeserNameX(xDevice(DeviceIndex))
                Else
                    ApplicLine = LeserNameX50(xDevice(DeviceIndex))
                End If

                If DebugOn = True Then
                    ThreadLine = ApplicLine & using1S(" <IP: #>", xDevice(DeviceIndex).IP_Adresse) & vbTab & " - " & Replace(dcSendStruc(DeviceIndex).ErrDesc, vbCrLf, " ", , , vbTextCompare)
                    onlineF.AddToText(ThreadLine, 5, False, False)
                End If

                ApplicLine = ApplicLine & " - "

                ' Results -8 and -5 keep cmd set, so the slot is sent again on the next pass. All
                ' other results clear cmd and are final, except a D command with status 2.
                Select Case dcSendStruc(DeviceIndex).result
                    Case -8
                        ' Dallevex commands only log an invalid reply and do not force another
                        ' pass; their cmd stays set, so they are resent only when another device
                        ' forces one.
                        If dcSendStruc(DeviceIndex).IsDallevexCmd = True Then
                            ThreadLine = ApplicLine & lg(43)
                            onlineF.AddToText(ThreadLine, 13, False, False)
                        Else
                            ' An invalid reply to a device command forces another pass.
                            ' FatalCommErrOccured stays set for the rest of the run and switches
                            ' later timeout messages to lg(46). The device is reported and taken
                            ' offline or marked only on the last pass, when RetryCount equals
                            ' MaxDialogRetry.
                            FatalCommErrOccured = True
                            timeout = True
                            If DebugOn = True Then
                                TOutCounter += 1
                                onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                            End If
                            If RetryCount = MaxDialogRetry Then
                                ThreadLine = ApplicLine & lg(43)
                                onlineF.AddToText(ThreadLine, 13, False, False)
                                If DisableIfError = True Then
                                    If SetNoConnection(xDevice(DeviceIndex), False) = True Then
                                        DeviceSetOffline = True
                                    Else
                                        DeviceSetOnlineError = True
                                    End If
                                Else
                                    xDevice(DeviceIndex).OnlineStatus = 1
                                End If
                            End If
                        End If
                    Case -5
                        If dcSendStruc(DeviceIndex).IsDallevexCmd Then
                            ThreadLine = ApplicLine & lg(47)
                            onlineF.AddToText(ThreadLine, 13, False, False)
                        Else
                            ' Each timeout lengthens this slot's receive wait by 200 ms for the
                            ' next pass, e.g. 600, 800, 1000 with MaxDialogRetry 2.
                            dcSendStruc(DeviceIndex).WaitReceive += 200
                            timeout = True
                            If DebugOn = True Then
                                TOutCounter += 1
                                onlineF.stb2.Items(8).Text = using2I(" Busy: # - Timeout: # ", BusyCounter, TOutCounter)
                            End If
                            If RetryCount = MaxDialogRetry Then
                                If FatalCommErrOccured = True Then
                                    ThreadLine = ApplicLine & lg(46)
                                Else
                                    ThreadLine = ApplicLine & lg(47)
                                End If
                                onlineF.AddToText(ThreadLine, 13, False, False)
                                If DisableIfError = True Then
                                    If SetNoConnection(xDevice(DeviceIndex), False) = True Then
                                        DeviceSetOffline = True
                                    Else
                                        DeviceSetOnlineError = True
                                    End If
                                Else
                                    xDevice(DeviceIndex).OnlineStatus = 1
                                End If
                            End If
                        End If
                    Case Else
                        LastCmd = dcSendStruc(DeviceIndex).cmd
                        dcSendStruc(DeviceIndex).cmd = ""
                        Select Case dcSendStruc(DeviceIndex).result
                            Case -4
                            Case 0
                                'Connect successfull.
                            Case -6
                                ' The port shown is the device port, or for Dallevex commands the
                                ' fixed 19000 that DCSendThread connects to.
                                PortString = xDevice(DeviceIndex).Port
                                If dcSendStruc(DeviceIndex).IsDallevexCmd Then
                                    PortString = "19000"
                                End If
                                ThreadLine = ApplicLine & using2S(lg(44), xDevice(DeviceIndex).IP_Adresse, PortString)
                                onlineF.AddToText(ThreadLine, 13, False, False)
                                ' Connect failures of Dallevex commands are only logged; device
                                ' commands also take the device offline or mark it.
                                If dcSendStruc(DeviceIndex).IsDallevexCmd = False Then
                                    If DisableIfError Then
                                        If SetNoConnection(xDevice(DeviceIndex), False) = True Then
                                            DeviceSetOffline = True
                                        Else
                                            DeviceSetOnlineError = True
                                        End If
                                    Else
                                        xDevice(DeviceIndex).OnlineStatus = 1
                                    End If
                                End If
                                ThreadSuccess = False
                            ' Status 1 from the device is final and is reported together with the
                            ' command name.
                            Case 1
                                ThreadLine = ApplicLine & lg(54)
                                ThreadLine = ThreadLine & " (" & using1S(lg(49), LastCmd) & ")"
                                onlineF.AddToText(ThreadLine, 13, False, False)
                                If DisableIfError = True Then
                                    If SetNoConnection(xDevice(DeviceIndex), False) = True Then
                                        DeviceSetOffline = True
                                    Else
                                        DeviceSetOnlineError = True
                                    End If
                                Else
                                    xDevice(DeviceIndex).OnlineStatus = 1
                                End If
                                ThreadSuccess = False
                            Case 2
                                ' Status 2 on a D command is retried with a 200 ms longer receive
                                ' wait while passes remain, and the restored cmd skips the message
                                ' below. X8 with status 2 is passed over without a message and
                                ' without clearing ThreadSuccess. Other commands, and D after its
                                ' last retry, are reported, but D never takes the device offline.
                                If LastCmd = "D" Then
                                    If RetryCount < MaxDialogRetry Then
                                        dcSendStruc(DeviceIndex).cmd = LastCmd
                                        dcSendStruc(DeviceIndex).WaitReceive += 200
                                        timeout = True
                                    End If
                                End If
                                If dcSendStruc(DeviceIndex).cmd <> "" Then
                                    GoTo Continue_DeviceIndex
                                End If
                                ThreadLine = ApplicLine & lg(56)
                                ThreadLine = ThreadLine & " (" & using1S(lg(49), LastCmd) & ")"
                                If LastCmd = "X8" Then
                                    GoTo Continue_DeviceIndex
                                End If
                                onlineF.AddToText(ThreadLine, 13, False, False)
                                If LastCmd <> "D" Then
                                    If DisableIfError = True Then
                                        If SetNoConnection(xDevice(DeviceIndex), False) = True Then
                                            DeviceSetOffline = True
                                        Else
                                            DeviceSetOnlineError = True
                                        End If
                                    Else
                                        xDevice(DeviceIndex).OnlineStatus = 1
                                    End If
                                End If
                                ThreadSuccess = False
                            Case Else
                                ' Any other result, including THREAD_RESULT_NONE from an unknown
                                ' command, is reported with its number.
                                ThreadLine = ApplicLine & "Unknown ReturnCode: " & dcSendStruc(DeviceIndex).result & " received from DCSendThread()."
                                onlineF.AddToText(ThreadLine, 13, False, False)
                                If dcSendStruc(DeviceIndex).IsDallevexCmd = False Then
                                    If DisableIfError = True Then
                                        If SetNoConnection(xDevice(DeviceIndex), False) = True Then
                                            DeviceSetOffline = True
                                        Else
                                            DeviceSetOnlineError = True
                                        End If
                                    Else
                                        xDevice(DeviceIndex).OnlineStatus = 1
                                    End If
                                End If
                                ThreadSuccess = False
                        End Select
                End Select

Continue_DeviceIndex:
            Next

            ' Another pass runs only if some slot asked for one. With MaxDialogRetry 2, passes run
            ' with RetryCount 0, 1 and 2, final messages fire on pass 2, and RetryCount 3 ends the
            ' loop with ThreadSuccess False.
            If timeout = False Then
                Exit Do
            End If

            RetryCount += 1
            If RetryCount > MaxDialogRetry Then
                ThreadSuccess = False
                Exit Do
            End If

        Loop

        ' Only the thread references are dropped here.
        For DeviceIndex = 1 To ActiveDevices
            If SendThreads(DeviceIndex) IsNot Nothing Then
                SendThreads(DeviceIndex) = Nothing
            End If
        Next

        ' Debug listing of the data received by each slot whose result is 0.
        If DebugOn = True Then

            For DeviceIndex = 1 To ActiveDevices
                If dcSendStruc(DeviceIndex).result = 0 Then
                    recvData = dcSendStruc(DeviceIndex).recvData
                    If dcSendStruc(DeviceIndex).IsDallevexCmd = True Then
                        ApplicLine = using2S(lg(260), xDevice(DeviceIndex).DallevexTyp.Value, xDevice(DeviceIndex).DallevexSNr.Value)
                        ApplicLine = RenameToRFOrITTNM(xDevice(DeviceIndex).DallevexTyp.Value, ApplicLine)
                    Else
                        ApplicLine = LeserNameX(xDevice(DeviceIndex))
                    End If
                    ThreadLine = ApplicLine & using1S(" <IP: #>", xDevice(DeviceIndex).IP_Adresse) & vbTab & " - " & "data: " & recvData
                    onlineF.AddToText(ThreadLine, 5, False, False)
                End If
            Next DeviceIndex

        End If

        ' Commit runs only when at least one device was taken offline and no SetNoConnection call
        ' failed.
        If DeviceSetOffline Then
            If DeviceSetOnlineError = False Then
                Commit()
            End If
        End If

end_runDCThreads:
        RunDCThreads = ThreadSuccess

    End Function


    ''' <summary>
    ''' The ELS2 key text is read from AES on the first call only and cached in the Static for every
    ''' later call.
    ''' </summary>
    Public Function EncryptELS2(ByVal AESKey32 As String) As String

        Static ELS2KeyText As String = ""

        If ELS2KeyText = "" Then
            ELS2KeyText = AES.ELS2Key
        End If
        EncryptELS2 = AES.Encrypt4_32(AESKey32, ELS2KeyText)

    End Function


    ''' <summary>
    ''' Counterpart of EncryptELS2, calling Decrypt4_32 with its own cached copy of the ELS2 key.
    ''' </summary>
    Public Function DecryptELS2(ByVal AESKey32 As String) As String

        Static ELS2KeyText As String = ""

        If ELS2KeyText = "" Then
            ELS2KeyText = AES.ELS2Key
        End If
        DecryptELS2 = AES.Decrypt4_32(AESKey32, ELS2KeyText)

    End Function


    ''' <summary>
    ''' Stores the key for device Index in AESKey16 as 16 characters, one per byte, taken from 32
    ''' hex digits. With DecryptWithELS2Key the 16 bytes are first decrypted with the ELS2 key on
    ''' the AES instance. Otherwise they are used as given, e.g. 0A1B... becomes Chr(&amp;H0A) &amp;
    ''' Chr(&amp;H1B) &amp; ...
    ''' </summary>
    Public Sub THREADS1_SetAESKeyBuf32(ByVal Index As Integer, ByVal AESKey32 As String, Optional ByVal DecryptWithELS2Key As Boolean = False)

        Dim R() As Byte
        Dim i As Integer
        Dim ii As Integer
        Dim B1 As Byte
        ' FixedLengthString keeps the key exactly 16 characters while Mid fills each position.
        Dim FixStr16 As New VB6.FixedLengthString(16)

        ReDim R(15)

        If DecryptWithELS2Key Then
            ii = 0
            For i = 1 To 32 Step 2
                B1 = valHexStrB(Mid(AESKey32, i, 2))
                R(ii) = B1
                ii += 1
            Next
            AES.Decrypt4(R, AES.ELS2Key, 10)
            ii = 1
            For i = 0 To 15
                Mid(FixStr16.Value, ii, 1) = Chr(R(i))
                ii += 1
            Next
            dcSendStruc(Index).AESKey16 = FixStr16.Value
            Exit Sub
        End If

        ' A text of 32 '0' digits stores an empty key, which SetDCThreadSendStruc treats as not
        ' configured; the decrypt branch above makes no such check.
        If AESKey32 = StringS("0", 32) Then
            dcSendStruc(Index).AESKey16 = ""
        Else
            ii = 1
            For i = 1 To 32 Step 2
                B1 = valHexStrB(Mid(AESKey32, i, 2))
                Mid(FixStr16.Value, ii, 1) = Chr(B1)
                ii += 1
            Next

            dcSendStruc(Index).AESKey16 = FixStr16.Value
        End If

    End Sub


    ''' <summary>
    ''' Writes DeviceSNr as four bytes, most significant first, at Buffer(idx..idx+3) by way of its
    ''' 8-digit hex text; e.g. &amp;H00123456 gives 00 12 34 56. idx is ByVal, so the caller's index
    ''' does not move.
    ''' </summary>
    Private Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)

        Dim i As Integer
        Dim t As String
        Dim Hx8 As String

        Hx8 = hex0(DeviceSNr, 8)
        For i = 1 To 8 Step 2
            t = Mid(Hx8, i, 2)
            Buffer(idx) = valHexStrB(t)
            idx += 1
        Next

    End Sub


    ''' <summary>
    ''' Reads four bytes at idx..idx+3, most significant first, back into an integer through hex
    ''' text; it reverses Insert_DeviceSNr and is used to check the serial number echoed in a reply.
    ''' </summary>
    Private Function Extract_DeviceSNr(ByVal idx As Integer, ByRef Buffer() As Byte) As Integer

        Dim i As Integer
        Dim t As String
        Dim t1 As String

        t = ""
        For i = idx To idx + 3
            t1 = hex0(Buffer(i), 2)
            t = t & t1
        Next

        Extract_DeviceSNr = valHexStrI(t)

    End Function


    ''' <summary>
    ''' Copies sBuf(1..dLen) into tBuf from idx on; the source is 1-based like the xdata buffers
    ''' from SetDCThreadsSendDataAll, and dLen 0 copies nothing.
    ''' </summary>
    Private Sub Insert_BufArray(ByVal idx As Integer, ByVal dLen As Integer, ByRef sBuf() As Byte, ByRef tBuf() As Byte)

        Dim i As Integer

        For i = 1 To dLen
            tBuf(idx) = sBuf(i)
            idx += 1
        Next

    End Sub


    ''' <summary>
    ''' Writes the low 24 bits of Eprom_dAdr as three bytes, least significant first; e.g.
    ''' &amp;H012345 gives 45 23 01 at idx, idx+1 and idx+2.
    ''' </summary>
    Private Sub Insert_EpromAdr3(ByVal idx As Integer, ByVal Eprom_dAdr As Integer, ByRef Buffer() As Byte)

        Dim t As String
        Dim t1 As String

        t = hex0(Eprom_dAdr, 6)
        t1 = Mid(t, 5, 2)
        Buffer(idx) = valHexStrB(t1)
        t1 = Mid(t, 3, 2)
        Buffer(idx + 1) = valHexStrB(t1)
        t1 = Mid(t, 1, 2)
        Buffer(idx + 2) = valHexStrB(t1)

    End Sub


    ''' <summary>
    ''' Scrambles a length-prefixed frame, where buf(0) holds the index of the last byte. Bytes
    ''' 0..buf(0) are copied into the cleared bufX, then bufX(0)-3 bytes from index 2 on are XORed
    ''' with a rolling 5-byte key built from device type and serial number. Because XOR undoes
    ''' itself, the same call scrambles outgoing frames and unscrambles replies.
    ''' </summary>
    Private Sub Crypto(ByVal DeviceTyp As Byte, _
                       ByVal DeviceSNr As Integer, _
                       ByRef buf() As Byte, _
                       ByRef bufX() As Byte, _
                       ByVal dLenOfs As Integer)

        Dim key(5) As Byte
        Dim i As Integer
        Dim ii As Integer
        Dim iii As Integer
        Dim last As Integer

        Array.Clear(bufX, 0, bufX.Length)

        last = buf(0)

        For i = 0 To last
            bufX(i) = buf(i)
        Next

        ' Key bytes are the device type followed by the four serial number bytes, each XORed with
        ' one fixed ASCII letter; key(5) is only scratch space for the rotation.
        key(0) = DeviceTyp
        Insert_DeviceSNr(DeviceSNr, 1, key)

        key(0) = key(0) Xor Asc(UCase("h"))
        key(1) = key(1) Xor Asc("a")
        key(2) = key(2) Xor Asc("r")
        key(3) = key(3) Xor Asc("r")
        key(4) = key(4) Xor Asc("y")

        ' Key bytes are used from key(4) down to key(0). When ii reaches dLenOfs, the next two
        ' bytes are skipped and stay clear. With dLenOfs 6 and a 14-byte C frame the XORed
        ' positions are 2..6 and 9..14, so the start byte, command byte and length byte go out
        ' unscrambled.
        ii = 2
        iii = 4

        For i = 1 To bufX(0) - 3
            bufX(ii) = CByte(bufX(ii) Xor key(iii))
            If ii = dLenOfs Then
                ii += 3
            Else
                ii += 1
            End If
            ' After key(0) is used, the five key bytes rotate left by 3 bits as one 40-bit value.
            ' Each byte takes its own low 5 bits shifted up plus the top 3 bits of the next byte,
            ' and the old key(0), saved in key(5), feeds key(4).
            If iii = 0 Then
                key(5) = key(0)
                key(0) = CByte(((key(0) And &H1F) * 8) + ((key(1) And &HE0) \ &H20))
                key(1) = CByte(((key(1) And &H1F) * 8) + ((key(2) And &HE0) \ &H20))
                key(2) = CByte(((key(2) And &H1F) * 8) + ((key(3) And &HE0) \ &H20))
                key(3) = CByte(((key(3) And &H1F) * 8) + ((key(4) And &HE0) \ &H20))
                key(4) = CByte(((key(4) And &H1F) * 8) + ((key(5) And &HE0) \ &H20))
                iii = 4
            Else
                iii -= 1
            End If
        Next i

    End Sub


    ''' <summary>
    ''' Hex text right-aligned in a field of stellen characters and padded with spaces; e.g. 1 with
    ''' 2 places gives ' 1'.
    ''' </summary>
    Private Function hexS(ByVal x As Integer, ByVal stellen As Integer) As String

        hexS = Right(StringS(" ", stellen) & Hex(x), stellen)

    End Function


    ''' <summary>
    ''' Formats a Q reply. The high and low nibbles of byte 14 give the version, and bytes 11..13
    ''' follow it; e.g. 01 05 07 23 gives 'V2.3 -  1.05.07'.
    ''' </summary>
    Private Function Build_Version(ByRef Buffer() As Byte) As String

        Dim t As String
        Dim t1 As String
        Dim t2 As String
        Dim t3 As String
        Dim t4 As String

        t = hexS(Buffer(11), 2)
        t1 = hex0(Buffer(12), 2)
        t2 = hex0(Buffer(13), 2)
        t3 = Hex(Buffer(14) \ 16)
        t4 = Hex(Buffer(14) And &HF)

        Build_Version = "V" & t3 & "." & t4 & " - " & t & "." & t1 & "." & t2

    End Function


    ''' <summary>
    ''' Hex text of the reply payload from byte 11 up to Buffer(0)-2, which leaves out the trailing
    ''' checksum and carriage return; a 12-byte reply yields an empty string.
    ''' </summary>
    Private Function Build_RetData(ByRef Buffer() As Byte) As String

        Dim i As Integer
        Dim t As String
        Dim t1 As String

        t = ""
        For i = 11 To Buffer(0) - 2
            t1 = hex0(Buffer(i), 2)
            t = t & t1
        Next

        Build_RetData = t

    End Function


    ''' <summary>
    ''' Splits sData1 into 15-byte chunks, zero-padding the last, and encrypts each as a 16-byte
    ''' block with AES1 and the device key. Byte 0 of each block is a header: 15 for an inner block,
    ''' 16 plus the real length for the last. Example: 20 bytes give two blocks with headers 15 and
    ''' 21 (&amp;H15); exactly 15 bytes give one block with header 31 (&amp;H1F). Empty input
    ''' returns an empty string. Callers hold AESSyncLock1 because AES1 is shared.
    ''' </summary>
    Private Function Encode_1_15(ByVal Index As Integer, ByVal sData1 As String) As String

        Dim AES_Block(15) As Byte
        Dim i As Integer
        Dim ii As Integer
        Dim iii As Integer
        Dim cipher As String
        Dim Key16 As String
        Dim data As String
        Dim datalen As Integer
        Dim datalen_backup As Integer
        Dim blockCount As Integer
        Dim blockCounter As Integer

        ' define key for cryption:
        Key16 = dcSendStruc(Index).AESKey16
        ' define data for cryption:
        data = sData1

        datalen_backup = Len(data)
        While Len(data) Mod 15 <> 0
            data = data & Chr(0)
        End While

        ' encode data:
        cipher = ""
        datalen = Len(data)
        blockCount = datalen \ 15
        blockCounter = 0
        For i = 1 To datalen Step 15
            blockCounter += 1
            ' datalen_backup drops by 15 per inner block, so it holds the unpadded length of the
            ' last chunk when that block comes up.
            If blockCounter = blockCount Then
                AES_Block(0) = 16 + datalen_backup
            Else
                AES_Block(0) = 15
                datalen_backup -= 15
            End If
            ii = 1
            For iii = 0 To 14
                AES_Block(ii) = Asc(Mid(data, i + iii, 1))
                ii += 1
            Next
            AES1.Encrypt4(AES_Block, Key16, 10)
            For iii = 0 To 15
                cipher = cipher & Chr(AES_Block(iii))
            Next
        Next

        Encode_1_15 = cipher

    End Function


    ''' <summary>
    ''' Reverses Encode_1_15 for a whole number of 16-byte blocks, using AES2 under the caller's
    ''' AESSyncLock2. Every block but the last must carry header &amp;H0F. The last carries &amp;H1x
    ''' with x real bytes, or &amp;H0F, meaning more blocks follow, which sets LastAESBlockDone to
    ''' False. Any other header, empty input or a length that is not a multiple of 16 returns an
    ''' empty string. Example: a last header of &amp;H15 yields 5 bytes.
    ''' </summary>
    Private Function Decode_1_15(ByVal Index As Integer, ByVal rData1 As String, ByRef LastAESBlockDone As Boolean) As String

        Dim AES_Block(15) As Byte
        Dim i As Integer
        Dim ii As Integer
        Dim iii As Integer
        Dim plain As String
        Dim Key16 As String
        Dim rdata As String
        Dim rdatalen As Integer
        Dim blockCount As Integer
        Dim blockCounter As Integer
        Dim blocklen As Integer
        Dim BValue As Integer

        Key16 = dcSendStruc(Index).AESKey16
        rdata = rData1
        ' Stays True unless the final block carries header &H0F.
        LastAESBlockDone = True

        rdatalen = Len(rdata)
        If (rdatalen Mod 16) <> 0 Or rdatalen = 0 Then
            Decode_1_15 = ""
            Exit Function
        End If

        plain = ""
        blockCount = rdatalen \ 16
        blockCounter = 0

        For i = 1 To rdatalen Step 16
            ii = 0
            Do
                AES_Block(ii) = Asc(Mid(rdata, i + ii, 1))
                ii += 1
            Loop While ii <= 15
            AES2.Decrypt4(AES_Block, Key16, 10)
            blockCounter += 1
            BValue = AES_Block(0)
            If blockCounter = blockCount Then
                If (BValue And &HF0) <> &H10 Then
                    If BValue <> &HF Then
                        Decode_1_15 = ""
                        Exit Function
                    End If
                    LastAESBlockDone = False
                End If
                blocklen = BValue And &HF
            Else
                If BValue <> &HF Then
                    Decode_1_15 = ""
                    Exit Function
                End If
                blocklen = 15
            End If
            For iii = 1 To blocklen
                plain = plain & Chr(AES_Block(iii))
            Next
        Next

        Decode_1_15 = plain

    End Function


    ''' <summary>
    ''' Accepts only dotted decimal IPv4 text: four parts of 1 to 3 digits, each at most 255, and at
    ''' most 15 characters in all. Anything else returns the default False, so DCSendThread resolves
    ''' it by DNS; leading zeros such as 010 pass.
    ''' </summary>
    Private Function IsIpAddr(ByVal ip As String) As Boolean

        Dim elem() As String
        Dim i As Integer

        If Len(ip) > 15 Then
            Exit Function
        End If

        elem = Split(ip, ".", -1, vbTextCompare)

        If UBound(elem) <> 3 Then
            Exit Function
        End If

        For i = 0 To 3
            Select Case Len(elem(i))
                Case 0, Is > 3
                    Exit Function
                Case Else
                    If elem(i) Like "*[!0-9]*" OrElse Val(elem(i)) > 255 Then
                        Exit Function
                    End If
            End Select
        Next

        IsIpAddr = True

    End Function


    ''' <summary>
    ''' Body of one send thread, with Para as the device index. It builds the request from the slot,
    ''' opens a non-blocking socket, connects, sends, waits for the reply and checks it. Every path
    ''' ends at dc_END, which closes the socket, writes result, ErrNumber and ErrDesc and decrements
    ''' ThreadCount. EndStatus starts at -6, so any failure before the receive stage is reported as
    ''' a connect failure.
    ''' </summary>
    Private Sub DCSendThread(ByVal Para As Object)

        Dim i As Integer
        Dim ii As Integer
        Dim DeviceIndex As Integer
        Dim iThetklaSNr As Integer
        Dim ipAdr As System.Net.IPAddress
        Dim sockAdr As System.Net.IPEndPoint
        Dim protocol As System.Net.Sockets.ProtocolType
        Dim dcSendBuf(63) As Byte
        Dim dcSendBuf1(63) As Byte
        Dim dcRecvBuf(255) As Byte
        Dim dcRecvBuf1(255) As Byte
        Dim HexStr As String
        Dim ELS_DeviceTyp As Byte
        Dim sRemark As String
        Dim dcCmd As String
        Dim dcCmdByte As Byte
        Dim dcBlock As Byte
        Dim dcData As String
        Dim dataLen As Integer
        Dim dataAdr As Integer
        Dim CounterDcSend As Integer
        Dim CounterDcSend1 As Integer
        Dim CounterDcRecv As Integer
        Dim CounterDcRecv1 As Integer
        Dim LastBytesRecvCount As Integer
        Dim timeout As Integer
        Dim StartTick As Integer
        Dim PollLoop As Integer
        Dim Length As Integer
        Dim ELS5CRC As Short
        Dim recvdBytes As Integer
        Dim checkLen As Integer
        Dim LastDone As Boolean
        Dim LastAESBlockDone As Boolean
        Dim StatusError As Boolean
        Dim [byVal] As Byte
        Dim byVal2 As Byte
        Dim EndStatus As Integer = -6
        Dim ErrCode As Integer
        Dim ErrDesc As String = ""
        Dim IpAddrStr As String
        Dim PortNumber As Integer
        Dim SearchErr As String

        DeviceIndex = CInt(Para)
        ' Device type and serial number are parsed from hex text in the device list.
        ELS_DeviceTyp = valHexStrB(xDevice(DeviceIndex).DeviceTyp2.Value)
        iThetklaSNr = valHexStrI(xDevice(DeviceIndex).DeviceSNr.Value)

        dcCmd = dcSendStruc(DeviceIndex).cmd

        ' A negative block, such as the -1 default, is sent as 0, and dataLen is cut to one byte.
        dcBlock = CByte(MaxI(dcSendStruc(DeviceIndex).block, 0))
        dataLen = dcSendStruc(DeviceIndex).dataLen And 255
        dataAdr = dcSendStruc(DeviceIndex).dataAdr

        ' The command byte is the code of the first character, with bit &H80 added when the second
        ' character is 8; e.g. X8 gives &HD8 and S8X gives &HD3, while Q and R² keep their plain
        ' first-character codes.
        dcCmdByte = Asc(Mid(dcCmd, 1, 1))
        If Len(dcCmd) >= 2 Then
            If Mid(dcCmd, 2, 1) = "8" Then
                dcCmdByte = dcCmdByte Or &H80
            End If
        End If

        ' Dallevex path, supporting only A_. The payload is hex text of the command byte, the
        ' Dallevex type and serial number, and for type C1 also the device type and serial number;
        ' it is then packed two digits per character.
        If dcSendStruc(DeviceIndex).IsDallevexCmd = True Then

            sRemark = hex0(dcCmdByte, 2)
            sRemark = sRemark & xDevice(DeviceIndex).DallevexTyp.Value
            sRemark = sRemark & xDevice(DeviceIndex).DallevexSNr.Value
            If dcCmd = "A_" Then
                If xDevice(DeviceIndex).DallevexTyp.Value = "C1" Then
                    sRemark = sRemark & xDevice(DeviceIndex).DeviceTyp2.Value
                    sRemark = sRemark & xDevice(DeviceIndex).DeviceSNr.Value
                End If
                ' Type CF gets a 1200 ms receive wait, written into the slot so it also holds on
                ' later passes.
                If xDevice(DeviceIndex).DallevexTyp.Value = "CF" Then
                    dcSendStruc(DeviceIndex).WaitReceive = 1200
                End If
            Else
                ErrCode = -1
                ErrDesc = "DCSendThread - DallevexCommand: '" & dcCmd & "' not found.!"
                EndStatus = THREAD_RESULT_NONE
                GoTo dc_END
            End If

            dcData = StringS("0", Len(sRemark) \ 2)
            For i = 1 To Len(sRemark) Step 2
                Mid(dcData, i \ 2 + 1, 1) = Chr(valHexStrB(Mid(sRemark, i, 2)))
            Next

            SyncLock AESSyncLock1
                HexStr = Encode_1_15(DeviceIndex, dcData)
            End SyncLock

            ' CRC16 over the encrypted bytes. The frame is STX (2), encrypted length plus 2, the
            ' data, CRC low byte then high byte, and ETX (3). hex0(ELS5CRC, 4) puts the high byte
            ' first, so byVal2 holds the low byte.
            ELS5CRC = 0
            checkLen = Len(HexStr)
            SyncLock CRCSyncLock1
                For i = 1 To checkLen
                    ELS5CRC = M16C_crc16(Asc(Mid(HexStr, i, 1)), ELS5CRC)
                Next
            End SyncLock
            sRemark = hex0(ELS5CRC, 4)
            [byVal] = valHexStrB(Mid(sRemark, 1, 2))
            byVal2 = valHexStrB(Mid(sRemark, 3, 2))

            sRemark = Chr(2) & Chr(checkLen + 2) & HexStr & Chr(byVal2) & Chr([byVal]) & Chr(3)

            ' dcSendBuf1 is 1-based; element 0 carries the frame length, which Send later uses as
            ' the byte count.
            checkLen = Len(sRemark)
            For i = 1 To checkLen
                dcSendBuf1(i) = Asc(Mid(sRemark, i, 1))
            Next

            dcSendBuf1(0) = CByte(checkLen)

            ' Dallevex frames always go over TCP to port 19000.
            protocol = Net.Sockets.ProtocolType.Tcp

        Else

            ' Build regular ELSx-command

            ' 1. <Start-Status>
            ' 2. <Address of DeviceType = ELS_Typ>
            ' 3. <4x Seriennummer als ascii>
            ' 4. <dcCmd>

            Select Case dcCmd
                ' In every device frame, byte 0 holds the index of the last byte, byte 1 is 65,
                ' byte 7 the command byte and byte 8 the payload length, followed by the payload,
                ' a one-byte sum and a carriage return. C sends a 4-byte payload: the number of
                ' bytes to read and a 3-byte EEPROM address, 14 bytes in all.
                Case "C"
                    ' 5. <Length of dcCmdB = 4>
                    ' 6. <eins in epromLen ergänzte Anzahl auszulesende Bytes>
                    ' 7...9. <EpromAdr3>
                    dcSendBuf(0) = 14
                    dcSendBuf(1) = 65
                    dcSendBuf(2) = ELS_DeviceTyp
                    Insert_DeviceSNr(iThetklaSNr, 3, dcSendBuf)
                    dcSendBuf(7) = dcCmdByte
                    dcSendBuf(8) = 4
                    dcSendBuf(9) = CByte(dataLen)
                    Insert_EpromAdr3(10, dataAdr, dcSendBuf)
                Case "D"
                    ' 5. <Length of dcCmdB = 8>
                    ' 6... <Date> dd mm yyyy dow hh mm ss
                    dcSendBuf(0) = 18
                    dcSendBuf(1) = 65
                    dcSendBuf(2) = ELS_DeviceTyp
                    Insert_DeviceSNr(iThetklaSNr, 3, dcSendBuf)
                    dcSendBuf(7) = dcCmdByte
                    dcSendBuf(8) = 8
                    ' DateString is MM-dd-yyyy, so the payload is day, month, the first two year
                    ' digits and the last two as separate bytes. Then come the weekday, 0 for
                    ' Monday to 6 for Sunday, and hours, minutes and seconds from TimeString.
                    Dim sDateCurr As String = DateString
                    Dim sTimeCurr As String = TimeString
                    dcSendBuf(9) = CByte(Val(Mid(sDateCurr, 4, 2)))
                    dcSendBuf(10) = CByte(Val(Mid(sDateCurr, 1, 2)))
                    dcSendBuf(11) = CByte(Val(Mid(sDateCurr, 7, 2)))
                    dcSendBuf(12) = CByte(Val(Mid(sDateCurr, 9, 2)))
                    dcSendBuf(13) = CByte(Weekday(Now(), FirstDayOfWeek.Monday) - 1)
                    dcSendBuf(14) = CByte(Val(Mid(sTimeCurr, 1, 2)))
                    dcSendBuf(15) = CByte(Val(Mid(sTimeCurr, 4, 2)))
                    dcSendBuf(16) = CByte(Val(Mid(sTimeCurr, 7, 2)))
                Case "Q", "S8X", "R²"
                    ' 5. <Length of dcCmdB = 0>
                    dcSendBuf(0) = 10
                    dcSendBuf(1) = 65
                    dcSendBuf(2) = ELS_DeviceTyp
                    Insert_DeviceSNr(iThetklaSNr, 3, dcSendBuf)
                    dcSendBuf(7) = dcCmdByte
                    dcSendBuf(8) = 0
                ' The X8 payload is the block number plus dataLen bytes from xdata, 11 + dataLen
                ' bytes in all; dcSendBuf has 64 elements, so dataLen has to stay at or below 52.
                Case "X8"
                    ' 5. <Length of dcCmdB = dataLen + 1>
                    ' 6. <block>
                    ' 7...: <dcData>
                    dcSendBuf(0) = CByte(11 + dataLen)
                    dcSendBuf(1) = 65
                    dcSendBuf(2) = ELS_DeviceTyp
                    Insert_DeviceSNr(iThetklaSNr, 3, dcSendBuf)
                    dcSendBuf(7) = dcCmdByte
                    dcSendBuf(8) = CByte(1 + dataLen)
                    dcSendBuf(9) = dcBlock
                    Insert_BufArray(10, dataLen, dcSendStruc(DeviceIndex).xdata, dcSendBuf)
                Case Else
                    ' not implemented...maybe error?
                    ErrCode = -1
                    ErrDesc = "DCSendThread - DeviceCommand: '" & dcCmd & "' not found.!"
                    EndStatus = THREAD_RESULT_NONE
                    GoTo dc_END
            End Select

            ' The checksum is the sum of bytes 2 through the last payload byte, kept to its low 8
            ' bits, e.g. a sum of &H2A3 is sent as &HA3.
            Length = 0
            For CounterDcSend = 2 To dcSendBuf(0) - 2
                Length = Length + dcSendBuf(CounterDcSend)
            Next
            dcSendBuf(dcSendBuf(0) - 1) = CByte(Length And 255)

            dcSendBuf(dcSendBuf(0)) = 13

            ' dLenOfs 6 leaves the command byte and length byte unscrambled.
            Crypto(ELS_DeviceTyp, iThetklaSNr, dcSendBuf, dcSendBuf1, 6)

            ' With a key, the scrambled frame is wrapped by Encode_1_15, replaces the frame in
            ' dcSendBuf1 and is sent by UDP; without a key it goes out as is over TCP.
            If dcSendStruc(DeviceIndex).AESKey16 <> "" Then
                ' Encrypt data
                HexStr = StringS("0", dcSendBuf1(0))
                For i = 1 To dcSendBuf1(0)
                    Mid(HexStr, i, 1) = Chr(dcSendBuf1(i))
                Next
                SyncLock AESSyncLock1
                    sRemark = Encode_1_15(DeviceIndex, HexStr)
                End SyncLock
                For i = 1 To Len(sRemark)
                    dcSendBuf1(i) = Asc(Mid(sRemark, i, 1))
                Next
                dcSendBuf1(0) = CByte(Len(sRemark))
                protocol = Net.Sockets.ProtocolType.Udp
            Else
                protocol = Net.Sockets.ProtocolType.Tcp
            End If

        End If

        Try
            If protocol = Net.Sockets.ProtocolType.Tcp Then
                SendSocks(DeviceIndex) = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
            Else
                SendSocks(DeviceIndex) = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)
            End If
        Catch excErr As System.Net.Sockets.SocketException
            ErrCode = excErr.ErrorCode
            ErrDesc = excErr.Message
            GoTo dc_END
        End Try

        ' Every socket call below runs non-blocking, so connect, send and receive progress is
        ' checked with Poll loops instead of blocking calls.
        Try
            If SendSocks(DeviceIndex).Blocking Then
                SendSocks(DeviceIndex).Blocking = False
            End If
        Catch excErr As System.Net.Sockets.SocketException
            ErrCode = excErr.ErrorCode
            ErrDesc = excErr.Message
            GoTo dc_END
        End Try

        ' When PServIP and xsock4_UDP.LocalHostIP2 are both set, the socket is bound to PServIP
        ' with port 0, so the system chooses the local port.
        If PServIP <> "" Then
            If xsock4_UDP.LocalHostIP2 <> "" Then
                Try
                    ipAdr = System.Net.IPAddress.Parse(PServIP)
                    sockAdr = New System.Net.IPEndPoint(ipAdr, 0)
                    SendSocks(DeviceIndex).Bind(sockAdr)
                Catch excErr As System.Net.Sockets.SocketException
                    ErrCode = excErr.ErrorCode
                    ErrDesc = excErr.Message
                    GoTo dc_END
                End Try
                ipAdr = Nothing
                sockAdr = Nothing
            End If
        End If

        ' Names that are not plain IPv4 text are resolved by DNS, and the first IPv4 entry is
        ' used; when there is none, the thread ends with error 10049 and result -6.
        IpAddrStr = ""
        If Not IsIpAddr(xDevice(DeviceIndex).IP_Adresse) Then
            Dim resHost As System.Net.IPHostEntry
            Try
                resHost = System.Net.Dns.GetHostEntry(xDevice(DeviceIndex).IP_Adresse)
            Catch excErr As System.Net.Sockets.SocketException
                ErrCode = excErr.ErrorCode
                ErrDesc = excErr.Message & " (" & xDevice(DeviceIndex).IP_Adresse & ")"
                GoTo dc_END
            End Try
            SearchErr = ""
            For i = 0 To UBound(resHost.AddressList)
                If resHost.AddressList(i).AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                    SearchErr = resHost.AddressList(i).ToString()
                    Exit For
                End If
            Next
            If SearchErr = "" Then
                ErrCode = 10049
                ErrDesc = "Resolve IPv4-Address failed (" & xDevice(DeviceIndex).IP_Adresse & ")"
                GoTo dc_END
            End If
            IpAddrStr = SearchErr
        Else
            IpAddrStr = xDevice(DeviceIndex).IP_Adresse
        End If

        If dcSendStruc(DeviceIndex).IsDallevexCmd Then
            PortNumber = valI("19000")
        Else
            PortNumber = valI(xDevice(DeviceIndex).Port)
        End If
        ' On a non-blocking socket Connect usually throws WSAEWOULDBLOCK while the connection
        ' proceeds; only that code is ignored, and completion is detected by the Poll loop below.
        Try
            ipAdr = System.Net.IPAddress.Parse(IpAddrStr)
            sockAdr = New System.Net.IPEndPoint(ipAdr, PortNumber)
            SendSocks(DeviceIndex).Connect(sockAdr)
        Catch excErr As System.Net.Sockets.SocketException
            If excErr.ErrorCode = WSAEWOULDBLOCK Then
                ' ignore error
            Else
                ErrCode = excErr.ErrorCode
                ErrDesc = excErr.Message
                GoTo dc_END
            End If
        End Try

        sockAdr = Nothing
        ipAdr = Nothing

        ' Connect wait: 5 rounds of 10 tries, each a 90 ms write poll plus a 10 ms error poll,
        ' about 5 s in all before connect() timed out is reported with result -6. A UDP socket is
        ' writable at once.
        CounterDcSend = 0

        Do
            ' wait until connected
            For CounterDcSend1 = 1 To 10
                Try
                    If SendSocks(DeviceIndex).Poll(90000, Net.Sockets.SelectMode.SelectWrite) = True Then
                        GoTo connect_END
                    End If
                Catch excErr As System.Net.Sockets.SocketException
                    ErrCode = excErr.ErrorCode
                    ErrDesc = excErr.Message
                    GoTo connect_END
                End Try
                Try
                    If SendSocks(DeviceIndex).Poll(WSABASEERR, Net.Sockets.SelectMode.SelectError) = True Then
                        ErrCode = WSAECONNREFUSED  '<connect() refused>
                        ErrDesc = "<connect() refused>"
                        GoTo connect_END
                    End If
                Catch excErr As System.Net.Sockets.SocketException
                    ErrCode = excErr.ErrorCode
                    ErrDesc = excErr.Message
                    GoTo connect_END
                End Try
            Next
            CounterDcSend += 1
        Loop Until CounterDcSend >= 5
        ErrCode = WSAETIMEDOUT  '<connect() timed out>
        ErrDesc = "<connect() timed out>"

connect_END:
        If ErrCode = 0 Then
            Try
                ' Sends dcSendBuf1(1..n), with n taken from element 0.
                SendSocks(DeviceIndex).Send(dcSendBuf1, 1, dcSendBuf1(0), Net.Sockets.SocketFlags.None)
            Catch excErr As System.Net.Sockets.SocketException
                ErrCode = excErr.ErrorCode
                ErrDesc = excErr.Message
                GoTo dc_END
            End Try
            ' Waits for the socket to be writable again; WSAEINPROGRESS is not counted as an error
            ' here.
            Do
                ' dcSendBuf: Maxlen = 64
                For CounterDcSend1 = 1 To 10
                    Try
                        If SendSocks(DeviceIndex).Poll(90000, Net.Sockets.SelectMode.SelectWrite) = True Then
                            Exit For
                        End If
                    Catch excErr As System.Net.Sockets.SocketException
                        If excErr.ErrorCode <> WSAEINPROGRESS Then
                            ErrCode = excErr.ErrorCode
                            ErrDesc = excErr.Message
                            Exit For
                        End If
                    End Try
                    Try
                        If SendSocks(DeviceIndex).Poll(WSABASEERR, Net.Sockets.SelectMode.SelectError) = True Then
                            ErrCode = WSABASEERR   '<send() failed>
                            ErrDesc = "<send() failed>"
                            Exit For
                        End If
                    Catch excErr As System.Net.Sockets.SocketException
                        If excErr.ErrorCode <> WSAEINPROGRESS Then
                            ErrCode = excErr.ErrorCode
                            ErrDesc = excErr.Message
                            Exit For
                        End If
                    End Try
                Next
            Loop Until CounterDcSend1 <= 10

            If ErrCode = 0 Then

                ' dcRecvBuf: Maxlen = 256
                CounterDcRecv = 0
                checkLen = 0
                EndStatus = -5  '<recv() timed out>
                LastBytesRecvCount = 0
                Do
                    ' wait for data to receive:
                    timeout = dcSendStruc(DeviceIndex).WaitReceive
                    If AddTimeout2 <> 0 Then
                        timeout += AddTimeout2
                        If timeout < 200 Then
                            timeout = 200
                        End If
                    End If
                    ' Polls Available every 5 ms; a tick count that wrapped below StartTick ends
                    ' the wait early.
                    StartTick = Get_TickCount()
                    Do
                        Try
                            recvdBytes = SendSocks(DeviceIndex).Available
                        Catch excErr As System.Net.Sockets.SocketException
                            ErrCode = excErr.ErrorCode
                            ErrDesc = excErr.Message
                            GoTo dc_END
                        End Try
                        If recvdBytes <> 0 Then
                            GoTo recv_available
                        End If
                        System.Threading.Thread.Sleep(5)
                        PollLoop = Get_TickCount()
                    Loop While StartTick <= PollLoop AndAlso PollLoop - StartTick < timeout
                    ' Silence after some bytes have arrived means an incomplete reply (-8);
                    ' silence before the first byte is a receive timeout (-5).
                    If CounterDcRecv > 0 Then
                        ErrCode = -1
                        ErrDesc = "[" & CounterDcRecv & "] <Error in received data>"
                        EndStatus = -8
                    Else
                        ErrCode = WSAETIMEDOUT  '<recv() timed out>
                        ErrDesc = "<recv() timed out>"
                    End If
recv_available:
                    If ErrCode <> 0 Then
                        GoTo dc_END
                    End If
                    CounterDcRecv1 = 0
                    Do
                        For CounterDcSend1 = 1 To 10
                            Try
                                If SendSocks(DeviceIndex).Poll(90000, Net.Sockets.SelectMode.SelectRead) = True Then
                                    ' Appends after the bytes already held, so several datagrams
                                    ' or TCP chunks build one reply in dcRecvBuf1.
                                    recvdBytes = SendSocks(DeviceIndex).Receive(dcRecvBuf1, CounterDcRecv + 1, dcRecvBuf1.Length - (CounterDcRecv + 1), Net.Sockets.SocketFlags.None)
                                    CounterDcRecv += recvdBytes
                                    GoTo recv_END
                                End If
                            Catch excErr As System.Net.Sockets.SocketException
                                ErrCode = excErr.ErrorCode
                                ErrDesc = excErr.Message
                                GoTo recv_END
                            End Try
                            Try
                                If SendSocks(DeviceIndex).Poll(WSABASEERR, Net.Sockets.SelectMode.SelectError) = True Then
                                    ErrCode = WSABASEERR   '<recv() failed>
                                    ErrDesc = "<recv() failed>"
                                    GoTo recv_END
                                End If
                            Catch excErr As System.Net.Sockets.SocketException
                                ErrCode = excErr.ErrorCode
                                ErrDesc = excErr.Message
                                GoTo recv_END
                            End Try
                        Next
                        CounterDcRecv1 += 1
                    Loop Until CounterDcRecv1 >= 5
                    ErrCode = WSAETIMEDOUT  '<recv() timed out>
                    ErrDesc = "<recv() timed out (Poll)>"
recv_END:
                    If ErrCode <> 0 Then
                        GoTo dc_END
                    End If
                    ' Dallevex reply: byte 2 minus 2 is the encrypted length, which must be a
                    ' positive multiple of 16. Adding STX, the length byte, two CRC bytes and ETX
                    ' gives the full frame length, and until that many bytes are held the loop
                    ' waits for more.
                    If dcSendStruc(DeviceIndex).IsDallevexCmd Then
                        If checkLen = 0 Then
                            If CounterDcRecv > 1 Then
                                checkLen = dcRecvBuf1(2) - 2
                                If checkLen < 1 Or checkLen Mod 16 <> 0 Then
                                    ErrCode = -1
                                    ErrDesc = "[" & CounterDcRecv & "] <Error in received data>"
                                    EndStatus = -8
                                    GoTo dc_END
                                End If
                                checkLen += 5
                            End If
                        End If
                        If CounterDcRecv <> checkLen Then Continue Do
                        LastDone = dcRecvBuf1(1) = 2
                        If LastDone = True Then
                            LastDone = dcRecvBuf1(checkLen) = 3
                        End If
                        ' The CRC over the encrypted data together with its two CRC bytes must
                        ' come out 0 for the frame to be accepted.
                        If LastDone Then
                            ELS5CRC = 0
                            SyncLock CRCSyncLock2
                                For i = 3 To checkLen - 1
                                    ELS5CRC = M16C_crc16(dcRecvBuf1(i), ELS5CRC)
                                Next
                            End SyncLock
                            LastDone = ELS5CRC = 0
                        End If
                        dcData = ""
                        ' Decrypts bytes 3..checkLen-3, the encrypted part without CRC and ETX; an
                        ' empty result marks the reply invalid.
                        If LastDone Then
                            sRemark = StringS("0", checkLen - 5)
                            For i = 3 To checkLen - 3
                                Mid(sRemark, i - 2, 1) = Chr(dcRecvBuf1(i))
                            Next
                            SyncLock AESSyncLock2
                                dcData = Decode_1_15(DeviceIndex, sRemark, LastAESBlockDone)
                            End SyncLock

                            checkLen = Len(dcData)
                            LastDone = checkLen > 0
                        End If

                        If LastDone = False Then
                            ErrCode = -1
                            ErrDesc = "[" & CounterDcRecv & "] <Error in received data>"
                            EndStatus = -8
                            GoTo dc_END
                        End If

                        ' The plaintext is matched against the request: first the command byte
                        ' plus 32 (A_ gives &H61), then the Dallevex type and serial number in
                        ' hex. recvData gets the hex text after these 6 bytes, from character 13
                        ' on.
                        HexStr = StringS("0", checkLen * 2)
                        ii = 1
                        For i = 1 To checkLen
                            dcRecvBuf(i) = Asc(Mid(dcData, i, 1))
                            Mid(HexStr, ii, 2) = hex0(Asc(Mid(dcData, i, 1)), 2)
                            ii = ii + 2
                        Next
                        dcRecvBuf(0) = CByte(checkLen)
                        LastDone = Mid(HexStr, 1, 2) = hex0(dcCmdByte + 32, 2)
                        If LastDone = True Then
                            LastDone = Mid(HexStr, 3, 2) = xDevice(DeviceIndex).DallevexTyp.Value
                        End If
                        If LastDone = True Then
                            LastDone = Mid(HexStr, 5, 8) = xDevice(DeviceIndex).DallevexSNr.Value
                        End If

                        ' On a mismatch ErrDesc carries the length, every byte in hex and a
                        ' printable rendering with dots for control bytes, which RunDCThreads
                        ' shows in its debug log.
                        If LastDone = False Then
                            ErrDesc = "[" & checkLen & "]"
                            sRemark = ""
                            For i = 1 To checkLen
                                ErrDesc = ErrDesc & "." & hex0(dcRecvBuf(i), 2)
                                If dcRecvBuf(i) < 32 Or dcRecvBuf(i) > 126 Then
                                    sRemark = sRemark & "."
                                Else
                                    sRemark = sRemark & Chr(dcRecvBuf(i))
                                End If
                            Next
                            ErrDesc = ErrDesc & " - " & sRemark
                            ErrCode = -1
                            EndStatus = -8
                            GoTo dc_END
                        End If

                        SyncLock DCSyncLock1
                            dcSendStruc(DeviceIndex).recvData = Mid(HexStr, 13)
                        End SyncLock

                        EndStatus = 0
                        GoTo dc_END

                    End If

                    ' Device reply with a key: the ciphertext is decrypted in place. A reply over
                    ' 240 bytes is replaced by a synthetic 15-byte frame with LEN at bytes 11..13,
                    ' scrambled with Crypto so the unscramble below restores it. Its first byte is
                    ' 0, so the header check fails, the thread ends with -8, and LEN shows in
                    ' ErrDesc.
                    If dcSendStruc(DeviceIndex).AESKey16 <> "" Then
                        ' Decrypt data
                        If CounterDcRecv > 240 Then
                            Array.Clear(dcRecvBuf, 1, CounterDcRecv)
                            dcRecvBuf(0) = 15
                            dcRecvBuf(8) = 5
                            dcRecvBuf(11) = Asc("L")
                            dcRecvBuf(12) = Asc("E")
                            dcRecvBuf(13) = Asc("N")
                            Crypto(ELS_DeviceTyp, iThetklaSNr, dcRecvBuf, dcRecvBuf1, 6)
                            CounterDcRecv = dcRecvBuf(0)
                        Else
                            ' Decrypts only once the bytes received since LastBytesRecvCount form
                            ' whole 16-byte blocks; otherwise it waits for more.
                            If (CounterDcRecv - LastBytesRecvCount) Mod 16 <> 0 Then
                                Continue Do
                            End If
                            sRemark = StringS("0", CounterDcRecv - LastBytesRecvCount)
                            For CounterDcSend1 = 1 To CounterDcRecv - LastBytesRecvCount
                                Mid(sRemark, CounterDcSend1, 1) = Chr(dcRecvBuf1(CounterDcSend1 + LastBytesRecvCount))
                            Next
                            SyncLock AESSyncLock2
                                dcData = Decode_1_15(DeviceIndex, sRemark, LastAESBlockDone)
                            End SyncLock
                            ' A failed decrypt becomes a synthetic frame with AES at bytes 11..13,
                            ' which ends as -8 in the same way as the LEN case.
                            If dcData = "" Then
                                Array.Clear(dcRecvBuf, 1, CounterDcRecv)
                                dcRecvBuf(0) = 15
                                dcRecvBuf(8) = 5
                                dcRecvBuf(11) = Asc("A")
                                dcRecvBuf(12) = Asc("E")
                                dcRecvBuf(13) = Asc("S")
                                Crypto(ELS_DeviceTyp, iThetklaSNr, dcRecvBuf, dcRecvBuf1, 6)
                                CounterDcRecv = dcRecvBuf(0)
                            Else
                                ' A last block with header &H0F means more blocks follow, so the
                                ' ciphertext stays and is decrypted again together with the rest
                                ' once that arrives.
                                If LastAESBlockDone = False Then
                                    Continue Do
                                End If
                                ' Plaintext replaces the ciphertext from LastBytesRecvCount on,
                                ' and LastBytesRecvCount moves to its end, so the next datagram is
                                ' decrypted on its own and appended.
                                Array.Clear(dcRecvBuf1, 1 + LastBytesRecvCount, CounterDcRecv - LastBytesRecvCount)
                                CounterDcRecv = Len(dcData) + LastBytesRecvCount
                                For CounterDcSend1 = 1 + LastBytesRecvCount To CounterDcRecv
                                    dcRecvBuf1(CounterDcSend1) = Asc(Mid(dcData, CounterDcSend1 - LastBytesRecvCount, 1))
                                Next
                                LastBytesRecvCount = CounterDcRecv
                            End If
                        End If
                    End If
                    ' Once byte 8, the payload length, is present, the expected total is that
                    ' value plus 10: eight header bytes, the checksum and the terminator. The loop
                    ' ends when at least that many bytes are held.
                    If CounterDcRecv >= 8 Then
                        If checkLen = 0 Then
                            checkLen = dcRecvBuf1(8) + 10
                        End If
                        If CounterDcRecv >= checkLen Then
                            Exit Do
                        End If
                    End If
                Loop

                ' More bytes than announced makes the reply invalid (-8).
                If CounterDcRecv > checkLen Then
                    ErrCode = -1
                    ErrDesc = "[" & CounterDcRecv & "] <Error in received data>"
                    EndStatus = -8
                    GoTo dc_END
                End If

                ' Unscrambles the reply into dcRecvBuf and checks, in order: marker &H61, device
                ' type, serial number, command byte plus 32, and a length byte equal to total
                ' minus 10. Then come the request's checksum echoed at byte 9, status 0, 1 or 2 at
                ' byte 10, the sum over bytes 2..n-2 and a final 13.
                dcRecvBuf1(0) = CByte(CounterDcRecv)
                Crypto(ELS_DeviceTyp, iThetklaSNr, dcRecvBuf1, dcRecvBuf, 6)

                LastDone = dcRecvBuf(1) = &H61
                If LastDone = True Then 'a
                    LastDone = dcRecvBuf(2) = ELS_DeviceTyp
                End If
                If LastDone = True Then 'b
                    LastDone = iThetklaSNr = Extract_DeviceSNr(3, dcRecvBuf)
                End If
                If LastDone = True Then 'c
                    LastDone = dcRecvBuf(7) = dcCmdByte + 32
                End If
                If LastDone = True Then 'd
                    LastDone = dcRecvBuf(8) = CounterDcRecv - 10
                End If
                If LastDone = True Then 'e
                    LastDone = dcRecvBuf(9) = dcSendBuf(dcSendBuf(0) - 1)
                End If
                If LastDone = True Then 'f
                    [byVal] = dcRecvBuf(10)
                    ' Status 1 or 2 becomes the result code itself, which RunDCThreads reads as 1
                    ' or 2; any other nonzero status makes the reply invalid.
                    Select Case [byVal]
                        Case 0
                        Case 1, 2
                            EndStatus = dcRecvBuf(10)
                            StatusError = True
                        Case Else
                            LastDone = False
                    End Select
                End If
                If LastDone = True Then 'g
                    Length = 0
                    For CounterDcSend = 2 To CounterDcRecv - 2
                        Length = Length + dcRecvBuf(CounterDcSend)
                    Next
                    Length = Length And 255
                    LastDone = dcRecvBuf(CounterDcRecv - 1) = Length
                End If
                If LastDone = True Then 'h
                    LastDone = dcRecvBuf(CounterDcRecv) = 13
                    If LastDone = False Then
                        ' The terminator check is waived for command byte 210.
                        If dcCmdByte = 210 Then
                            LastDone = True
                        End If
                    End If
                End If

                If LastDone = False Then

                    ErrDesc = "[" & CounterDcRecv & "]"
                    sRemark = ""
                    For CounterDcRecv1 = 1 To CounterDcRecv
                        ErrDesc = ErrDesc & "." & hex0(dcRecvBuf(CounterDcRecv1), 2)
                        If dcRecvBuf(CounterDcRecv1) < 32 Or dcRecvBuf(CounterDcRecv1) > 126 Then
                            sRemark = sRemark & "."
                        Else
                            sRemark = sRemark & Chr(dcRecvBuf(CounterDcRecv1))
                        End If
                    Next
                    ErrDesc = ErrDesc & " - " & sRemark

                    ErrCode = -1
                    EndStatus = -8

                ElseIf StatusError Then
                    ' Status != STAT_OK
                    ErrCode = -1
                    ErrDesc = "<Status error: " & EndStatus & ">"
                Else
                    ' Valid reply with status 0. A 12-byte reply has payload length 2, only the
                    ' echo and status bytes, so it ends as -4 with nothing stored.
                    EndStatus = 0

                    If CounterDcRecv = 12 Then
                        EndStatus = -4
                        GoTo dc_END
                    End If

                    ' fill recvData string
                    SyncLock DCSyncLock1
                        ' C, S8X and R² store the payload as hex text and Q a version string; D
                        ' and X8 store nothing.
                        Select Case dcCmd
                            Case "C"
                                dcSendStruc(DeviceIndex).recvData = Build_RetData(dcRecvBuf)
                            Case "Q"
                                dcSendStruc(DeviceIndex).recvData = Build_Version(dcRecvBuf)
                            Case "S8X"
                                dcSendStruc(DeviceIndex).recvData = Build_RetData(dcRecvBuf)
                            Case "R²"
                                dcSendStruc(DeviceIndex).recvData = Build_RetData(dcRecvBuf)
                        End Select
                    End SyncLock

                End If

            End If
        End If

dc_END:

        ' Reached on every path, including errors before any socket was created.
        If SendSocks(DeviceIndex) IsNot Nothing Then
            SendSocks(DeviceIndex).Close()
            SendSocks(DeviceIndex) = Nothing
        End If

        ' RunDCThreads treats ErrCode 0, with EndStatus 0 or -4, as success and clears the
        ' command.
        SyncLock DCSyncLock1
            dcSendStruc(DeviceIndex).result = EndStatus
            dcSendStruc(DeviceIndex).ErrNumber = ErrCode
            dcSendStruc(DeviceIndex).ErrDesc = ErrDesc
        End SyncLock

        ' The decrement comes after the slot is written, so a thread that finishes normally has
        ' stored its outcome before RunDCThreads can see ThreadCount reach zero.
        SyncLock DCSyncLock2
            SetThreadCount(False)
        End SyncLock

    End Sub

    '-------------------------------------------------------------------------

    Private Function ThreadTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        ' One shared timer: mode 1 arms it with msec from now, and mode 2 returns True once msec
        ' have passed or the tick count has wrapped below the start, otherwise False. Because the
        ' state is Static, only one timing can run at a time.
        Static StartTick As Integer
        Static Duration As Integer
        Dim bb As Integer

        Select Case mode
            Case 1
                StartTick = Get_TickCount
                Duration = msec
            Case 2
                bb = Get_TickCount
                If StartTick > bb OrElse bb - StartTick >= Duration Then
                    Duration = 0
                    Return True
                End If
        End Select

    End Function


    ''' <summary>
    ''' Millisecond stopwatch: aktion 1 stores the start, any other value returns the elapsed time.
    ''' Ticks are masked to 28 bits and a wrap is bridged: a start of &amp;HFFFFFF0 (268435440) and
    ''' a current value of 16 give 268435456 + 16 - 268435440 = 32 ms.
    ''' </summary>
    Private Function ThreadStoppuhr(ByVal aktion As Integer) As Integer

        Static StartTick As Integer
        Dim tc As Integer

        If aktion = 1 Then

            StartTick = Get_TickCount
            StartTick = StartTick And &HFFFFFFF

        Else

            tc = Get_TickCount
            tc = tc And &HFFFFFFF

            If StartTick > tc Then
                ThreadStoppuhr = &HFFFFFFF + 1 + tc - StartTick
            Else
                ThreadStoppuhr = tc - StartTick
            End If

        End If

    End Function


    ''' <summary>
    ''' Same as ThreadStoppuhr but with its own Static start, so the two can time independently.
    ''' </summary>
    Private Function ThreadStoppuhr2(ByVal aktion As Integer) As Integer

        Static StartTick As Integer
        Dim tc As Integer

        If aktion = 1 Then

            StartTick = Get_TickCount
            StartTick = StartTick And &HFFFFFFF

        Else

            tc = Get_TickCount
            tc = tc And &HFFFFFFF

            If StartTick > tc Then
                ThreadStoppuhr2 = &HFFFFFFF + 1 + tc - StartTick
            Else
                ThreadStoppuhr2 = tc - StartTick
            End If

        End If

    End Function


End Module
