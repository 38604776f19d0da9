' Builds device configuration data from database rows, writes it to a device through progdev, and
' validates the SPS/MFS time fields of deviceF. Each writer method reads one record with
' ReadXRowsXFields into uFields and formats the values as hex strings. It puts them into the
' module-level SPS_EpromBuf/SPS_EpromLen or xEpromBuf/xEpromLen/xEpromAdr buffers just before
' calling progdev. Before each progdev call the device's OnlineStatus is set to -3; if it is 0
' afterwards, the device is marked "error" and the method stops. Database read failures reach the
' caller through the ByRef DbError flag.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module SPS1

    ''' <summary>
    ''' Acts only on DeviceTyp2 "12" with a nonzero SPS_ConfigNr. It assembles three buffers from
    ''' the SPS_Config row and the device's MFS_SPS_Zuordnung row, then writes them in two progdev
    ''' steps.
    ''' </summary>
    Public Sub Config_SPS_MFS(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)
        Dim uFields(,) As String
        Dim xTable As String
        Dim xFields As String
        Dim xWhere As String
        Dim xSort As String
        Dim zNr As String
        Dim s2, s1, s0 As String
        Dim NxtFreeDataset As Integer
        Dim uc As Integer
        Dim R_count As Integer
        Dim EOF1 As Boolean
        Dim n As Integer
        Dim SPS_ConfigNr As Integer
        Dim Progdev2 As Boolean = False

        If DEVICE1.xdevice(dIdx).DeviceTyp2.Value <> "12" Then Exit Sub
        SPS_ConfigNr = DEVICE1.xdevice(dIdx).SPS_ConfigNr
        If SPS_ConfigNr = 0 Then Exit Sub

        ' Lengths count bytes, and each buffer holds two characters per byte, so the check further
        ' down expects 18, 168 and 168 characters.
        SPS_EpromLen(1) = 9
        SPS_EpromLen(2) = 84
        SPS_EpromLen(3) = 84

        '---Einlesen der FelderNamen und Auswahl von xy Datensätzen---------------------------------------------------
        uc = 5
        NxtFreeDataset = 1
        ' Row 1 of uFields receives the record, and columns 1..uc follow the order of xFields.
        ReDim uFields(NxtFreeDataset, uc)
        xTable = "quadalin.SPS_Config"
        xFields = "TAB_VZ,TAB_UND,TAB_UNDINV,TAB_ODER,TAB_ODERINV"
        xWhere = "where SPS_ConfigNr=" & SPS_ConfigNr
        xSort = ""
        If Not (ReadXRowsXFields(xTable, xFields, xWhere, xSort, uc, NxtFreeDataset, uFields, 100, R_count, EOF1, 0, 0)) Then
            '1 - Es kann keine ELS5-Db aufgebaut werden!
            Erase uFields
            DbError = True
            Exit Sub
        Else
            ' A missing configuration row means there is nothing to write; it is not reported as a
            ' database error.
            If R_count = 0 Then Erase uFields : Exit Sub
        End If

        s2 = LeserName(DEVICE1.xdevice(dIdx).DeviceNr, DEVICE1.xdevice(dIdx).LeserNr, DEVICE1.xdevice(dIdx).DeviceDesc, DEVICE1.xdevice(dIdx).DeviceTyp.Value) & vbCrLf
        s1 = using1I(LG(1163), SPS_ConfigNr) & " .........."
        lblProgdevInfo.Text = s2 & s1
        pause(200)

        SPS_EpromBuf(1) = uFields(1, 1) 'LEN001
        ' Buffers 2 and 3 each start with a fixed two-character prefix followed by two table
        ' fields; together they must come to 168 characters.
        SPS_EpromBuf(2) = "00" & uFields(1, 2) & uFields(1, 3)
        SPS_EpromBuf(3) = "01" & uFields(1, 4) & uFields(1, 5)
        Erase uFields

        For n = 1 To 3
            ' Any length mismatch shows a message and stops before anything is sent to the device.
            If SPS_EpromLen(n) * 2 <> Len(SPS_EpromBuf(n)) Then MsgBoxDbg(LG(162), MsgBoxStyle.Exclamation, "") : Exit Sub
        Next

        '---Einlesen der FelderNamen und Auswahl von xy Datensätzen---------------------------------------------------
        uc = 5
        NxtFreeDataset = 1
        ReDim uFields(NxtFreeDataset, uc)
        xTable = "quadalin.MFS_SPS_Zuordnung"
        xFields = "Z1,Z2,Z3,Z4,ZeitzonenNr"
        xWhere = "where DeviceNr=" & DEVICE1.xdevice(dIdx).DeviceNr
        xSort = ""
        If Not (ReadXRowsXFields(xTable, xFields, xWhere, xSort, uc, NxtFreeDataset, uFields, 100, R_count, EOF1, 0, 0)) Then
            '1 - Es kann keine ELS5-Db aufgebaut werden!
            Erase uFields
            DbError = True
            Exit Sub
        End If

        ' Z1..Z4 each go into a 4-character slot of buffer 1, at characters 4n-3..4n. The last two
        ' characters of zNr are written first, so a zNr of "012C" is stored as "2C01". When zNr is
        ' "0000", the slot keeps its LEN001 value.
        For n = 1 To 4
            zNr = hex0(valI(uFields(1, n)), 4)
            s0 = Right(zNr, 2)
            s1 = Left(zNr, 2)
            If s0 & s1 <> "0000" Then
                Mid(SPS_EpromBuf(1), n * 4 - 3, 2) = s0
                Mid(SPS_EpromBuf(1), n * 4 - 1, 2) = s1
            End If
        Next
        ' ZeitzonenNr fills two characters at positions 17-18, which is the final byte of the
        ' 18-character buffer 1.
        n = 5
        s0 = hex0(valI(uFields(1, n)), 2)
        Mid(SPS_EpromBuf(1), n * 4 - 3, 2) = s0

        pbProgdev.Value = 0 : pbProgdev.Maximum = 3
        pause(200)
        '---Zeitzonen schreiben
        DEVICE1.xdevice(dIdx).OnlineStatus = -3
        ' The first write uses buffer slot 1; an OnlineStatus of 0 after the call counts as
        ' failure.
        progdev(1, "F8", TaggedDevices, Progdev2, pbProgdev, -1)
        If DEVICE1.xdevice(dIdx).OnlineStatus = 0 Then DEVICE1.xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub

        '---Zeitzonen schreiben
        SPS_EpromLen(1) = SPS_EpromLen(2)
        SPS_EpromLen(2) = SPS_EpromLen(3)
        SPS_EpromBuf(1) = SPS_EpromBuf(2)
        SPS_EpromBuf(2) = SPS_EpromBuf(3)
        DEVICE1.xdevice(dIdx).OnlineStatus = -3
        progdev(2, "G8", TaggedDevices, Progdev2, pbProgdev, -1)
        If DEVICE1.xdevice(dIdx).OnlineStatus = 0 Then DEVICE1.xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub

        ' OnlineStatus goes back to 0 only after both writes have passed their checks.
        DEVICE1.xdevice(dIdx).OnlineStatus = 0
        pause(200)
    End Sub
    ''' <summary>
    ''' Handles only DeviceTyp2 "16". After a "0" call, it reads 3 bytes from address 136 with a "C"
    ''' call and compares them with OBJECT_ID6. The progress bar's state is saved and restored
    ''' around this.
    ''' </summary>
    Public Sub Send_Logout(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar)
        Dim s1, s2, ButIdOBJECT_ID6_read As String
        Dim Maximum, Value As Integer
        Dim Progdev2 As Boolean = False

        Select Case DEVICE1.xdevice(dIdx).DeviceTyp2.Value
            Case "16"

                'prog C/126
                'FE / OBJECT_ID6 / OBJECT_ID6 / 250
                s2 = LeserName(DEVICE1.xdevice(dIdx).DeviceNr, DEVICE1.xdevice(dIdx).LeserNr, DEVICE1.xdevice(dIdx).DeviceDesc, DEVICE1.xdevice(dIdx).DeviceTyp.Value) & vbCrLf
                s1 = LG(290) & " / " & LG(1250) & " .........."
                lblProgdevInfo.Text = s2 & s1
                pause(200)

                ' The caller's progress bar state is kept so it can be restored after this
                ' two-step sequence.
                Value = pbProgdev.Value : Maximum = pbProgdev.Maximum
                pbProgdev.Value = 0 : pbProgdev.Maximum = 2
                pause(200)
                DEVICE1.xdevice(dIdx).OnlineStatus = -3
                progdev(1, "0", TaggedDevices, Progdev2, pbProgdev, -1)
                If DEVICE1.xdevice(dIdx).OnlineStatus = 0 Then DEVICE1.xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub

                ' An empty xEpromBuf with length 3 and address 136 is set up before the "C" call;
                ' the check below expects xEpromBuf to hold 6 characters afterwards.
                xEpromLen = 3 : xEpromAdr = 136 : xEpromBuf = ""

                DEVICE1.xdevice(dIdx).OnlineStatus = -3
                progdev(1, "C", TaggedDevices, Progdev2, pbProgdev, -1)
                If DEVICE1.xdevice(dIdx).OnlineStatus = 0 Then DEVICE1.xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub

                ' The three bytes are reassembled last byte first, so "563412" becomes "123456".
                ' Any other length yields "<?>", which the message then shows.
                If Len(xEpromBuf) = 6 Then ButIdOBJECT_ID6_read = Mid(xEpromBuf, 5, 2) & Mid(xEpromBuf, 3, 2) & Mid(xEpromBuf, 1, 2) Else ButIdOBJECT_ID6_read = "<?>"

                If Len(xEpromBuf) = 6 AndAlso ButIdOBJECT_ID6_read = OBJECT_ID6 Then
                    '---Wechsel erfolgreich
                    pause(400)
                Else
                    ' ButIdProgOk decides which message appears; in both cases the device is
                    ' marked "error".
                    If Not (ButIdProgOk) Then
                        MsgBox1(Format2(xDeviceTypen(22), DEVICE1.xdevice(dIdx).DeviceDesc) & vbCrLf & LG(1262) & vbCrLf & vbCrLf & LG(1253), MsgBoxStyle.Information, "")
                    Else
                        s2 = xDeviceTypen(22) & using2S(" (#): '#'", DEVICE1.xdevice(dIdx).DeviceDesc, ButIdOBJECT_ID6_read)
                        MsgBoxDbg(using2S(LG(1256), s2, AddHk(OBJECT_ID6)) & vbCrLf & vbCrLf & LG(1262), MsgBoxStyle.Exclamation, "")
                    End If
                    DEVICE1.xdevice(dIdx).DeviceTypDesc = "error"
                End If

                ' Value is zeroed before Maximum changes and restored after it, because
                ' ProgressBar.Value must stay within Minimum..Maximum.
                pbProgdev.Value = 0 : pbProgdev.Maximum = Maximum
                pbProgdev.Value = Value
                DEVICE1.xdevice(dIdx).OnlineStatus = 0
        End Select
    End Sub


    ''' <summary>
    ''' Handles DeviceTyp (not DeviceTyp2) "11", "13" and "16". It reads DX_S1 and DX_C2 from
    ''' Devices and writes one block with command "B"; type 16 gets a second block.
    ''' </summary>
    Public Sub Config_TTyp2(ByVal dIdx As Integer, ByVal TaggedDevices As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)
        Dim uFields(,) As String
        Dim xTable As String
        Dim xFields As String
        Dim xWhere As String
        Dim xSort As String
        Dim s2, s1 As String
        Dim AppId As String = ""
        Dim AdLen As String = ""
        Dim DamBar As String = ""
        Dim NxtFreeDataset As Integer
        Dim uc As Integer
        Dim R_count As Integer
        Dim Wert As Integer
        Dim EOF1 As Boolean
        Dim Zwert As Integer
        Dim Pbits As Integer
        Dim ParityLoop As Boolean
        Dim HexD As String
        Dim HexD0 As String
        Dim Progdev2 As Boolean = False
        Dim p As String

        p = DEVICE1.xdevice(dIdx).DeviceTyp.Value
        Select Case p
            Case "11", "13", "16"
            Case Else
                Exit Sub
        End Select

        '---Einlesen der FelderNamen und Auswahl von xy Datensätzen---------------------------------------------------
        uc = 2
        NxtFreeDataset = 1
        ReDim uFields(NxtFreeDataset, uc)
        xTable = "quadalin.Devices"
        xFields = "DX_S1,DX_C2"
        xWhere = "where DeviceNr=" & DEVICE1.xdevice(dIdx).DeviceNr
        xSort = ""
        If Not (ReadXRowsXFields(xTable, xFields, xWhere, xSort, uc, NxtFreeDataset, uFields, 100, R_count, EOF1, 0, 0)) Then
            '1 - Es kann keine ELS5-Db aufgebaut werden!
            Erase uFields
            DbError = True
            Exit Sub
        Else
            If R_count = 0 Then Erase uFields : Exit Sub
        End If

        s2 = LeserName(DEVICE1.xdevice(dIdx).DeviceNr, DEVICE1.xdevice(dIdx).LeserNr, DEVICE1.xdevice(dIdx).DeviceDesc, DEVICE1.xdevice(dIdx).DeviceTyp.Value) & vbCrLf
        If DEVICE1.xdevice(dIdx).DeviceTyp.Value = "16" Then
            s1 = Format2(LG(494), LG(1237) & "/" & LG(84))
        Else
            s1 = LG(1164)
        End If

        lblProgdevInfo.Text = s2 & s1 & " .........."
        pause(200)

        ' Zwert is DX_S1; for type 16 it also serves as the Pbits flag word.
        Zwert = valI(uFields(1, 1))
        If DEVICE1.xdevice(dIdx).DeviceTyp.Value = "16" Then
            Dim a() As String
            ' DX_C2 must split into exactly two ';'-separated parts. Each part is scaled by 10 and
            ' clamped to 10..250 to fit one byte: parts read as 12 and 3 give 120 and 30, while 30
            ' and 0 give 250 and 10. Any other split uses 60 and 10.
            a = Split(uFields(1, 2), ";", -1, CompareMethod.Text)
            If 1 = UBound(a) Then
                Wert = GetLeftNumeric(a(0), 6) * 10
                If Wert < 10 Then Wert = 10
                If Wert > 250 Then Wert = 250
                AdLen = hex0(Wert, 2)
                Wert = GetLeftNumeric(a(1), 1) * 10
                If Wert < 10 Then Wert = 10
                If Wert > 250 Then Wert = 250
                DamBar = hex0(Wert, 2)
            Else
                AdLen = hex0(60, 2)
                DamBar = hex0(10, 2)
            End If
            AppId = hex0(1, 2)
            Pbits = Zwert
        End If
        Erase uFields

        ' Type 11 writes Zwert as one byte at address 25. Type 13 writes one byte at address 24:
        ' "0A" when Zwert is 1, "5A" otherwise.
        If DEVICE1.xdevice(dIdx).DeviceTyp.Value = "11" Then
            xEpromLen = 1 : xEpromAdr = 25 : xEpromBuf = hex0(Zwert, 2)
        ElseIf DEVICE1.xdevice(dIdx).DeviceTyp.Value = "13" Then
            xEpromLen = 1 : xEpromAdr = 24
            If Zwert = 1 Then xEpromBuf = "0A" Else xEpromBuf = "5A"
        Else
            ' Type 16 writes 4 bytes at address 57: AppId, AdLen, then two bytes from Pbits. Bit
            ' 64 selects HexD "03" or "00". HexD0 starts at 4 if bit 16 is set (else 0), adds 1
            ' for bit 4 and 2 for bit 1, so Pbits 21 gives 7. Since the value is at most 7, str0
            ' produces the same digits as hex would.
            ParityLoop = True
            If (Pbits And 64) = 0 Then ParityLoop = False
            Wert = 4
            If (Pbits And 16) = 0 Then Wert = 0
            If (Pbits And 4) = 4 Then Wert += 1
            If (Pbits And 1) = 1 Then Wert += 2
            HexD0 = str0(Wert, 2)
            If ParityLoop = True Then HexD = "03" Else HexD = "00"

            xEpromLen = 4 : xEpromAdr = 57
            xEpromBuf = AppId & AdLen & HexD & HexD0
        End If

        pbProgdev.Value = 0 : pbProgdev.Maximum = 1
        pause(200)
        '---TTyp schreiben
        DEVICE1.xdevice(dIdx).OnlineStatus = -3
        ' Same OnlineStatus -3/0 check as the other writers.
        progdev(1, "B", TaggedDevices, Progdev2, pbProgdev, -1)
        If DEVICE1.xdevice(dIdx).OnlineStatus = 0 Then DEVICE1.xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub

        ' Type 16 also needs a one-byte write of DamBar at address 73.
        If DEVICE1.xdevice(dIdx).DeviceTyp.Value = "16" Then
            '---DambarZeit
            xEpromLen = 1 : xEpromAdr = 73 : xEpromBuf = DamBar
            pbProgdev.Value = 0 : pbProgdev.Maximum = 1
            pause(200)
            DEVICE1.xdevice(dIdx).OnlineStatus = -3
            progdev(1, "B", TaggedDevices, Progdev2, pbProgdev, -1)
            If DEVICE1.xdevice(dIdx).OnlineStatus = 0 Then DEVICE1.xdevice(dIdx).DeviceTypDesc = "error" : Exit Sub
        End If

        DEVICE1.xdevice(dIdx).OnlineStatus = 0
        pause(200)
    End Sub

