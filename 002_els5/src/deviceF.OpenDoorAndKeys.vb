' Handles the device form's buttons for opening a door, setting the device clock and clearing
' handheld protocols, plus its keyboard shortcuts. Once a button handler starts talking to the
' device, it shows the busy pointer and disables the buttons via Buttons_Enable, then restores
' them at the end. Device calls go either through Send_OnlineCmd or through DOMCOM1.Send_DomCom.
' For DomCom commands that carry data, the EPROM address and hex buffer are first set on dalvobex.
' Failures are reported with a localized message from LG.
Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

#Region "Window Controls"
#End Region

    Private Sub cmdOpenDoor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenDoor.Click
        Dim Success As Boolean
        Dim iData As Integer

        MousePointer = FTKL_IDX
        Call Buttons_Enable(False, True, True)

        ' The online path sends "TU" for this device number and waits a second on success. Zuo
        ' devices, or runs with ELSLINE_ONLINE2 off, call DEVICE2.OpenDoorOnline1 with values from
        ' ar, using ar(1) parsed to an integer.
        If ELSLINE_ONLINE2 And Not deviceX.IsZuoDevice Then
            'Send_OnlineCmd(cmd, nr, Typ, ReadData, IsResponseAfterSend, SendDelay, DontSendToTable)
            Success = Send_OnlineCmd("TU", device.DeviceNr, 0, "null", True, 0, False)
            If Success Then pause(1000)
        Else
            iData = valI(ar(1), False)
            Success = DEVICE2.OpenDoorOnline1(ar(6), ar(7), _DeviceTyp, iData, ar(4), ar(8))
        End If
        If Not Success Then MsgBox1(LG(192), MsgBoxStyle.Exclamation, "")

        Call Buttons_Enable(True, True, True)
        MousePointer = 0
    End Sub

    Private Sub cmdSetDateTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetDateTime.Click
        Dim Success As Boolean
        Dim ret As String
        Dim isFrb As Boolean
        Dim IsMifareDevice As Boolean
        Dim errloc As Boolean

        ret = ""
        MousePointer = FTKL_IDX
        Call Buttons_Enable(False, True, True)

        IsMifareDevice = MIFARE1.IsMifareDevice(_DeviceTyp2, True)

        ' Only devices flagged by IsELSPro47 or as Mifare send the timezone block as "V6", with
        ' the hex string placed at EPROM address SP_L_IDX. Other devices skip it with Success set
        ' True.
        If IsELSPro47 OrElse IsMifareDevice Then
            Dim strUtcOffset As String
            strUtcOffset = MIFARE1.Get_UTC_TimezoneInfo(isFrb)
            dalvobex.Set_EpromAddr(SP_L_IDX, -1)
            dalvobex.Set_EpromHexBuf(strUtcOffset)

            Success = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, ar(4), ar(8), "V6", -1, 2, False, ret)
            ' Unless isFrb is set by Get_UTC_TimezoneInfo, DX_T2 is filled with the current
            ' date/time if still empty. A read error or failed update jumps to Ende, so no "D"
            ' command is sent and no error message is shown.
            If Success AndAlso Not isFrb Then
                Dim iData As Integer = valI(ar(1), False)
                Dim dx_t2 As String = DEVICE1.Get_DeviceFieldX(iData, "DX_T2", errloc)
                If Not errloc Then
                    If dx_t2 = "" Then
                        Dim t As String = DATE_CHK.DateToDateTimeDB(Now)
                        Dim result As Boolean = DEVICE1.UpdateX_DeviceFeldX(iData, "DX_T2", t, True)
                        If Not result Then GoTo Ende
                    End If
                Else
                    GoTo Ende
                End If
            End If
        Else
            Success = True
        End If

        ' The EPROM address goes back to 0 before the daylight-saving preparation and the "D"
        ' command, which is sent only if every earlier step succeeded.
        dalvobex.Set_EpromAddr(0, -1)

        If Success Then Success = FEIERTAG1.Prepare_Sommerzeit()
        If Success Then
            Success = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, ar(4), ar(8), "D",
                                          -1, 0, deviceX.IsProgramer, ret)
        End If

        If Not Success Then MsgBox1(LG(193), MsgBoxStyle.Exclamation, "")

