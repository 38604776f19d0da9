''' <summary>
''' A dialog that shows, edits, stores and sends a device's validity setting, kept as a 6-character
''' string of three 2-character fields: "00" followed by hours and minutes, or "01" followed by
''' hours and "FF". When the form is shown, QueryValidConfig loads the stored value from
''' quadalin.IO_Device_InputDesc (Eingang=-123). ReadValidConfig loads the value from the device
''' instead. Both pass it through ShowValidConfig into the option buttons and text boxes.
''' BuildValidConfig3x2 turns the controls back into the string. AssignValidConfig stores it and
''' caches it in XXValidCfg6, and WriteValidConfig stores it and then sends it to the device.
''' FrmBusy stops the form from closing while any of these run.
''' </summary>
Friend Class validconfigF
    ' Local Variables
    ' ===============
    Private XXValidCfg6 As String
    Private DeviceDesc As String
    Private FrmMousePtr As Integer
    Private MaxValidHours As Integer
    Private FrmBusy As Boolean
    Private TagDisabled As Boolean
    Private IsAcm2EDevice As Boolean
    Private NetworkCardSelected As Boolean

    ' Properties
    ' ==========
    Public Property MousePointer() As Integer
        Get
            ' Holds only 0, 11 or 13, the codes the setter maps to a cursor.
            Return FrmMousePtr
        End Get
        Set(ByVal value As Integer)
            FrmMousePtr = value
            Select Case FrmMousePtr
                Case 0 : Me.Cursor = Cursors.Default
                Case 11 : Me.Cursor = Cursors.WaitCursor
                Case 13 : Me.Cursor = Cursors.AppStarting
                ' Any other code raises a runtime error and leaves the cursor unchanged.
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property

    ' Methods
    ' =======
    Private Sub ShowValidConfig(ByVal ValidCfg6 As String)
        Dim String2(7) As String
        Dim bb(2) As Byte
        Dim sidx, i, bidx As Integer
        ' A 200-character reply from a 2E device is first reduced to the 6-character form. Any
        ' other input is parsed as it stands and must hold at least three 2-character fields.
        If IsAcm2EDevice AndAlso ValidCfg6.Length = 200 Then
            ' fill Tagsaetze
            sidx = 3
            For i = 0 To 7
                ' Cuts eight 8-character blocks starting at position 3. Only block 1 is used
                ' below.
                String2(i) = Mid$(ValidCfg6, sidx, 8)
                sidx = sidx + 8
            Next
            Dim rawVg As Integer
            ' Block 1 carries a 2-character type, then a count in 5-minute units in characters
            ' 3-8.
            rawVg = valH8LoHi((Mid$(String2(1), 3, 6) + "00"))
            Dim valTyp As String
            valTyp = Mid$(String2(1), 1, 2)
            If valTyp = "02" Then
                ValidCfg6 = "01"
                Dim val_hours As Integer
                ' Hours mode: for example, rawVg 288 gives 1440 minutes and 24 hours.
                val_hours = (rawVg * 5) \ 60
                ValidCfg6 = ValidCfg6 + hex0(val_hours, 2) + "FF"
            Else
                ValidCfg6 = "00"
                Dim minF As Integer
                ' Hours-and-minutes mode: for example, rawVg 290 gives 1450 minutes, which splits
                ' into hoursF 24 and minF 10.
                minF = (rawVg * 5)
                Dim hoursF As Integer
                hoursF = minF \ 60
                minF = minF - (hoursF * 60)
                ValidCfg6 = ValidCfg6 + hex0(hoursF, 2) + hex0(minF, 2)
            End If
        End If
        bidx = 0   ' dest byte-index
        ' Reads the fields at positions 1, 3 and 5 into bb(0), bb(1) and bb(2).
        For sidx = 1 To 5 Step 2 '1...2,3...4,5...6   'source start-position
            bb(bidx) = valHexStrB(Mid$(ValidCfg6, sidx, 2))
            bidx = bidx + 1
        Next
        ' A leading field of 0 selects the hh:mm display. Any other value selects the hours
        ' display.
        If bb(0) = 0 Then
            txtHhmm.Text = str0(bb(1), 2) + ":" + str0(bb(2), 2)
            txtHours.Text = ""
            optHhmm.Checked = True
        Else
            txtHhmm.Text = ""
            txtHours.Text = CStr(bb(1))
            optHours.Checked = True
        End If
    End Sub
    Private Function QueryValidConfig() As Boolean
        Dim nullF As Boolean
        XXValidCfg6 = Get_Field("quadalin.IO_Device_InputDesc", "Beschreibung",
                                    WhereDeviceNr(device.DeviceNr) + " and Eingang=-123", nullF, False)
        ' A null field leaves the controls as the designer set them.
        If nullF Then Return False
        If Len(XXValidCfg6) <> 6 Then
            ' Unchecking first makes CheckedChanged fire even when the option is already checked,
            ' so the text boxes get enabled and coloured.
            optHhmm.Checked = False : optHhmm.Checked = True
            txtHhmm.Text = "23:50"
            Return False
        End If
        ShowValidConfig(XXValidCfg6)
        Return True
    End Function
    Private Function AssignValidConfig() As Boolean
        Dim UpdateOK As Boolean
        Dim newValidCfg6 As String
        Dim xx1, xx2, xx3, xx4, xx5, xx6 As String
        newValidCfg6 = BuildValidConfig3x2()
        ' A value that is not 6 characters means BuildValidConfig3x2 rejected the input, and it
        ' has already beeped and set focus.
        If Len(newValidCfg6) <> 6 Then Return False
        ' An unchanged value needs no database work.
        If newValidCfg6 = XXValidCfg6 Then Return True
        If Mid$(newValidCfg6, 1, 2) = "00" Then
            ' Builds the log text from the selected option's caption and its entry.
            xx1 = DeviceDesc + " - " + Format2(LG(1511), optHhmm.Text) + " = " + txtHhmm.Text
        Else
            xx1 = DeviceDesc + " - " + Format2(LG(1511), optHours.Text) + " = " + txtHours.Text
        End If

        xx2 = "quadalin.IO_Device_InputDesc"
        xx3 = LG(494)
        Dim mndtNr As Integer
        mndtNr = device.DeviceMndt
        ' The inserted row is device number, input -123 and the quoted value.
        xx4 = CStr(device.DeviceNr) + ",-123," + AddHk(newValidCfg6)
        xx4 = using2S("insert into # values(#)", xx2, xx4)
        If Not SQL_ExecInsertStatement(xx3, device.DeviceTyp.Value, xx1, xx4, -193, UpdateOK, bediener, mndtNr, False) Then Return False
        ' When the insert call sets UpdateOK, the existing row is rewritten with the same device
        ' filter.
        If UpdateOK Then
            xx5 = "Beschreibung=" & AddHk(newValidCfg6)
            xx6 = WhereDeviceNr(device.DeviceNr) & " and Eingang=-123"
            xx4 = using2S("update # set # ", xx2, xx5) & xx6
            If Not SQL_ExecUpdateStatement(xx3, "", xx1, xx4,
                                           0, UpdateOK,
                                           bediener, mndtNr, False) Then GoTo Failed
        End If
        If Commit() Then
            ' The cache is refreshed only after a successful commit, so the next call compares
            ' against what is stored.
            XXValidCfg6 = newValidCfg6
        Else
            Rollback() : GoTo Failed
        End If
        Return True
