' Lets the user pick or detect a device type and serial number, and writes them into els_5.device.
' geraetenrF_Load sets captions and stores default label texts in Tag. geraetenrF_Shown then reads
' els_5.device.DeviceTyp and fills cbDeviceTyp from saved settings. For many types, unless Shift
' is held, it runs Handle_DeviceBroadcast2 or Handle_DeviceBroadcast4, checks the reply in
' xBroadcastData against ANLAGEN_NR and quadalin.Devices, sets service keys and shows production
' or configuration data in lblInfo. cmdOk_Click validates the serial, writes the result and saves
' the choice for the next opening, while Tag and DialogResult report the outcome to the caller.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class geraetenrF
    ''' <summary>
    ''' Starts as els_5.device.DeviceTyp.Value in geraetenrF_Shown and decides which combo items,
    ''' checks and labels apply. cmdOk_Click overwrites it with the first two characters of the
    ''' chosen item unless it is "42". For "42" it stays "42" and the chosen subtype goes to
    ''' DeviceTyp2 instead.
    ''' </summary>
    Private _DeviceTyp As String

    ''' <summary>
    ''' Records how the dialog is being left. It is ulLoading during geraetenrF_Load and ulUser once
    ''' geraetenrF_Shown finishes; cmdEsc_Click, cmdOk_Click and Unload set ulCancel, ulOk and
    ''' ulUnload respectively.
    ''' </summary>
    Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser 'XP

    ''' <summary>
    ''' Closes the dialog from code with an empty Tag, which sets this path apart from the "cancel"
    ''' and "ok" markers written by cmdEsc_Click and cmdOk_Click.
    ''' </summary>
    Public Sub Unload()
        Me.Tag = ""
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Resets the entry controls once cmdEsc_Click or cmdOk_Click is done with them; the combo is
    ''' disabled and hidden, the same state geraetenrF_Load starts from. Tag, DialogResult and
    ''' lblDeviceDesc are left as they are.
    ''' </summary>
    Private Sub geraetenrF_Clear_Fields()
        Me.cbDeviceTyp.Items.Clear()
        Me.cbDeviceTyp.Enabled = False
        Me.cbDeviceTyp.Visible = False
        Me.pic.Image = Nothing
        Me.txtDeviceSNr.Text = ""
        Me.lblInfo.Text = ""
        Me.lblDeviceNr.Text = ""
    End Sub

    'Escapes a value that is placed inside quotes of a SQL criteria
    Private Shared Function SqlText(ByVal value As String) As String
        ' Each single quote is doubled, so a serial such as A'B becomes A''B and stays inside the
        ' quotes of criteria like where DeviceSerienNr='#'. Values joined with AddHk, as in the
        ' Stamms lookups, do not pass through here.
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Setting DialogResult on a modally shown form closes it; the "cancel" Tag and ulCancel let
    ''' callers tell this path apart from OK and Unload.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        geraetenrF_Clear_Fields()
        UnloadMode = UnloadModeEnum.ulCancel 'XP
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel 'XP
    End Sub

    ''' <summary>
    ''' Takes the subtype from the first two characters of the selected combo item, checks the
    ''' serial text and, on success, writes DeviceTyp, DeviceTyp2 and DeviceSNr of els_5.device. It
    ''' saves the choice under a setting key that geraetenrF_Shown reads to preselect next time,
    ''' then closes with OK. A failed check returns with the dialog still open.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim tmpSnr As String
        Dim tmpDeviceSnr As Integer
        Dim tmpTyp As String
        '
        If Me.cbDeviceTyp.SelectedIndex < 0 Then
            ' Without a selected item no subtype can be derived, so the click only beeps.
            BeepZ()
            Exit Sub
        End If
        If _DeviceTyp = "42" Then
            ' For "42" the combo offers several product types. The chosen one, for example "4B"
            ' from the item "4B.", goes only to DeviceTyp2 while _DeviceTyp remains "42", which is
            ' why the settings Select below can still match Case "42".
            tmpTyp = Microsoft.VisualBasic.Strings.Left(VB6.GetItemString(Me.cbDeviceTyp, Me.cbDeviceTyp.SelectedIndex), 2)
            els_5.device.DeviceTyp2.Value = tmpTyp
        Else
            _DeviceTyp = Microsoft.VisualBasic.Strings.Left(VB6.GetItemString(Me.cbDeviceTyp, Me.cbDeviceTyp.SelectedIndex), 2)
            els_5.device.DeviceTyp2.Value = _DeviceTyp
        End If
        tmpSnr = Trim(Me.txtDeviceSNr.Text)
        If _DeviceTyp = "18" Then
            ' For type 18 the field takes up to three characters with an integer key check (set in
            ' geraetenrF_Shown). Values 1 to 254 become a composed serial: 7 is odd and gives
            ' PTG_CUSTOM_DATA & "1A" & hex0(7, 2), while 8 gives PTG_CUSTOM_DATA & "1B" & hex0(8,
            ' 2). Zero, negative values and 255 or more are marked invalid with -1.
            tmpDeviceSnr = valI(tmpSnr, False)
            If (tmpDeviceSnr < 1) Or (tmpDeviceSnr > 254) Then
                tmpDeviceSnr = -1
            Else
                If (tmpDeviceSnr Mod 2) = 1 Then
                    'Antenne BST1
                    tmpSnr = PTG_CUSTOM_DATA & "1A" & hex0(tmpDeviceSnr, 2)
                Else
                    'Antenne BST2
                    tmpSnr = PTG_CUSTOM_DATA & "1B" & hex0(tmpDeviceSnr, 2)
                End If
            End If
        Else
            ' All other types enter up to eight hexadecimal characters. A result of 0 from
            ' valHexStrI is treated as invalid, so a serial that reads as zero is refused.
            tmpDeviceSnr = valHexStrI(tmpSnr)
            If tmpDeviceSnr = 0 Then tmpDeviceSnr = -1
        End If
        ' The warning LG(405) is shown and focus returns to the serial field so the entry can be
        ' corrected; nothing has been written to els_5.device at this point.
        If tmpDeviceSnr = -1 Then
            MsgBox1(els_5.LG(405), MsgBoxStyle.Exclamation, "")
            Me.txtDeviceSNr.Focus()
            Exit Sub
        End If
        'return ok...
        Me.Tag = "ok"
        ' These writes happen only after every check has passed. DeviceSNr receives tmpSnr as
        ' built above, which for type 18 is the composed value rather than the typed digits.
        els_5.device.DeviceTyp.Value = _DeviceTyp
        'wird per default auf 8-stellig gesetzt...
        els_5.device.DeviceSNr.Value = str0S(tmpSnr, 8)
        ' Each group of subtypes has its own setting key, matching the key geraetenrF_Shown reads
        ' for the same family. For example, a device of type 31 saved as "35" under
        ' geraetenrF_ACM_Les makes the next opening preselect "35.". Types outside these lists
        ' save nothing.
        Select Case _DeviceTyp
            Case "21", "22"
                SaveSetting(AppTitle, "Settings", "geraetenrF_PRO_Bsl", _DeviceTyp)
            Case "31", "33", "35"
                SaveSetting(AppTitle, "Settings", "geraetenrF_ACM_Les", _DeviceTyp)
            Case "32", "34", "36"
                SaveSetting(AppTitle, "Settings", "geraetenrF_ACM_Stg", _DeviceTyp)
            Case "42"
                ' Because _DeviceTyp stays "42" on this path, the subtype held in DeviceTyp2 is
                ' saved instead, matching the geraetenrF_Typ_42 lookup in geraetenrF_Shown.
                SaveSetting(AppTitle, "Settings", "geraetenrF_Typ_42", els_5.device.DeviceTyp2.Value)
            Case "40", "41", "49", "4B", "4D", "4F"
                SaveSetting(AppTitle, "Settings", "geraetenrF_PRO_Zyl", _DeviceTyp)
            Case "50", "58", "5C"
                SaveSetting(AppTitle, "Settings", "geraetenrF_PRO_Zyl_MF", _DeviceTyp)
        End Select
        ' Clearing before DialogResult is set leaves the controls empty once the modal dialog
        ' closes; the result is kept only in els_5.device.
        geraetenrF_Clear_Fields()
        UnloadMode = UnloadModeEnum.ulOk 'XP
        Me.DialogResult = System.Windows.Forms.DialogResult.OK 'XP
    End Sub

    Private Sub geraetenrF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 opens help only when no Shift, Control or Alt modifier is held.
        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case eventArgs.KeyCode
                Case System.Windows.Forms.Keys.F1
                    els5F.ShowHelpContextID(0)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Enter on the form acts like the OK button. A Tab is sent first to move focus away from the
    ''' current control, then after a 100 ms pause cmdOk_Click runs. Handled is set so the Enter key
    ''' is not processed further.
    ''' </summary>
    Private Sub geraetenrF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If Asc(eventArgs.KeyChar) = 13 Then
            System.Windows.Forms.SendKeys.SendWait("{Tab}")
            pause(100)
            cmdOk_Click(cmdOK, New System.EventArgs())
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Sends the request "YA*" after Set_DataAddr(0, -1) and hands the reply back through
    ''' ExtReaders. The result is True only when Send_DomCom succeeds; otherwise it keeps its
    ''' default False. geraetenrF_Shown stores the reply in els_5.device.ExtReadersReadFromDevice
    ''' for type 26.
    ''' </summary>
    Private Function Get_DOM_MFDeviveExtReaders(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String,
                                                ByRef ExtReaders As String) As Boolean
        Dim tmpInfo As String
        tmpInfo = "YA*"
        DOMCOM1.domcom5e.Set_DataAddr(0, -1)
        If Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, tmpInfo, -2, 2, False, ExtReaders) Then
            Get_DOM_MFDeviveExtReaders = True
        End If
    End Function

    ''' <summary>
    ''' Sends "P6*" and classifies the device from the two characters at positions 9 and 10 of the
    ''' reply. The ByRef flags are only ever set to True here, never cleared, so callers pass fresh
    ''' locals. A failed request returns False and leaves only the description in lblInfo; a
    ''' successful reply returns True even when no flag was set.
    ''' </summary>
    Private Function Get_DOM_MFDeviceConfig(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String,
                                            ByRef IsAcmTERM As Boolean, ByRef IsAcmRFNM As Boolean, ByRef IsAcmITT As Boolean) As Boolean
        Dim tmpInfo As String
        Dim tmpData As String
        Dim tmpXDesc As String
        Dim lNummer As Integer
        tmpData = ""
        tmpInfo = "P6*"
        DOMCOM1.domcom5e.Set_DataAddr(0, -1)
        If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, tmpInfo, -2, 2, False, tmpData) Then
            lblInfo.Text = vbNewLine & DeviceDesc
        Else
            tmpXDesc = vbNewLine & DeviceDesc
            lNummer = valHexStrI(Mid(tmpData, 9, 2))
            ' The tests run in order and stop at the first group that matches. For 82 (64 + 16 +
            ' 2), bit 16 is set, so only bit 2 is looked at and the device counts as
            ' RF-NetManager; bit 64 is never reached. For 65 (64 + 1), bit 16 is clear while bits
            ' 64 and 1 are set, giving ITT. For 1, the mask 240 gives 0 and bit 1 marks a
            ' terminal.
            If (lNummer And 16) = 16 Then
                'ACM RF-NetManager
                If (lNummer And 2) = 2 Then
                    tmpXDesc = DeviceDesc & vbNewLine & "RF-NetManager"
                    IsAcmRFNM = True
                End If
            ElseIf (lNummer And 64) = 64 Then
                'ACM ITT
                If (lNummer And 1) = 1 Then
                    tmpXDesc = DeviceDesc & vbNewLine & "ITT"
                    IsAcmITT = True
                End If
            ElseIf (lNummer And 240) = 0 Then
                'Terminal
                If (lNummer And 1) = 1 Then
                    tmpXDesc = DeviceDesc & vbNewLine & "Terminal"
                    IsAcmTERM = True
                End If
            Else
                ' Reached when a high bit other than 16 or 64 is set, for example 32. The same
                ' plain text also remains when a group matches but its second bit is clear, such
                ' as 16 alone; no flag is set in either case.
                tmpXDesc = vbNewLine & DeviceDesc
            End If
            lblInfo.Text = tmpXDesc
            Get_DOM_MFDeviceConfig = True
        End If
    End Function

    ''' <summary>
    ''' Reads up to two production-data blocks from the device, parses them into the shared
    ''' DOMProddataSC and DOMProddata structures and writes a summary to lblInfo. It returns False
    ''' only when the second request fails. Types outside the listed cases return True without any
    ''' request, and a reply that cannot be parsed also returns True after a red error text.
    ''' </summary>
    Private Function Get_DOM_MFProdData(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String) As Boolean
        Dim tmpInfo2 As String
        Dim tmpInfo As String
        Dim tmpData2 As String, tmpData As String
        Dim tmpXDesc As String
        Dim tmpProdDat As String
        Dim tmpMode As Integer
        Dim Get_DOM_MFProdDataSC_OK As Boolean
        Dim Get_DOM_MFProdData_OK As Boolean
        Get_DOM_MFProdDataSC_OK = False
        Get_DOM_MFProdData_OK = False
        tmpProdDat = ""
        tmpData = ""
        tmpData2 = ""
        tmpMode = -2
        ' Type 47 uses the dalvobex EPROM address and mode -1; all others use the domcom5e data
        ' address and mode -2. Types 28, 29, 50, 58 and 5C skip the first request and fetch only
        ' the second block.
        Select Case DeviceTyp
            Case "47"
                tmpInfo = "U6" : tmpInfo2 = "R6"
                tmpMode = -1
                DOMCOM1.dalvobex.Set_EpromAddr(0, -1)
            Case "48", "53"
                tmpInfo = "9*" : tmpInfo2 = "Q*"
                DOMCOM1.domcom5e.Set_DataAddr(0, -1)
            Case "28", "29"
                tmpInfo = "" : tmpInfo2 = "Q*"
                DOMCOM1.domcom5e.Set_DataAddr(0, -1)
            Case "50", "58", "5C"
                tmpInfo = "" : tmpInfo2 = "Q*"
                DOMCOM1.domcom5e.Set_DataAddr(0, -1)
            ' Types without production data, for example 26 as passed by Handle_ELSProBroadcast,
            ' only get their description shown and count as success.
            Case Else
                lblInfo.Text = vbNewLine & DeviceDesc
                Get_DOM_MFProdData = True
                Exit Function
        End Select
        ' A failed first request is not fatal: lblInfo is reset and the second request is still
        ' sent. The SC block below is then parsed only if tmpData has the required length.
        If tmpInfo <> "" Then
            If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, tmpInfo, tmpMode, 2, False, tmpData) Then
                lblInfo.Text = vbNewLine & DeviceDesc
            End If
        End If
        If Not Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, tmpInfo2, tmpMode, 2, False, tmpData2) Then
            lblInfo.Text = vbNewLine & DeviceDesc
            Get_DOM_MFProdData = False
            Exit Function
        End If

        ' The SC block is accepted only at exactly 68 characters and only if its converted text
        ' contains no "." at all. The field offsets then cover characters 1 to 34 of that text
        ' (2+2+2+3+2+4+3+3+3+8+2).
        If tmpData.Length = 68 Then 'SC- Prod Tags
            tmpXDesc = Hex2AsciiStr(tmpData)
            If InStr(tmpXDesc, ".") = 0 Then
                With DOMProddataSC
                    ._01_HW_M = Mid(tmpXDesc, 1, 2)
                    ._02_HW_E = Mid(tmpXDesc, 3, 2)
                    ._03_ProdJahr = Mid(tmpXDesc, 5, 2)
                    ._04_ProdTag = Mid(tmpXDesc, 7, 3)
                    ._05_ProdTyp = Mid(tmpXDesc, 10, 2)
                    ._06_ProdLfdNr = Mid(tmpXDesc, 12, 4)
                    ._07_ProdVariante = Mid(tmpXDesc, 16, 3)
                    ._08_ALen = Mid(tmpXDesc, 19, 3)
                    ._09_ILen = Mid(tmpXDesc, 22, 3)
                    ._10_KMat = Mid(tmpXDesc, 25, 8)
                    ._11_Reserve = Mid(tmpXDesc, 33, 2)
                End With
                Get_DOM_MFProdDataSC_OK = True
            End If
        End If
        ' The second block must be exactly 56 characters. Its fields cover characters 1 to 28 of
        ' the converted text (2+2+2+3+2+3+1+1+3+3+3+1+2), and a "." anywhere rejects it.
        If tmpData2.Length = 56 Then 'Prodtags
            tmpXDesc = Hex2AsciiStr(tmpData2)
            If InStr(tmpXDesc, ".") = 0 Then
                With DOMProddata
                    ._01_HW_M = Mid(tmpXDesc, 1, 2)
                    ._02_HW_E = Mid(tmpXDesc, 3, 2)
                    ._03_ProdJahr = Mid(tmpXDesc, 5, 2)
                    ._04_ProdTag = Mid(tmpXDesc, 7, 3)
                    ._05_ProdTyp = Mid(tmpXDesc, 10, 2)
                    ._06_ProdLfdNr = Mid(tmpXDesc, 12, 3)
                    ._07_TRS = Mid(tmpXDesc, 15, 1)
                    ._08_OEM = Mid(tmpXDesc, 16, 1)
                    ._09_ProdVariante = Mid(tmpXDesc, 17, 3)
                    ._10_ALen = Mid(tmpXDesc, 20, 3)
                    ._11_ILen = Mid(tmpXDesc, 23, 3)
                    ._12_X = Mid(tmpXDesc, 26, 1)
                    ._13_Reserve = Mid(tmpXDesc, 27, 2)
                    ' When the SC block was parsed, its two length fields replace those of this
                    ' block; otherwise a value of "FFF" in either field is replaced by "000".
                    If Get_DOM_MFProdDataSC_OK Then
                        ._10_ALen = DOMProddataSC._08_ALen
                        ._11_ILen = DOMProddataSC._09_ILen
                    Else
                        If ._10_ALen = "FFF" Then ._10_ALen = "000"
                        If ._11_ILen = "FFF" Then ._11_ILen = "000"
                    End If
                    ' tmpProdDat joins the year, day and serial-number fields, so "09", "123" and
                    ' "045" give "09123045". _14_AIK then holds valI of ALen, valI of ILen and
                    ' tmpProdDat, separated by semicolons.
                    tmpProdDat = ._03_ProdJahr & ._04_ProdTag & ._06_ProdLfdNr
                    ._14_AIK = valI(._10_ALen, False) & ";" & valI(._11_ILen, False) & ";" & tmpProdDat
                End With
                Get_DOM_MFProdData_OK = True
            End If
        End If
        tmpXDesc = DeviceDesc & vbNewLine

        ' The short display needs both blocks. If only the SC block parsed, control falls through
        ' to the error branch, because the date line in both success branches comes from
        ' tmpProdDat, which only the second block fills.
        If Get_DOM_MFProdDataSC_OK And Get_DOM_MFProdData_OK Then
            'NUR DAS NOTWENDIGSTE ANZEIGEN... (03.02.2009)
            With DOMProddataSC
                tmpXDesc = Format2(DeviceDesc, ._10_KMat) & vbNewLine
                tmpXDesc = tmpXDesc & using1S(LG(1598), tmpProdDat) & vbNewLine ' produktionsdatum + chipsnr
                tmpXDesc = tmpXDesc & using1S(LG(1599), ._08_ALen) & " / " & using1S(LG(1600), ._09_ILen) ' alen , ilen
            End With
            lblInfo.Text = tmpXDesc
        ElseIf Get_DOM_MFProdData_OK Then
            With DOMProddata
                tmpXDesc = DeviceDesc & vbNewLine & using1S(LG(1598), tmpProdDat) & vbNewLine 'produktionsdatum + chipsnr
                ' Types 28 and 29 never request the SC block, and their length fields are left out
                ' of the text, so only the description and production date are shown.
                If Not ((DeviceTyp = "28") Or (DeviceTyp = "29")) Then
                    tmpXDesc = tmpXDesc & using1S(LG(1599), ._10_ALen) & " / " & using1S(LG(1600), ._11_ILen) 'alen , ilen
                End If
                lblInfo.Text = tmpXDesc
            End With
        Else
            'Fehler : Produktionsdaten wurden nicht gefunden.!
            If xLG_PG = 1 Then
                ' xLG_PG = 1 selects the German text; any other value gives the English one.
                tmpXDesc = tmpXDesc & "Fehler: Produktionsdaten wurden nicht gefunden.!"
            Else
                tmpXDesc = tmpXDesc & "Error: Production data not found.!"
            End If
            lblInfo.ForeColor = Color.Red
            lblInfo.Text = tmpXDesc
        End If
        ' The result stays True here even when neither block could be parsed; callers close the
        ' dialog only when the second request itself fails.
        Get_DOM_MFProdData = True
    End Function

    ''' <summary>
    ''' Runs from cmdRFBC_Click, a button that cbDeviceTyp_ClickX shows only for type 42 with 26,
    ''' 47, 48, 28 or 29 selected. It queries the device through Handle_DeviceBroadcast4 for 47 or
    ''' Handle_DeviceBroadcast2 otherwise, validates the reply in xBroadcastData, copies the serial
    ''' into txtDeviceSNr and fills lblInfo. Each failure closes the form, which cmdRFBC_Click
    ''' checks afterwards.
    ''' </summary>
    Private Sub Handle_ELSProBroadcast()
        Dim bError As Boolean
        Dim tmpTyp As String, tmpSnr As String
        Dim tmpDesc As String, strCriteria As String, strField As String, strDeviceNr As String
        Dim strSelTyp As String
        Dim tmpXDesc As String
        '
        strSelTyp = Mid(cbDeviceTyp.List(cbDeviceTyp.ListIndex), 1, 2)
        Select Case strSelTyp
            Case "26" : SetDevicePicture(pic, "26")
            Case "47", "48", "28", "29" : SetDevicePicture(pic, "47")
            Case Else : Beep() : Exit Sub
        End Select
        lblInfo.Text = vbNewLine & LG(1601) & " ..."
        ' Type and serial controls are locked before the broadcast, and nothing in this method
        ' unlocks them again, so a detected serial stays read-only.
        cbDeviceTyp.Enabled = False
        txtDeviceSNr.Enabled = False
        ' strDesc starts as 24 zeros and is passed to the broadcast helpers as their description
        ' argument.
        Dim strDesc As String = StringS("0", 24)
        '
        If strSelTyp = "47" Then
            If Not Handle_DeviceBroadcast4("47", "FFFFFFFF", strDesc, True) Then
                Me.Close()
                Exit Sub
            End If
        ElseIf Not Handle_DeviceBroadcast2(strSelTyp, "FFFFFFFF", strDesc, True) Then
            Me.Close()
            Exit Sub
        End If
        With xBroadcastData
            ' _02_DEVICE_TYP_SNR holds type then serial: for "4800001234", tmpTyp is "48" and
            ' tmpSnr is "00001234".
            tmpTyp = Mid(._02_DEVICE_TYP_SNR, 1, 2)
            tmpSnr = Mid(._02_DEVICE_TYP_SNR, 3)
            ' A destination of "01FFFFFFFF" skips both checks. Any other destination must equal
            ' "01" followed by str0(ANLAGEN_NR, 8). If it does not, LG(1602) and LG(1603) name the
            ' device and the eight characters after "01", and the form closes.
            If ._00_DEST_TYP_SNR <> "01FFFFFFFF" Then
                If ._00_DEST_TYP_SNR <> "01" & str0(ANLAGEN_NR, 8) Then
                    tmpDesc = AddChr34(tmpTyp & "." & tmpSnr)
                    MsgBox1(using1S(LG(1602), tmpDesc) & vbNewLine & using1S(LG(1603), Mid(._00_DEST_TYP_SNR, 3, 8)), MsgBoxStyle.Exclamation, "")
                    Me.Close()
                    Exit Sub
                End If
                'RSE076 : bei Empfangsbestätigung prüfen ob das Gerät angemeldet ist.
                strCriteria = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", SqlText(tmpTyp), SqlText(tmpSnr))
                ' Only a database error matters here, and it closes the form. Type and serial pass
                ' through SqlText before they go into the quoted criteria.
                strField = "DeviceNr"
                strDeviceNr = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                If bError Then
                    Me.Close()
                    Exit Sub
                End If
            End If
            ' The replying device must be one of the five types this path supports, though not
            ' necessarily the one selected. For an unknown type the xDeviceTypen lookup may throw,
            ' so the Try supplies a fallback name for the LG(1606) message.
            If tmpTyp <> "26" AndAlso tmpTyp <> "47" AndAlso tmpTyp <> "48" AndAlso tmpTyp <> "28" AndAlso tmpTyp <> "29" Then
                Try
                    tmpXDesc = xDeviceTypen(valHexStrI(tmpTyp))
                Catch ex As Exception
                    tmpXDesc = "<Unknown device type.!>"
                End Try
                MsgBox1(using2S(LG(1606), Format2(tmpTyp, tmpXDesc), xDeviceTypen(valHexStrI(strSelTyp))), MsgBoxStyle.Exclamation, "")
                Me.Close()
                Exit Sub
            End If
            txtDeviceSNr.Text = tmpSnr
            tmpXDesc = xDeviceTypen(valHexStrI(tmpTyp))
            ' The current source device is compared with the destination after dots are removed,
            ' and it is reset only when they differ. Type 47 uses dalvobexe; the other types use
            ' DOMCOM1.domcom5e.
            Select Case tmpTyp
                Case "47"
                    strDeviceNr = Replace(dalvobexe.Get_SourceDevice(), ".", "")
                    If strDeviceNr <> ._00_DEST_TYP_SNR Then
                        dalvobexe.Set_SourceDevice(1, valHexStrI(Mid(._00_DEST_TYP_SNR, 3)))
                    End If
                Case "26", "48", "28", "29"
                    strDeviceNr = Replace(DOMCOM1.domcom5e.Get_SourceDevice(), ".", "")
                    If strDeviceNr <> ._00_DEST_TYP_SNR Then
                        DOMCOM1.domcom5e.Set_SourceDevice(1, valHexStrI(Mid(._00_DEST_TYP_SNR, 3)))
                    End If
            End Select
            ' tmpXDesc is the xDeviceTypen name of the reply type. For 26, Get_DOM_MFProdData only
            ' shows this name; for 47, 48, 28 and 29 it reads production data.
            If Not Get_DOM_MFProdData(tmpTyp, tmpSnr, tmpXDesc) Then
                Me.Close()
            End If
        End With
    End Sub

    'Set Shared-ELS-Pro-SecureManager-Key from database for selected device
    Public Sub Set_SM_PrivateKey_X(ByVal tTyp2 As String, ByVal tSNr8 As String)
        ' Builds criteria that select the quadalin.Stamms row by transponder type tTyp2 and serial
        ' tSNr8. SM_PrivateKey, set here, is read later by the
        ' Create_SharedFromPublicAndPrivateKey calls in geraetenrF_Shown.
        Dim strField As String
        Dim strCriteria As String
        Dim strValue As String
        Dim bErrX As Boolean
        strField = "ST_C3"
        strCriteria = "where TransponderTyp=" & AddHk(tTyp2) & " and TransponderSNr=" & AddHk(tSNr8)
        '
        strValue = Get_Field("quadalin.Stamms", strField, strCriteria, bErrX, False)
        ' SM_PrivateKey is replaced only by a 64-character ST_C3 value from quadalin.Stamms. On a
        ' query error, an empty value or any other length, it keeps whatever it held before.
        If bErrX Then 'Use Default...
        ElseIf strValue <> "" Then
            If strValue.Length = 64 Then
                '064-Zeichen : Verschlüsselter Hexstring
                SM_PrivateKey = Decrypt64(strValue)
            Else
                'Use Default...
            End If
        Else
            'Use Default...
        End If
    End Sub

    ''' <summary>
    ''' Follows the same rules as Set_SM_PrivateKey_X, but the Stamms row is chosen by KartenNr.
    ''' geraetenrF_Shown calls it with type "F2" and the master card number from
    ''' frm_SelectMasterCard or GetDefaultMasterCardHRNumber, right before the shared key is
    ''' computed.
    ''' </summary>
    Public Sub Set_SM_PrivateKey_ByHRNumber(ByVal tTyp2 As String, ByVal hrNumber As String)
        Dim strField As String
        Dim strCriteria As String
        Dim strValue As String
        Dim bErrX As Boolean
        strField = "ST_C3"
        strCriteria = "where TransponderTyp=" & AddHk(tTyp2) & " and KartenNr=" & AddHk(hrNumber)
        '
        strValue = Get_Field("quadalin.Stamms", strField, strCriteria, bErrX, False)
        If bErrX Then 'Use Default...
        ElseIf strValue <> "" Then
            If strValue.Length = 64 Then
                '064-Zeichen : Verschlüsselter Hexstring
                SM_PrivateKey = Decrypt64(strValue)
            Else
                'Use Default...
            End If
        Else
            'Use Default...
        End If
    End Sub

    ''' <summary>
    ''' Reads the device type from els_5.device, sets title, picture and serial input rules, and
    ''' fills cbDeviceTyp. For types with detection it runs the broadcast, registration and key
    ''' steps before the user can type. A failed step calls Me.Close and leaves the Sub at once.
    ''' </summary>
    Private Sub geraetenrF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        pause(100)
        DOMProddataSC.Initialize()
        DOMProddata.Initialize()
        Dim strModus As String
        Dim tmpXDesc As String
        Dim strCriteria As String, strField As String, strValue As String
        Dim tmpDesc As String
        Dim tmpTyp As String, tmpSnr As String, strDeviceNr As String
        Dim strDesc As String
        Dim bError As Boolean
        Dim bCheckDON As Boolean
        ' Holding Shift while the form opens clears bCheckDON, which skips every detection branch
        ' below and leaves manual entry. For 2D and 6D the next Select sets it back to True, so
        ' Shift has no effect there.
        bCheckDON = Not ShiftPressed()
        '
        _DeviceTyp = els_5.device.DeviceTyp.Value
        Me.Text = Format2(LG(155), els_5.device.DeviceTypDesc)
        SetDevicePicture(pic, _DeviceTyp)
        ' Type 18 takes up to three characters with an integer key check, matching the 1 to 254
        ' range in cmdOk_Click; all other types take eight hexadecimal characters.
        If _DeviceTyp = "18" Then
            Me.txtDeviceSNr.MaxLength = 3
            Me.txtDeviceSNr.HexLength = 0
            Me.txtDeviceSNr.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcInteger
        Else
            Me.txtDeviceSNr.MaxLength = 8
            Me.txtDeviceSNr.HexLength = 8
            Me.txtDeviceSNr.KeyCheck = cyvilor.ctrl_txt.KeyCheckEnum.kcHex
        End If
        '
        Select Case _DeviceTyp
            ' lblInfo and lblDeviceNr get texts per type; where a branch uses CStr of a Tag, it
            ' copies the default that geraetenrF_Load stored there.
            Case "0A", "0B"
                lblInfo.Text = LG(813)
                lblDeviceNr.Text = CStr(lblDeviceNr.Tag)
                cbDeviceTyp.Visible = True
            Case "18"
                lblInfo.Text = LG(202)
                lblDeviceNr.Text = LG(13) & " :"
                cbDeviceTyp.Visible = False
            Case "2D", "6D"
                bCheckDON = True
                lblInfo.Text = vbNewLine & LG(1601) & " ..."
                lblDeviceNr.Text = CStr(lblDeviceNr.Tag)
                cbDeviceTyp.Visible = True
            ' For these types the info line announces detection with LG(1601), unless Shift
            ' suppressed it; in that case it shows the default from lblInfo.Tag.
            Case "26", "47", "48", "53", "58", "62", "28", "29"
                If bCheckDON Then
                    lblInfo.Text = vbNewLine & LG(1601) & " ..."
                Else
                    lblInfo.Text = CStr(lblInfo.Tag)
                End If
                lblDeviceNr.Text = CStr(lblDeviceNr.Tag)
                cbDeviceTyp.Visible = True
            Case Else
                'Standard-Masken
                lblInfo.Text = CStr(lblInfo.Tag)
                lblDeviceNr.Text = CStr(lblDeviceNr.Tag)
                cbDeviceTyp.Visible = True
        End Select
        pause(100)
        ' The list is seeded with the current type followed by a dot, so index 0 means the given
        ' type. Cases below either insert further items after it or clear the list and build their
        ' own.
        cbDeviceTyp.Items.Clear()
        cbDeviceTyp.Items.Add((_DeviceTyp & "."))
        'Fill the combo-box
        Select Case _DeviceTyp
            ' With OnlineStatus 0, both 21 and 22 are offered, and a saved geraetenrF_PRO_Bsl
            ' value of "22" selects index 1. Any other status offers only 22.
            Case "21"
                If els_5.device.OnlineStatus = 0 Then
                    cbDeviceTyp.Clear()
                    cbDeviceTyp.Items.Insert(0, "21.")
                    cbDeviceTyp.Items.Insert(1, "22.")
                Else
                    cbDeviceTyp.Clear()
                    cbDeviceTyp.Items.Insert(0, "22.")
                End If
                strModus = GetSetting(AppTitle, "Settings", "geraetenrF_PRO_Bsl", "")
                If els_5.device.OnlineStatus = 0 Then
                    If strModus = "22" Then
                        cbDeviceTyp.SelectedIndex = 1
                    Else
                        cbDeviceTyp.SelectedIndex = 0
                    End If
                Else
                    cbDeviceTyp.SelectedIndex = 0
                End If
                cbDeviceTyp.Enabled = True
            ' Index 2 ("35.") is chosen whenever geraetenrF_ACM_Les holds neither "31" nor "33",
            ' including when nothing was saved yet.
            Case "31" 'Lesender Langschild
                cbDeviceTyp.Items.Insert(1, "33.")
                cbDeviceTyp.Items.Insert(2, "35.")
                strModus = GetSetting(AppTitle, "Settings", "geraetenrF_ACM_Les", "")
                Select Case strModus
                    Case "31" : cbDeviceTyp.SelectedIndex = 0
                    Case "33" : cbDeviceTyp.SelectedIndex = 1
                    Case Else : cbDeviceTyp.SelectedIndex = 2
                End Select
                cbDeviceTyp.Enabled = True
            Case "32" 'Stiegenlichtgeber
                cbDeviceTyp.Items.Insert(1, "34.")
                'RSE094 : ShowInModemDeviceList
                If Not IsModemDeviceList Then
                    cbDeviceTyp.Items.Insert(2, "36.")
                End If
                strModus = GetSetting(AppTitle, "Settings", "geraetenrF_ACM_Stg", "")
                Select Case strModus
                    Case "32" : cbDeviceTyp.SelectedIndex = 0
                    Case "34" : cbDeviceTyp.SelectedIndex = 1
                    ' When IsModemDeviceList is set, "36." is left out and the list has two items.
                    ' MinI(2, ListCount - 1) then gives 1, selecting "34." rather than an index
                    ' beyond the list.
                    Case Else : cbDeviceTyp.SelectedIndex = MinI(2, (cbDeviceTyp.ListCount - 1))
                End Select
                cbDeviceTyp.Enabled = True
            ' Type 42 replaces the list with 13 fixed items, and the saved geraetenrF_Typ_42 value
            ' picks the index. "48" has no case of its own; like an empty or unknown value, it
            ' lands on index 6, which is "48.".
            Case "42" 'sonstige Geräte
                'Pro-Geräte
                cbDeviceTyp.Clear()
                cbDeviceTyp.Items.Insert(0, "21.")
                cbDeviceTyp.Items.Insert(1, "22.")
                cbDeviceTyp.Items.Insert(2, "26.")
                cbDeviceTyp.Items.Insert(3, "36.")
                cbDeviceTyp.Items.Insert(4, "41.")
                cbDeviceTyp.Items.Insert(5, "47.")
                cbDeviceTyp.Items.Insert(6, "48.")
                cbDeviceTyp.Items.Insert(7, "49.")
                cbDeviceTyp.Items.Insert(8, "4B.")   '4B Bluetooth
                cbDeviceTyp.Items.Insert(9, "4D.")
                cbDeviceTyp.Items.Insert(10, "4F.")  '4F Zylinder-MF
                cbDeviceTyp.Items.Insert(11, "28.")
                cbDeviceTyp.Items.Insert(12, "29.")
                strModus = GetSetting(AppTitle, "Settings", "geraetenrF_Typ_42", "")
                Select Case strModus
                    Case "21" : cbDeviceTyp.SelectedIndex = 0
                    Case "22" : cbDeviceTyp.SelectedIndex = 1
                    Case "26" : cbDeviceTyp.SelectedIndex = 2
                    Case "36" : cbDeviceTyp.SelectedIndex = 3
                    Case "41" : cbDeviceTyp.SelectedIndex = 4
                    Case "47" : cbDeviceTyp.SelectedIndex = 5
                    Case "49" : cbDeviceTyp.SelectedIndex = 7
                    Case "4B" : cbDeviceTyp.SelectedIndex = 8
                    Case "4D" : cbDeviceTyp.SelectedIndex = 9
                    Case "4F" : cbDeviceTyp.SelectedIndex = 10
                    Case "28" : cbDeviceTyp.SelectedIndex = 11
                    Case "29" : cbDeviceTyp.SelectedIndex = 12
                    Case Else : cbDeviceTyp.SelectedIndex = 6
                End Select
                cbDeviceTyp.Enabled = True
            Case "47" 'Pro
                If bCheckDON Then
                    cbDeviceTyp.Enabled = False
                    txtDeviceSNr.Enabled = False
                    strDesc = StringS("0", 24)
                    ' Detection for 47 goes through Handle_DeviceBroadcast4 rather than
                    ' Handle_DeviceBroadcast2. DEVICE_PublicKey and DEVICE_CPU_ID are emptied
                    ' before the reply is read.
                    If Not Handle_DeviceBroadcast4(_DeviceTyp, "FFFFFFFF", strDesc, True) Then
                        Me.Close()
                        Exit Sub
                    End If
                    With xBroadcastData
                        DEVICE_PublicKey = ""
                        DEVICE_CPU_ID = ""
                        tmpTyp = Mid(._02_DEVICE_TYP_SNR, 1, 2)
                        tmpSnr = Mid(._02_DEVICE_TYP_SNR, 3)
                        ' A destination of "01FFFFFFFF" skips the checks; any other must be "01"
                        ' plus str0(ANLAGEN_NR, 8), or LG(1602) and LG(1603) are shown and the
                        ' form closes. The same check recurs in each detection branch below.
                        If ._00_DEST_TYP_SNR <> "01FFFFFFFF" Then
                            If ._00_DEST_TYP_SNR <> "01" & str0(ANLAGEN_NR, 8) Then
                                tmpDesc = AddChr34(tmpTyp & "." & tmpSnr)
                                tmpXDesc = using1S(LG(1602), tmpDesc) & vbNewLine
                                tmpXDesc = tmpXDesc & using1S(LG(1603), Mid(._00_DEST_TYP_SNR, 3, 8))
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            'RSE076 : bei Empfangsbestätigung prüfen ob das Gerät angemeldet ist.
                            strCriteria = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", SqlText(tmpTyp), SqlText(tmpSnr))
                            strField = "DeviceNr"
                            strValue = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                            If bError Then
                                Me.Close()
                                Exit Sub
                            End If
                        End If
                        ' Only a reply of type 47 is accepted, and index 0 is the seeded "47."
                        ' item. Other types are reported with LG(1606) against xDeviceTypen(71),
                        ' and 71 is &H47.
                        If tmpTyp = "47" Then
                            cbDeviceTyp.SelectedIndex = 0
                        Else
                            Try
                                tmpXDesc = xDeviceTypen(valHexStrI(tmpTyp))
                            Catch ex As Exception
                                tmpXDesc = "<Unknown device type.!>"
                            End Try
                            tmpDesc = using2S(LG(1606), Format2(tmpTyp, tmpXDesc), xDeviceTypen(71))
                            MsgBox1(tmpDesc, MsgBoxStyle.Exclamation, "")
                            Me.Close()
                            Exit Sub
                        End If
                        txtDeviceSNr.Text = tmpSnr
                        tmpXDesc = xDeviceTypen(71)
                        strValue = Replace(dalvobexe.Get_SourceDevice(), ".", "")
                        If strValue <> ._00_DEST_TYP_SNR Then
                            dalvobexe.Set_SourceDevice(1, valHexStrI(Mid(._00_DEST_TYP_SNR, 3)))
                        End If
                        If Not Get_DOM_MFProdData(tmpTyp, tmpSnr, tmpXDesc) Then
                            Me.Close()
                            Exit Sub
                        End If
                    End With
                Else
                    ' Without detection, the seeded "47." item is selected and the serial is typed
                    ' by hand.
                    cbDeviceTyp.SelectedIndex = 0
                End If
            Case "49"
                ' With OnlineStatus 0, six cylinder types are listed and a missing or unknown
                ' saved value selects index 2, "49.". Otherwise only 4B and 4F are listed: a saved
                ' "4F" picks index 1 and anything else picks index 0.
                If els_5.device.OnlineStatus = 0 Then
                    cbDeviceTyp.Clear()
                    cbDeviceTyp.Items.Insert(0, "40.")
                    cbDeviceTyp.Items.Insert(1, "41.")
                    cbDeviceTyp.Items.Insert(2, "49.")
                    cbDeviceTyp.Items.Insert(3, "4B.")
                    cbDeviceTyp.Items.Insert(4, "4D.")
                    cbDeviceTyp.Items.Insert(5, "4F.")
                Else
                    cbDeviceTyp.Clear()
                    cbDeviceTyp.Items.Insert(0, "4B.")
                    cbDeviceTyp.Items.Insert(1, "4F.")
                End If
                strModus = GetSetting(AppTitle, "Settings", "geraetenrF_PRO_Zyl", "")
                If els_5.device.OnlineStatus = 0 Then
                    Select Case strModus
                        Case "40" : cbDeviceTyp.SelectedIndex = 0
                        Case "41" : cbDeviceTyp.SelectedIndex = 1
                        Case "4B" : cbDeviceTyp.SelectedIndex = 3
                        Case "4D" : cbDeviceTyp.SelectedIndex = 4
                        Case "4F" : cbDeviceTyp.SelectedIndex = 5
                        Case Else : cbDeviceTyp.SelectedIndex = 2
                    End Select
                ElseIf strModus = "4F" Then
                    cbDeviceTyp.SelectedIndex = 1
                Else
                    cbDeviceTyp.SelectedIndex = 0
                End If
                cbDeviceTyp.Enabled = True
            ' Detection for 48, 53, 28 and 29 uses Handle_DeviceBroadcast2 with the given type.
            ' The destination and registration checks match the 47 branch, and strValue keeps the
            ' DeviceNr found so the nonce step below can tell registered devices apart.
            Case "48", "53", "28", "29" '<<<----  Pro-Basisschloss MF
                If bCheckDON Then
                    cbDeviceTyp.Enabled = False
                    txtDeviceSNr.Enabled = False
                    strDesc = StringS("0", 24)
                    If Not Handle_DeviceBroadcast2(_DeviceTyp, "FFFFFFFF", strDesc, True) Then
                        Me.Close()
                        Exit Sub
                    End If
                    With xBroadcastData
                        DEVICE_PublicKey = ""
                        DEVICE_CPU_ID = ""
                        tmpTyp = Mid(._02_DEVICE_TYP_SNR, 1, 2)
                        tmpSnr = Mid(._02_DEVICE_TYP_SNR, 3)
                        If ._00_DEST_TYP_SNR <> "01FFFFFFFF" Then
                            If ._00_DEST_TYP_SNR <> "01" & str0(ANLAGEN_NR, 8) Then
                                tmpDesc = AddChr34(tmpTyp & "." & tmpSnr)
                                tmpXDesc = using1S(LG(1602), tmpDesc) & vbNewLine
                                tmpXDesc = tmpXDesc & using1S(LG(1603), Mid(._00_DEST_TYP_SNR, 3, 8))
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            'RSE076 : bei Empfangsbestätigung prüfen ob das Gerät angemeldet ist.
                            strCriteria = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", SqlText(tmpTyp), SqlText(tmpSnr))
                            strField = "DeviceNr"
                            strValue = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                            If bError Then
                                Me.Close()
                                Exit Sub
                            End If
                            ' A device with _10_NONCE 1 and no DeviceNr in quadalin.Devices gets a
                            ' new service key. The master card key must be loaded into
                            ' SM_PrivateKey first, because Create_SharedFromPublicAndPrivateKey
                            ' reads it next. With more than one master card the user must pick
                            ' one, and cancelling or an empty choice closes the form.
                            If ._10_NONCE = 1 AndAlso strValue = "" Then
                                Dim frmSelect As frm_SelectMasterCard
                                If Get_MasterCardCount() > 1 Then
                                    frmSelect = New frm_SelectMasterCard()
                                    If frmSelect.ShowDialog() <> System.Windows.Forms.DialogResult.OK OrElse frmSelect.SelectedMasterCardHRNumber = "" Then
                                        frmSelect.Dispose()
                                        MsgBox1(Translation.Translate("Keine Masterkarte ausgewählt!"), MsgBoxStyle.Critical, "")
                                        Me.Close()
                                        Exit Sub
                                    End If
                                    Set_SM_PrivateKey_ByHRNumber("F2", frmSelect.SelectedMasterCardHRNumber)
                                    frmSelect.Dispose()
                                Else
                                    Set_SM_PrivateKey_ByHRNumber("F2", GetDefaultMasterCardHRNumber())
                                End If
                                Dim strSharedKey As String
                                ' The shared key combines the device key _04_KEY_DEV_PUB with
                                ' SM_PrivateKey. The public key and _03_CPU_ID are kept in
                                ' DEVICE_PublicKey and DEVICE_CPU_ID, and Set_CryptedService5e
                                ' receives the key for this type and serial together with
                                ' _06_CNT_SM_DL.
                                strSharedKey = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(._04_KEY_DEV_PUB, SM_PrivateKey)
                                DEVICE_PublicKey = ._04_KEY_DEV_PUB
                                DEVICE_CPU_ID = ._03_CPU_ID
                                'Service-Key setzen
                                Set_CryptedService5e(tmpTyp, tmpSnr, strSharedKey, True, ._06_CNT_SM_DL)
                                RoutingAlreadySet = True
                                ' After RoutingAlreadySet is raised, Handle_DeviceBroadcast4 runs
                                ' once more with False as its last argument, and a failure closes
                                ' the form.
                                If Not Handle_DeviceBroadcast4(_DeviceTyp, "FFFFFFFF", strDesc, False) Then
                                    Me.Close()
                                    Exit Sub
                                End If
                            End If
                        End If
                        cbDeviceTyp.SelectedIndex = 0
                        txtDeviceSNr.Text = tmpSnr
                        Dim strAnlage As String
                        ' PRO_SetSharedKey receives the text of lblDeviceDesc, which
                        ' cbDeviceTyp_ClickX fills, and the same text goes to Get_DOM_MFProdData
                        ' as the description.
                        strAnlage = lblDeviceDesc.Text
                        DOMCOM1.PRO_SetSharedKey(tmpTyp, tmpSnr, strAnlage, False, False, True)
                        strValue = Replace(DOMCOM1.domcom5e.Get_SourceDevice(), ".", "")
                        If strValue <> ._00_DEST_TYP_SNR Then
                            DOMCOM1.domcom5e.Set_SourceDevice(1, valHexStrI(Mid(._00_DEST_TYP_SNR, 3)))
                        End If
                        If Not Get_DOM_MFProdData(tmpTyp, tmpSnr, strAnlage) Then
                            Me.Close()
                            Exit Sub
                        End If
                    End With
                Else
                    cbDeviceTyp.SelectedIndex = 0
                End If
            ' Type 58 lists 50, 58 and 5C. Detection uses Handle_DeviceBroadcast2 with False as
            ' last argument. Unlike the 48 group, it computes the shared key from SM_PrivateKey as
            ' it stands, with no master card choice and no second broadcast.
            Case "58" '<<<--- Zylinder-MF
                cbDeviceTyp.Clear()
                cbDeviceTyp.Items.Insert(0, "50.")
                cbDeviceTyp.Items.Insert(1, "58.")
                cbDeviceTyp.Items.Insert(2, "5C.")
                If bCheckDON Then
                    cbDeviceTyp.Enabled = False
                    txtDeviceSNr.Enabled = False
                    strDesc = StringS("0", 24)
                    If Not Handle_DeviceBroadcast2(_DeviceTyp, "FFFFFFFF", strDesc, False) Then
                        Me.Close()
                        Exit Sub
                    End If
                    With xBroadcastData
                        DEVICE_PublicKey = ""
                        DEVICE_CPU_ID = ""
                        tmpTyp = Mid(._02_DEVICE_TYP_SNR, 1, 2)
                        tmpSnr = Mid(._02_DEVICE_TYP_SNR, 3)
                        If ._00_DEST_TYP_SNR <> "01FFFFFFFF" Then
                            If ._00_DEST_TYP_SNR <> "01" & str0(ANLAGEN_NR, 8) Then
                                tmpDesc = AddChr34(tmpTyp & "." & tmpSnr)
                                tmpXDesc = using1S(LG(1602), tmpDesc) & vbNewLine
                                tmpXDesc = tmpXDesc & using1S(LG(1603), Mid(._00_DEST_TYP_SNR, 3, 8))
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            'RSE076 : bei Empfangsbestätigung prüfen ob das Gerät angemeldet ist.
                            strCriteria = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", SqlText(tmpTyp), SqlText(tmpSnr))
                            strField = "DeviceNr"
                            strValue = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                            If bError Then
                                Me.Close()
                                Exit Sub
                            End If
                            If ._10_NONCE = 1 AndAlso strValue = "" Then
                                Dim strSharedKey As String
                                strSharedKey = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(._04_KEY_DEV_PUB, SM_PrivateKey)
                                'Service-Key setzen
                                Set_CryptedService5e(tmpTyp, tmpSnr, strSharedKey, True, ._06_CNT_SM_DL)
                                RoutingAlreadySet = True
                            End If
                        End If
                        ' The reply type selects its item. Any other type is reported against
                        ' xDeviceTypen(88), and 88 is &H58.
                        Select Case tmpTyp
                            Case "50" : cbDeviceTyp.SelectedIndex = 0
                            Case "58" : cbDeviceTyp.SelectedIndex = 1
                            Case "5C" : cbDeviceTyp.SelectedIndex = 2
                            Case Else
                                Try
                                    tmpXDesc = xDeviceTypen(valHexStrI(tmpTyp))
                                Catch ex As Exception
                                    tmpXDesc = "<Unknown device type.!>"
                                End Try
                                tmpXDesc = using2S(LG(1606), Format2(tmpTyp, tmpXDesc), xDeviceTypen(88))
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                        End Select
                        txtDeviceSNr.Text = tmpSnr
                        lblInfo.Text = vbNewLine & LG(1607) & " ..."
                        tmpXDesc = xDeviceTypen(88)
                        DOMCOM1.PRO_SetSharedKey(tmpTyp, tmpSnr, tmpXDesc, False, False, True)
                        strValue = Replace(DOMCOM1.domcom5e.Get_SourceDevice(), ".", "")
                        If strValue <> ._00_DEST_TYP_SNR Then
                            DOMCOM1.domcom5e.Set_SourceDevice(1, valHexStrI(Mid(._00_DEST_TYP_SNR, 3)))
                        End If
                        If Not Get_DOM_MFProdData(tmpTyp, tmpSnr, tmpXDesc) Then
                            Me.Close()
                            Exit Sub
                        End If
                    End With
                Else
                    ' Without detection, "58." at index 1 is preselected and the combo stays
                    ' enabled so another cylinder type can be picked.
                    cbDeviceTyp.SelectedIndex = 1
                    cbDeviceTyp.Enabled = True
                End If
            ' Type 2D is detected by broadcasting for type 26. Registration is checked for the
            ' serial under any of 26, 2D, 2E and 2F. An existing entry is reported with its type
            ' name and Beschreibung through LG(306), and the form closes.
            Case "2D"
                Dim strDeviceNamW As String
                Dim strDeviceNamX As String
                ' 38 is &H26 and 45 is &H2D. strDeviceNamW names the base device in refusal
                ' messages, while strDeviceNamX goes to PRO_SetSharedKey and
                ' Get_DOM_MFDeviceConfig.
                strDeviceNamW = xDeviceTypen(38)
                strDeviceNamX = xDeviceTypen(45)
                cbDeviceTyp.Clear()
                cbDeviceTyp.Items.Insert(0, "2D.")
                If bCheckDON Then
                    cbDeviceTyp.Enabled = False
                    txtDeviceSNr.Enabled = False
                    strDeviceNr = ""
                    strDesc = StringS("0", 24)
                    If Not Handle_DeviceBroadcast2("26", "FFFFFFFF", strDesc, True) Then
                        Me.Close()
                        Exit Sub
                    End If
                    With xBroadcastData
                        DEVICE_PublicKey = ""
                        DEVICE_CPU_ID = ""
                        tmpTyp = Mid(._02_DEVICE_TYP_SNR, 1, 2)
                        tmpSnr = Mid(._02_DEVICE_TYP_SNR, 3)
                        If ._00_DEST_TYP_SNR <> "01FFFFFFFF" Then
                            If ._00_DEST_TYP_SNR <> "01" & str0(ANLAGEN_NR, 8) Then
                                tmpDesc = AddChr34(tmpTyp & "." & tmpSnr)
                                tmpXDesc = using1S(LG(1602), tmpDesc) & vbNewLine
                                tmpXDesc = tmpXDesc & using1S(LG(1603), Mid(._00_DEST_TYP_SNR, 3, 8))
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            'RSE076 : bei Empfangsbestätigung prüfen ob das Gerät angemeldet ist.
                            strCriteria = using1S("where DeviceTyp in ('26','2D','2E','2F') and (DeviceSerienNr='#')", SqlText(tmpSnr))
                            strField = "DeviceNr"
                            strDeviceNr = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                            If bError Then
                                Me.Close()
                                Exit Sub
                            End If
                            If strDeviceNr <> "" Then
                                ' Angemeldetes RF-NetManager Gerät existiert schon
                                Dim strDeviceWertX As String
                                Dim strDeviceBeschr As String
                                ' Both follow-up lookups use criteria for the DeviceNr just found.
                                ' Get_DeviceTypDesc turns its DeviceTyp into a name, and either
                                ' error flag closes the form.
                                strCriteria = using1S("where DeviceNr='#'", SqlText(strDeviceNr))
                                strField = "DeviceTyp"
                                strDeviceWertX = Get_DeviceTypDesc(Get_Field("quadalin.Devices", strField, strCriteria, bError, False), bError)
                                If bError Then
                                    Me.Close()
                                    Exit Sub
                                End If
                                strDeviceBeschr = Get_Field("quadalin.Devices", "Beschreibung", strCriteria, bError, False)
                                If bError Then
                                    Me.Close()
                                    Exit Sub
                                End If
                                tmpXDesc = strDeviceWertX
                                tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr)
                                tmpXDesc = using2S(LG(306), tmpXDesc, strDeviceBeschr)
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            If ._10_NONCE = 1 Then
                                Dim strSharedKey As String
                                strSharedKey = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(._04_KEY_DEV_PUB, SM_PrivateKey)
                                'Service-Key setzen
                                Set_CryptedService5e(tmpTyp, tmpSnr, strSharedKey, True, ._06_CNT_SM_DL)
                                RoutingAlreadySet = True
                            End If
                        End If
                        txtDeviceSNr.Text = tmpSnr
                        If strDeviceNr <> "" AndAlso ._10_NONCE = 1 Then
                            lblInfo.Text = vbNewLine & xDeviceTypen(valHexStrI(tmpTyp))
                            Exit Select
                        End If
                        lblInfo.Text = vbNewLine & LG(1607) & " ..."
                        DOMCOM1.PRO_SetSharedKey(tmpTyp, tmpSnr, strDeviceNamX, False, False, True)
                        strValue = Replace(DOMCOM1.domcom5e.Get_SourceDevice(), ".", "")
                        If strValue <> ._00_DEST_TYP_SNR Then
                            DOMCOM1.domcom5e.Set_SourceDevice(1, valHexStrI(Mid(._00_DEST_TYP_SNR, 3)))
                        End If
                        Dim bIsTerm As Boolean
                        Dim bIsRfnm As Boolean
                        Dim bIsItt As Boolean
                        ' Only a device that reports RF-NetManager is accepted, keeping index 0
                        ' ("2D."). Terminal, ITT and devices with no flag are refused with
                        ' LG(1608), and the form closes.
                        If Not Get_DOM_MFDeviceConfig(tmpTyp, tmpSnr, strDeviceNamX, bIsTerm, bIsRfnm, bIsItt) Then
                            Me.Close()
                            Exit Sub
                        End If
                        If bIsRfnm Then
                            cbDeviceTyp.SelectedIndex = 0
                        ElseIf bIsTerm Then
                            tmpXDesc = Format2(strDeviceNamW, "Terminal")
                            tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr) & " "
                            tmpXDesc = using1S(LG(1608), tmpXDesc)
                            MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                            Me.Close()
                            Exit Sub
                        ElseIf bIsItt Then
                            tmpXDesc = Format2(strDeviceNamW, "ITT")
                            tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr) & " "
                            tmpXDesc = using1S(LG(1608), tmpXDesc)
                            MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                            Me.Close()
                            Exit Sub
                        Else
                            tmpXDesc = strDeviceNamW
                            tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr) & " "
                            tmpXDesc = using1S(LG(1608), tmpXDesc)
                            MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                            Me.Close()
                            Exit Sub
                        End If
                    End With
                Else
                    cbDeviceTyp.SelectedIndex = 0
                End If
            ' Same flow as 2D for the other family: it broadcasts for 62, checks registration
            ' under 62 and 6D, and takes names from indices 98 (&H62) and 109 (&H6D). Only an
            ' RF-NetManager is accepted, and any other configuration is refused with the plain
            ' device name.
            Case "6D"
                Dim strDeviceNamW As String
                Dim strDeviceNamX As String
                strDeviceNamW = xDeviceTypen(98)
                strDeviceNamX = xDeviceTypen(109)
                cbDeviceTyp.Clear()
                cbDeviceTyp.Items.Insert(0, "6D.")
                If bCheckDON Then
                    cbDeviceTyp.Enabled = False
                    txtDeviceSNr.Enabled = False
                    strDeviceNr = ""
                    strDesc = StringS("0", 24)
                    If Not Handle_DeviceBroadcast2("62", "FFFFFFFF", strDesc, True) Then
                        Me.Close()
                        Exit Sub
                    End If
                    With xBroadcastData
                        DEVICE_PublicKey = ""
                        DEVICE_CPU_ID = ""
                        tmpTyp = Mid(._02_DEVICE_TYP_SNR, 1, 2)
                        tmpSnr = Mid(._02_DEVICE_TYP_SNR, 3)
                        If ._00_DEST_TYP_SNR <> "01FFFFFFFF" Then
                            If ._00_DEST_TYP_SNR <> "01" & str0(ANLAGEN_NR, 8) Then
                                tmpDesc = AddChr34(tmpTyp & "." & tmpSnr)
                                tmpXDesc = using1S(LG(1602), tmpDesc) & vbNewLine
                                tmpXDesc = tmpXDesc & using1S(LG(1603), Mid(._00_DEST_TYP_SNR, 3, 8))
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            'RSE076 : bei Empfangsbestätigung prüfen ob das Gerät angemeldet ist.
                            strCriteria = using1S("where DeviceTyp in ('62','6D') and (DeviceSerienNr='#')", SqlText(tmpSnr))
                            strField = "DeviceNr"
                            strDeviceNr = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                            If bError Then
                                Me.Close()
                                Exit Sub
                            End If
                            If strDeviceNr <> "" Then
                                ' Angemeldetes RF-NetManager Gerät existiert schon
                                Dim strDeviceWertX As String
                                Dim strDeviceBeschr As String
                                strCriteria = using1S("where DeviceNr='#'", SqlText(strDeviceNr))
                                strField = "DeviceTyp"
                                strDeviceWertX = Get_DeviceTypDesc(Get_Field("quadalin.Devices", strField, strCriteria, bError, False), bError)
                                If bError Then
                                    Me.Close()
                                    Exit Sub
                                End If
                                strDeviceBeschr = Get_Field("quadalin.Devices", "Beschreibung", strCriteria, bError, False)
                                If bError Then
                                    Me.Close()
                                    Exit Sub
                                End If
                                tmpXDesc = strDeviceWertX
                                tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr)
                                tmpXDesc = using2S(LG(306), tmpXDesc, strDeviceBeschr)
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            If ._10_NONCE = 1 Then
                                Dim strSharedKey As String
                                strSharedKey = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(._04_KEY_DEV_PUB, SM_PrivateKey)
                                'Service-Key setzen
                                Set_CryptedService5e(tmpTyp, tmpSnr, strSharedKey, True, ._06_CNT_SM_DL)
                                RoutingAlreadySet = True
                            End If
                        End If
                        txtDeviceSNr.Text = tmpSnr
                        If strDeviceNr <> "" AndAlso ._10_NONCE = 1 Then
                            lblInfo.Text = vbNewLine & xDeviceTypen(valHexStrI(tmpTyp))
                            Exit Select
                        End If
                        lblInfo.Text = vbNewLine & LG(1607) & " ..."
                        DOMCOM1.PRO_SetSharedKey(tmpTyp, tmpSnr, strDeviceNamX, False, False, True)
                        strValue = Replace(DOMCOM1.domcom5e.Get_SourceDevice(), ".", "")
                        If strValue <> ._00_DEST_TYP_SNR Then
                            DOMCOM1.domcom5e.Set_SourceDevice(1, valHexStrI(Mid(._00_DEST_TYP_SNR, 3)))
                        End If
                        Dim bIsTerm As Boolean
                        Dim bIsRfnm As Boolean
                        Dim bIsItt As Boolean
                        If Not Get_DOM_MFDeviceConfig(tmpTyp, tmpSnr, strDeviceNamX, bIsTerm, bIsRfnm, bIsItt) Then
                            Me.Close()
                            Exit Sub
                        End If
                        If bIsRfnm Then
                            cbDeviceTyp.SelectedIndex = 0
                        Else
                            tmpXDesc = strDeviceNamW
                            tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr) & " "
                            tmpXDesc = using1S(LG(1608), tmpXDesc)
                            MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                            Me.Close()
                            Exit Sub
                        End If
                    End With
                Else
                    cbDeviceTyp.SelectedIndex = 0
                End If
            ' Covers programmable devices 26 and 62. The base name comes from index 38 (&H26) or
            ' 98 (&H62). In PRO_TRSMODE_INTELLIGENT, 26 also offers 2E and 2F at indices 1 and 2,
            ' which the terminal and ITT results further down select.
            Case "26", "62" '<<< Prog. Geräte
                Dim bIs26 As Boolean
                Dim strDeviceNamW As String
                bIs26 = (_DeviceTyp = "26")
                If bIs26 Then
                    strDeviceNamW = xDeviceTypen(38)
                Else
                    strDeviceNamW = xDeviceTypen(98)
                End If
                If PRO_TRSMODE_INTELLIGENT Then
                    If bIs26 Then
                        cbDeviceTyp.Items.Insert(1, "2E.")
                        cbDeviceTyp.Items.Insert(2, "2F.")
                    End If
                End If
                '
                If bCheckDON Then
                    cbDeviceTyp.Enabled = False
                    txtDeviceSNr.Enabled = False
                    strDeviceNr = ""
                    strDesc = StringS("0", 24)
                    If Not Handle_DeviceBroadcast2(_DeviceTyp, "FFFFFFFF", strDesc, True) Then
                        Me.Close()
                        Exit Sub
                    End If
                    Dim bIsTerm As Boolean
                    Dim bIsRfnm As Boolean
                    Dim bIsItt As Boolean
                    With xBroadcastData
                        DEVICE_PublicKey = ""
                        DEVICE_CPU_ID = ""
                        tmpTyp = Mid(._02_DEVICE_TYP_SNR, 1, 2)
                        tmpSnr = Mid(._02_DEVICE_TYP_SNR, 3)
                        If ._00_DEST_TYP_SNR <> "01FFFFFFFF" Then
                            If ._00_DEST_TYP_SNR <> "01" & str0(ANLAGEN_NR, 8) Then
                                tmpDesc = AddChr34(tmpTyp & "." & tmpSnr)
                                tmpXDesc = using1S(LG(1602), tmpDesc) & vbNewLine
                                tmpXDesc = tmpXDesc & using1S(LG(1603), Mid(._00_DEST_TYP_SNR, 3, 8))
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            'RSE076 : bei Empfangsbestätigung prüfen ob das Gerät angemeldet ist.
                            strCriteria = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", SqlText(tmpTyp), SqlText(tmpSnr))
                            strField = "DeviceNr"
                            ' The serial is first looked up under the reply type itself; when no
                            ' entry exists, the checks below look for the same serial registered
                            ' under another type.
                            strDeviceNr = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                            If bError Then
                                Me.Close()
                                Exit Sub
                            End If
                            If strDeviceNr = "" Then
                                ' For 26, a 2D entry with this serial means an RF-NetManager is
                                ' already registered; it is reported with its Beschreibung and the
                                ' form closes. Otherwise a 2E or 2F entry switches tmpTyp to that
                                ' type, so the Select further down picks index 1 or 2.
                                If bIs26 Then
                                    strCriteria = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", "2D", SqlText(tmpSnr))
                                    strDeviceNr = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                                    If bError Then
                                        Me.Close()
                                        Exit Sub
                                    End If
                                    bIsRfnm = (strDeviceNr <> "")
                                    If bIsRfnm Then
                                        Dim strDeviceBeschr As String
                                        strDeviceBeschr = Get_Field("quadalin.Devices", "Beschreibung", strCriteria, bError, False)
                                        If bError Then
                                            Me.Close()
                                            Exit Sub
                                        End If
                                        tmpXDesc = "ELS ACM RF NetManager V7/V8"
                                        tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr)
                                        tmpXDesc = using2S(LG(306), tmpXDesc, strDeviceBeschr)
                                        MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                        Me.Close()
                                        Exit Sub
                                    End If
                                    If strDeviceNr = "" Then
                                        strCriteria = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", "2E", SqlText(tmpSnr))
                                        strDeviceNr = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                                        If bError Then
                                            Me.Close()
                                            Exit Sub
                                        End If
                                        If strDeviceNr <> "" Then
                                            tmpTyp = "2E"
                                        End If
                                    End If
                                    If strDeviceNr = "" Then
                                        strCriteria = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", "2F", SqlText(tmpSnr))
                                        strDeviceNr = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                                        If bError Then
                                            Me.Close()
                                            Exit Sub
                                        End If
                                        If strDeviceNr <> "" Then
                                            tmpTyp = "2F"
                                        End If
                                    End If
                                Else
                                    strField = "Beschreibung"
                                    ' For 62, an entry whose DX_C3 starts with "62" plus the
                                    ' serial counts as a registered RF-NetManager; serial
                                    ' "00001234" gives the pattern "6200001234%". Its Beschreibung
                                    ' is shown with LG(1608), and the form closes.
                                    strCriteria = using1S("where DX_C3 like '#%'", SqlText("62" & tmpSnr))
                                    strValue = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                                    If bError Then
                                        Me.Close()
                                        Exit Sub
                                    End If
                                    bIsRfnm = (strValue <> "")
                                    If bIsRfnm Then
                                        tmpXDesc = Format2(strDeviceNamW, "RF-NetManager")
                                        tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr) & " -> " & AddChr34(strValue) & " "
                                        tmpXDesc = using1S(LG(1608), tmpXDesc)
                                        MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                        Me.Close()
                                        Exit Sub
                                    End If
                                End If
                            End If
                            DEVICE_PublicKey = ""
                            DEVICE_CPU_ID = ""
                            ' Same master card and key sequence as in the 48 branch. It runs only
                            ' when no DeviceNr was found by the lookups above.
                            If ._10_NONCE = 1 AndAlso strDeviceNr = "" Then
                                Dim frmSelect As frm_SelectMasterCard
                                If Get_MasterCardCount() > 1 Then
                                    frmSelect = New frm_SelectMasterCard()
                                    If frmSelect.ShowDialog() <> System.Windows.Forms.DialogResult.OK OrElse frmSelect.SelectedMasterCardHRNumber = "" Then
                                        frmSelect.Dispose()
                                        MsgBox1(Translation.Translate("Keine Masterkarte ausgewählt!"), MsgBoxStyle.Critical, "")
                                        Me.Close()
                                        Exit Sub
                                    End If
                                    Set_SM_PrivateKey_ByHRNumber("F2", frmSelect.SelectedMasterCardHRNumber)
                                    frmSelect.Dispose()
                                Else
                                    Set_SM_PrivateKey_ByHRNumber("F2", GetDefaultMasterCardHRNumber())
                                End If
                                Dim strSharedKey As String
                                strSharedKey = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(._04_KEY_DEV_PUB, SM_PrivateKey)
                                DEVICE_PublicKey = ._04_KEY_DEV_PUB
                                DEVICE_CPU_ID = ._03_CPU_ID
                                'Service-Key setzen
                                Set_CryptedService5e(tmpTyp, tmpSnr, strSharedKey, True, ._06_CNT_SM_DL)
                                RoutingAlreadySet = True
                                If Not Handle_DeviceBroadcast4(_DeviceTyp, "FFFFFFFF", strDesc, False) Then
                                    Me.Close()
                                    Exit Sub
                                End If
                            End If
                        End If
                        Select Case tmpTyp
                            Case "26", "62" : cbDeviceTyp.SelectedIndex = 0
                            Case "2E" : cbDeviceTyp.SelectedIndex = 1
                            Case "2F" : cbDeviceTyp.SelectedIndex = 2
                            Case Else
                                Try
                                    tmpXDesc = xDeviceTypen(valHexStrI(tmpTyp))
                                Catch ex As Exception
                                    tmpXDesc = "<Unknown device type.!>"
                                End Try
                                tmpXDesc = using2S(LG(1606), Format2(tmpTyp, tmpXDesc), xDeviceTypen(valHexStrI(_DeviceTyp)))
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                        End Select
                        txtDeviceSNr.Text = tmpSnr
                        ' A registered device with _10_NONCE 1 only shows its type name. Exit
                        ' Select leaves the type switch, skipping PRO_SetSharedKey, the
                        ' configuration read and the extra readers, so execution resumes at the
                        ' focus call after the Select.
                        If strDeviceNr <> "" AndAlso ._10_NONCE = 1 Then
                            lblInfo.Text = vbNewLine & xDeviceTypen(valHexStrI(tmpTyp))
                            Exit Select
                        End If
                        lblInfo.Text = vbNewLine & LG(1607) & " ..."
                        DOMCOM1.PRO_SetSharedKey(tmpTyp, tmpSnr, strDeviceNamW, False, False, True)
                        strValue = Replace(DOMCOM1.domcom5e.Get_SourceDevice(), ".", "")
                        If strValue <> ._00_DEST_TYP_SNR Then
                            DOMCOM1.domcom5e.Set_SourceDevice(1, valHexStrI(Mid(._00_DEST_TYP_SNR, 3)))
                        End If
                        If Not Get_DOM_MFDeviceConfig(tmpTyp, tmpSnr, strDeviceNamW, bIsTerm, bIsRfnm, bIsItt) Then
                            Me.Close()
                            Exit Sub
                        End If
                        'Extra readers des ACM-Moduls 26 auslesen, um sie nach dem Profilupdate wieder ins Gerät zu laden
                        If _DeviceTyp = "26" Then
                            ' A failed read closes the form. Whatever the read returns, including
                            ' an empty string, is stored in ExtReadersReadFromDevice.
                            Dim tmpExtraReaders As String
                            tmpExtraReaders = ""
                            If Not Get_DOM_MFDeviveExtReaders(tmpTyp, tmpSnr, strDeviceNamW, tmpExtraReaders) Then
                                Me.Close()
                                Exit Sub
                            End If
                            els_5.device.ExtReadersReadFromDevice = tmpExtraReaders
                        End If
                        ' A terminal is accepted only in PRO_TRSMODE_INTELLIGENT for type 26 and
                        ' selects "2E."; an ITT likewise selects "2F.", and both are refused
                        ' otherwise. An RF-NetManager is refused in every case. With no flag set,
                        ' the selection made from tmpTyp stays.
                        If bIsTerm Then
                            If Not PRO_TRSMODE_INTELLIGENT OrElse Not bIs26 Then
                                tmpXDesc = Format2(strDeviceNamW, "Terminal")
                                tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr) & " "
                                tmpXDesc = using1S(LG(1608), tmpXDesc)
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            cbDeviceTyp.SelectedIndex = 1
                        ElseIf bIsRfnm Then
                            tmpXDesc = Format2(strDeviceNamW, "RF-NetManager")
                            tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr) & " "
                            tmpXDesc = using1S(LG(1608), tmpXDesc) & vbNewLine & vbNewLine
                            tmpXDesc = tmpXDesc & LG(1360) & " :" & vbNewLine
                            tmpXDesc = tmpXDesc & using1S(LG(1819), AddChr34("ELS ACM RF NetManager V7/V8"))
                            MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                            ' Before closing, a new node is inserted under the first node of
                            ' els5F.tv1: clsElsRfnm is used when the reply type is 26, clsEniqRfnm
                            ' otherwise. A True result makes mConfig_RFNM_6D visible.
                            If tmpTyp = "26" Then
                                If clsElsRfnm.Class_Insert(els5F.tv1.Nodes(0)) Then 'RSE101
                                    els5F.mConfig_RFNM_6D.Visible = True
                                End If
                            Else
                                If clsEniqRfnm.Class_Insert(els5F.tv1.Nodes(0)) Then 'RSE101
                                    els5F.mConfig_RFNM_6D.Visible = True
                                End If
                            End If
                            Me.Close()
                            Exit Sub
                        ElseIf bIsItt Then
                            If Not PRO_TRSMODE_INTELLIGENT OrElse Not bIs26 Then
                                tmpXDesc = Format2(strDeviceNamW, "ITT")
                                tmpXDesc = tmpXDesc & " " & AddChr34(tmpTyp & "." & tmpSnr) & " "
                                tmpXDesc = using1S(LG(1608), tmpXDesc)
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            cbDeviceTyp.SelectedIndex = 2
                        End If
                    End With
                Else
                    cbDeviceTyp.SelectedIndex = 0
                End If
            ' Type 71 follows the 58 pattern. It uses Handle_DeviceBroadcast2 with False, creates
            ' a service key for unregistered devices with _10_NONCE 1 from SM_PrivateKey as it
            ' stands, and accepts only reply type 71; names come from index 113, which is &H71.
            Case "71" '71-ELS.AST Prototype
                If bCheckDON Then
                    cbDeviceTyp.Enabled = False
                    txtDeviceSNr.Enabled = False
                    strDesc = StringS("0", 24)
                    '
                    If Not Handle_DeviceBroadcast2(_DeviceTyp, "FFFFFFFF", strDesc, False) Then
                        Me.Close()
                        Exit Sub
                    End If
                    With xBroadcastData
                        DEVICE_PublicKey = ""
                        DEVICE_CPU_ID = ""
                        tmpTyp = Mid(._02_DEVICE_TYP_SNR, 1, 2)
                        tmpSnr = Mid(._02_DEVICE_TYP_SNR, 3)
                        If ._00_DEST_TYP_SNR <> "01FFFFFFFF" Then
                            If ._00_DEST_TYP_SNR <> "01" & str0(ANLAGEN_NR, 8) Then
                                tmpDesc = AddChr34(tmpTyp & "." & tmpSnr)
                                tmpXDesc = using1S(LG(1602), tmpDesc) & vbNewLine
                                tmpXDesc = tmpXDesc & using1S(LG(1603), Mid(._00_DEST_TYP_SNR, 3, 8))
                                MsgBox1(tmpXDesc, MsgBoxStyle.Exclamation, "")
                                Me.Close()
                                Exit Sub
                            End If
                            strCriteria = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", SqlText(tmpTyp), SqlText(tmpSnr))
                            strField = "DeviceNr"
                            strValue = Get_Field("quadalin.Devices", strField, strCriteria, bError, False)
                            If bError Then
                                Me.Close()
                                Exit Sub
                            End If
                            If ._10_NONCE = 1 AndAlso strValue = "" Then
                                Dim strSharedKey As String
                                strSharedKey = DOMCOM1.domcom5e.Create_SharedFromPublicAndPrivateKey(._04_KEY_DEV_PUB, SM_PrivateKey)
                                'Service-Key setzen
                                Set_CryptedService5e(tmpTyp, tmpSnr, strSharedKey, True, ._06_CNT_SM_DL)
                                RoutingAlreadySet = True
                            End If
                        End If
                        If tmpTyp = "71" Then
                            cbDeviceTyp.SelectedIndex = 0
                        Else
                            Try
                                tmpXDesc = xDeviceTypen(valHexStrI(tmpTyp))
                            Catch ex As Exception
                                tmpXDesc = "<Unknown device type.!>"
                            End Try
                            tmpDesc = using2S(LG(1606), Format2(tmpTyp, tmpXDesc), xDeviceTypen(113))
                            MsgBox1(tmpDesc, MsgBoxStyle.Exclamation, "")
                            Me.Close()
                            Exit Sub
                        End If
                        txtDeviceSNr.Text = tmpSnr
                        lblInfo.Text = vbNewLine & LG(1607) & " ..."
                        tmpXDesc = xDeviceTypen(113)
                        DOMCOM1.PRO_SetSharedKey(tmpTyp, tmpSnr, tmpXDesc, False, False, True)
                        strValue = Replace(DOMCOM1.domcom5e.Get_SourceDevice(), ".", "")
                        If strValue <> ._00_DEST_TYP_SNR Then
                            DOMCOM1.domcom5e.Set_SourceDevice(1, valHexStrI(Mid(._00_DEST_TYP_SNR, 3)))
                        End If
                        If Not Get_DOM_MFProdData(tmpTyp, tmpSnr, tmpXDesc) Then
                            Me.Close()
                            Exit Sub
                        End If
                    End With
                Else
                    cbDeviceTyp.SelectedIndex = 0
                End If
            Case Else 'Komfort- und Steuerungs-Geräte usw.
                ' Types without a case of their own keep the seeded item at index 0. After the
                ' Select, focus moves to the serial field and UnloadMode becomes ulUser; each path
                ' that closed the form has already left the Sub.
                cbDeviceTyp.SelectedIndex = 0
        End Select
        '
        xSetFocus(txtDeviceSNr, False)
        '
        UnloadMode = UnloadModeEnum.ulUser 'XP
    End Sub

    ''' <summary>
    ''' geraetenrF_loaded stops a second run of this setup while the flag is set, and
    ''' geraetenrF_Disposed clears it. Default texts are stored in the Tag of lblInfo and
    ''' lblDeviceNr, from where geraetenrF_Shown copies them for each device type.
    ''' </summary>
    Private Sub geraetenrF_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        If geraetenrF_loaded Then Exit Sub 'UID: 28.09.2010
        geraetenrF_loaded = True 'UID: 28.09.2010
        UnloadMode = UnloadModeEnum.ulLoading
        Me.CenterToParent()
        Me.Text = LG(155)
        'Frame caption
        Me.Frame1.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        Me.Frame1.Text = ""
        Me.lblInfo.Tag = LG(156)
        Me.lblDeviceNr.Tag = LG(157) & " :"
        Me.lblDeviceNr.Text = ".........."
        Me.cbDeviceTyp.Enabled = False
        Me.cbDeviceTyp.Visible = False
        Me.txtDeviceSNr.Text = ""

        'UID: 02.02.2010
        ToolTip1.SetToolTip(cmdRFBC, LG(1601))

        'UID: 02.02.2010
        Me.lblDeviceDesc.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        Me.lblDeviceDesc.Text = ""

        Me.cmdOK.Text = LG(9)
        Me.cmdEsc.Text = LG(10)
        Me.lblInfo.Text = ".........."
        pause(50)
    End Sub

    ''' <summary>
    ''' Clearing the flag lets the next instance run geraetenrF_Load again.
    ''' </summary>
    Private Sub geraetenrF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Disposed
        'UID: 28.09.2010
        geraetenrF_loaded = False
    End Sub

    'UID: 01.03.2008
    Private Sub txtDeviceNr_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtDeviceSNr.KeyPress
        Dim chr1 As String

        chr1 = CStr(eventArgs.KeyChar)
        ' Lower-case a to f are turned into upper case, so hex serials are entered in one case;
        ' every other character passes through unchanged.
        Select Case chr1
            Case "a" To "f"
                eventArgs.KeyChar = UCase(eventArgs.KeyChar)
        End Select
    End Sub

    ''' <summary>
    ''' Updates lblDeviceDesc from the type code of the selected item; for 31, 33 and 35 the name is
    ''' wrapped with Format2 and LG(1549). cmdRFBC is shown only when _DeviceTyp is 42 and the
    ''' selection is one of the five types Handle_ELSProBroadcast accepts.
    ''' </summary>
    Private Sub cbDeviceTyp_ClickX() Handles cbDeviceTyp.ClickX
        Dim strDeviceTyp As String
        strDeviceTyp = Mid(cbDeviceTyp.List(cbDeviceTyp.ListIndex), 1, 2)
        Select Case strDeviceTyp
            Case "31", "33", "35"
                Me.lblDeviceDesc.Text = Format2(LG(1549), xDeviceTypen(valHexStrI(strDeviceTyp)))
            Case Else
                Me.lblDeviceDesc.Text = xDeviceTypen(valHexStrI(strDeviceTyp))
        End Select
        Me.cmdRFBC.Visible = False
        If _DeviceTyp = "42" Then
            Select Case strDeviceTyp
                Case "26", "47", "48", "28", "29" : Me.cmdRFBC.Visible = True
            End Select
        End If
    End Sub

    'UID: 02.02.2010
    Private Sub cmdRFBC_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRFBC.Click
        Dim strTmpTyp As String
        Dim strTmpSnr As String
        Dim strTmpDev As String
        Dim bIsTerm As Boolean
        Dim bIsRfnm As Boolean
        Dim bIsItt As Boolean
        ' After a successful broadcast for type 42 with a reply of type 26, the device
        ' configuration is read. Terminal, RF-NetManager and ITT devices are refused with names
        ' from indices 46, 45 and 47 (&H2E, &H2D, &H2F). If the read fails, all flags stay False
        ' and the dialog stays open.
        Handle_ELSProBroadcast()
        ' A failed broadcast has closed the dialog: DialogResult is set, or under Mono it is hidden.
        If Me.DialogResult <> System.Windows.Forms.DialogResult.None OrElse Not Me.Visible Then Exit Sub
        If _DeviceTyp = "42" Then
            strTmpTyp = Mid(DOMCOM1.xBroadcastData._02_DEVICE_TYP_SNR, 1, 2)
            ' The serial is the eight characters after the type, so "2600001234" gives "26" and
            ' "00001234". Unlike Handle_ELSProBroadcast, the length here is capped at 8.
            strTmpSnr = Mid(DOMCOM1.xBroadcastData._02_DEVICE_TYP_SNR, 3, 8)
            strTmpDev = xDeviceTypen(38)
            If strTmpTyp = "26" Then
                Get_DOM_MFDeviceConfig(strTmpTyp, strTmpSnr, strTmpDev, bIsTerm, bIsRfnm, bIsItt)
                If bIsTerm Then
                    strTmpDev = xDeviceTypen(46)
                    strTmpDev = strTmpDev & " " & AddChr34(strTmpTyp & "." & strTmpSnr) & " "
                    strTmpDev = using1S(LG(1608), strTmpDev)
                    MsgBox1(strTmpDev, MsgBoxStyle.Exclamation, "")
                    Me.Close()
                    Exit Sub
                ElseIf bIsRfnm Then
                    strTmpDev = xDeviceTypen(45)
                    strTmpDev = strTmpDev & " " & AddChr34(strTmpTyp & "." & strTmpSnr) & " "
                    strTmpDev = using1S(LG(1608), strTmpDev)
                    MsgBox1(strTmpDev, MsgBoxStyle.Exclamation, "")
                    Me.Close()
                    Exit Sub
                ElseIf bIsItt Then
                    strTmpDev = xDeviceTypen(47)
                    strTmpDev = strTmpDev & " " & AddChr34(strTmpTyp & "." & strTmpSnr) & " "
                    strTmpDev = using1S(LG(1608), strTmpDev)
                    MsgBox1(strTmpDev, MsgBoxStyle.Exclamation, "")
                    Me.Close()
                    Exit Sub
                End If
            End If
        End If
    End Sub
End Class
