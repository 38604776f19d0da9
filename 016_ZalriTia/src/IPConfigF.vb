' Drives a Windows form that gives a networked module a fixed IPv4 address, subnet mask and
' gateway, either over a serial port or over the LAN. In LAN mode a UDP broadcast of a "V" frame
' collects the modules that answer, the user picks one, and a "P" broadcast writes the address
' data. wsock_DataArrival1 checks each reply frame and reports back through the shared
' DeviceFoundCnt and ActionCmd fields. Both modes then run the same command chain through
' Send_DomCom: login, read the IP data, write it when it differs, read further device data and log
' out, saving only when something was written. Every step adds a line to lstInfo, error lines are
' marked for SearchListErrItem, and a successful run is appended to a daily log file.
Imports System.ComponentModel
Imports sylevio
Imports skwcomm4
Imports Microsoft.VisualBasic.Compatibility
Imports System.Threading
Imports System.ComponentModel.ComponentResourceManager
Imports System.IO

Public Class IPConfigF

    ''' <summary>
    ''' Raises DataArrival and xError for the UDP broadcasts; SetDallevex_IPAddrByBroadcast binds it
    ''' and closes it again for each broadcast.
    ''' </summary>
    WithEvents wsock As winsock
    Private IPF As IP_FCT
    Private AES As AES128
    ''' <summary>
    ''' Target module data: type, serial number, version and label come from the device, IP_Addr,
    ''' IP_Mask and IP_Gate come from the text boxes, and IP_AddrNM holds the address the module
    ''' answered from during the broadcast search.
    ''' </summary>
    Private dallevex As CONSTS.DallevexType
    Private PC_NAME As String
    ''' <summary>
    ''' Local address shown in the log lines; taken from wsock at load and replaced by the cbLocalIP
    ''' choice in LAN mode.
    ''' </summary>
    Private LocalHostIP As String
    ''' <summary>
    ''' Command letter of the broadcast in progress ("V" or "P"), or "" between runs.
    ''' wsock_DataArrival1 accepts only replies whose command byte matches it, and switches it to
    ''' "E" when the module reports an error.
    ''' </summary>
    Private ActionCmd As String
    ''' <summary>
    ''' Backing value for MousePointer; any value other than 0 means a run is in progress, which
    ''' blocks the buttons and closing the form.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' 19001 or 19011, set in cmdOk_Click from the selected model before each LAN run.
    ''' </summary>
    Private UDP_BroadcastPort As Integer
    ''' <summary>
    ''' Result of a broadcast wait: -1 after any faulty or error reply, 0 when nobody answered,
    ''' otherwise the count of valid replies; during the "P" step it starts at 1 and a confirmed
    ''' reply raises it to 2.
    ''' </summary>
    Private DeviceFoundCnt As Integer
    ''' <summary>
    ''' True when the second entry of cbSolnoRio is selected; it selects type "C1", port 19011, the
    ''' longer settle pause and SendDallevex_GetProDeviceCmd instead of SendDallevex_GetDeviceCmd.
    ''' </summary>
    Private RFNetManager As Boolean

    ''' <summary>
    ''' Non-blocking timer: mode 1 stores the start tick and the wait in the Static variables and
    ''' returns False, and mode 2 returns True once msec have passed. Because the state is Static,
    ''' only one wait can run at a time, and calling mode 1 again restarts it; wsock_DataArrival1
    ''' uses WaitTimer(0, 1) to end the current wait at the next mode 2 check. Any other mode
    ''' returns False.
    ''' </summary>
    Private Function WaitTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean

        Static StartTick As Integer
        Static MsecWait As Integer
        Dim CurrentTick As Integer

        Select Case mode
            Case 1  '// start Pause
                StartTick = Get_TickCount()
                MsecWait = msec
            Case 2  '// check if Pause is over
                CurrentTick = Get_TickCount()
                ' If the tick count now is lower than the start tick, the wait counts as over at
                ' once and the start is reset, instead of waiting on.
                If Not StartTick <= CurrentTick Then
                    StartTick = CurrentTick
                    WaitTimer = True
                ElseIf (CurrentTick - StartTick >= MsecWait) Then
                    StartTick = CurrentTick
                    WaitTimer = True
                End If
        End Select

    End Function '//WaitTimer

    ''' <summary>
    ''' Only 0, 11 and 13 are accepted; any other value is still stored in FormMousePtr before error
    ''' 5 is raised. The value doubles as the busy flag that the click handlers and FormClosing
    ''' test.
    ''' </summary>
    Private Property MousePointer() As Integer

        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal NewState As Integer)
            FormMousePtr = NewState
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = Cursors.Default ' 0 - Standardpfeil
                Case 11
                    Me.Cursor = Cursors.WaitCursor ' 11 - Sanduhr
                Case 13
                    Me.Cursor = Cursors.AppStarting ' 13 - AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Public Delegate Sub AddListCallback(ByVal s As String, ByVal IsErrMsg As Boolean)
    ''' <summary>
    ''' Appends a line to lstInfo and selects it so the list scrolls to the newest entry. When
    ''' called from another thread, it re-enters itself on the form's thread through Invoke, which
    ''' waits for that call to finish. An error line gets ItemData 1 so SearchListErrItem can find
    ''' it later.
    ''' </summary>
    Private Sub AddList(ByVal s As String, Optional ByVal IsErrMsg As Boolean = False)
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.

        If Me.lstInfo.InvokeRequired Then
            Dim d As New AddListCallback(AddressOf AddList)
            Me.Invoke(d, New Object() {s, IsErrMsg})
        Else
            Me.lstInfo.AddItem(s)
            Me.lstInfo.ListIndex = Me.lstInfo.ListCount - 1
            If IsErrMsg Then Me.lstInfo.ItemData(Me.lstInfo.ListIndex) = 1
        End If

    End Sub

    Public Delegate Sub AddListFoundCallback(ByVal s As String)
    ''' <summary>
    ''' Stores a found-module record in lstFound, the list SelectDallevexDevice reads; like AddList
    ''' it switches to the form's thread when needed.
    ''' </summary>
    Private Sub AddListFound(ByVal s As String)
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.

        If Me.lstFound.InvokeRequired Then
            Dim d As New AddListFoundCallback(AddressOf AddListFound)
            Me.Invoke(d, New Object() {s})
        Else
            Me.lstFound.AddItem(s)
        End If

    End Sub

    ''' <summary>
    ''' Selects the first lstInfo line marked as an error after a 200 ms pause, so a finished run
    ''' ends by showing the earliest failure; with no marked line the selection stays on the last
    ''' entry.
    ''' </summary>
    Private Sub SearchListErrItem()
        Dim idx As Integer

        For idx = 0 To Me.lstInfo.ListCount - 1
            If Me.lstInfo.ItemData(idx) Then
                Pause(200)
                Me.lstInfo.ListIndex = idx
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adjusts user text to the model: for type "C0" it turns "DOM NetManager" into "ELS
    ''' NetManager", for "C1" into "ELS RF NetManager", and it leaves other types and texts without
    ''' the phrase unchanged. InStr with compare 1 finds the phrase regardless of case, while
    ''' Replace, started at position 1 with no count, swaps every occurrence that matches it
    ''' exactly.
    ''' </summary>
    Private Function RenameIfRFNetManager(ByVal DeviceTyp As String, ByVal txt As String) As String

        Select Case DeviceTyp
            Case "C0"
                If InStr(1, txt, "DOM NetManager", 1) > 0 Then
                    Return Replace(txt, "DOM NetManager", "ELS NetManager", 1)
                End If
                Return txt
            Case "C1"  'RF Version
                If InStr(1, txt, "DOM NetManager", 1) > 0 Then
                    Return Replace(txt, "DOM NetManager", "ELS RF NetManager", 1)
                End If
                Return txt
            Case Else
                Return txt
        End Select


    End Function '//RenameIfRFNetManager

    ''' <summary>
    ''' Fills the selection dialog from lstFound. Returns True only when a module is picked and then
    ''' confirmed, and only then overwrites the dallevex fields.
    ''' </summary>
    Private Function SelectDallevexDevice() As Boolean

        Dim txt As String
        Dim Typ As String
        Dim SNr As String
        Dim Version As String
        Dim LabelNr As String
        Dim IpAddressNM As String
        Dim idx As Integer
        Dim lvItem As ListViewItem
        Dim itemIdx As Integer
        Dim dlgResult As DialogResult

        With selectF
            ' The dialog title and prompt pass through RenameIfRFNetManager so they name the model
            ' chosen on the form.
            .Text = RenameIfRFNetManager(dallevex.DeviceType.Value, LG(1))
            txt = RenameIfRFNetManager(dallevex.DeviceType.Value, LG(2))
            .lblSelect.Text = Format2(txt, LG(3) & "!")
            'select a device
            .lvSelect.Clear(True)
            ' The six columns match the six fields cut from each lstFound record below.
            .lvSelect.ColumnHeaders.Add(LG(4), 90) '"Device"
            .lvSelect.ColumnHeaders.Add(LG(5), 28) '"Typ"
            .lvSelect.ColumnHeaders.Add(LG(6), 62) '"SerNo",
            .lvSelect.ColumnHeaders.Add(LG(7), 40) '"Version",
            .lvSelect.ColumnHeaders.Add(LG(3), 80) '"Label",
            .lvSelect.ColumnHeaders.Add(LG(8), 94) '"IP-Addr-NM"
            .lvSelect.MultiSelect = False

            ' Each lstFound record is the hex string stored by the "V" reply handler followed by
            ' the sender's IP: 2 digits of type, 8 of serial number, 4 of version, 22 label digits
            ' that Hex2StringToString turns into text, and from position 37 the IP address.
            For idx = 0 To lstFound.Items.Count - 1
                txt = lstFound.List(idx)
                Typ = Mid$(txt, 1, 2)
                SNr = Mid$(txt, 3, 8)
                Version = Mid$(txt, 11, 4)
                LabelNr = Hex2StringToString(Mid$(txt, 15, 22))
                IpAddressNM = Mid$(txt, 37)

                ' The first column shows the renamed phrase for dallevex.DeviceType, the type
                ' selected before the search; the row's own type goes into column 1.
                lvItem = .lvSelect.ListItems.Add(RenameIfRFNetManager(dallevex.DeviceType.Value, "DOM NetManager"), 2)
                itemIdx = lvItem.Index
                .lvSelect.xSubItems(itemIdx, 1) = Typ
                .lvSelect.xSubItems(itemIdx, 2) = SNr
                .lvSelect.xSubItems(itemIdx, 3) = Version
                .lvSelect.xSubItems(itemIdx, 4) = LabelNr
                .lvSelect.xSubItems(itemIdx, 5) = IpAddressNM
            Next

            .Width = 480
            CenterForm(selectF)
            dlgResult = .ShowDialog()
            DoEvents(False)
            Select Case dlgResult
                Case Windows.Forms.DialogResult.OK
                    lvItem = .lvSelect.SelectedItem
                    ' Confirmation text: the device name, then type.serial number joined with the
                    ' label through Format2.
                    txt = lvItem.Text & ": " & Format2(lvItem.SubItems(1).Text & "." & lvItem.SubItems(2).Text, lvItem.SubItems(4).Text)
                    ' Only a Yes answer copies the row back into dallevex. Cancel, closing the
                    ' dialog or No leaves dallevex unchanged, and the function then returns False.
                    If ShowMessage(using1S(LG(9), txt), vbQuestion + vbYesNo, "") = vbYes Then
                        dallevex.DeviceType.Value = lvItem.SubItems(1).Text
                        dallevex.SerienNr.Value = lvItem.SubItems(2).Text
                        dallevex.Version.Value = lvItem.SubItems(3).Text
                        dallevex.LabelNr = lvItem.SubItems(4).Text
                        dallevex.IP_AddrNM = lvItem.SubItems(5).Text
                        SelectDallevexDevice = True
                    End If
            End Select

            ' The dialog is unloaded on every path, whatever the answer.
            .Unload()
        End With


    End Function '//SelectDallevexDevice


    '------------------------------------------------------------
    Private Function BuildDallevexCmd(ByVal para As String) As String

        ' Builds one broadcast frame: STX, a length byte, one or two encrypted 16-byte blocks, the
        ' CRC low and high byte, and ETX. The payload is the command letter in hex followed by
        ' para, cut into 15-byte pieces that each get a header byte. Every header but the last is
        ' 15, and the last is 16 plus the count of bytes it carries; wsock_DataArrival1 checks
        ' replies by the same rule.
        Dim data(15) As Byte
        Dim str As String
        Dim CMD As String
        Dim loginf As String
        Dim cks As Int16
        Dim u As Long
        Dim datalen As Integer
        Dim cmdlen As Integer
        Dim bytecnt As Integer
        Dim idx As Integer
        Dim cmdcnt As Integer
        Dim s As Integer

        ' Example: ActionCmd "V" and an empty para give "56", a payload of one byte.
        CMD = HexToPaddedString(Asc(ActionCmd), 2) & para

        ' datalen counts payload bytes before padding, at two hex digits each; the "00" padding
        ' then fills CMD to a multiple of 30 digits, that is, whole 15-byte pieces. For "V", "56"
        ' becomes 30 digits, with datalen 1 and cmdlen 1.
        datalen = Len(CMD) \ 2
        Do While (Len(CMD) Mod 30 <> 0)
            CMD = CMD & "00"
        Loop

        ' AES.Key(False) is the same key wsock_DataArrival1 uses to decrypt replies; cmdOk_Click
        ' hands AES.Key(True) to domcom for the serial and TCP commands instead.
        str = AES.Key(False)
        loginf = ""
        cmdlen = Len(CMD) \ 30

        bytecnt = 0
        cmdcnt = 0
        cks = 0

        ' For each piece: the header byte and 15 payload bytes go into data, AES.Encrypt4 runs on
        ' the 16-byte array, and the resulting bytes are appended and fed into the CRC. With an
        ' 18-byte payload the first header is 15 (datalen drops to 3) and the last is 16 + 3 = 19.
        For s = 1 To cmdlen

            bytecnt = bytecnt + 1
            If (bytecnt = cmdlen) Then
                u = 16 + datalen
            Else
                u = 15
                datalen = datalen - 15
            End If

            data(0) = u

            For idx = 1 To 15
                ' cmdcnt walks CMD two digits at a time and is not reset between pieces, so the
                ' second piece continues where the first stopped.
                data(idx) = valHexStrB(Mid$(CMD, cmdcnt + 1, 2))
                cmdcnt = cmdcnt + 2
            Next idx

            AES.Encrypt4(data, str, 10)

            For idx = 0 To 15
                loginf = loginf & Chr(data(idx))
                cks = M16C_crc16(data(idx), cks)
            Next

        Next s

        ' The 16-bit CRC is split into its high byte (u) and low byte (cks) through its four-digit
        ' hex form.
        CMD = HexToPaddedString(cks, 4)
        u = valHexStrB(Mid$(CMD, 1, 2))
        cks = valHexStrB(Mid$(CMD, 3, 2))

        '-- add: STX, LEN, .., <LB>, <HB>, ETX
        CMD = Chr(STX) & Chr(cmdlen * 16 + &H2)
        ' The low CRC byte goes first; the receiver runs the CRC over the data and then both bytes
        ' in this order, and expects 0.
        CMD = CMD & loginf & Chr(cks) & Chr(u) & Chr(ETX)
        BuildDallevexCmd = CMD

    End Function

    ''' <summary>
    ''' Runs the LAN discovery and address step. It broadcasts a "V" frame and waits 4 seconds while
    ''' wsock_DataArrival1 counts and lists the replies, then lets the user pick a module. Unless
    ''' that module already answers from the wanted address, it broadcasts a "P" frame with type,
    ''' serial number, address, mask and gateway and waits for a confirming reply. Returns True when
    ''' the module already had the address or confirmed the new one.
    ''' </summary>
    Private Function SetDallevex_IPAddrByBroadcast() As Boolean

        Dim txt As String
        Dim lclIPHost As String
        Dim msg As String

        ' lstFound must be empty before the "V" broadcast, since every reply adds to it and
        ' SelectDallevexDevice lists all of it.
        lstFound.Items.Clear()    '//lstFound.Clear
        On Error GoTo ErrHandler
        With wsock
            .Protocol = Net.Sockets.ProtocolType.Udp
            .RemoteHost = GetSetting("SolnoRio-IPConfig", "Settings", "BroadcastIP", BROADCAST_IP)
            .RemotePort = UDP_BroadcastPort
            ' cbLocalIP_SelectedIndexChanged sets LocalHostIP2 only when several local addresses
            ' exist; the socket then binds to that address so the broadcast leaves through the
            ' chosen card.
            lclIPHost = xSock1.LocalHostIP2
            If lclIPHost = "" Then
                .Bind(.LocalPort, "")   '//here: Network without any IPv4 network card 
            Else
                .Bind(.LocalPort, lclIPHost)
            End If
            ' DeviceFoundCnt and ActionCmd must be set before SendData, because the reply handler
            ' reads both as soon as an answer arrives.
            DeviceFoundCnt = 0
            ActionCmd = "V"
            txt = BuildDallevexCmd("")
            ' The timer starts just before sending so the full 4 s covers the replies; the loop
            ' pumps DoEvents until WaitTimer reports the time is up.
            WaitTimer(4000, 1)
            .SendData(txt)
            AddList(.LocalIP & " -> 255.255.255.255:" & .RemotePort & " - (Broadcast: Virgin ?)")
            While Not WaitTimer(0, 2)
                DoEvents(True)
            End While
            .xClose()
        End With

        ' -1 means the reply handler has already logged a faulty or error reply, so nothing more
        ' is added and the function returns False.
        If DeviceFoundCnt = -1 Then         '//Error occured

        ElseIf DeviceFoundCnt = 0 Then
            msg = LG(10)
            msg = RenameIfRFNetManager(dallevex.DeviceType.Value, msg)
            AddList(msg)
            AddList(StringS("-", 150))
        Else    '//DeviceFoundCnt = 1
            ' More than one module can answer; the selection dialog decides which one is used, and
            ' declining it ends the step with False.
            If SelectDallevexDevice() = False Then GoTo ExitPoint

            DeviceFoundCnt = 1  '// predefinition
            ' IP_AddrNM is the address the chosen module answered from; if it already equals the
            ' wanted address, no "P" frame is sent.
            If dallevex.IP_AddrNM = dallevex.IP_Addr Then       '//target reached
                txt = dallevex.IP_Addr
                msg = dallevex.DeviceType.Value & "." & dallevex.SerienNr.Value
                msg = using2S(LG(11), txt, msg)
                msg = RenameIfRFNetManager(dallevex.DeviceType.Value, msg)
                AddList(msg)
                AddList(StringS("-", 150))
                SetDallevex_IPAddrByBroadcast = True
                GoTo ExitPoint
            End If

            ActionCmd = "P"
            ' Payload after the command byte: 2 hex digits of type, 8 of serial number, then
            ' address, mask and gateway in hex. The reply handler checks these same fields, in
            ' this order, in the module's answer.
            txt = dallevex.DeviceType.Value & dallevex.SerienNr.Value
            txt = txt & IPF.IpToString4Hex(dallevex.IP_Addr)
            txt = txt & IPF.IpToString4Hex(dallevex.IP_Mask)
            txt = txt & IPF.IpToString4Hex(dallevex.IP_Gate)
            txt = BuildDallevexCmd(txt)
            WaitTimer(4000, 1)
            ' RemoteHost and RemotePort are set again from the same setting and port as for the
            ' "V" step.
            wsock.RemoteHost = GetSetting("SolnoRio-IPConfig", "Settings", "BroadcastIP", BROADCAST_IP)
            wsock.RemotePort = UDP_BroadcastPort
            wsock.SendData(txt)
            msg = "(Broadcast: Set NetManager IP data)"
            AddList(wsock.LocalIP & " -> 255.255.255.255:" & wsock.RemotePort & " - " & msg)
            While Not WaitTimer(0, 2)
                DoEvents(True)
            End While
            wsock.xClose()
            If DeviceFoundCnt = -1 Then GoTo ExitPoint

            ' A count still at 1 means no confirming reply came within the 4 s; 2 means the "P"
            ' case confirmed the type, the serial number and all three addresses.
            If DeviceFoundCnt = 1 Then        '//get new IP-Config targeted without success
                txt = dallevex.DeviceType.Value & "." & dallevex.SerienNr.Value
                msg = using1S(LG(12), txt)
                msg = RenameIfRFNetManager(dallevex.DeviceType.Value, msg)
                AddList(msg)
                AddList(StringS("-", 150))
            Else
                SetDallevex_IPAddrByBroadcast = True
            End If
        End If

