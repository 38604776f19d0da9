' Runs the programming of a list of access devices from a modal progress form. When the form is
' shown it reads the process checkboxes on progselF and, for remote sites, first dials each modem
' in selectF.lvX through Prog_ModemDevices and DialAndProg. It then calls Prog_TaggedDevices with
' the device list held in Tag. Prog_TaggedDevices steps through the program types D, L, K, C8, S1,
' S2, H and F, sends each round to every device still marked "ok" in xdevice, and ends with a
' commit or a rollback. cmdEsc only raises cancel flags that these loops poll, Timer1 moves the
' progress bar during modem waits, and FormClosing lets the form close only when UnloadMode was
' set by Unload, Load or Shown.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports Microsoft
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' The private fields below are shared state between the Shown handler, the programming routines
''' and FormClosing, which reads ModemError, CancelRequest and ProgErr to choose the closing
''' message.
''' </summary>
Friend Class progdevF
    Inherits System.Windows.Forms.Form
    '-------------------------------------------------------------------------------------------------------------------------------
    '   local variables
    '-------------------------------------------------------------------------------------------------------------------------------
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
    ''' <summary>
    ''' Backing store for the MousePointer property; holds the last numeric cursor code that was
    ''' assigned (0, 11 or 13 in this form).
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Set in Load and cleared in Disposed; Unload checks it so that Close is only called on a
    ''' loaded form, and Load checks it so that its setup runs at most once while the flag is set.
    ''' </summary>
    Private FormLoaded As Boolean
    '-------------------------------------------------------------------------------------------------------------------------------
    '   local variables for form arguments
    '-------------------------------------------------------------------------------------------------------------------------------
    Private TaggedDevices As Integer
    ''' <summary>
    ''' Filled by Get_TaggedDevices; when True, Prog_TaggedDevices works on a single handheld at
    ''' xdevice(1) and sends all commands through that handheld's address instead of to each device.
    ''' </summary>
    Private IsHandheld As Boolean
    ''' <summary>
    ''' Filled by Get_TaggedDevices; when True, the first list entry is treated as a modem and the
    ''' list is replaced by the devices assigned to it, chosen by the user.
    ''' </summary>
    Private IsModem As Boolean
    ''' <summary>
    ''' Set by any failed step or device and cleared at the start of Prog_TaggedDevices and in
    ''' Shown; the end block of Prog_TaggedDevices and FormClosing both read it.
    ''' </summary>
    Private ProgErr As Boolean
    ''' <summary>
    ''' Set by cmdEsc, by a declined device choice or by a Yes answer in Prog_ModemDevices, and
    ''' polled after each blocking call; DialAndProg and Prog_TaggedDevices clear it when they
    ''' start, so a cancel only stops the run that is active.
    ''' </summary>
    Private CancelRequest As Boolean
    ''' <summary>
    ''' Set when any modem fails in Prog_ModemDevices; FormClosing then shows LG(838) and returns
    ''' before the cancel or error message.
    ''' </summary>
    Private ModemError As Boolean

    ''' <summary>
    ''' Close goes through FormClosing, which cancels any close whose UnloadMode is ulUser, so the
    ''' mode must be switched to ulUnload before Close is called.
    ''' </summary>
    Public Sub Unload()
        '--- unload only if form is loaded
        If FormLoaded Then
            '--- leave form loading active
            UnloadMode = UnloadModeEnum.ulUnload
            '--- unload form
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Maps the numeric cursor codes used across this form onto WinForms cursors: 0 gives Default,
    ''' 11 WaitCursor and 13 AppStarting.
    ''' </summary>
    Private Property MousePointer() As Integer
        'Bestimmt den Mauszeigertyp
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal NewMousePtr As Integer)

            ' The code is stored before the Select, so the getter returns it even when the Case
            ' Else path raises.
            FormMousePtr = NewMousePtr
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    ' Runtime error 5 is the standard Visual Basic "invalid procedure call or
                    ' argument" error, raised for any code other than 0, 11 or 13.
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Dials one modem, programs the devices behind it and hangs up. Prepare_Modem fills xModem;
    ''' Send_DomCom with "&amp;" dials and with "%" hangs up. Between them ModemProgIsActive is True
    ''' so that Prog_TaggedDevices routes every device through this modem's address. If preparation
    ''' or dialing fails, control jumps straight to Exit_Sub and the hang-up is skipped; after a
    ''' successful dial every path, cancel included, passes SkipDial. The result is True only when
    ''' Prog_TaggedDevices succeeded.
    ''' </summary>
    Private Function DialAndProg(ByVal ModemNr As Integer, ByVal Wait8s As Boolean) As Boolean
        Dim xModem As ModemType
        Dim xID, xDecl As String
        Dim ProgOk, SqlError As Boolean
        '--- define current modem
        xModem.Initialize()
        '--- programming okay ?
        DialAndProg = False
        ' Cleared per modem so that a cancel left over from an earlier modem in Prog_ModemDevices
        ' does not abort this one at its first check.
        CancelRequest = False
        '--- initialize local variables
        Dim progdevInfo As String, Status As String = ""
        '--- check if modem is prepared for action
        If Prepare_Modem(xModem, ModemNr, True) Then
            ' Shows the LG(832) text filled with the device description, then the number being
            ' dialed on its own line.
            lblProgdevInfo.Text = vbCrLf + using1S(LG(832), xModem.DeviceDesc) & "..." + vbCrLf + xModem.DialNumber
            lblProgdevInfo.Refresh()
            pbProgdev.Value = 0
            ' Timer1 ticks once a second and Timer1_Tick adds one per tick, so the bar spans the
            ' 60-tick dial phase plus the 8-second pre-dial wait when Wait8s is set.
            pbProgdev.Maximum = 60 + CBoolToAbsI(Wait8s) * 8
            Timer1.Interval = 1000
            Timer1.Enabled = True
            ' Lets the label repaint and the timer start ticking before the blocking waits below.
            System.Windows.Forms.Application.DoEvents()
            '--- Hayes-Timer Ablauf abwarten
            If Wait8s Then
                ' Prog_ModemDevices passes Wait8s as True for the second and later modems, so an
                ' 8000 ms wait runs before each of those dials; a cancel during the wait leaves
                ' before anything is dialed.
                dalvobex.WaitCancel(8000)
                If CancelRequest Then
                    Timer1.Enabled = False
                    ' Goes to Exit_Sub and not SkipDial, because no line is open yet and there is
                    ' nothing to hang up.
                    GoTo Exit_Sub
                End If
            End If
            '--- dial
            If Not Send_DomCom(xModem.xIP, xModem.xPort, xModem.DeviceTyp, xModem.DeviceSNumber, xModem.DeviceDesc, "&", 0, 0, False, Status) Then
                Timer1.Enabled = False
                GoTo Exit_Sub
            End If
            ' A cancel after a successful dial goes to SkipDial so that the open line is still
            ' hung up.
            If CancelRequest Then
                Timer1.Enabled = False
                GoTo SkipDial
            End If
            '--- Displayinfo
            lblProgdevInfo.Text = Status
            lblProgdevInfo.Refresh()
            ' Settle time after dialing before programming starts: 2000 ms for device type "0B",
            ' 4000 ms for all other types.
            If xModem.DeviceTyp = "0B" Then
                dalvobex.WaitCancel(2000)
            Else
                dalvobex.WaitCancel(4000)
            End If
            '--- stop timer
            Timer1.Enabled = False
            If CancelRequest Then
                Timer1.Enabled = False
                GoTo SkipDial
            End If
            '--- Exclusive ?
            ModemProgIsActive = True
            '--- program Modem
            ProgOk = Prog_TaggedDevices(ModemNr)
            ModemProgIsActive = False
            If ProgOk Then
                '--- update database
                xID = "quadalin.Devices"
                ' Where clause limiting the update below to this modem's row.
                xDecl = "where DeviceNr=" & ModemNr
                ' DX_T2 is stamped only after success. DisconnectQuadalin runs whether or not the
                ' connect worked.
                If ConnectAsQuadalin() Then
                    ' The statement text, now(*) included, is passed to SQL_ExecUpdateStatement as
                    ' written; SqlError receives the outcome but the return value does not depend
                    ' on it.
                    progdevInfo = "update " & xID & " set DX_T2=now(*) " & xDecl
                    SQL_ExecUpdateStatement(xID, "", "", progdevInfo, 0, SqlError, "", -1, True)
                End If
                DisconnectQuadalin()
                DialAndProg = True
            End If
        Else
            GoTo Exit_Sub
        End If

        '--- hang up phone
SkipDial:
        '--- Displayinfo
        lblProgdevInfo.Text = vbCrLf + using1S(LG(834), xModem.DeviceDesc) & "..."
        lblProgdevInfo.Refresh()
        ' Resets the bar to 60 ticks for the hang-up phase, reached both after programming and
        ' after a cancel.
        pbProgdev.Value = 0
        pbProgdev.Maximum = 60
        Timer1.Interval = 1000
        Timer1.Enabled = True
        System.Windows.Forms.Application.DoEvents()
        ' The form is disabled and cmdEsc hidden while hanging up, so the hang-up cannot be
        ' cancelled; both are restored once Timer1 is stopped.
        Me.Enabled = False
        cmdEsc.Visible = False
        System.Windows.Forms.Application.DoEvents()

        ' The "%" command hangs up; the status text is shown with RemoveDblCrLf applied, and a
        ' one-second wait follows only if the hang-up call succeeded.
        If Send_DomCom(xModem.xIP, xModem.xPort, xModem.DeviceTyp, xModem.DeviceSNumber, xModem.DeviceDesc, "%", 0, 0, False, Status) Then
            lblProgdevInfo.Text = vbCrLf + RemoveDblCrLf(Status)
            lblProgdevInfo.Refresh()
            ' cmdEsc sets dalvobex.Cancel_Request; it is cleared here before the one-second
            ' WaitCancel below.
            dalvobex.Cancel_Request = False      'intentionally
            dalvobex.WaitCancel(1000)
        End If
        Timer1.Enabled = False
        cmdEsc.Visible = True
        Me.Enabled = True

' Every path ends here: the label and bar are reset and Redo_Comm runs when xModem.RedoComm is
' set, including after a failed Prepare_Modem.
Exit_Sub:
        '--- reset displayinfo
        lblProgdevInfo.Text = vbCrLf & ".........."
        lblProgdevInfo.Refresh()
        '--- redo communication
        If xModem.RedoComm Then Redo_Comm(xModem)
        '--- reset progressbar
        pbProgdev.Value = 0
    End Function

    ''' <summary>
    ''' Programs every modem listed in selectF.lvX in order. Each item's text is converted with valI
    ''' to a modem number and handed to DialAndProg, with the pre-dial wait for every modem after
    ''' the first. A failure sets ModemError. While more modems remain, the user is asked LG(831)
    ''' once: Yes cancels and stops, No continues without asking again. Only a failure of the last
    ''' modem makes the result False. Example with three modems: #1 fails and the user answers No,
    ''' #2 fails without a prompt, #3 succeeds, so the result is True.
    ''' </summary>
    Private Function Prog_ModemDevices() As Boolean
        '--- check / program modem devicies
        Dim ModemNr As Integer, i As Integer
        ' k holds the result built up in the loop; Asked records that the LG(831) question has
        ' already been shown once.
        Dim k As Boolean, Asked As Boolean

        '--- no devices selected ?
        Prog_ModemDevices = True
        With selectF.lvX
            ' An empty list returns True without clearing anything, which Shown reads as nothing
            ' left to program.
            If .ListItems.Count = 0 Then Exit Function

            k = True
            For i = 1 To .ListItems.Count
                ' The loop counts from 1 but ListItems.Item is indexed from 0, hence i - 1.
                ModemNr = valI(.ListItems.Item(i - 1).Text, False)
                If Not DialAndProg(ModemNr, i > 1) Then
                    '--- error occured: program next modem ?
                    ModemError = True
                    ' Only a failure with modems still remaining can prompt; the last modem's
                    ' failure sets k False directly.
                    If i < .ListItems.Count Then
                        If Not Asked Then
                            If (MsgBox1(LG(831), MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") = MsgBoxResult.Yes) Then
                                CancelRequest = True
                                k = False
                                Exit For
                            End If
                            Asked = True
                        End If
                    Else
                        k = False
                    End If
                End If
            Next i
            ' Runs after normal completion and after Exit For, so the modem list is cleared in
            ' both cases.
            .Clear(False)
            Prog_ModemDevices = k
        End With
    End Function

    ''' <summary>
    ''' Final status pass over xdevice(1..TaggedDevices): every "done" entry is turned back into
    ''' "ok", and the result is True when at least one entry is "ok" or "done". Entries marked
    ''' "error" or anything else stay as they are. With DbError True nothing is changed and False is
    ''' returned. Example: "ok", "error", "done" becomes "ok", "error", "ok" and returns True; all
    ''' "error", or TaggedDevices = 0, returns False.
    ''' </summary>
    Private Function Check_Device_Ok(ByVal DbError As Boolean) As Boolean
        Dim allok As Boolean
        Dim i As Integer

        If Not DbError Then
            For i = 1 To TaggedDevices
                Select Case xdevice(i).DeviceTypDesc
                    '--- done ?
                    Case "done"
                        xdevice(i).DeviceTypDesc = "ok"
                        allok = True
                    Case "ok"
                        allok = True
                End Select
            Next i
            Check_Device_Ok = allok
        End If

    End Function
    ''' <summary>
    ''' Counts tagged devices whose type is "47", using DeviceTyp2 and falling back to DeviceTyp
    ''' when DeviceTyp2 is blank. The parameter hides the field of the same name, so the count
    ''' covers exactly the number passed in.
    ''' </summary>
    Private Function ELSProDevicesInTaggedDevices(ByVal TaggedDevices As Integer) As Integer
        '--- determines the count of ELS Pro devices of TaggedDevices
        Dim i As Integer, xDeviceTyp As String
        Dim tmpCOUNT As Integer

        For i = 1 To TaggedDevices
            xDeviceTyp = xdevice(i).DeviceTyp2.Value
            If Trim(xDeviceTyp) = "" Then xDeviceTyp = xdevice(i).DeviceTyp.Value
            '------------------------------------------------------------------------------------------
            '--- ELS Pro devices in Taggeddevices ?
            '------------------------------------------------------------------------------------------
            Select Case xDeviceTyp
                '------------------------------------------------------------------------------------------
                '--- DTypes: els Pro
                '------------------------------------------------------------------------------------------
                Case "47"
                    tmpCOUNT = tmpCOUNT + 1
            End Select
        Next i
        ELSProDevicesInTaggedDevices = tmpCOUNT
    End Function

    ''' <summary>
    ''' Programs the devices in DeviceList and returns True only on the success branch of the end
    ''' block. Get_TaggedDevices loads xdevice(1..TaggedDevices); a modem or handheld entry is
    ''' expanded into its assigned devices. The main loop then walks program types: D to L to K,
    ''' then C8 for area or new-standard handhelds or S1 otherwise; C8 to S1 on a handheld or H
    ''' otherwise; S1 to S2 to H to F, and F ends the loop. Each pass runs its step only when
    ''' progselF.chkSelect(MaxCount - 1) is checked, prepares data, sends StepCount rounds to every
    ''' "ok" device, and marks failures "error". Every later exit runs through Rollback_Data.
    ''' </summary>
    Private Function Prog_TaggedDevices(ByVal DeviceList As String) As Boolean
        '------------------------------------------------------------------------------------------------------
        '--- funktion        : programmiert Terminals
        '--- parameter       : von einer lvX gelesene Geräteliste (tagged devices)
        '------------------------------------------------------------------------------------------------------
        Dim ProgTypEx As String
        ' MaxCount is one more than the progselF.chkSelect index that gates the current ProgTyp.
        ' StepCount is the number of send rounds the current step needs, k the round being sent,
        ' and DoneSteps out of TotalSteps drives the percentage on pbProgdev.
        Dim i, k, n, MaxCount, StepCount, CountPercent, DevicePercent, DoneSteps, TotalSteps As Integer
        ' ProgFlag holds the handheld firmware value compared against 28 and 55; KeyStep is the
        ' number of keys sent per round in step F; StartupDevice is the last device whose
        ' first-phase send succeeded.
        Dim ProgFlag, KeyCount, KeyStep, SendStep, StartupDevice, nMaxCount As Integer
        Dim OkDevices, ZuoDevices, SavedDevices, HolidayCount, TotalKeys As Integer
        ' IncludedMifare and IncludedMifareOnly describe the non-handheld list; IsELS_BM_F records
        ' that chkSelect(6) started the run at step D; LogoutDone stops the logout pass from
        ' running twice.
        Dim IncludedMifare, IncludedMifareOnly, LogoutDone, IsELS_BM_F As Boolean
        ' dx holds the result of the most recent Send_DomCom and is checked after every step;
        ' solved records that some database change was made, so the end block commits.
        Dim solved, DbError, NotSuccessfull, StepActive, dx As Boolean
        ' Handle70 and IsELS_BM classify the handheld by type; TimeChanged and DateFormatChanged
        ' record that this routine forced chkSelect(3) or chkSelect(4) on.
        Dim IsELS_BM, Handle70, NewPto, TimeChanged, DateFormatChanged As Boolean
        Dim xIsHandheld, xIsModem As Boolean
        Dim ProgTyp, FunctionKeyMsg, StatusMsgOwn, ChooseMsg, xxDev, s As String
        Dim StatusMsg As String = ""
        ' Passed by reference to every Send_DomCom call, so whatever one call leaves in it is
        ' handed to the next.
        Dim DxColonString As String
        Dim IP_Adresse, IP_Port, JOB_DeviceTyp, JOB_DeviceTyp2, JOB_DeviceSNr, DeviceDesc As String
        Dim xDeviceTyp, xDeviceTyp2 As String
        ' For a modem or handheld this is a copy of xdevice(1); it is written back to xdevice(1)
        ' once the handheld's assigned devices have been handled.
        Dim curDevice As DeviceType

        '--- initialize current device
        curDevice.Initialize()
        '--- initialize variables
        CancelRequest = False
        ' Cleared here so that a failure from an earlier run, for example a previous modem in
        ' DialAndProg, is not carried into this one.
        ProgErr = False
        ProgTyp = "" : ProgTypEx = "" : DxColonString = ""

        '----------------------------------------
        '--- define taggeddevices
        '----------------------------------------
        TaggedDevices = 0
        ' Loads xdevice and sets TaggedDevices, IsHandheld and IsModem from the list. A database
        ' error here returns False at once, before the Rollback_Data block.
        Get_TaggedDevices(DeviceList, TaggedDevices, IsHandheld, IsModem, DbError, False)
        If DbError Then Exit Function

        '--- no devices ? RETURN
        If TaggedDevices = 0 Then
            ' An empty list shows LG(609) and returns False; there is nothing to roll back yet.
            MsgBox1(LG(609), vbInformation, "")
            Exit Function
        End If

        '--- Modem programmieren (pseudo)
        If IsModem Then
            ' Modem case: the first entry is the modem, and Get_ZuodevDevicesOrAreas replaces the
            ' list with its assigned devices.
            curDevice = xdevice(1)
            '--- alle H-Tel devices suchen
            Get_ZuodevDevicesOrAreas(False, curDevice, 0, TaggedDevices, DbError)
            ' With DbError set, the end block rolls back; an empty assigned list also goes to the
            ' end block.
            If DbError Or TaggedDevices = 0 Then GoTo Rollback_Data
            '--- choose devices
            StatusMsgOwn = LG(322)
            ChooseMsg = using1S(LG(612), curDevice.DeviceDesc)
            ' A non-zero result from ChooseDevices_lv continues at next_step1, which also skips
            ' the IP copy below; a zero result counts as a user cancel.
            If ChooseDevices_lv(TaggedDevices, 6110, StatusMsgOwn, ChooseMsg, -1, 0, True) <> 0 Then GoTo next_step1
            CancelRequest = True
            GoTo Rollback_Data

        End If

        ' While DialAndProg has a modem connection open and modemconnectF is active, every tagged
        ' device takes the modem's IP address and port, so all later Send_DomCom calls go through
        ' that connection.
        If Not IsHandheld Then
            If ModemProgIsActive And modemconnectF_active Then
                modemconnectF.Get_Modem_IP_Data(curDevice.IP_Adresse, curDevice.IP_Port)
                For i = 1 To TaggedDevices
                    xdevice(i).IP_Adresse = curDevice.IP_Adresse
                    xdevice(i).IP_Port = curDevice.IP_Port
                Next i
            End If
        End If

