' Reads a version string from every online device whose stored version is still empty, saves it
' per device number, and commits the saved changes at the end. The first pass sends "Q" to all
' such devices in parallel when DC threads are available and stores each reply. A second pass
' sends "Q" one device at a time through Send_DomCom to those still without a version, waits once,
' then queries each again in mode 2, with extra steps for type "16" and Mifare devices. After a
' version is stored, DeviceTyp2 decides which event, battery and UTC timezone calls follow. The OK
' flag marks failure: it stops the device loops and makes the function return False.
Option Strict Off

Imports System.ServiceProcess
Partial Module DEVICE1




#Region "Read_Version_All"
    ''' <summary>
    ''' Returns True when the run ends with OK still False; every path that sets OK leaves the
    ''' result at the Boolean default False.
    ''' </summary>
    Public Function Read_Version_All() As Boolean
        ' With no active devices, nothing is sent, no progress text is shown and the run counts as
        ' successful.
        If ActiveDevices = 0 Then
            Read_Version_All = True
            Exit Function
        End If
        Dim Message As String
        Dim Status As String
        Dim RecValue As String
        Dim RecValue1 As String
        Dim i As Integer
        Dim SendCode As String
        Dim OnlineStat As Integer
        Dim SendValue As String
        Dim SendCmdNr As Integer
        Dim DeviceTyp1 As String
        Dim DeviceTyp2 As String
        Dim ProgLeseName As String
        Dim Liste As String
        Dim LeseAnz As Integer
        Dim UpdateF As Boolean
        Dim ModelNr As Integer
        Dim HW_Nr As Integer
        Dim OK As Boolean
        Dim No_MDT_Ok As Boolean
        Dim Dummy As Boolean
        Dim Dummy1 As Boolean
        Dim Dummy2 As Boolean
        Dim TimeZoneInfo As String
        Dim UTC_Timezone_Empty As Boolean
        Dim Dummy5 As Boolean
        Dim Dummy6 As Boolean
        Dim Dummy7 As Boolean
        Dim Dummy8 As Boolean
        Dim Dummy9 As Boolean

        ' The timezone text is fetched once for all devices; the flag passed with it later decides
        ' whether timezone writes run for some device groups.
        TimeZoneInfo = MIFARE1.Get_UTC_TimezoneInfo(UTC_Timezone_Empty)

        ProgLeseName = ""
        RecValue = ""
        RecValue1 = ""
        Liste = ""

        ' Counts the online devices without a version, and ProgLeseName keeps the name of the last
        ' one found. For example, two such devices out of five give LeseAnz = 2.
        For i = 1 To ActiveDevices
            DeviceTyp1 = xDevice(i).DeviceTyp1.Value

            If SetOnlineOnlineOk(DeviceTyp1, xDevice(i).OnlineStatus, OnlineStat) Then
                If xDevice(i).DeviceVersion = "" Then
                    ProgLeseName = LeserNameX(xDevice(i))
                    FUNCTIONS.incrI(LeseAnz, 1)
                End If
            End If
        Next i

        If LeseAnz > 0 Then
            ' One device gets a message naming it; several get a generic message, and Liste holds
            ' a bracketed placeholder instead of names for the final status text.
            If LeseAnz = 1 Then
                Message = USINGX.using1S(lg(256), ProgLeseName) + "..."
                Liste = ProgLeseName
            Else
                Message = lg(257) + "..."
                Liste = "<" + lg(267) + ">"
            End If
            onlineF.AddToText(Message, 3, False, False)
        End If

        ' "Q" is the version request used in every pass; OnlineStat is reset before each pass that
        ' hands it to SetOnlineOnlineOk.
        SendValue = "Q"
        OnlineStat = 0

        ' In the parallel pass, only devices that pass the online check and have an empty version
        ' get a send structure before the threads run together.
        If DCThreadsAvailable(False) Then
            domcom.Set_EpromAddr(0, -1)
            SetDCThreadsSendDataAll()

            For i = 1 To ActiveDevices
                DeviceTyp1 = xDevice(i).DeviceTyp1.Value

                If SetOnlineOnlineOk(DeviceTyp1, xDevice(i).OnlineStatus, OnlineStat) Then
                    If xDevice(i).DeviceVersion = "" Then
                        SetDCThreadSendStruc(i, SendValue, -1, False)
                    End If
                End If
            Next i

            RunDCThreads(False, 1, False)

            For i = 1 To ActiveDevices
                ' A thread result of 0 is taken as a valid reply. A stored version that fails to
                ' save sets OK and jumps straight to the cleanup, skipping the sequential pass.
                If GetDCThreadResult(i) = 0 Then
                    RecValue = GetDCThreadRecvData(i)
                    If xDevice(i).DeviceVersion <> RecValue Then
                        xDevice(i).DeviceVersion = RecValue
                        If Set_DeviceVersion(xDevice(i).DeviceNr, RecValue, False) Then
                            UpdateF = True
                        Else
                            OK = True
                            GoTo ErrorX
                        End If
                    End If
                End If
            Next i

        End If

        ' SendCmdNr ends as the index of the last device whose sequential send succeeded, not a
        ' count.
        SendCmdNr = 0
        OnlineStat = 0

        For i = 1 To ActiveDevices
            DeviceTyp1 = xDevice(i).DeviceTyp1.Value

            If SetOnlineOnlineOk(DeviceTyp1, xDevice(i).OnlineStatus, OnlineStat) Then
                If xDevice(i).DeviceVersion = "" Then
                    ' Devices filled by the parallel pass already have a version and are skipped.
                    ' For example, if sends succeed for devices 1 and 3 but fail for 2, then
                    ' SendCmdNr = 3 and device 2 drops out of the online state.
                    If Send_DomCom(xDevice(i), SendValue, -1, 1, RecValue, False) Then
                        SendCmdNr = i
                        xDevice(i).Step1Done = True
                    Else
                        ' A failed send sets OnlineStatus to 0 or 1, so the later check for -1
                        ' excludes this device from the follow-up pass.
                        If ModemProgIsActive Then
                            xDevice(i).OnlineStatus = 0
                        Else
                            xDevice(i).OnlineStatus = 1
                        End If
                    End If
                End If
            End If

            If CancelProgram Then Exit For
        Next i

        If SendCmdNr > 0 Then
            ' A single wait covers all devices queried in this pass, keyed to the last one that
            ' answered.
            Do_WaitData(SendValue, SendCmdNr)
        End If

        ShutDownRF = False

        ' Only indices up to the last successful sender are visited; devices after it got no
        ' request in this pass.
        For i = 1 To SendCmdNr
            DeviceTyp1 = xDevice(i).DeviceTyp1.Value

            ' Type "17" devices are never queried a second time, so their version stays as the
            ' first pass left it.
            If DeviceTyp1 <> "17" Then
                If xDevice(i).OnlineStatus = -1 AndAlso xDevice(i).DeviceVersion = "" Then
                    Dummy = True
                    ' Type "16" first gets a "0" command; if that fails, "Q" is not sent and the
                    ' device is marked offline below.
                    If DeviceTyp1 = "16" Then
                        Dummy = Send_DomCom(xDevice(i), "0", -1, 2, RecValue1, False)
                    End If
                    If Dummy Then
                        Dummy = Send_DomCom(xDevice(i), SendValue, -1, 2, RecValue, False)
                    End If
                    If Dummy Then
                        ' For type "16", a numeric value in the last two reply characters above 3
                        ' triggers an extra "9" read at address &H47.
                        If DeviceTyp1 = "16" Then
                            ' SpecialWise
                            If valB(Right(RecValue, 2)) > 3 Then
                                domcom.Set_EpromAddr(0, -1)
                                Dummy = Send_DomCom(xDevice(i), "9", &H47, 2, RecValue1, False)
                                If Dummy Then
                                    ' The character codes of the first two bytes of the "9" reply
                                    ' fill the V#.# pattern, and the last eight characters of the
                                    ' "Q" reply are appended after a dash.
                                    Dim Tmp As String = USINGX.using2I("V#.#", Asc(Mid(RecValue1, 1, 1)), Asc(Mid(RecValue1, 2, 1)))
                                    RecValue1 = Right(RecValue, 8)
                                    RecValue = Tmp & " - " & RecValue1
                                End If
                            End If
                        End If
                    End If
                    If Dummy Then
                        ' Mifare devices have their raw reply rebuilt by Build_Version before it
                        ' is stored.
                        If IsMifareDevice(xDevice(i).DeviceTyp2.Value) Then
                            RecValue1 = RecValue
                            RecValue = Build_Version(RecValue1, HW_Nr, ModelNr)
                        End If
                        xDevice(i).DeviceVersion = RecValue

                        If Set_DeviceVersion(xDevice(i).DeviceNr, RecValue, False) Then
                            UpdateF = True
                            ' While the modem program is active, the version is saved but the
                            ' status reads and timezone writes are skipped.
                            If ModemProgIsActive Then GoTo NextDevice
                            DeviceTyp2 = xDevice(i).DeviceTyp2.Value
                            Select Case DeviceTyp2
                                Case "22"
                                    ' Exit For here leaves the whole device loop, not just the
                                    ' Select, so one failed status call stops work on all
                                    ' remaining devices.
                                    PROTECTOR.Read_EventStat_Idx(i, No_MDT_Ok, OK)
                                    If OK = True Then Exit For
                                    PROTECTOR.Read_BatteryStat_Idx(i, Dummy1, OK)
                                    If OK = True Then Exit For
                                Case "36", "3C", "3E", "3F"
                                    PROTECTOR.Read_EventStat_Idx(i, Dummy2, OK)
                                    If OK Then Exit For
                                    ProgLeseName = LeserNameX(xDevice(i)) + " - " + lg(194)
                                    onlineF.AddToText(ProgLeseName, 9, False, False)
                                Case "47", "4B", "4F"
                                    PROTECTOR.Read_EventStat_Idx(i, Dummy5, OK)
                                    If OK = True Then Exit For
                                    PROTECTOR.Read_BatteryStat_Idx(i, Dummy7, OK)
                                    If OK = True Then Exit For

                                    ' Within this group, only type "47" writes the timezone, and
                                    ' only when the timezone info is not empty.
                                    If DeviceTyp2 = "47" Then
                                        If UTC_Timezone_Empty = False Then
                                            PROTECTOR.Write_UTC_Timezone_Idx(i, TimeZoneInfo, OK)
                                            If OK = True Then Exit For
                                        End If
                                    End If
                                Case "48", "28", "50", "53", "58", "5C", "71"

                                    PROTECTOR.Read_EventStat_Idx(i, Dummy6, OK)
                                    If OK = True Then Exit For
                                    PROTECTOR.Read_BatteryStat_Idx(i, Dummy8, OK)
                                    If OK = True Then Exit For

                                    If UTC_Timezone_Empty = False Then
                                        PROTECTOR.Write_UTC_Timezone_Idx(i, TimeZoneInfo, OK)
                                        If OK = True Then Exit For
                                    End If
                                ' This group syncs first and writes the timezone even when the
                                ' timezone info is empty.
                                Case "26", "2E", "2F", "62"
                                    DALLEVEX1.SetMFDeviceSync(i)
                                    PROTECTOR.Read_EventStat_Idx(i, Dummy9, OK)
                                    If OK = True Then Exit For
                                    PROTECTOR.Write_UTC_Timezone_Idx(i, TimeZoneInfo, OK)
                                    If OK = True Then Exit For

                                    ProgLeseName = LeserNameX(xDevice(i)) + " - " + lg(194)
                                    onlineF.AddToText(ProgLeseName, 9, False, False)
                            End Select
                        Else
                            ' A failed version save sets OK and stops the loop; earlier saved
                            ' updates still go to the commit below.
                            OK = True
                            Exit For
                        End If
                    Else
                        If ModemProgIsActive Then
                            xDevice(i).OnlineStatus = 0
                        Else
                            xDevice(i).OnlineStatus = 1
                        End If
                    End If
                End If
            End If

            ' ***************************************************************************
NextDevice:
            ' ***************************************************************************

            If CancelProgram Then Exit For
        Next i

ErrorX:
        ' Runs on every exit path. Any device left at OnlineStatus -2 is set back to -1.
        For i = 1 To ActiveDevices
            If xDevice(i).OnlineStatus = -2 Then
                xDevice(i).OnlineStatus = -1
            End If
        Next i

        If CancelProgram = False Then
            If LeseAnz > 0 Then
                ' The closing status text reuses Liste, so it names the single device or shows the
                ' placeholder for several.
                Status = USINGX.using1S(lg(268), Liste)
                onlineF.AddToText(Status, 2, False, False)
            End If
        End If

        ' Commit runs only if at least one version was saved, even when the run failed later; a
        ' failed commit is rolled back.
        If UpdateF Then
            If Commit() = False Then Rollback()
        End If

        If OK = False Then
            Read_Version_All = True
        End If

    End Function

#End Region

End Module
