' Adapts the device form to what is chosen in its combo boxes: IP device type, mandant,
' out-of-field setting and SPS configuration, plus the Delete key on the SPS list. The IP-device
' handler sorts the selected item data into RF, no-port, no-IP and level-3 cases, then sets the
' configuration button caption, shows or locks the address fields and fills default address and
' port text. The mandant, out-of-field and SPS handlers do nothing while Activating or
' Deactivating is set. The IP-device handler still runs then, but skips its version check and its
' text defaults, so values loaded with the form are kept. The SPS handler rebuilds office and
' timing fields from hex pairs kept in control Tags.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports cyvilor

Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so Handles clauses can bind to them: cmdRFNM and cbRFOnlineCards are
    ''' driven by the IP-device handler, and the office, wait and AP controls by the SPS handler.
    ''' </summary>
    Public WithEvents tsmZuo_Insert As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents tsmZuo_Delete As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents lblOfficeZE As System.Windows.Forms.Label
    Public WithEvents txtOfficeZE As ctrl_txt
    Public WithEvents cmdRFNM As System.Windows.Forms.Button
    Public WithEvents cbRFOnlineCards As ctrl_cb
    Public WithEvents txtWaitTrsp2 As ctrl_txt
    Public WithEvents lblWaitTrsp2 As System.Windows.Forms.Label
    Public WithEvents txtAPDuration As ctrl_txt
    Public WithEvents lblAPReset As System.Windows.Forms.Label
    Public WithEvents lblAPDuration As System.Windows.Forms.Label
    Public WithEvents txtAPReset As ctrl_txt

    ''' <summary>
    ''' Recomputes the whole IP section from the selected item data on every change, so each branch
    ''' must set every control it depends on rather than rely on a previous selection.
    ''' </summary>
    Private Sub cbIPDevice_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbIPDevice.SelectedIndexChanged

        Dim NoPort As Boolean
        Dim NoIp As Boolean
        Dim IsLevel3 As Boolean
        Dim IsRFIP As Boolean

        Dim cbIpItemData As Integer
        Dim defaultIP As String = "0.0.0.0"
        Dim strOnlineReg As String
        Dim strDeviceType As String
        Dim nxt As Integer
        Dim DXS3Val As String

        ' The RF online card controls are hidden and cleared on every change; later in this
        ' handler only the item 5 branch can show cmdRFNM again.
        lblRFOnlineCards.Visible = False
        cbRFOnlineCards.Visible = False
        cbRFOnlineCards.Clear()
        cmdRFNM.Visible = False

        cbIpItemData = Me.cbIPDeviceItemData()

        ' Version gate for device type "47": an empty ar(DXS3_IDX) leaves nxt at 0, which is then
        ' compared against DXI4_IDX as is. Setting SelectedIndex to 0 raises this handler again
        ' for index 0 before Exit Sub.
        If Not Me.Activating AndAlso Not Me.Deactivating AndAlso Me._DeviceTyp2 = "47" AndAlso cbIpItemData > 0 AndAlso Not DO_DEBUGMODE Then
            DXS3Val = Me.ar(DXS3_IDX)
            If DXS3Val IsNot Nothing AndAlso DXS3Val.Length > 0 Then nxt = valI(DXS3Val, False)
            If nxt < DXI4_IDX Then
                Dim msg_nextVersion As String
                ' xLG_PG equal to 1 selects the German text; any other value gives the English
                ' one.
                If xLG_PG = 1 Then
                    msg_nextVersion = """ELS Pro"" kann erst ab Version V2.0 online betrieben werden.!"
                Else
                    msg_nextVersion = """ELS Pro"" can be operated only from version V2.0 online.!"
                End If
                MsgBox1(msg_nextVersion, MsgBoxStyle.Information, "")
                cbIPDevice.SelectedIndex = 0
                Exit Sub
            End If
        End If

        strOnlineReg = Me.ar(6)
        ' Items 2, 3 and 4 are the RF cases; the Select blocks below only handle items 5 to 8 when
        ' not RF.
        IsRFIP = cbIpItemData = 2 Or cbIpItemData = 3 Or cbIpItemData = 4
        If IsRFIP = False Then
            ' Item 5 is no-port, 6 is no-port and level 3, 7 is no-IP, and 8 is no-IP and level 3;
            ' for example, item 6 sets both NoPort and IsLevel3.
            Select Case cbIpItemData
                Case 5
                    NoPort = True
                Case 6
                    NoPort = True
                    IsLevel3 = True
                Case 7
                    NoIp = True
                Case 8
                    NoIp = True
                    IsLevel3 = True
            End Select

            ' Defaults are written only when ar(6) is empty, so a registered online address is
            ' never overwritten here.
            Select Case cbIpItemData
                Case 5, 7
                    If strOnlineReg = "" Then
                        Me.txtEdit(5).Text = ""
                        Me.txtEdit(DXS3_IDX).Text = "255.255.255.0"
                        Me.txtEdit(16).Text = defaultIP
                    End If
                Case 6, 8
                    If strOnlineReg = "" Then
                        Me.txtEdit(5).Text = defaultIP
                        Me.txtEdit(DXS3_IDX).Text = defaultIP
                        Me.txtEdit(16).Text = defaultIP
                    End If
            End Select
        End If

        ' Any exception from the lookup is caught: device type "FF" then uses LG(1040), and every
        ' other type gets an empty name.
        Try
            strDeviceType = xDeviceTypen(valHexStrI(Me._DeviceTyp2))
        Catch ex As Exception
            If Me._DeviceTyp2 = "FF" Then
                strDeviceType = LG(1040)
            Else
                strDeviceType = ""
            End If
        End Try

        ' Caption priority: item 4 first, then no-port, then no-IP, then IsAcm3FDevice. Items 2
        ' and 3 have neither flag, so they reach the last two branches.
        If cbIpItemData = 4 Then
            Me.cmdConfigIPDevice.Text = LG(494) & " - ELS RF NetManager"
        ElseIf NoPort Then
            If Me._DeviceTyp2 = "48" Or Me._DeviceTyp2 = "28" Or Me._DeviceTyp2 = "29" Then
                Me.cmdConfigIPDevice.Text = LG(494) & " - ELS ACM RF NetManager V7/V8"
            Else
                Me.cmdConfigIPDevice.Text = LG(494) & " - ENiQ ACM RF NetManager"
            End If
        ElseIf NoIp Then
            Me.cmdConfigIPDevice.Text = LG(494) & " - " & strDeviceType
        ElseIf IsAcm3FDevice Then
            Me.cmdConfigIPDevice.Text = LG(494) & " - DOM ITT (NetManager)"
        Else
            Me.cmdConfigIPDevice.Text = LG(494) & " - ELS NetManager"
        End If

        ' In SelectOnly mode only the visibility of the RF address fields is updated; enablement,
        ' button visibility and default texts are left untouched.
        If Me.SelectOnly Then
            Me.lblEdit(37).Visible = IsRFIP  'froIP
            Me.lblEdit(38).Visible = IsRFIP  'toIP
            Me.lblEdit(39).Visible = IsRFIP  'hostIP
            Me.txtEdit(15).Visible = IsRFIP  'toTxt
            Me.txtEdit(16).Visible = IsRFIP  'hostTxt
            Exit Sub
        End If

        ' Item data 0 disables and hides the whole address section.
        If cbIpItemData = 0 Then


            Me.txtEdit(5).Enabled = (False)
            Me.txtEdit(6).Enabled = (False)


            Me.lblEdit(37).Visible = (False)
            Me.lblEdit(38).Visible = (False)
            Me.lblEdit(39).Visible = (False)
            Me.txtEdit(15).Visible = (False)            'toTxt
            Me.txtEdit(16).Visible = (False)            'hostTxt


            Me.cmdConfigIPDevice.Visible = (False)
            Me.chkRS232IPConfig.Visible = (False)


            ' Address and port are cleared outside activation only, so values loaded with the form
            ' survive.
            If (Me.Activating Or Me.Deactivating) = (False) Then
                Me.txtEdit(5).Text = ""
                Me.txtEdit(6).Text = "0"
            End If

            ' This can only turn the combo off, never back on; it locks when ELSLINE_ONLINE2 is
            ' set and the device has a line number above 0.
            If ((Me.IsAcm1Device Or Me.IsAcm2Device) Or Me.IsAcm3Device) = True Then
                If (Me.cbIPDevice.Enabled) Then
                    Me.cbIPDevice.Enabled = Not (ELSLINE_ONLINE2 And device.LineNr > 0)
                End If
            End If

        Else

            Me.txtEdit(5).Enabled = (True)
            Me.txtEdit(6).Enabled = (True)
            Me.txtEdit(15).Enabled = (True)
            Me.txtEdit(16).Enabled = (True)

            Me.lblEdit(37).Visible = IsRFIP
            Me.lblEdit(38).Visible = IsRFIP
            Me.lblEdit(39).Visible = IsRFIP
            Me.txtEdit(15).Visible = IsRFIP
            Me.txtEdit(16).Visible = IsRFIP

            If Me.IsXxxMFDevice Then
                Me.chkRS232IPConfig.Text = Me.chkRS232IPConfig.Tag & " >>> RF"

                If IsLevel3 Then
                    Me.lblEdit(37).Visible = Not (Me.txtEdit(15).Text = defaultIP)    'froIP
                    Me.lblEdit(38).Visible = Not (Me.txtEdit(16).Text = defaultIP)    'toIP
                    Me.lblEdit(39).Visible = NoPort                                   'hostIP
                    Me.txtEdit(15).Visible = Not (Me.txtEdit(15).Text = defaultIP)    'toTxt
                    Me.txtEdit(16).Visible = Not (Me.txtEdit(16).Text = defaultIP)    'hostTxt
                Else
                    Me.lblEdit(37).Visible = True            'froIP
                    Me.lblEdit(38).Visible = True           'toIP
                    Me.lblEdit(39).Visible = NoPort   'hostIP
                    Me.txtEdit(15).Visible = True            'toTxt
                    Me.txtEdit(16).Visible = True          'hostTxt
                End If
            Else
                Me.chkRS232IPConfig.Text = Me.chkRS232IPConfig.Tag & " >>> RS232"
            End If

            ' The configuration button and the RS232 checkbox appear only for RF items or
            ' IsXxxMFDevice devices.
            Me.cmdConfigIPDevice.Visible = IsRFIP Or (Me.IsXxxMFDevice)
            Me.chkRS232IPConfig.Visible = IsRFIP Or (Me.IsXxxMFDevice)

            ' Precedence: handheld type first, then RF, then IsXxxMFDevice. A device matching none
            ' of them keeps the fields enabled as set above.
            If Me.IsTyp08Hheld Then
                Me.txtEdit(5).Enabled = (True)
                Me.txtEdit(6).Enabled = (True)

            ElseIf IsRFIP Then
                ' Address fields lock only when both ar(DXC3_IDX) and the online registration are
                ' non-empty. The port field is always locked for RF.
                Dim zugewUseOnlineIP As Boolean = ar(DXC3_IDX) <> "" And strOnlineReg <> ""

                Me.txtEdit(5).Enabled = Not (zugewUseOnlineIP)
                Me.txtEdit(6).Enabled = (False)

                Me.txtEdit(15).Enabled = Not (zugewUseOnlineIP)
                Me.txtEdit(16).Enabled = Not (zugewUseOnlineIP)

                If Me.cbIPDevice.Enabled Then
                    Me.cbIPDevice.Enabled = Not (ELSLINE_ONLINE2 And zugewUseOnlineIP And device.LineNr > 0)
                End If


            ElseIf Me.IsXxxMFDevice Then
                Dim zugewUseOnlineIP As Boolean = strOnlineReg <> defaultIP
                If zugewUseOnlineIP Then zugewUseOnlineIP = ar(DXC3_IDX) <> "" And strOnlineReg <> ""

                Me.txtEdit(5).Enabled = Not (zugewUseOnlineIP Or IsLevel3)
                Me.txtEdit(6).Enabled = (False)

                Me.txtEdit(15).Enabled = Not (zugewUseOnlineIP Or IsLevel3)
                Me.txtEdit(16).Enabled = Not (zugewUseOnlineIP Or IsLevel3)

                ' Item 5 without an assignment shows cmdRFNM; if both device checks are true, the
                ' second tooltip replaces the first. Items 5 and 6 refill the online card list
                ' unless IsAcmRFNM is set.
                Select Case cbIpItemData
                    Case 5
                        If Not zugewUseOnlineIP Then
                            If MIFARE1.IsElsTWDevice(Me._DeviceTyp2, False) Then
                                Me.cmdRFNM.Visible = True
                                Dim TT As String = TTText(using1S(LG(1803), "ELS ACM RF NetManager V7/V8"))
                                Me.ToolTip1.SetToolTip(cmdRFNM, TT)
                            End If
                            If MIFARE1.IsENiQDevice(Me._DeviceTyp2, False) Then
                                Me.cmdRFNM.Visible = True
                                Dim TT As String = TTText(using1S(LG(1803), "ENiQ ACM RF NetManager"))
                                Me.ToolTip1.SetToolTip(cmdRFNM, TT)
                            End If
                        End If
                        If Not IsAcmRFNM Then Fill_cbRFOnlineCards()

                    Case 6
                        If DO_DEBUGMODE Then
                            If Not Me.txtEdit(5).Enabled AndAlso Me.txtEdit(5).Text <> defaultIP Then
                                Me.txtEdit(5).Enabled = True
                            End If
                        End If
                        If Not IsAcmRFNM Then Fill_cbRFOnlineCards()


                    Case 8
                        If DO_DEBUGMODE Then
                            If Not Me.txtEdit(5).Enabled AndAlso Me.txtEdit(5).Text <> defaultIP Then
                                Me.txtEdit(5).Enabled = True
                            End If
                        End If

                End Select

                If Me.cbIPDevice.Enabled Then
                    Me.cbIPDevice.Enabled = Not (ELSLINE_ONLINE2 And zugewUseOnlineIP And device.LineNr > 0)
                End If

            End If


            ' Outside activation the address is filled only when empty: the online registration
            ' comes first, and handheld devices fall back to "LocalHost". The port is always
            ' overwritten.
            If (Me.Activating Or Me.Deactivating) = (False) Then
                If Me.txtEdit(5).Text = "" Then
                    If strOnlineReg <> "" Then
                        Me.txtEdit(5).Text = strOnlineReg
                    ElseIf IsTyp08Hheld Then
                        Me.txtEdit(5).Text = "LocalHost"
                    End If
                End If

                ' Port defaults in order: 18018 for handheld, 10002 for RF, the UDP device port
                ' for IsXxxMFDevice, and 8000 otherwise.
                If Me.IsTyp08Hheld Then
                    Me.txtEdit(6).Text = CStr(18018)
                ElseIf IsRFIP Then
                    Me.txtEdit(6).Text = CStr(10002)
                ElseIf Me.IsXxxMFDevice Then
                    Dim portDevice As Integer
                    portDevice = MIFARE1.Get_UDP_DevicePort("")
                    Me.txtEdit(6).Text = CStr(portDevice)
                Else
                    Me.txtEdit(6).Text = CStr(8000)
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Flags a mandant change by comparing the item data with DeviceMandant; while changed,
    ''' cbHandheld is disabled if ZuoDeviceCBEnabled is set.
    ''' </summary>
    Private Sub cbMandant_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbMandant.SelectedIndexChanged

        If (Me.Activating Or Me.Deactivating) = False Then
            Dim idx As Integer
            idx = GetItemData(Me.cbMandant, Me.cbMandant.SelectedIndex)

            Me.MandantChangedCB = idx <> Me.DeviceMandant
            If Me.ZuoDeviceCBEnabled Then Me.cbHandheld.Enabled = Not (Me.MandantChangedCB)

            ' The device lists are reloaded for the new mandant: assigned devices for a Zuo
            ' device, otherwise the list of Zuo devices.
            If deviceX.IsZuoDevice Then
                Get_Zugeordnete_Geraete(False)
            Else
                Get_ZuoDevices()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Any index other than 0 asks for confirmation until OutOfFieldWarnDone is set by a Yes
    ''' answer.
    ''' </summary>
    Private Sub cbOutOfField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbOutOfField.SelectedIndexChanged


        If (Me.Activating Or Me.Deactivating) = False Then
            If Me.cbOutOfField.SelectedIndex <> 0 Then
                If Not OutOfFieldWarnDone Then
                    Dim msg As String = LG(1243) & LG(1244) & vbCrLf & vbCrLf & LG(1245)
                    Dim answer As MsgBoxResult = MsgBox1(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "")
                    ' On No, resetting to index 0 raises this handler again, and it does nothing
                    ' for index 0.
                    If answer = MsgBoxResult.No Then
                        Me.cbOutOfField.SelectedIndex = 0
                        Exit Sub
                    Else
                        OutOfFieldWarnDone = True
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Bsl, IsXxxMFDevice and type "47" devices only get field layout changes and exit early; other
    ''' non-Pro devices load the SPS configuration.
    ''' </summary>
    Private Sub cbSPSConfig_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSPSConfig.SelectedIndexChanged


        If Me.Activating Or Me.Deactivating Then Exit Sub

        If Me.IsBslDevice Or Me.IsXxxMFDevice Or Me._DeviceTyp2 = "47" Then
            Dim SelIdx As Integer = Me.cbSPSConfig.SelectedIndex
            Dim ShowOfficeZE As Boolean

            ' Indexes 2 and 3 always show the office field, while 1 and 4 show it only for
            ' IsXxxMFDevice. Index 0 hides it, so a Bsl device at index 1 sees no office field.
            Select Case SelIdx
                Case 1
                    ShowOfficeZE = IsXxxMFDevice
                Case 2, 3
                    ShowOfficeZE = True
                Case 4
                    ShowOfficeZE = IsXxxMFDevice
            End Select

            If ShowOfficeZE Then
                If IsXxxMFDevice Then
                    Select Case SelIdx
                        Case 1
                            Me.lblOfficeZE.Text = Format2(LG(119), LG(1447)) & " :"
                        Case 2
                            Me.lblOfficeZE.Text = Format2(LG(119), AddHdLR(LG(1556)) & " - " & LG(1557) & "-1/2") & " :"
                        Case 3
                            Me.lblOfficeZE.Text = Format2(LG(119), LG(1173) & " - " & LG(1583)) & " :"
                        Case 4
                            Me.lblOfficeZE.Text = Format2(LG(119), LG(1448)) & " :"
                    End Select
                Else
                    Me.lblOfficeZE.Text = Format2(LG(119), AddHdLR(LG(1556))) & " :"
                End If
            End If

            Me.lblOfficeZE.Visible = ShowOfficeZE
            Me.txtOfficeZE.Visible = ShowOfficeZE

            ' For IsXxxMFDevice all timing controls are hidden first, and only those belonging to
            ' the selected index are shown again.
            If IsXxxMFDevice Then
                Me.lblWaitTrsp2.Visible = False
                Me.txtWaitTrsp2.Visible = False
                Me.lblAPDuration.Visible = False
                Me.txtAPDuration.Visible = False
                Me.lblAPReset.Visible = False
                Me.txtAPReset.Visible = False
                Me.chkLPMode.Visible = False

                Select Case SelIdx
                    Case 1
                        ' txtWaitTrsp2.Tag holds two-character hex pairs: with Tag "0A14", index 1
                        ' reads "0A" and index 2 reads "14", each converted by valHexStrI.
                        Dim TagStr As String = CStr(Me.txtWaitTrsp2.Tag)
                        Me.txtWaitTrsp2.Text = CStr(valHexStrI(Mid(TagStr, 1, 2)))
                        Me.lblWaitTrsp2.Visible = True
                        Me.txtWaitTrsp2.Visible = True
                        Me.chkLPMode.Checked = False
                    Case 2
                        Dim TagStr As String = CStr(Me.txtWaitTrsp2.Tag)
                        Me.txtWaitTrsp2.Text = CStr(valHexStrI(Mid(TagStr, 3, 2)))
                        ' For index 2 the wait field shows only while LP mode is unchecked.
                        ' Indexes 1 and 4 clear LP mode because they hide its checkbox.
                        Me.lblWaitTrsp2.Visible = Not Me.chkLPMode.Checked
                        Me.txtWaitTrsp2.Visible = Not Me.chkLPMode.Checked
                        Me.chkLPMode.Visible = True
                    Case 4
                        ' The two Tags are joined; when txtAPDuration.Tag is two characters,
                        ' characters 3-4 come from txtAPReset.Tag. Each pair is passed to
                        ' Minutes15ToTimeStr.
                        Dim TagStr As String = CStr(Me.txtAPDuration.Tag) & CStr(Me.txtAPReset.Tag)
                        Dim Minutes15 As Integer = valHexStrI(Mid(TagStr, 1, 2))
                        Me.txtAPDuration.Text = Minutes15ToTimeStr(Minutes15)
                        Minutes15 = valHexStrI(Mid(TagStr, 3, 2))
                        Me.txtAPReset.Text = Minutes15ToTimeStr(Minutes15)
                        Me.lblAPDuration.Visible = True
                        Me.txtAPDuration.Visible = True
                        Me.lblAPReset.Visible = True
                        Me.txtAPReset.Visible = True
                        Me.chkLPMode.Checked = False
                End Select
            End If

            Exit Sub
        End If

        ' Non-Pro devices pass the item data of the selection, the SPS_ConfigNr field and the
        ' device number on to the SPS configuration loader.
        If Not Me.IsProDevice Then
            Dim idx As Integer
            idx = GetItemData(Me.cbSPSConfig, Me.cbSPSConfig.SelectedIndex)
            SPS1.Get_SPS_Config_deviceF(Me._DeviceTyp2, idx, Me.SPS_ConfigNr, device.DeviceNr)
        End If

    End Sub

    ''' <summary>
    ''' Only a plain Delete key counts, with no Shift, Control or Alt held, and only for devices
    ''' that are none of Ptg, Bsl, Pro or IsXxxMFDevice.
    ''' </summary>
    Private Sub cbSPSConfig_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbSPSConfig.KeyDown

        If Not Me.IsPtgDevice And Not Me.IsBslDevice And Not Me.IsProDevice And Not Me.IsXxxMFDevice Then

            Dim Dirty As Boolean
            Dirty = e.KeyCode = Keys.Delete
            If Dirty Then Dirty = Not (e.Shift Or e.Control Or e.Alt)

            If (UserIsDBA And Dirty) Then
                ' Needs a selected row and an SPS_ConfigNr above 0. Insert is hidden and "2" is
                ' stored in menuSEL, leaving the action to Timer1's tick after 10 ms.
                If (Me.cbSPSConfig.SelectedIndex >= 0) And (Me.SPS_ConfigNr > 0) Then
                    Me.tsmZuo_Insert.Visible = (False)
                    ' Delete is enabled only for a saved device (DeviceNr above 0) whose device
                    ' access rights have the ACCESS_DELETE bit set.
                    Me.tsmZuo_Delete.Enabled = (device.DeviceNr > 0) And ((USER1.ZUGRIFFSRECHT(ZGR_GERAETE) And ACCESS_DELETE) > 0)
                    Me.menuSEL.Value = "2"
                    Me.Timer1.Interval = 10
                    Me.Timer1.Enabled = True
                End If

            End If
        End If
    End Sub

End Class
