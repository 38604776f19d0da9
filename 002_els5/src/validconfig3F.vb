''' <summary>
''' Dialog for editing validity timeouts: one offline value of three bytes, and five online zones of
''' four bytes each. Both are stored as hex strings in the Beschreibung column of
''' quadalin.IO_Device_InputDesc, under Eingang -123 and -124. On Shown, the Query functions load
''' each string and decode it into the controls through the Show routines. The decoders put values
''' into each text box's Tag and then toggle an option button, so the CheckedChanged handlers copy
''' the Tag into Text. OK rebuilds both strings with the Build functions and stores any that
''' changed. Read and Write exchange only the offline value with the tagged device through DOMCOM1.
''' </summary>
Friend Class validconfig3F

    ''' <summary>
    ''' All control arrays have five slots, indexed 0 to 4 to match the five zone tabs.
    ''' validconfig3F_Load fills them from the designer controls, so no method that indexes them may
    ''' run before Load.
    ''' </summary>
    Private tabPage(4) As TabPage

    Private optHhmm(4) As RadioButton
    Private optHours(4) As RadioButton
    Private optDays(4) As RadioButton
    Private optValidTo(4) As RadioButton

    Private txtHhmm(4) As cyvilor.ctrl_txt
    Private txtHours(4) As cyvilor.ctrl_txt
    Private txtDays(4) As cyvilor.ctrl_txt

    Private chkWriteValid(4) As CheckBox
    Private chkAccess(4) As CheckBox

    ''' <summary>
    ''' Holds the offline and online strings as last read from or committed to the database. The
    ''' Assign functions compare new values against them so that they can skip writing when nothing
    ''' changed.
    ''' </summary>
    Private XXValidCfg6 As String
    Private XXValidCfg40 As String
    Private DeviceDesc As String

    ''' <summary>
    ''' Backing value for MousePointer; only 0, 11 and 13 are ever accepted.
    ''' </summary>
    Private FrmMousePtr As Integer
    ''' <summary>
    ''' Upper limits used both to validate input and to build option captions. Load sets them before
    ''' it builds the captions.
    ''' </summary>
    Private MaxValidHours_Offline As Integer
    Private MaxValidHours_Online As Integer
    Private MaxValidDays_Online As Integer
    ''' <summary>
    ''' True while a button action or the initial load is running; FormClosing checks it and refuses
    ''' to close.
    ''' </summary>
    Private FrmBusy As Boolean
    Private TagDisabled As Boolean
    ''' <summary>
    ''' Set once the network card dialog has succeeded, so Read and Write prompt for a card only
    ''' once per form instance.
    ''' </summary>
    Private NetworkCardSelected As Boolean
    ' ---------------------------------------------------------------------------------
    ' Procedure:    MousePointer
    ' Description:  Mauszeiger                  <0>          Standard
    '                                           <11>=vbHourGlass
    '                                           <13>=vbArrowHourglass
    ' ---------------------------------------------------------------------------------
    Public Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal value As Integer)
            Dim newValue As Integer

            ' Any value other than 0, 11 or 13 raises VB runtime error 5 and leaves the cursor
            ' unchanged. FrmMousePtr still holds the rejected value in that case.
            newValue = value
            FrmMousePtr = newValue
            Select Case FrmMousePtr
                Case 0 : Cursor = Windows.Forms.Cursors.Default
                Case 11 : Cursor = Windows.Forms.Cursors.WaitCursor '=vbHourGlass
                Case 13 : Cursor = Windows.Forms.Cursors.AppStarting '=vbArrowHourglass
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property
    ' ---------------------------------------------------------------------------------
    ' Procedure:    ShowValidConfig_Offline
    ' Description:  Zeitzone 1 - 2 anzeigen
    ' ---------------------------------------------------------------------------------
    Private Sub ShowValidConfig_Offline(ValidCfg6 As String)
        Dim Z As Byte()
        Dim p_cfg() As String
        Dim i As Integer
        Dim pos As Integer
        Dim Minutes As Integer
        Dim Hours As Integer
        Dim Form As String

        ' Z holds the three decoded bytes: mode, then two values.
        ReDim Z(2)
        ' ------------------------------------------------------------------
        ' Umrechnung von altem Format nach neuem 
        ' ------------------------------------------------------------------
        If ValidCfg6.Length = 200 Then
            ' -----------------------------------------------------------------------------
            ' Partitionen 7-14 (8*20/2=80 Bytes) belegt
            ' -----------------------------------------------------------------------------
            ReDim p_cfg(7)
            ' The old 200-character layout is read from position 3, so the first two characters
            ' are skipped. It yields eight chunks of 8 characters. Only chunk 1, characters 11 to
            ' 18 of the original, is used below.
            pos = 3
            For i = 0 To 7
                p_cfg(i) = Mid(ValidCfg6, pos, 8)       '4 Bytes
                pos = pos + 8
            Next i
            ' -----------------------------------------------------------------------------
            ' Gesamtsperrzeit in ZE zu 5 Minuten eintragen 
            ' -----------------------------------------------------------------------------
            Minutes = valH8LoHi(Mid$(p_cfg(1), 3, 6) & "00") * 5
            '                                          |____| Timeout in Zeiteinheiten
            Form = Mid(p_cfg(1), 1, 2)
            ' Mode "02" becomes the hours form and drops the remaining minutes. For example, 150
            ' minutes gives Hours = 2 and the string "01", hex0(2,2), "FF". Any other mode becomes
            ' hh:mm, so 125 minutes gives 2 hours and 5 minutes, that is "000205".
            If Form = "02" Then

                ' Gesamtsperrzeit in Stunden + 255 Minuten, (immer gesperrt)
                ValidCfg6 = "01"
                Hours = Minutes \ 60
                ValidCfg6 = ValidCfg6 & hex0(Hours, 2) & "FF"
            Else
                ' Gesamtsperrzeit absolut
                ValidCfg6 = "00"
                Minutes = Minutes
                Hours = Minutes \ 60
                Minutes = Minutes - Hours * 60
                ValidCfg6 = ValidCfg6 & hex0(Hours, 2) & hex0(Minutes, 2)
            End If
        End If
        ' Reads the pairs at positions 1, 3 and 5 into Z(0), Z(1) and Z(2), since pos \ 2 gives 0,
        ' 1 and 2. A 6-character string arrives unchanged; a 200-character one arrives already
        ' converted above.
        For pos = 1 To 5 Step 2
            Z(pos \ 2) = valHexStrB(Mid(ValidCfg6, pos, 2))
        Next pos
        ' ---------------------------------------
        If Z(0) = 0 Then
            txtHoursX.Text = ""
            txtHhmmX.Tag = str0(Z(1), 2) & ":" & str0(Z(2), 2)
            optHhmmX.Checked = False
            optHhmmX.Checked = True
        Else
            txtHhmmX.Text = ""
            txtHoursX.Tag = CStr(Z(1))
            optHoursX.Checked = False
            optHoursX.Checked = True
        End If
    End Sub

    ' ---------------------------------------------------------------------------------
    ' Procedure:    ShowValidConfig_Online
    ' Description:  Zeitzone 1 - 5 anzeigen
    ' ---------------------------------------------------------------------------------
    Private Sub ShowValidConfig_Online(idx As Integer, ValidCfg8 As String)
        Dim Z(3) As Byte
        Dim pos As Integer

        ' Splits the 8 hex characters into four bytes: mode, two value bytes and a flag byte.
        For pos = 1 To 7 Step 2
            Z(pos \ 2) = valHexStrB(Mid(ValidCfg8, pos, 2))
        Next pos
        ' ---------------------------------------
        Select Case Z(0)
            Case 1
                txtHhmm(idx).Text = ""
                txtHours(idx).Tag = CStr(Z(1))
                txtDays(idx).Text = ""
                optHours(idx).Checked = False
                optHours(idx).Checked = True
            Case 2
                txtHhmm(idx).Text = ""
                txtHours(idx).Text = ""
                txtDays(idx).Tag = CStr(Z(1) * 256 + Z(2))
                optDays(idx).Checked = False
                optDays(idx).Checked = True
            Case 3
                txtHhmm(idx).Text = ""
                txtHours(idx).Text = ""
                txtDays(idx).Text = ""
                optValidTo(idx).Checked = False
                optValidTo(idx).Checked = True
            Case Else
                txtHhmm(idx).Tag = str0(Z(1), 2) & ":" & str0(Z(2), 2)
                txtHours(idx).Text = ""
                txtDays(idx).Text = ""
                optHhmm(idx).Checked = False
                optHhmm(idx).Checked = True
        End Select
        ' Flag byte bit 0 drives chkWriteValid and bit 1 drives chkAccess. Flags 03 sets both, and
        ' 02 sets only chkAccess.
        chkWriteValid(idx).Checked = (Z(3) And 1) = 1
        chkAccess(idx).Checked = (Z(3) And 2) = 2
    End Sub

    ' ---------------------------------------------------------------------------------
    ' Procedure:    QueryValidConfig_Offline
    '
    ' ---------------------------------------------------------------------------------
    Private Function QueryValidConfig_Offline() As Boolean
        Dim Table As String
        Dim Index As String
        Dim Field As String
        Dim NotExist As Boolean

        ' Reads the offline string stored under Eingang -123. If no row exists, the controls stay
        ' as designed and the function returns False.
        Table = "quadalin.IO_Device_InputDesc"
        Index = WhereDeviceNr(ELS_5.device.DeviceNr) & " and Eingang=-123"
        Field = "Beschreibung"
        XXValidCfg6 = Get_Field(Table, Field, Index, NotExist, False)
        If NotExist Then
            Exit Function
        End If
        ' --------------------------------------------------------------------------
        ' 23:50 das ist der default-Wert
        ' --------------------------------------------------------------------------
        If Len(XXValidCfg6) <> 6 Then
            optHhmmX.Checked = False
            optHhmmX.Checked = True
            txtHhmmX.Text = "23:50"
            Exit Function
        End If
        ShowValidConfig_Offline(XXValidCfg6)            ' Timeout anzeigen
        QueryValidConfig_Offline = True
    End Function
    ' ---------------------------------------------------------------------------------
    ' Procedure:    QueryValidConfig_Online
    '
    ' ---------------------------------------------------------------------------------
    Private Function QueryValidConfig_Online() As Boolean
        Dim Table As String
        Dim fld As String
        Dim fld2 As String
        Dim Eingang As Integer
        Dim ZE As Integer
        Dim ValidCfg8 As String
        Dim NotExist As Boolean

        ' Reads the five online zones stored under Eingang -124 as one 40-character string, 5 × 8.
        Table = "quadalin.IO_Device_InputDesc"
        fld = WhereDeviceNr(ELS_5.device.DeviceNr)
        fld2 = " and Eingang=-124"
        XXValidCfg40 = Get_Field(Table, "Beschreibung", fld & fld2, NotExist, False)
        If NotExist Then
            Exit Function
        End If
        ' For any length other than 40, every zone falls back to 23:50 with write-valid on and
        ' access off. Here Tag is set before the toggle, so the handler copies 23:50 into the box.
        If Len(XXValidCfg40) <> 40 Then ' 23:50
            For idx As Integer = 0 To 4
                txtHhmm(idx).Tag = "23:50"
                optHhmm(idx).Checked = False
                optHhmm(idx).Checked = True
                chkWriteValid(idx).Checked = True
                chkAccess(idx).Checked = False
            Next
            Exit Function
        End If
        ' ZE walks the string 8 characters at a time, from positions 1, 9, 17, 25 and 33, which
        ' belong to tabs 0 to 4.
        ZE = 1
        For Eingang = 0 To 4
            ValidCfg8 = Mid(XXValidCfg40, ZE, 8)
            ShowValidConfig_Online(Eingang, ValidCfg8)
            ZE = ZE + 8
        Next Eingang
        QueryValidConfig_Online = True
    End Function

    ''' <summary>
    ''' Returns the 6-character offline string for the current controls, or "" after a beep and a
    ''' focus move when the input is invalid. Callers check for length 6.
    ''' </summary>
    Private Function BuildValidConfig3x2() As String
        Dim Text As String
        Dim hours As Integer
        Dim OK As Boolean
        Dim hexHours As String

        If optHhmmX.Checked Then
            ' ----------------------------------------------
            ' txtHHMMX max "23:59"
            ' ----------------------------------------------
            Text = txtHhmmX.Text
            ' hh:mm needs exactly five characters, and "00:00" is rejected. "02:05" is encoded as
            ' "00", then hour 2 and minute 5 each as two characters, giving "000205".
            If Len(Text) <> 5 OrElse Text = "00:00" Then
                BeepZ()
                txtHhmmX.Focus()
                Return ""
            End If
            Return "00" & hex0(valI(Mid(Text, 1, 2), False), 2) & hex0(valI(Mid(Text, 4, 2), False), 2)
        Else
            ' ----------------------------------------------
            ' txtHoursX max "24"
            ' ----------------------------------------------
            Text = txtHoursX.Text
            ' Hours must be between 1 and MaxValidHours_Offline, that is 24. An empty box or 0
            ' fails.
            OK = Text <> ""
            If OK Then
                hours = valI(Text, False)
                OK = hours > 0 AndAlso Not hours > MaxValidHours_Offline
            End If
            If Not OK Then
                BeepZ()
                txtHoursX.Focus()
                Return ""
            End If
            ' ----------------------------------------------
            ' Type 1 (Stunden mit max. 255 Minuten)
            ' ----------------------------------------------
            hexHours = hex0(hours, 2)
            ' The hours form always carries "FF" as its third byte. For example, 5 hours gives
            ' "0105FF".
            Return "01" & hexHours & "FF"
        End If
    End Function
    ' ---------------------------------------------------------------------------------
    ' Procedure:    AssignValidConfig_Offline
    '               Validconfg schreiben
    ' ---------------------------------------------------------------------------------
    Private Function AssignValidConfig_Offline() As Boolean
        Dim Cfg As String
        Dim Description As String
        Dim Content As String
        Dim Tabs As String
        Dim Text As String
        Dim Criteria As String
        Dim Where As String
        Dim Exists As Boolean
        Dim MndNr As Integer

        ' An empty result means validation failed and has already beeped. Returning False keeps
        ' the dialog open.
        Cfg = BuildValidConfig3x2()
        If Len(Cfg) <> 6 Then                   ' kann Leer sein
            Return False
        End If
        ' When the string equals the last loaded or committed value, nothing is written and the
        ' result counts as success.
        If Cfg = XXValidCfg6 Then
            Return True
        End If
        ' The description passed with the statement names the selected option caption and the
        ' entered value.
        If Mid(Cfg, 1, 2) = "00" Then
            Text = Format2(ELS_5.LG(1511), optHhmmX.Text) & " = " & txtHhmmX.Text
        Else
            Text = Format2(ELS_5.LG(1511), optHoursX.Text) & " = " & txtHoursX.Text
        End If
        Description = DeviceDesc & " - " & Text
        Tabs = "quadalin.IO_Device_InputDesc"
        Content = ELS_5.LG(494)
        MndNr = ELS_5.device.DeviceMndt
        ' ----------------------------------------------------------------------------
        ' Schreiben: insert Zählerwert  
        ' ----------------------------------------------------------------------------
        Criteria = ELS_5.device.DeviceNr & ",-123," & AddHk(Cfg)
        Text = using2S("insert into # values(#)", Tabs, Criteria)
        If Not SQL_ExecInsertStatement(Content, ELS_5.device.DeviceTyp, Description, Text, -193, Exists, ELS_5.bediener, MndNr, False) Then
            Return False
        End If
        ' -------------------------------------------------------------------------------
        ' Schreiben: update Zählerwert sofern Exists 
        ' -------------------------------------------------------------------------------
        If Exists Then
            Text = "Beschreibung=" & AddHk(Cfg)
            Where = WhereDeviceNr(ELS_5.device.DeviceNr) & " and Eingang=-123"
            Criteria = using2S("update # set # ", Tabs, Text) & Where
            If Not SQL_ExecUpdateStatement(Content, "", Description, Criteria, 0, Exists, ELS_5.bediener, MndNr, False) Then
                Exit Function
            End If
        End If
        ' The cached copy changes only after a successful commit, so a failed save is detected and
        ' retried on the next OK.
        If Not Commit() Then
            Rollback()
            Exit Function
        End If
        XXValidCfg6 = Cfg
        Return True
    End Function
    ' ---------------------------------------------------------------------------------
    ' Procedure:    AssignValidConfig_Online
    '               Zeitzone 1-5 schreiben
    ' ---------------------------------------------------------------------------------
    Private Function AssignValidConfig_Online() As Boolean
        Dim Cfg As String = ""
        Dim neu As String
        Dim alt As String
        Dim Pos As Integer
        Dim Description As String
        Dim Content As String
        Dim Tabs As String
        Dim Text As String
        Dim Criteria As String
        Dim Where As String
        Dim Exists As Boolean
        Dim MndNr As Integer
        Dim idx As Integer

        ' All five zones must build to 8 characters. The first invalid zone stops the whole save,
        ' and BuildValidConfig4x2 has already switched to that zone's tab.
        For idx = 0 To 4
            neu = BuildValidConfig4x2(idx)
            If Len(neu) <> 8 Then ' kann leer sein
                Return False
            End If
            Cfg = Cfg & neu
        Next
        If Cfg = XXValidCfg40 Then
            Return True
        End If
        Pos = 1
        Description = DeviceDesc & " - " & ELS_5.LG(1511)
        ' Appends one "zone: old -> new" entry for each changed 8-character slice. For example, a
        ' change in zone 2 adds "02: 00175001 -> 0105FF01". If the loaded string was not 40
        ' characters, the old slices are short or empty.
        For idx = 0 To 4
            neu = Mid(Cfg, Pos, 8)
            alt = Mid(XXValidCfg40, Pos, 8)
            If neu <> alt Then
                Text = hex0(idx, 2) & ": " & alt & " -> " & neu
                Description = Format2(Description, Text)
            End If
            Pos = Pos + 8
        Next
        Tabs = "quadalin.IO_Device_InputDesc"
        Content = ELS_5.LG(494)
        MndNr = ELS_5.device.DeviceMndt
        ' ----------------------------------------------------------------------------
        ' Schreiben: insert Zählerwert  
        ' ----------------------------------------------------------------------------
        Criteria = ELS_5.device.DeviceNr & ",-124," & AddHk(Cfg)
        Text = using2S("insert into # values(#)", Tabs, Criteria)
        If Not SQL_ExecInsertStatement(Content, ELS_5.device.DeviceTyp, Description, Text, -193, Exists, ELS_5.bediener, MndNr, False) Then
            Return False
        End If
        ' -------------------------------------------------------------------------------
        ' Schreiben: update Zählerwert sofern Exists 
        ' -------------------------------------------------------------------------------
        If Exists Then
            Text = "Beschreibung=" & AddHk(Cfg)
            Where = WhereDeviceNr(ELS_5.device.DeviceNr) & " and Eingang=-124"
            Criteria = using2S("update # set # ", Tabs, Text) & Where
            If Not SQL_ExecUpdateStatement(Content, "", Description, Criteria, 0, Exists, ELS_5.bediener, MndNr, False) Then
                Exit Function
            End If
        End If
        If Not Commit() Then
            Rollback()
            Exit Function
        End If
        XXValidCfg40 = Cfg
        Return True
    End Function
    ' ---------------------------------------------------------------------------------
    ' Procedure:    ReadValidConfig_Offline
    ' Description:
    ' ---------------------------------------------------------------------------------
    Private Function ReadValidConfig_Offline() As Boolean
        Dim TagCount As Integer
        Dim Tag1 As Boolean
        Dim Tag2 As Boolean
        Dim Tag3 As Boolean
        Dim Cfg As String

        ' Works only when Get_TaggedDevices succeeds and reports at least one tagged device. Zero
        ' tagged devices gives a beep and a False result.
        If Get_TaggedDevices(CStr(ELS_5.device.DeviceNr), TagCount, Tag1, Tag2, Tag3, False) Then
            If TagCount = 0 Then
                BeepZ()

            Else
                '--------------------------------------------------------------------
                ' Netzwerkkarte abfragen (nach Demo, wenn "")
                '--------------------------------------------------------------------
                With DEVICE1.xdevice(1)
                    ' The card dialog is shown only when the device has an IP address, a second
                    ' local IP is known, and no card has been chosen yet.
                    If .IP_Adresse <> "" AndAlso DOMCOM1.xsock5.LocalHostIP2 <> "" AndAlso Not NetworkCardSelected Then
                        If Not SelectNetworkCardDialog() Then
                            BeepZ()
                            Exit Function
                        Else
                            NetworkCardSelected = True
                        End If
                    End If
                    Cfg = ""
                    ' The EEPROM address is set before Send_DomCom, and the reply comes back in
                    ' Cfg. The reply can be the 6-character form or the 200-character form, and
                    ' ShowValidConfig_Offline handles both.
                    DOMCOM1.dalvobex.Set_EpromAddr(0, -1) ' --noLCD
                    ' ----------------------------------------------
                    ' Antwort: Cfg=validconfig als hexstring
                    ' ----------------------------------------------
                    If Not Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp, .DeviceSNr, .DeviceDesc, "3³", -1, 2, False, Cfg) Then
                        Exit Function
                    End If
                    ShowValidConfig_Offline(Cfg)
                End With
                Return True
            End If
        End If
    End Function
    ' ---------------------------------------------------------------------------------
    ' Procedure:    WriteValidConfig_Offline
    ' Description:
    ' ---------------------------------------------------------------------------------
    Private Function WriteValidConfig_Offline() As Boolean
        Dim Tag1 As Boolean
        Dim Tag2 As Boolean
        Dim Tag3 As Boolean
        Dim Cfg As String
        Dim TagCount As Integer

        If Get_TaggedDevices(CStr(ELS_5.device.DeviceNr), TagCount, Tag1, Tag2, Tag3, False) Then
            If TagCount = 0 Then
                BeepZ()
            Else
                ' The controls are validated and saved to the database first. A device write
                ' happens only after a successful save.
                If Not AssignValidConfig_Offline() Then
                    Return False                ' Daten fehlerhaft
                End If
                '--------------------------------------------------------------------
                ' Netzwerkkarte abfragen (nach Demo, wenn "")
                '--------------------------------------------------------------------
                With DEVICE1.xdevice(1)
                    If .IP_Adresse <> "" AndAlso DOMCOM1.xsock5.LocalHostIP2 <> "" AndAlso Not NetworkCardSelected Then
                        If Not SelectNetworkCardDialog() Then
                            MsgBox1(ELS_5.LG(374), MsgBoxStyle.Information, "")
                            Exit Function
                        Else
                            NetworkCardSelected = True
                        End If
                    End If
                    ' Rebuilds the same string that was just saved; AssignValidConfig_Offline has
                    ' already validated it. The address and the hex buffer must both be set before
                    ' Send_DomCom.
                    Cfg = BuildValidConfig3x2()
                    DOMCOM1.dalvobex.Set_EpromAddr(3, -1) ' --noLCD 
                    DOMCOM1.dalvobex.Set_EpromHexBuf(Cfg) ' --noLCD 
                    If Not Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp, .DeviceSNr, .DeviceDesc, "3³", -1, 2, False, Cfg) Then
                        Return False
                    End If
                    MsgBox1(ELS_5.LG(790), MsgBoxStyle.Information, "")
                    Return True

                End With
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the 8-character string for zone idx: mode, two value bytes and the flag byte. On
    ''' invalid input it switches to the zone's tab, beeps, focuses the box and returns "".
    ''' </summary>
    Private Function BuildValidConfig4x2(idx As Integer) As String
        Dim Text As String
        Dim hours As Integer
        Dim minutes As Integer
        Dim hexValue As String
        Dim OK As Boolean
        Dim Bits As Integer

        If optHhmm(idx).Checked Then
            Text = txtHhmm(idx).Text
            ' Only the length is checked here, so "00:00" is accepted for online zones, unlike the
            ' offline value.
            If Len(Text) <> 5 Then
                tabSTyp.SelectedTab = tabPage(idx)
                BeepZ()
                xSetFocus(txtHhmm(idx), False)
                Return ""
            End If
            BuildValidConfig4x2 = "00" & hex0(valI(Mid(Text, 1, 2), False), 2) & hex0(valI(Mid(Text, 4, 2), False), 2)
        ElseIf optHours(idx).Checked Then
            Text = txtHours(idx).Text
            OK = Text <> ""
            If OK Then
                hours = valI(Text, False)
                ' Hours must be between 1 and MaxValidHours_Online, that is 240, which fits in one
                ' byte.
                OK = hours > 0 AndAlso Not hours > MaxValidHours_Online
            End If
            If Not OK Then
                tabSTyp.SelectedTab = tabPage(idx)
                BeepZ()
                xSetFocus(txtHours(idx), False)
                Return ""
            End If
            hexValue = hex0(hours, 2)                       ' Stunden
            BuildValidConfig4x2 = "01" & hexValue & "FF"    ' Minuten
        ElseIf optDays(idx).Checked Then
            Text = txtDays(idx).Text
            OK = Text <> ""
            If OK Then
                minutes = valI(Text, False)
                ' Days use four hex characters, so values up to MaxValidDays_Online (365) fit. For
                ' example, 365 gives "02016D".
                OK = minutes > 0 AndAlso Not minutes > MaxValidDays_Online
            End If
            If Not OK Then
                tabSTyp.SelectedTab = tabPage(idx)
                BeepZ()
                xSetFocus(txtDays(idx), False)
                Return ""
            End If
            hexValue = hex0(minutes, 4)
            BuildValidConfig4x2 = "02" & hexValue
        ElseIf optValidTo(idx).Checked Then
            ' Unlimited uses the fixed value bytes FFFF.
            BuildValidConfig4x2 = "03FFFF"
        End If
        ' Bit 0 comes from write-valid and bit 1 from access. Hours 10 with both checked gives
        ' "010A" & "FF" & "03". If no option is checked, only these two characters are returned,
        ' and the caller rejects that length.
        Bits = 0
        If chkWriteValid(idx).Checked Then
            Bits = &H1
        End If
        If chkAccess(idx).Checked Then
            Bits = Bits Or &H2
        End If
        BuildValidConfig4x2 = BuildValidConfig4x2 & hex0(Bits, 2)
    End Function

    Private Sub cmdRead_Click(sender As Object, e As EventArgs) Handles cmdRead.Click

        ' The busy flag and wait cursor cover the whole device call, and FormClosing refuses to
        ' close until both are reset. The short pause comes before the blocking call.
        FrmBusy = True
        MousePointer = 11       'vbHourGlass
        pause(50)
        ReadValidConfig_Offline()
        MousePointer = 0        'vbDefault
        FrmBusy = False
    End Sub

    Private Sub cmdWrite_Click(sender As Object, e As EventArgs) Handles cmdWrite.Click

        FrmBusy = True
        MousePointer = 11       'vbHourGlass
        pause(50)
        WriteValidConfig_Offline()
        MousePointer = 0        'vbDefault
        FrmBusy = False
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        Dim OK As Boolean

        FrmBusy = True
        MousePointer = 11       'vbHourGlass
        pause(50)
        ' The offline value is committed on its own before the online zones are tried. If the
        ' online save then fails, the offline change stays stored and the dialog remains open.
        OK = AssignValidConfig_Offline()
        If OK Then
            OK = AssignValidConfig_Online()
        End If
        MousePointer = 0 ' vbDefault
        FrmBusy = False
        If OK Then
            Close()
        End If
    End Sub

    Private Sub cmdEsc_Click(sender As Object, e As EventArgs) Handles cmdEsc.Click
        Close()
    End Sub

    Private Sub validconfig3F_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Loading runs on Shown rather than Load, so the form is already visible behind the wait
        ' cursor while the database is read.
        FrmBusy = True
        MousePointer = 11       'vbHourGlass
        pause(100)
        QueryValidConfig_Offline()  ' Kontrollfeld lesen siehe Info
        QueryValidConfig_Online()
        xSetFocus(cmdEsc, False)
        MousePointer = 0        'vbDefault
        FrmBusy = False
    End Sub

    Private Sub validconfig3F_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim tmp As String
        Dim stk As String = "Offline"
        Dim frm As els5F

        ' Visible texts come from ELS_5.LG. The device naming is set here and partly replaced
        ' below.
        Me.Icon = deviceF.Icon
        CenterToParent()
        DeviceDesc = "ELS ACM ITT"
        Me.Text = ELS_5.LG(494) & " DOM ITT"
        ' --------------------------------------------------------
        ' Max. Zeiten laden
        ' --------------------------------------------------------
        MaxValidHours_Offline = 24
        MaxValidHours_Online = 240
        MaxValidDays_Online = 365
        ' --------------------------------------------------------
        ' tabs initialisieren 
        ' --------------------------------------------------------
        tabSTyp0.Text = xFeld(0, 4)
        tabSTyp1.Text = xFeld(1, 4)
        tabSTyp2.Text = xFeld(2, 4)
        tabSTyp3.Text = xFeld(3, 4)
        tabSTyp4.Text = xFeld(4, 4)
        ' --------------------------------------------------------
        ' 31.07.2012 Rechte einarbeiten io > 4
        ' --------------------------------------------------------
        frm = els5F
        ' A zone frame is enabled only when the value taken from els5F for that type is true and
        ' ZUGRIFFSRECHT for the type contains every bit of Rights_io.
        frmX0.Enabled = frm(frm.mStamm_Typen(0)) AndAlso ((ZUGRIFFSRECHT(ZGR_STAMMTYP_0) And Rights_io) = Rights_io)
        frmX1.Enabled = frm(frm.mStamm_Typen(1)) AndAlso ((ZUGRIFFSRECHT(ZGR_STAMMTYP_1) And Rights_io) = Rights_io)
        frmX2.Enabled = frm(frm.mStamm_Typen(2)) AndAlso ((ZUGRIFFSRECHT(ZGR_STAMMTYP_2) And Rights_io) = Rights_io)
        frmX3.Enabled = frm(frm.mStamm_Typen(3)) AndAlso ((ZUGRIFFSRECHT(ZGR_STAMMTYP_3) And Rights_io) = Rights_io)
        frmX4.Enabled = frm(frm.mStamm_Typen(4)) AndAlso ((ZUGRIFFSRECHT(ZGR_STAMMTYP_4) And Rights_io) = Rights_io)
        frm = Nothing
        ' --------------------------------------------------------
        ' Rahmen beschriften
        ' --------------------------------------------------------
        frmX0.Text = TTText(Format2(ELS_5.LG(1511), ELS_5.LG(1232))) ' Item(283)=Gültigkeitszeitraum
        ' Zone 0 captions are built once and copied to zones 1 to 4 below.
        optHhmm0.Text = ELS_5.LG(1516)
        optHours0.Text = using1I(ELS_5.LG(1517), MaxValidHours_Online) ' Max. Stunden Büro
        optDays0.Text = using1I(ELS_5.LG(1527), MaxValidDays_Online)
        optValidTo0.Text = ELS_5.LG(1528) ' unendlich
        chkWriteValid0.Text = ELS_5.LG(1529)
        chkAccess0.Text = ELS_5.LG(1530)
        Me.Text = ELS_5.LG(494) & " ELS ACM ITT"
        tmp = chkAccess0.Text
        ' The "DOM ITT" inside the localized access caption is swapped for this device's name, and
        ' the copies in the other zones inherit the change.
        chkAccess0.Text = Replace(tmp, "DOM ITT", "ELS ACM ITT")

        ' Maps the designer controls of each zone into the arrays, so that the decoders, builders
        ' and handlers can work by index.
        tabPage(0) = tabSTyp0
        optHhmm(0) = optHhmm0
        optHours(0) = optHours0
        optDays(0) = optDays0
        optValidTo(0) = optValidTo0

        txtHhmm(0) = txtHhmm0
        txtHours(0) = txtHours0
        txtDays(0) = txtDays0
        chkWriteValid(0) = chkWriteValid0
        chkAccess(0) = chkAccess0

        ' --------------------------------------------------------
        ' Rahmen beschriften Eingang 1
        ' --------------------------------------------------------
        frmX1.Text = frmX0.Text
        optHhmm1.Text = optHhmm0.Text
        optHours1.Text = optHours0.Text
        optDays1.Text = optDays0.Text
        optValidTo1.Text = optValidTo0.Text
        chkWriteValid1.Text = chkWriteValid0.Text
        chkAccess1.Text = chkAccess0.Text

        tabPage(1) = tabSTyp1
        optHhmm(1) = optHhmm1
        optHours(1) = optHours1
        optDays(1) = optDays1
        optValidTo(1) = optValidTo1

        txtHhmm(1) = txtHhmm1
        txtHours(1) = txtHours1
        txtDays(1) = txtDays1
        chkWriteValid(1) = chkWriteValid1
        chkAccess(1) = chkAccess1

        ' --------------------------------------------------------
        ' Rahmen beschriften Eingang 2
        ' --------------------------------------------------------
        frmX2.Text = frmX0.Text
        optHhmm2.Text = optHhmm0.Text
        optHours2.Text = optHours0.Text
        optDays2.Text = optDays0.Text
        optValidTo2.Text = optValidTo0.Text
        chkWriteValid2.Text = chkWriteValid0.Text
        chkAccess2.Text = chkAccess0.Text

        tabPage(2) = tabSTyp2
        optHhmm(2) = optHhmm2
        optHours(2) = optHours2
        optDays(2) = optDays2
        optValidTo(2) = optValidTo2

        txtHhmm(2) = txtHhmm2
        txtHours(2) = txtHours2
        txtDays(2) = txtDays2
        chkWriteValid(2) = chkWriteValid2
        chkAccess(2) = chkAccess2

        ' --------------------------------------------------------
        ' Rahmen beschriften Eingang 3
        ' --------------------------------------------------------
        frmX3.Text = frmX0.Text
        optHhmm3.Text = optHhmm0.Text
        optHours3.Text = optHours0.Text
        optDays3.Text = optDays0.Text
        optValidTo3.Text = optValidTo0.Text
        chkWriteValid3.Text = chkWriteValid0.Text
        chkAccess3.Text = chkAccess0.Text

        tabPage(3) = tabSTyp3
        optHhmm(3) = optHhmm3
        optHours(3) = optHours3
        optDays(3) = optDays3
        optValidTo(3) = optValidTo3

        txtHhmm(3) = txtHhmm3
        txtHours(3) = txtHours3
        txtDays(3) = txtDays3
        chkWriteValid(3) = chkWriteValid3
        chkAccess(3) = chkAccess3

        ' --------------------------------------------------------
        ' Rahmen beschriften Eingang 4
        ' --------------------------------------------------------
        frmX4.Text = frmX0.Text
        optHhmm4.Text = optHhmm0.Text
        optHours4.Text = optHours0.Text
        optDays4.Text = optDays0.Text
        optValidTo4.Text = optValidTo0.Text
        chkWriteValid4.Text = chkWriteValid0.Text
        chkAccess4.Text = chkAccess0.Text

        tabPage(4) = tabSTyp4
        optHhmm(4) = optHhmm4
        optHours(4) = optHours4
        optDays(4) = optDays4
        optValidTo(4) = optValidTo4

        txtHhmm(4) = txtHhmm4
        txtHours(4) = txtHours4
        txtDays(4) = txtDays4
        chkWriteValid(4) = chkWriteValid4
        chkAccess(4) = chkAccess4
        ' --------------------------------------------------------
        ' Rahmen beschriften Offline
        ' --------------------------------------------------------
        optHhmmX.Text = ELS_5.LG(1516)
        optHoursX.Text = using1I(ELS_5.LG(1517), MaxValidHours_Offline) ' Max. Stunden Büro
        frmX.Text = TTText(Format2(ELS_5.LG(1511), stk))
        ' --------------------------------------------------------
        ' Buttons beschriften
        ' --------------------------------------------------------
        cmdRead.Text = ELS_5.LG(1514)                   ' Lesen
        cmdWrite.Text = ELS_5.LG(1515)                  ' Schreiben
        ' The same device-name swap is applied to the Read and Write button captions.
        tmp = cmdRead.Text
        cmdRead.Text = Replace(tmp, "DOM ITT", "ELS ACM ITT")
        tmp = cmdWrite.Text
        cmdWrite.Text = Replace(tmp, "DOM ITT", "ELS ACM ITT")
        cmdOk.Text = ELS_5.LG(97)                       ' OK
        cmdEsc.Text = ELS_5.LG(10)                      ' Abbruch
    End Sub

    Private Sub rfioconfigF_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' --------------------------------------------------------
        ' Abbrechen, falls Funktionen aktiv
        ' --------------------------------------------------------
        If FrmBusy Then
            BeepZ()
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Shared by both offline options. It clears both boxes, then enables only the selected one and
    ''' restores its Tag. Text typed before a switch is lost, because Tag is set only by the
    ''' decoders.
    ''' </summary>
    Private Sub optHoursX_CheckedChanged(sender As Object, e As EventArgs) Handles optHoursX.CheckedChanged
        ' --------------------------------------------------------------------------------
        ' Enable/Disable txtHoursX/txtHHMMX
        ' --------------------------------------------------------------------------------
        txtHoursX.Text = ""
        txtHhmmX.Text = ""

        If optHoursX.Checked Then
            txtHoursX.Enabled = True
            txtHhmmX.Enabled = False
            ' The enabled box gets Ivory, and the disabled one gets the fixed OLE color.
            txtHoursX.BackColor = Color.Ivory
            txtHhmmX.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHoursX.Text = txtHoursX.Tag
        Else
            txtHoursX.Enabled = False
            txtHhmmX.Enabled = True
            txtHoursX.BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHhmmX.BackColor = Color.Ivory
            txtHhmmX.Text = txtHhmmX.Tag
        End If
    End Sub
    Private Sub optHhmmX_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmmX.CheckedChanged

        optHoursX_CheckedChanged(sender, e)

    End Sub

    Private Sub txtHhmmX_LostFocus(sender As Object, e As EventArgs) Handles txtHhmmX.LostFocus
        Dim b(4) As Byte
        Dim TimeString As String = txtHhmmX.Text
        Dim hours As Integer
        Dim minutes As Integer
        Dim m5 As Integer

        ' Only text of exactly five characters is normalized; anything else is left unchanged.
        If Len(TimeString) <> 5 Then
            Return
        End If
        hours = valI(Mid(TimeString, 1, 2), False)
        minutes = valI(Mid(TimeString, 4, 2), False)
        ' Minutes that are not a multiple of 5 are rounded up to the next multiple: 07 gives 10,
        ' and 58 gives 60, which rolls over to the next hour at 00. Multiples of 5, including 05,
        ' stay as they are.
        m5 = minutes Mod 5
        Select Case minutes Mod 10
            Case 1, 2, 3, 4, 6, 7, 8, 9
                minutes = minutes - m5
                minutes = minutes + 5
                If minutes = 60 Then
                    hours = hours + 1
                    minutes = 0
                End If
            Case 0 ' ok
        End Select
        ' Any hour above 23, whether rolled over or typed, is clamped to 23:55. For example, 23:58
        ' becomes 24:00 and then 23:55.
        If hours > 23 Then
            hours = 23
            minutes = 55
        End If
        ' -------------------
        ' max 23:55
        ' -------------------
        TimeString = str0(hours, 2) & ":" & str0(minutes, 2)
        txtHhmmX.Text = TimeString
    End Sub

    ''' <summary>
    ''' Each option button of a zone calls this on every change, so a switch runs it twice, once for
    ''' the option being cleared and once for the one being set. Either call reads the current state
    ''' of the whole group, so the final display is the same. All three boxes are cleared first, so
    ''' only the active box shows its Tag value.
    ''' </summary>
    Private Sub optXxx_CheckedChanged(idx As Integer)

        ' --------------------------------------------------------------------------------
        ' Enable/Disable txtHHMM#, txtHours#, txtDays#
        ' --------------------------------------------------------------------------------
        txtHhmm(idx).Text = ""
        txtHours(idx).Text = ""
        txtDays(idx).Text = ""

        If optHhmm(idx).Checked Then
            txtHhmm(idx).Enabled = True
            txtHours(idx).Enabled = False
            txtDays(idx).Enabled = False
            txtHhmm(idx).BackColor = Color.Ivory
            txtHours(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtDays(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHhmm(idx).Text = txtHhmm(idx).Tag
        ElseIf optHours(idx).Checked Then
            txtHhmm(idx).Enabled = False
            txtHours(idx).Enabled = True
            txtDays(idx).Enabled = False
            txtHhmm(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHours(idx).BackColor = Color.Ivory
            txtDays(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHours(idx).Text = txtHours(idx).Tag
        ElseIf optDays(idx).Checked Then
            txtHhmm(idx).Enabled = False
            txtHours(idx).Enabled = False
            txtDays(idx).Enabled = True
            txtHhmm(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHours(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtDays(idx).BackColor = Color.Ivory
            txtDays(idx).Text = txtDays(idx).Tag
        ElseIf optValidTo(idx).Checked Then
            txtHhmm(idx).Enabled = False
            txtHours(idx).Enabled = False
            txtDays(idx).Enabled = False
            txtHhmm(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtHours(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
            txtDays(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
        End If
    End Sub

    Private Sub optHhmm0_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmm0.CheckedChanged

        optXxx_CheckedChanged(0)
    End Sub
    Private Sub optHhmm1_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmm1.CheckedChanged

        optXxx_CheckedChanged(1)
    End Sub
    Private Sub optHhmm2_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmm2.CheckedChanged

        optXxx_CheckedChanged(2)
    End Sub
    Private Sub optHhmm3_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmm3.CheckedChanged

        optXxx_CheckedChanged(3)
    End Sub
    Private Sub optHhmm4_CheckedChanged(sender As Object, e As EventArgs) Handles optHhmm4.CheckedChanged

        optXxx_CheckedChanged(4)
    End Sub

    Private Sub optHours0_CheckedChanged(sender As Object, e As EventArgs) Handles optHours0.CheckedChanged

        optXxx_CheckedChanged(0)
    End Sub
    Private Sub optHours1_CheckedChanged(sender As Object, e As EventArgs) Handles optHours1.CheckedChanged

        optXxx_CheckedChanged(1)
    End Sub
    Private Sub optHours2_CheckedChanged(sender As Object, e As EventArgs) Handles optHours2.CheckedChanged

        optXxx_CheckedChanged(2)
    End Sub
    Private Sub optHours3_CheckedChanged(sender As Object, e As EventArgs) Handles optHours3.CheckedChanged

        optXxx_CheckedChanged(3)
    End Sub
    Private Sub optHours4_CheckedChanged(sender As Object, e As EventArgs) Handles optHours4.CheckedChanged

        optXxx_CheckedChanged(4)
    End Sub

    Private Sub optDays0_CheckedChanged(sender As Object, e As EventArgs) Handles optDays0.CheckedChanged

        optXxx_CheckedChanged(0)
    End Sub
    Private Sub optDays1_CheckedChanged(sender As Object, e As EventArgs) Handles optDays1.CheckedChanged

        optXxx_CheckedChanged(1)
    End Sub
    Private Sub optDays2_CheckedChanged(sender As Object, e As EventArgs) Handles optDays2.CheckedChanged

        optXxx_CheckedChanged(2)
    End Sub
    Private Sub optDays3_CheckedChanged(sender As Object, e As EventArgs) Handles optDays3.CheckedChanged

        optXxx_CheckedChanged(3)
    End Sub
    Private Sub optDays4_CheckedChanged(sender As Object, e As EventArgs) Handles optDays4.CheckedChanged

        optXxx_CheckedChanged(4)
    End Sub

    Private Sub optValidTo0_CheckedChanged(sender As Object, e As EventArgs) Handles optValidTo0.CheckedChanged

        optXxx_CheckedChanged(0)
    End Sub
    Private Sub optValidTo1_CheckedChanged(sender As Object, e As EventArgs) Handles optValidTo1.CheckedChanged

        optXxx_CheckedChanged(1)
    End Sub
    Private Sub optValidTo2_CheckedChanged(sender As Object, e As EventArgs) Handles optValidTo2.CheckedChanged

        optXxx_CheckedChanged(2)
    End Sub
    Private Sub optValidTo3_CheckedChanged(sender As Object, e As EventArgs) Handles optValidTo3.CheckedChanged

        optXxx_CheckedChanged(3)
    End Sub
    Private Sub optValidTo4_CheckedChanged(sender As Object, e As EventArgs) Handles optValidTo4.CheckedChanged

        optXxx_CheckedChanged(4)
    End Sub

    Private Sub txtHhmm_LostFocus(idx As Integer)
        Dim b(4) As Byte
        ' DateString gives the system date as MM-dd-yyyy. The Mid calls take day from position 4,
        ' month from position 1, and the two-digit year from position 9.
        Dim DateText As String = DateString
        Dim cfg As String

        Dim hhmm As String
        Dim d As String
        Dim m As String
        Dim y As String

        Dim hours As String
        Dim minutes As String

        Dim z0 As Double

        hhmm = txtHhmm(idx).Text

        If Len(hhmm) <> 5 Then
            Exit Sub
        End If
        d = Mid(DateText, 4, 2)
        m = Mid(DateText, 1, 2)
        y = Mid(DateText, 9, 2)
        hours = Mid(hhmm, 1, 2)
        minutes = Mid(hhmm, 4, 2)
        ' Builds day, month, two-digit year, hours and minutes into a ten-digit number and passes
        ' it to PRO_Insert_Gueltig, which fills the five-byte buffer b.
        z0 = valD(d & m & y & hours & minutes)
        DOMCOM1.dalvobex.PRO_Insert_Gueltig(z0, False, 0, b)
        cfg = str0(b(0), 2)
        For i As Integer = 1 To 4
            cfg = String.Concat(cfg, str0(b(i), 2))
        Next
        ' Only bytes 3 and 4 of the buffer are read back, as hours and minutes. The box therefore
        ' shows the time as PRO_Insert_Gueltig returns it, not as it was typed.
        hours = str0(b(3), 2)
        minutes = str0(b(4), 2)
        txtHhmm(idx).Text = hours & ":" & minutes
    End Sub

    Private Sub txtHhmm0_LostFocus(sender As Object, e As EventArgs) Handles txtHhmm0.LostFocus

        txtHhmm_LostFocus(0)
    End Sub
    Private Sub txtHhmm1_LostFocus(sender As Object, e As EventArgs) Handles txtHhmm1.LostFocus

        txtHhmm_LostFocus(1)
    End Sub
    Private Sub txtHhmm2_LostFocus(sender As Object, e As EventArgs) Handles txtHhmm2.LostFocus

        txtHhmm_LostFocus(2)
    End Sub
    Private Sub txtHhmm3_LostFocus(sender As Object, e As EventArgs) Handles txtHhmm3.LostFocus

        txtHhmm_LostFocus(3)
    End Sub
    Private Sub txtHhmm4_LostFocus(sender As Object, e As EventArgs) Handles txtHhmm4.LostFocus

        txtHhmm_LostFocus(4)
    End Sub
End Class