' Reached from the modem choice and from the normal path; from here on the list in xdevice is
' final for non-handheld runs.
next_step1:
        '------------------------------------------------------------------------------
        '--- including Mifare
        '--- fillup xxDev structure
        '------------------------------------------------------------------------------
        xxDev = Build_xxDev(TaggedDevices)
        ' The Mifare and Pro counts are only taken for non-handheld lists; for a handheld both
        ' Mifare flags stay False.
        If Not IsHandheld Then
            '------------------------------------------------------------------------------------------
            '--- Mifare devices in Taggeddevices
            '------------------------------------------------------------------------------------------
            n = MifareDevicesInTaggedDevices(TaggedDevices)
            ' For example 3 tagged devices of which 3 are Mifare sets both flags; 1 Mifare out of
            ' 3 sets only IncludedMifare. Step F uses them to decide which key counter, dalvobex
            ' or MIFARE1, is loaded.
            IncludedMifare = n > 0
            IncludedMifareOnly = IncludedMifare AndAlso TaggedDevices = n
            '------------------------------------------------------------------------------------------
            '--- Pro devices in Taggeddevices
            '------------------------------------------------------------------------------------------
            n = ELSProDevicesInTaggedDevices(TaggedDevices)
        End If

        '------------------------------------------------------------------------------
        '--- handheld :  get zuodev
        '------------------------------------------------------------------------------
        If IsHandheld Then
            ' Handheld case: the handheld itself is entry 1 and is registered with dalvobex by its
            ' hex type and serial number before anything is sent.
            curDevice = xdevice(1)
            '--- specify handheld
            dalvobex.Set_HandheldDevice(valHexStrB(curDevice.DeviceTyp.Value), valHexStrI(curDevice.DeviceSNr.Value))
            '--- define handheld types
            Handle70 = curDevice.DeviceTyp.Value = "06" Or curDevice.DeviceTyp.Value = "07"
            IsELS_BM = curDevice.DeviceTyp.Value = "08" Or curDevice.DeviceTyp.Value = "09"

            '--- warning if firmware version does not support standard or indization programming
            If progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Checked Then
                ' The firmware value is only needed when the transponder step chkSelect(5) is
                ' selected; Handle70 handhelds use the fixed value 28 without asking the device.
                If Handle70 Then
                    ProgFlag = 28
                Else
                    StatusMsg = LG(1066) + ".........."
                    SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                    ' Reads the firmware value from the handheld; if that fails, NotSuccessfull
                    ' leads the end block to call SetHhDeletedFlag for this handheld.
                    ProgFlag = Get_HandheldVersion2(curDevice, NotSuccessfull)
                    If NotSuccessfull Then GoTo Rollback_Data
                    SetLabelCaption(lblProgdevInfo, vbCrLf & "..........")
                    ' Stored on curDevice so the value survives when curDevice is written back to
                    ' xdevice(1).
                    curDevice.ProgFlag = ProgFlag

                End If
                StatusMsgOwn = LG(322)
                ' Two ways of choosing what the handheld carries: area selection with
                ' USE_AREA_ZUO, or a device list with NEW_STANDARD_PROG. With neither set,
                ' ProgTypEx stays empty and only the handheld itself is programmed.
                If USE_AREA_ZUO Then
                    If Not IsELS_BM Then
                        ' Below 28 only a warning is shown; programming carries on.
                        If ProgFlag < 28 Then
                            FunctionKeyMsg = xxDev & vbCrLf
                            FunctionKeyMsg = FunctionKeyMsg & using2S(LG(1070), "2", "8") & vbCrLf '"Firmwareversion B out of range (<B2.8)"
                            FunctionKeyMsg = FunctionKeyMsg & LG(1071)      '"Areas in stock are set to zero."
                            MsgBox1(FunctionKeyMsg, vbExclamation, "")

                        End If
                    Else
                        If ProgFlag < 55 Then
                            ' Turns the two-digit firmware value into a dotted version for the
                            ' message: 54 becomes "5" + "." + "4" = "5.4".
                            s = Mid(CStr(ProgFlag), 1, 1) + "." + Mid(CStr(ProgFlag), 2, 1)
                            FunctionKeyMsg = xxDev & vbCrLf
                            FunctionKeyMsg = FunctionKeyMsg & using1S(LG(1435), s) & vbCrLf
                            FunctionKeyMsg = FunctionKeyMsg & using2I(LG(1436), 5, 5) & Space(16) & vbCrLf & vbCrLf
                            FunctionKeyMsg = FunctionKeyMsg & LG(1437)
                            MsgBox1(FunctionKeyMsg, vbInformation, "")

                        End If
                    End If
                    ' Largest number of selected entries the handheld accepts: 200 for Handle70 or
                    ' IsELS_BM types and 125 for the others.
                    If Handle70 Then
                        nMaxCount = 200
                    ElseIf IsELS_BM Then
                        nMaxCount = 200
                    Else
                        nMaxCount = 125
                    End If
                    SetLabelCaption(lblProgdevInfo, vbCrLf & LG(1032) & " ..........")
