''' <summary>
''' Shows the alarm devices read from the database and lets the user view the events assigned to
''' each device and, when digital outputs exist (D_OUT_cnt &gt; 0), map each event to an output.
''' Load fills lvDevices through Load_Devices, then a timer simulates a click so lvDevices_ClickX
''' lists the selected device's events. Each device item's Tag holds its event list, and the INI key
''' "DOUT" under the device number holds its output mapping. SetNewDOutValue edits the D-OUT column
''' in place and sets DOUT_Changed; cmdSave_Click turns that column back into the INI string.
''' cmdChg_Click edits a device's events in the eventxdevF dialog and saves the output mapping again
''' when the list changes.
''' </summary>
Friend Class eventzuoF
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set once the eventxdevF dialog has been shown, so FormClosing disposes it only in that case.
    ''' </summary>
    Dim eventxdevF_loaded As Boolean
    ''' <summary>
    ''' Marks unsaved D-OUT edits; cmdSave_Click writes only when it is set, and lvDevices_ClickX
    ''' drops pending edits when another device is selected.
    ''' </summary>
    Dim DOUT_Changed As Boolean

    ''' <summary>
    ''' Returns True only after every row is added; it returns the default False when counting or
    ''' reading fails, or when the lookup for type "42" fails, which leaves the rows added so far in
    ''' the list.
    ''' </summary>
    Private Function Load_Devices() As Boolean
        Dim errB As Boolean
        Dim errX As Boolean
        Dim DeviceType As Integer
        Dim DeviceTyp_Desc As String
        Dim xDeviceTyp As String
        Dim Icon As Integer
        Dim lvItem As System.Windows.Forms.ListViewItem
        Dim xValue As String
        '
        Dim ix As Integer
        Dim ixMax As Integer
        Dim ixXSize As Integer
        Dim ixFields As Integer
        Dim DeviceDaten(,) As String
        Dim SQL_Sort As String
        Dim SQL_SF As String
        Dim SQL_From As String
        '
        SQL_From = "quadalin.VDevices"
        SQL_SF = "DeviceNr,DeviceTyp,Beschreibung,DT_Beschreibung,DX_C4"
        SQL_Sort = "order by DeviceTyp,Beschreibung,LeserNr"
        '
        Dim xSql_Where As String
        'Suchbedingung pruefen
        If DB_I8Version >= 50000 Then
            ' Newer database versions allow more device type codes; versions below 20104 filter on
            ' status instead of LineNr.
            xSql_Where = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','22','32','34','36','3C','3E','3F','42','47','4B','4F','50','53','58','5C','62','6E','71')"
        ElseIf DB_I8Version >= 40000 Then
            xSql_Where = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','22','32','34','36','3C','3E','3F','42','47','4B','4F')"
        ElseIf DB_I8Version >= 30200 Then
            xSql_Where = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','32','34')"
        ElseIf DB_I8Version >= 30100 Then
            xSql_Where = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18','32')"
        ElseIf DB_I8Version >= 20104 Then
            xSql_Where = "where LineNr >0 and DeviceTyp in ('11','12','13','15','16','18')"
        Else
            xSql_Where = "where status = 1 and DeviceTyp in ('11','12','13','15','16','18')"
        End If
        '
        ixMax = Get_Count(SQL_From, xSql_Where, 1, errB)
        If errB Then
            Exit Function
        End If
        ixFields = 5
        ReDim DeviceDaten(ixMax, ixFields)
        '
        If Not ReadXRowsXFields(SQL_From, SQL_SF, xSql_Where, SQL_Sort, ixFields, ixMax, DeviceDaten, 100, ixXSize, errX) Then
            DeviceDaten = Nothing
            Exit Function
        End If
        For ix = 1 To ixXSize
            xDeviceTyp = DeviceDaten(ix, 2)
            ' Maps the device type code to an image index in imgDeviceIcons; unknown codes get 5.
            Select Case xDeviceTyp
                Case "11"
                    Icon = 2
                Case "12"
                    Icon = 3
                Case "13"
                    Icon = 4
                Case "15"
                    Icon = 6
                Case "16"
                    Icon = 7
                Case "18"
                    Icon = 9
                Case "22"
                    Icon = 12
                Case "32"
                    Icon = 10
                Case "34"
                    Icon = 10
                Case "36"
                    Icon = 10
                Case "3C"
                    Icon = 10
                Case "3E"
                    Icon = 10
                Case "3F"
                    Icon = 13
                Case "42"
                    ' Type "42" chooses its icon from a second type code looked up by device
                    ' number, so it can share an icon with types 22, 36 or 47.
                    DeviceTyp_Desc = ""
                    DeviceType = valI(DeviceDaten(ix, 1))
                    If Get_DeviceOtherData(DeviceType, 300, "DeviceTyp", DeviceTyp_Desc) Then
                        Select Case DeviceTyp_Desc
                            Case "22"
                                Icon = 12
                            Case "36"
                                Icon = 10
                            Case "47"
                                Icon = 14
                            Case Else
                                Icon = 11
                        End Select
                    Else
                        Exit Function
                    End If
                Case "47"
                    Icon = 14
                Case "4B"
                    Icon = 11
                Case "4F"
                    Icon = 11
                Case "50"
                    Icon = 11
                Case "53"
                    Icon = 11
                Case "58"
                    Icon = 11
                Case "5C"
                    Icon = 11
                Case "62"
                    Icon = 10
                Case "6E"
                    Icon = 10
                Case "71"
                    Icon = 12
                Case Else
                    Icon = 5
            End Select
            ' The item key is built from type and number, the text is the description, and subitem
            ' 2 holds the device number that later serves as the INI section.
            xValue = using2S("DX-#-#", DeviceDaten(ix, 2), DeviceDaten(ix, 1))
            lvItem = Me.lvDevices.ListItems.Add(xValue, DeviceDaten(ix, 3), Icon)
            lvItem.SubItems.Add(DeviceDaten(ix, 4))
            lvItem.SubItems.Add(DeviceDaten(ix, 1))
            ' An event list stored in the INI under "DXC4" overrides the DX_C4 database column;
            ' "@" is the not-found marker. The Tag is a run of two-character hex event numbers
            ' parsed by lvDevices_ClickX.
            xValue = SearchIniString(Alarm_IniFile, DeviceDaten(ix, 1), "DXC4", "@")
            If xValue = "@" Then
                xValue = DeviceDaten(ix, 5)
            End If
            lvItem.Tag = xValue
        Next
        '
        DeviceDaten = Nothing
        Load_Devices = True
    End Function

    ''' <summary>
    ''' Reached by the button and by double-clicking a device; the Enabled guard covers the
    ''' double-click when no device is selected.
    ''' </summary>
    Private Sub cmdChg_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChg.Click
        Dim xs As String
        '
        If Not cmdChg.Enabled Then
            Beep()
            Exit Sub
        End If
        eventxdevF.Tag = ""
        ' The event list is captured before the dialog so a change made there to the selected
        ' item's Tag can be detected afterwards.
        xs = Me.lvDevices.SelectedItem.Tag.ToString.ToString
        eventxdevF.ShowDialog()
        eventxdevF_loaded = True
        ' After a change the events are reloaded and the D-OUT mapping is saved again, so mappings
        ' of events no longer in the list are dropped from the INI, because only listed rows are
        ' written.
        If xs <> Me.lvDevices.SelectedItem.Tag.ToString Then
            lvDevices.DoClick(True)
            If D_OUT_cnt > 0 Then
                DOUT_Changed = True
                cmdSave_Click(cmdSave, New System.EventArgs())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the device's whole DOUT string from the D-OUT column of lvEvents. Each entry is an
    ''' event number and an output byte, each written with hex0, joined by "-". Low 6 bits of the
    ''' byte give the output number, &amp;H80 means off and &amp;H40 means on. Example: event 5
    ''' shown as "+03" gives 3 Or 64 = 67, written "0543".
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim xDevice As Integer
        Dim xRelay_value As OUT_STATE
        Dim xRelay_value_s As String
        Dim LVIT As System.Windows.Forms.ListViewItem
        Dim Key As String
        Dim i As Integer
        Dim xDOUT As String
        Dim xDOUT_value As Integer
        '
        If D_OUT_cnt > 0 Then
            'DOUT SEARCH
            If DOUT_Changed Then
                LVIT = Me.lvDevices.SelectedItem
                If LVIT Is Nothing Then
                    Exit Sub
                End If
                ' Subitem 2 is the device number, which is the INI section that lvDevices_ClickX
                ' reads back.
                Key = LVIT.SubItems(2).Text
                '
                xDOUT = ""
                For i = 0 To lvEvents.Count - 1
                    LVIT = lvEvents.ListItems(i)
                    ' Column text forms, by length: "--nn" is off, "+nn" is on, "nn" is normal,
                    ' and "--" means no output. Both the "--" entry and the placeholder row's dots
                    ' fail the checks below and are skipped.
                    If Len(LVIT.SubItems(3).Text) = 4 Then
                        '"--nn"
                        xRelay_value_s = Microsoft.VisualBasic.Right(LVIT.SubItems(3).Text, 2)
                        xRelay_value = OUT_STATE.xOFF
                    ElseIf Len(LVIT.SubItems(3).Text) = 3 Then
                        '"+nn"
                        xRelay_value_s = Microsoft.VisualBasic.Right(LVIT.SubItems(3).Text, 2)
                        xRelay_value = OUT_STATE.xON
                    Else
                        xRelay_value_s = LVIT.SubItems(3).Text
                        xRelay_value = OUT_STATE.xNormal
                    End If
                    If xRelay_value_s <> "--" Then
                        If Len(xRelay_value_s) >= 2 Then
                            If IsNumeric(xRelay_value_s) Then
                                xDevice = valI(LVIT.SubItems(1).Text)
                                xDOUT_value = valI(xRelay_value_s)
                                If xRelay_value = OUT_STATE.xOFF Then
                                    xDOUT_value = xDOUT_value Or 128      '128 = &H80
                                ElseIf xRelay_value = OUT_STATE.xON Then
                                    xDOUT_value = xDOUT_value Or 64       '64  = &H40
                                End If
                                'DOUT Alarm -> Log
                                If xDevice = 257 Then
                                    xDevice = 253
                                End If
                                If xDevice = 258 Then
                                    xDevice = 254
                                End If
                                If xDOUT = "" Then
                                    xDOUT = hex0(xDevice, 2) & hex0(xDOUT_value, 2)
                                Else
                                    xDOUT = xDOUT & "-" & hex0(xDevice, 2) & hex0(xDOUT_value, 2)
                                End If
                            End If
                        End If
                    End If
                Next i
                ' An empty string is written when no row has an output, which clears the device's
                ' mapping.
                WriteIniString(Alarm_IniFile, Key, "DOUT", xDOUT)
                Call Get_xDeviceEventZuo()
            End If
        End If
        ' The flag and button are reset even when nothing was written, for example when the column
        ' is absent.
        DOUT_Changed = False
        cmdSave.Enabled = False
    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
    End Sub

    Private Sub eventzuoF_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' '+' and '-' step the focused event's output forward or backward; Handled keeps the key
        ' from being processed further.
        If CStr(e.KeyChar) = "+" Then
            SetNewDOutValue(True)
            e.Handled = True
        ElseIf CStr(e.KeyChar) = "-" Then
            SetNewDOutValue(False)
            e.Handled = True
        End If
    End Sub

    Private Sub eventzuoF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ZZZ As String
        '
        Me.Text = "ELS5 " & lg(16)
        lblDevices.Text = lg(17)
        lblEvents.Text = lg(18)
        'Devices
        With Me.lvDevices
            .SmallIcons = imgDeviceIcons
            ' CPixelsX converts these widths; the D-OUT column below is sized in pixels directly.
            .ColumnHeaders.Add(lg(19), CPixelsX(3300))     'Devices
            .ColumnHeaders.Add(lg(20), CPixelsX(1800))     'Typ
            .ColumnHeaders.Add(lg(21), CPixelsX(900))      'No
        End With
        With Me.lvEvents
            .SmallIcons = imgEventIcons
            .ColumnHeaders.Add(lg(22), CPixelsX(3300))           'Events
            .ColumnHeaders.Add(lg(23), CPixelsX(900), System.Windows.Forms.HorizontalAlignment.Right)
            .ColumnHeaders.Add(lg(24), CPixelsX(1800))     'Typ
            ' The D-OUT column, subitem 3 of each event row, exists only when outputs are
            ' configured. Every method that reads subitem 3 therefore checks D_OUT_cnt first.
            If D_OUT_cnt > 0 Then
                .ColumnHeaders.Add("D-OUT #", 80, System.Windows.Forms.HorizontalAlignment.Right)
            End If
        End With
        '
        If D_OUT_cnt > 0 Then
            Me.ToolTip1.IsBalloon = True
            Me.ToolTip1.AutomaticDelay = 1200
            Me.ToolTip1.AutoPopDelay = 2000         ' Messagetime ms
            Me.ToolTip1.InitialDelay = 2000
            If LGGR Then
                ZZZ = " Doppelklicken oder '+' oder '-' um D-OUT zu ändern "
            Else                       ' default Englisch.
                ZZZ = " Double click or press '+' or '-' to change D-OUT "
            End If
            Me.ToolTip1.SetToolTip(Me.lvEvents, ZZZ)
        End If
        '
        cmdSave.Text = lg(33)
        cmdChg.Text = lg(25)
        cmdChg.Enabled = False
        cmdEsc.Text = lg(26)
        '
        LoadFormSettings(Me)
        Call LoadListViewSettings(Me, lvDevices)
        Call LoadListViewSettings(Me, lvEvents)
        DOUT_Changed = False
        '
        Load_Devices()
        ' Selecting the first device does not fill the event list here; the timer does it through
        ' a simulated click once the form is visible.
        If lvDevices.Count > 0 Then
            lvDevices.ListItems.Item(0).Selected = True
            Timer1.Interval = 50
            Timer1.Enabled = True
        End If
        '
    End Sub

    Private Sub eventzuoF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The dialog is disposed only if cmdChg_Click showed it.
        If eventxdevF_loaded Then
            eventxdevF.Dispose()
            eventxdevF_loaded = False
        End If
        '
        SaveFormSettings(Me)
        Call SaveListViewSettings(Me, lvDevices)
        Call SaveListViewSettings(Me, lvEvents)
        lvDevices.ListItems.Clear()
        lvDevices.ColumnHeaders.Clear()
        lvDevices.SmallIcons = Nothing
        '
        lvEvents.ListItems.Clear()
        lvEvents.ColumnHeaders.Clear()
        lvEvents.SmallIcons = Nothing
    End Sub

    Private Sub lvDevices_DblClick() Handles lvDevices.DblClick
        cmdChg_Click(cmdChg, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Fills lvEvents for the selected device: one row per hex pair in the device's Tag, with icon,
    ''' number, group and, when outputs exist, the D-OUT text. Selecting another device discards
    ''' unsaved D-OUT edits.
    ''' </summary>
    Private Sub lvDevices_ClickX() Handles lvDevices.ClickX
        Dim LogNr As Integer 'Alarm Log Type (i.e. Alarm, Tamper, ....)
        Dim EventNr As Byte 'Event Nr. 1 - 256
        Dim xD_OUT As Byte()
        Dim xd As Integer
        Dim xIcon As Integer
        Dim LVIT As System.Windows.Forms.ListViewItem
        Dim LVIT_E As System.Windows.Forms.ListViewItem
        Dim Key As String
        Dim xDOUT As String
        Dim xDOUT_state As OUT_STATE
        Dim xDOUT_value As Integer
        Dim xDOUT_b As Byte
        Dim xS As String
        Dim xEvent_s As String
        Dim xEvente As String()
        Dim xEventMax As Integer
        '
        LVIT = Me.lvDevices.SelectedItem
        If LVIT Is Nothing Then
            cmdChg.Enabled = False
            Exit Sub
        End If
        cmdChg.Enabled = True
        '
        lvEvents.ListItems.Clear()
        lblEvents.Text = Format2(lg(18), LVIT.Text)
        '
        If D_OUT_cnt > 0 Then
            If DOUT_Changed Then
                cmdSave.Enabled = False
                DOUT_Changed = False
            End If
            Key = LVIT.SubItems(2).Text
            xDOUT = SearchIniString(Alarm_IniFile, Key, "DOUT", "@")
            If xDOUT = "@" Then
                xDOUT = ""
            End If
            '
            ReDim xD_OUT(255)
            For xd = 0 To 255
                xD_OUT(xd) = 255
            Next
            If xDOUT <> "" Then
                ' Split stops at 256 parts. Entries that are not exactly four hex digits are
                ' ignored, and so are those whose output number (low 6 bits) is not below
                ' D_OUT_cnt. A later entry for the same event overwrites an earlier one.
                xEvente = Split(xDOUT, "-", 256)
                For xd = 0 To xEvente.Length() - 1
                    If Len(xEvente(xd)) = 4 Then
                        If IsNumeric("&H" & xEvente(xd)) Then
                            EventNr = valHexStrB(Mid(xEvente(xd), 1, 2))
                            xDOUT_b = valHexStrB(Mid(xEvente(xd), 3, 2))
                            If (xDOUT_b And &H3F) < D_OUT_cnt Then
                                xD_OUT(EventNr) = xDOUT_b
                            End If
                        End If
                    End If
                Next
            End If
        End If
        xEventMax = Len(LVIT.Tag.ToString)
        ' The Tag is read two characters at a time. Example: "0512" yields events 5 and 18; an odd
        ' trailing character is read alone.
        For xd = 1 To xEventMax Step 2
            xEvent_s = Mid(LVIT.Tag.ToString, xd, 2)
            EventNr = valHexStrB(xEvent_s)
            LogNr = xLogNr(EventNr)
            xS = xEventDesc(EventNr)
            If xS = "" Then
                xS = StringS(".", 10)
            End If
            ' Picks the event icon by log group; groups outside 0 to 3 get icon 7.
            Select Case LogNr
                Case 0 'Alarm
                    xIcon = 5
                Case 1 'Prewarn
                    xIcon = 3
                Case 2 'Tamper
                    xIcon = 4
                Case 3 'Technical - Info Msg
                    xIcon = 2
                Case Else
                    xIcon = 7
            End Select
            LVIT_E = lvEvents.ListItems.Add(xS, xIcon)
            ' Events 253 and 254 are displayed as 257 and 258; cmdSave_Click reverses this
            ' mapping.
            If EventNr = 253 Or EventNr = 254 Then
                LVIT_E.SubItems.Add(CStr(EventNr + 4))
            Else
                LVIT_E.SubItems.Add(CStr(EventNr))
            End If
            ' Only groups 0 to 4 have a description; others show dots.
            If Not (LogNr < 0 Or LogNr > 4) Then
                LVIT_E.SubItems.Add(xEventGroupDesc(LogNr))
            Else
                LVIT_E.SubItems.Add(StringS(".", 10))
            End If
            If D_OUT_cnt > 0 Then
                ' The flag bits give the text prefix, and the low 6 bits give the two-digit output
                ' number, for example &H43 gives "+03" and &H83 gives "--03".
                If xD_OUT(EventNr) < 255 Then
                    If (xD_OUT(EventNr) And &H80) = &H80 Then
                        xDOUT_state = OUT_STATE.xOFF
                    ElseIf (xD_OUT(EventNr) And &H40) = &H40 Then
                        xDOUT_state = OUT_STATE.xON
                    Else
                        xDOUT_state = OUT_STATE.xNormal
                    End If
                    xDOUT_value = (xD_OUT(EventNr) And &H3F)
                    If xDOUT_state = OUT_STATE.xOFF Then
                        LVIT_E.SubItems.Add("--" & str0(xDOUT_value, 2))
                    ElseIf xDOUT_state = OUT_STATE.xON Then
                        LVIT_E.SubItems.Add("+" & str0(xDOUT_value, 2))
                    Else
                        LVIT_E.SubItems.Add(str0(xDOUT_value, 2))
                    End If
                Else
                    LVIT_E.SubItems.Add("--")
                End If
            End If
        Next
        'test, ob event vorhanden
        If lvEvents.ListItems.Count = 0 Then
            xS = lg(27)
            LVIT_E = lvEvents.ListItems.Add(xS)
            LVIT_E.SubItems.Add(StringS(".", 10))
            LVIT_E.SubItems.Add(StringS(".", 10))
            If D_OUT_cnt > 0 Then
                LVIT_E.SubItems.Add("..........")
            End If
        End If
        LVIT_E = Nothing
        LVIT = Nothing
    End Sub

    ''' <summary>
    ''' Steps the focused row's D-OUT value through a fixed cycle. For D_OUT_cnt = 2, increasing
    ''' runs "--", "00", "+00", "--00", "01", "+01", "--01", then back to "--"; decreasing runs the
    ''' same cycle in reverse.
    ''' </summary>
    Private Sub SetNewDOutValue(ByVal DoIncrease As Boolean)
        Dim LVIT As System.Windows.Forms.ListViewItem
        Dim xvalue As Integer
        Dim xDOUT_state As OUT_STATE
        Dim xDOUT_value As String
        '
        If D_OUT_cnt = 0 Then
            Exit Sub
        End If
        LVIT = lvEvents.FocusedItem
        If LVIT Is Nothing Then
            Beep()
            Exit Sub
        End If
        ' The placeholder row cannot be edited.
        If LVIT.SubItems(3).Text = ".........." Then
            Exit Sub
        Else
            ' On the first edit the hidden Save button is placed beside Change, the other buttons
            ' are shifted, and Enter is made to trigger Save.
            If cmdSave.Visible = False Then
                cmdSave.Top = cmdChg.Top
                cmdSave.Left = cmdChg.Left - (cmdChg.Width \ 2) - 15
                cmdEsc.Left = cmdEsc.Left + (cmdEsc.Width \ 2)
                cmdChg.Left = cmdChg.Left + (cmdChg.Width \ 2)
                Me.AcceptButton = cmdSave
                cmdSave.Visible = True
            End If
            xDOUT_value = LVIT.SubItems(3).Text
            ' The state is inferred from text length, matching the forms written below: "+nn" has
            ' 3 characters and "--nn" has 4. The "--" entry has 2 and falls to normal.
            If Len(xDOUT_value) = 3 Then
                xDOUT_state = OUT_STATE.xON
            ElseIf Len(xDOUT_value) = 4 Then
                xDOUT_state = OUT_STATE.xOFF
            Else
                xDOUT_state = OUT_STATE.xNormal
            End If
            '
            If DoIncrease Then
                'Increase value +
                If xDOUT_value = "--" Then
                    LVIT.SubItems(3).Text = "00"
                    cmdSave.Enabled = True
                    DOUT_Changed = True
                    Exit Sub
                End If
                If xDOUT_state = OUT_STATE.xOFF Then
                    xvalue = valI(Mid(xDOUT_value, 3))
                ElseIf xDOUT_state = OUT_STATE.xON Then
                    xvalue = valI(Mid(xDOUT_value, 2))
                Else
                    xvalue = valI(xDOUT_value)
                End If
                ' Increasing goes normal to on to off, and from off advances to the next output
                ' number; past the last output it wraps to "--".
                If xDOUT_state = OUT_STATE.xOFF Then
                    xvalue = xvalue + 1
                    If xvalue >= D_OUT_cnt Then
                        LVIT.SubItems(3).Text = "--"
                        cmdSave.Enabled = True
                        DOUT_Changed = True
                        Exit Sub
                    End If
                    xDOUT_state = OUT_STATE.xNormal
                ElseIf xDOUT_state = OUT_STATE.xON Then
                    xDOUT_state = OUT_STATE.xOFF
                Else
                    xDOUT_state = OUT_STATE.xON
                End If
            Else
                'Decrease value -
                If xDOUT_value = "--" Then
                    ' Starting from "--", the value D_OUT_cnt is decreased to the last output in
                    ' the off state below, for example "--01" when D_OUT_cnt is 2.
                    xvalue = D_OUT_cnt
                ElseIf xDOUT_state = OUT_STATE.xOFF Then
                    xvalue = valI(Mid(xDOUT_value, 3))
                ElseIf xDOUT_state = OUT_STATE.xON Then
                    xvalue = valI(Mid(xDOUT_value, 2))
                Else
                    xvalue = valI(xDOUT_value)
                End If
                '
                If xDOUT_state = OUT_STATE.xNormal Then
                    xvalue = xvalue - 1
                    If xvalue < 0 Then
                        LVIT.SubItems(3).Text = "--"
                        cmdSave.Enabled = True
                        DOUT_Changed = True
                        Exit Sub
                    End If
                    xDOUT_state = OUT_STATE.xOFF
                ElseIf xDOUT_state = OUT_STATE.xON Then
                    xDOUT_state = OUT_STATE.xNormal
                Else
                    xDOUT_state = OUT_STATE.xON
                End If
            End If
            If xDOUT_state = OUT_STATE.xOFF Then
                LVIT.SubItems(3).Text = "--" & str0(xvalue, 2)
            ElseIf xDOUT_state = OUT_STATE.xON Then
                LVIT.SubItems(3).Text = "+" & str0(xvalue, 2)
            Else
                LVIT.SubItems(3).Text = str0(xvalue, 2)
            End If
            cmdSave.Enabled = True
            DOUT_Changed = True
        End If
    End Sub

    Private Sub lvEvents_DblClick() Handles lvEvents.DblClick
        SetNewDOutValue(True)
    End Sub

    ''' <summary>
    ''' One-shot: it waits until the form is visible, then disables itself and simulates a click so
    ''' the event list of the device selected in Load is filled.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Not Me.Visible Then
            Exit Sub
        End If
        Timer1.Enabled = False
        lvDevices.DoClick(True)
    End Sub

End Class
