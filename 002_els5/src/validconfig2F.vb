''' <summary>
''' Edits five per-tab Sperrzeit settings for one device, each held as four bytes written as eight
''' hex characters and packed into one 40-character string, both in a database row and in the device
''' itself. On Shown, QueryValidConfig loads the stored string and ShowValidConfig decodes each
''' eight-character slice into the tab's controls; the Read button does the same with the device's
''' reply. BuildValidConfig4x2 encodes each tab back, AssignValidConfig saves the result to the
''' database when it differs from XXValidCfg40, and Write saves first and then sends the same string
''' to the device. Load must fill the control arrays before any index-based method runs, and FrmBusy
''' blocks closing while an operation is running.
''' </summary>
Friend Class validconfig2F
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The control arrays below have five slots, indexes 0 to 4, one per tab; Load fills them from
    ''' the designer controls so every other method can address a tab by index.
    ''' </summary>
    Private tabPage(4)              As System.Windows.Forms.TabPage
    Private optHhmm(4)              As System.Windows.Forms.RadioButton
    Private optHours(4)             As System.Windows.Forms.RadioButton
    Private optDays(4)              As System.Windows.Forms.RadioButton
    Private optValidTo(4)           As System.Windows.Forms.RadioButton
    Private txtHhmm(4)              As cyvilor.ctrl_txt
    Private txtHours(4)             As cyvilor.ctrl_txt
    Private txtDays(4)              As cyvilor.ctrl_txt
    Private chkWriteValid(4)        As System.Windows.Forms.CheckBox
    Private chkAccess(4)            As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Baseline for change detection: AssignValidConfig compares the freshly built string against
    ''' it and only touches the database when they differ, then replaces it after a successful
    ''' commit.
    ''' </summary>
    Private XXValidCfg40            As String       ' aktueller Sperrzeiten-Wert aus Datenbank
    Private DeviceDesc              As String
    Private FrmMousePtr             As Integer
    ''' <summary>
    ''' Both limits are set in Load and used twice: in the option captions and as the upper bound
    ''' checked by BuildValidConfig4x2.
    ''' </summary>
    Private MaxValidHours           As Integer
    Private MaxValidDays            As Integer
    ''' <summary>
    ''' True while a button or Shown handler is working; FormClosing refuses to close the form while
    ''' it is set.
    ''' </summary>
    Private FrmBusy                 As Boolean
    Private TagDisabled             As Boolean

    ''' <summary>
    ''' Maps the numeric codes 0, 11 and 13 to the default, wait and app-starting cursors; any other
    ''' value raises runtime error 5.
    ''' </summary>
    Public Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get

        Set(ByVal Value As Integer)
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Decodes one tab's eight hex characters: byte 0 picks the mode, bytes 1 and 2 carry the value
    ''' and byte 3 holds flags. For "02001E01" the bytes are 2, 0, 30, 1, giving days mode with
    ''' 0*256+30 = 30 days, write-valid checked and access unchecked.
    ''' </summary>
    Private Sub ShowValidConfig(ByVal idx As Integer, ByVal ValidCfg8 As String)

        Dim Value(3)            As Byte     ' Sperrzeit-Kodierung
        Dim i                   As Integer

        i = 0
        Value(i) = valHexStrB(Mid(ValidCfg8, 1, 2))
        i = 1
        Value(i) = valHexStrB(Mid(ValidCfg8, 3, 2))
        i = 2
        Value(i) = valHexStrB(Mid(ValidCfg8, 5, 2))
        i = 3
        Value(i) = valHexStrB(Mid(ValidCfg8, 7, 2))

        ' Values go into the text boxes' Tag rather than Text; optXxx_CheckedChanged copies the
        ' Tag into Text when the matching option becomes checked.
        Select Case Value(0)
            Case 1          ' Stunden
                txtHhmm(idx).Text = ""
                txtHours(idx).Tag = CStr(Value(1))                ' ValidAfterStd: Sperrzeit in Stunden
                txtDays(idx).Text = ""
                ' Clearing and then setting Checked makes CheckedChanged fire even if this option
                ' was already checked, so the Tag is always copied into the text box.
                optHours(idx).Checked = False
                optHours(idx).Checked = True

            Case 2          ' Tage
                txtHhmm(idx).Text = ""
                txtHours(idx).Text = ""
                ' Days span two bytes, high byte first, so up to 65535 can be decoded although
                ' BuildValidConfig4x2 only accepts up to MaxValidDays.
                txtDays(idx).Tag = CStr(Value(1) * 256 + Value(2))      ' ValidAfterTage: Sperrzeit in Tagen
                optDays(idx).Checked = False
                optDays(idx).Checked = True

            Case 3          ' bis Tagende
                txtHhmm(idx).Text = ""
                txtHours(idx).Text = ""
                txtDays(idx).Text = ""
                optValidTo(idx).Checked = False
                optValidTo(idx).Checked = True

            ' Any mode byte other than 1, 2 or 3, including 0 as written by BuildValidConfig4x2,
            ' is read as a time of day from bytes 1 and 2.
            Case Else       ' Uhrzeit (hhmm)
                txtHhmm(idx).Tag = str0(Value(1), 2) & ":" & str0(Value(2), 2)      ' kodierte Zeitangabe enthält Stunden (0 - 23) und Minuten (0 - 59)
                txtHours(idx).Text = ""
                txtDays(idx).Text = ""
                optHhmm(idx).Checked = False
                optHhmm(idx).Checked = True
        End Select

        ' Bit 0 of the flag byte drives the write-valid box and bit 1 the access box; a flag byte
        ' of 3 checks both.
        chkWriteValid(idx).Checked = (Value(3) And 1) = 1
        chkAccess(idx).Checked = (Value(3) And 2) = 2
    End Sub

    ''' <summary>
    ''' Returns False both when no row exists, leaving the controls untouched, and when the stored
    ''' value is not 40 characters, in which case every tab gets defaults.
    ''' </summary>
    Private Function QueryValidConfig() As Boolean

        Dim tbl                 As String       ' Datenbank-Tabelle
        Dim where               As String       ' Kriterium select/update
        Dim fld                 As String       ' Feld aus Datenbank-Tabelle
        Dim ValidCfg8           As String       ' Sperrzeit, 4 Bytes in Hex (z.B.: "02001E01")
        Dim i                   As Integer
        Dim j                   As Integer
        Dim E_OF                As Boolean      ' true= end of file

        tbl = "domtronic.IO_Device_InputDesc"
        where = WhereDeviceNr(device.DeviceNr) & " and Eingang=-123"
        fld = "Beschreibung"
        ' The value read here becomes the baseline for AssignValidConfig even when its length is
        ' wrong, so the next save will find it different and write a full 40-character value.
        XXValidCfg40 = Get_Field(tbl, fld, where, E_OF, False)
        If E_OF Then
            QueryValidConfig = False
            Exit Function
        End If

        ' Any length other than 5 × 8 = 40 resets every tab to 23:50 time mode with write-valid on
        ' and access off.
        If Len(XXValidCfg40) <> 40 Then
            i = 0
            Do
                txtHhmm(i).Tag = "23:50"
                optHhmm(i).Checked = False
                optHhmm(i).Checked = True
                chkWriteValid(i).Checked = True
                chkAccess(i).Checked = False
                i = i + 1
            Loop Until i > 4
            QueryValidConfig = False
            Exit Function
        End If
        
        ' j steps through the start positions 1, 9, 17, 25 and 33, one eight-character slice per
        ' tab index 0 to 4.
        j = 1
        i = 0
        Do
            ValidCfg8 = Mid(XXValidCfg40, j, 8)         ' Sperrzeit der Tür
            ShowValidConfig(i, ValidCfg8)
            j = j + 8
            i = i + 1
        Loop Until i > 4
        QueryValidConfig = True
    End Function

    ''' <summary>
    ''' Saves the five tabs as one 40-character value with a log text, returning True also when
    ''' nothing changed; returns False when a tab fails validation or the database work fails.
    ''' </summary>
    Private Function AssignValidConfig() As Boolean

        Dim ok              As Boolean
        Dim tbl             As String ' Datenbank-Tabelle
        Dim vals            As String ' Datenbank-Feldinhate
        Dim where           As String ' Kriterium update
        Dim sql             As String ' SQL-Befehl insert/update
        Dim actn            As String ' Aktionstext - Plausi-Ausgabe bei Fehler
        Dim FVal            As String ' Sperrzeit (40 hex)
        Dim AVal1           As String ' Sperrzeit-Wert
        Dim AVal2           As String ' Sperrzeit-Wert - vor Update
        Dim j               As Integer
        Dim k               As Integer
        Dim l               As Integer
        Dim dtim            As Integer
        Dim vz              As Boolean
        Dim pos             As Integer


        FVal = ""
        For l = 0 To 4
            AVal1 = BuildValidConfig4x2(l)
            ' BuildValidConfig4x2 returns an empty or short string when a tab's input is invalid;
            ' it has already switched to that tab, beeped and focused the field, so this only
            ' aborts.
            If Len(AVal1) <> 8 Then GoTo RET_ERR
            FVal = FVal & AVal1
        Next l

        ' Skipping the write when nothing changed also lets cmdOk close the form without any
        ' database call.
        If FVal = XXValidCfg40 Then
            AssignValidConfig = True
            Exit Function
        End If

        ' bei Sperrzeiten-Änderung Protokoll-Eintragen schreiben.
        pos = 1
        k = 0
        actn = DeviceDesc & " - " & LG(1511)
        ' The log text names only the tabs that changed, each as "index: old -> new" with the
        ' index in two hex digits, e.g. "02: 02001E01 -> 010CFF03"; a missing or short baseline
        ' shows as an empty old value.
        For l = 0 To 4

            AVal1 = Mid(FVal, pos, 8)
            AVal2 = Mid(XXValidCfg40, pos, 8)

            If AVal1 <> AVal2 Then ' Satz geändert
                vals = hex0(k, 2) & ": " & AVal2 & " -> " & AVal1
                actn = Format2(actn, vals)
            End If

            pos = pos + 8
            k = k + 1
        Next l

        tbl = "domtronic.IO_Device_InputDesc"
        vz = False
        dtim = device.DeviceMndt
        ' The row is keyed by device number and the fixed input number -123, the same key
        ' QueryValidConfig reads.
        vals = CStr(device.DeviceNr) & ",-123," & AddHk(FVal)
        sql = using2S("insert into # values(#)", tbl, vals)
        If Not SQL_ExecInsertStatement(LG(494), device.DeviceTyp.Value, actn, sql, -193, vz, bediener, dtim, False) Then
            GoTo RET_ERR
        End If

        ' When vz comes back True from the insert call, the same value is written again with an
        ' update on the existing row; both statements are then committed together.
        If vz Then
            vals = "Beschreibung=" & AddHk(FVal)
            where = WhereDeviceNr(device.DeviceNr) & " and Eingang=-123"
            sql = using2S("update # set # ", tbl, vals) & where
            If Not SQL_ExecUpdateStatement(LG(494), "", actn, sql, 0, vz, bediener, dtim, False) Then
                GoTo RET_ERR
            End If
        End If

        ' The baseline is updated only after a successful commit, so a failed save keeps the old
        ' baseline and the next attempt still sees the change.
        If Commit() Then
            XXValidCfg40 = FVal
        Else
            Rollback()
            GoTo RET_ERR
        End If

        AssignValidConfig = True
        Exit Function