ExitPoint:
        ' ActionCmd is cleared on every exit, so late replies no longer match a command and are
        ' logged as command errors.
        ActionCmd = ""
        Exit Function

ErrHandler:
        ' Any runtime error in the socket steps is shown through Display_ErrMsg and ends the
        ' function with False.
        Display_ErrMsg(Err, Me.Name, "SetDallevex_IPAddrByBroadcast", "", False)
        Resume ExitPoint
        Resume Next

    End Function '//SetDallevex_IPAddrByBroadcast

    ''' <summary>
    ''' Serial-port counterpart of the broadcast search: sends "V_" to serial number "FFFFFFFF" with
    ''' ID "C1" or "C0" for the selected model, and fills the type, serial number, version and label
    ''' of dallevex from the 36-character answer.
    ''' </summary>
    Private Function GetDallevex_TypSNrVersionByRS232() As Boolean

        Dim txt As String
        Dim msg As String
        Dim DallevexCmd As String
        Dim retinfo As String = ""
        Dim SolnoRio_ID As String
        Dim Version As String

        On Error GoTo ErrHandler
        msg = LG(13) & xComm1.commport & " - "  '//(COM3)
        msg = msg & "(Virgin ?)"
        AddList(msg)
        DallevexCmd = "V_"
        If Me.RFNetManager Then
            SolnoRio_ID = "C1"
        Else
            SolnoRio_ID = "C0"
        End If
        ' Send_DomCom returns the module's answer or an error text in retinfo; when it fails with
        ' an empty retinfo, a generic message is logged with a beep.
        If Not Send_DomCom("", "", SolnoRio_ID, "FFFFFFFF", dallevex.Description, DallevexCmd, retinfo) Then
            If retinfo <> "" Then
                AddList(retinfo, True)
                AddList(StringS("-", 150))
            Else
                txt = LG(14)
                txt = RenameIfRFNetManager(dallevex.DeviceType.Value, txt)
                AddList(txt, True)
                AddList(StringS("-", 150))
                BeepZ()
            End If
            Exit Function
        End If

        ' Layout of the 36 characters: type 2, serial number 8, version 4, label 22 hex digits.
        If Len(retinfo) <> 36 Then
            AddList(Format2(LG(15), retinfo), True)
            AddList(StringS("-", 150))
            BeepZ()
            Exit Function
        End If
        dallevex.DeviceType.Value = Mid$(retinfo, 1, 2)
        dallevex.SerienNr.Value = Mid$(retinfo, 3, 8)
        dallevex.Version.Value = Mid$(retinfo, 11, 4)
        dallevex.LabelNr = Hex2StringToString(Mid$(retinfo, 15))
        txt = using2S(LG(16), dallevex.DeviceType.Value, dallevex.SerienNr.Value)   '//TYP-SNR
        txt = RenameIfRFNetManager(dallevex.DeviceType.Value, txt)
        ' The version is shown as V, the first digit pair, a dot and the second pair, each pair
        ' read through valHexStrB.
        Version = "V" & valHexStrB(Mid$(dallevex.Version.Value, 1, 2)) & "." & valHexStrB(Mid$(dallevex.Version.Value, 3, 2))
        txt = txt & " - " & Version
        txt = txt & " - " & LG(3) & ": " & dallevex.LabelNr
        AddList(txt)
        AddList(StringS("-", 150))
        ' When the module's type differs from the model in cbSolnoRio, the combo is switched; its
        ' SelectedIndexChanged handler updates RFNetManager, which cmdOk_Click reads afterwards to
        ' pick the device-data command.
        Select Case dallevex.DeviceType.Value
            Case "C0"    '//RS232 only
                If Me.RFNetManager Then
                    Me.cbSolnoRio.SelectedIndex = 0
                    DoEvents(False)
                End If
            Case "C1"  '//RF Version
                If Not Me.RFNetManager Then
                    Me.cbSolnoRio.SelectedIndex = 1
                    DoEvents(False)
                End If
        End Select

        GetDallevex_TypSNrVersionByRS232 = True
ExitPoint:
        Exit Function

ErrHandler:
        Display_ErrMsg(Err, "DOMCOM1", "GetDallevex_TypSNrVersionByRS232", "", False)
        Resume ExitPoint

    End Function '//GetDallevex_TypSNrVersionByRS232

    ''' <summary>
    ''' Recognises the busy answer only by its exact text, counts it in the caller's BusyCnt and
    ''' returns True for every busy answer; from the fourth one on, it also shows a message.
    ''' </summary>
    Private Function CheckDallevexBusy(ByVal DallevexTyp As String, ByVal retinfo As String, ByRef BusyCnt As Integer) As Boolean

        Dim msg As String

        If retinfo = "Error message: <BSY> received.!" Then
            BusyCnt = BusyCnt + 1
            If BusyCnt > 3 Then
                msg = RenameIfRFNetManager(DallevexTyp, LG(17)) & vbCrLf
                msg = msg & LG(18) & vbCrLf & vbCrLf
                msg = msg & LG(19)
                ShowMessage(msg, vbInformation, "")
            End If
            CheckDallevexBusy = True
        End If

    End Function

    ''' <summary>
    ''' Sends the login "I_" over serial or TCP to TH_CONFIG_PORT. A busy answer is retried after 1
    ''' s: with CheckDallevexBusy counting, busy answers 1 to 3 lead to a retry and the fourth ends
    ''' the function, so at most four logins are sent. Success needs the answer to equal type plus
    ''' serial number.
    ''' </summary>
    Private Function SendDallevex_LoginCmd() As Boolean

        Dim savetyp As String
        Dim msg As String
        Dim ipaddr As String
        Dim port As String
        Dim DallevexCmd As String
        Dim retinfo As String = ""
        Dim BusyCnt As Integer

        While True
            ' In serial mode the address and port are passed empty; in LAN mode the target is the
            ' wanted address, so the module must already answer there.
            If IsRS232IPConfig Then
                msg = LG(13) & xComm1.commport & " - "  '//(COM3)
                msg = msg & "(Login)"
                ipaddr = ""
                port = ""
            Else
                msg = LocalHostIP & " -> " & Me.dallevex.IP_Addr & ":" & TH_CONFIG_PORT & " - "
                msg = msg & "(TCP: Login)"
                ipaddr = Me.dallevex.IP_Addr
                port = CStr(TH_CONFIG_PORT)
            End If
            AddList(msg)
            DallevexCmd = "I_"
            If Send_DomCom(ipaddr, port, Me.dallevex.DeviceType.Value, Me.dallevex.SerienNr.Value, Me.dallevex.Description, _
                                  DallevexCmd, retinfo) Then

                Exit While

            ElseIf retinfo <> "" Then
                AddList(retinfo)
                AddList(StringS("-", 150))
                If CheckDallevexBusy(dallevex.DeviceType.Value, retinfo, BusyCnt) AndAlso BusyCnt <= 3 Then
                    Pause(1000)
                Else
                    Exit Function
                End If
            Else
                Exit Function
            End If
        End While

        ' The module echoes its type and serial number; any other answer means a different device
        ' or a faulty reply.
        savetyp = dallevex.DeviceType.Value & dallevex.SerienNr.Value
        If retinfo <> savetyp Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            msg = "(" & LG(21) & " = " & savetyp & ")"
            AddList(msg)
            Exit Function
        End If

        AddList(LG(22) & " -> " & LG(21))
        AddList(StringS("-", 150))

        SendDallevex_LoginCmd = True

    End Function '//SendDallevex_LoginCmd

    ''' <summary>
    ''' Sends the logout "O_" with one parameter byte: -SaveConfig turns True into 1 and False into
    ''' 0, sent as "01" or "00". cmdOk_Click passes NewDataRequired, so the byte is 1 only after new
    ''' IP data were written. The answer must echo type, serial number and that byte.
    ''' </summary>
    Private Function SendDallevex_LogoutCmd(ByVal SaveConfig As Boolean) As Boolean

        Dim savetyp As String
        Dim msg As String
        Dim Sparam As String
        Dim ipaddr As String
        Dim port As String
        Dim DallevexCmd As String
        Dim retinfo As String = ""

        If IsRS232IPConfig Then
            msg = LG(13) & xComm1.commport & " - "  '//(COM3)
            msg = msg & using1I("(Logout(#))", -SaveConfig)
            ipaddr = ""
            port = ""
        Else
            msg = LocalHostIP & " -> " & Me.dallevex.IP_Addr & ":" & TH_CONFIG_PORT & " - "
            msg = msg & using1I("(TCP: Logout(#))", -SaveConfig)
            ipaddr = Me.dallevex.IP_Addr
            port = CStr(TH_CONFIG_PORT)
        End If
        AddList(msg)
        Sparam = HexToPaddedString(-SaveConfig, 2)
        ' The one-byte parameter is handed to domcom before the command is sent.
        domcom.Set_EpromAddr(1, -1)
        domcom.Set_EpromHexBuf(Sparam)
        DallevexCmd = "O_"
        If Not Send_DomCom(ipaddr, port, Me.dallevex.DeviceType.Value, Me.dallevex.SerienNr.Value, Me.dallevex.Description, _
                                  DallevexCmd, retinfo) Then
            If retinfo <> "" Then
                AddList(retinfo, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If

        savetyp = dallevex.DeviceType.Value & dallevex.SerienNr.Value & Sparam
        If retinfo <> savetyp Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            msg = "(" & LG(21) & " = " & savetyp & ")"
            AddList(msg)
            Exit Function
        End If

        savetyp = "Logout"
        AddList(savetyp & " -> " & LG(21))
        AddList(StringS("-", 150))

        SendDallevex_LogoutCmd = True

    End Function '//SendDallevex_LogoutCmd

    ''' <summary>
    ''' Sends "H_" and reads the module's current address, mask and gateway; NewDataRequired reports
    ''' whether any of them differs from dallevex. With CheckEqual True a difference is an error and
    ''' returns False. cmdOk_Click passes False, so there a difference only calls for
    ''' SendDallevex_SetIPParaCmd.
    ''' </summary>
    Private Function SendDallevex_GetIPParaCmd(ByVal CheckEqual As Boolean, ByRef NewDataRequired As Boolean) As Boolean

        Dim savetyp As String
        Dim msg As String
        Dim ipaddr As String
        Dim port As String
        Dim DallevexCmd As String
        Dim retinfo As String = ""
        Dim newip As String
        Dim newipmask As String
        Dim newipgate As String
        Dim longIP As Integer

        NewDataRequired = False
        If IsRS232IPConfig Then
            msg = LG(13) & xComm1.commport & " - "  '//(COM3)
            msg = msg & "(Get NetManager IP data)"
            ipaddr = ""
            port = ""
        Else
            msg = LocalHostIP & " -> " & Me.dallevex.IP_Addr & ":" & TH_CONFIG_PORT & " - "
            msg = msg & "(TCP: Get NetManager IP data)"
            ipaddr = Me.dallevex.IP_Addr
            port = CStr(TH_CONFIG_PORT)
        End If
        AddList(msg)
        DallevexCmd = "H_"
        If Not Send_DomCom(ipaddr, port, Me.dallevex.DeviceType.Value, Me.dallevex.SerienNr.Value, Me.dallevex.Description, _
                                  DallevexCmd, retinfo) Then
            If retinfo <> "" Then
                AddList(retinfo, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If

        ' The 34 characters are type and serial number (10), then address, mask and gateway as 8
        ' hex digits each, starting at 11, 19 and 27.
        If retinfo.Length <> 34 Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            Exit Function
        End If

        savetyp = dallevex.DeviceType.Value & dallevex.SerienNr.Value
        If Mid$(retinfo, 1, 10) <> savetyp Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            msg = "(" & LG(21) & " = " & savetyp & "..........)"
            AddList(msg)
            Exit Function
        End If

        Dim IPF As New IP_FCT
        newip = Mid$(retinfo, 11, 8)
        ' Each 8-digit field is parsed by valHexStrI and turned into dotted text by LongToIP, so
        ' the comparison below is made against the normalised text held in dallevex.
        longIP = valHexStrI(newip)
        newip = IPF.LongToIP(longIP)
        newipmask = Mid$(retinfo, 19, 8)
        longIP = valHexStrI(newipmask)
        newipmask = IPF.LongToIP(longIP)
        newipgate = Mid$(retinfo, 27, 8)
        longIP = valHexStrI(newipgate)
        newipgate = IPF.LongToIP(longIP)

        If newip <> dallevex.IP_Addr OrElse newipmask <> dallevex.IP_Mask OrElse newipgate <> dallevex.IP_Gate Then
            NewDataRequired = True
            If CheckEqual Then '//if unequal IP data required than check
                savetyp = newip & ", " & newipmask & ", " & newipgate
                msg = Format2(LG(15), savetyp)
                AddList(msg, True)
                savetyp = dallevex.IP_Addr & ", " & dallevex.IP_Mask & ", " & dallevex.IP_Gate
                msg = "(" & LG(21) & " = " & savetyp & ")"
                AddList(msg, True)
                Exit Function
            End If
        End If

        msg = ">>>>: " & newip & ", " & newipmask & ", " & newipgate
        AddList(msg)
        ' The confirmation line is added when the data matched or CheckEqual was set; when new
        ' data are needed and unchecked, only the read values are shown.
        If CheckEqual OrElse Not NewDataRequired Then
            msg = LG(8) & ", " & LG(23) & ", " & LG(24) & " -> " & LG(21)
            AddList(msg)
        End If

        msg = StringS("-", 150)
        AddList(msg)

        SendDallevex_GetIPParaCmd = True

    End Function '//SendDallevex_GetIPParaCmd

    ''' <summary>
    ''' Writes the address, mask and gateway with "T_". The parameter is the three values in hex,
    ''' and its byte count (hex length / 2) goes to Set_EpromAddr. The module must echo type, serial
    ''' number and the same hex string; otherwise both strings are logged, a beep sounds and the
    ''' function returns False.
    ''' </summary>
    Private Function SendDallevex_SetIPParaCmd() As Boolean

        Dim savetyp As String
        Dim msg As String
        Dim Sparam As String
        Dim ipaddr As String
        Dim port As String
        Dim DallevexCmd As String
        Dim retinfo As String = ""
        Dim IP_AddrS As String
        Dim IP_MaskS As String
        Dim IP_GateS As String

        If IsRS232IPConfig Then
            msg = LG(13) & xComm1.commport & " - "  '//(COM3)
            msg = msg & "(Set NetManager IP data)"
            ipaddr = ""
            port = ""
        Else
            msg = LocalHostIP & " -> " & Me.dallevex.IP_Addr & ":" & TH_CONFIG_PORT & " - "
            msg = msg & "(TCP: Set NetManager IP data)"
            ipaddr = Me.dallevex.IP_Addr
            port = CStr(TH_CONFIG_PORT)
        End If
        AddList(msg)
        Sparam = IPF.IpToString4Hex(dallevex.IP_Addr) & _
                 IPF.IpToString4Hex(dallevex.IP_Mask) & _
                 IPF.IpToString4Hex(dallevex.IP_Gate)
        domcom.Set_EpromAddr(Len(Sparam) \ 2, -1)
        domcom.Set_EpromHexBuf(Sparam)
        DallevexCmd = "T_"
        If Not Send_DomCom(ipaddr, port, Me.dallevex.DeviceType.Value, Me.dallevex.SerienNr.Value, Me.dallevex.Description, _
                                  DallevexCmd, retinfo) Then
            If retinfo <> "" Then
                AddList(retinfo, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If

        savetyp = dallevex.DeviceType.Value & dallevex.SerienNr.Value & Sparam
        If retinfo <> savetyp Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            msg = "(" & LG(21) & " = " & savetyp & ")"
            AddList(msg)
            AddList(StringS("-", 150))
            BeepZ()
        Else
            IP_AddrS = using1S(LG(25), dallevex.IP_Addr)
            IP_MaskS = LG(23) & "=" & dallevex.IP_Mask
            IP_GateS = LG(24) & "=" & dallevex.IP_Gate
            retinfo = IP_AddrS & " / " & IP_MaskS & " / " & IP_GateS & " -> " & LG(21)
            AddList(retinfo)
            AddList(StringS("-", 150))
            SendDallevex_SetIPParaCmd = True
        End If

    End Function

    ''' <summary>
    ''' Reads "R_". After type and serial number come 4 hex digits of port at 11 and 8 of address at
    ''' 15, shown as address:port. Only a minimum length of 22 is checked, so longer answers pass.
    ''' </summary>
    Private Function SendDallevex_GetPSrvIPParaCmd() As Boolean

        Dim savetyp As String
        Dim msg As String
        Dim ipaddr As String
        Dim port As String
        Dim DallevexCmd As String
        Dim retinfo As String = ""
        Dim newipport As String
        Dim newip As String
        Dim longIP As Integer
        Dim longPort As Integer

        If IsRS232IPConfig Then
            msg = LG(13) & xComm1.commport & " - "  '//(COM3)
            msg = msg & "(Get <ELS4 PSRV> IP data)"
            ipaddr = ""
            port = ""
        Else
            msg = LocalHostIP & " -> " & Me.dallevex.IP_Addr & ":" & TH_CONFIG_PORT & " - "
            msg = msg & "(TCP: Get <ELS4 PSRV> IP data)"
            ipaddr = Me.dallevex.IP_Addr
            port = CStr(TH_CONFIG_PORT)
        End If
        AddList(msg)
        DallevexCmd = "R_"
        If Not Send_DomCom(ipaddr, port, Me.dallevex.DeviceType.Value, Me.dallevex.SerienNr.Value, Me.dallevex.Description, _
                                  DallevexCmd, retinfo) Then
            If retinfo <> "" Then
                AddList(retinfo, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If

        If retinfo.Length < 22 Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            Exit Function
        End If

        savetyp = dallevex.DeviceType.Value & dallevex.SerienNr.Value
        If Mid$(retinfo, 1, 10) <> savetyp Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            msg = "(" & LG(21) & " = " & savetyp & "..........)"
            AddList(msg)
            Exit Function
        End If

        savetyp = Mid$(retinfo, 11, 4)
        longPort = valHexStrI(savetyp)
        savetyp = Mid$(retinfo, 15, 8)
        longIP = valHexStrI(savetyp)
        newip = IPF.LongToIP(longIP)
        newipport = ">>>>: " & newip & ":" & longPort

        AddList(newipport)
        msg = StringS("-", 150)
        AddList(msg)

        SendDallevex_GetPSrvIPParaCmd = True

    End Function '//SendDallevex_GetPSrvIPParaCmd

    ''' <summary>
    ''' Used for the RF model. The answer must be exactly 22 characters; after the 10-character
    ''' prefix, characters 11-12 are not shown, and 13-14 and 15-22 are shown joined by a dot.
    ''' </summary>
    Private Function SendDallevex_GetProDeviceCmd() As Boolean

        Dim savetyp As String
        Dim msg As String
        Dim ipaddr As String
        Dim port As String
        Dim DallevexCmd As String
        Dim retinfo As String = ""
        Dim newprodev As String
        Dim newprodevNM As String
        Dim sparam As String

        If IsRS232IPConfig Then
            msg = LG(13) & xComm1.commport & " - "  '//(COM3)
            msg = msg & "(Get device data)"
            ipaddr = ""
            port = ""
        Else
            msg = LocalHostIP & " -> " & Me.dallevex.IP_Addr & ":" & TH_CONFIG_PORT & " - "
            msg = msg & "(TCP: Get device data)"
            ipaddr = Me.dallevex.IP_Addr
            port = CStr(TH_CONFIG_PORT)
        End If
        AddList(msg)
        ' One parameter byte with value 1 is sent with "G_" here. SendDallevex_GetDeviceCmd sends
        ' "G_" with none.
        sparam = HexToPaddedString(1, 2)
        domcom.Set_EpromAddr(1, -1)
        domcom.Set_EpromHexBuf(sparam)
        DallevexCmd = "G_"
        If Not Send_DomCom(ipaddr, port, Me.dallevex.DeviceType.Value, Me.dallevex.SerienNr.Value, Me.dallevex.Description, _
                                  DallevexCmd, retinfo) Then
            If retinfo <> "" Then
                AddList(retinfo, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If

        If retinfo.Length <> 22 Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            Exit Function
        End If

        savetyp = dallevex.DeviceType.Value & dallevex.SerienNr.Value
        If Mid$(retinfo, 1, 10) <> savetyp Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            msg = "(" & LG(21) & " = " & savetyp & "..........)"
            AddList(msg)
            Exit Function
        End If

        newprodev = Mid$(retinfo, 13, 2)
        newprodevNM = Mid$(retinfo, 15, 8)
        msg = ">>>>: " & newprodev & "." & newprodevNM
        AddList(msg)
        msg = StringS("-", 150)
        AddList(msg)

        SendDallevex_GetProDeviceCmd = True

    End Function '//SendDallevex_GetProDeviceCmd

    ''' <summary>
    ''' Used for the other model: "G_" goes out with no parameter bytes, and the 24-character answer
    ''' holds 2, 8, 2 and 2 characters at 11, 13, 21 and 23 after the prefix, shown as a.b (cd).
    ''' </summary>
    Private Function SendDallevex_GetDeviceCmd() As Boolean

        Dim savetyp As String
        Dim msg As String
        Dim ipaddr As String
        Dim port As String
        Dim DallevexCmd As String
        Dim retinfo As String = ""
        Dim newdevice As String
        Dim newdeviceNM As String
        Dim newversion As String
        Dim newversionNM As String

        If IsRS232IPConfig Then
            msg = LG(13) & xComm1.commport & " - "  '//(COM3)
            msg = msg & "(Get device data)"
            ipaddr = ""
            port = ""
        Else
            msg = LocalHostIP & " -> " & Me.dallevex.IP_Addr & ":" & TH_CONFIG_PORT & " - "
            msg = msg & "(TCP: Get device data)"
            ipaddr = Me.dallevex.IP_Addr
            port = CStr(TH_CONFIG_PORT)
        End If
        AddList(msg)
        domcom.Set_EpromAddr(0, -1)
        DallevexCmd = "G_"
        If Not Send_DomCom(ipaddr, port, Me.dallevex.DeviceType.Value, Me.dallevex.SerienNr.Value, Me.dallevex.Description, _
                                  DallevexCmd, retinfo) Then
            If retinfo <> "" Then
                AddList(retinfo, True)
                AddList(StringS("-", 150))
            End If
            Exit Function
        End If

        If retinfo.Length <> 24 Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            Exit Function
        End If

        savetyp = dallevex.DeviceType.Value & dallevex.SerienNr.Value
        If Mid$(retinfo, 1, 10) <> savetyp Then
            msg = Format2(LG(15), retinfo)
            AddList(msg, True)
            msg = "(" & LG(21) & " = " & savetyp & "..........)"
            AddList(msg)
            Exit Function
        End If

        newdevice = Mid$(retinfo, 11, 2)
        newdeviceNM = Mid$(retinfo, 13, 8)
        newversion = Mid$(retinfo, 21, 2)
        newversionNM = Mid$(retinfo, 23, 2)
        msg = ">>>>: " & newdevice & "." & newdeviceNM & " (" & newversion & newversionNM & ")"
        AddList(msg)
        msg = StringS("-", 150)
        AddList(msg)

        SendDallevex_GetDeviceCmd = True

    End Function '//SendDallevex_GetDeviceCmd

    ''' <summary>
    ''' Runs one full configuration. The busy check, the hourglass and the disabled frmX keep a
    ''' second run from starting until ExitPoint restores them. Each of the three address fields
    ''' must be non-empty and pass IsIpAddr; the first one that fails gets the focus and a beep, and
    ''' the run stops.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        Dim txt As String

        If MousePointer <> 0 Then Exit Sub
        Me.frmX.Enabled = False
        Me.MousePointer = 11 '//Sanduhr
        ClearDallevexText()
        Me.lstInfo.Items.Clear()  '.Clear
        Pause(200)

        txt = Me.txtIPAddr.Text
        If txt = "" Then
            xSetFocus(Me.txtIPAddr, False)
            BeepZ()
            GoTo ExitPoint
        End If
        If Not IPF.IsIpAddr(txt) Then
            xSetFocus(Me.txtIPAddr, False)
            BeepZ()
            GoTo ExitPoint
        End If
        ' Round-tripping through IpToLong and LongToIP rewrites the entry as normalised dotted
        ' text, which later checks compare against as strings.
        txt = IPF.LongToIP(IPF.IpToLong(txt))
        Me.txtIPAddr.Text = txt

        txt = Me.txtIPMask.Text
        If txt = "" Then
            xSetFocus(Me.txtIPMask, False)
            BeepZ()
            GoTo ExitPoint
        End If
        If Not IPF.IsIpAddr(txt) Then
            xSetFocus(Me.txtIPMask, False)
            BeepZ()
            GoTo ExitPoint
        End If
        txt = IPF.LongToIP(IPF.IpToLong(txt))
        Me.txtIPMask.Text = txt

        txt = Me.txtGateway.Text
        If txt = "" Then
            xSetFocus(Me.txtGateway, False)
            BeepZ()
            GoTo ExitPoint
        End If
        If Not IPF.IsIpAddr(txt) Then
            xSetFocus(Me.txtGateway, False)
            BeepZ()
            GoTo ExitPoint
        End If
        txt = IPF.LongToIP(IPF.IpToLong(txt))
        Me.txtGateway.Text = txt

        ' The key from AES.Key(True) is given to domcom, with THK_AESCount reset to 0, before any
        ' command goes out; the broadcast frames use AES.Key(False) instead.
        Dim AesKey As String = Me.AES.Key(True)
        domcom.THK_AESCount = 0
        domcom.THK_SetAESKeyBuf32(AesKey, False)

        '//Go on initializing communication object
        dallevex.Initialize()
        dallevex.IP_Addr = Me.txtIPAddr.Text
        dallevex.IP_Mask = Me.txtIPMask.Text
        dallevex.IP_Gate = Me.txtGateway.Text
        dallevex.Description = "ELS NetManager"

        ' Serial mode reads the module's identity over the port. LAN mode sets the model's type
        ' and broadcast port first, since the search, the renaming and the "P" reply check use
        ' them.
        If IsRS232IPConfig Then
            If Not GetDallevex_TypSNrVersionByRS232() Then GoTo ExitPoint
        Else
            If Me.RFNetManager Then
                Me.UDP_BroadcastPort = 19011
                dallevex.DeviceType.Value = "C1"    '//RF Version
            Else
                Me.UDP_BroadcastPort = 19001
                dallevex.DeviceType.Value = "C0"
            End If
            If Not SetDallevex_IPAddrByBroadcast() Then GoTo ExitPoint
            ' When the module was just moved to a new address, the run pauses, 3 s for the RF
            ' model and 2 s otherwise, before the TCP login to that address.
            If dallevex.IP_AddrNM <> dallevex.IP_Addr Then      '//alternative
                If Me.RFNetManager Then
                    Pause(3000)
                Else
                    Pause(2000)
                End If
            End If

        End If

        ' Command chain: each step runs only if the one before it succeeded, and any failure ends
        ' at ExitPoint with the result fields left empty.
        If SendDallevex_LoginCmd() Then
            Dim NewDataRequired As Boolean = False
            If SendDallevex_GetIPParaCmd(False, NewDataRequired) Then
                If NewDataRequired Then
                    If Not SendDallevex_SetIPParaCmd() Then GoTo ExitPoint
                    ' Short pause after writing new data, before the next command goes out.
                    Pause(600)
                End If
                If SendDallevex_GetPSrvIPParaCmd() Then
                    If Me.RFNetManager Then
                        If Not SendDallevex_GetProDeviceCmd() Then GoTo ExitPoint
                    Else
                        If Not SendDallevex_GetDeviceCmd() Then GoTo ExitPoint
                    End If

                    ' The logout saves the configuration only when new IP data were written. The
                    ' result fields, the OK picture and the log entry follow only a successful
                    ' logout.
                    If SendDallevex_LogoutCmd(NewDataRequired) Then
                        Pause(200)
                        txtDallevexTyp.Text = dallevex.DeviceType.Value
                        txtDallevexSNr.Text = dallevex.SerienNr.Value
                        txtDallevexVxx.Text = dallevex.Version.Value
                        txtDallevexLNo.Text = dallevex.LabelNr
                        Me.pbOk.Visible = True
                        WriteLogFile()
                    End If
                End If
            End If
        End If


ExitPoint:
        ' The TCP socket is closed only in LAN mode; the serial port is not touched here.
        If Not IsRS232IPConfig Then
            CloseSock(xSock1, True)
        End If
        SearchListErrItem()
        Me.frmX.Enabled = True
        Me.MousePointer = 0

    End Sub

    Private Sub cmdOpenLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenLogFile.Click

        If MousePointer <> 0 Then Exit Sub
        OpenLogFile()

    End Sub

    ''' <summary>
    ''' Shows the language dialog. On OK it reloads the language stored in the settings (default
    ''' "GR"), relabels the form and swaps the button image keyed by the same code.
    ''' </summary>
    Private Sub cmdLanguage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLanguage.Click

        Dim LG_Que As String
        Dim X As languageF
        Dim anew As DialogResult

        If MousePointer <> 0 Then Exit Sub
        X = New languageF
        anew = X.ShowDialog()
        Pause(100)
        X.Close()

        If anew = Windows.Forms.DialogResult.OK Then
            LG_Que = GetSetting("SolnoRio-IPConfig", "Settings", "Language", "GR")
            If LoadLanguage(LG_Que) Then
                LoadFormText()
                cmdLanguage.Image = img16.Images(LG_Que)
            End If

        End If

    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click

        If MousePointer <> 0 Then Exit Sub
        Me.Close()

    End Sub

    ''' <summary>
    ''' Lists the serial ports sorted by number and reselects the saved one. With no port at all,
    ''' the IP and module frames and the OK button are disabled; chkLAN_CheckedChanged enables them
    ''' again.
    ''' </summary>
    Private Sub Fill_cbCOM()

        Dim portNames() As String
        Dim portVals() As Integer
        Dim idx As Integer
        Dim s As String
        Dim PortNr As Integer

        Me.cbCOM.Clear()

        portNames = System.IO.Ports.SerialPort.GetPortNames
        If portNames.Length = 0 Then
            Me.frmIP.Enabled = False
            Me.frmDallevex.Enabled = False
            Me.cmdOk.Enabled = False
            Exit Sub
        End If

        '//Get the available com ports on the system
        ReDim portVals(0 To portNames.Length - 1)
        For idx = 0 To portNames.Length - 1
            ' Mid$(name, 4) drops the three-letter prefix: "COM12" gives 12.
            portVals(idx) = valI(Mid$(portNames(idx), 4))
        Next
        ' Sorting the names by these numbers puts "COM3" before "COM10", which plain text order
        ' would not do.
        Array.Sort(portVals, portNames)

        '//fill combo cbCOM
        For idx = 0 To portNames.Length - 1
            Me.cbCOM.AddItem(portNames(idx), idx)
            ' ItemData holds the port number, the value saved to the settings and given to
            ' xComm1.commport.
            Me.cbCOM.ItemData(idx) = portVals(idx)
        Next

        ' With no saved number, or a saved number that no longer exists, the first port is
        ' selected.
        s = GetSetting("SolnoRio-IPConfig", "Settings", "CommPort", "")
        If s = "" Then
            Me.cbCOM.SelectedIndex = 0
            Exit Sub
        End If

        '//search for previous selected COM-Port
        PortNr = valI(s)
        For idx = 0 To portNames.Length - 1
            If portVals(idx) = PortNr Then
                Me.cbCOM.SelectedIndex = idx
                Exit Sub
            End If
        Next
        Me.cbCOM.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Lists the local IPv4 addresses from NetworkIpv4Cards and reselects the saved one, falling
    ''' back to the first; when there are none, it disables the same controls as Fill_cbCOM.
    ''' </summary>
    Private Sub Fill_cbLocalIP()

        Dim IP4AddressList() As String
        Dim lclHost As String
        Dim idx As Integer
        Dim s As String

        cbLocalIP.Clear()

        '//Get the available IpV4-network interface cards
        lclHost = wsock.LocalIP
        idx = -1
        IP4AddressList = DOMCOM1.NetworkIpv4Cards(PC_NAME, lclHost, idx)
        If IP4AddressList.Length < 1 Then
            Me.frmIP.Enabled = False
            Me.frmDallevex.Enabled = False
            Me.cmdOk.Enabled = False
            Exit Sub
        End If

        '//fill combo cbLocalIP
        For idx = 0 To IP4AddressList.Length - 1
            cbLocalIP.AddItem(IP4AddressList(idx), -1)
        Next

        s = GetSetting("SolnoRio-IPConfig", "Settings", "LocalIP", "")
        If s = "" Then
            Me.cbLocalIP.SelectedIndex = 0
            Exit Sub
        End If

        '//search for available IP4AddressList
        For idx = 0 To cbLocalIP.ListCount - 1
            If cbLocalIP.List(idx) = s Then
                Me.cbLocalIP.SelectedIndex = idx
                Exit Sub
            End If
        Next
        Me.cbLocalIP.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Resets the result fields and hides the OK picture; called before each run and whenever the
    ''' texts are reloaded.
    ''' </summary>
    Private Sub ClearDallevexText()

        Me.pbOk.Visible = False
        txtDallevexTyp.Text = ""
        txtDallevexSNr.Text = ""
        txtDallevexVxx.Text = ""
        txtDallevexLNo.Text = ""

    End Sub

    ''' <summary>
    ''' Opens today's log file in Notepad after a file dialog. The folder and today's file are
    ''' created when missing, so the dialog can preselect them. DateString has the form MM-dd-yyyy,
    ''' and the Mid$ cuts turn it into SolnoRio-yyyy-MM-dd.txt, the same name WriteLogFile appends
    ''' to.
    ''' </summary>
    Private Sub OpenLogFile()

        Dim dirx As String
        Dim fn As String
        Dim txt As String
        Dim res As Integer

        dirx = My.Application.Info.DirectoryPath
        If Microsoft.VisualBasic.Strings.Right(dirx, 1) <> "\" Then dirx = dirx & "\"
        dirx = dirx & "SolnoRio-IPLogData"

        Dim di As DirectoryInfo = New DirectoryInfo(dirx)
        If Not di.Exists Then
            di.Create()
        End If

        txt = DateString
        fn = dirx & "\" & "SolnoRio-" & Mid$(txt, 7, 4) & "-" & Mid$(txt, 1, 2) & "-" & Mid$(txt, 4, 2) & ".txt"
        Dim fi As FileInfo = New FileInfo(fn)
        If Not fi.Exists Then
            Dim fs As FileStream = fi.Create()
            fs.Close()
        End If

        Dim dlg As OpenFileDialog = New OpenFileDialog
        dlg.RestoreDirectory = True
        dlg.InitialDirectory = di.FullName
        dlg.FileName = fi.Name
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The path is quoted so spaces in it survive; a failure to start Notepad is shown in a
            ' message instead of being raised.
            txt = "notepad.exe" & " " & Chr(34) & dlg.FileName & Chr(34)
            Try
                res = Shell(txt, vbNormalFocus)
            Catch Ex As Exception
                Dim txt1 = Ex.Message
                ShowMessage(txt & vbCrLf & "-> " & txt1, vbExclamation, "")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Appends one entry per successful run: the three addresses in brackets, the time with type,
    ''' serial number, version and label, and a separator of 12 dashes, 8 X and 30 dashes.
    ''' </summary>
    Private Sub WriteLogFile()

        Dim dirx As String
        Dim fn As String
        Dim txt As String
        Dim writer As StreamWriter

        dirx = My.Application.Info.DirectoryPath
        If Microsoft.VisualBasic.Strings.Right(dirx, 1) <> "\" Then dirx = dirx & "\"
        dirx = dirx & "SolnoRio-IPLogData"
        Dim di As DirectoryInfo = New DirectoryInfo(dirx)
        If Not di.Exists Then
            di.Create()
        End If

        txt = DateString
        fn = dirx & "\" & "SolnoRio-" & Mid$(txt, 7, 4) & "-" & Mid$(txt, 1, 2) & "-" & Mid$(txt, 4, 2) & ".txt"
        Dim fi As FileInfo = New FileInfo(fn)
        ' AppendText creates the file when it is missing, so no existence check is needed here,
        ' unlike in OpenLogFile.
        writer = fi.AppendText
        txt = "[" & dallevex.IP_Addr & "] [" & dallevex.IP_Mask & "] [" & dallevex.IP_Gate & "]"
        writer.WriteLine(txt)
        txt = TimeString & " " & dallevex.DeviceType.Value & " " & dallevex.SerienNr.Value & " " & _
                dallevex.Version.Value & " " & dallevex.LabelNr
        writer.WriteLine(txt)
        txt = StringS("-", 12) & StringS("X", 8) & StringS("-", 30)
        writer.WriteLine(txt)
        writer.Close()


    End Sub

    ''' <summary>
    ''' In serial mode with no port selected, the combo gets the focus and a beep once the form is
    ''' visible.
    ''' </summary>
    Private Sub IPConfigF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        If IsRS232IPConfig AndAlso Me.cbCOM.SelectedIndex = -1 Then
            Pause(100)
            xSetFocus(cbCOM, False)
            BeepZ()
        End If

    End Sub

    ''' <summary>
    ''' Sets every caption from the loaded language texts; called at load and after a language
    ''' change.
    ''' </summary>
    Private Sub LoadFormText()

        Dim txt As String

        txt = LG(26)
        frmCOM.Text = txt
        chkLAN.Text = txt & " >>> LAN"
        lblCOM.Text = LG(27) & " :"
        lblLocalIP.Text = LG(48) & " :"
        frmIP.Text = LG(28)
        lblIPAddr.Text = LG(8) & " :"
        lblIPMask.Text = LG(23) & " :"
        lblGateway.Text = LG(24) & " :"
        frmDallevex.Text = "ELS NetManager"
        lblDallevexTypSNr.Text = LG(29) & " / " & LG(6) & " :"  '//Modul-Typ/Serien-Nr.
        lblDallevexVerLNo.Text = LG(7) & " / " & LG(3) & " :"  '//Version/Label-Nr.
        ClearDallevexText()
        cmdOk.Text = LG(21)
        cmdOpenLogFile.Text = "&" & LG(30) & " ..."
        cmdLanguage.Text = LG(36) & " ..."
        cmdEsc.Text = LG(49)

    End Sub

    ''' <summary>
    ''' Creates the shared communication objects before any settings are read: domcom is wired to
    ''' xComm1 for serial and to xSock1 for TCP, with a connect timeout of 10. The model combo is
    ''' filled and selected before the LAN setting is applied, so RFNetManager is already set when a
    ''' run starts.
    ''' </summary>
    Private Sub IPConfigF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim language As String

        Me.IPF = New IP_FCT
        Me.AES = New AES128
        DOMCOM1.domcom = New dalvobex.domcom
        DOMCOM1.xComm1 = New skwcomm4.xcomm
        DOMCOM1.xSock1 = New sylevio.xsock
        domcom.CommObject = xComm1
        domcom.SockObject = xSock1
        xSock1.ConnectTimeout = 10
        xSock1.xProtocol = xsock.ProtocolEnum.pTCP    '//tcpProtocol

        Me.wsock = New sylevio.winsock
        Me.LocalHostIP = Me.wsock.LocalIP
        PC_NAME = My.Computer.Name
        LoadFormSettings(Me)
        Me.Text = "SolnoRio-IPConfig" & " - " & "V5.0"
        Me.frmX.Text = ""
        LoadLanguage(GetSetting("SolnoRio-IPConfig", "Settings", "Language", "GR"))
        LoadFormText()

        Me.lblLocalIP.Enabled = False
        Me.cbLocalIP.Enabled = False

        Me.cbSolnoRio.AddItem("ELS NetManager", 0)
        Me.cbSolnoRio.AddItem("ELS RF NetManager", 1)
        ' Setting SelectedIndex sets RFNetManager through cbSolnoRio_SelectedIndexChanged.
        If GetSetting("SolnoRio-IPConfig", "Settings", "IPConfigRF", "0") = "0" Then
            Me.cbSolnoRio.SelectedIndex = 0
        Else
            Me.cbSolnoRio.SelectedIndex = 1
        End If

        ' In serial mode the ports are filled here. In LAN mode, setting Checked raises
        ' chkLAN_CheckedChanged, which fills the local addresses and clears IsRS232IPConfig.
        If GetSetting("SolnoRio-IPConfig", "Settings", "IPConfigLAN", "0") = "0" Then
            Fill_cbCOM()
            IsRS232IPConfig = True
        Else
            Me.chkLAN.Checked = True
        End If

        Me.txtIPAddr.Text = GetSetting("SolnoRio-IPConfig", "Settings", "IPAddr", "")
        Me.txtIPMask.Text = GetSetting("SolnoRio-IPConfig", "Settings", "IPMask", "255.255.255.0")
        Me.txtGateway.Text = GetSetting("SolnoRio-IPConfig", "Settings", "IPGate", "0.0.0.0")
        ClearDallevexText()

        language = GetSetting("SolnoRio-IPConfig", "Settings", "Language", "GR")
        cmdLanguage.Image = img16.Images(language)

    End Sub

    ''' <summary>
    ''' Closing is refused while a run is in progress (MousePointer not 0). Otherwise the port
    ''' number, the model, the mode and the three address fields are saved for the next start.
    ''' </summary>
    Private Sub IPConfigF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim s As String
        Dim idx As Integer

        If MousePointer <> 0 Then
            e.Cancel = True
            Exit Sub
        End If

        idx = Me.cbCOM.SelectedIndex
        If idx >= 0 Then
            s = Me.cbCOM.ItemData(idx)
            SaveSetting("SolnoRio-IPConfig", "Settings", "CommPort", s)
        End If

        If Me.cbSolnoRio.SelectedIndex = 0 Then
            s = "0"
        Else
            s = "1"
        End If
        SaveSetting("SolnoRio-IPConfig", "Settings", "IPConfigRF", s)

        If Me.chkLAN.Checked Then
            s = "1"
        Else
            s = "0"
        End If
        SaveSetting("SolnoRio-IPConfig", "Settings", "IPConfigLAN", s)

        SaveSetting("SolnoRio-IPConfig", "Settings", "IPAddr", Me.txtIPAddr.Text)
        SaveSetting("SolnoRio-IPConfig", "Settings", "IPMask", Me.txtIPMask.Text)
        SaveSetting("SolnoRio-IPConfig", "Settings", "IPGate", Me.txtGateway.Text)

        SaveFormSettings(Me)

    End Sub

    ''' <summary>
    ''' Lets only backspace, the dot and digits through to the address boxes; any other key beeps
    ''' and is set to 0 in the ByRef KeyAscii.
    ''' </summary>
    Private Sub txtXX_KeyPressX(ByRef KeyAscii As Integer) Handles txtIPAddr.KeyPressX, txtIPMask.KeyPressX, _
        txtGateway.KeyPressX

        Select Case ChrW(KeyAscii).ToString
            Case Chr(8), ".", "0", "1", "2", "3", "4", _
                    "5", "6", "7", "8", "9"
            Case Else
                BeepZ()
                KeyAscii = 0
        End Select

    End Sub

    ''' <summary>
    ''' Closes the port before switching xComm1 to the new number, and saves the choice at once
    ''' rather than only on closing.
    ''' </summary>
    Private Sub cbCOM_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCOM.SelectedIndexChanged

        Dim idx As Integer
        Dim b As Integer

        idx = Me.cbCOM.SelectedIndex
        If idx >= 0 Then
            '//open port
            DOMCOM1.CloseComm(xComm1)
            b = Me.cbCOM.ItemData(idx)
            SaveSetting("SolnoRio-IPConfig", "Settings", "CommPort", CStr(b))
            xComm1.commport = b
        End If

    End Sub

    ''' <summary>
    ''' Closes the TCP socket before changing the local address. LocalHostIP2 is set only when
    ''' several addresses exist; with a single one it stays "", and the broadcast then binds without
    ''' naming an address.
    ''' </summary>
    Private Sub cbLocalIP_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbLocalIP.SelectedIndexChanged

        If Me.cbLocalIP.SelectedIndex >= 0 Then
            CloseSock(DOMCOM1.xSock1, True)
            Me.LocalHostIP = Me.cbLocalIP.Text
            SaveSetting("SolnoRio-IPConfig", "Settings", "LocalIP", Me.LocalHostIP)
            If cbLocalIP.ListCount > 1 Then
                xSock1.LocalHostIP2 = Me.LocalHostIP
            Else
                xSock1.LocalHostIP2 = ""
            End If
        End If

    End Sub

    Private Sub cbSolnoRio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSolnoRio.SelectedIndexChanged

        Me.RFNetManager = Me.cbSolnoRio.SelectedIndex = 1

    End Sub

    ''' <summary>
    ''' Switches between LAN and serial mode. It first re-enables the frames and the OK button,
    ''' which the Fill_ methods may disable again when nothing is found, then empties the other
    ''' mode's combo and sets IsRS232IPConfig, which every Send method reads.
    ''' </summary>
    Private Sub chkLAN_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkLAN.CheckedChanged

        Me.frmIP.Enabled = True
        Me.frmDallevex.Enabled = True
        Me.cmdOk.Enabled = True
        If Me.chkLAN.Checked Then
            Me.cbCOM.Clear()
            Me.lblCOM.Enabled = False
            Me.cbCOM.Enabled = False
            Me.lblLocalIP.Enabled = True
            Me.cbLocalIP.Enabled = True
            Fill_cbLocalIP()
            IsRS232IPConfig = False
            If Me.cbLocalIP.SelectedIndex = -1 Then
                Pause(100)
                xSetFocus(cbLocalIP, False)
                BeepZ()
            End If
        Else
            Me.cbLocalIP.Clear()
            Me.lblLocalIP.Enabled = False
            Me.cbLocalIP.Enabled = False
            Me.lblCOM.Enabled = True
            Me.cbCOM.Enabled = True
            Fill_cbCOM()
            IsRS232IPConfig = True
            If Me.cbCOM.SelectedIndex = -1 Then
                Pause(100)
                xSetFocus(cbCOM, False)
                BeepZ()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Validates and decodes one UDP reply, reporting through lstInfo and DeviceFoundCnt. The frame
    ''' checks run in order: a total length of 5 plus 16 or 32 bytes, STX, the LEN byte, the CRC
    ''' over the blocks and both CRC bytes, and ETX. Any failure logs its name, sets DeviceFoundCnt
    ''' to -1 and stops. The blocks are then decrypted with AES.Key(False), and their header bytes
    ''' are checked the way BuildDallevexCmd writes them.
    ''' </summary>
    Private Sub wsock_DataArrival1(ByVal bytesTotal As Integer) Handles wsock.DataArrival

        Dim ipdata() As Byte = New Byte(15) {}
        Dim ipdataNM() As Byte = New Byte(15) {}
        Dim datx As String = ""
        Dim datTmp As String
        Dim datLen As Integer
        Dim msg As String
        Dim msg1 As String
        Dim txt As String
        Dim idx As Integer
        Dim b As Integer
        Dim c As Integer
        Dim hdr As Integer
        Dim crcByte1 As Byte
        Dim crcByte2 As Byte
        Dim AesKey As String
        Dim cks As Int16
        Dim datlen2 As Integer
        Dim errcode As Integer
        Dim errstr As String


        On Error GoTo ErrHandler
        wsock.GetData(datx)

        datLen = Len(datx)
        ' Example: a one-block frame is 21 bytes, and 21 - 5 = 16 gives one block; 37 bytes give
        ' two blocks.
        datlen2 = datLen - 5
        If datlen2 Mod 16 Then
            msg = "Error: DataLen"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        ' Only one or two blocks are accepted; 0 blocks, or three or more, are rejected.
        b = datlen2 \ 16
        If (b = 0) Or (b > 2) Then
            msg = "Error: DataLen"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        'Check: STX, LEN, CRC, ETX
        If Mid$(datx, 1, 1) <> Chr(STX) Then
            msg = "Error: STX"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        datlen2 = Asc(Mid$(datx, 2, 1))
        ' LEN must equal the frame length minus STX, LEN and ETX, the same rule BuildDallevexCmd
        ' uses when sending.
        If datlen2 <> datLen - 3 Then
            msg = "Error: LEN"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        ' The data starts at position 3, after STX and LEN.
        idx = 3
        cks = 0
        For c = 0 To 15
            ipdata(c) = Asc(Mid$(datx, idx, 1))
            idx = idx + 1
            cks = M16C_crc16(ipdata(c), cks)
        Next
        If b = 2 Then
            For c = 0 To 15
                ipdataNM(c) = Asc(Mid$(datx, idx, 1))
                idx = idx + 1
                cks = M16C_crc16(ipdataNM(c), cks)
            Next
        End If

        crcByte1 = Asc(Mid$(datx, idx, 1))
        crcByte2 = Asc(Mid$(datx, idx + 1, 1))
        cks = M16C_crc16(crcByte1, cks)
        cks = M16C_crc16(crcByte2, cks)
        ' Running the CRC over the data and then over the received low and high byte gives 0 only
        ' when they match what the sender computed.
        If cks <> 0 Then
            msg = "Error: CRC"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        If Mid$(datx, datLen, 1) <> Chr(ETX) Then
            msg = "Error: ETX"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        'Decrypt the 1or 2 16byte blocks AES_128bitKey1
        AesKey = Me.AES.Key(False)
        AES.Decrypt4(ipdata, AesKey, 10)
        If b = 2 Then AES.Decrypt4(ipdataNM, AesKey, 10)

        'We check m(0...3) and t(4), add the data
        hdr = ipdata(0)
        ' A single block needs a header whose high nibble is 1. Two blocks need exactly 15 in the
        ' first header and a high nibble of 1 in the second header, which then carries the length.
        If b = 1 Then
            If (hdr And &HF0) = &H10 Then GoTo AesDataOk
            msg = "Error: AES-1"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
            DeviceFoundCnt = -1
            Exit Sub
        ElseIf hdr <> &HF Then
            msg = "Error: AES-1"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
            DeviceFoundCnt = -1
            Exit Sub
        Else
            hdr = ipdataNM(0)
            If (hdr And &HF0) = &H10 Then GoTo AesDataOk
            msg = "Error: AES-1"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
            DeviceFoundCnt = -1
            Exit Sub
        End If

AesDataOk:
        ' The low nibble is the payload count of the last block, and with two blocks 15 is added
        ' for the first. Example: a second header of 19 (hex 13) gives 3 + 15 = 18, the length a
        ' "P" reply needs.
        datlen2 = (hdr And &HF)
        If datlen2 = 0 Then
            msg = "Error: AES-2"
            AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
            DeviceFoundCnt = -1
            Exit Sub
        End If

        If b = 2 Then datlen2 = datlen2 + 15

        datTmp = ""
        ' datTmp holds the payload bytes after each header, two hex digits per byte, so byte 1
        ' (the command) is digits 1-2 and byte 2 starts at digit 3.
        For c = 1 To MinI(15, datlen2)
            datTmp = datTmp & HexToPaddedString(ipdata(c), 2)
        Next
        If b = 2 Then
            For c = 1 To datlen2 - 15
                datTmp = datTmp & HexToPaddedString(ipdataNM(c), 2)
            Next
        End If

        ' Byte 1 is the command letter with bit 0x20 flipped, which in ASCII swaps letter case, so
        ' a reply to "V" carries "v". A reply that reads "E" after the flip is accepted as an
        ' error report, whatever command is running.
        If Chr(ipdata(1) Xor &H20) <> ActionCmd Then
            If Chr(ipdata(1) Xor &H20) = "E" Then       'Error information
                ActionCmd = "E"
            Else
                msg = "Error: CMD"
                AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
                DeviceFoundCnt = -1
                AddList("Data: " & datTmp)
                Exit Sub
            End If
        End If

        Select Case ActionCmd
            Case "E"    'Error information
                ' An error report holds the command, the type, 4 serial bytes and three characters
                ' of error text in bytes 7 to 9, 9 bytes in all; it ends the run with
                ' DeviceFoundCnt -1.
                If datlen2 <> 9 Then
                    msg = "Error: DATALEN"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
                    DeviceFoundCnt = -1
                    AddList("Data: " & datTmp)
                    Exit Sub
                End If

                msg = using2S(LG(16), Mid$(datTmp, 3, 2), Mid$(datTmp, 5, 8))   '//TYP-SNR
                msg = RenameIfRFNetManager(Mid$(datTmp, 3, 2), msg)
                msg = msg & " - " & using1S(LG(25), wsock.RemoteHostIP)
                AddList(msg)
                msg1 = Chr(ipdata(7)) & Chr(ipdata(8)) & Chr(ipdata(9))
                msg = using1S(LG(33), msg1)
                msg = RenameIfRFNetManager(Mid$(datTmp, 3, 2), msg)
                AddList(msg)
                AddList(StringS("-", 150))
                DeviceFoundCnt = -1

            Case "P"
                ' A "P" confirmation is 18 bytes: command, type, 4 serial bytes, then the address
                ' in bytes 7-10, the mask in 11-14, and the gateway in byte 15 of the first block
                ' plus bytes 1-3 of the second.
                If datlen2 <> 18 Then
                    msg = "Error: DATALEN"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
                    DeviceFoundCnt = -1
                    AddList("Data: " & datTmp)
                    Exit Sub
                End If
                ' The type byte in hex must equal the type selected for the search.
                msg = HexToPaddedString(ipdata(2), 2)
                If msg <> dallevex.DeviceType.Value Then
                    msg = "Error: MODULETYPE"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
                    DeviceFoundCnt = -1
                    AddList("Data: " & datTmp)
                    Exit Sub
                End If
                msg1 = ""
                For idx = 3 To 6
                    msg1 = msg1 & HexToPaddedString(ipdata(idx), 2)
                Next
                ' The four serial bytes in hex must equal the serial number of the module picked
                ' in SelectDallevexDevice.
                If msg1 <> dallevex.SerienNr.Value Then
                    msg = "Error: MODULESNR"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
                    DeviceFoundCnt = -1
                    AddList("Data: " & datTmp)
                    Exit Sub
                End If
                For idx = 7 To 10
                    If idx = 7 Then
                        msg = CStr(ipdata(idx))
                    Else
                        msg = msg & "." & CStr(ipdata(idx))
                    End If
                Next
                ' The comparison is on dotted-decimal text, so dallevex.IP_Addr, IP_Mask and IP_Gate
                ' must be in the form cmdOk_Click rewrites them to.
                If msg <> dallevex.IP_Addr Then
                    msg = "Error: IP-ADDRESS"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
                    DeviceFoundCnt = -1
                    AddList("Data: " & datTmp)
                    Exit Sub
                End If
                For idx = 11 To 14
                    If idx = 11 Then
                        msg = CStr(ipdata(idx))
                    Else
                        msg = msg & "." & CStr(ipdata(idx))
                    End If
                Next
                If msg <> dallevex.IP_Mask Then
                    msg = "Error: IP-SUBNETMASK"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
                    DeviceFoundCnt = -1
                    AddList("Data: " & datTmp)
                    Exit Sub
                End If
                msg = CStr(ipdata(15))
                For idx = 1 To 3
                    msg = msg & "." & CStr(ipdataNM(idx))
                Next
                If msg <> dallevex.IP_Gate Then
                    msg = "Error: IP-GATEWAY"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
                    DeviceFoundCnt = -1
                    AddList("Data: " & datTmp)
                    Exit Sub
                End If
                ' SetDallevex_IPAddrByBroadcast presets the count to 1, so a confirmed reply makes
                ' it 2, which that function takes as success.
                DeviceFoundCnt = DeviceFoundCnt + 1
                txt = dallevex.IP_Addr
                msg1 = dallevex.DeviceType.Value & "." & dallevex.SerienNr.Value
                msg = using2S(LG(34), txt, msg1)
                msg = RenameIfRFNetManager(dallevex.DeviceType.Value, msg)
                AddList(msg)
                msg = "(" & LG(23) & ": " & dallevex.IP_Mask & " - " & LG(24) & ": " & dallevex.IP_Gate & ")"
                AddList(msg)
                AddList(StringS("-", 150))
                ' Restarting the timer with 0 ms makes the waiting loop's next WaitTimer(0, 2)
                ' return True, so the wait ends without using the full 4 s.
                WaitTimer(0, 1)

            Case "V"    'Correct Theklas while Virgin
                ' A "V" reply is 19 bytes: command, type, 4 serial bytes, 2 version bytes and 11
                ' label bytes.
                If datlen2 <> 19 Then
                    msg = "Error: DATALEN"
                    AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
                    DeviceFoundCnt = -1
                    AddList("Data: " & datTmp)
                    Exit Sub
                End If
                ' Stores the 36 hex digits after the command byte, followed by the sender's IP.
                ' SelectDallevexDevice cuts this string at the same offsets. Nothing ends the wait
                ' early here, so every module answering within the 4 seconds is listed.
                AddListFound(Mid$(datTmp, 3) & wsock.RemoteHostIP)
                ' Each valid "V" reply raises the count, so after the wait DeviceFoundCnt is the
                ' number of modules listed, unless an error reply set it to -1 along the way.
                DeviceFoundCnt = DeviceFoundCnt + 1
                msg = using2S(LG(16), Mid$(datTmp, 3, 2), Mid$(datTmp, 5, 8)) '//TYP-SNR
                msg = RenameIfRFNetManager(Mid$(datTmp, 3, 2), msg)
                ' The version is shown from bytes 7 and 8 in decimal: bytes 1 and 5 give "V1.5".
                msg = msg & " - " & "V" & CStr(ipdata(7)) & "." & CStr(ipdata(8))
                msg = msg & " - " & using1S(LG(25), wsock.RemoteHostIP)
                AddList(msg)
                AddList(StringS("-", 150))

            Case Else
                msg = "Error: CMD"
                AddList(wsock.RemoteHostIP & ":" & wsock.RemotePort & " - " & msg)
                DeviceFoundCnt = -1
                AddList("Data: " & datTmp)

        End Select

ExitPoint:
        Exit Sub

ErrHandler:
        ' Runtime errors while decoding are logged with their number and text, and DeviceFoundCnt
        ' is left as it was.
        errcode = Err.Number
        errstr = Err.Description
        AddList(using1I(LG(35), errcode) & " - " & errstr)
        Resume ExitPoint

    End Sub

    ''' <summary>
    ''' Socket errors are logged as error lines, so SearchListErrItem selects them at the end of a
    ''' run; DeviceFoundCnt is not changed here.
    ''' </summary>
    Private Sub wsock_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) Handles wsock.xError

        AddList(using1I(LG(35), Number) & " - " & Description, True)

    End Sub

End Class
