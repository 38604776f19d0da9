' Sends one command, queued as "SZ" on failure, to a target selected by DeviceNr: -1 for devices
' flagged in ProgDeviceX, 0 for all active devices except a few DeviceTyp1 codes, and any other
' value for a single device number. For each target it writes a status line to onlineF, then tries
' SetOnlineProgDev. When that fails and Display_NotOnline returns true, the failure is recorded
' with Insert_OnlineCmdFailed. If any device succeeded, progdev runs once at the end, and failures
' that were only marked in ProgFailed are then recorded.
Partial Module DEVICE1


    Public Sub Prog_Sommerzeit(ByVal DeviceNr As Integer)
        Dim LName, ReceiverTypx As String, DeviceTyp As String, ultr As String
        Dim nrx As Integer, pdev As String
        Dim opstat As Boolean, HasSommerzeit As Boolean


        ' Nothing is shown or recorded when the cancel flag is set or when Prepare_Sommerzeit
        ' returns false.
        If CancelProgram Then Exit Sub
        If Not Prepare_Sommerzeit() Then Exit Sub

        ' These two language strings are the message templates that using1S fills with the device
        ' name; DeviceTyp2 decides which template is used.
        DeviceTyp = lg(99)
        ultr = lg(100)
        Select Case DeviceNr
            ' Only slots flagged in ProgDeviceX are handled in this mode.
            Case -1

                For nrx = 1 To ActiveDevices
                    If ProgDeviceX(nrx) Then
                        LName = LeserNameX50(xDevice(nrx))
                        Select Case xDevice(nrx).DeviceTyp2.Value
                            ' A DeviceTyp2 code in this list, such as "2E", gets the ultr
                            ' template, while any other code, such as "10", gets DeviceTyp. The
                            ' same list is repeated in every branch below, so a change must be
                            ' made in each copy.
                            Case "15", "16", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "62", "71"

                                onlineF.AddToText(using1S(ultr, LName), 9, False, False)
                            Case Else

                                onlineF.AddToText(using1S(DeviceTyp, LName), 9, False, False)
                        End Select

                        pdev = xDevice(nrx).DeviceTyp1.Value
                        ' One success is enough to set opstat, and opstat is what triggers progdev
                        ' after the loop.
                        If SetOnlineProgDev(pdev, xDevice(nrx).OnlineStatus) Then
                            opstat = True
                        Else
                            ' The failure path reads the name again with LeserNameX, not the X50
                            ' form that was used for the display line.
                            LName = LeserNameX(xDevice(nrx))
                            If Display_NotOnline(xDevice(nrx).DeviceTyp1.Value, LName) Then
                                ' While LocalProgIsActive is set, the failure is only marked here
                                ' and is recorded in the loop at the end. Otherwise it is recorded
                                ' immediately.
                                If LocalProgIsActive Then
                                    ProgFailed(nrx) = True
                                Else
                                    Insert_OnlineCmdFailed(nrx, "SZ", xDevice(nrx).DeviceNr, 0, "")
                                End If
                            End If
                        End If
                    End If
                Next nrx

            ' Devices whose DeviceTyp1 is "0A", "0B" or "17" are skipped without any output.
            ' Unlike mode -1, failures in this mode are always recorded immediately.
            Case 0
                For nrx = 1 To ActiveDevices
                    Select Case xDevice(nrx).DeviceTyp1.Value
                        Case "0A", "0B", "17"
                        Case Else
                            LName = LeserNameX50(xDevice(nrx))

                            Select Case xDevice(nrx).DeviceTyp2.Value
                                Case "15", "16", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "62", "71"

                                    onlineF.AddToText(using1S(ultr, LName), 9, False, False)
                                Case Else

                                    onlineF.AddToText(using1S(DeviceTyp, LName), 9, False, False)
                            End Select

                            pdev = xDevice(nrx).DeviceTyp1.Value
                            If SetOnlineProgDev(pdev, xDevice(nrx).OnlineStatus) Then
                                opstat = True
                            Else
                                LName = LeserNameX(xDevice(nrx))
                                If Display_NotOnline(xDevice(nrx).DeviceTyp1.Value, LName) Then
                                    Insert_OnlineCmdFailed(nrx, "SZ", xDevice(nrx).DeviceNr, 0, "")
                                End If
                            End If
                    End Select
                Next nrx
            Case Else
                ' Get_DeviceIndex maps the device number to an xDevice slot. A result of 0 or less
                ' is treated as a device that has no slot.
                nrx = Get_DeviceIndex(DeviceNr)
                If nrx > 0 Then
                    LName = LeserNameX50(xDevice(nrx))
                    Select Case xDevice(nrx).DeviceTyp2.Value
                        Case "15", "16", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "62", "71"

                            onlineF.AddToText(using1S(ultr, LName), 9, False, False)
                        Case Else

                            onlineF.AddToText(using1S(DeviceTyp, LName), 9, False, False)
                    End Select

                    pdev = xDevice(nrx).DeviceTyp1.Value
                    If SetOnlineProgDev(pdev, xDevice(nrx).OnlineStatus) Then
                        opstat = True
                    Else
                        LName = LeserNameX(xDevice(nrx))
                        If Display_NotOnline(xDevice(nrx).DeviceTyp1.Value, LName) Then
                            Insert_OnlineCmdFailed(nrx, "SZ", xDevice(nrx).DeviceNr, 0, "")
                        End If
                    End If
                Else
                    ' device not found 
                    LName = Get_LeserName50(DeviceNr)
                    ' When HasSommerzeit comes back true from Get_DeviceTyp, nothing is shown or
                    ' recorded. Otherwise the failure is logged with slot index 0, because the
                    ' device has no xDevice entry.
                    ReceiverTypx = Get_DeviceTyp(DeviceNr, HasSommerzeit)
                    If Not HasSommerzeit Then
                        Select Case ReceiverTypx
                            Case "15", "16", "22", "26", "2E", "2F", "32", "34", "36", "3C", "3E", "3F", "47", "48", "4B", "4F", "28", "50", "53", "58", "5C", "62", "71"

                                onlineF.AddToText(using1S(ultr, LName), 9, False, False)
                            Case Else

                                onlineF.AddToText(using1S(DeviceTyp, LName), 9, False, False)
                        End Select

                        LName = Get_LeserName(DeviceNr)
                        If Display_NotOnline(ReceiverTypx, LName) Then
                            Insert_OnlineCmdFailed(0, "SZ", DeviceNr, 0, "")
                        End If
                    End If
                End If
        End Select

        ' progdev runs once, and only after at least one device went online. The loop then records
        ' the marked failures and stops at the first insert that returns false.
        If opstat Then
            progdev(1, "D", -1)
            For nrx = 1 To ActiveDevices
                If ProgFailed(nrx) Then
                    If Not Insert_OnlineCmdFailed(nrx, "SZ", xDevice(nrx).DeviceNr, 0, "") Then
                        Exit For
                    End If
                End If
            Next nrx
        End If
    End Sub

End Module
