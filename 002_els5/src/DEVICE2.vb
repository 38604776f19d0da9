Module DEVICE2
    ''' <summary>
    ''' Module-wide. While True, PRO_AssignGroupID says nothing about missing group numbers unless
    ''' called with DoGroupErrorMsgAnyway.
    ''' </summary>
    Private GroupErrorMsgDisabled As Boolean


    ''' <summary>
    ''' Values above 3 get "&lt;?&gt;". Example: q = 2 gives LG(1463) &amp; ": " &amp; hex0(2, 2)
    ''' &amp; " &lt;-&gt;".
    ''' </summary>
    Function RFQualityString(ByVal q As Byte) As String
        Select Case q
            Case 0 : RFQualityString = "<++>"
            Case 1 : RFQualityString = "<+>"
            Case 2 : RFQualityString = "<->"
            Case 3 : RFQualityString = "<-->"
            Case Else : RFQualityString = "<?>"
        End Select
        RFQualityString = LG(1463) & ": " & hex0(q, 2) & " " & RFQualityString
    End Function

    ''' <summary>
    ''' True only when DX_S0 is "2", "3" or "4" and DX_C3 is exactly 46 characters.
    ''' NetManagerDefined reflects the version alone, so it can be True while the result is False.
    ''' DbError is only ever set here, never cleared, so the caller must start it as False.
    ''' </summary>
    Function AES_NetManager_OK(ByVal DeviceNr As Integer, ByRef NetManagerDefined As Boolean, ByRef DbError As Boolean) As Boolean
        Dim DxVersion As String

        NetManagerDefined = False

        Dim k(,) As String

        Dim TblName As String = "quadalin.Devices"
        Dim FldNames As String = "DX_S0,DX_C3"
        Dim Where As String = WhereDeviceNr(DeviceNr)
        Dim Order As String = ""
        Dim NFE As Integer = 2
        Dim LastRec As Integer = 1

        ReDim k(LastRec, NFE)
        Dim Count As Integer
        If ReadXRowsXFields(TblName, FldNames, Where, Order, NFE, LastRec, k, 0, Count, False, 0, 0) = False Then
            DbError = True
            Return False
        End If
        ' A missing device row gives False without an error.
        If Count = 0 Then
            AES_NetManager_OK = False
            Exit Function
        End If
        DxVersion = k(1, 1)
        If DxVersion = "2" OrElse DxVersion = "3" OrElse DxVersion = "4" Then
            NetManagerDefined = True
            If Len(k(1, 2)) = 46 Then
                AES_NetManager_OK = True
                Exit Function
            End If
        End If

        AES_NetManager_OK = False
    End Function

    ''' <summary>
    ''' Stricter check: DX_S0 must be "4", DX_C1 (written by Update_PRO_AESKey32) 32 characters and
    ''' DX_C3 46 characters. DbError is only set here, never cleared.
    ''' </summary>
    Function AES_NetManager_PRO_OK(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim k(,) As String

        Dim TblName As String = "quadalin.Devices"
        Dim FldNames As String = "DX_S0,DX_C1,DX_C3"
        Dim Where As String = WhereDeviceNr(DeviceNr)
        Dim Order As String = ""
        Dim NFE As Integer = 3
        Dim LastRec As Integer = 1

        ReDim k(LastRec, NFE)
        Dim Count As Integer
        If ReadXRowsXFields(TblName, FldNames, Where, Order, NFE, LastRec, k, 0, Count, False, 0, 0) = False Then
            DbError = True
            Return False
        End If
        If Count = 0 Then
            AES_NetManager_PRO_OK = False
            Exit Function
        End If
        If k(1, 1) = "4" AndAlso Len(k(1, 2)) = 32 AndAlso Len(k(1, 3)) = 46 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Replaces "DOM NetManager" in txt by the name for the device type. The V7/V8 branch also
    ''' shortens " V7s" to " V7". Unlisted types, and texts without the phrase, come back unchanged.
    ''' </summary>
    Function RenameIfRFOrITTNM(ByVal DeviceTyp As String, ByVal txt As String) As String
        Select Case DeviceTyp
            Case "3F" '"DOM NetManager" -> "DOM ITT (NetManager)"
                If InStr(1, txt, "DOM NetManager", CompareMethod.Text) > 0 Then
                    RenameIfRFOrITTNM = Replace(txt, "DOM NetManager", "DOM ITT (NetManager)", 1, -1, CompareMethod.Binary)
                    Exit Function
                End If

            Case "22", "47", "4B", "4F" '"DOM NetManager" -> "ELS RF NetManager"
                If InStr(1, txt, "DOM NetManager", CompareMethod.Text) > 0 Then
                    RenameIfRFOrITTNM = Replace(txt, "DOM NetManager", "ELS RF NetManager", 1, -1, CompareMethod.Binary)
                    Exit Function
                End If

            Case "32", "34", "36" '"DOM NetManager" -> "ELS NetManager"
                If InStr(1, txt, "DOM NetManager", CompareMethod.Text) > 0 Then
                    RenameIfRFOrITTNM = Replace(txt, "DOM NetManager", "ELS NetManager", 1, -1, CompareMethod.Binary)
                    Exit Function
                End If

            Case "48", "28", "29" '"DOM NetManager" -> "ELS ACM RF NetManager V7/V8"
                If InStr(1, txt, "DOM NetManager", CompareMethod.Text) > 0 Then
                    RenameIfRFOrITTNM = Replace(txt, "DOM NetManager", "ELS ACM RF NetManager V7/V8", 1, -1, CompareMethod.Binary)
                    If InStr(RenameIfRFOrITTNM, " V7s", CompareMethod.Binary) > 0 Then RenameIfRFOrITTNM = Replace(RenameIfRFOrITTNM, " V7s", " V7", 1, -1, CompareMethod.Binary)
                    Exit Function
                End If

            Case "50", "53", "58", "5C", "71" '"DOM NetManager" -> "ENiQ ACM RF NetManager"
                If InStr(1, txt, "DOM NetManager", CompareMethod.Text) > 0 Then
                    RenameIfRFOrITTNM = Replace(txt, "DOM NetManager", "ENiQ ACM RF NetManager", 1, -1, CompareMethod.Binary)
                    Exit Function
                End If

            Case Else
        End Select

        RenameIfRFOrITTNM = txt
    End Function

    ''' <summary>
    ''' These checks read DX_S3 through GetDxVersion. A database error gives False, and a version at
    ''' or above the number in the name gives True.
    ''' </summary>
    Function IsButV21(ByVal xDeviceNr As String) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(valI(xDeviceNr, False), DbError)
        If DbError = False Then IsButV21 = v >= 21
    End Function

    Function IsPdaV55(ByVal xDeviceNr As String) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(valI(xDeviceNr, False), DbError)
        If DbError = False Then IsPdaV55 = v >= 55
    End Function

    Function IsPdaV54(ByVal xDeviceNr As String) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(valI(xDeviceNr, False), DbError)
        If DbError = False Then IsPdaV54 = v >= 54
    End Function

    Function IsPdaV53(ByVal xDeviceNr As String) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(valI(xDeviceNr, False), DbError)
        If DbError = False Then IsPdaV53 = v >= 53
    End Function

    Function IsPdaV41(ByVal xDeviceNr As String) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(valI(xDeviceNr, False), DbError)
        If DbError = False Then IsPdaV41 = v >= 41
    End Function

    Function IsPdaV40(ByVal xDeviceNr As String) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(valI(xDeviceNr, False), DbError)
        If DbError = False Then IsPdaV40 = v >= 40
    End Function

    Function IsPdaV32(ByVal xDeviceNr As String) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(valI(xDeviceNr, False), DbError)
        If DbError = False Then IsPdaV32 = v >= 32
    End Function

    Function IsPdaV30(ByVal xDeviceNr As String) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(valI(xDeviceNr, False), DbError)
        If DbError = False Then IsPdaV30 = v >= 30
    End Function

    Function IsPdaV22(ByVal xDeviceNr As String) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(valI(xDeviceNr, False), DbError)
        If DbError = False Then IsPdaV22 = v >= 22
    End Function

    Function IsPdaV21(ByVal xDeviceNr As String) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(valI(xDeviceNr, False), DbError)
        If DbError = False Then IsPdaV21 = v >= 21
    End Function

    ''' <summary>
    ''' Returns 0 when the read fails; DbError tells that apart from a stored 0.
    ''' </summary>
    Function GetDxVersion(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim fRet As String = Get_Field("quadalin.Devices", "DX_S3", WhereDeviceNr(DeviceNr), DbError, False)
        If DbError = False Then GetDxVersion = valI(fRet, True)
    End Function

    ''' <summary>
    ''' Returns True without writing when the stored version already matches. Returns False on a
    ''' read error without touching the connection. A quadalin connection the caller holds (the
    ''' event readout's) is shared and left open; one opened here is closed, whether or not the
    ''' connect succeeded.
    ''' </summary>
    Function UpdateDxVersion(ByVal DeviceNr As Integer, ByVal v2 As Integer) As Boolean
        Dim DbError As Boolean
        Dim v As Integer = GetDxVersion(DeviceNr, DbError)
        If DbError Then Exit Function

        If v = v2 Then
            UpdateDxVersion = True
            Exit Function
        End If

        Dim WasConnected As Boolean = QuadalinConnected
        If WasConnected OrElse ConnectAsQuadalin() Then
            UpdateDxVersion = UpdateX_DeviceFeldX(DeviceNr, "DX_S3", v2, True)
        End If
        If Not WasConnected Then DisconnectQuadalin()
    End Function

    Function UpdateDxSPEreigLog(ByVal DeviceNr As Integer, ByVal SpEreigLog16 As String) As Boolean
        If ConnectAsQuadalin() Then
            UpdateDxSPEreigLog = UpdateX_DeviceFeldX(DeviceNr, "SP_EreigLogs", SpEreigLog16, True)
        End If
        DisconnectQuadalin()
    End Function

    ''' <summary>
    ''' imgNr indexes els5F.imgLargeIcons; -1 marks an unknown type and clears the picture instead.
    ''' </summary>
    Sub SetDevicePicture(ByVal pic As System.Windows.Forms.PictureBox, ByVal DeviceTyp As String)
        Dim imgNr As Integer
        Select Case DeviceTyp
            Case "04", "05", "06", "07" : imgNr = 4
            Case "08", "09" : imgNr = 40
            Case "0A", "0B" : imgNr = 17
            Case "0E" : imgNr = 43
            Case "31", "33", "35" : imgNr = 57
            Case "FF" : imgNr = 26
            Case "11" : imgNr = 3
            Case "12" : imgNr = 6
            Case "13" : imgNr = 20
            Case "14" : imgNr = 24
            Case "15" : imgNr = 38
            Case "16" : imgNr = 43
            Case "18" : imgNr = 48
            Case "21", "22" : imgNr = 69
            Case "24", "25", "26", "2E", "2F" : imgNr = 57
            Case "2D", "6D" : imgNr = 74
            Case "32", "34", "36", "3C", "3E" : imgNr = 57
            Case "3F" : imgNr = 67
            Case "40", "41", "49", "4B", "4D", "4F" : imgNr = 63
            Case "42" : imgNr = 71
            Case "47", "48" : imgNr = 72
            Case "28", "29" : imgNr = 75
            Case "50", "53", "58", "5C" : imgNr = 63
            Case "61", "62", "63" : imgNr = 57
            Case "71" : imgNr = 69
            Case Else : imgNr = -1
        End Select

        If imgNr = -1 Then
            pic.Image = Nothing
            Return
        End If
        pic.Image = els5F.imgLargeIcons.Images(imgNr)
    End Sub

    ''' <summary>
    ''' Reads the current AES key from a PRO device and saves it encrypted in DX_C1. Types in the
    ''' second list return True at once without reading a key and leave AESKey32 unchanged. On
    ''' success AESKey32 holds the encrypted key, not the one read from the device.
    ''' </summary>
    Function GetPRODeviceData(ByVal DeviceNr As Integer, ByVal DeviceTyp As String, ByVal DeviceTyp2 As String,
                              ByVal DeviceSNr As String, ByVal DeviceDesc As String, ByRef AESKey32 As String) As Boolean
        On Error GoTo Err_Renamed
        Dim ReturnData As String
        Dim PortNr2 As Integer
        ' Type 47 skips the IR dongle setup and asks for the key directly.
        Select Case DeviceTyp2
            Case "47"
                GoTo GetKey

            Case "26", "2D", "2E", "2F", "48", "50", "53", "58", "5C", "62", "6D", "71", "28", "29"
                Return True
        End Select

        ' While the online line or direct connection is active, a disabled IR dongle is not
        ' switched on. The raised error goes to the handler and the result is False. Otherwise the
        ' dongle is enabled and saved to the ini file.
        If IRDongle2 = 0 Then
            If ELSLINE_ONLINE2 Or directconnectF_active Then
                Err.Raise(5, , "<!> " & LG(1177) & " <!>")
            Else
                IRDongle2 = 1
                WriteIniString(ELS5_Inifile, "Settings", "DeviceXX_IRDongle", IRDongle2)
            End If
        End If
        PortNr2 = xxCOM(2)
        If xcomm1.CommPort <> PortNr2 Then
            'ComPort got changed
            CloseComm(xcomm1)
            xcomm1.CommPort = PortNr2
        End If
        Init_IR_Dongle(DeviceTyp2, False, False)

GetKey:
        '1. Get current valid AES KEY from device
        '2. store AES KEY in DB.Devices
        ReturnData = ""
        ' "N" is sent with type and serial at EEPROM address 5. Characters 11 to 18 of its reply
        ' go to "O" at address 4 to get the key.
        dalvobex.Set_EpromAddr(5, -1)
        dalvobex.Set_EpromHexBuf(DeviceTyp2 & DeviceSNr)
        If Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, "N", -1, 2, False, ReturnData) = False Then
            DisplayDebug("Command: N (GetSerialNo) failed.!", True)
            Exit Function
        End If
        dalvobex.Set_EpromAddr(4, -1)
        dalvobex.Set_EpromHexBuf(Mid(ReturnData, 11, 8))
        If Send_DomCom("", "", DeviceTyp, DeviceSNr, DeviceDesc, "O°", -1, 2, False, ReturnData) = False Then
            DisplayDebug("Command: O (GetAESKey) failed.!", True)
            Exit Function
        End If
        ' A reply that is not 32 characters or is all zeros is rejected and nothing is stored.
        If Len(ReturnData) <> 32 OrElse ReturnData = StringS("0", 32) Then
            Dim s2 As String = using1S("Command: O (GetAESKey) failed with wrong ReturnData: #.!", AddChr34(ReturnData))
            DisplayDebug(s2, True)
            MsgBox1(s2, MsgBoxStyle.Exclamation, "")
            Exit Function
        End If
        AESKey32 = ReturnData
        Return Update_PRO_AESKey32(DeviceNr, AESKey32)

X1:
        Exit Function