#Region "SPS_CONFIG ..."
    ''' <summary>
    ''' Validates txtEdit(8..12) and the cbSPSConfig selection on deviceF, and stores them through
    ''' Insert_SPS_Config_Zuo when something changed. Returns True once validation passes, whether
    ''' or not anything was stored. SPS_changed and SPS_ConfigNr change only after a successful
    ''' store.
    ''' </summary>
    Public Function Check_SPS_Config_deviceF(ByVal DeviceTyp2 As String, ByRef SPS_ConfigNr As Integer, ByRef zx() As Integer, ByRef SPS_changed As Boolean) As Boolean
        'Modul: DEVICE.FRM
        Dim r As Boolean
        Dim n As Short
        Dim Zstr(4) As String
        Dim Zchanged(4) As Boolean
        Dim Zlude() As Integer
        Dim Zhide() As Integer
        Dim NewValue As Integer
        Dim Typ12 As Boolean = DeviceTyp2 = "12"
        Dim Typ15 As Boolean = DeviceTyp2 = "15"
        Dim Typ3x As Boolean
        '---MFS
        Dim SpsConfigNrNew As Integer
        Dim SpsConfigNewnChanged As Boolean
        Dim SpsConfigZeit As String

        Select Case DeviceTyp2
            ' These DeviceTyp2 codes form the Typ3x group, which uses different input ranges.
            Case "32", "34", "36", "3C", "3E", "3F"
                Typ3x = True
        End Select
        If Not (Typ12 Or Typ15 Or Typ3x) Then
            '11, 13, 16
            BeepX() : Exit Function
        End If

        SPS_changed = False
        If Typ3x Then
            ' Zlude and Zhide hold the lower and upper bounds for fields 0..4. Typ3x allows 0 in
            ' fields 1 and 2 and caps field 0 at 255.
            Zlude = {1, 0, 0, 1, 0}
            Zhide = {255, 999, 999, 999, 31}
        Else
            Zlude = {1, 1, 1, 1, 0}
            Zhide = {999, 999, 999, 999, 31}
        End If
        '--------------------------------------------
        With deviceF
            For n = 0 To 4
                ' Disabled fields are skipped. A field counts as changed when its trimmed text
                ' differs from its Tag, which holds the last stored text.
                If .txtEdit(8 + n).Enabled Then
                    Zstr(n) = Trim(.txtEdit(8 + n).Text)
                    Zchanged(n) = Zstr(n) <> CStr(.txtEdit(8 + n).Tag)
                    Select Case True
                        Case Zchanged(n)
                            r = True
                            '---Bereich prüfen
                            NewValue = valI(Zstr(n))
                            ' Out-of-range input beeps, focuses the field and returns False before
                            ' storing. For example, "0" in field 0 fails the lower bound of 1 for
                            ' any accepted type.
                            If NewValue < Zlude(n) OrElse NewValue > Zhide(n) Then
                                BeepZ()
                                .txtEdit(8 + n).Focus() : Exit Function
                            End If
                    End Select
                End If
            Next

            '---MFS
            With .cbSPSConfig
                ' The ItemData of the selected entry is the new configuration number, and its text
                ' is passed on as SpsConfigZeit.
                SpsConfigNrNew = VB6.GetItemData(deviceF.cbSPSConfig, .SelectedIndex)
                SpsConfigZeit = Trim(VB6.GetItemString(deviceF.cbSPSConfig, .SelectedIndex))
            End With
            SpsConfigNewnChanged = SpsConfigNrNew <> SPS_ConfigNr
            '---Zeiten für Speicherverschlüsselung umrechen
            For n = 0 To 4
                If n = 4 Then
                    zx(n) = valI(Zstr(n))
                Else
                    zx(n) = valI(Zstr(n)) * 10
                End If
            Next
            ' Storing happens only when a field or the combo selection changed.
            ' Insert_SPS_Config_Zuo shows its own errors, and on failure the Tags keep their old
            ' values, so the change is still detected on the next call.
            If r Or SpsConfigNewnChanged Then
                If Not (Insert_SPS_Config_Zuo(DeviceTyp2, SpsConfigNrNew, SpsConfigZeit, Device, zx, SpsConfigNewnChanged)) Then
                    'Fehlermeldung kommt aus der Function Insert_SPS_Config_Zuo
                    Exit Function
                End If

                For n = 0 To 4
                    .txtEdit(8 + n).Tag = Zstr(n)
                Next
                SPS_changed = True
                SPS_ConfigNr = SpsConfigNrNew
            End If
        End With

        Check_SPS_Config_deviceF = True
    End Function
#End Region
End Module