Ende:
        Call Buttons_Enable(True, True, True)
        MousePointer = 0
    End Sub

    Private Sub cmdSetHhNull_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetHhNull.Click
        Dim HhProt(3) As Boolean ' Protokolle wurden aufs Handheld übertragen, aktuell werden 3 Prots unterstützt (PR30,PR60,PR500)
        Dim Success As Boolean
        Dim tbl As String
        Dim where As String
        Dim sql As String
        Dim ret As String
        Dim i As Integer
        Dim delErr As Boolean
        Dim sqlErr As Boolean
        ret = ""

        ' HhProt slots 1 to 3 stand for PR30, PR60 and PR500, and slot 0 is unused. A False result
        ' returns before any button is disabled.
        Success = DEVICE1.ChooseDeleteHhData(device.DeviceTyp.Value, HhProt)
        If Not Success Then Exit Sub

        MousePointer = FTKL_IDX
        Call Buttons_Enable(False, True, True)
        cmdSetHhNull.Enabled = False

        dalvobex.Set_EpromAddr(1, -1)
        ' Each chosen protocol sends its own "C8" command at EPROM address 1 with a one-byte code.
        ' For example, choosing PR60 and PR500 sends "01" and then "04". The first failure ends
        ' the loop.
        For i = 1 To 3
            If HhProt(i) Then
                Select Case i
                    Case 1  ' PR30
                        dalvobex.Set_EpromHexBuf("02")
                    Case 2  ' PR60
                        dalvobex.Set_EpromHexBuf("01")
                    Case 3  'PR500
                        dalvobex.Set_EpromHexBuf("04")
                End Select
                Success = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, ar(4), ar(8), "C8", -1, 0, deviceX.IsProgramer, ret)
                If Success Then
                    ' Only PR30 also clears local data: handheld master rows, this handheld's rows
                    ' in quadalin.HandheldCmd, then a "YY" online command with the device number.
                    ' Other protocols just wait a second.
                    If i = 1 Then
                        HANDHELD1.Delete_HandheldStamm(device.DeviceNr, 0, True, delErr)
                        If delErr Then
                            Success = False
                            Exit For
                        End If

                        tbl = "quadalin.HandheldCmd"
                        where = "where " & "HandheldNr" & "=" & device.DeviceNr
                        sql = using2S("DELETE FROM # #", tbl, where)
                        Success = SQL_ExecDeleteStatement(TBL_HANDHELD_CMD, "", "", sql, 100, sqlErr, "", -1, True)
                        If Not Success Then Exit For

                        Call Send_OnlineCmd("YY", 0, 0, CStr(device.DeviceNr), True, 0, False)
                    Else
                        pause(1000)
                    End If
                Else
                    Exit For
                End If
            End If
        Next
        ' With no protocol chosen, Success is still True from the dialog, so the confirmation
        ' appears. The deleted flag is set only when PR30 or PR60 was chosen.
        If Success Then
            If HhProt(1) Or HhProt(2) Then Success = HANDHELD1.SetHhDeletedFlag(device.DeviceNr, True, True)
            If Success Then MsgBox1(LG(194), MsgBoxStyle.Information, "")
        End If

        cmdSetHhNull.Enabled = True
        Call Buttons_Enable(True, True, True)
        MousePointer = 0

    End Sub

    Private Sub deviceF_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Not e.Shift And Not e.Control And Not e.Alt Then
            Select Case e.KeyCode
                Case 112            'F1
                    els5F.ShowHelpContextID(Me.HelpContextID)
            End Select
        End If

        ' Ctrl+Shift+F8 or F9 stores the key in Form_Keycode and starts Timer2 at 1 ms, so the
        ' work runs on a timer tick after this event returns.
        If e.Control And e.Shift Then
            Select Case e.KeyCode
                Case 119         'F8
                    Form_Keycode = e.KeyCode
                    Timer2.Interval = 1
                    Timer2.Enabled = True
                Case 120        'F9
                    Form_Keycode = e.KeyCode
                    Timer2.Interval = 1
                    Timer2.Enabled = True
            End Select
        End If
    End Sub

    Private Sub deviceF_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' A character whose code equals DXS1_IDX is replaced by a Tab keystroke, moving focus
        ' onward, and the original key is suppressed.
        Select Case Asc(e.KeyChar)
            Case DXS1_IDX
                System.Windows.Forms.SendKeys.SendWait("{Tab}")
                e.Handled = True
        End Select
    End Sub

End Class