Err_Renamed:
        Display_ErrMsg(Err(), "DEVICE2", "GetPRODeviceData", "", False)
        Resume X1
    End Function

    ''' <summary>
    ''' Encrypts the key with ELS2Key and writes it to DX_C1. After a successful connect, AESKey32
    ''' is replaced by the encrypted form even when the database update fails.
    ''' </summary>
    Private Function Update_PRO_AESKey32(ByVal DeviceNr As Integer, ByRef AESKey32 As String) As Boolean
        If ConnectAsQuadalin() Then
            'ENCRYPT KEY : AES128Key32
            PRO_SetAES128Key("  ", Space(8), False)
            Dim aDEncrypt2 As New AES128
            Dim AESKey32Encrypted As String = aDEncrypt2.Encrypt4_32(AESKey32, aDEncrypt2.ELS2Key)
            aDEncrypt2 = Nothing
            Update_PRO_AESKey32 = UpdateX_DeviceFeldX(DeviceNr, "DX_C1", AESKey32Encrypted, True)
            AESKey32 = AESKey32Encrypted
        End If

        DisconnectQuadalin()
    End Function

    ''' <summary>
    ''' Writes AESKey34 to DX_C1 as given, without encryption. A value that is not 32 characters
    ''' long makes AES_NetManager_PRO_OK return False for this device.
    ''' </summary>
    Function Undef_PRO_AESKey32(ByVal DeviceNr As Integer, ByVal AESKey34 As String) As Boolean
        If ConnectAsQuadalin() Then
            PRO_SetAES128Key("  ", Space(8), False)
            Undef_PRO_AESKey32 = UpdateX_DeviceFeldX(DeviceNr, "DX_C1", AESKey34, True)
        End If
        DisconnectQuadalin()
    End Function

    ''' <summary>
    ''' Opens a door over the network. The protocol follows the device type; for 42 it follows the
    ''' type stored in the device's other data, while Send_DomCom still gets the original DeviceTyp.
    ''' Types 21, 40, 41, 49 and 4D return False without sending anything.
    ''' </summary>
    Function OpenDoorOnline1(ByVal IPAddr As String, ByVal IPPort As String,
                             ByVal DeviceTyp As String, ByVal DeviceNr As Integer,
                             ByVal DeviceSNr As String, ByVal DeviceDesc As String) As Boolean

        Dim ReturnData As String = ""
        Dim dtyp0 As String = ""
        If DeviceTyp = "42" Then
            If Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", dtyp0, "") = False Then Exit Function
        Else
            dtyp0 = DeviceTyp
        End If
        Dim NeedsOpenAuth As Boolean
        Dim IsNM34 As Boolean
        Dim SendDeviceMAC As Boolean
        Select Case dtyp0
            Case "21"
                Return False

            Case "22"
                NeedsOpenAuth = True

            Case "34"
                IsNM34 = True

            Case "36", "3C", "3E", "3F"
                SendDeviceMAC = True

            Case "40", "41", "49", "4D"
                Return False

            Case "47", "4B", "4F"
                NeedsOpenAuth = True

            Case Else
                'DOM
        End Select

        ' Two-step exchange for 34 and 36/3C/3E/3F. A block of 32 zeros, encrypted with CmdKey,
        ' goes out with "M". The 32-character reply is decrypted, characters 27 to 32 are replaced
        ' by the six-character time from TimeToInteger6, and the block is encrypted and sent
        ' again. True follows when the decrypted answer starts with eight zeros, or when the first
        ' reply is "STATUS 1".
        If IsNM34 Or SendDeviceMAC Then
            Dim aD As New AES128
            Dim aDKey As String = aD.CmdKey(False)
            Dim DeviceMAC As String = aD.Encrypt4_32(str0(0, 32), aDKey)
            dalvobex.Set_EpromAddr(16, -1)
            dalvobex.Set_EpromHexBuf(DeviceMAC)
            If Send_DomCom(IPAddr, IPPort, DeviceTyp, DeviceSNr, DeviceDesc, "M", -1, 2, False, ReturnData) Then
                If ReturnData.Length = 32 Then
                    DeviceMAC = aD.Decrypt4_32(ReturnData, aDKey)
                    Mid(DeviceMAC, 27, 6) = str0(TimeToInteger6(), 6)
                    DeviceMAC = aD.Encrypt4_32(DeviceMAC, aDKey)
                    dalvobex.Set_EpromAddr(16, -1)
                    dalvobex.Set_EpromHexBuf(DeviceMAC)
                    If Send_DomCom(IPAddr, IPPort, DeviceTyp, DeviceSNr, DeviceDesc, "M", -1, 2, False, ReturnData) Then
                        DeviceMAC = aD.Decrypt4_32(ReturnData, aDKey)
                        If ReturnData.Length = 32 AndAlso Left(DeviceMAC, 8) = str0(0, 8) Then Return True
                    End If
                ElseIf ReturnData = "STATUS 1" Then
                    Return True
                End If
            End If
            aD = Nothing

        ElseIf NeedsOpenAuth Then
            Dim DeviceMAC As String = str0(0, 32)
            dalvobex.Set_EpromAddr(16, -1)
            dalvobex.Set_EpromHexBuf(DeviceMAC)
            If Send_DomCom(IPAddr, IPPort, DeviceTyp, DeviceSNr, DeviceDesc, "M8°", -1, 2, False, ReturnData) Then
                If Len(ReturnData) = 32 Then
                    DeviceMAC = ReturnData
                    Mid(DeviceMAC, 27, 6) = str0(TimeToInteger6(), 6)
                    dalvobex.Set_EpromAddr(16, -1)
                    dalvobex.Set_EpromHexBuf(DeviceMAC)
                    If Send_DomCom(IPAddr, IPPort, DeviceTyp, DeviceSNr, DeviceDesc, "M8°", -1, 2, False, ReturnData) AndAlso Len(ReturnData) = 32 AndAlso Left(ReturnData, 8) = str0(0, 8) Then
                        Return True
                    End If
                ElseIf ReturnData = "STATUS 1" Then 'DOM IP-Door
                    Return True
                End If
            End If

        Else
            ' Plain "M": MIFARE devices must answer with 4 characters, the others with "STATUS 1".
            If Send_DomCom(IPAddr, IPPort, DeviceTyp, DeviceSNr, DeviceDesc, "M", -1, 0, False, ReturnData) Then
                If MIFARE1.IsMifareDevice(dtyp0, True) Then
                    If ReturnData.Length = 4 Then
                        Return True
                    End If
                ElseIf ReturnData = "STATUS 1" Then
                    Return True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Group ID capacity per transponder configuration in intelligent mode: 0 → 260, 1 → 160, 2 →
    ''' 80. Other configurations, and any configuration outside intelligent mode, give 0. Every 20
    ''' groups fill one transponder block.
    ''' </summary>
    Function Get_MaxGroupIDs() As Integer
        If PRO_TRSMODE_INTELLIGENT = False Then Exit Function

        Dim RetVal As Integer
        Select Case PRO_TRSCONFIG
            Case 0 : RetVal = 260
            Case 1 : RetVal = 160
            Case 2 : RetVal = 80
            Case Else
        End Select
        Return RetVal
    End Function

    ''' <summary>
    ''' Single ID capacity: 1 → 25, 2 → 45, 3 → 65, otherwise 0. Every 5 single IDs fill one block.
    ''' </summary>
    Function Get_MaxSingleIDs() As Integer
        Select Case PRO_TRSCONFIG
            Case 1 : Return 25
            Case 2 : Return 45
            Case 3 : Return 65
            Case Else
        End Select

        Return 0
    End Function

    ''' <summary>
    ''' Lets the user pick a new end for a validity, between the start (or now) and the stored end
    ''' GUbis19. GUbis19 changes only on OK, and the result is False on cancel or error.
    ''' </summary>
    Private Function SelectStammValidTo(ByVal GUvon19 As String, ByRef GUbis19 As String, ByRef ExtensionParticipation As Boolean) As Boolean
        On Error GoTo Err_Renamed
        Dim gueltigx4F As New gueltigx4F
        gueltigx4F.ExtensionParticipation = ExtensionParticipation 'before .Form_Load
        Dim dtVon As Date = CDate(GUvon19)
        gueltigx4F.dtVon.Value = dtVon
        Dim DbError As Boolean
        Dim dtTage As Integer = SelectDaysToDay(DateToDateTimeDB(Now()), GUbis19, DbError)
        If DbError Then Exit Function

        ' The day counter cannot reach past the stored end and keeps a maximum of at least 1.
        If CInt(gueltigx4F.numTage.Maximum) > dtTage Then gueltigx4F.numTage.Maximum = MaxI(1, dtTage)
        Dim dtBis As Date = CDate(GUbis19)
        gueltigx4F.dtBis.Value = dtBis
        ' MaxDate is the stored end, so the dialog can only shorten the validity.
        gueltigx4F.dtBis.MaxDate = dtBis
        gueltigx4F.dtBis.Tag = dtBis
        gueltigx4F.cmdMaxGU.Tag = LG(1170) & ": " & DateTimeDbToGr(GUbis19)
        ' With a future start the end must lie after the start, and 60 minutes after it when that
        ' still fits before MaxDate. If the start lies after the stored end, setting MinDate
        ' raises an error and the handler returns False.
        If dtVon > Now() Then
            'future
            gueltigx4F.dtBis.MinDate = dtVon
            Dim dt1 As Date = DateAdd(DateInterval.Minute, 60, dtVon)
            If dt1 < gueltigx4F.dtBis.MaxDate Then gueltigx4F.dtBis.MinDate = dt1
            ' The preset options and the day counter are disabled when the earliest possible end
            ' is not today.
            If DateIsToday(gueltigx4F.dtBis.MinDate) = False Then
                gueltigx4F.opt1.Enabled = False
                gueltigx4F.opt2.Enabled = False
                gueltigx4F.opt3.Enabled = False
                gueltigx4F.numTage.Enabled = False
            End If
        Else
            'now
            gueltigx4F.dtBis.MinDate = Now()
            Dim dt1 As Date = DateAdd(DateInterval.Minute, 60, Now())
            If dt1 < gueltigx4F.dtBis.MaxDate Then gueltigx4F.dtBis.MinDate = dt1
        End If

        Dim dlgResult As System.Windows.Forms.DialogResult = gueltigx4F.ShowDialog()
        DoEvents(False)
        If dlgResult = Windows.Forms.DialogResult.OK Then GUbis19 = DateToDateTimeDB(gueltigx4F.dtBis.Value)
        gueltigx4F.Unload()
        gueltigx4F = Nothing
        If dlgResult = Windows.Forms.DialogResult.OK Then Return True
X1:
        Return False
Err_Renamed:
        Display_ErrMsg(Err(), "DEVICE2", "SelectStammValidTo", GUbis19, False)
        Resume X1
    End Function

    Private Function SelectStammForReplace(ByRef StammNr As Integer) As Boolean
        ' An earlier instance is unloaded so Tag and filter apply to a fresh form.
        If searchstammF_loaded Then searchstammF.Unload()
        Dim Selected As Boolean
        With searchstammF
            .Tag = "singleselect"
            ' Only unlocked Hitag-S (0C) records with ST_S2 = -1 (intelligent mode) and a set
            ' ST_T1 can be chosen.
            .SearchFilter = "TransponderTyp='0C' and gesperrt=0 and ST_S2=-1 and not (ST_T1 is null)"
            .SearchFilterInfo = "[@] Hitag-S"
            Dim Found As System.Windows.Forms.DialogResult = .ShowDialog
            pause(100)
            If Found = Windows.Forms.DialogResult.OK Then
                Dim ItemData As String = .lstFound.ItemData(.lstFound.ListIndex)
                ' ItemData must be 8 characters long, and its first 6 are the StammNr.
                If Len(ItemData) = 8 Then
                    StammNr = valI(Mid(ItemData, 1, 6), False)
                    Selected = True
                End If
            End If
        End With
        searchstammF.Unload()
        Return Selected
    End Function

    ''' <summary>
    ''' Moves Stamm StammNr to the new transponder tTyp2.tSNrX inside one transaction. Either a
    ''' locked copy of the record keeps the old transponder, or only a history entry records it. The
    ''' old transponder is then blacklisted or looked up, journalled and announced online. Any
    ''' failure rolls everything back.
    ''' </summary>
    Private Function ReplaceTransponder(ByVal StammNr As Integer,
                                        ByVal tTyp2 As String, ByVal tSNrX As String, ByVal KartenBezNft As String,
                                        ByVal CreateLockedCopy As Boolean, ByVal WriteToBlacklist As Boolean) As Boolean
        ' Pending work is committed first, so the Rollback at false1 affects only this
        ' replacement.
        If Commit() = False Then Exit Function

        Dim TblName As String = "quadalin.Stamms"
        Dim FldNames As String = "StammTyp,TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,Feld1,Feld2,Feld3,Gueltig_von,Gueltig_bis,ST_S1,ST_S2,ST_I1,ST_I2,ST_T1,ST_T2,Bemerkung,MandantNr"
        Dim Where As String = WhereStammNr(StammNr)

        Dim ReplacedStammTyp As String
        Dim ReplacedTyp As String
        Dim ReplacedSNr As String
        Dim ReplacedAK2 As String '= TYP+SN
        Dim ReplacedKartenNr As String
        Dim ReplacedName As String
        Dim ReplacedVorname As String
        Dim ReplacedNameVorname As String
        Dim ReplacedF1, ReplacedF2, ReplacedF3 As String
        Dim ReplacedGueltig1, ReplacedGueltig2 As String
        Dim ReplacedS1, ReplacedS2 As Integer
        Dim ReplacedUserCode, ReplacedUserPIN, ReplacedT1, ReplacedT2 As String
        Dim EignerDesc As String
        Dim AKnew As String
        Dim ReplacedBemerkung As String
        Dim NewStammNr As Integer
        Dim IsBlacklisted As Boolean
        Dim BlacklistDbError As Boolean
        Dim ZuFlag As Boolean
        Dim logmit As String
        Dim SqlStmt As String

        Dim MaxCount As Integer = 19
        Dim LastRec As Integer = 1
        Dim DbError As Boolean
        Dim StammFelder1(LastRec, MaxCount) As String
        Dim Count As Integer
        If ReadXRowsXFields(TblName, FldNames, Where, "", MaxCount, LastRec, StammFelder1, 0, Count, DbError, 0, 0) = False Then Return False
        If Count = 0 Then Return False

        ReplacedStammTyp = StammFelder1(1, 1)
        ReplacedTyp = StammFelder1(1, 2)
        ReplacedSNr = StammFelder1(1, 3)
        ReplacedAK2 = ReplacedTyp & ReplacedSNr
        ReplacedKartenNr = StammFelder1(1, 4)
        ReplacedName = StammFelder1(1, 5)
        ReplacedVorname = StammFelder1(1, 6)
        ReplacedNameVorname = NameVorname(ReplacedName, ReplacedVorname)
        ReplacedF1 = StammFelder1(1, 7)
        ReplacedF2 = StammFelder1(1, 8)
        ReplacedF3 = StammFelder1(1, 9)
        'gültig_von
        ReplacedGueltig1 = Mid(StammFelder1(1, 10), 1, 19)
        'gültig_bis
        ReplacedGueltig2 = Mid(StammFelder1(1, 11), 1, 19)
        ReplacedS1 = valI(StammFelder1(1, 12), False)
        ReplacedS2 = valI(StammFelder1(1, 13), False)

        ' Empty fields become SQL literals because they are pasted into the update statement as
        ' they stand: "0" for ST_I1, "null" for ST_I2, ST_T1 and ST_T2.
        If StammFelder1(1, 14) = "" Then ReplacedUserCode = "0" Else ReplacedUserCode = StammFelder1(1, 14)
        If StammFelder1(1, 15) = "" Then ReplacedUserPIN = "null" Else ReplacedUserPIN = StammFelder1(1, 15)

        If StammFelder1(1, 16) = "" Then
            ReplacedT1 = "null"
        Else
            ReplacedT1 = Mid(StammFelder1(1, 16), 1, 19)
        End If

        If StammFelder1(1, 17) = "" Then
            ReplacedT2 = "null"
        Else
            ReplacedT2 = Mid(StammFelder1(1, 17), 1, 19)
        End If

        'Bemerkung
        EignerDesc = DateTimeDbToGr(DateTimeToDB()) & " : " & Format2(LG(1380), bediener) & vbLf
        ' The new note goes in front of the existing remark and the result is cut to 400
        ' characters. LG(1380) marks the record that gets the new transponder, LG(1378) the locked
        ' copy.
        ReplacedBemerkung = StringMaxChars(EignerDesc & StammFelder1(1, 18), 400)
        EignerDesc = DateTimeDbToGr(DateTimeToDB()) & " : " & Format2(LG(1378), bediener) & vbLf
        AKnew = StringMaxChars(EignerDesc & StammFelder1(1, 18), 400)

        Dim MandantNr As Integer = valI(StammFelder1(1, 19), False)

        ' The dummy record is inserted first. Then the original record, with Where still on
        ' StammNr, gets the new transponder. Then the dummy takes over the old transponder with
        ' gesperrt=1, the old dates and the old ST fields. StammNr keeps its person and the old
        ' transponder ends up on NewStammNr.
        If CreateLockedCopy Then
            If Insert_Stamm_Dummy(ReplacedS1, ReplacedStammTyp, "FF", "", ReplacedName, ReplacedVorname, ReplacedF1, ReplacedF2, ReplacedF3, "", bediener, MandantNr, NewStammNr, False) = False Then GoTo false1

            EignerDesc = "TransponderTyp=" & AddHk(tTyp2)
            EignerDesc &= ",TransponderSNr=" & AddHk(tSNrX)
            EignerDesc &= ",KartenNr=" & EncloseOrNull(KartenBezNft)
            ' ST_I2 keeps the replaced serial as an integer. HitagSTrsProg later clears it on any
            ' record whose ST_I2 equals a serial being programmed.
            EignerDesc &= ",ST_I2=" & valHexStrI(ReplacedSNr)
            EignerDesc &= ",Bemerkung=" & AddHk(ReplacedBemerkung)
            EignerDesc &= ",LetzteAenderung_am=now(*)"
            EignerDesc &= ",LetzteAenderung_von=" & AddHk(bediener)
            SqlStmt = using2S("update # set # ", "quadalin.Stamms", EignerDesc) & Where
            logmit = KartenName50(StammNr, ReplacedKartenNr, ReplacedNameVorname) & " : "
            EignerDesc = using2S(" # -> #", ReplacedTyp & "." & ReplacedSNr, tTyp2 & "." & tSNrX)
            logmit = AddByComma(logmit, Format2(LG(1378), EignerDesc))
            If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", logmit, SqlStmt, 0, DbError, bediener, MandantNr, False) = False Then GoTo false1

            'Lock older item
            EignerDesc = "TransponderTyp=" & AddHk(ReplacedTyp)
            EignerDesc &= ",TransponderSNr=" & AddHk(ReplacedSNr)
            EignerDesc &= ",gesperrt=1"
            EignerDesc &= ",Gueltig_von = " & Convert_DateTime(ReplacedGueltig1)
            EignerDesc &= ",Gueltig_bis = " & Convert_DateTime(ReplacedGueltig2)
            EignerDesc &= ",ST_S1=" & ReplacedS1
            EignerDesc &= ",ST_S2=" & ReplacedS2
            EignerDesc &= ",ST_I1=" & ReplacedUserCode
            EignerDesc &= ",ST_I2=" & ReplacedUserPIN
            EignerDesc &= ",ST_T1=" & Convert_DateTime(ReplacedT1)
            EignerDesc &= ",ST_T2=" & Convert_DateTime(ReplacedT2)
            EignerDesc &= ",Bemerkung=" & AddHk(AKnew)
            ' From here Where points to the locked copy, not to StammNr.
            Where = WhereStammNr(NewStammNr)
            SqlStmt = using2S("update # set # ", "quadalin.Stamms", EignerDesc) & Where
            logmit = KartenName50(NewStammNr, ReplacedKartenNr, ReplacedNameVorname) & " : "
            logmit = AddByComma(logmit, using1I(LG(589), 1))
            If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", logmit, SqlStmt, 0, DbError, bediener, MandantNr, False) = False Then GoTo false1

            EignerDesc = StringMaxChars("[" & CheckSql(LG(1379), True) & "] " & ReplacedName, 40)
            If Write_StammHistory(ReplacedAK2, "", EignerDesc, ReplacedVorname, NewStammNr, ReplacedStammTyp, 0, bediener, MandantNr, False) = False Then GoTo false1

        Else
            Dim HistKartenNr As String = ReplacedTyp & "." & ReplacedSNr & " " & AddHdLR(CheckSql(LG(1379), True))
            Dim HistName As String = "(" & StringMaxChars(ReplacedNameVorname, 38) & ")"
            If Write_StammHistory(ReplacedAK2, "", HistKartenNr, HistName, 0, ReplacedStammTyp, 0, bediener, MandantNr, False) = False Then GoTo false1

            EignerDesc = "TransponderTyp=" & AddHk(tTyp2)
            EignerDesc &= ",TransponderSNr=" & AddHk(tSNrX)
            EignerDesc &= ",KartenNr=" & EncloseOrNull(KartenBezNft)
            EignerDesc &= ",ST_I2=" & valHexStrI(ReplacedSNr)
            EignerDesc &= ",Bemerkung=" & AddHk(ReplacedBemerkung)
            EignerDesc &= ",LetzteAenderung_am=now(*)"
            EignerDesc &= ",LetzteAenderung_von=" & AddHk(bediener)
            SqlStmt = using2S("update # set # ", "quadalin.Stamms", EignerDesc) & Where
            logmit = KartenName50(StammNr, ReplacedKartenNr, ReplacedNameVorname) & " : "
            EignerDesc = using2S("# -> #", ReplacedTyp & "." & ReplacedSNr, tTyp2 & "." & tSNrX)
            logmit = AddByComma(logmit, Format2(LG(1378), EignerDesc))
            If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", logmit, SqlStmt, 0, DbError, bediener, MandantNr, False) = False Then GoTo false1

        End If

        If Write_StammHistory_X(StammNr, bediener, False) = False Then GoTo false1

        ' IsBlacklisted comes from the write when blacklisting, otherwise from a lookup; in both
        ' cases the journal entry mentions it.
        If WriteToBlacklist Then
            If Write_StammBlacklisted(ReplacedAK2, ReplacedS2, 0, ReplacedNameVorname, ReplacedT1, ReplacedT2, True, IsBlacklisted, bediener, MandantNr, False) = False Then GoTo false1
            ZuFlag = Not IsBlacklisted
            EignerDesc = using1S(LG(1419), LG(70))
        Else
            EignerDesc = using1S(LG(1419), LG(1420))
            IsBlacklisted = Get_StammBlacklisted(ReplacedAK2, BlacklistDbError)
            If BlacklistDbError Then GoTo false1
        End If
        If IsBlacklisted Then EignerDesc = Format2(EignerDesc, LG(1421) & "!")

        If CreateLockedCopy Then
            logmit = KartenName50(NewStammNr, ReplacedKartenNr, ReplacedNameVorname) & " : "
        Else
            logmit = KartenName50(StammNr, ReplacedKartenNr, ReplacedNameVorname) & " : "
            logmit = Format2(logmit, ReplacedTyp & "." & ReplacedSNr) & " : "
        End If

        logmit = AddByComma(logmit, EignerDesc)
        If Write_Journal("O", TBL_STAMMSATZ, "", logmit, bediener, MandantNr, False) = False Then GoTo false1
        EignerDesc = ReplacedAK2 & StringMaxChars(ReplacedNameVorname, 20)
        ' A failure of "DS" or "ZU" rolls back the database changes of this replacement.
        If Send_OnlineCmd("DS", 0, 0, EignerDesc, False, 0, False) = False Then GoTo false1

        ZuFlag = False
        If Send_OnlineCmd("ZU", 0, StammNr, "0", False, 0, ZuFlag) = False Then GoTo false1
        If Commit() = False Then GoTo false1

        Return True

false1:
        Rollback()
        Return False

    End Function

    ''' <summary>
    ''' Programs a Hitag-S transponder (type 0C) on the first tagged programming device (type 33, 35
    ''' or 24). It checks the Stamm and lets the user shorten the validity. It then writes header,
    ''' user code and object password, plus the group and single ID blocks in intelligent mode, and
    ''' updates blacklist and Stamm fields. It runs only in indexed or intelligent transponder mode.
    ''' </summary>
    Sub HitagSTrsProg(ByVal DeviceNr As Integer)
        Dim dAnz As Integer
        Dim StammNr As Integer
        Dim FoundStammNr As Integer
        Dim MandantNr As Integer
        Dim iGID, iSID As Integer
        Dim OtherStammNr As Integer
        Dim SilentMode, TagFlag, dbCheck, ResetNextCall, MandantChecked As Boolean
        Dim IndexNr_Insert, BlacklistDeleted, DbError2, DoReplace, CreateLockedCopy, WriteToBlacklist As Boolean
        Dim IsHitagS24, BlockProg As Boolean
        Dim DOMTrs2 As GenTrsData.DOMTransponder
        Dim aD As AES128
        Dim GIDArray(,), SIDArray(,), SIDFArray(,) As Integer
        Dim fRow() As Integer
        Dim cmd1x(15) As String
        Dim cmd20(19) As Byte
        Dim UserCode16(15) As Byte
        Dim UserCode4x(3) As Byte
        Dim UserCode4(3) As Byte
        Dim cmd, msg, fRetData, xAK1, UserCode8, AuthMode, TrsDesc, ReplacedTyp, ReplacedSNr As String
        Dim StammInfo1, KartenNr, StammName, KartenDesc, TblName, FldName, Where, ValidityStamp1 As String
        Dim xGueltig2, xGueltig4, ret, HandheldNr, fName, SqlStmt As String
        Dim BlacklistDate As String = ""
        Dim Header32 As String
        Dim HitagBlockHead As String = ""
        Dim NewKartenNr As String = ""
        Dim HitagBlockData As String = ""
        Dim GU1, GU2 As Double
        Dim idx, rowIdx, iLy, iTx, fSize, BlockCount, IfAuftragNr, dAnzGruppenId, dAnzSingleId, iSIDF, slot, tz As Integer
        Dim ok As Boolean
        Dim SFunc As Byte
        Dim C7, C8 As String
        Dim ExtensionParticipation As Boolean
        Dim kTr2(,) As Byte
        Dim kTr3(,,) As Byte

        If PRO_TRSMODE_INDIZIERT = False AndAlso PRO_TRSMODE_INTELLIGENT = False Then
            BeepZ()
            Exit Sub
        End If

        Get_TaggedDevices(DeviceNr, dAnz, SilentMode, TagFlag, dbCheck, False)
        If dbCheck Or dAnz = 0 Then Exit Sub

        With xdevice(1)
            Select Case .DeviceTyp.Value
                Case "33", "35"
                    BlockProg = .DeviceTyp.Value <> "33"

                Case "24"
                    IsHitagS24 = True
                    BlockProg = True

                Case Else
                    BeepZ()
                    Exit Sub
            End Select

            ' Block programming (35 and 24) sends all blocks in one or two writes instead of one
            ' Z8 per block; the ini key HitagSBlockProg = "1" turns it off. In debug mode any
            ' other value is rewritten as "0".
            If BlockProg Then
                fName = SearchIniString(ELS5_Inifile, "Settings", "HitagSBlockProg", "")
                If fName = "1" Then
                    BlockProg = False
                ElseIf DO_DEBUGMODE Then
                    WriteIniString(ELS5_Inifile, "Settings", "HitagSBlockProg", "0")
                End If
            End If

            'Get transponder info
            Do
                cmd = "S"
                fRetData = ""
                For idx = 1 To 2
                    If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, 0, 2, SilentMode, fRetData) = False Then Exit Sub
                Next

                If IsHitagS24 Then
                    If fRetData = "<NODATA>" Then
                        MsgBox1(LG(1387), MsgBoxStyle.Information, "")
                        Exit Sub
                    End If
                    ' The 24 device answers with 124 characters, which are folded into the
                    ' 16-character layout. That layout is "00FF", the first 10 characters (type
                    ' and serial), then "01" when characters 17–18 are "A0", else "00".
                    If fRetData.Length = 124 Then
                        fName = "00FF" & Mid(fRetData, 1, 10)
                        If Mid(fRetData, 17, 2) = "A0" Then fName &= "01" Else fName &= "00"
                        fRetData = fName
                    End If
                End If
                If Len(fRetData) = 16 Then Exit Do
                If ResetNextCall Then
                    msg = LG(1387)
                    MsgBox1(msg, MsgBoxStyle.Information, "")
                    Exit Sub
                End If
                msg = Format2(LG(1386), STAMM1.xTransponderDesc(6))
                If MsgBox1(msg, MsgBoxStyle.Information Or MsgBoxStyle.OkCancel, "") = MsgBoxResult.Cancel Then Exit Sub
                ResetNextCall = True
            Loop
            xAK1 = Mid(fRetData, 5, 2)
            UserCode8 = Mid(fRetData, 7, 8)
            AuthMode = Mid(fRetData, 15, 2)

            If xAK1 <> "0C" Then
                Select Case xAK1
                    Case "00" : TrsDesc = STAMM1.xTransponderDesc(1)
                    Case "01" : TrsDesc = STAMM1.xTransponderDesc(2)
                    Case "02" : TrsDesc = STAMM1.xTransponderDesc(3)
                    Case "03" : TrsDesc = STAMM1.xTransponderDesc(4)
                    Case "2A" : TrsDesc = STAMM1.xTransponderDesc(7)
                    Case "2B" : TrsDesc = STAMM1.xTransponderDesc(8)
                    Case Else
                        msg = using2S("<Unknown transponder: '#.#'>", xAK1, UserCode8)
                        MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                        Exit Sub
                End Select
                msg = Format2(LG(1262), using1S(LG(188), AddHk(TrsDesc)))
                MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If

            ' Only a transponder in authentication mode "01" is programmed.
            If AuthMode <> hex0(1, 2) Then
                TrsDesc = "Transponder not in authentication mode"
                msg = Format2(LG(1262), TrsDesc)
                MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If

            If IsHitagS24 Then MIFARE1.Hitag_Typ2_SerialNo14 = xAK1 & UserCode8 & StringS("0", 6)

            StammInfo1 = ""
            KartenNr = ""
            StammName = ""
            ReplacedTyp = ""
            ReplacedSNr = ""
            If Get_StammInfo("", AddHk(xAK1), AddHk(UserCode8), StammNr, StammInfo1, KartenNr, StammName, MandantChecked, MandantNr) Then
                If mandant.MandantSelected AndAlso MandantNr <> mandant.MandantNr Then
                    Dim TrsText As String = xAK1 & "." & UserCode8
                    KartenDesc = Get_KartenName50(StammNr)
                    If MandantNr = 0 Then
                        ok = Check_MandantenStamm(StammNr, MandantNr, mandant.MandantNr, dbCheck)
                        If dbCheck Then Exit Sub
                        If ok Then
                            msg = using2S(LG(1106), TrsText, KartenDesc)
                            MsgBox1(msg, MsgBoxStyle.Information, "")
                        Else
                            msg = "(" & using2S(LG(1106), TrsText, KartenDesc) & ")" & vbCrLf
                            msg = msg & vbCrLf & using1I(LG(874), mandant.MandantNr) & " " & LG(321)
                            msg = msg & vbCrLf & LG(1262) 'Programmierung abgebrochen!
                            MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                            Exit Sub
                        End If
                    Else
                        msg = using2S(LG(304), TrsText, KartenDesc)
                        msg = msg & vbCrLf & LG(1262) 'Programmierung abgebrochen!
                        MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                        Exit Sub
                    End If
                End If
            Else
                ' LastSqlError tells a database failure apart from a transponder that is simply
                ' unknown.
                If LastSqlError <> 0 Then Exit Sub
                msg = using1S(LG(1293), xAK1 & "." & UserCode8)
                ' An unknown transponder can take over an existing Stamm only in intelligent mode.
                ' The user picks the Stamm, and the old transponder is always blacklisted. Yes on
                ' the second question also keeps a locked copy of the old record.
                If PRO_TRSMODE_INTELLIGENT = False Then
                    MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                    Exit Sub
                End If
                'check blacklist
                TblName = "quadalin.Stamm_Blacklist"
                FldName = "DeInitialisiert"
                Where = "where TransponderTypSNr=" & AddHk(xAK1 & UserCode8)
                fName = Get_Field(TblName, FldName, Where, dbCheck, False)
                If dbCheck Then Exit Sub
                If fName <> "" Then
                    If fName = "0" Then
                        msg = Format2(msg & vbCrLf, LG(1393))
                    ElseIf fName = "1" Then
                        msg = Format2(msg & vbCrLf, LG(1394))
                    End If
                End If
                msg = msg & vbCrLf & StringS("_", 92) & Space(10) & vbCrLf & vbCrLf
                msg = msg & LG(1395) & vbCrLf
                msg = Format2(msg, LG(1396))
                If MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Ok OrElse SelectStammForReplace(StammNr) = False Then Exit Sub
                cmd = "Y"
                fSize = 8
                Dim LfdNrData As String = ""
                ' Build_DOM_LfdNr turns the "Y" reply into the new KartenNr.
                If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, LfdNrData) = False Then Exit Sub
                NewKartenNr = Build_DOM_LfdNr(LfdNrData)
                ReplacedTyp = Get_TransponderTyp(StammNr, dbCheck)
                If dbCheck Then Exit Sub
                ReplacedSNr = Get_TransponderSNr(StammNr, dbCheck)
                If dbCheck Then Exit Sub
                If Get_StammInfo("", AddHk(ReplacedTyp), AddHk(ReplacedSNr), FoundStammNr, StammInfo1, KartenNr, StammName, MandantChecked, MandantNr) = False Then
                    If LastSqlError <> 0 Then Exit Sub
                    msg = using1I(LG(518), StammNr)
                    MsgBoxDbg(msg, MsgBoxStyle.Exclamation, "")
                    Exit Sub
                End If
                msg = LG(1397) & vbCrLf
                msg = Format2(msg, LG(1398))
                Dim Answer As MsgBoxResult = MsgBox1(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, "")
                If Answer = MsgBoxResult.Cancel Then Exit Sub
                If Answer = MsgBoxResult.Yes Then CreateLockedCopy = True
                WriteToBlacklist = True
                DoReplace = True
            End If
            KartenDesc = KartenName(StammNr, KartenNr, StammName)

            'Get current transponder state
            TblName = "quadalin.Stamms"
            Where = WhereStammNr(StammNr)
            FldName = "gesperrt"
            idx = Get_Result(TblName, FldName, Where, dbCheck)
            If dbCheck Then Exit Sub
            ' A locked Stamm is never programmed. In intelligent mode without replacement, block 1
            ' of the transponder is overwritten with 32 zeros.
            If idx <> 0 Then
                TrsDesc = using1S(LG(1388), KartenDesc)
                msg = Format2(LG(1262), TrsDesc) 'Programmierung abgebrochen!
                If PRO_TRSMODE_INTELLIGENT And Not DoReplace Then
                    'reset transponder
                    cmd = "Z8"
                    dalvobex.Set_EpromAddr(16, -1)
                    dalvobex.Set_EpromHexBuf(StringS("0", 32))
                    fSize = 1
                    If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then Exit Sub
                    msg = Format2(msg & vbCrLf, LG(1389))
                End If
                MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If

            'Get current transponder gültig_von / bis
            FldName = "Gueltig_von"
            fName = Get_Field(TblName, FldName, Where, dbCheck, False)
            If dbCheck Then Exit Sub
            xGueltig2 = Mid(fName, 1, 19)
            ' Only the first 16 characters are converted, so seconds are dropped from the
            ' transponder dates.
            GU1 = ShortDateTimeDbToDouble(Mid(fName, 1, 16))
            FldName = "Gueltig_bis"
            fName = Get_Field(TblName, FldName, Where, dbCheck, False)
            If dbCheck Then Exit Sub
            xGueltig4 = Mid(fName, 1, 19)

            FldName = "ExtensionParticipation"
            fName = Get_Field(TblName, FldName, Where, dbCheck, False)
            If dbCheck Then Exit Sub
            ExtensionParticipation = fName = "1"

            ' xGueltig4 becomes the end chosen in the dialog, which can only be the stored
            ' Gueltig_bis or earlier. Cancelling stops here, before anything is written to the
            ' transponder.
            If SelectStammValidTo(xGueltig2, xGueltig4, ExtensionParticipation) = False Then Exit Sub
            GU2 = ShortDateTimeDbToDouble(Mid(xGueltig4, 1, 16))

            FldName = "ST_I1"
            idx = Get_Result(TblName, FldName, Where, dbCheck)
            If dbCheck Then Exit Sub
            ' The top byte of ST_I1, as two hex digits, becomes the S function. Example: ST_I1 =
            ' &H1A000000 gives "1A".
            fName = hex0(idx, 8)
            ValidityStamp1 = Mid(fName, 1, 2)

            ' In a replacement the user code is the replaced transponder's serial. Otherwise it
            ' comes from ST_I2, where 0 is turned into -1 before formatting.
            If DoReplace Then
                UserCode4(0) = valHexStrB(Mid(ReplacedSNr, 1, 2))
                UserCode4(1) = valHexStrB(Mid(ReplacedSNr, 3, 2))
                UserCode4(2) = valHexStrB(Mid(ReplacedSNr, 5, 2))
                UserCode4(3) = valHexStrB(Mid(ReplacedSNr, 7, 2))
            Else
                FldName = "ST_I2"
                idx = Get_Result(TblName, FldName, Where, dbCheck)
                If dbCheck Then Exit Sub
                If idx = 0 Then idx = -1
                fName = hex0(idx, 8) 'UserPIN
                UserCode4(0) = valHexStrB(Mid(fName, 1, 2))
                UserCode4(1) = valHexStrB(Mid(fName, 3, 2))
                UserCode4(2) = valHexStrB(Mid(fName, 5, 2))
                UserCode4(3) = valHexStrB(Mid(fName, 7, 2))
            End If

            IfAuftragNr = Get_StammIndexNr(StammNr, dbCheck)
            If dbCheck Then Exit Sub

            ' -2 asks for a new index number. Intelligent mode keeps only -1 and forces anything
            ' else to -2. Indexed mode forces values outside 0..31999 to -2.
            If IfAuftragNr <> -2 Then
                If PRO_TRSMODE_INTELLIGENT Then
                    If IfAuftragNr <> -1 Then IfAuftragNr = -2
                ElseIf PRO_TRSMODE_INDIZIERT Then
                    If IfAuftragNr < 0 Or IfAuftragNr > 31999 Then IfAuftragNr = -2
                End If
            End If

            ' Pending work is committed here, so the Rollback calls below reach only the
            ' index-number update made after this point.
            If Commit() = False Then Exit Sub
            DOMTrs2 = New GenTrsData.DOMTransponder
            ret = ""
            With DOMTrs2
                If .SetHeaderVersion(0) <> 1 Then ret = "SetHeaderVersion(0)" : GoTo false1
                If .SetIntelliConfig(PRO_TRSCONFIG) <> 1 Then ret = using1I("SetIntelliConfig(#)", PRO_TRSCONFIG) : GoTo false1
                If .SetTZLimiter(0) <> 1 Then ret = "SetTZLimiter(0)" : GoTo false1

                'transponder number
                UserCode4x(0) = valHexStrB(Mid(UserCode8, 1, 2))
                UserCode4x(1) = valHexStrB(Mid(UserCode8, 3, 2))
                UserCode4x(2) = valHexStrB(Mid(UserCode8, 5, 2))
                UserCode4x(3) = valHexStrB(Mid(UserCode8, 7, 2))
                .SetTransponder(UserCode4x)

                If .SetAuthMode(1) <> 1 Then ret = "SetAuthMode(1)" : GoTo false1

                'S-Funktion
                SFunc = valHexStrB(ValidityStamp1)
                If .SetSFunction(SFunc) <> 1 Then ret = using1S("SetSFunction(0x#)", ValidityStamp1) : GoTo false1

                'valid from
                Dim DOMDate5(4) As Byte
                dalvobex.PRO_Insert_Gueltig(GU1, True, 0, DOMDate5)
                If .SetValidFrom(DOMDate5(0), DOMDate5(1), DOMDate5(2), DOMDate5(3), DOMDate5(4)) <> 1 Then ret = using1S("SetValidFrom(#)", GU1) : GoTo false1

                'valid to
                dalvobex.PRO_Insert_Gueltig(GU2, False, 0, DOMDate5)
                If .SetValidTo(DOMDate5(0), DOMDate5(1), DOMDate5(2), DOMDate5(3), DOMDate5(4)) <> 1 Then ret = using1S("SetValidTo(#)", GU2) : GoTo false1
                ' The two two-digit fields at characters 12–13 and 15–16 of xGueltig4 take
                ' DOMDate5(3) and DOMDate5(4) as PRO_Insert_Gueltig returned them. The end later
                ' passed to Update_Stamm_T1T2 then matches the one written to the transponder.
                Mid(xGueltig4, 12, 2) = str0(DOMDate5(3), 2)
                Mid(xGueltig4, 15, 2) = str0(DOMDate5(4), 2)

                'Anlagennummer
                fName = str0(ANLAGEN_NR, 6)
                Dim fAnlNr(2) As Byte
                fAnlNr(0) = valHexStrB(Mid(fName, 1, 2))
                fAnlNr(1) = valHexStrB(Mid(fName, 3, 2))
                fAnlNr(2) = valHexStrB(Mid(fName, 5, 2))
                If .SetObjectID(fAnlNr) <> 1 Then ret = using1S("SetObjectID(0x#)", fName) : GoTo false1

                'index number
                If IfAuftragNr = -2 Then
                    If PRO_TRSMODE_INDIZIERT Then
                        IfAuftragNr = Get_NextFreeStammIndexNr(False, dbCheck)
                        If dbCheck Then Exit Sub
                        If IfAuftragNr = -1 Then
                            fName = using1I(LG(1390), 32000)
                            msg = Format2(LG(1262), fName)
                            MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                            Exit Sub
                        End If
                    Else 'PRO_TRSMODE_INTELLIGENT
                        IfAuftragNr = -1
                    End If
                    IndexNr_Insert = True
                End If

                Dim fStNr(1) As Byte
                fName = hex0(MaxI(0, IfAuftragNr), 4)
                fStNr(0) = valHexStrB(Mid(fName, 1, 2))
                fStNr(1) = valHexStrB(Mid(fName, 3, 2))
                If .SetIndexedID(fStNr) <> 1 Then ret = using1S("SetIndexedID(0x#)", fName) : GoTo false1

                If .CreateDomHeaderFromTransponder(UserCode16) <> 1 Then ret = "CreateDomHeaderFromTransponder()" : GoTo false1

                ' This AES128 instance also encrypts every group and single block below with the
                ' same ProKey.
                aD = New AES128
                aD.Encrypt4(UserCode16, aD.ProKey(False), 10)
                fName = ""
                For idx = 0 To 15 : fName &= hex0(UserCode16(idx), 2) : Next
                cmd1x(1) = fName
                Header32 = fName
                ' In intelligent mode block 1 is first written as 32 zeros, and the real Header32
                ' is written only after all other blocks. A transponder whose programming breaks
                ' off midway is left with a zero header. Indexed mode writes the real header here.
                If PRO_TRSMODE_INTELLIGENT Then fName = StringS("0", 32)
            End With

            cmd = "Z8"
            dalvobex.Set_EpromAddr(16, -1)
            dalvobex.Set_EpromHexBuf(fName)
            fSize = 1
            If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then
                ' Rollback is called only when a new index number was taken in indexed mode.
                If Not (PRO_TRSMODE_INDIZIERT And IndexNr_Insert) Then Exit Sub
                Rollback()
                Exit Sub
            End If

            If IndexNr_Insert Then
                fName = Get_KartenName50(StammNr) & " : " & LG(1376)
                ' Index numbers are shown one-based, so IfAuftragNr 0 appears as 1.
                If PRO_TRSMODE_INDIZIERT Then fName = Format2(fName, using1I(LG(1374), IfAuftragNr + 1))
                If Update_StammFeldX(StammNr, "ST_S2", IfAuftragNr, fName, bediener, False) = False Then
                    Rollback()
                    Exit Sub
                End If
                If Commit() = False Then Exit Sub
            End If

            If PRO_TRSMODE_INDIZIERT Then
                'STORE A1 PASSWORD (OBJECT_PWD)
                cmd = "Z"
                dalvobex.Set_EpromAddr(4, -1)
                fName = hex0(OBJECT_PWD, 8)
                dalvobex.Set_EpromHexBuf(fName)
                fSize = 11
                If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then Exit Sub
                ReDim SIDFArray(0, 0)

            Else 'PRO_TRSMODE_INTELLIGENT
                PRO_CheckGroupIDs(dbCheck)
                If dbCheck Then Exit Sub

                If IsHitagS24 Then
                    If BlockProg Then
                        cmd = "Y"
                        fSize = 8
                        Dim HeadData As String = ""
                        If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, HeadData) = False Then Exit Sub
                        HitagBlockHead = Mid(HeadData, 3)
                    End If
                End If

                'STORE USER CODE AND A1 PASSWORD (OBJECT_PWD)
                cmd = "Z"
                dalvobex.Set_EpromAddr(4, -1)
                fName = hex0(UserCode4(0), 2) & hex0(UserCode4(1), 2) & hex0(UserCode4(2), 2) & hex0(UserCode4(3), 2)
                dalvobex.Set_EpromHexBuf(fName)
                fSize = 9
                If IsHitagS24 AndAlso BlockProg Then
                    HitagBlockHead &= fName
                ElseIf Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then
                    Exit Sub
                End If
                fName = hex0(UserCode4(0) Xor 255, 2) & hex0(UserCode4(1) Xor 255, 2) & hex0(UserCode4(2) Xor 255, 2) & hex0(UserCode4(3) Xor 255, 2)
                dalvobex.Set_EpromHexBuf(fName)
                fSize = 10
                If IsHitagS24 AndAlso BlockProg Then
                    HitagBlockHead &= fName
                ElseIf Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then
                    Exit Sub
                End If
                fName = hex0(OBJECT_PWD, 8)
                dalvobex.Set_EpromHexBuf(fName)
                fSize = 11
                If IsHitagS24 AndAlso BlockProg Then
                    HitagBlockHead &= fName
                ElseIf Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then
                    Exit Sub
                End If
                cmd1x(2) = fName

                ' The replacement is carried out only now, after the head blocks were written.
                ' ReplaceTransponder rolls back its own changes when it fails.
                If DoReplace Then
                    If ReplaceTransponder(StammNr, xAK1, UserCode8, NewKartenNr, CreateLockedCopy, WriteToBlacklist) = False Then Exit Sub
                    KartenNr = NewKartenNr
                    KartenDesc = KartenName(StammNr, KartenNr, StammName) 'Update display
                End If

                'STORE TIMEBLOCKS
                dAnzGruppenId = Get_MaxGroupIDs()
                dAnzSingleId = Get_MaxSingleIDs()

                ReDim GIDArray(dAnzGruppenId, 2)
                ReDim SIDArray(dAnzSingleId, 1)
                ReDim SIDFArray(0, 0)

                iSIDF = PRO_GetDeviceRechte(StammNr, dAnzGruppenId, dAnzSingleId, GIDArray, SIDArray, SIDFArray, iGID, iSID, dbCheck, Nothing)
                If dbCheck Then Exit Sub
                fSize = 3
                If dAnzGruppenId <> 0 Then
                    BlockCount = dAnzGruppenId \ 20
                    ReDim kTr2(BlockCount, 19)
                    If iGID > 0 Then
                        ReDim fRow(iGID)
                        SortIntegerArray(0, iGID, GIDArray, fRow, False)

                        msg = "BEREICH-ID - ZE" & vbCrLf & StringS("-", 20) & vbCrLf
                        For idx = 1 To iGID
                            rowIdx = fRow(idx)
                            ' Group numbers are 1-based. Slot n - 1 goes to block row (n - 1) \ 20
                            ' + 1, byte (n - 1) Mod 20. Example: group 45 is slot 44, which is row
                            ' 3, byte 4. Each byte holds the time zone and stays 0 for unused
                            ' groups.
                            slot = GIDArray(rowIdx, 0) - 1
                            tz = GIDArray(rowIdx, 2)
                            If DO_DEBUGMODE Then
                                fName = Get_DeviceDesc(GIDArray(rowIdx, 1), dbCheck)
                                If dbCheck Then Exit Sub
                                msg = msg & slot & " - " & Format2(tz, fName) & vbCrLf
                            End If
                            iLy = slot \ 20 + 1
                            iTx = slot Mod 20
                            kTr2(iLy, iTx) = CByte(tz)
                        Next
                        If DO_DEBUGMODE Then MsgBox1(msg, MsgBoxStyle.Information, "DEBUGMODE")
                    End If

                    'STORE GROUPID RIGHTS
                    cmd = "Z8"
                    dalvobex.Set_EpromAddr(16, -1)
                    For iLy = 1 To BlockCount
                        For idx = 0 To 19
                            cmd20(idx) = kTr2(iLy, idx)
                        Next
                        Array.Clear(UserCode16, 0, 16)
                        If DOMTrs2.CreateGroupIDsBlock(cmd20, UserCode16, CByte(fSize), UserCode4x) <> 1 Then
                            ret = using1I("CreateGroupIDsBlock(#)", fSize)
                            GoTo false1
                        End If
                        aD.Encrypt4(UserCode16, aD.ProKey(False), 10)
                        fName = ""
                        For idx = 0 To 15 : fName &= hex0(UserCode16(idx), 2) : Next

                        ' With block programming the encrypted blocks are only collected here and
                        ' written together further down.
                        If BlockProg Then
                            HitagBlockData &= fName
                        Else
                            dalvobex.Set_EpromHexBuf(fName)
                            If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then Exit Sub
                        End If
                        ' Each block's text is kept under its block number for C7 and C8.
                        cmd1x(fSize) = fName
                        fSize += 1
                    Next
                End If

                'STORE SINGLE-IDS
                If dAnzSingleId <> 0 Then
                    BlockCount = dAnzSingleId \ 5
                    ReDim kTr3(BlockCount, 4, 3)
                    For idx = 1 To dAnzSingleId
                        rowIdx = idx - 1
                        iLy = rowIdx \ 5 + 1
                        iTx = rowIdx Mod 5
                        ' Unused single slots are prefilled. The lower half gets time zone 30 with
                        ' ID 00 00 00. The upper half gets time zone 31 with ID 07 FF FF.
                        If idx <= dAnzSingleId \ 2 Then
                            kTr3(iLy, iTx, 0) = 30
                            kTr3(iLy, iTx, 1) = 0
                            kTr3(iLy, iTx, 2) = 0
                            kTr3(iLy, iTx, 3) = 0
                        Else
                            kTr3(iLy, iTx, 0) = 31
                            kTr3(iLy, iTx, 1) = 7
                            kTr3(iLy, iTx, 2) = 255
                            kTr3(iLy, iTx, 3) = 255
                        End If
                    Next
                    If iSID > 0 Then
                        ReDim fRow(iSID)
                        SortIntegerArray(0, iSID, SIDArray, fRow, False)
                        ' Assigned single IDs are placed around the middle, starting at
                        ' dAnzSingleId \ 2 - iSID \ 2 (never below 0). Example: 45 slots and 6 IDs
                        ' start at slot 19 (row 4, position 4) and fill slots 19 to 24. The last
                        ' slot used is at most dAnzSingleId \ 2 + ceiling(iSID / 2) - 1, so the
                        ' IDs never run past the last block.
                        idx = dAnzSingleId \ 2
                        iLy = iSID \ 2
                        rowIdx = MaxI(0, idx - iLy)
                        iLy = rowIdx \ 5 + 1
                        iTx = rowIdx Mod 5
                        msg = "SINGLE-ID - ZE" & vbCrLf & StringS("-", 20) & vbCrLf
                        For idx = 1 To iSID
                            rowIdx = fRow(idx)
                            ' The device number is written as six characters and each pair is read
                            ' as a hex byte; for example device 123 becomes 00 01 23.
                            HandheldNr = str0(SIDArray(rowIdx, 0), 6)
                            tz = SIDArray(rowIdx, 1)
                            If DO_DEBUGMODE Then
                                fName = Get_DeviceDesc(SIDArray(rowIdx, 0), dbCheck)
                                If dbCheck Then Exit Sub
                                msg = msg & "0x" & HandheldNr & " - " & Format2(tz, fName) & vbCrLf
                            End If
                            kTr3(iLy, iTx, 0) = CByte(tz)
                            kTr3(iLy, iTx, 1) = valHexStrB(Mid(HandheldNr, 1, 2))
                            kTr3(iLy, iTx, 2) = valHexStrB(Mid(HandheldNr, 3, 2))
                            kTr3(iLy, iTx, 3) = valHexStrB(Mid(HandheldNr, 5, 2))
                            iTx += 1
                            If iTx > 4 Then
                                iLy += 1
                                iTx = 0
                            End If
                        Next
                        If DO_DEBUGMODE Then MsgBox1(msg, MsgBoxStyle.Information, "DEBUGMODE")
                    End If

                    cmd = "Z8"
                    dalvobex.Set_EpromAddr(16, -1)
                    For iLy = 1 To BlockCount
                        Dim cmd24(4) As GenTrsData.SINGLE_ID
                        For idx = 0 To 4
                            cmd24(idx).ID = New Byte(2) {}
                            cmd24(idx).TZ = kTr3(iLy, idx, 0)
                            cmd24(idx).ID(0) = kTr3(iLy, idx, 1)
                            cmd24(idx).ID(1) = kTr3(iLy, idx, 2)
                            cmd24(idx).ID(2) = kTr3(iLy, idx, 3)
                        Next
                        Array.Clear(UserCode16, 0, 16)
                        If DOMTrs2.CreateSingleIDsBlock(cmd24, UserCode16, CByte(fSize), UserCode4x) <> 1 Then
                            ret = using1I("CreateSingleIDsBlock(#)", fSize)
                            GoTo false1
                        End If
                        aD.Encrypt4(UserCode16, aD.ProKey(False), 10)
                        fName = ""
                        For idx = 0 To 15 : fName &= hex0(UserCode16(idx), 2) : Next

                        If BlockProg Then
                            HitagBlockData &= fName
                        Else
                            dalvobex.Set_EpromHexBuf(fName)
                            If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then Exit Sub
                        End If
                        cmd1x(fSize) = fName
                        fSize += 1
                    Next
                End If

                If IsHitagS24 Then
                    If BlockProg Then
                        cmd = "1³"
                        dalvobex.Set_EpromAddr(&H70, -1)
                        ' Two writes go to &H70. The first carries the head plus the first 6
                        ' blocks (192 characters); the second carries the remaining 7 blocks (224
                        ' characters). 13 blocks of 32 characters make 416, so the two parts
                        ' together carry every block.
                        fName = HitagBlockHead & Mid(HitagBlockData, 1, 192)
                        dalvobex.Set_EpromHexBuf(fName)
                        fSize = 2
                        If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then Exit Sub
                        cmd = "1³"
                        dalvobex.Set_EpromAddr(&H70, -1)
                        fName = Mid(HitagBlockData, 193, 224)
                        dalvobex.Set_EpromHexBuf(fName)
                        fSize = 9
                        If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then Exit Sub
                        ' Clearing BlockProg sends the 24 device through the single Z8 write of
                        ' Header32 below.
                        BlockProg = False
                    End If
                End If

                ' Only 35 with block programming gets here. Header and all 13 blocks go in one
                ' write at &HE0, 32 + 416 characters.
                If BlockProg Then
                    cmd = "1³"
                    dalvobex.Set_EpromAddr(&HE0, -1)
                    fName = Header32 & HitagBlockData
                    dalvobex.Set_EpromHexBuf(fName)
                    fSize = -1
                    If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then Exit Sub
                Else
                    cmd = "Z8"
                    dalvobex.Set_EpromAddr(16, -1)
                    dalvobex.Set_EpromHexBuf(Header32)
                    fSize = 1
                    If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then Exit Sub
                End If

                ' Read back with "S"; a reply of the wrong length counts as failed programming.
                If IsHitagS24 = False Then
                    cmd = "S"
                    fSize = 0
                    For idx = 1 To 2
                        If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then Exit Sub
                    Next
                    If IsHitagS24 Then
                        ok = Len(fRetData) = 124
                    Else
                        ok = Len(fRetData) = 16
                    End If
                    If ok = False Then
                        'Programmierung abgebrochen.
                        msg = LG(267)
                        MsgBox1(msg, MsgBoxStyle.Exclamation, "")
                        Exit Sub
                    End If
                End If

                ' The transponder was just programmed, so any blacklist entry for it is deleted
                ' and withdrawn online with "BL". The user is told after the result message.
                TblName = "quadalin.Stamm_Blacklist"
                FldName = "LetzteAenderung_am"
                Where = "where TransponderTypSNr=" & AddHk(xAK1 & UserCode8)
                fName = Get_Field(TblName, FldName, Where, dbCheck, False)
                If dbCheck Then Exit Sub
                If fName <> "" Then
                    'DELETE FROM BLACKLIST
                    SqlStmt = using1S("delete from # ", TblName) & Where
                    If SQL_ExecDeleteStatement(TblName, "", "", SqlStmt, 0, DbError2, "", -1, True) = False Then Exit Sub
                    Dim logmit As String = KartenName50(StammNr, KartenNr, StammName) & " : "
                    logmit = AddByComma(logmit, using1S(LG(1419), LG(1422)))
                    If Write_Journal("O", TBL_STAMMSATZ, "", logmit, bediener, MandantNr, True) = False Then Exit Sub
                    Dim BlData As String = xAK1 & UserCode8 & StringMaxChars(StammName, 20)
                    If Send_OnlineCmd("BL", 0, 1, BlData, True, 0, False) = False Then Exit Sub
                    BlacklistDate = DateTimeDbToGr(fName)
                    BlacklistDeleted = True
                End If

                ' ST_I2 holds a transponder serial as an integer; ReplaceTransponder stores the
                ' replaced serial there. The first Stamm whose ST_I2 equals the serial just
                ' programmed has ST_I2 cleared, and the user is told at the end.
                TblName = "quadalin.Stamms"
                FldName = "StammNr"
                Where = "where ST_I2=" & valHexStrI(UserCode8)
                fName = Get_Field(TblName, FldName, Where, dbCheck, False)
                If dbCheck Then Exit Sub
                If fName <> "" Then
                    OtherStammNr = valI(fName, False)
                    Where = WhereStammNr(OtherStammNr)
                    SqlStmt = using1S("update # set ST_I2=null ", TblName) & Where
                    If SQL_ExecUpdateStatement(TblName, "", "", SqlStmt, 0, DbError2, "", -1, True) = False Then Exit Sub
                End If

                ' When some rights fit neither as group nor as single ID, the user is warned and
                ' the dates are stored. The final "S", the C7/C8 copy and the success message are
                ' then skipped.
                If iSIDF > 0 Then
                    idx = UBound(SIDFArray, 1)
                    idx -= iSIDF
                    If idx = 1 Then msg = LG(1399) Else msg = using1I(LG(1400), idx)
                    msg = msg & vbCrLf & StringS("_", 40) & vbCrLf & vbCrLf
                    If iSIDF = 1 Then
                        fName = Get_DeviceDesc(SIDFArray(1, 0), dbCheck)
                        If dbCheck Then Exit Sub
                        tz = SIDFArray(1, 1)
                        msg = msg & LG(1401) & vbCrLf
                        msg = Format2(msg, using1S(LG(758), AddHk(fName) & " - " & using1I(LG(142), tz)))
                    Else
                        msg = msg & using1I(LG(1402), iSIDF) & vbCrLf & "("
                        For idx = 1 To iSIDF
                            If idx > 10 Then
                                msg &= ", .........."
                                Exit For
                            End If
                            fName = Get_DeviceDesc(SIDFArray(idx, 0), dbCheck)
                            If dbCheck Then Exit Sub
                            tz = SIDFArray(idx, 1)
                            If idx > 1 Then msg &= "," & vbCrLf
                            msg &= using1S(LG(758), AddHk(fName) & " - " & using1I(LG(142), tz))
                        Next
                        msg &= ")"
                    End If
                    MsgBox1(msg, MsgBoxStyle.Exclamation, "")

                    If Update_Stamm_T1T2(StammNr, "now(*)", xGueltig4, True) Then GoTo ShowBlacklistInfo
                    Exit Sub
                End If

            End If

            If IsHitagS24 = False Then
                cmd = "S"
                fSize = 1
                If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, cmd, fSize, 2, SilentMode, fRetData) = False Then Exit Sub
            End If

            If Update_Stamm_T1T2(StammNr, "now(*)", xGueltig4, True) = False Then Exit Sub
            ' C7 holds the time of programming, 13 spaces and blocks 3 to 8. C8 holds blocks 9 to
            ' 15, so 6 × 32 and 7 × 32 characters. In indexed mode those cmd1x entries stay empty.
            C7 = DateToDateTimeDB(Now()) & StringS(" ", 13)
            For idx = 3 To 8 : C7 &= cmd1x(idx) : Next
            C8 = ""
            For idx = 9 To 15 : C8 &= cmd1x(idx) : Next
            If Update_Stamm_C7C8(StammNr, C7, C8, True) = False Then Exit Sub

            'Programmierung erfolgreich abgeschlossen
            msg = using1S(LG(1405), KartenDesc)
            If PRO_TRSMODE_INDIZIERT Then
                msg = Format2(msg, using1I(LG(1374), IfAuftragNr + 1)) & vbCrLf
            Else
                Dim IdCounts As String = using2I(" [#/#]", iGID, iSID)
                msg = msg & vbCrLf
                ' The upper bound of SIDFArray is the number of rights rows read, or 0 when there
                ' are none.
                idx = UBound(SIDFArray, 1)
                If idx = 1 Then
                    msg = Format2(msg, LG(1406) & IdCounts)
                Else
                    msg = Format2(msg, using1I(LG(1407), idx) & IdCounts)
                End If
                msg = msg & vbCrLf & vbCrLf
            End If
            msg = msg & using1S(LG(1427), DateTimeDbToGr(xGueltig4))
            MsgBox1(msg, MsgBoxStyle.Information, "")

ShowBlacklistInfo:
            If BlacklistDeleted Then
                pause(200)
                If blacklistF_loaded Then
                    blacklistF.Unload()
                    pause(200)
                End If
                msg = using1S(LG(1408), BlacklistDate) & vbCrLf
                msg &= LG(1409) & vbCrLf
                If ELSLINE_ONLINE2 Then msg &= "(" & LG(1467) & ")" & vbCrLf
                msg &= vbCrLf & LG(1410)
                MsgBox1(msg, MsgBoxStyle.Exclamation, "")
            End If

            If OtherStammNr <> 0 Then
                pause(200)
                fName = Get_KartenName(OtherStammNr)
                msg = LG(1411) & vbCrLf
                msg = Format2(msg, fName) & vbCrLf
                msg = msg & LG(1412) & vbCrLf & vbCrLf
                msg &= LG(1413)
                MsgBox1(msg, MsgBoxStyle.Exclamation, "")
            End If

            Send_ITTSync(dbCheck)
            Send_ITTSync_2F(dbCheck)
        End With
        Exit Sub

false1:
        msg = "Error: GenTrsData.DOMTransponder." & ret
        MsgBox1(msg, MsgBoxStyle.Exclamation, "")

    End Sub

    ''' <summary>
    ''' Sorts the Stamm's rights on online reader types into three lists. GroupIDArray holds group
    ''' number, group device and time zone. SingleIDArray holds device and time zone.
    ''' SingleIDFailedArray holds rights that fit in neither. Returns the failed count, or -1 when
    ''' sb collects a conflict message. Returns 0 outside intelligent mode or on an early exit, and
    ''' then gIDs and sIDs keep the values the caller gave them. GroupIDArray and SingleIDArray must
    ''' be at least GroupIDMax and SingleIDMax rows deep; the counters never pass those limits.
    ''' </summary>
    Function PRO_GetDeviceRechte(ByVal StammNr As Integer, ByVal GroupIDMax As Integer,
                                 ByVal SingleIDMax As Integer, ByRef GroupIDArray(,) As Integer,
                                 ByRef SingleIDArray(,) As Integer, ByRef SingleIDFailedArray(,) As Integer,
                                 ByRef gIDs As Integer, ByRef sIDs As Integer, ByRef DbError As Boolean, Optional ByVal sb As System.Text.StringBuilder = Nothing) As Integer

        If PRO_TRSMODE_INTELLIGENT = False Then Exit Function

        Dim TblName, FldNames, Where, Order, Filter As String
        Dim Dev_Rechte(,) As String
        Dim Dev_Rechte2(,) As String
        Dim PartnerNr2(,) As Integer
        Dim PartnerDev As String
        Dim MsgText As String
        Dim Count, NFE, Rights_MaxCount, Rights_MaxCount2 As Integer
        Dim Row, PartnerNrRows, DeviceNr1, ZeitzonenNr1, i, j As Integer
        Dim PartnerNr, GruppenNr, ZeitzonenNr0, NoMatch, ZeitzonenNr2 As Integer
        Dim iGID As Integer
        Dim iSID As Integer
        Dim iSIDF As Integer
        Dim sort0 As Integer
        Dim StammesZeitzonenGleich As Boolean
        Dim dbCheck, dbCheck2 As Boolean

        TblName = "quadalin.VDevice_Rechte"
        ' Reader types that take part in group and single IDs. The same list is written out again
        ' in PRO_AssignGroupID, PRO_CheckTrsConfig_All and PRO_CheckGroupIDs and must stay in step
        ' with this one.
        Filter = "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'"
        Where = using2S("where StammNr=# and DeviceTyp in (#)", StammNr, Filter)
        Count = Get_Count(TblName, Where, 0, DbError)
        If DbError Or Count = 0 Then GoTo X1
        FldNames = "DeviceNr,ZeitzonenNr"
        Order = ""
        NFE = 2 : ReDim Dev_Rechte(Count, NFE)
        If ReadXRowsXFields(TblName, FldNames, Where, Order, NFE, Count, Dev_Rechte, 0, Rights_MaxCount, dbCheck, 0, 0) = False Then
            DbError = True : GoTo X1
        End If

        ' Sized to the number of rights rows read.
        ReDim SingleIDFailedArray(Rights_MaxCount, 1)

        For Row = 1 To Rights_MaxCount

            DeviceNr1 = valI(Dev_Rechte(Row, 1), False)
            ZeitzonenNr1 = valI(Dev_Rechte(Row, 2), False)

            If DeviceNr1 <> 0 Then

                ' Once every group slot is taken, each further right becomes a single ID without
                ' its group device being looked at. Rights read later in row order therefore never
                ' get a group slot.
                If iGID >= GroupIDMax Then
                    If iSID >= SingleIDMax Then
                        iSIDF += 1 : SingleIDFailedArray(iSIDF, 0) = DeviceNr1 : SingleIDFailedArray(iSIDF, 1) = ZeitzonenNr1
                    Else
                        iSID += 1 : SingleIDArray(iSID, 0) = DeviceNr1 : SingleIDArray(iSID, 1) = ZeitzonenNr1
                    End If
                Else

                    TblName = "quadalin.Device_Zuordnung"
                    Where = WhereDeviceNr(DeviceNr1)
                    PartnerNr = Get_Result(TblName, "HandheldNr", Where, DbError)
                    If DbError Then GoTo X1
                    If PartnerNr = 0 Then
                        If iSID >= SingleIDMax Then
                            iSIDF += 1 : SingleIDFailedArray(iSIDF, 0) = DeviceNr1 : SingleIDFailedArray(iSIDF, 1) = ZeitzonenNr1
                        Else
                            iSID += 1 : SingleIDArray(iSID, 0) = DeviceNr1 : SingleIDArray(iSID, 1) = ZeitzonenNr1
                        End If

                    Else
                        TblName = "quadalin.Devices"
                        FldNames = "DX_S4"
                        Where = WhereDeviceNr(PartnerNr)
                        GruppenNr = Get_Result(TblName, FldNames, Where, DbError)
                        If DbError Then GoTo X1

                        ' A group device whose DX_S4 is unset or above the current maximum cannot
                        ' be addressed on the transponder, so the right falls back to a single ID.
                        If GruppenNr < 1 Or GruppenNr > GroupIDMax Then
                            If iSID >= SingleIDMax Then
                                iSIDF += 1 : SingleIDFailedArray(iSIDF, 0) = DeviceNr1 : SingleIDFailedArray(iSIDF, 1) = ZeitzonenNr1
                            Else
                                iSID += 1 : SingleIDArray(iSID, 0) = DeviceNr1 : SingleIDArray(iSID, 1) = ZeitzonenNr1
                            End If

                        Else

                            TblName = "quadalin.VStamms_GpZuordnung"
                            Where = using2I("where StammNr=# and DeviceNr=#", StammNr, PartnerNr)

                            Count = Get_Count(TblName, Where, 0, DbError)
                            If DbError Then GoTo X1
                            If Count = 0 Then
                                ZeitzonenNr2 = 0
                            Else
                                FldNames = "GruppenNr,ZeitzonenNr"
                                Order = "order by GruppenNr"
                                NFE = 2 : ReDim Dev_Rechte2(Count, NFE)
                                If ReadXRowsXFields(TblName, FldNames, Where, Order, NFE, Count, Dev_Rechte2, 0, Rights_MaxCount2, dbCheck2, 0, 0) = False Then
                                    DbError = True : GoTo X1
                                End If
                                ' A Stamm may be tied to a group device through one group only,
                                ' because with more rows the time zone is ambiguous. Without sb a
                                ' message is shown and DbError is set so the caller stops. With sb
                                ' the text goes there and -1 is returned.
                                If Rights_MaxCount2 > 1 Then
                                    'only one group<->device assignment allowed
                                    Dim NoCopy As String = ""
                                    Dim GroupDevDesc As String
                                    For i = 1 To Rights_MaxCount2
                                        Dim GrpNr As Integer = valI(Dev_Rechte2(i, 1), False)
                                        NoCopy = AddByComma(NoCopy, Get_GruppenName50(GrpNr, sort0, DbError))
                                        If DbError Then GoTo X1
                                    Next
                                    GroupDevDesc = Get_DeviceDesc(PartnerNr, DbError)
                                    If DbError Then GoTo X1
                                    If sb Is Nothing Then
                                        MsgText = using1S(LG(1443), AddHk(GroupDevDesc)) & vbCrLf
                                        MsgText = Format2(MsgText, NoCopy) & vbCrLf & vbCrLf
                                        MsgText &= LG(1262) 'Programmierung abgebrochen!
                                        MsgBox1(MsgText, MsgBoxStyle.Exclamation, "")
                                        DbError = True
                                        GoTo X1
                                    End If
                                    MsgText = LG(1262) 'Programmierung abgebrochen!
                                    sb.AppendLine(MsgText)
                                    MsgText = using1S(LG(1443), AddHk(GroupDevDesc))
                                    sb.AppendLine(MsgText)
                                    MsgText = "(" & NoCopy & ")"
                                    sb.AppendLine(MsgText)
                                    Return -1
                                End If
                                ZeitzonenNr2 = valI(Dev_Rechte2(1, 2), False)
                            End If
                            ' Time zone 0 means the Stamm has no group assignment on this group
                            ' device, so the right becomes a single ID.
                            If ZeitzonenNr2 = 0 Then
                                If iSID >= SingleIDMax Then
                                    iSIDF += 1 : SingleIDFailedArray(iSIDF, 0) = DeviceNr1 : SingleIDFailedArray(iSIDF, 1) = ZeitzonenNr1
                                Else
                                    iSID += 1 : SingleIDArray(iSID, 0) = DeviceNr1 : SingleIDArray(iSID, 1) = ZeitzonenNr1
                                End If

                            Else
                                TblName = "quadalin.VDevice_Zuordnung"
                                Where = using2S("where HandheldNr=# and DeviceTyp in (#)", PartnerNr, Filter)
                                Where &= using1I(" and not (DeviceNr=#)", DeviceNr1)
                                Count = Get_Count(TblName, Where, 0, DbError)
                                If DbError Then GoTo X1
                                If Count = 0 Then
                                    If iGID >= GroupIDMax Then
                                        If iSID >= SingleIDMax Then
                                            iSIDF += 1 : SingleIDFailedArray(iSIDF, 0) = DeviceNr1 : SingleIDFailedArray(iSIDF, 1) = ZeitzonenNr1
                                        Else
                                            iSID += 1 : SingleIDArray(iSID, 0) = DeviceNr1 : SingleIDArray(iSID, 1) = ZeitzonenNr1
                                        End If
                                    ElseIf ZeitzonenNr1 = ZeitzonenNr2 Then
                                        iGID += 1
                                        GroupIDArray(iGID, 0) = GruppenNr : GroupIDArray(iGID, 1) = PartnerNr : GroupIDArray(iGID, 2) = ZeitzonenNr2
                                    ElseIf iSID >= SingleIDMax Then
                                        iSIDF += 1 : SingleIDFailedArray(iSIDF, 0) = DeviceNr1 : SingleIDFailedArray(iSIDF, 1) = ZeitzonenNr1
                                    Else
                                        iSID += 1 : SingleIDArray(iSID, 0) = DeviceNr1 : SingleIDArray(iSID, 1) = ZeitzonenNr1
                                        iGID += 1
                                        GroupIDArray(iGID, 0) = GruppenNr : GroupIDArray(iGID, 1) = PartnerNr : GroupIDArray(iGID, 2) = ZeitzonenNr2
                                    End If
                                Else
                                    TblName = "quadalin.VDevice_Zuordnung"
                                    FldNames = "DeviceNr"
                                    Order = ""
                                    NFE = 1
                                    ReDim Dev_Rechte2(Count, NFE)
                                    If ReadXRowsXFields(TblName, FldNames, Where, Order, NFE, Count, Dev_Rechte2, 0, Rights_MaxCount2, dbCheck2, 0, 0) = False Then
                                        DbError = True : GoTo X1
                                    End If

                                    ' Row 0 holds the current device. Rows 1 and up hold the other
                                    ' group members, each with the Stamm's time zone for it and
                                    ' its row number in Dev_Rechte. A member for which the Stamm
                                    ' has no right keeps device number 0 and is skipped by the
                                    ' fallback loop below.
                                    ReDim PartnerNr2(Rights_MaxCount2, 2)
                                    PartnerNr2(0, 0) = DeviceNr1 : PartnerNr2(0, 1) = ZeitzonenNr1 : PartnerNr2(0, 2) = Row
                                    NoMatch = 0 : StammesZeitzonenGleich = True
                                    For i = 1 To Rights_MaxCount2
                                        PartnerDev = Dev_Rechte2(i, 1)
                                        For j = 1 To Rights_MaxCount
                                            If Dev_Rechte(j, 1) = PartnerDev Then
                                                PartnerNr2(i, 0) = valI(PartnerDev, False)
                                                PartnerNr2(i, 2) = j
                                                ZeitzonenNr0 = valI(Dev_Rechte(j, 2), False)
                                                PartnerNr2(i, 1) = ZeitzonenNr0
                                                If ZeitzonenNr0 <> ZeitzonenNr1 Then StammesZeitzonenGleich = False
                                                NoMatch += 1
                                                Exit For
                                            End If
                                        Next
                                    Next

                                    ' NoMatch counts members for which the Stamm has a right. Only
                                    ' when every member has one can the whole group share one
                                    ' group slot.
                                    If NoMatch = Rights_MaxCount2 AndAlso iGID < GroupIDMax Then
                                        If StammesZeitzonenGleich AndAlso ZeitzonenNr1 = ZeitzonenNr2 Then
                                            iGID += 1
                                            GroupIDArray(iGID, 0) = GruppenNr : GroupIDArray(iGID, 1) = PartnerNr : GroupIDArray(iGID, 2) = ZeitzonenNr1
                                            For i = 1 To Rights_MaxCount2
                                                PartnerNrRows = PartnerNr2(i, 2)
                                                ' Setting a member's device number to "0" makes the
                                                ' outer loop skip that row, because valI gives 0 and
                                                ' the DeviceNr1 <> 0 test fails. Without this the
                                                ' member would be added a second time.
                                                Dev_Rechte(PartnerNrRows, 1) = "0"
                                            Next
                                            Continue For
                                        End If
                                        ' Counts the devices, the current one included, whose time
                                        ' zone differs from the group's; each of them needs its
                                        ' own single slot. Example: A tz 5, B tz 5, C tz 7 with
                                        ' group tz 5 gives NoMatch 1. One free single slot then
                                        ' covers a group slot with tz 5 plus a single ID for C.
                                        NoMatch = 0
                                        For i = 0 To Rights_MaxCount2
                                            ZeitzonenNr0 = PartnerNr2(i, 1)
                                            If ZeitzonenNr0 <> ZeitzonenNr2 Then
                                                NoMatch += 1
                                            End If
                                        Next
                                        If SingleIDMax - iSID >= NoMatch Then
                                            iGID += 1
                                            GroupIDArray(iGID, 0) = GruppenNr : GroupIDArray(iGID, 1) = PartnerNr : GroupIDArray(iGID, 2) = ZeitzonenNr2
                                            For i = 0 To Rights_MaxCount2
                                                ZeitzonenNr0 = PartnerNr2(i, 1)
                                                If ZeitzonenNr0 <> ZeitzonenNr2 Then
                                                    DeviceNr1 = PartnerNr2(i, 0)
                                                    ZeitzonenNr1 = PartnerNr2(i, 1)
                                                    If iSID >= SingleIDMax Then
                                                        iSIDF += 1 : SingleIDFailedArray(iSIDF, 0) = DeviceNr1 : SingleIDFailedArray(iSIDF, 1) = ZeitzonenNr1
                                                    Else
                                                        iSID += 1 : SingleIDArray(iSID, 0) = DeviceNr1 : SingleIDArray(iSID, 1) = ZeitzonenNr1
                                                    End If
                                                End If
                                                If i > 0 Then
                                                    PartnerNrRows = PartnerNr2(i, 2)
                                                    Dev_Rechte(PartnerNrRows, 1) = "0"
                                                End If
                                            Next
                                            Continue For
                                        End If
                                    End If
                                    ' Fallback when the group cannot be used. The current device
                                    ' and every member with a right become single IDs, or failed
                                    ' entries once the single slots run out.
                                    For i = 0 To Rights_MaxCount2
                                        DeviceNr1 = PartnerNr2(i, 0)
                                        If DeviceNr1 > 0 Then
                                            ZeitzonenNr1 = PartnerNr2(i, 1)
                                            If iSID >= SingleIDMax Then
                                                iSIDF += 1 : SingleIDFailedArray(iSIDF, 0) = DeviceNr1 : SingleIDFailedArray(iSIDF, 1) = ZeitzonenNr1
                                            Else
                                                iSID += 1 : SingleIDArray(iSID, 0) = DeviceNr1 : SingleIDArray(iSID, 1) = ZeitzonenNr1
                                            End If
                                            If i > 0 Then
                                                PartnerNrRows = PartnerNr2(i, 2)
                                                Dev_Rechte(PartnerNrRows, 1) = "0"
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If 'GruppenNr<1
                    End If 'PartnerNr=0
                End If
            End If 'DeviceNr1<>0
        Next Row
        gIDs = iGID
        sIDs = iSID
        Return iSIDF

X1:
        Exit Function

    End Function

    ''' <summary>
    ''' False outside intelligent mode, True in it.
    ''' </summary>
    Function AreaHasValidGroupID(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
        If PRO_TRSMODE_INTELLIGENT = False Then Exit Function

        Return True
    End Function

    ''' <summary>
    ''' Looks up the group device (HandheldNr) of DeviceNr and returns its DX_S4, assigning one when
    ''' unset. 0 means no group device, a database error or no free group number.
    ''' </summary>
    Function PRO_GetGroupID(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim TblName As String = "quadalin.Device_Zuordnung"
        Dim FldNames As String = "HandheldNr"
        Dim Where As String = WhereDeviceNr(DeviceNr)
        Dim ret As Integer = Get_Result(TblName, FldNames, Where, DbError)
        If DbError Then GoTo X1

        If ret = 0 Then 'NOT FOUND
            PRO_GetGroupID = 0
        Else
            TblName = "quadalin.Devices"
            FldNames = "DX_S4"
            Where = WhereDeviceNr(ret)
            Dim DX_S4 As Integer = Get_Result(TblName, FldNames, Where, DbError)
            If DbError Then GoTo X1
            If DX_S4 < 1 Then
                DX_S4 = PRO_AssignGroupID(ret, DbError, True)
                If DbError Then Exit Function
            End If
            PRO_GetGroupID = DX_S4
        End If
X1:
        Exit Function

    End Function

    ''' <summary>
    ''' Gives the group device ZuoDeviceNr a group number (DX_S4) and stores it. Only configurations
    ''' 0 to 2 have groups, and 0 is returned when no number is free.
    ''' </summary>
    Function PRO_AssignGroupID(ByVal ZuoDeviceNr As Integer, ByRef DbError As Boolean, ByVal DoGroupErrorMsgAnyway As Boolean) As Integer
        If PRO_TRSMODE_INTELLIGENT = False Then Exit Function

        Select Case PRO_TRSCONFIG
            Case 0, 1, 2
            Case Else : Return 0
        End Select

        Dim Zuo(,) As String
        Dim GroupUsed() As Boolean
        Dim TblName, FldNames, Where, Order, Filter As String
        Dim MaxCount, NFE, SaveZeile, MaxGroups, iDaten, hZiel, Zeile, NgkDeviceNr As Integer
        Dim dbCheck As Boolean

        TblName = "quadalin.Devices"
        FldNames = "max(DX_S4)" : Filter = AddHk("FF")
        Where = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", Filter)
        iDaten = Get_Result(TblName, FldNames, Where, DbError)
        If DbError Then Exit Function

        MaxGroups = Get_MaxGroupIDs() '260>160>80
        If MaxGroups = 0 Then Return 0

        ' Fast path: use one above the highest number in use while that stays within MaxGroups.
        ' Example: with 80 groups and highest 79 the new number is 80; with highest 80 the full
        ' scan below runs.
        iDaten += 1
        If iDaten <= MaxGroups Then GoTo ok3

        ReDim GroupUsed(MaxGroups)

        '1) REMOVE GROUP-ID IF UNUSED
        TblName = "quadalin.Devices"
        Filter = AddHk("FF")
        Where = using1S("where DeviceTyp in (#) and not (DX_S4 is null)", Filter)
        MaxCount = Get_Count(TblName, Where, 0, DbError)
        If DbError Then GoTo X1

        If MaxCount > 0 Then
            FldNames = "DeviceNr,DX_S4"
            Order = ""
            NFE = 2
            ReDim Zuo(MaxCount, NFE)
            If ReadXRowsXFields(TblName, FldNames, Where, Order, NFE, MaxCount, Zuo, 0, SaveZeile, dbCheck, 0, 0) = False Then
                DbError = True : GoTo X1
            End If

            ' Group devices with no member of an online reader type lose their number (set to
            ' null) so it can be reused. Such a device gets iDaten 0 and hZiel 0 and so only marks
            ' slot 0. Numbers outside 1..MaxGroups on devices still in use only beep.
            For Zeile = 1 To SaveZeile
                NgkDeviceNr = valI(Zuo(Zeile, 1), False)
                iDaten = valI(Zuo(Zeile, 2), False)
                Where = using2S("where HandheldNr=# and DeviceTyp in (#)", NgkDeviceNr, "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'")
                If Get_Count("quadalin.VDevice_Zuordnung", Where, 0, DbError) = 0 Then
                    If UpdateX_DeviceFeldX(NgkDeviceNr, "DX_S4", "null", True) = False Then
                        DbError = True : GoTo X1
                    End If
                    iDaten = 0
                    hZiel = 0
                Else
                    hZiel = 1
                End If

                If iDaten < hZiel Or iDaten > MaxGroups Then
                    BeepX()
                Else
                    GroupUsed(iDaten) = True
                End If
            Next
        End If

        '2) SEARCH FOR UNUSED GROUP-ID
        For Zeile = 1 To MaxGroups
            If GroupUsed(Zeile) = False Then
                iDaten = Zeile : GoTo ok3
            End If
        Next Zeile

        ' DoGroupErrorMsgAnyway clears the module-wide suppression, not only for this call;
        ' PRO_CheckGroupIDs sets it again from the user's answer.
        If DoGroupErrorMsgAnyway Then GroupErrorMsgDisabled = False
        If GroupErrorMsgDisabled = False Then
            Dim TypText As String = Get_DeviceTyp(ZuoDeviceNr, DbError)
            If DbError Then GoTo X1
            Dim NgkTypDesc As String = Get_DeviceTypDesc(TypText, DbError)
            If DbError Then GoTo X1
            Dim NgkDevdesc As String = Get_DeviceDesc(ZuoDeviceNr, DbError)
            If DbError Then GoTo X1

            MsgBox1(using1I(LG(1391), MaxGroups) & vbCrLf & using2S(LG(1392), NgkTypDesc, NgkDevdesc), MsgBoxStyle.Information, "")

        End If
        Return 0

ok3:
        'UPDATE DEVICE-FIELD: DX_S4
        If UpdateX_DeviceFeldX(ZuoDeviceNr, "DX_S4", iDaten, True) = False Then
            DbError = True
        Else
            PRO_AssignGroupID = iDaten
        End If

X1:
        Exit Function

    End Function

    ''' <summary>
    ''' Sets Max_Transponder to 5000 on every device of the listed types that holds another value. A
    ''' connection is opened only when at least one such device exists.
    ''' </summary>
    Sub PRO_CheckTrsConfig_MF(ByRef DbError As Boolean)
        Dim fExpr As String
        Dim xXMax As Integer = 5000
        Dim dbCheck As Boolean
        fExpr = "'50','53','58','5C','62','71'"
        fExpr = using2S("where DeviceTyp in (#) and (Max_Transponder <> #)", fExpr, xXMax)
        Dim i As Integer = Get_Count("quadalin.Devices", fExpr, 0, DbError)
        If DbError OrElse i = 0 Then Return

        If ConnectAsQuadalin() = False Then DbError = True : Exit Sub

        Dim TblName As String
        If i > 0 Then
            TblName = using2S("update # set Max_Transponder=# ", "quadalin.Devices", xXMax) & fExpr
            If SQL_ExecUpdateStatement(TBL_LESER, "", "", TblName, 0, dbCheck, "", -1, True) = False Then
                DisconnectQuadalin()
                DbError = True : Exit Sub
            End If
        End If

        DisconnectQuadalin()
    End Sub

    ''' <summary>
    ''' Brings the database in line with the current transponder mode and configuration. Group
    ''' numbers above the maximum are cleared, Max_Transponder is reset on online readers, and Stamm
    ''' fields left over from the other mode are reset.
    ''' </summary>
    Sub PRO_CheckTrsConfig_All(ByRef DbError As Boolean)

        Dim xTypList, xWhereMaxTrs, xWhereS2, xWhereS1, xWhereS2Null, xUpdate, xWhereDXS4 As String
        Dim xbAnz, yAnz As Integer
        Dim dbCheck As Boolean

        ' Outside intelligent mode this is 0, so any set DX_S4 counts. Those are cleared only in
        ' intelligent mode or with Scroll Lock on, see below.
        Dim DX_S4_Max As Integer = Get_MaxGroupIDs()
        xTypList = AddHk("FF")
        xWhereDXS4 = using2S("where DeviceTyp in (#) and (DX_S4 > #)", xTypList, DX_S4_Max)
        Dim vwAnz As Integer = Get_Count("quadalin.Devices", xWhereDXS4, 0, DbError)
        If DbError Then Exit Sub

        Dim xMax As Integer
        If PRO_TRSMODE_INTELLIGENT Then
            xMax = 300
        ElseIf PRO_TRSMODE_INDIZIERT Then
            xMax = 32000
        Else
            xMax = 3000
        End If
        ' The reader list without '3F', '2F' and '2E'; each Replace removes only the first
        ' occurrence.
        xTypList = Replace("'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'", ",'3F'", "", 1, 1, CompareMethod.Text)
        xTypList = Replace(xTypList, ",'2F'", "", 1, 1, CompareMethod.Text)
        xTypList = Replace(xTypList, ",'2E'", "", 1, 1, CompareMethod.Text)
        xWhereMaxTrs = using2S("where DeviceTyp in (#) and (Max_Transponder <> #)", xTypList, xMax)
        Dim vAnz As Integer = Get_Count("quadalin.Devices", xWhereMaxTrs, 0, DbError)
        If DbError Then Exit Sub

        ' ST_S2 is -1 on intelligent-mode records and 0 or more on indexed ones. Records carrying
        ' the other mode's value get ST_S2, ST_T1 and ST_T2 cleared. Outside both modes every set
        ' ST_S2 is cleared.
        If PRO_TRSMODE_INTELLIGENT Then
            xWhereS2 = using1S("where TransponderTyp='#' and ST_S2 >=0", "0C")
        ElseIf PRO_TRSMODE_INDIZIERT Then
            xWhereS2 = using1S("where TransponderTyp='#' and ST_S2 = -1", "0C")
        Else
            xWhereS2 = using1S("where TransponderTyp='#' and ST_S2 is not null", "0C")
        End If
        Dim aAnz As Integer = Get_Count("quadalin.Stamms", xWhereS2, 0, DbError)
        If DbError Then Exit Sub
        If PRO_TRSMODE_INTELLIGENT OrElse PRO_TRSMODE_INDIZIERT Then
            xWhereS1 = using1S("where TransponderTyp='#' and ST_S1=255", "0C")
            xbAnz = Get_Count("quadalin.Stamms", xWhereS1, 0, DbError)
            If DbError Then Exit Sub
        Else
            xWhereS1 = ""
            xbAnz = 0
        End If
        ' In intelligent mode, records with ST_S1 = 1 and no ST_S2 are marked -1.
        If PRO_TRSMODE_INTELLIGENT Then
            xWhereS2Null = using1S("where TransponderTyp='#' and ST_S1=1 and ST_S2 is null", "0C")
            yAnz = Get_Count("quadalin.Stamms", xWhereS2Null, 0, DbError)
            If DbError Then Exit Sub
        Else
            xWhereS2Null = ""
            yAnz = 0
        End If

        ' Scroll Lock lets the Stamm and group-number cleanup run outside intelligent mode;
        ' otherwise only Max_Transponder is corrected.
        If PRO_TRSMODE_INTELLIGENT OrElse My.Computer.Keyboard.ScrollLock Then
        Else
            vwAnz = 0
            aAnz = 0
            xbAnz = 0
            yAnz = 0
        End If

        If vwAnz <> 0 OrElse vAnz <> 0 OrElse aAnz <> 0 OrElse xbAnz <> 0 OrElse yAnz <> 0 Then

            If ConnectAsQuadalin() = False Then DbError = True : Exit Sub

            If vwAnz > 0 Then
                xUpdate = using1S("update # set DX_S4=null ", "quadalin.Devices") & xWhereDXS4
                If SQL_ExecUpdateStatement(TBL_LESER, "", "", xUpdate, 0, dbCheck, "", -1, True) = False Then
                    DisconnectQuadalin()
                    DbError = True : Exit Sub
                End If
            End If

            If vAnz > 0 Then
                xUpdate = using2S("update # set Max_Transponder=# ", "quadalin.Devices", xMax) & xWhereMaxTrs
                If SQL_ExecUpdateStatement(TBL_LESER, "", "", xUpdate, 0, dbCheck, "", -1, True) = False Then
                    DisconnectQuadalin()
                    DbError = True : Exit Sub
                End If
            End If

            If aAnz > 0 Then
                xUpdate = using1S("update # set ST_S2=null, ST_T1=null, ST_T2=null ", "quadalin.Stamms") & xWhereS2
                If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", xUpdate, 0, dbCheck, "", -1, True) = False Then
                    DisconnectQuadalin()
                    DbError = True : Exit Sub
                End If
            End If

            If xbAnz > 0 Then
                xUpdate = using1S("update # set ST_S1=1 ", "quadalin.Stamms") & xWhereS1
                If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", xUpdate, 0, dbCheck, "", -1, True) = False Then
                    DisconnectQuadalin()
                    DbError = True : Exit Sub
                End If
            End If

            If yAnz > 0 Then
                xUpdate = using1S("update # set ST_S2=-1, ST_T1=null, ST_T2=null ", "quadalin.Stamms") & xWhereS2Null
                If SQL_ExecUpdateStatement(TBL_STAMMSATZ, "", "", xUpdate, 0, dbCheck, "", -1, True) = False Then
                    DisconnectQuadalin()
                    DbError = True : Exit Sub
                End If
            End If

            DisconnectQuadalin()

            ' Example: going from config 0 (260 groups) to config 2 (80) clears numbers 81 to 260
            ' and reports how many were cleared.
            If vwAnz > 0 Then

                If xLG_PG = 1 Then
                    xTypList = using1I("INFO: # Bereich-Indexnummer(n) wurde(n) gelöscht.", vwAnz) & vbCrLf
                    xTypList = Format2(xTypList, using1I("Nummern > # sind nicht mehr verfügbar.!", DX_S4_Max))
                Else
                    xTypList = using1I("INFO: # area index number(s) deleted.", vwAnz) & vbCrLf
                    xTypList = Format2(xTypList, using1I("Numbers > # are no more available.!", DX_S4_Max))
                End If
                MsgBoxDbg(xTypList, MsgBoxStyle.Information, "")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Gives a group number to every group device (type FF) that has none but has at least one
    ''' member of an online reader type. If any assignment fails, one question is shown, and
    ''' answering No suppresses later messages from PRO_AssignGroupID.
    ''' </summary>
    Sub PRO_CheckGroupIDs(ByRef DbError As Boolean)
        If PRO_TRSMODE_INTELLIGENT = False Then Exit Sub

        Select Case PRO_TRSCONFIG
            Case 0, 1, 2
            Case Else : Exit Sub
        End Select

        Dim xarray(,) As String
        Dim TblName, Where, FldNames, Order As String
        Dim MaxCount, xcols, RowsRead, RowIdx, GrpDeviceNr, GroupID As Integer
        Dim MoreRows, hcHasNoGroupIDError As Boolean

        TblName = "quadalin.Devices"
        Where = using1S("where DeviceTyp in (#) and (DX_S4 is null)", AddHk("FF"))
        MaxCount = Get_Count(TblName, Where, 0, DbError)
        If DbError Or MaxCount = 0 Then GoTo X1

        FldNames = "DeviceNr"
        Order = ""
        xcols = 1
        ReDim xarray(MaxCount, xcols)
        If ReadXRowsXFields(TblName, FldNames, Where, Order, xcols, MaxCount, xarray, 0, RowsRead, MoreRows, 0, 0) = False Then
            DbError = True : GoTo X1
        End If

        For RowIdx = 1 To RowsRead
            GrpDeviceNr = valI(xarray(RowIdx, 1), False)
            Where = using2S("where HandheldNr=# and DeviceTyp in (#)", GrpDeviceNr, "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'")
            If Get_Count("quadalin.VDevice_Zuordnung", Where, 0, DbError) > 0 Then
                GroupID = PRO_AssignGroupID(GrpDeviceNr, DbError, False)
                If DbError Then GoTo X1
                If GroupID = 0 Then hcHasNoGroupIDError = True
            End If
        Next
        If hcHasNoGroupIDError AndAlso GroupErrorMsgDisabled = False Then
            GroupErrorMsgDisabled = Not (MsgBox1(LG(898), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes)
        End If
X1:
        Exit Sub
    End Sub

    ''' <summary>
    ''' Uploads the indexed-mode rights of one ACM reader. A start command comes first, then the
    ''' rights of unlocked Hitag-S Stamms that have an index number, in packets of 20. Type 36 uses
    ''' "G8³"/"O8³" and the others "F8°"/"M°"; 40 and 42 are skipped.
    ''' </summary>
    Sub PRO_ACM3_IndexProg(ByVal dIdx As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)

        Dim ReturnData As String = ""
        Dim Rechte(,) As String
        Dim TblName, FldNames, Where, Order, xCmd, xy, StepText As String
        Dim dLogo As Double
        Dim dDelta As Double
        Dim ix, xvCnt, Count, NFE, PacketSize, PacketCnt, PacketNr, dStNr, dQS1, dQS2 As Integer
        Dim RowCount As Integer
        Dim MoreRows As Boolean
        Dim IsTyp36 As Boolean
        Dim IsHandheld As Boolean = False
        Dim dIndex, dTZ, dS1 As Byte

        Select Case DEVICE1.xdevice(dIdx).DeviceTyp.Value
            Case "36"
                IsTyp36 = True
                ix = dIdx
            Case "21", "22", "41", "47", "49", "4B", "4D", "4F"
                ix = dIdx
            Case "40", "42"
                Exit Sub
            Case Else
                Exit Sub
        End Select

        xy = LeserName(DEVICE1.xdevice(ix).DeviceNr, DEVICE1.xdevice(ix).LeserNr, DEVICE1.xdevice(ix).DeviceDesc, DEVICE1.xdevice(ix).DeviceTyp.Value) & vbCrLf
        StepText = Format2(LG(613), LG(1372)) & " .........." & vbCrLf _
            & LG(611)
        lblProgdevInfo.Text = xy & StepText
        pbProgdev.Value = 0 : pbProgdev.Maximum = 1
        If IsTyp36 Then
            xCmd = "G8³"
        Else
            xCmd = "F8°"
        End If
        ' The loop below waits until this timer expires and keeps the UI running through DoEvents.
        xTimer2(800, 1)
        With DEVICE1.xdevice(ix)
            If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, xCmd, -1, 2, IsHandheld, ReturnData) = False Then
                .DeviceTypDesc = "error" : Exit Sub
            End If
        End With
        pbProgdev.Value = 1
        'Zeit warten
        Do While xTimer2(0, 2) = False
            DoEvents(True)
        Loop
        'PART2
        xy = LeserName(DEVICE1.xdevice(ix).DeviceNr, DEVICE1.xdevice(ix).LeserNr, DEVICE1.xdevice(ix).DeviceDesc, DEVICE1.xdevice(ix).DeviceTyp.Value) & vbCrLf
        StepText = Format2(LG(615), LG(1372)) & " .........." & vbCrLf _
            & LG(611)
        lblProgdevInfo.Text = xy & StepText
        pbProgdev.Value = 0
        DoEvents(False)

        'READ DEVICE_RECHTE (DB)
        TblName = "quadalin.Device_Rechte"
        Where = WhereDeviceNr(DEVICE1.xdevice(ix).DeviceNr)
        ' This count from Device_Rechte only sizes the array; the rows actually read from the view
        ' come back in RowCount.
        Count = Get_Count(TblName, Where, 1, DbError)
        If DbError Then Exit Sub

        TblName = "quadalin.VDevice_Rechte"
        FldNames = "Transpondertyp,ST_S2,ZeitzonenNr,ST_S1,Gueltig_von,Gueltig_bis,sBytes,ST_I1"
        Where &= " and (ST_S2 >= 0)"
        Where &= " and gesperrt=0"
        xy = AddHk("0C")
        Where &= using1S(" and TransponderTyp in (#)", xy)
        NFE = 8
        Order = "order by ST_S2"
        ReDim Rechte(Count, NFE)
        If ReadXRowsXFields(TblName, FldNames, Where, Order, NFE, Count, Rechte, 100, RowCount, MoreRows, 0, 0) = False Then
            Erase Rechte : Exit Sub
        End If

        dalvobex.DeviceCount = 1
        ' KeyCount is at least 1 even without rows. No packets are sent then, since PacketCnt is 0.
        dalvobex.KeyCount = MaxI(1, RowCount)
        If RowCount > 0 Then
            dalvobex.Set_DevKeyCntBuf(1, RowCount)

            For xvCnt = 1 To RowCount
                dIndex = valHexStrB(Rechte(xvCnt, 1)) 'Transponder Typ
                dStNr = valI(Rechte(xvCnt, 2), False)
                dTZ = valB(Rechte(xvCnt, 3))
                dS1 = valB(Rechte(xvCnt, 4))
                dQS1 = valHexStrI(Rechte(xvCnt, 7))
                dQS2 = valI(Rechte(xvCnt, 8), False)

                dalvobex.Set_KeyBuf_OEM(1, xvCnt, dS1, dLogo, dDelta, dQS1, dQS2)
                dalvobex.Set_KeyBuf(1, xvCnt, dIndex, dStNr, dTZ)
            Next
        End If
        Erase Rechte

        PacketSize = 20
        ' Packets of 20, rounded up: 45 rows give 2 + 1 = 3.
        PacketCnt = RowCount \ PacketSize + Math.Abs(CInt(RowCount Mod PacketSize <> 0))
        pbProgdev.Value = 0 : pbProgdev.Maximum = MaxI(1, PacketCnt)

        If IsTyp36 Then
            xCmd = "O8³"
        Else
            xCmd = "M°"
        End If
        xTimer2(800, 1) 'max. wait time
        dalvobex.KeyDevice = 1
        For PacketNr = 1 To PacketCnt
            With DEVICE1.xdevice(ix)
                If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, xCmd, PacketNr, 2, IsHandheld, ReturnData) = False Then
                    .DeviceTypDesc = "error" : Exit Sub
                End If
            End With
            pbProgdev.Value += 1
        Next

        If pbProgdev.Value = 0 Then pbProgdev.Value = 1
        'Zeit warten
        Do While xTimer2(0, 2) = False
            DoEvents(True)
        Loop
    End Sub

    ''' <summary>
    ''' Uploads the blacklist to a PDA programming device (type 08 or 09, ProgFlag at least 30). It
    ''' erases with "C8", then sends the active entries with "M8" in packets of 20.
    ''' </summary>
    Sub PRO_PDA_BlacklistProg(ByRef hdev As CONSTS.DeviceType, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)

        Dim ReturnData As String = ""
        Dim xarray(,) As String
        Dim IndexArray() As Integer
        Dim TblName, FldNames, Where, Order, TypHex, xCmd, xay, StepText, ReservedIni As String
        Dim xvCnt, KeyRow, xrows, xcols, PacketSize, PacketCnt, PacketNr, reserved, MaxKeys, CutCnt, RowsRead, tNum As Integer
        Dim MoreRows As Boolean
        Dim IsHandheld As Boolean = True
        Dim TrsTyp As Byte
        Dim dFlag As Byte

        Select Case hdev.DeviceTyp.Value
            Case "08", "09"
            Case Else
                Exit Sub
        End Select
        If hdev.ProgFlag < 30 Then Exit Sub

        xay = "<" & hdev.DeviceDesc & ">" & vbCrLf
        StepText = LG(1425) & " .........." & vbCrLf _
            & LG(611)
        lblProgdevInfo.Text = xay & StepText
        pbProgdev.Value = 0 : pbProgdev.Maximum = 1
        'Zeit warten
        xTimer2(800, 1)
        xCmd = "C8"
        dalvobex.Set_EpromAddr(1, -1)
        dalvobex.Set_EpromHexBuf("08")
        If Send_DomCom(hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, xCmd, -1, 2, IsHandheld, ReturnData) = False Then
            hdev.DeviceTypDesc = "error" : Exit Sub
        End If
        pbProgdev.Value = 1

        Do While xTimer2(0, 2) = False
            DoEvents(True)
        Loop

        'PART2
        ReservedIni = SearchIniString(ELS5_Inifile, "Settings", "Blacklist_Reserved", "")
        If ReservedIni = "" Then
            'default is 200
            reserved = 200
        Else
            reserved = valI(ReservedIni, False)
            reserved = MaxI(30, reserved)
            reserved = MinI(600, reserved)
        End If
        MaxKeys = 2600 - reserved
        StepText = LG(1426) & " .........." & vbCrLf _
            & LG(611)
        lblProgdevInfo.Text = xay & StepText
        pbProgdev.Value = 0
        DoEvents(False)

        TblName = "quadalin.Stamm_Blacklist"
        Where = "where DeInitialisiert=0 and Prog_Gueltig_bis > now(*)"
        xrows = Get_Count(TblName, Where, 1, DbError)
        If DbError Then Exit Sub
        ' Over capacity, only the newest MaxKeys entries are read, because the rows are ordered by
        ' LetzteAenderung_am DESC. CutCnt counts the entries left out.
        If xrows > MaxKeys Then
            CutCnt = xrows - MaxKeys : xrows = MaxKeys
        End If

        FldNames = "TransponderTypSNr"
        Order = "order by LetzteAenderung_am DESC"
        xcols = 1
        ReDim xarray(xrows, xcols)
        If ReadXRowsXFields(TblName, FldNames, Where, Order, xcols, xrows, xarray, 100, RowsRead, MoreRows, 0, 0) = False Then
            Erase xarray
            Exit Sub
        End If
        dalvobex.DeviceCount = 1
        dalvobex.KeyCount = MaxI(1, RowsRead)
        If RowsRead > 0 Then
            If CutCnt > 0 Then
                FldNames = "LetzteAenderung_am"
                ' xarray(RowsRead, 1) is the oldest entry still sent; its date is shown as the cut-off.
                Where = "where TransponderTypSNr=" & AddHk(xarray(RowsRead, 1))
                Dim LastDate As String = Get_Field(TblName, FldNames, Where, DbError, False)
                If DbError Then Erase xarray : Exit Sub

                MsgBoxDbg(using1I(LG(1428), MaxKeys + CutCnt) & vbCrLf & vbCrLf _
                          & using2I(LG(1429), reserved, MaxKeys) & vbCrLf _
                          & using1S(LG(1430), DateTimeDbToGr(LastDate)) _
                          , MsgBoxStyle.Exclamation, "")
                ' The default is written to the ini file only when the key was absent.
                If ReservedIni = "" Then
                    WriteIniString(ELS5_Inifile, "Settings", "Blacklist_Reserved", reserved)
                End If
            End If

            'Insert new blacklist items
            ReDim IndexArray(RowsRead)
            ' Entries go to the key buffer sorted by TransponderTypSNr, not in date order.
            SortStringArray(1, RowsRead, xarray, IndexArray, False)

            dFlag = 0

            dalvobex.Set_DevKeyCntBuf(1, RowsRead)
            For xvCnt = 1 To RowsRead
                KeyRow = IndexArray(xvCnt)
                ' Each entry holds 2 characters of type and 8 of serial, both read as hex.
                TypHex = Mid(xarray(KeyRow, 1), 1, 2)
                xay = Mid(xarray(KeyRow, 1), 3, 8)
                TrsTyp = valHexStrB(TypHex)
                tNum = valHexStrI(xay)
                dalvobex.Set_KeyBuf(1, xvCnt, TrsTyp, tNum, dFlag)
            Next
        End If
        Erase xarray

        PacketSize = 20
        ' Example: 2400 entries make 120 packets.
        PacketCnt = (RowsRead \ PacketSize) + Math.Abs(CInt(RowsRead Mod PacketSize <> 0))
        pbProgdev.Value = 0 : pbProgdev.Maximum = MaxI(1, PacketCnt)
        xCmd = "M8"
        xTimer2(800, 1) 'max.wait time
        dalvobex.KeyDevice = 1
        For PacketNr = 1 To PacketCnt
            If Send_DomCom(hdev.IP_Adresse, hdev.IP_Port, hdev.DeviceTyp.Value, hdev.DeviceSNr.Value, hdev.DeviceDesc, xCmd, PacketNr, 2, IsHandheld, ReturnData) = False Then
                hdev.DeviceTypDesc = "error" : Exit Sub
            End If
            pbProgdev.Value += 1
        Next

        If pbProgdev.Value = 0 Then pbProgdev.Value = 1
        'Zeit warten
        Do While xTimer2(0, 2) = False
            DoEvents(True)
        Loop

    End Sub

    ''' <summary>
    ''' The same upload for ACM readers, sharing the Blacklist_Reserved setting. Type 36 uses
    ''' "C8³"/"B8³", the others "W°"/"V°".
    ''' </summary>
    Sub PRO_ACM3_BlacklistProg(ByVal dIdx As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)

        Dim ReturnData As String = ""
        Dim xarray(,) As String
        Dim IndexArray() As Integer
        Dim TblName, FldNames, Where, Order, TypHex, xCmd, xay, StepText, ReservedIni As String
        Dim ix, xvCnt, KeyRow, xrows, xcols, PacketSize, PacketCnt, PacketNr, reserved, MaxKeys, CutCnt, RowsRead, tNum As Integer
        Dim MoreRows As Boolean
        Dim IsTyp36 As Boolean
        Dim IsHandheld As Boolean = False
        Dim TrsTyp As Byte
        Dim dFlag As Byte

        Select Case DEVICE1.xdevice(dIdx).DeviceTyp.Value
            Case "36"
                IsTyp36 = True
                ix = dIdx
            Case "21", "22", "41", "47", "49", "4B", "4D", "4F"
                ix = dIdx
            Case "40", "42"
                Exit Sub
            Case Else
                Exit Sub
        End Select

        xay = LeserName(DEVICE1.xdevice(ix).DeviceNr, DEVICE1.xdevice(ix).LeserNr, DEVICE1.xdevice(ix).DeviceDesc, DEVICE1.xdevice(ix).DeviceTyp.Value) & vbCrLf
        StepText = LG(1425) & " .........." & vbCrLf _
            & LG(611)
        lblProgdevInfo.Text = xay & StepText
        pbProgdev.Value = 0 : pbProgdev.Maximum = 1

        If IsTyp36 Then
            xCmd = "C8³"
        Else
            xCmd = "W°"
        End If
        xTimer2(800, 1)
        With DEVICE1.xdevice(ix)
            If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, xCmd, -1, 2, IsHandheld, ReturnData) = False Then
                .DeviceTypDesc = "error" : Exit Sub
            End If
        End With
        pbProgdev.Value = 1
        'Zeit warten
        Do While xTimer2(0, 2) = False
            DoEvents(True)
        Loop

        ReservedIni = SearchIniString(ELS5_Inifile, "Settings", "Blacklist_Reserved", "")
        If ReservedIni = "" Then
            'default is 200
            reserved = 200
        Else
            reserved = valI(ReservedIni, False)
            reserved = MaxI(30, reserved)
            reserved = MinI(600, reserved)
        End If
        MaxKeys = 2600 - reserved
        xay = LeserName(DEVICE1.xdevice(ix).DeviceNr, DEVICE1.xdevice(ix).LeserNr, DEVICE1.xdevice(ix).DeviceDesc, DEVICE1.xdevice(ix).DeviceTyp.Value) & vbCrLf
        StepText = LG(1426) & " .........." & vbCrLf _
            & LG(611)
        lblProgdevInfo.Text = xay & StepText
        pbProgdev.Value = 0
        DoEvents(False)

        TblName = "quadalin.Stamm_Blacklist"
        Where = "where DeInitialisiert=0 and Prog_Gueltig_bis > now(*)"
        xrows = Get_Count(TblName, Where, 1, DbError)
        If DbError Then Exit Sub
        If xrows > MaxKeys Then
            CutCnt = xrows - MaxKeys : xrows = MaxKeys
        End If
        FldNames = "TransponderTypSNr"
        Order = "order by LetzteAenderung_am DESC"
        xcols = 1
        ReDim xarray(xrows, xcols)
        If ReadXRowsXFields(TblName, FldNames, Where, Order, xcols, xrows, xarray, 100, RowsRead, MoreRows, 0, 0) = False Then Erase xarray : Exit Sub

        dalvobex.DeviceCount = 1

        dalvobex.KeyCount = MaxI(1, RowsRead)
        If RowsRead > 0 Then

            If CutCnt > 0 Then
                FldNames = "LetzteAenderung_am"
                Where = "where TransponderTypSNr=" & AddHk(xarray(RowsRead, 1))
                Dim LastDate As String = Get_Field(TblName, FldNames, Where, DbError, False)
                If DbError Then Erase xarray : Exit Sub

                MsgBoxDbg(using1I(LG(1428), MaxKeys + CutCnt) & vbCrLf & vbCrLf _
                          & using2I(LG(1429), reserved, MaxKeys) & vbCrLf _
                          & using1S(LG(1430), DateTimeDbToGr(LastDate)) _
                          , MsgBoxStyle.Exclamation, "")
                If ReservedIni = "" Then
                    WriteIniString(ELS5_Inifile, "Settings", "Blacklist_Reserved", reserved)
                End If
            End If

            'Insert new blacklist items
            ReDim IndexArray(RowsRead)
            SortStringArray(1, RowsRead, xarray, IndexArray, False)

            dFlag = 0

            dalvobex.Set_DevKeyCntBuf(1, RowsRead)
            For xvCnt = 1 To RowsRead
                KeyRow = IndexArray(xvCnt)
                TypHex = Mid(xarray(KeyRow, 1), 1, 2)
                xay = Mid(xarray(KeyRow, 1), 3, 8)
                TrsTyp = valHexStrB(TypHex)
                tNum = valHexStrI(xay)
                dalvobex.Set_KeyBuf(1, xvCnt, TrsTyp, tNum, dFlag)
            Next
        End If
        Erase xarray

        PacketSize = 20
        PacketCnt = (RowsRead \ PacketSize) + Math.Abs(CInt(RowsRead Mod PacketSize <> 0))
        pbProgdev.Value = 0 : pbProgdev.Maximum = MaxI(1, PacketCnt)

        If IsTyp36 Then
            xCmd = "B8³"
        Else
            xCmd = "V°"
        End If
        xTimer2(800, 1)
        dalvobex.KeyDevice = 1
        For PacketNr = 1 To PacketCnt
            With DEVICE1.xdevice(ix)
                If Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, xCmd, PacketNr, 2, IsHandheld, ReturnData) = False Then
                    .DeviceTypDesc = "error" : Exit Sub
                End If
            End With
            pbProgdev.Value += 1
        Next

        If pbProgdev.Value = 0 Then pbProgdev.Value = 1
        'Zeit warten
        Do While xTimer2(0, 2) = False
            DoEvents(True)
        Loop

    End Sub

    ''' <summary>
    ''' Blacklist upload to UHF and ACM readers through MIFARE1. There is no reserved room, a fixed
    ''' cap of 2700 entries and packets of 10.
    ''' </summary>
    Sub PRO_ELS_TW_BlacklistProg(ByVal dIdx As Integer, ByVal lblProgdevInfo As System.Windows.Forms.Label, ByVal pbProgdev As System.Windows.Forms.ProgressBar, ByRef DbError As Boolean)

        Dim ReturnData As String = ""
        Dim xarray(,) As String
        Dim IndexArray() As Integer
        Dim TblName, FldNames, Where, Order, TypHex, xCmd, xay, StepText As String
        Dim tNumL As Long
        Dim ix, xvCnt, KeyRow, xrows, xcols, RowsRead, PacketSize, PacketCnt, PacketNr As Integer
        Dim MoreRows As Boolean
        Dim TrsTyp As Byte
        Dim dFlag As Byte
        Dim devPush As CONSTS.DeviceType

        Select Case DEVICE1.xdevice(dIdx).DeviceTyp.Value
            Case "26", "2E", "2F", "48", "28", "29" 'UHF-Leser and ACM
            Case Else
                Exit Sub
        End Select

        ix = dIdx
        devPush = DEVICE1.xdevice(ix)
        xay = LeserName(devPush.DeviceNr, devPush.LeserNr, devPush.DeviceDesc, devPush.DeviceTyp.Value) & vbCrLf
        StepText = LG(1426) & " .........." & vbCrLf _
            & LG(611)
        lblProgdevInfo.Text = xay & StepText
        pbProgdev.Value = 0
        DoEvents(False)

        TblName = "quadalin.Stamm_Blacklist"
        Where = "where DeInitialisiert=0 and Prog_Gueltig_bis > now(*)"
        xrows = Get_Count(TblName, Where, 1, DbError)
        If DbError Then Exit Sub
        FldNames = "TransponderTypSNr"
        Order = "order by LetzteAenderung_am DESC"
        xcols = 1
        ReDim xarray(xrows, xcols)
        If ReadXRowsXFields(TblName, FldNames, Where, Order, xcols, xrows, xarray, 100, RowsRead, MoreRows, 0, 0) = False Then Erase xarray : Exit Sub
        ' The cap applies after all active rows were read; since rows come newest first, the
        ' newest 2700 remain.
        If RowsRead > 2700 Then RowsRead = 2700 'blacklist up to 2700 transponders only
        MIFARE1.DeviceCount = 1
        MIFARE1.KeyCount = MaxI(1, RowsRead)
        If RowsRead > 0 Then
            'Insert new blacklist items
            ReDim IndexArray(RowsRead)
            SortStringArray(1, RowsRead, xarray, IndexArray, False)

            dFlag = 0

            MIFARE1.Set_DevKeyCntBuf(1, RowsRead)
            For xvCnt = 1 To RowsRead
                KeyRow = IndexArray(xvCnt)
                TypHex = Mid(xarray(KeyRow, 1), 1, 2)
                ' The serial is padded with six zeros to 14 hex characters for valHexStrL.
                xay = Mid(xarray(KeyRow, 1), 3, 8) & StringS("0", 6)
                TrsTyp = valHexStrB(TypHex)
                tNumL = MIFARE1.valHexStrL(xay)
                MIFARE1.Set_KeyBuf(1, xvCnt, TrsTyp, tNumL, dFlag)
                MIFARE1.Set_KeyBuf_EXT(1, xvCnt, 0, 101002345, 101002350, 0, 0)
            Next
        End If
        Erase xarray

        PacketSize = 10
        ' Example: 2700 entries give 270 packets.
        PacketCnt = (RowsRead \ PacketSize) + Math.Abs(CInt(RowsRead Mod PacketSize <> 0))
        pbProgdev.Value = 0 : pbProgdev.Maximum = MaxI(1, PacketCnt)

        xCmd = "V°"
        xTimer2(800, 1)
        MIFARE1.KeyDevice = 1
        For PacketNr = 1 To PacketCnt
            If Send_DomCom(devPush.IP_Adresse, devPush.IP_Port, devPush.DeviceTyp.Value, devPush.DeviceSNr.Value, devPush.DeviceDesc, xCmd, PacketNr, 2, False, ReturnData) = False Then
                DEVICE1.xdevice(ix).DeviceTypDesc = "error" : Exit Sub
            End If
            pbProgdev.Value += 1
        Next

        If pbProgdev.Value = 0 Then pbProgdev.Value = 1
        'Zeit warten
        Do While xTimer2(0, 2) = False
            DoEvents(True)
        Loop

    End Sub

    ''' <summary>
    ''' Card number (KartenNr) from a transponder data block given as hex text: its last four bytes
    ''' hold the number in BCD, e.g. "00012345" gives "12345". A block that holds no BCD number
    ''' (an unwritten card reads "FFFFFFFF") gives "".
    ''' </summary>
    Public Function Build_DOM_LfdNr(ByVal HexData As String) As String
        Dim s As String = Right(HexData, 8)
        If Not s Like "########" Then Return ""
        Return CStr(CLng(s))
    End Function

    ''' <summary>
    ''' Number of the mandant's add-on modules (device type 15 with outputs, DX_I4 not 0), the devices
    ''' whose control bytes a record can be given.
    ''' </summary>
    Public Function Get_AddModuleCnt(ByVal MandantNr As Integer, ByRef DbError As Boolean) As Integer
        Return Get_Count("quadalin.Devices", Using1I("where DeviceTyp='15' and not (DX_I4 = 0) and MandantNr=#", MandantNr), 0, DbError)
    End Function

End Module
