Option Strict Off
Option Explicit On
Imports System.IO
Module LINE1
    Public LineArray() As Integer
    Public ASANYServiceName As String
    Public xLineCount As Integer
    Public MultiLine As Boolean
    Public SingleLine As Boolean
    Public ASANYServiceFound As Boolean
    '-------------------------------------------------------------------
    Friend Sub Translate1IP(ByRef ipLG As String, ByRef maskLG As String, ByRef gateLG As String, ByRef LabelNrLG As String)
        ipLG = LG(209)
        maskLG = LG(1301)
        gateLG = LG(1302)
        LabelNrLG = LG(1333)
    End Sub
    Friend Sub Translate2IP(ByRef portLG As String, ByRef lineLG As String, ByRef statusLG As String, ByRef NMFlagLG As String)
        portLG = LG(210)
        lineLG = LG(1117)
        statusLG = LG(206)
        NMFlagLG = LG(1300)
    End Sub
    '-------------------------------------------------------------------
    Private Function SqlText(ByVal s As String) As String
        If s Is Nothing Then Return s
        Return s.Replace("'", "''")
    End Function
    '-------------------------------------------------------------------
    Friend Function DeleteDeviceStammOtherData(ByVal DeviceNr As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim SQLstatement As String
        Dim xtable As String = "quadalin.Stamm_OtherData"

        SQLstatement = using1I("where STOD_I1 in (1,2,3,4) and STOD_C1='#'", DeviceNr)
        SQLstatement = using2S("DELETE FROM # #", xtable, SQLstatement)
        If DATABASE.SQL_ExecDeleteStatement(xtable, "", "", SQLstatement, 100, False, "", -1, DoCommit) Then
            Return True
        End If
    End Function

    '-------------------------------------------------------------------
    Friend Function NetworkCardCount(ByVal PCName As String, ByVal SearchForIP As String, ByRef IPfound As Boolean) As Integer
        Dim xIP(3) As String
        Dim f1, f3 As Integer, xIPaddr As New IP_FCT

        f3 = -1
        For f1 = 0 To 3
            xIP(f1) = xIPaddr.Get_RemoteIP(PCName, f1)
            If xIP(f1) = "" Then Exit For
            If xIP(f1) = SearchForIP Then IPfound = True
            f3 = f1
        Next
        xIP = Nothing : xIPaddr = Nothing
        NetworkCardCount = f3 + 1
    End Function
    Friend Function SelectNetworkCardDialog() As Boolean
        If DOMCOM1.IP_CloseCounter > 0 Then
            DOMCOM1.IP_CloseCounter = 10
            DOMCOM1.CloseSock4(DOMCOM1.xsock4, False)
            DOMCOM1.CloseSock5(DOMCOM1.xsock5, False)
            DOMCOM1.IP_CloseCounter = 0
            DOMCOM1.LastIP = ""
            DOMCOM1.LastPort = ""
        End If
        Dim LocIP As String = SearchIniString(ELS5_Inifile, "Settings", "LocalHostIP2", "")
        Dim NetCardCnt As Integer
        If SingleLine Then
            SelectNetworkCard(PC_NAME, LocIP, NetCardCnt, 1, True)
        Else
            SelectNetworkCard(PC_NAME, LocIP, NetCardCnt, 0, False)
        End If
        If LocIP = "" Then Exit Function
        If NetCardCnt = 1 Then
            DOMCOM1.xsock5.LocalHostIP2 = ""
            DOMCOM1.xsock4.LocalHostIP2 = ""
            WriteIniString(ELS5_Inifile, "Settings", "LocalHostIP2", "")
        Else
            DOMCOM1.xsock5.LocalHostIP2 = LocIP
            DOMCOM1.xsock4.LocalHostIP2 = LocIP
            WriteIniString(ELS5_Inifile, "Settings", "LocalHostIP2", LocIP)
        End If
        Return True
    End Function
    Friend Sub SelectNetworkCard(ByVal PCName As String, ByRef ip As String, ByRef NetCardCnt As Integer, ByVal LineNr As Integer, ByVal SaveLineIPAddr As Boolean)
        Dim xIPaddr As New IP_FCT
        Dim xIP(3) As String
        Dim RecentIP As String = ip

        NetCardCnt = 0
        For f1 As Integer = 0 To 3
            xIP(f1) = xIPaddr.Get_RemoteIP(PCName, f1)
            If xIP(f1) = "" Then Exit For
            NetCardCnt = f1 + 1
        Next
        xIPaddr = Nothing
        ip = SelectIPAddr2(RecentIP, PCName, xIP, NetCardCnt, LineNr, SaveLineIPAddr)
        xIP = Nothing
    End Sub
    Private Function SelectIPAddr2(ByVal RecentIP As String, ByVal PCName As String, ByRef xIP() As String, ByVal NetCardCnt As Integer, ByVal LineNr As Integer, ByVal SaveIPAddr As Boolean) As String
        Dim sql As String
        Dim xLineIP As String
        Dim v As DialogResult
        Dim f1 As Integer

        If LineNr = 0 Or SingleLine Then
            If RecentIP = "" Then
                RecentIP = DOMCOM1.xsock5.LocalHostIP2
            End If
        End If
        With selectF
            If xLG_PG = 1 Then
                .Text = "Netzwerkkarte auswählen"
            Else
                .Text = "Select Ethernet-Adapter"
            End If
            If PCName = xIP(0) Then
                .lblSelect.Text = ""
            Else
                .lblSelect.Text = PCName
            End If
            '-----------------------------------
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(209), CPixelsX(3000))
            .lvSelect.MultiSelect = False
        End With
        '-----------------------------------
        For f1 = 0 To NetCardCnt - 1
            selectF.lvSelect.ListItems.Add(xIP(f1), SEL_ICON_PC).Selected = (xIP(f1) = RecentIP)
        Next

        selectF.HelpContextID = 0
        v = selectF.ShowDialog()
        DoEvents(False)
        If v <> DialogResult.OK Then
            SelectIPAddr2 = ""
            Exit Function
        End If
        sql = selectF.lvSelect.SelectedItem.Text
        SelectIPAddr2 = sql
        If LineNr > 0 Then
            If SaveIPAddr Then
                If NetCardCnt < 2 Then
                    sql = ""
                End If
                xLineIP = using2S("update # set LX_C2=#", "quadalin.Lines", EncloseOrNull(sql))
                xLineIP = xLineIP & " where LineNr=" & LineNr
                SQL_ExecUpdateStatement(TBL_LINE, "", "", xLineIP, 0, False, "", -1, True)
            End If
        End If
    End Function
    Friend Sub Display_HostnameErrorMsg(ByVal IPHostname As String, Optional ByVal DoIPInfo As Boolean = True)
        Dim ex1, ex2 As String
        ex1 = LG(1323) & ": " & using1S(LG(185), IPHostname) & vbNewLine
        If xLG_PG = 1 Then
            ex2 = "(Hostname wurde nicht gefunden.!)"
            If DoIPInfo Then ex2 = ex2 & vbNewLine & "(IP-Adresse benutzen, wenn verfügbar.!)"
        Else
            ex2 = "(Host not found)"
            If DoIPInfo Then ex2 = ex2 & vbNewLine & "(Use IP-Address, if available)"
        End If
        MsgBox1(ex1 & ex2, MsgBoxStyle.Exclamation, "")
    End Sub
    '--------------------------------------------------------------
    Friend Function CheckForDoubleIPAddress_8(ByVal IPAddress As String, ByRef FoundIPDevices As Integer) As Boolean
        Dim sql As String
        Dim DB_Error As Boolean

        sql = using1S("where (TCP_HostAdresse='#') and ((DX_S0=5) or (DX_S0=6))", SqlText(IPAddress))
        FoundIPDevices = Get_Count("quadalin.Devices", sql, 0, DB_Error)
        If DB_Error Then Exit Function
        CheckForDoubleIPAddress_8 = True
    End Function
    Friend Function CheckForDoubleIPAddress(ByVal IPAddress As String, ByVal ExcludeDeviceNr As String, ByRef DeviceNr As Integer, ByRef IPItemData As Integer, ByRef DbError As Boolean) As Boolean
        Dim sql As String, FeldList As String

        FeldList = "DeviceNr"
        sql = using1S("where (TCP_HostAdresse='#') and (DX_S0 in (1,2,3,4,5,6,7,8))", SqlText(IPAddress))
        sql = sql & using2S(" and not (DeviceTyp in ('#','#'))", "2D", "6D")
        If ExcludeDeviceNr <> "" Then sql = sql & using1S(" and not (DeviceNr=#)", ExcludeDeviceNr)
        '---
        DeviceNr = Get_Result("quadalin.Devices", FeldList, sql, DbError)
        If DbError Or DeviceNr = 0 Then Exit Function
        '-----------
        FeldList = "DX_S0"
        sql = DATABASE.WhereDeviceNr(DeviceNr)
        IPItemData = Get_Result("quadalin.Devices", FeldList, sql, DbError)
        If DbError Then Exit Function
        CheckForDoubleIPAddress = True
    End Function
    '-------------------------------------------------------------------
    Friend Function StatusNotSetAllIPxAddress(ByVal DXS0 As Integer, ByVal IPAddress1 As String, ByVal IPAddress2 As String, ByRef DbError As Boolean) As Boolean
        Dim sql As String, FeldList As String, v As String

        FeldList = "DeviceNr"

        If StrEqual(IPAddress1, IPAddress2) Then
            sql = using1S("where (TCP_HostAdresse='#')", SqlText(IPAddress1))
        Else
            sql = using2S("where ((TCP_HostAdresse='#') or (TCP_HostAdresse='#'))", SqlText(IPAddress1), SqlText(IPAddress2))
        End If
        sql = sql & using1I(" and (DX_S0=#) and (Status=1)", DXS0)
        v = Get_Field("quadalin.Devices", FeldList, sql, DbError, False)
        If Not DbError Then
            StatusNotSetAllIPxAddress = (v = "")
        End If
    End Function
    Friend Function Get_IPAddressDevicesNr(ByVal IPAddress1 As String, ByVal IPAddress2 As String, ByRef FoundCount As Integer, ByRef DbError As Boolean) As Integer()
        Dim sql As String, FeldList As String, SortList As String
        Dim DevicesNr() As Integer, AIN(,) As String
        Dim tab As String = "quadalin.Devices"
        Dim empty As Boolean
        Dim xRowCnt, f1 As Integer
        Dim ReadError As Boolean

        FoundCount = 0
        DbError = False
        FeldList = "DeviceNr"

        If StrEqual(IPAddress1, IPAddress2) Then
            sql = using1S("where (TCP_HostAdresse='#')", SqlText(IPAddress1))
        Else
            sql = using2S("where ((TCP_HostAdresse='#') or (TCP_HostAdresse='#'))", SqlText(IPAddress1), SqlText(IPAddress2))
        End If
        sql = sql & " and (DX_S0=5)"
        SortList = "order by DeviceNr"

        xRowCnt = Get_Count(tab, sql, 0, DbError)
        If DbError Or xRowCnt = 0 Then Return Nothing
        '---
        Dim xFields, FoundRows As Integer

        xFields = 1
        ReDim AIN(xRowCnt, xFields)
        ReadError = Not ReadXRowsXFields(tab, FeldList, sql, SortList, xFields, xRowCnt, AIN, 0, FoundRows, empty, 0, 0)
        If ReadError Then DbError = True : Return Nothing
        '---
        ReDim DevicesNr(FoundRows)
        For f1 = 1 To FoundRows
            DevicesNr(f1) = valI(AIN(f1, 1), False)
        Next
        FoundCount = FoundRows
        Return DevicesNr
    End Function
    Friend Function CheckForDoubleIPxAddress(ByVal DXS0 As Integer, ByVal IPAddress1 As String, ByVal IPAddress2 As String, ByVal ExcludeDeviceNr As Integer, ByRef DeviceNr As Integer, ByRef DallevexPara As String, ByRef DbError As Boolean) As Boolean
        Dim sql As String, FeldList As String, SortList As String
        Dim DevicesNr(,) As String
        Dim tab As String = "quadalin.Devices"
        Dim empty As Boolean
        Dim xRowCnt, f1 As Integer

        DeviceNr = 0 : DallevexPara = "" : DbError = False

        FeldList = "DeviceNr,DX_C3"

        If StrEqual(IPAddress1, IPAddress2) Then
            sql = using1S("where (TCP_HostAdresse='#')", SqlText(IPAddress1))
        Else
            sql = using2S("where ((TCP_HostAdresse='#') or (TCP_HostAdresse='#'))", SqlText(IPAddress1), SqlText(IPAddress2))
        End If
        Select Case DXS0
            Case 5, 6
                sql = sql & using1I(" and (DX_S0 in (5,6)) and not (DeviceNr=#)", ExcludeDeviceNr)
            Case 7, 8
                sql = sql & using1I(" and (DX_S0 in (7,8)) and not (DeviceNr=#)", ExcludeDeviceNr)
            Case Else
                sql = sql & using2I(" and (DX_S0=#) and not (DeviceNr=#)", DXS0, ExcludeDeviceNr)
        End Select
        sql = sql & using2S(" and not (DeviceTyp in('#','#'))", "2D", "6D")
        SortList = "order by Status desc"

        xRowCnt = Get_Count(tab, sql, 0, DbError)
        If DbError Or xRowCnt = 0 Then Exit Function
        '---
        Dim xFields, FoundRows As Integer
        Dim ParaLen As Integer

        xFields = 2
        ReDim DevicesNr(xRowCnt, xFields)
        If Not ReadXRowsXFields(tab, FeldList, sql, SortList, xFields, xRowCnt, DevicesNr, 0, FoundRows, empty, 0, 0) Then
            DbError = True
            Exit Function
        End If
        ParaLen = 46
        If DXS0 = 5 OrElse DXS0 = 6 Then
            ParaLen = 74
        ElseIf DXS0 = 7 OrElse DXS0 = 8 Then
            ParaLen = 10
        End If
        '---
        For f1 = 1 To FoundRows
            DeviceNr = valI(DevicesNr(f1, 1), False)
            If DevicesNr(f1, 2).Length = ParaLen Then
                DallevexPara = DevicesNr(f1, 2)
                Exit For
            End If
        Next
        Return True
    End Function
    Friend Function Build_PtgLeserNr(ByVal DeviceSNr As String) As String

        If ELS_5.XXX_PTG_DEVICES = False Then Return ""
        Dim xGenNr As Integer, xRdrNr, xPlanet As Integer

        xGenNr = valHexStrI(Mid(DeviceSNr, 7, 2))
        xPlanet = valHexStrI(Mid(DeviceSNr, 5, 1))
        If xPlanet > 1 Then xGenNr = xGenNr + (xPlanet * 1000)
        xRdrNr = xGenNr
        Build_PtgLeserNr = CStr(xRdrNr)
    End Function
    Friend Function Check_PtgMultiReader(ByRef DbError As Boolean) As Boolean
        Dim sql As String
        Dim tab As String, FieldList As String
        Dim xRowCnt, xFields, FoundRows As Integer
        Dim empty, ReadError As Boolean
        Dim ReadStr(,) As String
        Dim GenNrFilter As String

        If XXX_PTG_DEVICES = False Then Exit Function
        If MultiLine = False Or xLineCount <= 1 Then Exit Function
        '---
        tab = "quadalin.Devices"
        sql = using1S("where DeviceTyp='#'", "18")
        xRowCnt = Get_Count(tab, sql, 0, DbError)
        If DbError Or xRowCnt < 2 Then Exit Function
        '---------------------
        FieldList = "distinct right(DeviceSerienNr,2)"
        GenNrFilter = ""
        '---
        xFields = 1
        ReDim ReadStr(xRowCnt, xFields)
        ReadError = Not ReadXRowsXFields(tab, FieldList, sql, GenNrFilter, xFields, xRowCnt, ReadStr, 100, FoundRows, empty, 0, 0)
        If ReadError Then DbError = True : Exit Function
        '---
        ReadStr = Nothing
        Check_PtgMultiReader = FoundRows < xRowCnt
    End Function
    Friend Function Check_LineDeviceTypOk(ByVal LineNr As Integer, ByVal ZuoDeviceTyp As String, ByRef DbError As Boolean) As Boolean
        Dim sql As String
        Dim tab As String, FieldList As String, GenNrFilter As String
        Dim xRowCnt, xFields, FoundRows As Integer
        Dim empty, ReadError As Boolean
        Dim ReadStr(,) As String

        If Not ELSLINE_ONLINE2 Then Return True
        '---
        tab = "quadalin.Devices"
        sql = "where LineNr=" & LineNr
        xRowCnt = Get_Count(tab, sql, 0, DbError)
        If DbError Then Exit Function
        If xRowCnt = 0 Then Return True
        '---------------------
        FieldList = "distinct DeviceTyp"
        GenNrFilter = ""
        '---
        xFields = 1
        ReDim ReadStr(xRowCnt, xFields)
        ReadError = Not ReadXRowsXFields(tab, FieldList, sql, GenNrFilter, xFields, xRowCnt, ReadStr, 100, FoundRows, empty, 0, 0)
        If ReadError Then DbError = True : Exit Function
        '---
        Dim f1 As Integer, LineTyp As String
        For f1 = 1 To FoundRows
            LineTyp = ReadStr(f1, 1)
            Select Case LineTyp
                Case "0A", "0B"
                Case "11", "12", "13", "15", "16"
                    Select Case ZuoDeviceTyp
                        Case "18"
                            Exit Function
                    End Select
                Case "18"
                    Select Case ZuoDeviceTyp
                        Case "0A", "0B", "18"
                        Case Else
                            Exit Function
                    End Select
                Case "22"
                    Select Case ZuoDeviceTyp
                        Case "18"
                            Exit Function
                    End Select
                Case "32", "34", "36", "3C", "3E", "3F"
                    Select Case ZuoDeviceTyp
                        Case "18"
                            Exit Function
                    End Select
                Case "40", "41", "42", "47", "49", "4B", "4D", "4F"
                    Select Case ZuoDeviceTyp
                        Case "18"
                            Exit Function
                    End Select
                Case "26", "2E", "2F", "48", "50", "53", "58", "5C", "62", "71", "28", "29"
                    Select Case ZuoDeviceTyp
                        Case "18"
                            Exit Function
                    End Select
                Case Else
                    Exit Function
            End Select
        Next
        '---
        Check_LineDeviceTypOk = True
        ReadStr = Nothing
    End Function
    Friend Function Check_LineDeviceDouble56IpAddr(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim DXS0, IPaddr1, IPaddr2, DallevexPara As String
        Dim Dev1S0, Dev2STAT, Dev2Nr, Dev2LNr As Integer
        '---
        DXS0 = Get_DeviceFieldX(DeviceNr, "DX_S0", DbError) : If DbError Then Exit Function
        If DXS0 <> "5" AndAlso DXS0 <> "6" Then Return 0
        Dev1S0 = valI(DXS0, False)
        IPaddr1 = Get_DeviceFieldX(DeviceNr, "TCP_HostAdresse", DbError) : If DbError Then Exit Function
        If IPaddr1 = "" Then Return 0
        DallevexPara = Get_DeviceFieldX(DeviceNr, "DX_C3", DbError) : If DbError Then Exit Function
        If DallevexPara.Length <> 74 Then Return 0
        IPaddr2 = IPaddr1
        DallevexPara = ""
        If CheckForDoubleIPxAddress(Dev1S0, IPaddr1, IPaddr2, DeviceNr, Dev2Nr, DallevexPara, DbError) Then
            If DbError Then Exit Function
            If DallevexPara.Length <> 74 Then Return 0
            Dev2STAT = Get_Device_Status(Dev2Nr, DbError)
            If DbError Then Exit Function
            If Dev2STAT = 0 Then
                Dev2LNr = Get_LineNr(Dev2Nr, DbError)
                If Dev2LNr > 0 Then
                    Return Dev2LNr
                End If
                Return 0
            End If
            '---
            Dev2LNr = Get_LineNr(Dev2Nr, DbError)
            If DbError Then Exit Function
            Return Dev2LNr
        End If
    End Function
    '-------------------------------------------------------------------
    Friend Function Check_MultiLine_IniFile() As Boolean
        Dim ININame, xIniValue, xKeyString As String

        If ELSLINE_ONLINE2 = False Then Exit Function
        ININame = using1I("MultiLine_#", ANLAGEN_NR)
        xIniValue = SearchIniString(ELS5_Inifile, "Settings", ININame, "@")
        If Len(xIniValue) = 8 Then
            '----------------------------Anlagen -------
            Dim valin As Integer, AreaNr As Integer, aVGB As Integer
            '------------valin---------------------------
            valin = valHexStrI(xIniValue)
            '----------------------------Anlagen -------
            xKeyString = Hex(77) & Hex(76)
            AreaNr = valHexStrI(xKeyString & "0000")
            AreaNr = AreaNr + ANLAGEN_NR
            '------------------------------VGB -------
            Dim RotationPos As Integer
            Dim MultDivRot As Integer
            RotationPos = ANLAGEN_NR Mod 8
            MultDivRot = valHexStrI(RotateStringLeft("21972302", RotationPos))
            aVGB = MultDivRot
            '---------------------------------------------
            Return (Hex(valin Xor AreaNr Xor aVGB) = "1")
        End If
    End Function
    Friend Function Check_RFNM_eXtendedDevices_IniFile() As Boolean
        Dim ININame, xIniValue, xKeyString As String

        ININame = using1I("RFNM_eXtendedDevices_#", ANLAGEN_NR)
        xIniValue = SearchIniString(ELS5_Inifile, "Settings", ININame, "@")
        If Len(xIniValue) = 8 Then
            '----------------------------Anlagen -------
            Dim valin As Integer, AreaNr As Integer, aVGB As Integer
            '------------valin---------------------------
            valin = valHexStrI(xIniValue)
            '----------------------------Anlagen -------
            xKeyString = Hex(88) & Hex(68)
            AreaNr = valHexStrI(xKeyString & "0000")
            AreaNr = AreaNr + ANLAGEN_NR
            '------------------------------VGB -------
            Dim RotationPos As Integer
            Dim MultDivRot As Integer
            RotationPos = ANLAGEN_NR Mod 8
            MultDivRot = valHexStrI(RotateStringLeft("21972302", RotationPos))
            aVGB = MultDivRot
            '---------------------------------------------
            Return (Hex(valin Xor AreaNr Xor aVGB) = "1")
        End If
    End Function
    Friend Function Check_RFNM_IOConfig_IniFile() As Boolean
        Dim ININame, xIniValue, xKeyString As String

        ININame = using1I("RFNM_IOConfig_#", ANLAGEN_NR)
        xIniValue = SearchIniString(ELS5_Inifile, "Settings", ININame, "@")
        If Len(xIniValue) = 8 Then
            '----------------------------Anlagen -------
            Dim valin As Integer, AreaNr As Integer, aVGB As Integer
            '------------valin---------------------------
            valin = valHexStrI(xIniValue)
            '----------------------------Anlagen -------
            xKeyString = Hex(73) & Hex(79)
            AreaNr = valHexStrI(xKeyString & "0000")
            AreaNr = AreaNr + ANLAGEN_NR
            '------------------------------VGB -------
            Dim RotationPos As Integer
            Dim MultDivRot As Integer
            RotationPos = ANLAGEN_NR Mod 8
            MultDivRot = valHexStrI(RotateStringLeft("21972302", RotationPos))
            aVGB = MultDivRot
            '---------------------------------------------
            Return (Hex(valin Xor AreaNr Xor aVGB) = "1")
        End If
    End Function
    '-------------------------------------------------------------------
    Friend Function Get_LineNr(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
        Dim xnr As String = Get_Field("quadalin.Devices", "LineNr", "where DeviceNr=" & DeviceNr, DbError, False)
        If Not DbError Then Get_LineNr = StringToInt(xnr, 0, 0, 0)
    End Function
    '-------------------------------------------------------------------
    Friend Function Get_BuzzerActive(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Boolean
        Dim v As Boolean = (Get_Field("quadalin.Devices", "BuzzerActive", "where DeviceNr=" & DeviceNr, DbError, False) = "1")
        If Not DbError Then Get_BuzzerActive = v
    End Function
    '-------------------------------------------------------------------
    Friend Function Set_BuzzerActive(ByVal DeviceNr As Integer, ByVal BuzzerActive As Boolean, ByRef DbError As Boolean) As Boolean
        Dim sql As String
        Dim tab As String = "quadalin.Devices"

        If BuzzerActive Then
            sql = String.Format("Update {0} Set BuzzerActive=1 where DeviceNr={1}", tab, CStr(DeviceNr))
            Set_BuzzerActive = SQL_ExecSqlStatement(sql, 0, False, True)
        Else
            sql = String.Format("Update {0} Set BuzzerActive=0 where DeviceNr={1}", tab, CStr(DeviceNr))
            Set_BuzzerActive = SQL_ExecSqlStatement(sql, 0, False, True)
        End If
    End Function
    '-------------------------------------------------------------------
    Friend Function Get_LinePCName(ByVal LineNr As Integer, ByRef DbError As Boolean) As String
        Dim v As String = Get_Field("quadalin.Lines", "PC_Name", "where LineNr=" & LineNr, DbError, False)
        If DbError Then Return "" Else Return v
    End Function
    Friend Function Get_LinePSrvIP2(ByVal LineNr As Integer, ByRef DbError As Boolean) As String
        Dim v As String = Get_Field("quadalin.Lines", "LX_C2", "where LineNr=" & LineNr, DbError, False)
        If DbError Then Return "" Else Return v
    End Function
    Friend Function Get_LinePSrvPort(ByVal LineNr As Integer, ByRef DbError As Boolean) As Integer
        Dim v As String = Get_Field("quadalin.Lines", "LX_I2", "where LineNr=" & LineNr, DbError, False)
        If Not DbError Then Get_LinePSrvPort = valI(v, False)
    End Function
    Friend Function Get_LineIPData(ByVal LineNr As Integer, ByVal NetManFlag As Integer, ByRef PSrvIP As String, ByRef PSrvPort As Integer, ByRef DbError As Boolean) As Boolean

        If Not ELSLINE_ONLINE2 Then Exit Function
        If NetManFlag = 3 Then Exit Function
        '-----------------------------------
        Dim LocalPC, lineIP, xLineIP As String
        Dim xPort As Integer
        Dim xIPaddr As IP_FCT

        If LineNr = 0 Then
            lineIP = DOMCOM1.xsock5.LocalHostIP2
            If lineIP <> "" Then
                For xPort = 1 To LineArray(xLineCount)
                    xLineIP = Get_LinePSrvIP2(xPort, DbError)
                    If DbError Then Exit Function
                    If lineIP = xLineIP Then LineNr = xPort : Exit For
                Next
                If LineNr = 0 Then LineNr = 1
            Else
                LineNr = 1
            End If
        End If
        '-----------------------------------
        LocalPC = Get_LinePCName(LineNr, DbError) : If DbError Then Exit Function
        If LocalPC = "" Then LocalPC = PC_NAME
        '-----------------------------------
        PSrvIP = ""
        xLineIP = Get_LinePSrvIP2(LineNr, DbError) : If DbError Then Exit Function
        xIPaddr = New IP_FCT
        If xLineIP = "" Then
            PSrvIP = xIPaddr.Get_RemoteIP(LocalPC, 0)
        Else
            For xPort = 0 To 3
                lineIP = xIPaddr.Get_RemoteIP(LocalPC, xPort)
                If lineIP = "" Then Exit For
                If lineIP = xLineIP Then PSrvIP = lineIP : Exit For
            Next
            If PSrvIP = "" Then PSrvIP = xIPaddr.Get_RemoteIP(LocalPC, 0)
        End If
        xIPaddr = Nothing
        '-----------------------------------
        PSrvPort = Get_LinePSrvPort(LineNr, DbError) : If DbError Then Exit Function
        If PSrvPort < 1024 Or PSrvPort > 32000 Then PSrvPort = 9600 + LineNr
        Get_LineIPData = True
    End Function
    Friend Function Check_LineNr(ByRef xdev As CONSTS.DeviceType, Optional ByVal xvalue As Integer = -1) As Boolean
        Dim LineOk As Boolean
        If xvalue = -1 Then
            LineOk = (xdev.LineNr <> 0)
        Else
            LineOk = (xvalue = xdev.LineNr)
        End If
        If LineOk Then
            Check_LineNr = True
        Else
            If DO_DEBUGMODE Then
                MsgBox1(using2S("DeviceNr: # (#)", CStr(xdev.DeviceNr), xdev.DeviceDesc) & vbCrLf & using2I("Falsche LineNr: # (Erwartet wurde LineNr: #)", xdev.LineNr, xvalue), MsgBoxStyle.Exclamation, "")
            End If
            If xvalue = -1 Then
                xdev.LineNr = LineArray(1)
            Else
                xdev.LineNr = xvalue
            End If
        End If
    End Function
    Friend Function Select_LineNr(ByVal DeviceNr As Integer, ByVal xDeviceTyp As String, ByVal xDeviceSNr As String, ByRef DbError As Boolean, ByRef CancelDone As Boolean) As Integer
        Dim tab, LineNr, fields As String
        Dim sLineDesc, s0, s1, s2, ZuoNr2, xTyp, xLnr, xTst As String
        Dim xGenNr As String = ""
        Dim found, DoubleLineNr As Integer
        Dim xFind As Boolean, ZuoModem As Boolean
        Dim v As DialogResult

        DbError = False : CancelDone = False

        If xDeviceTyp = "" Then
            xTyp = Get_DeviceTyp(DeviceNr, DbError)
            If DbError Then Exit Function
        Else
            xTyp = xDeviceTyp
        End If
        '----------------------------------
        If xDeviceSNr = "" Then
            xLnr = Get_DeviceSNr(DeviceNr, DbError)
            If DbError Then Exit Function
        Else
            xLnr = xDeviceSNr
        End If
        '----------------------------------
        Select Case xTyp
            Case "04", "05", "06", "07", "08", "09" : Return 0
            Case "0E", _
                 "31", _
                 "33", _
                 "35", _
                 "3D", _
                 "FF" : Return 0
            Case "24", _
                "63" : Return 0
            Case "48", "50", _
                 "53", "58", "5C", "71", _
                 "28", "29"
                DoubleLineNr = Check_LineDeviceDouble56IpAddr(DeviceNr, DbError)
                If DoubleLineNr > 0 Then Return DoubleLineNr
        End Select
        '-----------------------------------
        If Not Read_Lines() Then DbError = True : Exit Function
        If xLineCount = 1 Then
            xFind = Check_LineDeviceTypOk(LineArray(1), xTyp, DbError)
            If DbError Then Exit Function
            If xFind Then Return LineArray(1)
        End If
        ZuoModem = (xTyp = "18" And (MultiLine And xLineCount > 1))
        If ZuoModem Then xGenNr = AddHk(Mid(xLnr, 7))
        s0 = LG(1144) : If DeviceNr <> 0 Then s0 = s0 & " -> " & DEVICE1.Get_LeserName50(DeviceNr)
        '------------ init  SelectF -----------
        With selectF
            .Text = s0
            .lblSelect.Text = LG(1145) & " ..."
            '------------------------------------ Spalten Breite justieren
            .lvSelect.Clear(True)
            .lvSelect.ColumnHeaders.Add(LG(1118), CPixelsX(2100))
            .lvSelect.ColumnHeaders.Add(LG(1119), CPixelsX(2100))
            .lvSelect.MultiSelect = False
        End With
        tab = "quadalin.Lines"
        For found = 1 To xLineCount
            LineNr = "where LineNr=" & LineArray(found)
            fields = "Beschreibung"
            s0 = Get_Field(tab, fields, LineNr, DbError, False)
            If DbError Then Exit Function
            fields = "PC_Name"
            s1 = Get_Field(tab, fields, LineNr, DbError, False)
            If DbError Then Exit Function
            '-----------------
            xTst = using1S("line-#", LineArray(found))
            s2 = Format2(strSpaceS(LineArray(found), 3), s0)
            fields = "DeviceSerienNr"
            xFind = True
            If ZuoModem Then
                ZuoNr2 = LineNr & using2S(" and DeviceTyp='#' and RIGHT(DeviceSerienNr,2)=#", "18", xGenNr)
                sLineDesc = Get_Field("quadalin.Devices", fields, ZuoNr2, DbError, False)
                If DbError Then Exit Function
                xFind = (sLineDesc = "") 'treffer
            End If
            If xFind Then
                xFind = Check_LineDeviceTypOk(LineArray(found), xTyp, DbError)
                If DbError Then Exit Function
            End If
            If xFind Then
                selectF.lvSelect.ListItems.Add(xTst, s2, SEL_ICON_LINE).SubItems.Add(s1)
            End If
        Next
        selectF.HelpContextID = 0
        v = selectF.ShowDialog()
        DoEvents(False)
        If v <> DialogResult.OK Then CancelDone = True : Exit Function
        '-------------------------------------
        LineNr = CStr(selectF.Tag)
        s2 = Replace(LineNr, "line-", "", 1, 1, CompareMethod.Text)
        Select_LineNr = valI(s2, False)
    End Function
    Friend Function CheckLineServerFiles(ByVal SourcePath As String, ByVal DestPath As String, ByVal LineNr As Integer) As Boolean
        Dim Infotext, initext, Pfad, NewDir, NewPath, DateTime, DateTime2 As String
        Dim vFiles As Integer, FileNames() As String, FilesEqual() As Boolean, xNotCopy As String = ""
        Dim Minute As Integer, LF As Long, LF2 As Long, xPointer As Integer

        Pfad = Add_BS(SourcePath) : NewDir = Add_BS(DestPath)
        If StrEqual(SourcePath, DestPath) Then GoTo Rendezvous 'Data are already local

        If LineNr = 1 Then
            vFiles = 31 + Math.Abs(CInt(USE_FBSQL))
        Else
            vFiles = 28
        End If
        ReDim FileNames(vFiles + 3), FilesEqual(vFiles + 3)
        FileNames(1) = "vbntsvc.dll"
        FileNames(2) = "vbntsvc5.dll"
        FileNames(3) = "els5line.exe"
        FileNames(4) = "els5line.lg"
        FileNames(5) = "oemansi.dat"
        '-----------------------
        FileNames(6) = "capt5line.exe"
        FileNames(7) = "els5psrv.exe"
        FileNames(8) = "els5psrv.lg"
        FileNames(9) = "capt5psrv.exe"
        '-----------------------
        FileNames(10) = "rtdsk50.exe"
        FileNames(11) = "dbstop.exe"
        FileNames(12) = "wsqlcalt.dll"
        FileNames(13) = "dbl50t.dll"
        FileNames(14) = "dbtl50t.dll"
        FileNames(15) = "wl50ent.dll"
        FileNames(16) = "wtr50t.dll"
        FileNames(17) = "cyvilor.dll"
        FileNames(18) = "cyvilor.dll"
        FileNames(19) = "hli2odbc4.dll"
        FileNames(20) = "dalvobex.dll"
        FileNames(21) = "domcom5e.dll"
        FileNames(22) = "sylevio.dll"
        FileNames(23) = "skwsock5.dll"
        FileNames(24) = "skwcomm4.dll"
        FileNames(25) = "stkcom2.dll"
        FileNames(26) = "dalradex.dll"
        FileNames(27) = "DOMHID.dll"
        FileNames(28) = "belvara.dll"
        '-----------------------
        If LineNr = 1 Then
            FileNames(29) = "evt5-export.exe"
            FileNames(30) = "evt5-export.lg"
            FileNames(31) = "evt5.db0"
            If USE_FBSQL Then FileNames(32) = "evt5!0.fdb"
        End If

        '-------------------------------------- Area configuration
        initext = "els5-areacfg.exe"
        If FileExists(Pfad & initext, False) Then
            vFiles = vFiles + 1
            FileNames(vFiles) = initext
        End If
        '-------------------------------------  Area configuration help files
        initext = "areacfg-gr.chm"
        If FileExists(Pfad & initext, False) Then
            vFiles = vFiles + 1
            FileNames(vFiles) = initext
        End If
        initext = "areacfg-uk.chm"
        If FileExists(Pfad & initext, False) Then
            vFiles = vFiles + 1
            FileNames(vFiles) = initext
        End If

        If PRO_TRSMODE_INTELLIGENT Then
            initext = "belbeza.exe"
            If FileExists(Pfad & initext, False) Then
                vFiles = vFiles + 1
                ReDim Preserve FileNames(vFiles), FilesEqual(vFiles)
                FileNames(vFiles) = initext
            End If
            '----------
            initext = "belbeza.lg"
            If FileExists(Pfad & initext, False) Then
                vFiles = vFiles + 1
                ReDim Preserve FileNames(vFiles), FilesEqual(vFiles)
                FileNames(vFiles) = initext
            End If
            '----------
            initext = "galrarel.dll"
            If FileExists(Pfad & initext, False) Then
                vFiles = vFiles + 1
                ReDim Preserve FileNames(vFiles), FilesEqual(vFiles)
                FileNames(vFiles) = initext
            End If
            '----------
            initext = "GenTrsData.dll"
            If FileExists(Pfad & initext, False) Then
                vFiles = vFiles + 1
                ReDim Preserve FileNames(vFiles), FilesEqual(vFiles)
                FileNames(vFiles) = initext
            End If
        End If
        If Not CheckCreateDirectory(NewDir) Then GoTo EndCheckLineServerFiles 'Destinations path does not exist
        Dim AllEqual As Boolean = True
        For xPointer = 1 To vFiles
            initext = Pfad & FileNames(xPointer)
            NewPath = NewDir & FileNames(xPointer)
            If USE_ODBC Then
                If SQLANY1X >= 10 Then
                    Select Case xPointer
                        Case 10 To 18
                            FilesEqual(xPointer) = True
                            Continue For
                    End Select
                End If
            End If
            '-------
            On Error GoTo CheckLineServerFilesNotFound
            LF = FileLen(initext)
            DateTime = CStr(FileDateTime(initext))

            On Error GoTo CheckLineServerFilesExistsNot
            LF2 = FileLen(NewPath)
            DateTime2 = CStr(FileDateTime(NewPath))

            On Error GoTo 0
            FilesEqual(xPointer) = (LF = LF2)
            If FilesEqual(xPointer) Then
                FilesEqual(xPointer) = StrEqual(DateTime, DateTime2)
            End If
            If AllEqual Then AllEqual = FilesEqual(xPointer)
        Next
        On Error GoTo ErrorHandlerCheckLineServerFiles
        If Not AllEqual Then
            If Minute > 0 Then
                Infotext = using2S(LG(1135), CStr(LineNr), DestPath)
            Else
                Infotext = using2S(LG(1136), CStr(LineNr), DestPath)
            End If
            Infotext = Infotext & vbCrLf & LG(1137)
            If MsgBox1(Infotext, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then GoTo EndCheckLineServerFiles
            For xPointer = 1 To vFiles
                If Not FilesEqual(xPointer) Then
                    initext = Pfad & FileNames(xPointer)
                    NewPath = NewDir & FileNames(xPointer)
                    FileCopy(initext, NewPath)
                End If
            Next
        End If
ExitCheckLineServerFiles:
        '-------------------------------------
        On Error GoTo 0
        '---
        NewPath = NewDir & "els5.ini"
        initext = SearchIniString(NewPath, "Settings", "SQLservername", "@")
        If initext <> DB_SERV Then WriteIniString(NewPath, "Settings", "SQLservername", DB_SERV)
        initext = SearchIniString(ELS5_Inifile, DB_SERV, "SQLstart", "@")
        If SQLANY1201_OEM = False OrElse IDE_ACTIVE Then GoTo CheckLineServerFiles_Labl1
        Dim PathA, PathB As String

        PathA = "$(ODBC)sqlany12\Bin32\"
        PathB = "$(ODBC)" & DATABASE.SybaseWin32Dir
        If InStr(1, initext, PathA, CompareMethod.Text) = 1 Then
            initext = Replace(initext, PathA, PathB, 1, 1, CompareMethod.Text)
        End If
CheckLineServerFiles_Labl1:
        WriteIniString(NewPath, DB_SERV, "SQLstart", initext)
        '---
        initext = SearchIniString(NewPath, "Settings", "Language", "@")
        If initext <> UCase(xLG_xx(xLG_PG)) Then WriteIniString(NewPath, "Settings", "Language", UCase(xLG_xx(xLG_PG)))
        If ASANYServiceFound Then
            initext = SearchIniString(NewPath, "Settings", "ServiceName", "ASANYs_els5dbsvc")
            If initext <> ASANYServiceName Then WriteIniString(NewPath, "Settings", "ServiceName", ASANYServiceName)
        End If
        '-------------- oem -------
        If SQLANY1201_OEM = False Then GoTo CheckLineServerFiles_Labl2
        Dim SQLAny12OEMdb As String
        SQLAny12OEMdb = SearchIniString(ELS5_Inifile, "Settings", "SQLAnywhere12", "@")
        initext = SearchIniString(NewPath, "Settings", "SQLAnywhere12", "@")
        If initext <> SQLAny12OEMdb Then WriteIniString(NewPath, "Settings", "SQLAnywhere12", AddChr34(SQLAny12OEMdb))
CheckLineServerFiles_Labl2:
Rendezvous:
        '---------------------------
        NewPath = NewDir & "els5line.ini"
        initext = SearchIniString(NewPath, "Settings", "LineNr", "@")
        If initext <> CStr(LineNr) Then WriteIniString(NewPath, "Settings", "LineNr", CStr(LineNr))
        initext = SearchIniString(NewPath, "Settings", "ELS_Directory", "")
        If initext <> AppDir Then WriteIniString(NewPath, "Settings", "ELS_Directory", AddChr34(AppDir))
        '-------
        CheckLineServerFiles = True
EndCheckLineServerFiles:
        If vFiles > 0 Then
            FileNames = Nothing : FilesEqual = Nothing
        End If
        Exit Function
CheckLineServerFilesNotFound:
        MsgBoxDbg(initext & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume ExitCheckLineServerFiles
CheckLineServerFilesExistsNot:
        If Err.Number = 53 Then '-----File does not exist
            If xNotCopy <> NewPath Then
                incrI(Minute, 1)
                xNotCopy = NewPath
            End If
            Resume Next
        End If
        MsgBoxDbg(NewPath & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume EndCheckLineServerFiles
ErrorHandlerCheckLineServerFiles:
        MsgBoxDbg(initext & " > " & NewPath & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume EndCheckLineServerFiles
    End Function
    Private Function CheckCreateDirectory(ByVal d As String) As Boolean
        '---------------
        Dim di As New DirectoryInfo(d)
        Try
            If Not di.Exists Then
                di.Create()
            End If
        Catch ex As Exception
            MsgBoxDbg(ex.Message, MsgBoxStyle.Exclamation, "")
            Exit Function
        End Try
        CheckCreateDirectory = True
    End Function
    '-------------------------------------------------------------------
    '------------------------------------------------------------- READ LINES
    Friend Function Get_LineStat(ByVal LineNr As String, ByRef StatCnt As Integer, ByRef DbError As Boolean, Optional ByVal pcName1 As String = "x", Optional ByVal xPath1 As String = "x") As String
        '.Get Line Status
        Dim sql, fields, xPath As String
        Dim pcName As String
        Dim kinvisible As String = ""
        Dim IniName As String = "", LineDataDir As String = "", keyString1 As String = ""
        Dim DblTime1, GetTime2 As Double, LineComma As String

        If pcName1 <> "x" Then
            pcName = pcName1
            xPath = xPath1
        Else
            sql = "where LineNr=" & LineNr
            fields = "PC_Name"
            pcName = Get_Field("quadalin.Lines", fields, sql, DbError, False)
            If DbError Then Return ""
            fields = "LX_C1"
            xPath = Get_Field("quadalin.Lines", fields, sql, DbError, False)
            If DbError Then Return ""
        End If

        '----------------------------. Get_LineStatus()
        If pcName = PC_NAME Or pcName = "" Then
            LineDataDir = "ELS5 LINE" & LineNr
            If ASANYServiceFound Then
                IniName = SearchIniString(Add_BS(xPath) & "els5line.ini", "Settings", "ServiceName", "")
            End If
            If IniName <> "" Then
                keyString1 = ".DEFAULT\Software\VB and VBA Program Settings\" & LineDataDir & "\Settings"
                Call GetKeyValue(-2147483645, keyString1, using1S("online5F_Running_#", LineNr), kinvisible)
                StatCnt = valI(kinvisible, False)
            Else
                StatCnt = (GetSetting(LineDataDir, "Settings", using1S("online5F_Running_#", LineNr), "0") = "1")
            End If

            If StatCnt Then
                GetTime2 = DATE_CHK.DateTimeDbToDouble(DATE_CHK.DateTimeToDB)
                If IniName <> "" Then
                    Call GetKeyValue(-2147483645, keyString1, using1S("online5F_Running_1_#", LineNr), kinvisible)
                    DblTime1 = DATE_CHK.DateTimeDbToDouble(kinvisible)
                Else
                    DblTime1 = DATE_CHK.DateTimeDbToDouble(GetSetting(LineDataDir, "Settings", using1S("online5F_Running_1_#", LineNr), "0"))
                End If
                Dim DblDiff1 As Double
                DblDiff1 = Math.Abs(GetTime2 - DblTime1)
                StatCnt = CInt(DblDiff1 < 3)
            End If
        Else
            LineComma = using2S("select DeviceNr from # where LineNr=#", "quadalin.Devices", LineNr)
            sql = using1S("where DeviceNr in (#) and Status is NOT null", LineComma)
            StatCnt = Get_Count("quadalin.OnlineStat", sql, 0, DbError)
            If DbError Then Return ""
        End If

        If StatCnt = 0 Then
            Get_LineStat = LG(351)
        Else
            Get_LineStat = LG(1110)
        End If
    End Function

    Friend Function Get_LineDevices_lvX(ByVal LineNr As Integer, ByVal lvX As ctrl_lv, ByRef PtgRdrFound As Boolean, ByRef AcmRdrFound As Boolean) As Boolean
        Dim tab, fields, sql, sql2, DevSerial, dsc1 As String, D1 As Integer, FoundIdx As Integer
        Dim DevNr As Integer
        Dim xField(,) As String, f1, AppendRows As Integer
        Dim empty, DbError As Boolean
        Dim IconIdx As Integer, xitx As ListViewItem
        Dim LineDevice As CONSTS.ZuoDeviceType = Nothing

        LineDevice.Initialize()
        On Error GoTo Get_LineDevices_lvX_ERR2
        lvX.Clear(False)

        tab = "quadalin.Devices"
        sql = "where LineNr=" & LineNr
        AppendRows = Get_Count(tab, sql, 1, DbError)
        If DbError Then Exit Function
        fields = "DeviceTyp,Beschreibung,LeserNr,DeviceNr,Status,TCP_HostAdresse"
        sql2 = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"
        '----

        ReDim xField(AppendRows, 6)
        If ReadXRowsXFields(tab, fields, sql, sql2, 6, AppendRows, xField, 100, FoundIdx, empty, 0, 0) Then
            '---
            For f1 = 1 To FoundIdx
                DevNr = valI(xField(f1, 4), False)
                DevSerial = xField(f1, 1)
                IconIdx = IconIdx_Device(DevSerial, DevNr)
                If PtgRdrFound = False Then PtgRdrFound = (DevSerial = "18")
                If AcmRdrFound = False Then
                    If DevSerial = "32" OrElse DevSerial = "34" OrElse DevSerial = "36" OrElse DevSerial = "3C" OrElse DevSerial = "26" OrElse DevSerial = "42" Then
                        AcmRdrFound = True
                    End If
                End If
                '------------
                Get_Device_Zuordnung(DevNr, LineDevice, DbError)
                If DbError Then GoTo Get_LineDevices_lvX_ERR
                If LineDevice.IsModem Or LineDevice.IsProgramer Then
                    If DO_DEBUGMODE Then
                        MsgBox1("Zuordnungsfehler: " & xField(f1, 2), MsgBoxStyle.Exclamation, "DEBUGMODE")
                    End If
                    IconIdx = 0
                End If
                If IconIdx > 0 Then
                    xitx = lvX.ListItems.Add(xField(f1, 2), IconIdx)
                    incrI(D1, 1)
                    xitx.SubItems.Add(xField(f1, 4))
                    xitx.SubItems.Add(strSpaceS(xField(f1, 3), DEVICE1.LeserNrLen))
                    If USE_AREA_ZUO Then
                        dsc1 = ""
                        If LineDevice.IsArea Then
                            dsc1 = DEVICE1.Get_DeviceDesc(LineDevice.DeviceNr, DbError)
                            If DbError Then GoTo Get_LineDevices_lvX_ERR
                        End If
                        xitx.SubItems.Add(dsc1)
                    End If
                    If xField(f1, 5) = "1" Then xitx.SubItems.Add(LG(249)) Else xitx.SubItems.Add(LG(248))
                    xitx.SubItems.Add(xField(f1, 6))
                End If
            Next
            '------------------
            Get_LineDevices_lvX = True
        End If
Get_LineDevices_lvX_ERR:
        xField = Nothing
        Exit Function
Get_LineDevices_lvX_ERR2:
        MsgBoxDbg("Error in function: Get_LineDevices_lvX()" & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, "")
        Resume Get_LineDevices_lvX_ERR
    End Function

    '-------------------------------------------------------------------
    Friend Function Read_Lines() As Boolean
        Dim tab, fields, sql, sql2 As String
        Dim FoundIdx As Integer, xDim As Integer, f1 As Integer
        Dim xField(,) As String
        Dim empty, DbError As Boolean

        If ELSLINE_ONLINE2 = False Then
            xLineCount = 1
            ReDim LineArray(1)
            LineArray(1) = 1
            Read_Lines = True
            Exit Function
        End If

        sql = "where LineNr >0"
        xLineCount = Get_Count("quadalin.Lines", sql, 1, DbError) : If DbError Then Exit Function
        xDim = MaxI(xLineCount, 1)
        ReDim LineArray(xDim)
        '-------------------------- 1D Array with Lines Nr
        tab = "quadalin.Lines"
        fields = "LineNr"
        sql2 = "order by LineNr"
        '---
        ReDim xField(xDim, 1)
        If Not ReadXRowsXFields(tab, fields, sql, sql2, 1, xDim, xField, 100, FoundIdx, empty, 0, 0) Then
            xField = Nothing
            Exit Function
        End If
        '---
        For f1 = 1 To FoundIdx
            LineArray(f1) = valI(xField(f1, 1), False)
        Next
        xField = Nothing
        '--------------------------
        Read_Lines = True
    End Function
    Friend Function Delete_Line(ByVal xKey As String, ByVal abfragen As Boolean, ByVal DoCommit As Boolean) As Boolean
        Dim sql, sql2, infotext, bname, xTable, xFields As String
        Dim LN, FoundIdx, DB_iStamm As Integer
        Dim xField(,) As String
        Dim Empty, DeleteOK, ReadError As Boolean

        LN = valI(Mid(xKey, 6), False)
        If LN = 1 Then MsgBox1(LG(1139), MsgBoxStyle.Exclamation, "") : Exit Function
        ReDim xField(1, 3)
        xTable = "quadalin.Lines"
        xFields = "LineNr,Beschreibung,MandantNr"
        sql = using1I("where LineNr=#", LN)
        sql2 = ""
        ReadError = Not ReadXRowsXFields(xTable, xFields, sql, sql2, 3, 1, xField, 100, FoundIdx, Empty, 0, 0)
        If ReadError Then xField = Nothing : Exit Function
        If FoundIdx = 0 Then MsgBoxDbg(using1S(LG(136), sql), MsgBoxStyle.Exclamation, "") : xField = Nothing : Exit Function
        bname = Format2(xField(1, 1), xField(1, 2))
        DB_iStamm = valI(xField(1, 3), False)
        xField = Nothing
        If abfragen Then
            infotext = using1S(LG(1138), bname)
            If MsgBox1(infotext, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or _
                       MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then Exit Function
        End If
        xTable = "quadalin.Lines"
        sql2 = using2S("DELETE FROM # #", xTable, sql)
        If DATABASE.SQL_ExecDeleteStatement(TBL_LINE, "", bname, sql2, -198, DeleteOK, bediener, DB_iStamm, DoCommit) Then
            If DeleteOK Then
                If DoCommit Then DATABASE.Rollback()
                MsgBox1(using1S(LG(1140), bname), MsgBoxStyle.Information, "")
                Exit Function
            End If
            Delete_Line = True
        End If
    End Function
    Private Sub Delete_Lines_lv12(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv)
        Dim i, SelectCnt As Integer, fdelete, xTvTag As String
        Dim DeletedOk As Boolean

        With lv2
            For i = 0 To .ListItems.Count - 1
                If .ListItems(i).Selected Then SelectCnt = SelectCnt + 1
            Next
        End With
        Select Case SelectCnt
            Case 0
                BeepZ()
                Exit Sub
            Case 1
                fdelete = lv2.SelectedItem.Name
                xTvTag = TVLV_FCT.tvlvLineKey(fdelete)
                If Delete_Line(fdelete, True, True) Then
                    els5F.Remove_lv1tv1(xTvTag)
                    lv2.ListItems.RemoveAt(lv2.SelectedItem.Index)
                    DeletedOk = True
                End If
            Case Else
                '-----------------------
                If MsgBox1(using1S(LG(1141), els5F.lblTitle.Text), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or _
                           MsgBoxStyle.DefaultButton2, "") <> MsgBoxResult.Yes Then Exit Sub
                With lv2
                    i = -1
                    Do
                        i = i + 1
                        If i >= .ListItems.Count Then Exit Do
                        If .ListItems(i).Selected Then
                            fdelete = .ListItems(i).Name
                            xTvTag = TVLV_FCT.tvlvLineKey(fdelete)
                            If Delete_Line(fdelete, False, False) Then
                                els5F.Remove_lv1tv1(xTvTag)
                                .ListItems.RemoveAt(.ListItems(i).Index) : i = i - 1
                                DeletedOk = True
                            End If
                        End If
                    Loop
                    If DeletedOk = True Then
                        If Commit() = False Then
                            Rollback()
                            Call Get_Lines_lv12(lv1, lv2, -1, False)
                        End If
                    Else
                        Rollback()
                    End If
                End With
        End Select

        Call Read_Lines()
        Call Send_OnlineCmd("RL", 0, 0, "null", True, 0, False)

        If DeletedOk Then
            els5F.lblTitle.Text = LG(1114) & " ..."
            Last_Edit = UCase(LG(1111))
            Last_EditTitle = els5F.lblTitle.Text
            SelectedKey = ""
        End If
    End Sub
    Friend Function Get_LinesShort_lvX(ByVal lvX As ctrl_lv) As Boolean
        '.Get Lines List
        Dim LnrDsc, sql1, sql2, tab, LineData, key3 As String
        Dim ValueArray(,) As String
        Dim xFields, xRowCnt, r1, FoundIdx As Integer
        Dim empty, readError As Boolean

        lvX.Clear(True)
        lvX.ColumnHeaders.Add(LG(1118), CPixelsX(2100))
        '---------------------------- Liste einlesen
        tab = "quadalin.Lines"
        sql1 = "count(*)"
        sql2 = "where LineNr >0"
        LineData = ""
        xFields = 1
        xRowCnt = 1
        ReDim ValueArray(xRowCnt, xFields)
        '---
        readError = Not ReadXRowsXFields(tab, sql1, sql2, LineData, xFields, xRowCnt, ValueArray, 100, FoundIdx, empty, 0, 0)
        If readError Then ValueArray = Nothing : Exit Function
        '---
        xRowCnt = valI(ValueArray(1, 1), False)
        If xRowCnt = 0 Then ValueArray = Nothing : Return True
        '--------------------------
        tab = "quadalin.Lines"
        sql1 = "LineNr,Beschreibung"
        LineData = "order by LineNr"
        xFields = 2
        ReDim ValueArray(xRowCnt, xFields)
        '---
        readError = Not ReadXRowsXFields(tab, sql1, sql2, LineData, xFields, xRowCnt, ValueArray, 100, FoundIdx, empty, 0, 0)
        If readError Then ValueArray = Nothing : Exit Function
        '---
        For r1 = 1 To FoundIdx
            '----------------
            key3 = "tvlv-line_" & ValueArray(r1, 1)
            LnrDsc = Format2(strSpaceS(ValueArray(r1, 1), 3), ValueArray(r1, 2))
            lvX.ListItems.Add(key3, LnrDsc, ICON_LINE)
        Next
        '-------------------------
        ValueArray = Nothing
        Get_LinesShort_lvX = True
    End Function
    Friend Function Get_Lines_lv12(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal xLineNr As Integer, ByVal IsRefresh As Boolean) As Boolean
        '.Alle Lines lesen und anzeigen
        Dim LnrDsc As String, sql1, sql2, s1, s2, tab, LineData As String
        Dim ValueArray(,) As String, key2 As String
        Dim LineStatNr As Integer
        Dim FoundSelect As Boolean, SelectItem As ListViewItem = Nothing
        Dim xitx As ListViewItem
        Dim lvColumn As ctrl_lv

        els5F.lv2_ClearTitle(True)
        lv2.Tag = "Key_Lines"
        '---------------------------- cTitle
        els5F.lblTitle.Text = LG(1114) & " ..."
        Last_EditTitle = els5F.lblTitle.Text
        Last_Edit = UCase(LG(1111))
        els5F.sb2.Items(0).Text = Last_Edit
        '-------------------------- Spaltennamen einlesen und anzeigen
        els5F.HelpContextID = 0

        lvColumn = els5F.lvCol
        With lvColumn
            lvColumn.Clear(True)
            lvColumn.Width = lv1.Width
            lvColumn.ColumnHeaders.Add(LG(1118), CPixelsX(2100))
            lvColumn.ColumnHeaders.Add(LG(1119), CPixelsX(1500))
            lvColumn.ColumnHeaders.Add(LG(206), CPixelsX(1200))
            lvColumn.SetColumnTag("stat")
            lvColumn.FitColumnWidth1(1, 2100)
        End With
        CopyColumnHeaders(els5F.lvCol, lv1)

        lvColumn = els5F.lvCol
        With lvColumn
            lvColumn.Clear(True)
            lvColumn.Width = lv2.Width
            lvColumn.ColumnHeaders.Add(LG(1118), CPixelsX(2100))
            lvColumn.ColumnHeaders.Add(LG(1119), CPixelsX(1500))
            lvColumn.ColumnHeaders.Add(LG(1120), CPixelsX(2100))
            lvColumn.ColumnHeaders.Add(LG(1121), CPixelsX(800), HorizontalAlignment.Center)
            lvColumn.ColumnHeaders.Add(LG(206), CPixelsX(1200))
            lvColumn.SetColumnTag("stat")
            lvColumn.ColumnHeaders.Add(LG(150), CPixelsX(1545))
            lvColumn.ColumnHeaders.Add(LG(151), CPixelsX(1685))
            lvColumn.FitColumnWidth1(1, 2100)
        End With
        CopyColumnHeaders(els5F.lvCol, lv2)
        '------------------------------------- lvAll
        tab = "quadalin.Lines"
        sql1 = "count(*)"
        sql2 = "where LineNr >0"
        LineData = ""
        '------------------------------------- lvAll

        Dim xFields, xRowCnt, r1, FoundIdx As Integer
        Dim readError, empty As Boolean
        '------------------------------------- lvAll
        xFields = 1
        xRowCnt = 1
        ReDim ValueArray(xRowCnt, xFields)
        '---
        readError = Not ReadXRowsXFields(tab, sql1, sql2, LineData, xFields, xRowCnt, ValueArray, 100, FoundIdx, empty, 0, 0)
        If readError Then ValueArray = Nothing : Exit Function
        '---
        xRowCnt = valI(ValueArray(1, 1), False)
        If xRowCnt = 0 Then ValueArray = Nothing : Return True
        '------------------------------------- lvAll
        tab = "quadalin.Lines"
        sql1 = "LineNr,Beschreibung,PC_Name,LX_S1,LX_C1,LetzteAenderung_am,LetzteAenderung_von"
        LineData = "order by LineNr"
        xFields = 7
        ReDim ValueArray(xRowCnt, xFields)
        '---
        readError = Not ReadXRowsXFields(tab, sql1, sql2, LineData, xFields, xRowCnt, ValueArray, 100, FoundIdx, empty, 0, 0)
        If readError Then ValueArray = Nothing : Exit Function
        '---
        For r1 = 1 To FoundIdx
            '----------------
            s2 = Get_LineStat(ValueArray(r1, 1), LineStatNr, readError, ValueArray(r1, 3), ValueArray(r1, 5))
            If readError Then
                ValueArray = Nothing : Exit Function
            End If
            '----------------
            key2 = "tvlv-line_" & ValueArray(r1, 1)
            LnrDsc = Format2(strSpaceS(ValueArray(r1, 1), 3), ValueArray(r1, 2))
            xitx = lv1.ListItems.Add(key2, LnrDsc, ICON_LINE)
            xitx.SubItems.Add(ValueArray(r1, 3))
            xitx.SubItems.Add(s2)
            '-------------------------- lvDisp
            s1 = "LINE-" & str0S(ValueArray(r1, 1), 3)
            LnrDsc = Format2(strSpaceS(ValueArray(r1, 1), 3), ValueArray(r1, 2))
            xitx = lv2.ListItems.Add(s1, LnrDsc, ICON_LINE)
            xitx.SubItems.Add(ValueArray(r1, 3))
            xitx.SubItems.Add(ValueArray(r1, 5))
            xitx.SubItems.Add(ValueArray(r1, 4))
            xitx.SubItems.Add(s2)
            '---
            xitx.SubItems.Add(DATABASE.DateTimeDbToSort(ValueArray(r1, 6))) 'sort date
            xitx.SubItems.Add(ValueArray(r1, 7))
            If CStr(xLineNr) = ValueArray(r1, 1) Then
                SelectItem = xitx : FoundSelect = True
            End If
        Next
        If FoundSelect Then
            SelectItem.EnsureVisible()
            SelectItem.Selected = True
            lv2.DoClick(True)
            SelectItem = Nothing
        End If
        '-------------------------
        ValueArray = Nothing : xitx = Nothing

        Get_Lines_lv12 = True
    End Function
    Friend Sub Handle_Lines(ByVal lv1 As ctrl_lv, ByVal lv2 As ctrl_lv, ByVal IdxMode As Integer)
        Dim xKey As String, fLineNr As Integer

        Select Case IdxMode

            Case 0
                If Check_Access(ZGR_GERAETE, ACCESS_INSERT) = False Then Exit Sub
                '-------------------
                If UserIsDBA = False Then
                    MsgBox1(LG(1124), MsgBoxStyle.Information, "") : Exit Sub
                End If
                If mandant.MandantSelected Then MsgBox1(LG(1104), MsgBoxStyle.Information, "") : Exit Sub
                lineF.Tag = "insert"
                lineF.UsedLineNr = 0
                lineF.ShowDialog()
                DoEvents(False)
                lineF.Unload()

            Case 1
                If Check_Access(ZGR_GERAETE, ACCESS_UPDATE) = False Then Exit Sub
                '-------------------
                xKey = SelectedKey
                If xKey = "" Then BeepZ() : Exit Sub
                If xKey = "multiselect" Then
                    If Check_Access(ZGR_GERAETE, ACCESS_UPDATE) = False Then Exit Sub
                    MsgBox1(LG(153), MsgBoxStyle.Information, "") : Exit Sub
                End If
                If mandant.MandantSelected Then MsgBox1(LG(1104), MsgBoxStyle.Information, "") : Exit Sub
                fLineNr = valI(Mid(SelectedKey, 6), False)
                lineF.Tag = "update"
                lineF.UsedLineNr = fLineNr
                lineF.ShowDialog()
                DoEvents(False)
                lineF.Unload()

            Case 5
                If Check_Access(ZGR_GERAETE, ACCESS_DELETE) = False Then Exit Sub
                '-------------------
                If UserIsDBA = False Then
                    MsgBox1(LG(1124), MsgBoxStyle.Information, "") : Exit Sub
                End If
                If mandant.MandantSelected Then MsgBox1(LG(1104), MsgBoxStyle.Information, "") : Exit Sub
                Delete_Lines_lv12(lv1, lv2)

            Case 6
                fLineNr = valI(Mid(SelectedKey, 6), False)
                If lv2.SelectedItem IsNot Nothing Then
                    If Not lv2.SelectedItem.Selected Then fLineNr = -1
                End If
                Call Get_Lines_lv12(lv1, lv2, fLineNr, True)
        End Select
    End Sub

End Module