RET_ERR:
        AssignValidConfig = False
    End Function

    ''' <summary>
    ''' Loads the settings from the device into the controls without touching the database or
    ''' XXValidCfg40; a later OK therefore saves the device's values if they differ from the stored
    ''' ones. Returns False on every early exit.
    ''' </summary>
    Private Function ReadValidConfig() As Boolean

        Dim ValidCfg8           As String   ' Sperrzeit, 4 Bytes in Hex (z.B.: "02001E01")
        Dim Value()             As String   ' Kodierung der Sperrzeit
        Dim i                   As Integer  ' Index
        Dim j                   As Integer
        Dim k                   As Integer
        Dim nDevice             As Integer
        Dim retVal              As Boolean
        Dim selected            As Boolean
        Dim bufin               As String
        Dim TagDisabled         As Boolean
        Dim SelctdDisabled      As Boolean
        Dim SearchPattern       As String
        Dim vSearchPattern      As Boolean


        retVal = Get_TaggedDevices(device.DeviceNr, nDevice, TagDisabled, SelctdDisabled, vSearchPattern, False)
        If retVal = False Then Exit Function

        ' With no tagged device there is nothing to address, so the read stops with a beep.
        If nDevice = 0 Then
            BeepZ()
            Exit Function
        End If
        ' The network-card choice is only offered when a second local address is set; cancelling
        ' it aborts the read.
        If DOMCOM1.xsock5.LocalHostIP2 <> "" Then
            retVal = LINE1.SelectNetworkCardDialog()
            If Not retVal Then
                BeepZ()
                Exit Function
            End If
        End If

        With DEVICE1.xdevice(1)
            bufin = ""
            DOMCOM1.dalvobex.Set_EpromAddr(0, -1)
            ' bufin starts empty and is expected to hold the 40 hex characters of the reply when
            ' the call succeeds.
            retVal = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "3³", -1, 2, False, bufin)
        End With
        If retVal = False Then Exit Function
        ' A reply of the wrong length is treated like a missing database value: all five tabs get
        ' the 23:50 defaults.
        If Len(bufin) <> 40 Then
            i = 0
            Do
                txtHhmm(i).Tag = "23:50"
                optHhmm(i).Checked = False
                optHhmm(i).Checked = True
                chkWriteValid(i).Checked = True
                chkAccess(i).Checked = False
                i = i + 1
            Loop Until i > 4
            Exit Function
        End If

        j = 1
        i = 0
        Do
            ValidCfg8 = Mid(bufin, j, 8)         ' Sperrzeit der Tür
            ShowValidConfig(i, ValidCfg8)
            j = j + 8
            i = i + 1
        Loop Until i > 4

        ReadValidConfig = True
    End Function

    ''' <summary>
    ''' Order matters here: the database save via AssignValidConfig must succeed before anything is
    ''' sent, so the device is never given values that were rejected by validation or the database.
    ''' </summary>
    Private Function WriteValidConfig() As Boolean

        Dim ValidCfg8           As String   ' Sperrzeit, 4 Bytes in Hex (z.B.: "02001E01")
        Dim Value()             As String   ' Kodierung der Sperrzeit
        Dim i                   As Integer  ' Index
        Dim j                   As Integer
        Dim bufout              As String
        Dim nDevice             As Integer
        Dim retVal              As Boolean
        Dim selected            As Boolean
        Dim TagDisabled         As Boolean
        Dim SelctdDisabled      As Boolean
        Dim SearchPattern       As String
        Dim vSearchPattern      As Boolean


        retVal = Get_TaggedDevices(device.DeviceNr, nDevice, TagDisabled, SelctdDisabled, vSearchPattern, False)
        If retVal = False Then Exit Function

        If nDevice = 0 Then
            BeepZ()
            Exit Function
        End If
        If DOMCOM1.xsock5.LocalHostIP2 <> "" Then
            retVal = LINE1.SelectNetworkCardDialog()
            If Not retVal Then
                ' Unlike ReadValidConfig, a cancelled network-card choice shows a message instead
                ' of only beeping.
                MsgBox1(LG(374), MsgBoxStyle.Information, "")
                Exit Function
            End If
        End If

        retVal = AssignValidConfig()
        If retVal = False Then
            WriteValidConfig = False
            Exit Function
        End If

        ' The string is rebuilt from the same controls AssignValidConfig just encoded, so it
        ' matches what was saved; the length check still guards each tab.
        bufout = ""
        For i = 0 To 4
            ValidCfg8 = BuildValidConfig4x2(i)
            If Len(ValidCfg8) <> 8 Then
                WriteValidConfig = False
                Exit Function
            End If
            bufout = bufout & ValidCfg8
        Next i

        ' The EEPROM address and hex buffer are set on the shared dalvobex object before
        ' Send_DomCom so the call carries this buffer.
        DOMCOM1.dalvobex.Set_EpromAddr(20, -1)
        DOMCOM1.dalvobex.Set_EpromHexBuf(bufout)
        With DEVICE1.xdevice(1)
            retVal = Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "3³", -1, 2, False, bufout)
        End With
        If retVal = False Then
            WriteValidConfig = False
            Exit Function
        End If

        ' The success message appears only after both the database save and the device transfer
        ' succeeded.
        MsgBox1(LG(790), MsgBoxStyle.Information, "")
        WriteValidConfig = True
    End Function

    ''' <summary>
    ''' Encodes one tab as three mode/value bytes plus one flag byte, all in hex, or returns ""
    ''' after selecting the tab, beeping and focusing the bad field. Example: 30 days with only
    ''' write-valid checked gives "02001E" &amp; "01" = "02001E01".
    ''' </summary>
    Private Function BuildValidConfig4x2(ByVal idx As Integer) As String

        Dim ValidCfg8       As String ' Stundenanzahl in hex - ein Byte
        Dim Value8          As Integer
        Dim ValidCfg16      As String ' Tageanzahl in hex - 2 Byte hex
        Dim Value16         As Integer
        Dim tagen           As String ' Eingabetext
        Dim byt4            As String ' 3 Bytes hex-Code
        Dim byt1            As String ' 1 Byte hex-Code
        Dim retval          As Integer

        BuildValidConfig4x2 = ""

        If optHhmm(idx).Checked Then
            tagen = txtHhmm(idx).Text
            ' The time must be exactly five characters; hours come from positions 1-2 and minutes
            ' from 4-5, so "07:30" becomes "00" & "07" & "1E" = "00071E".
            If Len(tagen) <> 5 Then
                tabSTyp.SelectedTab = tabPage(idx)
                BeepZ()
                xSetFocus(txtHhmm(idx), False)
                BuildValidConfig4x2 = ""
                Exit Function
            End If

            byt4 = "00" & hex0(valI(Mid(tagen, 1, 2), False), 2) & hex0(valI(Mid(tagen, 4, 2), False), 2)

        ElseIf optHours(idx).Checked Then
            tagen = txtHours(idx).Text
            If tagen <> "" Then
                Value8 = valI(tagen, False)
            End If

            ' An empty box leaves Value8 at 0, so the range test alone would reject it too; the
            ' limit is 1 to MaxValidHours, e.g. 12 hours gives "010CFF".
            If tagen = "" OrElse Value8 < 1 OrElse Value8 > MaxValidHours Then
                tabSTyp.SelectedTab = tabPage(idx)
                BeepZ()
                xSetFocus(txtHours(idx), False)
                BuildValidConfig4x2 = ""
                Exit Function
            End If

            ValidCfg8 = hex0(Value8, 2)
            byt4 = "01" & ValidCfg8 & "FF"

        ElseIf optDays(idx).Checked Then
            tagen = txtDays(idx).Text
            If tagen <> "" Then
                Value16 = valI(tagen, False)
            End If

            ' Days must lie between 1 and MaxValidDays and use two bytes, so 365 becomes "02016D".
            If tagen = "" OrElse Value16 < 1 OrElse Value16 > MaxValidDays Then
                tabSTyp.SelectedTab = tabPage(idx)
                BeepZ()
                xSetFocus(txtDays(idx), False)
                BuildValidConfig4x2 = ""
                Exit Function
            End If

            ValidCfg16 = hex0(Value16, 4)
            byt4 = "02" & ValidCfg16

        ElseIf optValidTo(idx).Checked Then
            ' Until day end carries no value; both value bytes are FF.
            byt4 = "03FFFF"

        End If

        ' Bit 0 is write-valid and bit 1 access, mirroring ShowValidConfig; both checked gives 3,
        ' written "03".
        retval = 0
        If chkWriteValid(idx).Checked Then
            retval = 1
        End If
        If chkAccess(idx).Checked Then
            retval = retval Or 2
        End If

        byt1 = hex0(retval, 2)

        ' If no option is checked, byt4 stays empty and only two characters come back, which every
        ' caller rejects as not eight long.
        BuildValidConfig4x2 = byt4 & byt1

    End Function

    Private Sub cmdRead_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRead.Click
        Dim retVal As Boolean


        ' Each button handler follows the same order: mark busy, wait cursor, short pause, work,
        ' default cursor, clear busy.
        FrmBusy = True

        MousePointer = 11 ' Sanduhr
        pause(50)

        retVal = ReadValidConfig()

        MousePointer = 0

        FrmBusy = False

    End Sub

    Private Sub cmdWrite_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWrite.Click

        Dim retVal As Boolean

        FrmBusy = True

        MousePointer = 11 ' Sanduhr
        pause(50)

        retVal = WriteValidConfig()

        MousePointer = 0

        FrmBusy = False

    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim retVal As Boolean

        FrmBusy = True
        MousePointer = 11 ' Sanduhr
        pause(50)

        retVal = AssignValidConfig()

        MousePointer = 0
        ' FrmBusy must be cleared before Close, otherwise FormClosing would cancel the close this
        ' handler asks for.
        FrmBusy = False


        ' The form closes only when the save succeeded or nothing had changed; on failure it stays
        ' open with the bad field focused.
        If retVal Then Call Me.Close() ' Sperrzeiten-Assignment erfolgreich: Maske beenden

    End Sub


    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Call Me.Close()
    End Sub

    ''' <summary>
    ''' Runs after Load has filled the control arrays, which QueryValidConfig and ShowValidConfig
    ''' index into.
    ''' </summary>
    Private Sub validconfig2F_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim retval As Boolean

        FrmBusy = True
        MousePointer = 11
        pause(100)

        retval = QueryValidConfig()

        xSetFocus(cmdEsc, False)
        MousePointer = 0
        FrmBusy = False

    End Sub

    Private Sub validconfig2F_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        Me.Icon = deviceF.Icon
        Me.CenterToParent()
        DeviceDesc = "DOM ITT"
        Me.Text = LG(1511) & " DOM ITT"

        ' MaxValidHours fits the single hours byte (240 = F0 hex) and MaxValidDays the two days
        ' bytes.
        MaxValidHours = 240     ' maximal 10 Tage
        MaxValidDays = 365      ' maximal 365 Tage

        ' 5 Reiter
        With els5F
            tabSTyp0.Text = xFeld(0, 4)
            tabSTyp1.Text = xFeld(1, 4)
            tabSTyp2.Text = xFeld(2, 4)
            tabSTyp3.Text = xFeld(3, 4)
            tabSTyp4.Text = xFeld(4, 4)
            ' A tab's frame is enabled only when its type is visible in the main form and the user
            ' holds the matching right, so a tab can show values but be read-only.
            frmX0.Enabled = .mStamm_TypenX_Visible(.mStamm_Typen(0)) And USER1.user_right(Y10_SPERRZEITEN)
            frmX1.Enabled = .mStamm_TypenX_Visible(.mStamm_Typen(1)) And USER1.user_right(Y11_SPERRZEITEN)
            frmX2.Enabled = .mStamm_TypenX_Visible(.mStamm_Typen(2)) And USER1.user_right(Y12_SPERRZEITEN)
            frmX3.Enabled = .mStamm_TypenX_Visible(.mStamm_Typen(3)) And USER1.user_right(Y13_SPERRZEITEN)
            frmX4.Enabled = .mStamm_TypenX_Visible(.mStamm_Typen(4)) And USER1.user_right(Y14_SPERRZEITEN)
        End With
        frmX0.Text = TTText(LG(1511))
        ' Captions are set once on tab 0 and copied to tabs 1 to 4; the hours and days captions
        ' carry the limits via using1I.
        optHhmm0.Text = LG(1516): optHours0.Text = using1I(LG(1517), MaxValidHours): optDays0.Text = using1I(LG(1527), MaxValidDays)
        optValidTo0.Text = LG(1528)
        chkWriteValid0.Text = LG(1529): chkAccess0.Text = LG(1530)

        ' 5 Gruppen xxx0 bis xxx4 pro Reiter
        tabPage(0) = tabSTyp0
        optHhmm(0) = optHhmm0 : optHours(0) = optHours0 : optDays(0) = optDays0 : optValidTo(0) = optValidTo0
        txtHhmm(0) = txtHhmm0: txtHours(0) = txtHours0 : txtDays(0) = txtDays0
        chkWriteValid(0) = chkWriteValid0: chkAccess(0) = chkAccess0

        frmX1.Text = frmX0.Text
        optHhmm1.Text = optHhmm0.Text : optHours1.Text = optHours0.Text : optDays1.Text = optDays0.Text : optValidTo1.Text = optValidTo0.Text
        chkWriteValid1.Text = chkWriteValid0.Text : chkAccess1.Text = chkAccess0.Text
        tabPage(1) = tabSTyp1
        optHhmm(1) = optHhmm1 : optHours(1) = optHours1 : optDays(1) = optDays1 : optValidTo(1) = optValidTo1
        txtHhmm(1) = txtHhmm1: txtHours(1) = txtHours1 : txtDays(1) = txtDays1
        chkWriteValid(1) = chkWriteValid1: chkAccess(1) = chkAccess1

        frmX2.Text = frmX0.Text
        optHhmm2.Text = optHhmm0.Text : optHours2.Text = optHours0.Text : optDays2.Text = optDays0.Text : optValidTo2.Text = optValidTo0.Text
        chkWriteValid2.Text = chkWriteValid0.Text : chkAccess2.Text = chkAccess0.Text
        tabPage(2) = tabSTyp2
        optHhmm(2) = optHhmm2 : optHours(2) = optHours2 : optDays(2) = optDays2 : optValidTo(2) = optValidTo2
        txtHhmm(2) = txtHhmm2: txtHours(2) = txtHours2 : txtDays(2) = txtDays2
        chkWriteValid(2) = chkWriteValid2: chkAccess(2) = chkAccess2

        frmX3.Text = frmX0.Text
        optHhmm3.Text = optHhmm0.Text : optHours3.Text = optHours0.Text : optDays3.Text = optDays0.Text : optValidTo3.Text = optValidTo0.Text
        chkWriteValid3.Text = chkWriteValid0.Text : chkAccess3.Text = chkAccess0.Text
        tabPage(3) = tabSTyp3
        optHhmm(3) = optHhmm3 : optHours(3) = optHours3 : optDays(3) = optDays3 : optValidTo(3) = optValidTo3
        txtHhmm(3) = txtHhmm3: txtHours(3) = txtHours3 : txtDays(3) = txtDays3
        chkWriteValid(3) = chkWriteValid3: chkAccess(3) = chkAccess3

        frmX4.Text = frmX0.Text
        optHhmm4.Text = optHhmm0.Text : optHours4.Text = optHours0.Text : optDays4.Text = optDays0.Text : optValidTo4.Text = optValidTo0.Text
        chkWriteValid4.Text = chkWriteValid0.Text : chkAccess4.Text = chkAccess0.Text
        tabPage(4) = tabSTyp4
        optHhmm(4) = optHhmm4 : optHours(4) = optHours4 : optDays(4) = optDays4 : optValidTo(4) = optValidTo4
        txtHhmm(4) = txtHhmm4: txtHours(4) = txtHours4 : txtDays(4) = txtDays4
        chkWriteValid(4) = chkWriteValid4: chkAccess(4) = chkAccess4

        cmdRead.Text = LG(1514) : cmdWrite.Text = LG(1515)
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)

    End Sub

    ''' <summary>
    ''' Cancels any close attempt, including the window's close box, while FrmBusy is set, and beeps
    ''' instead.
    ''' </summary>
    Private Sub rfioconfigF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If FrmBusy Then
            BeepZ()
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Works from the current Checked states of the tab rather than from which button raised the
    ''' event, so every option of a tab can share it. All three boxes are cleared first, then only
    ''' the box of the checked option is enabled and refilled from its Tag.
    ''' </summary>
    Private Sub optXxx_CheckedChanged(ByVal idx As Integer)

        txtHhmm(idx).Text = ""
        txtHours(idx).Text = ""
        txtDays(idx).Text = ""

        If optHhmm(idx).Checked Then
            txtHhmm(idx).Enabled = True
            txtHours(idx).Enabled = False
            txtDays(idx).Enabled = False
            txtHhmm(idx).BackColor = Color.Ivory
            txtHours(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) ' HellGelb
            txtDays(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) ' HellGelb
            ' Text comes back from the Tag set during loading, so a value typed before switching
            ' to another option and back is replaced by the last loaded value.
            txtHhmm(idx).Text = CType(txtHhmm(idx).Tag, String)            ' Uhrzeit hh:mm
            Exit Sub
        End If

        If optHours(idx).Checked Then
            txtHhmm(idx).Enabled = False
            txtHours(idx).Enabled = True
            txtDays(idx).Enabled = False
            txtHhmm(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) ' HellGelb
            txtHours(idx).BackColor = Color.Ivory
            txtDays(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) ' HellGelb
            txtHours(idx).Text = CType(txtHours(idx).Tag, String)            ' ValidAfterStd: Sperrzeit in Stunden
            Exit Sub
        End If

        If optDays(idx).Checked Then
            txtHhmm(idx).Enabled = False
            txtHours(idx).Enabled = False
            txtDays(idx).Enabled = True
            txtHhmm(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) ' HellGelb
            txtHours(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) ' HellGelb
            txtDays(idx).BackColor = Color.Ivory
            txtDays(idx).Text = CType(txtDays(idx).Tag, String)            ' ValidAfterTage: Sperrzeit in Tagen
            Exit Sub
        End If

        ' Until day end needs no input, so all three boxes stay disabled and empty.
        If optValidTo(idx).Checked Then
            txtHhmm(idx).Enabled = False
            txtHours(idx).Enabled = False
            txtDays(idx).Enabled = False
            txtHhmm(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) ' HellGelb
            txtHours(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) ' HellGelb
            txtDays(idx).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF) ' HellGelb
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Each option of each tab forwards its CheckedChanged event with its tab index; the handler
    ''' fires both when an option is unchecked and when it is checked.
    ''' </summary>
    Private Sub optHhmm0_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHhmm0.CheckedChanged
        optXxx_CheckedChanged(0)
    End Sub


    Private Sub optHhmm1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHhmm1.CheckedChanged
        optXxx_CheckedChanged(1)
    End Sub


    Private Sub optHhmm2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHhmm2.CheckedChanged
        optXxx_CheckedChanged(2)
    End Sub


    Private Sub optHhmm3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHhmm3.CheckedChanged
        optXxx_CheckedChanged(3)
    End Sub


    Private Sub optHhmm4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHhmm4.CheckedChanged
        optXxx_CheckedChanged(4)
    End Sub


    Private Sub optHours0_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHours0.CheckedChanged
        optXxx_CheckedChanged(0)
    End Sub


    Private Sub optHours1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHours1.CheckedChanged
        optXxx_CheckedChanged(1)
    End Sub


    Private Sub optHours2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHours2.CheckedChanged
        optXxx_CheckedChanged(2)
    End Sub


    Private Sub optHours3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHours3.CheckedChanged
        optXxx_CheckedChanged(3)
    End Sub


    Private Sub optHours4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHours4.CheckedChanged
        optXxx_CheckedChanged(4)
    End Sub


    Private Sub optDays0_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDays0.CheckedChanged
        optXxx_CheckedChanged(0)
    End Sub

    Private Sub optDays1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDays1.CheckedChanged
        optXxx_CheckedChanged(1)
    End Sub


    Private Sub optDays2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDays2.CheckedChanged
        optXxx_CheckedChanged(2)
    End Sub


    Private Sub optDays3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDays3.CheckedChanged
        optXxx_CheckedChanged(3)
    End Sub


    Private Sub optDays4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDays4.CheckedChanged
        optXxx_CheckedChanged(4)
    End Sub


    Private Sub optValidTo0_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optValidTo0.CheckedChanged
        optXxx_CheckedChanged(0)
    End Sub

    Private Sub optValidTo1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optValidTo1.CheckedChanged
        optXxx_CheckedChanged(1)
    End Sub

    Private Sub optValidTo2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optValidTo2.CheckedChanged
        optXxx_CheckedChanged(2)
    End Sub


    Private Sub optValidTo3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optValidTo3.CheckedChanged
        optXxx_CheckedChanged(3)
    End Sub


    Private Sub optValidTo4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optValidTo4.CheckedChanged
        optXxx_CheckedChanged(4)
    End Sub

    ''' <summary>
    ''' Reformats a five-character time when its box loses focus: a ten-digit number is built from
    ''' today's day, month, two-digit year and the entered hours and minutes, passed to
    ''' PRO_Insert_Gueltig, and bytes 3 and 4 of the array it fills are shown as hh:mm.
    ''' </summary>
    Private Sub txtHhmm_LostFocus(ByVal idx As Integer)

        Dim ByteValidAfter(4)   As Byte
        Dim datum               As String
        Dim eingabe             As String
        Dim modus               As String
        Dim tt                  As String
        Dim mm                  As String
        Dim jj                  As String
        Dim hh                  As String
        Dim ii                  As String
        Dim wert                As Double


        datum = DateString
        eingabe = txtHhmm(idx).Text

        ' Any other length is left as typed; BuildValidConfig4x2 will then reject it on save.
        If Len(eingabe) = 5 Then
            ' DateString has the form MM-dd-yyyy, so positions 4-5 give the day, 1-2 the month and
            ' 9-10 the last two digits of the year.
            tt = Mid(datum, 4, 2)
            mm = Mid(datum, 1, 2)
            jj = Mid(datum, 9, 2)
            hh = Mid(eingabe, 1, 2)
            ii = Mid(eingabe, 4, 2)
            wert = valD(tt & mm & jj & hh & ii)            ' TTMMJJHHII
            DOMCOM1.dalvobex.PRO_Insert_Gueltig(wert, False, 0, ByteValidAfter)
            modus = str0(ByteValidAfter(0), 2)
            For Z As Integer = 1 To 4
                modus = modus & str0(ByteValidAfter(Z), 2)
            Next
            hh = str0(ByteValidAfter(3), 2)
            ii = str0(ByteValidAfter(4), 2)
            txtHhmm(idx).Text = hh & ":" & ii
        End If

    End Sub

    ''' <summary>
    ''' Each tab's time box forwards its LostFocus event with its tab index.
    ''' </summary>
    Private Sub txtHhmm0_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtHhmm0.LostFocus
        txtHhmm_LostFocus(0)
    End Sub

    Private Sub txtHhmm1_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtHhmm1.LostFocus
        txtHhmm_LostFocus(1)
    End Sub

    Private Sub txtHhmm2_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtHhmm2.LostFocus
        txtHhmm_LostFocus(2)
    End Sub

    Private Sub txtHhmm3_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtHhmm3.LostFocus
        txtHhmm_LostFocus(3)
    End Sub

    Private Sub txtHhmm4_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtHhmm4.LostFocus
        txtHhmm_LostFocus(4)
    End Sub

End Class