Failed:
        Return False
    End Function
    Private Function ReadValidConfig() As Boolean
        Dim cnt As Integer
        Dim noPtman, noOneNet, noMasterS As Boolean

        If Not Get_TaggedDevices(CStr(device.DeviceNr), cnt, noPtman, noOneNet, noMasterS, False) Then Return False
        ' No tagged device means there is nothing to read from, so it only beeps.
        If cnt = 0 Then BeepZ() : Return False

        '##############################################
        If xdevice(1).IP_Adresse <> "" AndAlso xsock5.LocalHostIP2 <> "" AndAlso Not NetworkCardSelected Then
            ' The network card is chosen at most once per form instance, and only when the device
            ' has an IP address and a second local IP is present.
            If Not SelectNetworkCardDialog() Then BeepZ() : Return False
            NetworkCardSelected = True
        End If
        '##############################################

        With xdevice(1)
            Dim xparam As String = ""
            ' EPROM address 0 is set before the read, while WriteValidConfig uses address 3.
            dalvobex.Set_EpromAddr(CType(0, Byte), -1)
            ' On success, xparam holds the device's reply, which ShowValidConfig decodes.
            If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "3³", -1, 2, False, xparam) Then
                ShowValidConfig(xparam)
                Return True
            End If
        End With
        Return False
    End Function
    Private Function WriteValidConfig() As Boolean
        Dim cnt As Integer
        Dim noPtman, noOneNet, noMasterS As Boolean

        If Not Get_TaggedDevices(CStr(device.DeviceNr), cnt, noPtman, noOneNet, noMasterS, False) Then Return False
        If cnt = 0 Then BeepZ() : Return False

        ' The value is stored in the database before anything is sent, so a failed store means
        ' nothing is sent.
        If Not AssignValidConfig() Then Return False

        '##############################################
        If xdevice(1).IP_Adresse <> "" AndAlso xsock5.LocalHostIP2 <> "" AndAlso Not NetworkCardSelected Then
            If Not SelectNetworkCardDialog() Then MsgBox1(LG(374), MsgBoxStyle.Information, "") : Return False
            NetworkCardSelected = True
        End If
        '##############################################

        Dim newValidCfg6 As String = BuildValidConfig3x2()
        dalvobex.Set_EpromAddr(CType(3, Byte), -1)
        ' The value goes into the EPROM buffer before the send. It is also passed to Send_DomCom
        ' as its parameter.
        dalvobex.Set_EpromHexBuf(newValidCfg6)
        With xdevice(1)
            If Not Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, "3³", -1, 2, False, newValidCfg6) Then
                Return False
            End If
            MsgBox1(LG(790), MsgBoxStyle.Information, "")
            Return True
        End With
    End Function

    ''' <summary>
    ''' Returns "" for invalid input, which callers detect by its length not being 6.
    ''' </summary>
    Private Function BuildValidConfig3x2() As String
        Dim ax As String = ""
        If optHhmm.Checked Then
            Dim av As String = txtHhmm.Text
            ' The text must be exactly 5 characters, and "00:00" is refused.
            If av.Length <> 5 OrElse av = "00:00" Then BeepZ() : txtHhmm.Focus() : Return ""
            Dim nn, mm As Integer
            nn = valI(Mid$(av, 1, 2), False)
            mm = valI(Mid$(av, 4, 2), False)
            ' For example, "23:50" gives nn 23 and mm 50, which are joined after "00".
            ax = "00" + hex0(nn, 2) + hex0(mm, 2)
        Else
            Dim av As String = txtHours.Text
            Dim ok As Boolean = av <> ""
            Dim axv, ahours As Integer
            ' Hours must be from 1 to MaxValidHours (24). Empty or non-positive text fails.
            If ok Then axv = valI(av, False) : ok = axv > 0 AndAlso axv <= MaxValidHours
            If Not ok Then BeepZ() : txtHours.Focus() : Return ""
            ahours = axv
            Dim ahourh As String = hex0(ahours, 2)
            ' For example, "12" becomes "01", then the hex0 field for 12, then "FF".
            ax = "01" + ahourh + "FF"
        End If
        Return ax
    End Function

    ' Events
    ' ======
    Private Sub cmdRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRead.Click
        ' Each button sets FrmBusy and the wait cursor around its operation, so FormClosing can
        ' refuse to close mid-operation. The boolean result is ignored here.
        FrmBusy = True
        MousePointer = 11
        pause(50)
        ReadValidConfig()
        MousePointer = 0
        FrmBusy = False
    End Sub
    Private Sub cmdWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWrite.Click
        FrmBusy = True
        MousePointer = 11
        pause(50)
        WriteValidConfig()
        MousePointer = 0
        FrmBusy = False
    End Sub
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        FrmBusy = True
        MousePointer = 11
        pause(50)
        ' The form closes only when the value was stored or was unchanged.
        Dim ok As Boolean = AssignValidConfig()
        MousePointer = 0
        FrmBusy = False
        If ok Then Me.Close()
    End Sub
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Close()
    End Sub

    Private Sub validconfigF_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        FrmBusy = True
        MousePointer = 11
        pause(100)
        ' Loads from the database after the form is visible. The result is ignored, and the
        ' controls keep whatever QueryValidConfig set.
        QueryValidConfig()
        xSetFocus(cmdEsc, False)
        MousePointer = 0
        FrmBusy = False
    End Sub

    Private Sub validconfigF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Icon = deviceF.Icon
        CenterToParent()
        '##################################################################################################
        frmX.Text = TTText(LG(1511))
        '-----------------------------------------------------
        IsAcm2EDevice = device.DeviceTyp.Value = "2E"
        DeviceDesc = "ELS ACM Terminal"
        Text = LG(494) + " ELS ACM Terminal"
        '-----------------------------------------------------
        cmdRead.Text = LG(1512)
        cmdWrite.Text = LG(1513)
        ' 24 fits the two-character limit and is the upper bound checked in BuildValidConfig3x2.
        MaxValidHours = 24
        txtHours.MaxLength = 2
        '##################################################################################################
        optHhmm.Text = LG(1516)
        optHours.Text = using1I(LG(1517), MaxValidHours)
        '##################################################################################################
        cmdOk.Text = LG(97)
        cmdEsc.Text = LG(10)
        '##################################################################################################
    End Sub
    Private Sub rfioconfigF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused while FrmBusy is set.
        If FrmBusy Then BeepZ() : e.Cancel = True
    End Sub

    Private Sub optHhmm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optHhmm.CheckedChanged
        ' Both options share one handler, because checking one option unchecks the other.
        optHours_CheckedChanged(sender, e)
    End Sub
    Private Sub optHours_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optHours.CheckedChanged
        ' Only the box for the checked option is enabled and shown in Ivory.
        If optHours.Checked Then
            txtHours.Enabled = True : txtHhmm.Enabled = False
            txtHours.BackColor = Color.Ivory : txtHhmm.BackColor = ColorTranslator.FromOle(&HC0FFFF)
        Else
            txtHours.Enabled = False : txtHhmm.Enabled = True
            txtHours.BackColor = ColorTranslator.FromOle(&HC0FFFF) : txtHhmm.BackColor = Color.Ivory
        End If
    End Sub

    Private Sub txtHhmm_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHhmm.LostFocus
        Dim aa(4) As Byte
        Dim axx As String = txtHhmm.Text
        ' Anything other than a 5-character hh:mm entry is left as typed.
        If Len(axx) <> 5 Then Exit Sub

        If IsAcm2EDevice Then
            Dim hh, mm, mmy As Integer
            hh = valI(Mid$(axx, 1, 2), False)
            mm = valI(Mid$(axx, 4, 2), False)
            ' round to next 5
            mmy = mm Mod 5
            ' Minutes that are not a multiple of 5 are rounded up. For example, 47 gives mmy 2 and
            ' becomes 50.
            Select Case mm Mod 10
                Case 1, 2, 3, 4, 6, 7, 8, 9 : mm = mm - mmy : mm = mm + 5
                    ' Rounding 58 gives 60, which carries into the hour. For example, "10:58"
                    ' becomes "11:00".
                    If mm = 60 Then hh = hh + 1 : mm = 0
                Case 0
            End Select
            ' Any hour past 23 is clamped, so "23:58" becomes "23:55".
            If hh > 23 Then hh = 23 : mm = 55
            axx = str0(hh, 2) + ":" + str0(mm, 2)
            txtHhmm.Text = axx
            Exit Sub
        End If

        Dim axDatum As String = DateString
        Dim axTag, axMonat, axJahr, axstunden, axminuten As String
        ' DateString is month-day-year, so for 03-15-2024 and "12:30" the number built is
        ' 1503241230, in day, month, year, hour, minute order.
        axTag = Mid$(axDatum, 4, 2) : axMonat = Mid$(axDatum, 1, 2) : axJahr = Mid$(axDatum, 9, 2)
        axstunden = Mid$(axx, 1, 2) : axminuten = Mid$(axx, 4, 2)
        Dim axDatumZeit As Double = valD(axTag + axMonat + axJahr + axstunden + axminuten)

        Dim bb As String
        ' PRO_Insert_Gueltig fills aa from that number. aa(3) and aa(4) are written back as hours
        ' and minutes.
        dalvobex.PRO_Insert_Gueltig(axDatumZeit, False, 0, aa)
        bb = str0(aa(0), 2)
        Dim ii As Integer
        For ii = 1 To 4
            bb = bb + str0(aa(ii), 2)
        Next

        axstunden = str0(aa(3), 2) : axminuten = str0(aa(4), 2)
        txtHhmm.Text = axstunden + ":" + axminuten
    End Sub
End Class
