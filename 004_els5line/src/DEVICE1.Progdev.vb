' Sends one command to every device whose OnlineStatus is -3, block by block, in two steps, and
' returns reply text collected for some commands. In each block, a first pass loads per-command
' data and calls Send_DomCom step 1 on each device. Do_WaitData is then called once, and a second
' pass runs Mifare helpers around Send_DomCom step 2. A failure sets OnlineStatus to 0 or 1 and
' sets ProgFailed. At the end, devices still below -1 become -1, and for F while ProgIsActive they
' are also removed from the failed list and journalized.
Partial Module DEVICE1

    Public Function progdev(ByVal xblock As Integer, ByVal cmd As String, Optional ByVal OptEepAdr As Integer = -1) As String


        Dim blockzael As Integer
        Dim dnum As Integer
        ' Index of the last device whose step-1 send succeeded in the current block. The second
        ' pass covers devices 1 to snum, and 0 skips Do_WaitData.
        Dim snum As Integer
        Dim anzahl As Integer
        Dim repcount As Integer
        Dim antwort2 As String = ""
        Dim antwort_long As String = ""
        ' Set only by M or M8° and never cleared inside the block loop, so once set it stays True
        ' for every later device and block in this call.
        Dim InMifareCmd As Boolean

        ' Read after the Mifare helpers that receive it: when True after a failure, the run jumps
        ' to MIFARE_PROG_FINISHED instead of skipping one device. It is never reset between
        ' devices.
        Dim bAllOnline As Boolean

        ' With xblock 0 nothing is sent and ProgFailed keeps its earlier contents. Only the final
        ' status pass runs, and an empty string is returned.
        If Not (xblock = 0) Then

            ReDim ProgFailed(ActiveDevices)

            InMifareCmd = False

            blockzael = 0