' Target of the retry below; the user is asked again until the selection fits or is cancelled.
ask_zuo_area:
                    ' SelectAreaDevices returns the number selected and fills ProgTypEx and
                    ' TaggedDevices. A result of 0 or a database error ends the run; for example
                    ' 130 entries on a 125-limit handheld shows the limit message and asks again.
                    i = SelectAreaDevices(curDevice, ProgFlag, StatusMsgOwn, ProgTypEx, TaggedDevices, DbError)
                    If DbError Or i = 0 Then GoTo Rollback_Data
                    If i > nMaxCount Then
                        FunctionKeyMsg = LG(955) & vbCrLf
                        FunctionKeyMsg = FunctionKeyMsg & using1I(LG(954), i) & vbCrLf & vbCrLf
                        FunctionKeyMsg = FunctionKeyMsg & using1I(LG(1069), nMaxCount)
                        MsgBox1(FunctionKeyMsg, vbExclamation, "")

                        '--- goto: designation and getzuo
                        GoTo ask_zuo_area

                    End If
                    SetLabelCaption(lblProgdevInfo, vbCrLf & "..........")
                ElseIf NEW_STANDARD_PROG Then
                    '--- ask to get zuo ?
                    NewPto = (ProgFlag >= 28) Or IsELS_BM
                    ' Fills xdevice with the devices assigned to the handheld; an empty result
                    ' shows LG(369) and ends the run.
                    Get_ZuodevDevicesOrAreas(False, curDevice, 0, TaggedDevices, DbError)
                    If DbError Then GoTo Rollback_Data

                    If TaggedDevices = 0 Then
                        MsgBox1(xxDev & LG(369), vbInformation, "")
                        GoTo Rollback_Data
                    End If

                    ' With firmware 28 or above, or a BM type, the user picks among the assigned
                    ' devices; older firmware takes them all as loaded.
                    If NewPto Then
                        ChooseMsg = using1S(LG(612), curDevice.DeviceDesc)
                        If ChooseDevices_lv(TaggedDevices, 6110, StatusMsgOwn, ChooseMsg, -1, 0, True) = 0 Then GoTo Rollback_Data
                    End If
                    ' Builds ProgTypEx as the comma-separated DeviceNr values of the "ok" entries,
                    ' for example "12,15,20"; steps S1 and H later reload or describe devices from
                    ' this list.
                    For i = 1 To TaggedDevices
                        If xdevice(i).DeviceTypDesc = "ok" Then
                            If ProgTypEx = "" Then
                                ProgTypEx = CStr(xdevice(i).DeviceNr)
                            Else
                                ProgTypEx = ProgTypEx & "," & CStr(xdevice(i).DeviceNr)
                            End If
                        End If
                    Next i
                    ' Remembered for the end block, where with NEW_STANDARD_PROG the ZU data is
                    ' deleted in full only when every assigned device succeeded.
                    ZuoDevices = TaggedDevices
                End If

            End If
            '--- restore selected Ids
            xdevice(1) = curDevice
            ' From here on the handheld is the only list entry; the assigned devices are kept only
            ' in ProgTypEx until step H reloads them.
            TaggedDevices = 1
        End If
        ' Set True so that the dx check after each step passes when a step sends nothing.
        dx = True

        '-------------------------------------------------------------------------------------------------------------------------------
        '--- shoot and create progtypes !!!
        '-------------------------------------------------------------------------------------------------------------------------------
        MousePointer = 13       '--- working cursor
        '--- include handheld commands ?
        If IsHandheld Then
            ' A handheld transponder run forces the time (3) and date format (4) checkboxes on, so
            ' that steps S1 and S2 run as well; the flags record this and change the messages and
            ' arguments of those steps. The checkboxes on progselF stay changed after this form
            ' closes.
            If progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Checked Then
                '--- set time
                If progselF.chkSelect(3).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                    TimeChanged = True
                    progselF.chkSelect(3).CheckState = System.Windows.Forms.CheckState.Checked
                End If
                '--- update dataformat if changed
                If progselF.chkSelect(4).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                    DateFormatChanged = True
                    progselF.chkSelect(4).CheckState = System.Windows.Forms.CheckState.Checked
                End If
            End If
        End If

        '--- set process
        If progselF.chkSelect(6).CheckState = System.Windows.Forms.CheckState.Checked Then
            ' chkSelect(6) starts the run at step D; IsELS_BM_F also makes step H run
            ' Config_PDA_SPSData for a handheld.
            IsELS_BM_F = True
            ' MaxCount 1 means step D is gated by chkSelect(0).
            MaxCount = 1
            '--- parallel to calendar
            ProgTyp = "D"
        ElseIf progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Checked Then
            '--- sequence:
            '--- Feiertage/Kalender(icprog-D-L)    '-K
            '--- Zeitzonen(icprog-L)               '-L
            '--- Personen(icprog-F)                '-F
            '--- Handheld:
            '--- Desription(icprog-DN)             '-S1
            '--- Stamm(icprog-SN)                  '-S2
            '--- Daten(icprog-EA)                  '-C8
            '--- Datenstamm(icprog-IR)             '-H

            '--- when Handheld ?
            If IsHandheld Then
                '--- Areas or zuo-list ?
                If USE_AREA_ZUO Or NEW_STANDARD_PROG Then
                    '--- set process number
                    MaxCount = 6
                    ' Area or new-standard handhelds start with the transponder table step C8,
                    ' gated by chkSelect(5).
                    ProgTyp = "C8"
                Else
                    MaxCount = 4
                    ' Other handhelds start with the description step S1, gated by chkSelect(3).
                    ProgTyp = "S1"
                End If
            Else
                '--- set process number
                MaxCount = 6
                ' Non-handheld transponder runs start at step H, gated by chkSelect(5) like F
                ' after it.
                ProgTyp = "H"
            End If
        End If

        '-------------------------------------------------------------------------------------------------------------------------------
        '--- start process
        '-------------------------------------------------------------------------------------------------------------------------------
        Do
            ' Gate for the current step. The indices line up as D 0, L 1, K 2, S1 3, S2 4, and C8,
            ' H and F 5. An unchecked step still passes through the transition code at the end of
            ' the loop.
            StepActive = progselF.chkSelect(MaxCount - 1).CheckState = System.Windows.Forms.CheckState.Checked
            If Not StepActive Then
                ' No send rounds for a skipped step; the round block below is bypassed.
                StepCount = 0           '--- set prog interval
            Else
                pbProgdev.Value = 0
                ' Short pause after resetting the bar before the step's preparation starts.
                pause(100)
                '-------------------------------------------------------------------------------------------------------
                '--- next prog segment
                '-------------------------------------------------------------------------------------------------------
                Select Case ProgTyp
                    'Calendar programming
                    Case "D"
                        StatusMsg = LG(353) & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                        ' One send round when Prepare_Sommerzeit succeeds, none otherwise.
                        If Prepare_Sommerzeit() Then
                            StepCount = 1
                        Else
                            StepCount = 0
                        End If

                        'Zeitzonen
                    Case "L"
                        StatusMsg = LG(354) & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                        ' Prepare_Zeitzonen sets StepCount by reference. With Mifare devices
                        ' included, day plans are then built for every list entry, and any failure
                        ' rolls back with ProgErr.
                        Prepare_Zeitzonen(IsHandheld, IncludedMifare, IncludedMifareOnly, StepCount)
                        If Not IncludedMifare Then Exit Select
                        '--- progtimezones devicewise cause SPP build individually for each device
                        For i = 1 To TaggedDevices
                            If Not Mifare_ProgDayPlans(i) Then
                                ProgErr = True
                                GoTo Rollback_Data
                            End If
                        Next i

                        'Feiertage
                    Case "K"
                        StatusMsg = LG(355) & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                        '--- Prepare holidays
                        If IsHandheld Then
                            ' A handheld's holidays are prepared once from its own calendar here;
                            ' non-handheld devices get theirs prepared per device inside the round
                            ' loop.
                            Prepare_Feiertage(curDevice.FTagKalenderNr, HolidayCount)
                        End If
                        ' One send round for the holiday step.
                        StepCount = 1

                        '--- Bezeichnung (HH-DescList)
                    Case "S1"
                        ' TimeChanged chooses LG(67) over LG(336) and is passed on to
                        ' Prepare_DeviceDesc.
                        If TimeChanged Then
                            StatusMsg = LG(67)
                        Else
                            StatusMsg = LG(336)
                        End If
                        StatusMsg = StatusMsg & " .........." & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                        '--- are SPS configured only ?
                        If USE_AREA_ZUO Or NEW_STANDARD_PROG Then
                            ' Area or new-standard handhelds describe the devices listed in
                            ' ProgTypEx; the others send the handheld's own description. StepCount
                            ' comes back by reference.
                            Prepare_DeviceDesc(ProgTypEx, False, TimeChanged, IsELS_BM, StepCount)
                        Else
                            '--- send devicedesc to the device
                            Prepare_DeviceDesc(curDevice.DeviceNr, True, TimeChanged, IsELS_BM, StepCount)
                        End If

                        '--- Table transponder
                    Case "S2"
                        ' DateFormatChanged chooses LG(1008) over LG(337) and is passed on to
                        ' Prepare_TrspndrDesc.
                        If DateFormatChanged Then
                            StatusMsg = LG(1008)
                        Else
                            StatusMsg = LG(337)
                        End If
                        StatusMsg = StatusMsg & " .........." & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                        ' Wait cursor and a disabled cancel button while the transponder
                        ' description is prepared; both are restored after a successful
                        ' preparation.
                        MousePointer = 11
                        cmdEsc.Enabled = False
                        System.Windows.Forms.Application.DoEvents()

                        ' Area or new-standard handhelds pass ProgTypEx; the others pass an empty
                        ' list. A False result from either call sets ProgErr and rolls back.
                        If USE_AREA_ZUO Or NEW_STANDARD_PROG Then
                            If Not Prepare_TrspndrDesc(curDevice.DeviceNr, curDevice.DeviceDesc, ProgTypEx, 0, DateFormatChanged, StepCount) Then
                                ProgErr = True
                                GoTo Rollback_Data
                            End If
                        Else
                            If Not Prepare_TrspndrDesc(curDevice.DeviceNr, curDevice.DeviceDesc, "", 0, DateFormatChanged, StepCount) Then
                                ProgErr = True
                                GoTo Rollback_Data
                            End If
                        End If
                        ' Back to the AppStarting cursor and focus on cmdEsc so Esc works again.
                        MousePointer = 13           '--- working cursor
                        cmdEsc.Enabled = True
                        xSetFocus(cmdEsc, False)
                        System.Windows.Forms.Application.DoEvents()
                    ' Transponder table step for handhelds.
                    Case "C8"
                        If DateFormatChanged Then
                            StatusMsg = LG(613)
                        Else
                            StatusMsg = LG(243)
                        End If
                        ' Either transponder mode adds the LG(1371) text to the message through
                        ' Format2.
                        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
                            StatusMsg = Format2(StatusMsg, LG(1371))
                        End If
                        StatusMsg = StatusMsg & " .........." & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                        ' EPROM address 1 is set before the buffer. Types "04", "05", "08" and
                        ' "09" start with buffer "02" and need two rounds, and the second round
                        ' switches the buffer to "01"; all other types send "01" in a single
                        ' round.
                        dalvobex.Set_EpromAddr(1, -1)
                        '-----------------------------------------------------------------------------------
                        '--- analytic required modus for all devices
                        '-----------------------------------------------------------------------------------
                        If curDevice.DeviceTyp.Value = "04" Or curDevice.DeviceTyp.Value = "05" Or curDevice.DeviceTyp.Value = "08" Or curDevice.DeviceTyp.Value = "09" Then
                            dalvobex.Set_EpromHexBuf("02")
                            StepCount = 2
                        Else
                            dalvobex.Set_EpromHexBuf("01")
                            StepCount = 1
                        End If

                        '-----------------------------------------------------------------------------------
                        '--- HH: get zuo-list
                    Case "H"
                        ' Step H: for a handheld it reloads or chooses the assigned devices and
                        ' configures them; otherwise it logs out each device once.
                        SetLabelCaption(lblProgdevInfo, vbCrLf & "..........")
                        If IsHandheld Then
                            '--- include areas, but not get prog data from area devices
                            If USE_AREA_ZUO Or NEW_STANDARD_PROG Then
                                ' Area or new-standard handhelds reload xdevice from the DeviceNr
                                ' list in ProgTypEx; StepCount 0 means step H sends no rounds of
                                ' its own.
                                TaggedDevices = 0
                                Get_TaggedDevices(ProgTypEx, TaggedDevices, xIsHandheld, xIsModem, DbError, True)
                                If DbError Then GoTo Rollback_Data
                                StepCount = 0
                            Else
                                ' Other handhelds fetch their assigned devices. If there are none
                                ' or the user declines the choice, ProgTyp becomes "F" with
                                ' StepCount 0; since "F" has no transition branch, the main loop
                                ' then ends after this pass.
                                Get_ZuodevDevicesOrAreas(False, curDevice, 0, TaggedDevices, DbError)
                                If DbError Then GoTo Rollback_Data
                                If TaggedDevices = 0 Then
                                    ProgTyp = "F"
                                    StepCount = 0
                                Else
                                    StatusMsgOwn = LG(322)
                                    ChooseMsg = using1S(LG(612), curDevice.DeviceDesc)
                                    If ChooseDevices_lv(TaggedDevices, 6110, StatusMsgOwn, ChooseMsg, -1, 0, True) = 0 Then
                                        ProgTyp = "F"
                                        StepCount = 0
                                    Else
                                        StepCount = 1
                                    End If

                                End If
                            End If

                            ' Runs only when chkSelect(6) started the run; a cancel or no device
                            ' left "ok" stops the run before the button data.
                            If IsELS_BM_F Then
                                If IsHandheld Then
                                    Config_PDA_SPSData(curDevice, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                End If
                                If CancelRequest Then GoTo Rollback_Data
                                If Not Check_Device_Ok(DbError) Then
                                    ProgErr = True
                                    GoTo Rollback_Data
                                End If

                            End If

                            If IsHandheld Then
                                ' Button data is configured for every handheld; the list must
                                ' still contain an "ok" or "done" device afterwards, otherwise the
                                ' run rolls back with ProgErr.
                                Config_PDA_BUTData(curDevice, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                            End If
                            If CancelRequest Then GoTo Rollback_Data

                            ' A handheld skips the logout pass and goes straight to the holiday
                            ' message check.
                            If Check_Device_Ok(DbError) Then GoTo Not_Mifare_Exit
                            ProgErr = True
                            GoTo Rollback_Data
                        End If

                        ' Non-handheld: each "ok" device is logged out once per run, and step D
                        ' sets LogoutDone too. A cancel stops the pass and rolls back.
                        If Not LogoutDone Then
                            For i = 1 To TaggedDevices
                                If xdevice(i).DeviceTypDesc = "ok" Then
                                    Send_Logout(i, TaggedDevices, lblProgdevInfo, pbProgdev)
                                    If CancelRequest Then Exit For
                                End If
                            Next i

                            If CancelRequest Then GoTo Rollback_Data
                            If Not Check_Device_Ok(DbError) Then
                                ProgErr = True
                                GoTo Rollback_Data
                            End If
                            LogoutDone = True
                        End If
                        ' Non-handheld step H always sends one round.
                        StepCount = 1
' Handheld paths reach this label with StepCount 0 or 1; only a value of 1 changes the status
' text, to LG(613).
Not_Mifare_Exit:
                        '--- are there ok terminals to be programmed with holidays dates ?
                        If StepCount <> 1 Then Exit Select

                        '--- Feiertage eintragen
                        StatusMsg = LG(613)
                        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
                            StatusMsg = Format2(StatusMsg, LG(1371))
                        End If
                        StatusMsg = StatusMsg & " .........." & vbCrLf & LG(611)
                        SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)

                    Case "F"
                        ' Step F with no devices sends nothing.
                        If TaggedDevices = 0 Then
                            StepCount = 0
                        Else
                            If IsHandheld Then
                                StatusMsg = LG(614)
                            Else
                                StatusMsg = LG(615)
                            End If
                            If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
                                StatusMsg = Format2(StatusMsg, LG(1371))
                            End If
                            StatusMsg = StatusMsg & " .........." & vbCrLf & LG(611)
                            SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                            '--- if handheld, count what we do
                            StepCount = 0
                            '--- use progbar to draw on
                            pbProgdev.Value = 0
                            ' The bar shows preparation progress per device here and is reset
                            ' again before the send rounds.
                            pbProgdev.Maximum = 100
                            CountPercent = 0
                            pause(100)
                            '-----------------------------------------------------------------------------
                            '--- set device and key counters
                            '-----------------------------------------------------------------------------
                            dalvobex.DeviceCount = TaggedDevices
                            ' Key total from Get_Count on quadalin.Stamms plus 10; it feeds the
                            ' key counters of dalvobex and MIFARE1.
                            TotalKeys = Get_Count("quadalin.Stamms", "", MAX_PERSON, DbError) + 10
                            If DbError Then GoTo Rollback_Data
                            ' A Mifare-only list zeroes dalvobex's counters and loads MIFARE1's; a
                            ' mixed list loads both.
                            If IncludedMifareOnly Then
                                dalvobex.DeviceCount = 0
                                dalvobex.KeyCount = 0
                            Else
                                dalvobex.DeviceCount = TaggedDevices
                                dalvobex.KeyCount = TotalKeys
                            End If
                            If IncludedMifare Then
                                MIFARE1.DeviceCount = TaggedDevices
                                MIFARE1.KeyCount = TotalKeys
                            Else
                                MIFARE1.DeviceCount = 0
                                MIFARE1.KeyCount = 0
                            End If

                            '--- zuo devices
                            For i = 1 To TaggedDevices
                                If xdevice(i).DeviceTypDesc = "ok" Then
                                    ' Prepare_DeviceTransponder returns the rounds this device
                                    ' needs in k, and StepCount keeps the maximum over the "ok"
                                    ' devices: devices needing 3, 7 and 5 rounds give StepCount 7.
                                    Prepare_DeviceTransponder(IsELS_BM, i, xdevice(i).DeviceNr, 0, k)
                                    If StepCount < k Then StepCount = k
                                End If
                                '--- set percent value
                                DevicePercent = i * 100 \ TaggedDevices
                                If DevicePercent <> CountPercent Then
                                    CountPercent = DevicePercent
                                    If CountPercent <= pbProgdev.Maximum Then
                                        pbProgdev.Value = CountPercent
                                        System.Windows.Forms.Application.DoEvents()
                                    End If
                                End If
                                ' A cancel during preparation rolls back at once.
                                If CancelRequest Then GoTo Rollback_Data
                            Next i
                            ' At least one round is sent even when no device reported a need.
                            If StepCount = 0 Then StepCount = 1
                        End If
                End Select
            End If
            ' Send rounds for the current step; StepCount 0 skips this whole block.
            If StepCount <> 0 Then
                '-------------------------------------------------------------------------------------------------------
                pbProgdev.Value = 0
                pbProgdev.Maximum = 100
                CountPercent = 0
                DoneSteps = 0
                ' Denominator for the bar: "ok" devices times rounds. For example 4 devices and 7
                ' rounds give 28, so 7 sends show 25 percent.
                TotalSteps = Get_Ok_Devices(TaggedDevices) * StepCount
                ' Starts the counter that the Do Until xTimer3(0, 2) loop after the rounds waits
                ' on.
                xTimer3(800, 1)         'activate dc internal counter
                ' k is the round number; the Do ... Loop While form runs at least one round and
                ' stops once k reaches StepCount.
                k = 0
                Do
                    k = k + 1
                    StepActive = False
                    StartupDevice = 0

                    ' A handheld has no first phase; all of its sends happen in the second phase
                    ' through the handheld's own address.
                    If IsHandheld Then
                        StepActive = True
                    Else
                        ' First phase: each "ok" device gets Send_DomCom with step argument 1 for
                        ' round k; the second phase below sends with step argument 2.
                        For i = 1 To TaggedDevices

                            '--- not included mifare
                            IP_Adresse = xdevice(i).IP_Adresse
                            IP_Port = xdevice(i).IP_Port
                            JOB_DeviceTyp = xdevice(i).DeviceTyp.Value
                            JOB_DeviceTyp2 = xdevice(i).DeviceTyp2.Value
                            JOB_DeviceSNr = xdevice(i).DeviceSNr.Value
                            DeviceDesc = xdevice(i).DeviceDesc

                            If xdevice(i).DeviceTypDesc = "ok" Then
                                Select Case ProgTyp
                                    ' In step K, device types "11" to "14" get their own holiday
                                    ' calendar prepared before the send.
                                    Case "K"
                                        '--- if ELS device then prepare holidays
                                        If JOB_DeviceTyp = "11" OrElse JOB_DeviceTyp = "12" OrElse _
                                           JOB_DeviceTyp = "13" OrElse JOB_DeviceTyp = "14" Then
                                            Prepare_Feiertage(xdevice(i).FTagKalenderNr, HolidayCount)
                                        End If

                                        '-----------------------------------------------------------------------------------
                                        '--- TW
                                        '-----------------------------------------------------------------------------------
                                    Case "F"
                                        ' Selects the device on the matching key counter and reads
                                        ' how many keys it must receive.
                                        If IsMifareDevice(JOB_DeviceTyp2, True) Then
                                            '--- set mifare keycounter
                                            MIFARE1.KeyDevice = i
                                            KeyCount = MIFARE1.DeviceKeyCount
                                        Else
                                            '--- set dc keycounter
                                            dalvobex.KeyDevice = i
                                            KeyCount = dalvobex.DeviceKeyCount
                                        End If
                                        ' Keys sent per round by DeviceTyp2: 20 for "3C", 10 for
                                        ' "16" and for any type not listed, 5 for the other listed
                                        ' types.
                                        Select Case JOB_DeviceTyp2         'ELS Pro / TW Counter1

                                            '------------------------------------------------------------------------------------------
                                            '--- DTypes: els Pro
                                            '------------------------------------------------------------------------------------------
                                            Case "15"       'ELS Pro Last.-Nr.
                                                KeyStep = 5             '--- set const
                                            Case "16"       'ELS Pro Manuell
                                                KeyStep = 10            '--- set const

                                                '------------------------------------------------------------------------------------------
                                                '--- DTypes: els 0785
                                                '------------------------------------------------------------------------------------------
                                            Case "21", "22" 'ELS Term, ELS/TW Term
                                                KeyStep = 5             '--- set const

                                                '------------------------------------------------------------------------------------------
                                                '--- DTypes: els 0785 Modem / els 0385/1682 / els 0788
                                                '------------------------------------------------------------------------------------------
                                            Case "32", "34", "36", "3E", "3F"
                                                KeyStep = 5             '--- set const
                                            Case "3C"       'ELS Key Term ACM 3C AES
                                                KeyStep = 20            '--- set const

                                                '------------------------------------------------------------------------------------------
                                                '--- DTypes: els 0803 (ELS Plafomdevices / MFS / All Mifare Devices)
                                                '------------------------------------------------------------------------------------------
                                            Case "40", "41", "47", "49", "4B", "4D", "4F"
                                                KeyStep = 5             '--- set const

                                            Case Else       'ELS
                                                KeyStep = 10            '--- set const
                                        End Select
                                        '--- set step with respect to prog modus
                                        If KeyCount \ KeyStep + CBoolToAbsI(KeyCount Mod KeyStep <> 0) < k Then
                                            If k < StepCount Then
                                                '--- update percent value
                                                DoneSteps = DoneSteps + (StepCount - k)
                                                DevicePercent = DoneSteps * 100 \ TotalSteps
                                                If DevicePercent <> CountPercent Then
                                                    CountPercent = DevicePercent
                                                    If CountPercent <= pbProgdev.Maximum Then
                                                        pbProgdev.Value = CountPercent
                                                    End If
                                                End If
                                            End If
                                            '--- set done flag
                                            xdevice(i).DeviceTypDesc = "done"
                                            '--- set label info text
                                            xxDev = Build_xxDev(TaggedDevices)
                                            ' The rebuilt header shows the device's new status on
                                            ' the label.
                                            SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                                            System.Windows.Forms.Application.DoEvents()
                                            ' Skips the send for a device that already has all its
                                            ' keys.
                                            Continue For
                                        End If
                                End Select

                                '--- send DOMCOM to device
                                StepActive = True
                                ' Each send counts as one step toward TotalSteps.
                                DoneSteps = DoneSteps + 1
                                '--- update percent value
                                DevicePercent = DoneSteps * 100 \ TotalSteps

                                If DevicePercent <> CountPercent Then
                                    CountPercent = DevicePercent
                                    If CountPercent <= pbProgdev.Maximum Then
                                        pbProgdev.Value = CountPercent
                                    End If
                                End If

                                ' First-phase send. On success, StartupDevice holds the index of
                                ' the latest successful device and is passed to Do_WaitData;
                                ' IPDeviceIncluded becomes True once a successful device has an IP
                                ' address.
                                dx = Send_DomCom(IP_Adresse, IP_Port, JOB_DeviceTyp, JOB_DeviceSNr, DeviceDesc, ProgTyp, k, 1, IsHandheld, DxColonString)
                                If dx Then
                                    StartupDevice = i

                                    '--- all done
                                    xdevice(i).Step1Done = True

                                    '--- hybride Device ?
                                    If Not IPDeviceIncluded Then IPDeviceIncluded = IP_Adresse <> ""
                                End If
                                ' A cancel is handled before the failure marking below.
                                If CancelRequest Then GoTo Rollback_Data
                                If Not dx Then
                                    ProgErr = True
                                    '--- display DC message failure on screen
                                    xdevice(i).DeviceTypDesc = "error"
                                    xxDev = Build_xxDev(TaggedDevices)
                                    SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                                    System.Windows.Forms.Application.DoEvents()
                                End If

                            End If
                        Next i
                    End If

                    ' The second phase runs when any device was sent to in the first phase, and
                    ' always for a handheld.
                    If StepActive Then
                        '-----------------------------------------------------------------------------------------
                        '--- all devices done this step ?
                        If Not IsHandheld Then Do_WaitData(ProgTyp, StartupDevice)

                        ' Second phase over the same list; device fields are re-read because the
                        ' first phase may have changed statuses.
                        For i = 1 To TaggedDevices
                            IP_Adresse = xdevice(i).IP_Adresse
                            IP_Port = xdevice(i).IP_Port
                            JOB_DeviceTyp = xdevice(i).DeviceTyp.Value
                            JOB_DeviceTyp2 = xdevice(i).DeviceTyp2.Value
                            JOB_DeviceSNr = xdevice(i).DeviceSNr.Value
                            DeviceDesc = xdevice(i).DeviceDesc

                            '--- selct okay devices
                            If xdevice(i).DeviceTypDesc = "ok" Then
                                ' A handheld counts one step per device here, since it had no
                                ' first phase.
                                If IsHandheld Then

                                    '--------------------------------------------------------------------
                                    '--- set percentage of operation
                                    DoneSteps = DoneSteps + 1
                                    DevicePercent = DoneSteps * 100 \ TotalSteps
                                    If DevicePercent <> CountPercent Then
                                        CountPercent = DevicePercent
                                        If CountPercent <= pbProgdev.Maximum Then
                                            pbProgdev.Value = CountPercent
                                        End If
                                    End If
                                    '--- set label info text
                                    If ProgTyp = "F" Then

                                        ' In step F the label shows LeserName for the device being
                                        ' sent and the LG(615) text.
                                        xxDev = LeserName(xdevice(i).DeviceNr, xdevice(i).LeserNr, DeviceDesc, JOB_DeviceTyp) + vbCrLf
                                        StatusMsg = LG(615) & " .........."
                                        SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                                        System.Windows.Forms.Application.DoEvents()
                                        '--- Determine keycount for handheld progtyp = "F"
                                        dalvobex.KeyDevice = i
                                        KeyCount = dalvobex.DeviceKeyCount
                                        ' Handheld key steps: 20 for every listed type, and for
                                        ' unlisted types 20 on BM handhelds and 10 otherwise.
                                        Select Case JOB_DeviceTyp2         'ELS Pro / TW Counter1
                                            '------------------------------------------------------------------------------------------
                                            '--- DTypes: els Pro
                                            '------------------------------------------------------------------------------------------
                                            Case "15"       'ELS Pro Last.-Nr.
                                                KeyStep = 20            '--- set const
                                            Case "16"       'ELS Pro Manuell
                                                KeyStep = 20            '--- set const

                                                '------------------------------------------------------------------------------------------
                                                '--- DTypes: els 0785
                                                '------------------------------------------------------------------------------------------
                                            Case "21", "22" 'ELS Term, ELS/TW Term
                                                KeyStep = 20            '--- set const

                                                '------------------------------------------------------------------------------------------
                                                '--- DTypes: els 0785 Modem / els 0385/1682
                                                '------------------------------------------------------------------------------------------
                                            Case "32", "34", "36"
                                                KeyStep = 20            '--- set const

                                                '------------------------------------------------------------------------------------------
                                                '--- DTypes: els 0788 (ELS_Mifare Devices) / els Plomdevices / MFS
                                                '------------------------------------------------------------------------------------------
                                            Case "40", "41", "47", "49", "4B", "4D", "4F"
                                                KeyStep = 20            '--- set const

                                            Case Else       'ELS
                                                If IsELS_BM Then
                                                    KeyStep = 20        '--- set const
                                                Else
                                                    KeyStep = 10        '--- set const
                                                End If
                                        End Select
                                        '--- set step with respect to prog modus
                                        If KeyCount \ KeyStep + CBoolToAbsI(KeyCount Mod KeyStep <> 0) < k Then
                                            If k < StepCount Then
                                                DoneSteps = DoneSteps + (StepCount - k)
                                                DevicePercent = DoneSteps * 100 \ TotalSteps
                                                If DevicePercent <> CountPercent Then
                                                    CountPercent = DevicePercent
                                                    If CountPercent <= pbProgdev.Maximum Then
                                                        pbProgdev.Value = CountPercent
                                                    End If
                                                End If
                                            End If
                                            '--- set done flag
                                            xdevice(i).DeviceTypDesc = "done"
                                            Continue For
                                        End If
                                    End If
                                    ' Step argument 0 for handheld sends and 2 for the second
                                    ' phase of the other devices.
                                    SendStep = 0

                                Else

                                    '--- if kalender prog, prepare holidays depending on Mifare
                                    If ProgTyp = "D" Then
                                        '--- set flag for icprog-UE
                                        If IncludedMifare Then
                                            ' Step D with Mifare devices sends the time zone
                                            ' information per device; any failure rolls back with
                                            ' ProgErr.
                                            If Not Mifare_ProgTimezoneInfo(xdevice(i), DbError) Then
                                                ProgErr = True
                                                GoTo Rollback_Data
                                            End If
                                        End If
                                    End If

                                    '--- holiday / Kalender programming requires also default holidays
                                    If ProgTyp = "K" Then
                                        ' In step K the listed types get their own holiday
                                        ' calendar prepared. Any other type is handled only if it
                                        ' is a Mifare device: its holidays are deleted first and
                                        ' then prepared, and a failed delete rolls back.
                                        Select Case JOB_DeviceTyp2

                                            Case "15", "16", "18", "21", "22", "32", "34", "36", _
                                                "3C", "3E", "3F", _
                                                "40", "41", "47", "49", "4B", "4D", "4F"
                                                Prepare_Feiertage(xdevice(i).FTagKalenderNr, HolidayCount)
                                                '-----------------------------------------------------------------------------------
                                                '--- Delete Feiertage tolerant
                                            Case Else
                                                If IsMifareDevice(JOB_DeviceTyp2, True) Then
                                                    If Not Mifare_DeleteFeiertage(IP_Adresse, IP_Port, JOB_DeviceTyp, JOB_DeviceSNr, DeviceDesc) Then
                                                        ProgErr = True
                                                        GoTo Rollback_Data
                                                    End If
                                                    Prepare_Feiertage(xdevice(i).FTagKalenderNr, HolidayCount)
                                                End If
                                        End Select
                                    ElseIf ProgTyp = "F" Then
                                        ' In step F the key counter is pointed at this device
                                        ' before the send.
                                        If IsMifareDevice(JOB_DeviceTyp2, True) Then
                                            '--- set mifare keycounter
                                            MIFARE1.KeyDevice = i
                                        Else
                                            '--- set dc keycounter
                                            dalvobex.KeyDevice = i
                                        End If
                                    End If
                                    ' Second-phase step argument for the other devices.
                                    SendStep = 2
                                End If

                                '-------------------------------------------------------------
                                '               Transponderprogrammierung
                                '-------------------------------------------------------------
                                If ProgTyp = "C8" And k = 2 Then
                                    ' Second C8 round for the four types that start with "02": the
                                    ' buffer becomes "01" for this round.
                                    If curDevice.DeviceTyp.Value = "04" Or _
                                    curDevice.DeviceTyp.Value = "05" Or _
                                    curDevice.DeviceTyp.Value = "08" Or _
                                    curDevice.DeviceTyp.Value = "09" Then
                                        dalvobex.Set_EpromHexBuf("01")
                                    Else
                                        dalvobex.Set_EpromHexBuf("04")
                                    End If
                                End If

                                ' A handheld is reached through its own IP address and port, while
                                ' the type, serial number and description come from each list
                                ' entry.
                                If IsHandheld Then
                                    dx = Send_DomCom(curDevice.IP_Adresse, curDevice.IP_Port, xdevice(i).DeviceTyp.Value, xdevice(i).DeviceSNr.Value, xdevice(i).DeviceDesc, _
                                                   ProgTyp, k, SendStep, IsHandheld, DxColonString)
                                ElseIf JOB_DeviceTyp2 = "47" OrElse IsMifareDevice(JOB_DeviceTyp2, True) Then
                                    ' DeviceTyp2 "47" and Mifare devices retry a failed send.
                                    ' After each failure the LG(1752) question is asked; No, or
                                    ' LastDCReturnCode = -999 without asking, ends the retries,
                                    ' while Yes resends, flagged as a packet retry for Mifare
                                    ' devices.
                                    Do
                                        dx = Send_DomCom(IP_Adresse, IP_Port, JOB_DeviceTyp, JOB_DeviceSNr, DeviceDesc, ProgTyp, k, SendStep, IsHandheld, DxColonString)
                                        If dx Then
                                            ' Short pause after a successful send before the next
                                            ' device.
                                            pause(20)
                                            Exit Do
                                        End If
                                        '--- Answer yes -> Sendretry
                                        FunctionKeyMsg = LG(1752)
                                        If (LastDCReturnCode = -999) OrElse _
                                                (MsgBox1(FunctionKeyMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes) Then Exit Do

                                        If IsMifareDevice(JOB_DeviceTyp2, True) Then domcom5e.NextIsPacketRetry = True
                                    Loop
                                Else
                                    dx = Send_DomCom(IP_Adresse, IP_Port, JOB_DeviceTyp, JOB_DeviceSNr, DeviceDesc, ProgTyp, k, SendStep, IsHandheld, DxColonString)

                                End If

                                ' A cancel ends step F at the end of the current device pass by
                                ' setting k to StepCount, as long as the send succeeded or this is
                                ' a handheld. Every other step, and a failed send, rolls back.
                                If CancelRequest Then
                                    If dx Or IsHandheld Then
                                        If ProgTyp = "F" Then
                                            k = StepCount
                                        Else
                                            GoTo Rollback_Data
                                        End If
                                    Else
                                        GoTo Rollback_Data
                                    End If
                                End If
                                ' A handheld failure marks every entry "error", since all were
                                ' sent through the one handheld; otherwise only this device is
                                ' marked and the label is updated.
                                If Not dx Then
                                    ProgErr = True
                                    If IsHandheld Then
                                        For n = 1 To TaggedDevices
                                            xdevice(n).DeviceTypDesc = "error"
                                        Next n
                                    Else
                                        xdevice(i).DeviceTypDesc = "error"
                                        '--- set label info text
                                        xxDev = Build_xxDev(TaggedDevices)
                                        SetLabelCaption(lblProgdevInfo, xxDev + StatusMsg)
                                        System.Windows.Forms.Application.DoEvents()
                                    End If
                                End If

                            End If      'devicedef = ok
                        Next i          'next
                    End If
                Loop While k < StepCount

                'wait for all key openned
                Do Until xTimer3(0, 2)
                    ' Waits for the counter started by xTimer3(800, 1) while still processing
                    ' window messages.
                    DoEvents(True)
                Loop
                ' After all rounds at least one device must be "ok" or "done"; this pass also
                ' turns "done" back into "ok".
                If Not Check_Device_Ok(DbError) Then
                    ProgErr = True
                    GoTo Rollback_Data
                End If
            End If
            ' dx holds the result of the last Send_DomCom of the step, so a failure of that last
            ' send rolls back the whole run; skipped steps keep the earlier value.
            If Not dx Then
                ProgErr = True
                GoTo Rollback_Data
            End If

            ' After step D: the holiday count is cleared, each "ok" device is logged out, and the
            ' run moves to step L, gated by chkSelect(1).
            If ProgTyp = "D" Then
                dalvobex.FTagCount = 0
                For i = 1 To TaggedDevices
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        Send_Logout(i, TaggedDevices, lblProgdevInfo, pbProgdev)
                        If CancelRequest Then Exit For
                    End If
                Next i

                If CancelRequest Then GoTo Rollback_Data
                If Not Check_Device_Ok(DbError) Then
                    ProgErr = True
                    GoTo Rollback_Data
                End If
                LogoutDone = True
                ProgTyp = "L"
                MaxCount = 2
            ElseIf ProgTyp = "L" Then
                ' Delete_HandheldCmd returning True marks a database change, so the end block
                ' commits; the same rule holds for the FE, DN, SN and ZU deletions.
                If Delete_HandheldCmd(IsHandheld, curDevice.DeviceNr, "ZE", TaggedDevices, StepCount, DbError) Then solved = True
                If DbError Then GoTo Rollback_Data

                ' Time zone count cleared before the per-type configuration.
                dalvobex.ZZoneCount = 0
                For i = 1 To TaggedDevices
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        xDeviceTyp2 = xdevice(i).DeviceTyp2.Value
                        ' Per-type configuration after the time zone step, chosen by DeviceTyp2.
                        ' Most branches stop the whole pass on a cancel or database error; a
                        ' cancel then rolls back the run.
                        Select Case xDeviceTyp2
                            '------------------------------------------------------------------------------------------
                            '--- DTypes: els 0386 / 1682
                            '------------------------------------------------------------------------------------------
                            Case "08", "09"
                                ' Types "08" and "09" get Config_SPS_PDA for each of the four
                                ' types listed, then system data; these calls are not followed by
                                ' a cancel check.
                                Config_SPS_PDA(i, "15", ProgFlag, lblProgdevInfo, pbProgdev, DbError)
                                Config_SPS_PDA(i, "32", ProgFlag, lblProgdevInfo, pbProgdev, DbError)
                                Config_SPS_PDA(i, "34", ProgFlag, lblProgdevInfo, pbProgdev, DbError)
                                Config_SPS_PDA(i, "36", ProgFlag, lblProgdevInfo, pbProgdev, DbError)
                                Config_SYSDATA_PDA(i, ProgFlag, lblProgdevInfo, pbProgdev)

                                '------------------------------------------------------------------------------------------
                                '--- DTypes: els MF(OEM)
                                '------------------------------------------------------------------------------------------
                            Case "12"
                                Config_SPS_MFS(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For

                                '------------------------------------------------------------------------------------------
                                '--- DTypes: els 0803(SPS_OEM_ACM)
                                '------------------------------------------------------------------------------------------
                            Case "15", "32", "34", "36", "3C", "3E", "3F"
                                Config_SPS_OEM_ACM(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For

                                ' After the common configuration, "36", "3E" and "3F" also get
                                ' Config_ACM3 and "3C" gets Config_ACM3C.
                                Select Case xdevice(i).DeviceTyp2.Value
                                    '------------------------------------------------------------------------------------------
                                    '--- DTypes: els 0803 (ACM3)
                                    '------------------------------------------------------------------------------------------
                                    Case "36", "3E", "3F"
                                        Config_ACM3(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                        If CancelRequest Or DbError Then Exit For
                                        '------------------------------------------------------------------------------------------
                                        '--- DTypes: els 0803 (ACM3C AES)
                                        '------------------------------------------------------------------------------------------
                                    Case "3C"
                                        Config_ACM3C(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                        If CancelRequest Or DbError Then Exit For

                                End Select

                                '------------------------------------------------------------------------------------------
                                '--- DTypes: els Pro
                                '------------------------------------------------------------------------------------------
                            Case "18"       'els Pro Modem / Mifare
                                Config_PTG_IO(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For

                            ' "21" and "22" share Config_PRO_IO with the two groups below.
                            Case "21", "22"     'els Term

                                Config_PRO_IO(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For

                                '------------------------------------------------------------------------------------------
                                '--- DTypes: els 0782 (TTY-Mifare Devices/ ELS Mifare Devices)
                                '------------------------------------------------------------------------------------------
                            Case "40", "41", "47", "49", "4B", "4D", "4F"
                                Config_PRO_IO(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For

                                '------------------------------------------------------------------------------------------
                                '--- DTypes: els Pro
                                '------------------------------------------------------------------------------------------
                            Case "26", "2D", "2E", "2F", "48", "50", "53", "58", "5C", "62", "71", "28", "29" 'els Pro devices
                                Config_PRO_IO(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For

                        End Select
                    End If
                Next i
                If CancelRequest Then GoTo Rollback_Data

                '--- if device programming 'ok'
                If Not Check_Device_Ok(DbError) Then
                    ProgErr = True
                    GoTo Rollback_Data
                End If

                '--- set Ttyp for mifare only
                For i = 1 To TaggedDevices
                    ' Config_TTyp2 runs for every device still "ok", followed by the same cancel
                    ' and status checks.
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        Config_TTyp2(i, TaggedDevices, lblProgdevInfo, pbProgdev, DbError)
                        If CancelRequest Or DbError Then Exit For
                    End If
                Next i
                If CancelRequest Then GoTo Rollback_Data
                If Not Check_Device_Ok(DbError) Then
                    ProgErr = True
                    GoTo Rollback_Data
                End If

                ' Moves on to step K, gated by chkSelect(2).
                ProgTyp = "K"
                MaxCount = 3
            ElseIf ProgTyp = "K" Then
                '--- Handheld DK Delete (FE)
                If Delete_HandheldCmd(IsHandheld, curDevice.DeviceNr, "FE", TaggedDevices, StepCount, DbError) Then solved = True
                ' Stops on a database error from the FE deletion.
                If DbError Then GoTo Rollback_Data

                dalvobex.FTagCount = 0       'Sommerzeit FTag Clear vor icProg-K
                '--- Feiertage in Zeitzonen und im TA501 eintragen
                For i = 1 To TaggedDevices
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        ' Config_Ferien runs for each "ok" device; a cancel stops the pass and
                        ' rolls back.
                        Config_Ferien(i, TaggedDevices, lblProgdevInfo, pbProgdev)
                        If CancelRequest Then Exit For
                    End If
                Next i

                If CancelRequest Then GoTo Rollback_Data
                If Not Check_Device_Ok(DbError) Then
                    ProgErr = True
                    GoTo Rollback_Data
                End If

                '--- mifare handhelds
                If IsHandheld And (USE_AREA_ZUO Or NEW_STANDARD_PROG) Then
                    ProgTyp = "C8"
                    MaxCount = 6
                Else
                    ProgTyp = "S1"
                    MaxCount = 4
                End If

            ElseIf ProgTyp = "C8" Then      'Transponder-Stamm
                ' After C8 a handheld goes on with its description step; other lists go to H.
                If IsHandheld Then
                    ProgTyp = "S1"      'Bezeichnung
                    MaxCount = 4
                Else
                    ProgTyp = "H"       'Stamm
                    MaxCount = 6
                End If
            ElseIf ProgTyp = "S1" Then      'Handheld: Device - Description
                '--- Handheld DN Delete (DN)
                If Delete_HandheldCmd(IsHandheld, curDevice.DeviceNr, "DN", TaggedDevices, StepCount, DbError) Then solved = True
                ' After the DN deletion the run moves to S2, gated by chkSelect(4).
                If DbError Then GoTo Rollback_Data
                ProgTyp = "S2"
                MaxCount = 5
            ElseIf ProgTyp = "S2" Then      'Handheld: TA501-Table
                '--- Handheld SN Delete (SN)
                If Delete_HandheldCmd(IsHandheld, curDevice.DeviceNr, "SN", TaggedDevices, StepCount, DbError) Then solved = True
                If DbError Then GoTo Rollback_Data
                ' The handheld's Stamm data is deleted and inserted again in full; each call that
                ' returns True marks a change to commit.
                If Delete_HandheldStamm(curDevice.DeviceNr, 0, False, DbError) Then solved = True
                If DbError Then GoTo Rollback_Data
                If Insert_HandheldStamm_All(curDevice.DeviceNr, curDevice.DeviceTyp.Value, False, DbError) Then solved = True
                If DbError Then GoTo Rollback_Data

                ' Cleared before moving to step H.
                dalvobex.DescCount = 0   'delete domcom5m transponder table

                ProgTyp = "H"
                MaxCount = 6
            ElseIf ProgTyp = "H" Then       'Handheld: Trspndr-Stamm (ONLY transtable)
                ' H always leads to F with the same gate, chkSelect(5).
                ProgTyp = "F"
                MaxCount = 6
            Else
                ' Step F, or any value without a branch, ends the step loop.
                Exit Do
            End If
        Loop
        '---  Ende Parallablauf

        '-----------------------------------------------------------------------------------------
        '--- demandet pro Transponderprogrammierung (WZL) (PRO_ACM3_IndexProg)
        '-----------------------------------------------------------------------------------------
        If progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Checked Then
            '---------------------------------------------------------------------------------------------------------------------------------------------------
            '--- check if indexed transponderprogramming necessary
            '---------------------------------------------------------------------------------------------------------------------------------------------------
            If PRO_TRSMODE_INDIZIERT AndAlso Not IsELS_BM Then
                ' Indexed transponder programming, not run for BM handhelds, applies to devices
                ' whose DeviceTyp (not DeviceTyp2) is "36" or one of "21", "22", "41", "47", "49",
                ' "4B", "4D" and "4F".
                For i = 1 To TaggedDevices
                    If xdevice(i).DeviceTypDesc = "ok" Then
                        xDeviceTyp = xdevice(i).DeviceTyp.Value
                        Select Case xDeviceTyp
                            '-----------------------------
                            '--- DTypes: els 1683
                            '-----------------------------
                            Case "36"
                                PRO_ACM3_IndexProg(i, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For
                                '-----------------------------
                                '--- DTypes: els 0787/89
                                '-----------------------------
                            Case "21", "22", "41", "47", "49", "4B", "4D", "4F"       'els saltyp 47 / 49 / 4B / 4D / 4F oder ERT3
                                PRO_ACM3_IndexProg(i, lblProgdevInfo, pbProgdev, DbError)
                                If CancelRequest Or DbError Then Exit For
                        End Select

                    End If
                Next i
                If CancelRequest Then GoTo Rollback_Data
                If Not Check_Device_Ok(DbError) Then
                    ProgErr = True
                    GoTo Rollback_Data
                End If
            End If

            ' In intelligent mode a BM handheld gets its blacklist programmed as one device;
            ' otherwise each "ok" device of a listed type gets the blacklist routine for its type.
            If PRO_TRSMODE_INTELLIGENT Then
                If IsELS_BM Then
                    '------------------------------------------------------------------------
                    '--- icprog-JWD
                    '------------------------------------------------------------------------
                    If curDevice.DeviceTypDesc = "ok" Then
                        ' Failure is read from curDevice.DeviceTypDesc, which the routine is
                        ' expected to change from "ok".
                        PRO_PDA_BlacklistProg(curDevice, lblProgdevInfo, pbProgdev, DbError)
                        If curDevice.DeviceTypDesc <> "ok" Then
                            ProgErr = True
                            GoTo Rollback_Data
                        End If
                    End If
                Else
                    For i = 1 To TaggedDevices
                        If xdevice(i).DeviceTypDesc = "ok" Then

                            '------------------------------------------------------------------------
                            '--- icprog-JWD
                            '------------------------------------------------------------------------
                            xDeviceTyp = xdevice(i).DeviceTyp.Value
                            Select Case xDeviceTyp
                                '------------------------------------------------------------------------
                                '--- DTypes: ACM3
                                '------------------------------------------------------------------------
                                Case "36"
                                    PRO_ACM3_BlacklistProg(i, lblProgdevInfo, pbProgdev, DbError)
                                    If CancelRequest Or DbError Then Exit For
                                Case "21", "22", "41", "47", "49", "4B", "4D", "4F"
                                    PRO_ACM3_BlacklistProg(i, lblProgdevInfo, pbProgdev, DbError)
                                    If CancelRequest Or DbError Then Exit For
                                    '-----------------------------
                                    '--- DTypes: els Pro
                                    '-----------------------------
                                Case "26", "2E", "2F", "48", "28", "29"
                                    PRO_ELS_TW_BlacklistProg(i, lblProgdevInfo, pbProgdev, DbError)
                                    If CancelRequest Or DbError Then Exit For
                            End Select
                        End If
                    Next i
                    If CancelRequest Then GoTo Rollback_Data
                    If Not Check_Device_Ok(DbError) Then
                        ProgErr = True
                        GoTo Rollback_Data
                    End If

                End If
            End If
            '###################################################################
            '--- Bestätigung der Mastercard erforderlich
            '###################################################################
            If IsELS_BM Then
                ' BM handhelds with firmware 55 or above also need the master card step.
                If ProgFlag >= 55 Then
                    If curDevice.DeviceTypDesc = "ok" Then
                        PDA_MasterCardProg(curDevice, lblProgdevInfo, pbProgdev, TaggedDevices, DbError)
                        If curDevice.DeviceTypDesc <> "ok" Then
                            ProgErr = True
                            GoTo Rollback_Data

                        End If
                    End If
                End If
            End If
        End If

        ' Journalizes the "ok" devices; a True result marks a change to commit.
        If Journalize_Ok_Devices(IsHandheld, TaggedDevices, StepCount, DbError) Then solved = True

        '--- delete ZU(all) Handheld
        If Not DbError Then
            ' For a handheld, the ZU deletion covers all entries (TaggedDevices = -1) only when
            ' every device succeeded and no mandant is selected. With NEW_STANDARD_PROG the
            ' success count must also equal the number of assigned devices found earlier;
            ' otherwise the real count is passed.
            If IsHandheld Then
                If StepCount = 0 Then
                    OkDevices = 0
                Else
                    OkDevices = Get_Ok_Devices(TaggedDevices)
                End If
                ' Keeps the real count, since TaggedDevices may become -1 below; the results
                ' dialog loops over SavedDevices.
                SavedDevices = TaggedDevices
                If (OkDevices = TaggedDevices) AndAlso Not mandant.MandantSelected Then
                    If USE_AREA_ZUO Then
                        TaggedDevices = -1
                    ElseIf NEW_STANDARD_PROG Then
                        If OkDevices = ZuoDevices Then TaggedDevices = -1
                    Else
                        TaggedDevices = -1
                    End If
                End If
                If Delete_HandheldCmd(IsHandheld, curDevice.DeviceNr, "ZU", TaggedDevices, StepCount, DbError) Then solved = True
            End If

            ' Device counters cleared after a run without database error.
            dalvobex.DeviceCount = 0
            If IncludedMifare Then
                MIFARE1.DeviceCount = 0
            End If

        End If

' Every exit after the list was loaded ends here; the result stays False on every path except the
' final success branch.
Rollback_Data:
        ' A database error rolls back everything; the handheld flag reset and the results dialog
        ' below are then skipped.
        If DbError Then
            Rollback()
        Else
            ' Commit only when some step reported a change; if the commit fails, the run rolls
            ' back and leaves through error_cont.
            If solved Then
                '--- commit all
                If Not Commit() Then
                    '--- commit failure: rollback all
                    Rollback()
                    GoTo error_cont
                End If
            End If
            '--- if user cancel request or error
            If (CancelRequest = True) Or ProgErr = True Or NotSuccessfull Then
                '----------------------------------------------------------------------------------------------------------
                '--- HandheldDeleted Flag Reset wenn Programmierung per DFUE oder Programmierfehler
                '----------------------------------------------------------------------------------------------------------
                If IsHandheld Then SetHhDeletedFlag(curDevice.DeviceNr, True, True)
            Else

                ' On success with the transponder step selected and at least one handheld device
                ' "ok", a fresh handheldF lists the "ok" devices while this form is hidden. After
                ' a cancel or error, SetHhDeletedFlag is called for the handheld instead.
                If IsHandheld And progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Checked And OkDevices > 0 Then
                    pause(100)
                    ' Any loaded instance is unloaded first so the dialog starts empty; Tag "done"
                    ' and the LG(379) button text are set before it is shown.
                    If handheldF_loaded Then handheldF.Unload()
                    handheldF.LoadForm()
                    handheldF.Tag = "done"
                    handheldF.cmdEsc.Text = LG(379)   '"Close"
                    StatusMsg = using1S("<#>", curDevice.DeviceDesc)
                    handheldF.Text = LG(332) + " " + StatusMsg

                    For i = 1 To SavedDevices
                        If xdevice(i).DeviceTypDesc = "ok" Then
                            handheldF.xAdd_ZU_lv1(i, progselF.chkSelect(6).CheckState = System.Windows.Forms.CheckState.Checked)
                        End If
                    Next i
                    ' Hidden so that only the results dialog is visible while it runs modally.
                    Me.Hide()
                    handheldF.ShowDialog()
                    DoEvents(False)

                End If

                ' The only place where the function returns True.
                Prog_TaggedDevices = True
            End If
        End If
' Reached from a failed commit; the result stays False.
error_cont:

    End Function

    ''' <summary>
    ''' This only raises flags; the running loops check CancelRequest and dalvobex.Cancel_Request and
    ''' stop by themselves. cmdEsc is also the CancelButton, so Esc lands here. The wait cursor
    ''' stays until FormClosing resets it.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        '--- abort request from (software or dc) to
        DC_CancelRequest = True
        ' CancelRequest is what this form's loops check after each blocking call; DC_CancelRequest
        ' and dalvobex.Cancel_Request are the flags read outside this form.
        CancelRequest = True
        ' The wait cursor shows that a cancel is pending until the running step reaches its next
        ' check.
        MousePointer = 11
        If Not dalvobex.Cancel_Request Then
            dalvobex.Cancel_Request = True
        End If

    End Sub


    ''' <summary>
    ''' F1 without Shift, Ctrl or Alt opens help context 6110, the same number passed to
    ''' ChooseDevices_lv in Prog_TaggedDevices.
    ''' </summary>
    Private Sub progdevF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1
                    els5F.ShowHelpContextID(6110)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Does all the work of the form and then closes it. If neither chkSelect(5) nor chkSelect(6)
    ''' is checked, it only shows LG(610).
    ''' </summary>
    Private Sub progdevF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        '--- are there ModemDevices included, then program or cancel
        ModemError = False
        ' Flags are cleared so the messages in FormClosing reflect only this run.
        CancelRequest = False
        ProgErr = False
        lblProgdevInfo.Text = vbCrLf & ".........."
        lblProgdevInfo.Refresh()
        '--- use form refresh to force form update
        Me.Refresh()
        MousePointer = 11
        ' Neither the transponder nor the calendar process is selected, so there is nothing to
        ' program.
        If progselF.chkSelect(5).CheckState = System.Windows.Forms.CheckState.Unchecked And progselF.chkSelect(6).CheckState = System.Windows.Forms.CheckState.Unchecked Then
            MsgBox1(LG(610), vbInformation, "")
        ElseIf Not AUSSENSTELLEN OrElse modemconnectF_active OrElse (Prog_ModemDevices()) OrElse _
            ((CancelRequest = False) AndAlso (CStr(Me.Tag) <> "") AndAlso (MsgBox1(LG(831), MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes)) Then
            ' The OrElse chain on the condition above is evaluated left to right.
            ' Prog_ModemDevices only runs for AUSSENSTELLEN without an active modemconnectF. When
            ' it returns False, the Tag list is still programmed if nothing was cancelled, Tag is
            ' not empty and the LG(831) question is not answered Yes.
            With Me
                Select Case CStr(.Tag)
                    ' An empty Tag means modem programming only, which was already done by
                    ' Prog_ModemDevices.
                    Case "" 'Modem Programmierung
                    Case Else
                        ' LoopActive is True for exactly the duration of Prog_TaggedDevices.
                        LoopActive = True
                        Prog_TaggedDevices(CStr(.Tag))
                        LoopActive = False
                End Select
            End With
        End If
        ' ulCancel lets FormClosing pass. Setting DialogResult closes a form shown with
        ' ShowDialog, so the form closes as soon as the work ends.
        UnloadMode = UnloadModeEnum.ulCancel
        DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    ''' <summary>
    ''' UnloadMode becomes ulLoading so that a close during loading is not blocked by FormClosing.
    ''' </summary>
    Private Sub progdevF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        If Not FormLoaded Then
            '--- note form loading
            FormLoaded = True

            UnloadMode = UnloadModeEnum.ulLoading

            ' Centered on the owner, then moved 40 pixels up.
            CenterToParent()
            '--- sub position of owner
            Me.Top = Me.Top - 40

            ' Caption is ELS5_INFO plus LG(616); the button text comes from LG(10).
            Me.Text = ELS5_INFO & LG(616)
            lblProgdevInfo.Text = ""
            cmdEsc.Text = LG(10)   '"Cancel"


        End If
    End Sub

    ''' <summary>
    ''' Only closes started by Unload, Load or Shown are allowed; while UnloadMode is still ulUser,
    ''' for example when the window's close box is used during programming, the close is cancelled.
    ''' </summary>
    Private Sub progdevF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim MsgStr As String
        Select Case Me.UnloadMode
            '--- unloading, loading and cancel always ok
            Case UnloadModeEnum.ulUnload, UnloadModeEnum.ulLoading, UnloadModeEnum.ulCancel
                '--- user unloading forbidden
            Case Else
                eventArgs.Cancel = True
                Exit Sub
        End Select

        ' Cursor reset to Default before any message is shown.
        MousePointer = 0
        ' A modem failure shows only LG(838) and suppresses the cancel or error message below.
        If ModemError Then
            MsgStr = LG(838)
            MsgBoxDbg(MsgStr, vbExclamation, "")
            Exit Sub
        End If
        ' A cancel shows LG(382) followed by LG(384); a programming error alone shows only
        ' LG(384).
        If CancelRequest Or ProgErr Then
            MsgStr = ""
            If CancelRequest Then MsgStr = LG(382) & vbCrLf
            MsgStr = MsgStr & LG(384)
            MsgBoxDbg(MsgStr, vbExclamation, "")
        End If

    End Sub

    ''' <summary>
    ''' Clearing the flag makes Unload do nothing after disposal.
    ''' </summary>
    Private Sub progdevF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        '--- reset form loading
        FormLoaded = False
    End Sub

    ''' <summary>
    ''' Adds one to pbProgdev per tick and stops the timer at Maximum: with Maximum 60 and a 1000 ms
    ''' interval the bar is full after about a minute. DialAndProg also stops the timer itself after
    ''' each phase.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        '--- counter is enabled ?
        If Timer1.Enabled Then
            '--- still value available ?
            If pbProgdev.Value < pbProgdev.Maximum Then
                '--- increment value
                pbProgdev.Value = pbProgdev.Value + 1
            Else
                '--- reset timer
                Timer1.Enabled = False
            End If
        End If

    End Sub


End Class