' Block loop made of this label and the GoTo at the end. The test comes after the body, so block 1
' is processed even for a negative xblock.
REPEAT_PROG_DEVICE:
            blockzael = blockzael + 1

            snum = 0

            For dnum = 1 To ActiveDevices

                If xDevice(dnum).OnlineStatus = -3 Then

                    Select Case cmd

                        ' Address and hex buffer come from the per-block SPS arrays. CByte throws
                        ' if a length is outside 0 to 255.
                        Case "F8", "G8"
                            domcom.Set_EpromAddr(CByte(SPS_EpromLen(blockzael)), OptEepAdr)
                            domcom.Set_EpromHexBuf(SPS_EpromBuf(blockzael))

                        ' B loads the same xEprom buffer in every block.
                        Case "B"
                            domcom.Set_EpromAddr(CByte(xEpromLen), xEpromAdr)
                            domcom.Set_EpromHexBuf(xEpromBuf)

                        Case "F", "G"
                            ' KeyDevice is set to this device before its key count is read: the
                            ' module-level pair for Mifare devices, domcom's pair otherwise.
                            If IsMifareDevice(xDevice(dnum).DeviceTyp2.Value) Then
                                KeyDevice = dnum
                                anzahl = DeviceKeyCount
                            Else
                                domcom.KeyDevice = dnum
                                anzahl = domcom.DeviceKeyCount
                            End If
                            Select Case xDevice(dnum).DeviceTyp2.Value

                                ' The device's block count is based on repcount: 20 for these
                                ' types (5 for F), 50 for 3C (20 for F), 10 otherwise.
                                Case "15", "22", "32", "34", "36", "3E", "3F", "47", "4B", "4F" ' DO30,DO200,DO500,DO250NEU,DO1100,UDP100, UDP78,UDP65, UDP50,DO20
                                    repcount = 20
                                    If cmd = "F" Then
                                        repcount = 5
                                    End If

                                Case "3C"
                                    repcount = 50
                                    If cmd = "F" Then
                                        repcount = 20
                                    End If


                                Case Else
                                    repcount = 10

                            End Select

                            ' Ceiling of anzahl / repcount, because CInt(True) is -1 and Math.Abs
                            ' turns a nonzero remainder into +1. Example: anzahl 45, repcount 20
                            ' gives 2 + 1 = 3, so at block 4 the device becomes -2 and both passes
                            ' skip it for the rest of the call. With anzahl 0 this already happens
                            ' at block 1.
                            If (anzahl \ repcount) + Math.Abs(CInt((anzahl Mod repcount) <> 0)) < blockzael Then
                                xDevice(dnum).OnlineStatus = -2
                            End If

                        Case "M"
                            InMifareCmd = True

                        Case "M8°"
                            InMifareCmd = True


                    End Select


                    If Not (xDevice(dnum).OnlineStatus = -2) Then

                        ' On success the device index becomes snum, so the second pass reaches
                        ' every device up to the highest one that answered.
                        If Send_DomCom(xDevice(dnum), cmd, blockzael, 1, antwort2, InMifareCmd) Then

                            snum = dnum
                            xDevice(dnum).Step1Done = True

                            ' Changes only from False to True, once a successful device has a
                            ' non-empty IP_Adresse.
                            If IPDeviceIncluded = False Then
                                IPDeviceIncluded = (xDevice(dnum).IP_Adresse <> "")
                            End If

                        Else

                            ' A failed send removes the device from the -3 set: status 0 while
                            ' ModemProgIsActive, otherwise 1.
                            If ModemProgIsActive = True Then
                                xDevice(dnum).OnlineStatus = 0
                            Else
                                xDevice(dnum).OnlineStatus = 1
                            End If
                            ProgFailed(dnum) = True

                        End If

                    End If

                End If

            Next dnum

            If snum > 0 Then

                Call Do_WaitData(cmd, snum)

            End If

            ' Devices up to snum that failed step 1 no longer have status -3 and are skipped by
            ' the check below.
            For dnum = 1 To snum

                If xDevice(dnum).OnlineStatus = -3 Then

                    Select Case cmd

                        ' For V° on a Mifare device outside ProgIsActive, Mifare_DeleteTransponder
                        ' replaces step 2. The GoTo always skips Send_DomCom, and only a failed
                        ' delete marks the device.
                        Case "U°", "V°"

                            If IsMifareDevice(xDevice(dnum).DeviceTyp2.Value) Then
                                KeyDevice = dnum
                                If Not (ProgIsActive) Then
                                    If cmd = "V°" Then
                                        If Not (Mifare_DeleteTransponder(xDevice(dnum), blockzael, InMifareCmd, True)) Then
                                            xDevice(dnum).OnlineStatus = 1
                                            ProgFailed(dnum) = True
                                        End If
                                        GoTo ACCEPT_CMD_FAILED
                                    End If
                                End If
                            Else
                                domcom.KeyDevice = dnum
                            End If

                        ' Extra work happens only for Mifare devices with IsUdp78Device. A failure
                        ' either ends the run (bAllOnline True) or skips this device's step 2.
                        Case "D"
                            If IsMifareDevice(xDevice(dnum).DeviceTyp2.Value) Then
                                If xDevice(dnum).IsUdp78Device Then
                                    If Not Mifare_ProgTimezoneInfo(xDevice(dnum), InMifareCmd, bAllOnline) Then
                                        xDevice(dnum).OnlineStatus = 1
                                        ProgFailed(dnum) = True
                                        If bAllOnline = True Then
                                            GoTo MIFARE_PROG_FINISHED
                                        Else
                                            GoTo ACCEPT_CMD_FAILED
                                        End If
                                    End If
                                End If
                            End If


                        Case "L"
                            If IsMifareDevice(xDevice(dnum).DeviceTyp2.Value) Then
                                If Not (Mifare_ProgDayPlans(xDevice(dnum), InMifareCmd)) Then
                                    xDevice(dnum).OnlineStatus = 1
                                    ProgFailed(dnum) = True
                                    GoTo ACCEPT_CMD_FAILED
                                End If
                            End If

                        ' K deletes the Mifare device's Feiertage before step 2 regardless of
                        ' ProgIsActive. The follow-up programming runs after step 2 succeeds.
                        Case "K"
                            If IsMifareDevice(xDevice(dnum).DeviceTyp2.Value) Then
                                If Not (Mifare_DeleteFeiertage(xDevice(dnum), InMifareCmd)) Then
                                    xDevice(dnum).OnlineStatus = 1
                                    ProgFailed(dnum) = True
                                    GoTo ACCEPT_CMD_FAILED
                                End If
                            End If


                        ' Outside ProgIsActive, Mifare devices run Mifare_DeleteFeiertage, then
                        ' Mifare_ProgFeiertage, then Prepare_Ferien for the device's
                        ' FTagKalenderNr. A failed delete only skips step 2.
                        Case "P8"
                            If ProgIsActive = False Then
                                If IsMifareDevice(xDevice(dnum).DeviceTyp2.Value) Then
                                    If Mifare_DeleteFeiertage(xDevice(dnum), InMifareCmd) Then
                                        If Not (Mifare_ProgFeiertage(xDevice(dnum), InMifareCmd, bAllOnline)) Then
                                            xDevice(dnum).OnlineStatus = 1
                                            ProgFailed(dnum) = True
                                            If bAllOnline = True Then
                                                GoTo MIFARE_PROG_FINISHED
                                            Else
                                                GoTo ACCEPT_CMD_FAILED
                                            End If
                                        Else
                                            ' A failed Prepare_Ferien forces bAllOnline to True,
                                            ' so the run stops for all devices, not only this one.
                                            If Not (Prepare_Ferien(xDevice(dnum).FTagKalenderNr)) Then
                                                bAllOnline = True
                                                xDevice(dnum).OnlineStatus = 1
                                                ProgFailed(dnum) = True
                                                GoTo MIFARE_PROG_FINISHED
                                            End If
                                        End If
                                    Else
                                        xDevice(dnum).OnlineStatus = 1
                                        ProgFailed(dnum) = True
                                        GoTo ACCEPT_CMD_FAILED
                                    End If
                                End If


                            End If

                        Case "F", "G"
                            If IsMifareDevice(xDevice(dnum).DeviceTyp2.Value) Then
                                KeyDevice = dnum
                                If Not (ProgIsActive) Then
                                    ' F deletes this block's transponders before step 2. When
                                    ' Mifare_IsOnBlackList returns True for G, step 2 is skipped
                                    ' without marking a failure, so the device keeps -3 and ends
                                    ' as -1.
                                    If cmd = "F" Then ' nur bei F-Kommando das Loswerfen nur lesen
                                        If Not (Mifare_DeleteTransponder(xDevice(dnum), blockzael, InMifareCmd, False)) Then
                                            xDevice(dnum).OnlineStatus = 1
                                            ProgFailed(dnum) = True
                                            GoTo ACCEPT_CMD_FAILED
                                        End If
                                    ElseIf cmd = "G" Then
                                        If Mifare_IsOnBlackList(xDevice(dnum), blockzael, InMifareCmd, False) Then
                                            GoTo ACCEPT_CMD_FAILED
                                        End If
                                    End If


                                End If
                            Else
                                domcom.KeyDevice = dnum
                            End If


                        Case Else


                    End Select

                    If Send_DomCom(xDevice(dnum), cmd, blockzael, 2, antwort2, InMifareCmd) Then


                        Select Case cmd

                            ' These commands replace the result with each successful reply, so the
                            ' last such device's reply is returned. V8 appends every reply across
                            ' devices and blocks.
                            Case "M", "M8°", "S8X", "R8°"
                                antwort_long = antwort2

                            Case "V8"
                                antwort_long = antwort_long & antwort2

                        End Select


                        If ProgIsActive = False Then
                            If IsMifareDevice(xDevice(dnum).DeviceTyp2.Value) Then
                                Select Case cmd

                                    ' Mifare_ProgFerien runs first, then Prepare_Feiertage. A
                                    ' failed Mifare_ProgFerien with bAllOnline False marks the
                                    ' device but still reaches Prepare_Feiertage, whose failure
                                    ' ends the run.
                                    Case "K"
                                        If Not (Mifare_ProgFerien(xDevice(dnum), InMifareCmd, bAllOnline)) Then
                                            xDevice(dnum).OnlineStatus = 1
                                            ProgFailed(dnum) = True
                                            If bAllOnline = True Then
                                                GoTo MIFARE_PROG_FINISHED
                                            End If
                                        End If
                                        If Not (Prepare_Feiertage(xDevice(dnum).FTagKalenderNr)) Then
                                            bAllOnline = True
                                            xDevice(dnum).OnlineStatus = 1
                                            ProgFailed(dnum) = True
                                            GoTo MIFARE_PROG_FINISHED
                                        End If
                                End Select


                            End If
                        End If


                    Else

                        If ModemProgIsActive = True Then
                            xDevice(dnum).OnlineStatus = 0
                        Else
                            xDevice(dnum).OnlineStatus = 1
                        End If
                        ProgFailed(dnum) = True

                    End If

' Target for per-device skips: the loop moves to the next device, keeping whatever status was set
' above.
ACCEPT_CMD_FAILED:

                End If

            Next dnum


            If blockzael < xblock Then GoTo REPEAT_PROG_DEVICE


        End If

' Reached after the last block, when xblock is 0, or directly from a Mifare failure with
' bAllOnline True. In the last case, the remaining devices and blocks are never processed.
MIFARE_PROG_FINISHED:
        For dnum = 1 To ActiveDevices
            ' Devices still at -2 or -3, meaning they finished their blocks or never failed, are
            ' set to -1.
            If xDevice(dnum).OnlineStatus < -1 Then
                xDevice(dnum).OnlineStatus = -1
                If ProgIsActive Then
                    If cmd = "F" Then
                        Delete_OnlineCmdFailed_Device(xDevice(dnum).DeviceNr) ' Gerät aus  Liste nichtprogrammierbare Geräte löschen
                        Call Journalize_Ok_Device(xDevice(dnum)) ' Gerät in Journal eintragen
                    End If
                End If
            End If
        Next dnum
        ' Empty unless a reply-collecting command (M, M8°, S8X, R8° or V8) succeeded in step 2 for
        ' at least one device.
        Return antwort_long
    End Function

End Module
