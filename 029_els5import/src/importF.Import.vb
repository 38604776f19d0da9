Option Strict Off
Option Explicit On 

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class importF
	Inherits System.Windows.Forms.Form
	
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim flds() As String, oldFlds() As String, pflds() As String
        Dim keyFld() As Boolean
        Dim wsqlstr, sqlstr, sqlstr1, sqlstr2, sqlstr3, wheres, wheres_devices, LeserNrP01 As String
        Dim WhereExtra_wheres_devices, WhereExtra_wheres_stamms As String
        Dim wheres_mandant1 As String = ""
        Dim wheres_devices1 As String = ""
        Dim wheres_stamms1 As String = ""
        Dim DevTyp, alloff, modemList, AddedDeviceNr, AddedStammNr, MandantLetzteAenderung As String
        Dim KundenSeriePN, Server_Kunden_Name, Dest_Kunden_Name, Server_Kunden_SerienNr As String
        Dim tablename As String
        Dim Temp As String = ""
        Dim Version As String
        Dim PicDataX As String
        Dim tabeleintrag, fldInsert, tabInserted, IDENTITY_INS As Boolean
        Dim einZsatzOk, DST_tableExists As Boolean
        Dim hk, cnt, cnt2, cnt3, cnt4, siz, fetchNr, i, j, tblIdx, recNr As Integer
        Dim EreignisLogNr, JournalLogNr, EreignisKomm, ucChar, VonTel As Integer
        Dim SourceMandantNr, SourceMaxMandanten, DstMaxMandanten, MandantCount As Integer
        Dim SourceUserNr, DestUserNr As Integer
        Dim TDBoptionen, tOpt, DstOpt As Integer
        Dim verMajor, verMinor As Integer
        Dim OPT_IMP_EREIGN, OPT_IMP_JOURNAL As Integer
        Dim progstep, progval As Single
        Dim ereignisNrVal As Double

        Dim defaultZE_ok, OnlZeit_ok As Boolean
        Dim temp_src_connected, temp_dst_connected, takeret, file_err, exec_ret, exec_ret2 As Boolean
        Dim temp_src_odbc As Boolean
        Dim ok_MandantenDevice, ok_MandantenStamm As Boolean

        Dim DO_ZEIT, DO_CREATE, COPY_OK, InsStammOpt, GOT_HANDHELD, DstAutoCommit As Boolean
        Dim DO_VERSION105, DO_VERSION20, DO_VERSION2101, DO_VERSION2102, DO_VERSION2103, DO_VERSION2104 As Boolean
        Dim DO_VERSION2202, DO_VERSION31, DO_VERSION5, DO_VERSION53, DO_VERSION5_SNR As Boolean
        Dim create_ELS_Config, create_ELS_VarConfig As Boolean
        Dim DO_STAMMS, OPT_NEU_ZUO, OPT_AUTOMATEN_SRC As Boolean

        If MousePointer <> 0 Then Exit Sub


        'one time Init
        oldFlds = Nothing
        pflds = Nothing
        keyFld = Nothing
        LeserNrP01 = ""
        DevTyp = ""
        wheres_devices = ""
        WhereExtra_wheres_devices = ""
        alloff = ""
        MandantLetzteAenderung = ""
        modemList = ""
        AddedDeviceNr = ""
        AddedStammNr = ""
        PicDataX = ""
        WhereExtra_wheres_stamms = ""
        ''/////////////////////////////

        sqlstr = Trim(txtElsDb(0).Text)
        If sqlstr = "" Or Not FileExists(sqlstr, True, file_err) Then
            xSetFocus(txtElsDb(0))
            SetSelText(txtElsDb(0))
            Exit Sub
        End If
        txtElsDb(0).Text = sqlstr
        sqlstr = CheckSql(txtName(0).Text)
        If sqlstr = "" Then
            xSetFocus(txtName(0))
            Exit Sub
        End If
        txtName(0).Text = sqlstr
        sqlstr = CheckSql(txtCode(0).Text)
        If sqlstr = "" Then
            xSetFocus(txtCode(0))
            Exit Sub
        End If
        txtCode(0).Text = sqlstr
        If DO_ODBC2 Then
            If cbDSN.SelectedIndex = -1 Then
                xSetFocus(cbDSN)
                Exit Sub
            End If
            txtElsDb(1).Text = VB6.GetItemString(cbDSN, cbDSN.SelectedIndex)
        Else
            sqlstr = Trim(txtElsDb(1).Text)
            If sqlstr = "" Or Not FileExists(sqlstr, True, file_err) Then
                xSetFocus(txtElsDb(1))
                SetSelText(txtElsDb(1))
                Exit Sub
            End If
            txtElsDb(1).Text = sqlstr
        End If
        sqlstr = CheckSql(txtName(1).Text)
        If sqlstr = "" Then
            xSetFocus(txtName(1))
            Exit Sub
        End If
        txtName(1).Text = sqlstr
        sqlstr = CheckSql(txtCode(1).Text)
        If sqlstr = "" Then
            xSetFocus(txtCode(1))
            Exit Sub
        End If
        txtCode(1).Text = sqlstr
        If UCase(txtElsDb(1).Text) = UCase(txtElsDb(0).Text) Then
            Beep()
            MsgBox(lg(30), MsgBoxStyle.Exclamation)
            xSetFocus(txtElsDb(1))
            SetSelText(txtElsDb(1))
            Exit Sub
        End If

        sqlstr = using1S(lg(21), AKT_VER)
        sqlstr = sqlstr & using1S(lg(ZGR_HISTORY), PRE_VER)
        sqlstr = sqlstr & vbNewLine & vbNewLine
        sqlstr = sqlstr & lg(23)
        sqlstr = sqlstr & using1S(lg(24), AKT_VER)
        sqlstr = sqlstr & lg(25)
        sqlstr = sqlstr & vbNewLine & vbNewLine
        sqlstr = sqlstr & lg(28)
        If MsgBox(sqlstr, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical) = MsgBoxResult.No Then
            xSetFocus(cmdEsc)
            Exit Sub
        End If

        MousePointer = 13
        cmdEsc.Text = lg(8)
        xSetFocus(cmdEsc)
        cmdOk.Enabled = False
        If DO_ODBC2 Then
            lblElsDb(6).Visible = True
            GoTo DESTINATION_START_SERVER
        End If

SOURCE_START_SERVER:
        lblElsDb(6).Visible = True
        lblElsDb(6).Text = using2S(lg(33), "source", txtElsDb(0).Text) 'DB Server start ...
        lblElsDb(6).Refresh()
        If Not FileExists(txtElsDb(0).Text, True, file_err) Then GoTo DESTINATION_DISCONNECT
        If file_err Then
            Beep()
            MsgBox(using1S(lg(29), txtElsDb(0).Text), MsgBoxStyle.Exclamation) ' Datei ... existiert nicht
            GoTo DESTINATION_DISCONNECT
        End If


        If USE_FBSQL Then
            If StrEqual(VB.Right(txtElsDb(0).Text, 4), ".fdb") Then
                DO_ODBC1 = True
            End If
        ElseIf USE_MSSQL Then
            DO_ODBC1 = Not IsVersion5DB(txtElsDb(0).Text)
        ElseIf DO_ODBC2 Then
            DO_ODBC1 = Not IsVersion5DB(txtElsDb(0).Text)
        End If

        If DO_ODBC1 Then
            temp_src_connected = False
        Else
            temp_src_connected = Start_ELSDB("source", txtElsDb(0).Text)
            If Not temp_src_connected Then GoTo DESTINATION_DISCONNECT

            If CancelRequest Then
                CancelRequest = False
                MsgBox(lg(39), MsgBoxStyle.Exclamation) ' OK
                GoTo DESTINATION_DISCONNECT
            End If
        End If

SOURCE_LOGON:
        If DO_ODBC1 Then
            lblElsDb(6).Text = using1S(lg(34), txtElsDb(0).Text) ' SQL-Server Logon ...
            pause(200)
            If Not ConnectAsUser1(txtElsDb(0).Text, txtName(0).Text, txtCode(0).Text, 0, exec_ret) Then
                xSetFocus(txtName(0))
                SetSelText(txtName(0))
                GoTo DESTINATION_DISCONNECT
            End If
            temp_src_odbc = True
        Else
            lblElsDb(6).Text = using1S(lg(34), "source") ' SQL-Server Logon ...
            pause(200)
            If Not ConnectAsUser("source", txtElsDb(0).Text, "sourceCon", 0, txtName(0).Text, txtCode(0).Text) Then
                xSetFocus(txtName(0))
                SetSelText(txtName(0))
                GoTo DESTINATION_DISCONNECT
            End If
        End If

        If CancelRequest Then
            CancelRequest = False
            MsgBox(lg(39), MsgBoxStyle.Exclamation) ' OK
            GoTo DESTINATION_DISCONNECT
        End If

        If DO_ODBC2 Then GoTo SELECT_LABELS

DESTINATION_START_SERVER:

        lblElsDb(6).Text = using2S(lg(33), "dest", txtElsDb(1).Text) ' DB Server start ...
        lblElsDb(6).Refresh()

        If DO_ODBC2 Then
            temp_dst_connected = Start_ELS5DB2(txtElsDb(1).Text)
            If Not temp_dst_connected Then
                OdbcSqlStart = ""
                cbDSN.Enabled = True
                xSetFocus(cbDSN)
                Beep()
                GoTo DESTINATION_DISCONNECT
            End If
            GoTo DESTINATION_LOGON
        End If

        If Not FileExists(txtElsDb(1).Text, True, file_err) Then GoTo DESTINATION_DISCONNECT
        If file_err Then
            Beep()
            MsgBox(using1S(lg(29), txtElsDb(1).Text), MsgBoxStyle.Exclamation) ' Datei ... existiert nicht
            GoTo DESTINATION_DISCONNECT
        End If
        temp_dst_connected = Start_ELSDB("dest", txtElsDb(1).Text)
        If Not temp_dst_connected Then GoTo DESTINATION_DISCONNECT

        If CancelRequest Then
            CancelRequest = False
            MsgBox(lg(39), MsgBoxStyle.Exclamation) ' OK
            GoTo DESTINATION_DISCONNECT
        End If

DESTINATION_LOGON:

        If DO_ODBC2 Then
            lblElsDb(6).Text = using1S(lg(34), txtElsDb(1).Text) ' SQL-Server Logon ...
            pause(200)
            If Not ConnectAsUser2(txtName(1).Text, txtCode(1).Text, 0, exec_ret) Then
                xSetFocus(txtName(1))
                SetSelText(txtName(1))
                GoTo DESTINATION_DISCONNECT
            End If
        Else
            lblElsDb(6).Text = using1S(lg(34), "dest") ' SQL-Server Logon ...
            pause(200)
            If Not ConnectAsUser("dest", txtElsDb(1).Text, "destCon", 1, txtName(1).Text, txtCode(1).Text) Then
                xSetFocus(txtName(1))
                SetSelText(txtName(1))
                GoTo DESTINATION_DISCONNECT
            End If
        End If

        If CancelRequest Then
            CancelRequest = False
            MsgBox(lg(39), MsgBoxStyle.Exclamation) ' OK
            GoTo DESTINATION_DISCONNECT
        End If
        If DO_ODBC2 Then GoTo SOURCE_START_SERVER


SELECT_LABELS:
        LoadTables()

        Frame2.Enabled = False

        lblElsDb(6).Text = lg(35) ' Datenbanken werden geladen ...
        lblElsDb(6).Refresh()
        If Not SetConnection("sourceCon") Then GoTo DESTINATION_DISCONNECT

        'SOURCE:
        'check version!
        wsqlstr = "quadalin.ELS_VarConfig"
        cnt = Get_Count(wsqlstr, 0, takeret, "")
        If takeret Then GoTo DESTINATION_DISCONNECT
        If cnt <> 0 Then
            sqlstr1 = "I8"
            cnt = Get_Result(wsqlstr, sqlstr1, "", takeret)
            If takeret Then GoTo DESTINATION_DISCONNECT
            DO_VERSION105 = cnt >= 10500
            DO_VERSION20 = cnt >= 20000
            DO_VERSION2101 = cnt >= 20101
            DO_VERSION2102 = cnt >= 20102
            DO_VERSION2103 = cnt >= 20103
            DO_VERSION2104 = cnt >= 20104
            DO_VERSION2202 = cnt >= 20202
            DO_VERSION31 = cnt >= 30100
            DO_VERSION5 = cnt >= 50000
            DO_VERSION53 = cnt >= 50300

            Temp = "V" & Mid(CStr(cnt), 1, 1) & "." & Mid(CStr(cnt), 3, 1)
        End If
        wsqlstr = "quadalin.ELS_Config"
        sqlstr1 = "Optionen"
        TDBoptionen = Get_Result(wsqlstr, sqlstr1, "", takeret)
        If takeret Then GoTo DESTINATION_DISCONNECT
        Split_Optionen(TDBoptionen)
        OPT_NEU_ZUO = USE_AREA_ZUO
        OPT_AUTOMATEN_SRC = OPT_AUTOMATEN
        Split_Optionen(0)

        wsqlstr = "quadalin.ELS_Config"
        sqlstr1 = "Max_Mandanten"
        SourceMaxMandanten = Get_Result(wsqlstr, sqlstr1, "", takeret)
        If takeret Then GoTo DESTINATION_DISCONNECT

        sqlstr1 = "Kunden_Name"
        Server_Kunden_Name = Get_Field(wsqlstr, sqlstr1, "", takeret)
        If takeret Then GoTo DESTINATION_DISCONNECT
        sqlstr1 = "Kunden_SerienNr"
        Server_Kunden_SerienNr = Get_Field(wsqlstr, sqlstr1, "", takeret)
        If takeret Then GoTo DESTINATION_DISCONNECT

        wsqlstr = "quadalin.Ereignisse"
        sqlstr1 = "Max(LfdNr)"
        EreignisLogNr = Get_Result(wsqlstr, sqlstr1, "", takeret)
        If takeret Then GoTo DESTINATION_DISCONNECT

        wsqlstr = "quadalin.Journal"
        sqlstr1 = "Max(LfdNr)"
        JournalLogNr = Get_Result(wsqlstr, sqlstr1, "", takeret)
        If takeret Then GoTo DESTINATION_DISCONNECT

SOURCE_VERSION_CHECK:
        Version = VB.Right(Split(Server_Kunden_SerienNr, "-")(0), 4)
        verMajor = valI(Mid(Version, 1, 2))
        verMinor = valI(Mid(Version, 3, 2))
        DO_VERSION5_SNR = verMajor >= 5
        If Not DO_VERSION5_SNR Then
            Temp = "V" & CStr(verMajor) & "." & CStr(verMinor)

            If DO_VERSION53 Then
                Temp = Format2(Temp, "V5.3")
            ElseIf DO_VERSION5 Then
                Temp = Format2(Temp, "V5.0")
            End If
        End If


DESTINATION_ELSDB:

        If Not SetConnection("destCon") Then GoTo DESTINATION_DISCONNECT
        If DO_ODBC2 And USE_MSSQL Then
            If Not SwitchAutoCommit(True) Then GoTo DESTINATION_DISCONNECT
            DstAutoCommit = True
        End If

        'versionscheck
        wsqlstr = "quadalin.ELS_VarConfig"
        cnt = Get_Count(wsqlstr, 0, takeret, "")
        If takeret Then GoTo DESTINATION_DISCONNECT
        If cnt <> 0 Then
            sqlstr1 = "I8"
            cnt = Get_Result(wsqlstr, sqlstr1, "", takeret)
            If takeret Then GoTo DESTINATION_DISCONNECT
            If cnt < Val(VARCFG_VER) AndAlso cnt < 50001 Then
                sqlstr = using1S(lg(31), txtElsDb(1).Text) & vbNewLine
                sqlstr = sqlstr & lg(32) ' Version nicht importierbar
                MsgBox(sqlstr, MsgBoxStyle.Critical)
                GoTo DESTINATION_DISCONNECT
            End If
        End If

        wsqlstr = "quadalin.ELS_Config"
        sqlstr1 = "Kunden_SerienNr"
        KundenSeriePN = Get_Field(wsqlstr, sqlstr1, "", takeret)
        If takeret Then GoTo DESTINATION_DISCONNECT

        einZsatzOk = (KundenSeriePN = "0-0-0")
        If einZsatzOk Then 'Datenbank ohne Kundeninfo
            If Not CheckRegistryLicense() Then GoTo DESTINATION_DISCONNECT
            Dest_Kunden_Name = Server_Kunden_Name

            Split_Optionen(TDBoptionen)
            If DO_VERSION5_SNR Then GoTo DEST_DB_OK

            sqlstr = using1S(lg(31), txtElsDb(1).Text) & vbNewLine & vbNewLine
            sqlstr = sqlstr & lg(3) & " " & Temp & vbNewLine
            sqlstr = sqlstr & lg(4)
            sqlstr = sqlstr & " DEMO" & vbNewLine & vbNewLine
            sqlstr = sqlstr & lg(107)
            MsgBox(sqlstr, MsgBoxStyle.Critical, AppTitle)

            GoTo DESTINATION_DISCONNECT
        Else
            sqlstr1 = "Kunden_Name"
            Dest_Kunden_Name = Get_Field(wsqlstr, sqlstr1, "", takeret)
            If takeret Then GoTo DESTINATION_DISCONNECT
            sqlstr1 = "Optionen"
            tOpt = Get_Result(wsqlstr, sqlstr1, "", takeret)
            If takeret Then GoTo DESTINATION_DISCONNECT
            Split_Optionen(tOpt)
        End If

DEST_DB_OK:


        lblTitle.Text = Server_Kunden_Name & "  >>>  " & Dest_Kunden_Name

        If einZsatzOk Then 'Datenbank ohne Kundeninfo
            If Not DO_VERSION20 Then
                If Not SplitKSNr_InsertOpt(Server_Kunden_SerienNr, 32, TDBoptionen, DstOpt) Then
                    MsgBox(using2S(lg(88), CStr(DstOpt), Server_Kunden_SerienNr), MsgBoxStyle.Exclamation)
                    'Datenbank für Bereichs-Zutrittskontrolle nicht geeignet!
                    GoTo DESTINATION_DISCONNECT
                End If
                USE_AREA_ZUO = True
                InsStammOpt = True
            End If
        Else

            If Not OPT_NEU_ZUO And USE_AREA_ZUO Then
                sqlstr = lg(84) & vbNewLine & vbNewLine ' "Server-Datenbank ist für Bereichs-Zutrittskontrolle nicht geeignet!"
                sqlstr = sqlstr & "(" & lg(86) & " " & lg(87) & ")" ' Der Sureva-Modus kann nicht geändert werden
            ElseIf DO_VERSION20 Then
                If OPT_NEU_ZUO And Not USE_AREA_ZUO Then
                    sqlstr = lg(85) ' Server-Datenbank ist für Zutrittskontrolle im Topologie-Modus geeignet!
                    MsgBox(sqlstr, MsgBoxStyle.Critical)
                    GoTo DESTINATION_DISCONNECT
                ElseIf OPT_AUTOMATEN_SRC <> OPT_AUTOMATEN Then
                    sqlstr = using2I(lg(83), TDBoptionen, tOpt) ' Zielsystem hat Option(en) x, Quellsystem hat Option(en) y!
                    MsgBox(sqlstr, MsgBoxStyle.Critical)
                    GoTo DESTINATION_DISCONNECT
                End If
            End If

            sqlstr1 = "Max_Mandanten"
            DstMaxMandanten = Get_Result(wsqlstr, sqlstr1, "", takeret)
            If takeret Then GoTo DESTINATION_DISCONNECT


            If Not DO_CONFIG Then
                If SourceMaxMandanten > DstMaxMandanten Then
                    sqlstr = using1S(lg(31), txtElsDb(1).Text) & vbNewLine
                    sqlstr = sqlstr & using2I(lg(57), SourceMaxMandanten, DstMaxMandanten) ' Die Datenbank darf max. ... Mandanten enthalten
                    Beep()
                    MsgBox(sqlstr, MsgBoxStyle.Critical)
                    GoTo DESTINATION_DISCONNECT
                ElseIf SourceMaxMandanten = 1 And DstMaxMandanten > 1 Then

                    wsqlstr = "quadalin.Mandanten"
                    wheres = " where MandantNr >0"
                    MandantCount = Get_Count((wsqlstr & wheres), 1, takeret, "")
                    If takeret Then GoTo DESTINATION_DISCONNECT

                    sqlstr = Server_Kunden_Name & "  >>>  " & Dest_Kunden_Name & vbNewLine & vbNewLine
                    sqlstr = sqlstr & lg(58) & " "  ' "Mandanten-Gruppen können"
                    sqlstr = sqlstr & lg(59) & " "  ' "getrennt importiert werden."
                    sqlstr = sqlstr & lg(60) & " "  ' "Durch Auswählen des Mandanten,"
                    sqlstr = sqlstr & lg(61) & " "  ' "dessen Daten importiert werden sollen,"
                    sqlstr = sqlstr & lg(62) & " "  ' "bestimmen Sie die Mandanten-Gruppe,"
                    sqlstr = sqlstr & lg(63) ' "in welche Gruppe importiert wird!"
                    If MsgBox(sqlstr, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information) = MsgBoxResult.Cancel Then
                        GoTo DESTINATION_DISCONNECT
                    End If

                    SourceMandantNr = MinI(MandantCount, DstMaxMandanten)
                    If Not Select_Mandant(MandantCount, SourceMandantNr) Then
                        Beep()
                        GoTo DESTINATION_DISCONNECT
                    End If

                    wheres_devices = " where MandantNr=" & SourceMandantNr
                    WhereExtra_wheres_devices = wheres_devices & " or DeviceNr in (select distinct DeviceNr from quadalin.MandantenDevice where MandantNr=" & SourceMandantNr & ")"
                    WhereExtra_wheres_stamms = wheres_devices & " or StammNr in (select distinct StammNr from quadalin.MandantenStamm where MandantNr=" & SourceMandantNr & ")"
                    cbEreignisse.SelectedIndex = cbEreignisse.Items.Count - 1
                    cbJournal.SelectedIndex = cbJournal.Items.Count - 1
                    DO_STAMMS = True
                End If
            End If
        End If


        wsqlstr = "quadalin.Devices" & WhereExtra_wheres_devices
        cnt = Get_Count(wsqlstr, 0, takeret, "")
        If takeret Then GoTo DESTINATION_DISCONNECT
        If cnt <> 0 Then
            If DO_STAMMS Then
                sqlstr = using1S(lg(ACCESS_OFFSET), MandantDesc) & vbNewLine & vbNewLine
            Else
                sqlstr = ""
            End If

            sqlstr = sqlstr & using1S(lg(31), txtElsDb(1).Text) & vbNewLine
            If cnt = 1 Then
                sqlstr = sqlstr & using1S(lg(36), txtElsDb(1).Text) ' Die Datenbank enthält Device-Daten. Evtl. migrierte Daten der SPS können nicht importiert werden.
            Else
                sqlstr = sqlstr & using2S(lg(37), CStr(cnt), txtElsDb(1).Text)
            End If
            MsgBox(sqlstr, MsgBoxStyle.Critical)
            GoTo DESTINATION_DISCONNECT
        End If

STAMMS_SELECTION:
        If DO_STAMMS And SourceMandantNr = 0 Then
            wheres_mandant1 = " where MandantNr=1"
            wheres_devices1 = wheres_mandant1 & " or DeviceNr in (select distinct DeviceNr from quadalin.MandantenDevice where MandantNr=1)"
            wheres_stamms1 = wheres_mandant1 & " or StammNr in (select distinct StammNr from quadalin.MandantenStamm where MandantNr=1)"

            wsqlstr = "quadalin.Devices" & wheres_devices1
            cnt = Get_Count(wsqlstr, 0, takeret, "")
            If takeret Then GoTo DESTINATION_DISCONNECT

            If cnt <> 0 Then
                If DO_STAMMS Then
                    sqlstr = using1S(lg(ACCESS_OFFSET), MandantDesc) & vbNewLine & vbNewLine
                Else
                    sqlstr = ""
                End If
                sqlstr = sqlstr & using1S(lg(31), txtElsDb(1).Text) & vbNewLine
                If cnt = 1 Then
                    sqlstr = sqlstr & using1S(lg(36), txtElsDb(1).Text) ' Die Datenbank enthält Device-Daten. Evtl. migrierte Daten der SPS können nicht importiert werden.
                Else
                    sqlstr = sqlstr & using2S(lg(37), CStr(cnt), txtElsDb(1).Text)
                End If
                MsgBox(sqlstr, MsgBoxStyle.Critical)
                GoTo DESTINATION_DISCONNECT
            End If
        End If

        wsqlstr = "quadalin.Gruppen" & wheres_devices
        cnt = Get_Count(wsqlstr, 0, takeret, "")
        If takeret Then GoTo DESTINATION_DISCONNECT

        If cnt <> 0 Then
            If DO_STAMMS Then
                sqlstr = using1S(lg(ACCESS_OFFSET), MandantDesc) & vbNewLine & vbNewLine
            Else
                sqlstr = ""
            End If
            sqlstr = sqlstr & using1S(lg(31), txtElsDb(1).Text) & vbNewLine
            If cnt = 1 Then
                sqlstr = sqlstr & using1S(lg(65), txtElsDb(1).Text) ' Die Datenbank enthält Gruppen- und Zeitzonen-Daten. Evtl. migrierte Daten der SPS können nicht importiert werden.
            Else
                sqlstr = sqlstr & using2S(lg(66), CStr(cnt), txtElsDb(1).Text)
            End If
            Beep()
            MsgBox(sqlstr, MsgBoxStyle.Critical)
            GoTo DESTINATION_DISCONNECT
        End If

        If DO_STAMMS And SourceMandantNr = 0 Then

            wsqlstr = "quadalin.Gruppen" & wheres_mandant1
            cnt = Get_Count(wsqlstr, 0, takeret, "")
            If takeret Then GoTo DESTINATION_DISCONNECT

            If cnt <> 0 Then
                If DO_STAMMS Then
                    sqlstr = using1S(lg(ACCESS_OFFSET), MandantDesc) & vbNewLine & vbNewLine
                Else
                    sqlstr = ""
                End If
                sqlstr = sqlstr & using1S(lg(31), txtElsDb(1).Text) & vbNewLine
                If cnt = 1 Then
                    sqlstr = sqlstr & using1S(lg(65), txtElsDb(1).Text) ' Die Datenbank enthält Gruppen- und Zeitzonen-Daten. Evtl. migrierte Daten der SPS können nicht importiert werden.
                Else
                    sqlstr = sqlstr & using2S(lg(66), CStr(cnt), txtElsDb(1).Text)
                End If
                Beep()
                MsgBox(sqlstr, MsgBoxStyle.Critical)
                GoTo DESTINATION_DISCONNECT
            End If
        End If

STAMMS_STAMMS:
        wsqlstr = "quadalin.Stamms" & WhereExtra_wheres_stamms
        cnt = Get_Count(wsqlstr, 0, takeret, "")
        If takeret Then GoTo DESTINATION_DISCONNECT

        If cnt <> 0 Then
            If DO_STAMMS Then
                sqlstr = using1S(lg(ACCESS_OFFSET), MandantDesc) & vbNewLine & vbNewLine
            Else
                sqlstr = ""
            End If
            sqlstr = sqlstr & using1S(lg(31), txtElsDb(1).Text) & vbNewLine
            If cnt = 1 Then
                sqlstr = sqlstr & using1S(lg(40), txtElsDb(1).Text) ' Die Datenbank enthält Stammdaten. Evtl. migrierte Daten der SPS können nicht importiert werden.
            Else
                sqlstr = sqlstr & using2S(lg(41), CStr(cnt), txtElsDb(1).Text)
            End If
            Beep()
            MsgBox(sqlstr, MsgBoxStyle.Critical)
            GoTo DESTINATION_DISCONNECT
        End If


        If DO_STAMMS And SourceMandantNr = 0 Then
            wsqlstr = "quadalin.Stamms" & wheres_stamms1
            cnt = Get_Count(wsqlstr, 0, takeret, "")
            If takeret Then GoTo DESTINATION_DISCONNECT

            If cnt <> 0 Then
                If DO_STAMMS Then
                    sqlstr = using1S(lg(ACCESS_OFFSET), MandantDesc) & vbNewLine & vbNewLine
                Else
                    sqlstr = ""
                End If
                sqlstr = sqlstr & using1S(lg(31), txtElsDb(1).Text) & vbNewLine
                If cnt = 1 Then
                    sqlstr = sqlstr & using1S(lg(40), txtElsDb(1).Text) ' Die Datenbank enthält Stammdaten. Evtl. migrierte Daten der SPS können nicht importiert werden.
                Else
                    sqlstr = sqlstr & using2S(lg(41), CStr(cnt), txtElsDb(1).Text)
                End If
                Beep()
                MsgBox(sqlstr, MsgBoxStyle.Critical)
                GoTo DESTINATION_DISCONNECT
            End If
        End If


        wsqlstr = "quadalin.Stamm_Blacklist"
        If Not DeleteFromTable(wsqlstr, DO_STAMMS, SourceMandantNr, hk) Then GoTo DESTINATION_DISCONNECT

        wsqlstr = "quadalin.Device_History"
        If Not DeleteFromTable(wsqlstr, DO_STAMMS, SourceMandantNr, hk) Then GoTo DESTINATION_DISCONNECT

        wsqlstr = "quadalin.Stamm_History"
        If Not DeleteFromTable(wsqlstr, DO_STAMMS, SourceMandantNr, hk) Then GoTo DESTINATION_DISCONNECT

        wsqlstr = "quadalin.Journal"
        If Not DeleteFromTable(wsqlstr, DO_STAMMS, SourceMandantNr, hk) Then GoTo DESTINATION_DISCONNECT

        wsqlstr = "quadalin.Ereignisse"
        If Not DeleteFromTable(wsqlstr, DO_STAMMS, SourceMandantNr, hk) Then GoTo DESTINATION_DISCONNECT

        If hk > 0 Then

            wsqlstr = "quadalin.Ereignis_Infos where EreignisInfoNr >0"

            If Not DeleteFromTable(wsqlstr, DO_STAMMS, SourceMandantNr, hk) Then GoTo DESTINATION_DISCONNECT

            If Not DO_STAMMS Then
                wsqlstr = "quadalin.Ereignis_Infos"
                sqlstr = "EreignisDatum=null where EreignisInfoNr=0"

                sqlstr2 = "EXECUTE IMMEDIATE update " & wsqlstr & " set " & sqlstr
                If SendWsqlExec(sqlstr2, cnt, 0, exec_ret) Then
                    If Not Commit() Then GoTo DESTINATION_DISCONNECT
                Else
                    GoTo DESTINATION_DISCONNECT
                End If
            End If
        End If

COPY_EREIGNISSE:

        If DO_STAMMS Then
            WriteLogfile(lblTitle.Text, False)
            WriteLogfile(txtElsDb(0).Text & "  >>>  " & txtElsDb(1).Text, False)
            WriteLogfile("", False)
        End If
        pause(500)
        lblElsDb(6).Visible = False
        pb1.Visible = True
        Application.DoEvents()

        Select Case cbEreignisse.SelectedIndex
            Case 1
                OPT_IMP_EREIGN = 3
            Case 2
                OPT_IMP_EREIGN = 6
            Case 3
                OPT_IMP_EREIGN = 12
            Case 4
                OPT_IMP_EREIGN = 24
            Case 5
                OPT_IMP_EREIGN = 0
            Case Else
                OPT_IMP_EREIGN = -1
        End Select

        Select Case cbJournal.SelectedIndex
            Case 1
                OPT_IMP_JOURNAL = 3
            Case 2
                OPT_IMP_JOURNAL = 6
            Case 3
                OPT_IMP_JOURNAL = 12
            Case 4
                OPT_IMP_JOURNAL = 24
            Case 5
                OPT_IMP_JOURNAL = 0
            Case Else
                OPT_IMP_JOURNAL = -1
        End Select

CHECK_TABELLEN_EXISTS:

        For tblIdx = 0 To lstTables.Items.Count - 1
            If Not SetConnection("destCon") Then GoTo DESTINATION_DISCONNECT

            tablename = VB6.GetItemString(lstTables, tblIdx)
            wsqlstr = "quadalin." & tablename
            lblElsDb(4).Text = tablename & " :"
            lblElsDb(4).Refresh()
            lblElsDb(7).Text = "0"
            lblElsDb(7).Refresh()

            DST_tableExists = True
            If VB6.GetItemData(lstTables, tblIdx) = -1 Then
                wsqlexecThread.RunAsThread = True
                cmdEsc.Enabled = False
                hk = Get_Count(wsqlstr, 0, takeret, "")
                cmdEsc.Enabled = True
                wsqlexecThread.RunAsThread = False
                If takeret Then GoTo DESTINATION_DISCONNECT
                DST_tableExists = (hk = 0)
                Select Case tablename
                    Case "ELS_Config"
                        If Not DST_tableExists Then
                            DST_tableExists = einZsatzOk
                            If DST_tableExists Then VB6.SetItemData(lstTables, tblIdx, -3)
                        End If
                        create_ELS_Config = DST_tableExists
                    Case "ELS_VarConfig"
                        If Not DST_tableExists Then
                            DST_tableExists = einZsatzOk
                            If DST_tableExists Then VB6.SetItemData(lstTables, tblIdx, -3)
                        End If
                        create_ELS_VarConfig = DST_tableExists
                End Select
            ElseIf VB6.GetItemData(lstTables, tblIdx) = -3 Then
                Select Case tablename
                    Case "ELS_Config"
                        create_ELS_Config = True
                    Case "ELS_VarConfig"
                        create_ELS_VarConfig = True
                End Select
            End If
            If DO_ZEIT Then
                If tablename = "SPS_Config" Or _
                    tablename = "MFS_SPS_Zuordnung" Or _
                    tablename = "Ereignisse" Then
                    DST_tableExists = False
                End If
            End If

            If DO_STAMMS Then
                If DST_tableExists Then DST_tableExists = Check_Table(tablename, SourceMandantNr)
            End If

            If OPT_IMP_EREIGN = 0 Then
                If tablename = "Ereignis_Infos" _
                    Or tablename = "Ereignis_Info_Devices" _
                    Or tablename = "Ereignisse" Then DST_tableExists = False
            End If
            If OPT_IMP_JOURNAL = 0 Then
                If tablename = "Journal" Then DST_tableExists = False
            End If

            If Not DO_VERSION2202 Then
                If tablename = "Device_TempRechte" Then DST_tableExists = False
            End If

            If Not DO_VERSION20 Then
                Select Case tablename

                    Case "Lines", _
                         "Device_History", _
                         "Stamm_History", _
                         "OnlineCmd_Failed", _
                         "OnlineCmd"
                        DST_tableExists = False

                    Case "HandheldCmd", _
                         "HandheldStamm"
                        If USE_AREA_ZUO Then DST_tableExists = False

                    Case "Device_Zuordnung"
                        If USE_AREA_ZUO Then
                            DST_tableExists = OPT_MODEM And (modemList <> "")
                            If DST_tableExists Then GOT_HANDHELD = True
                        End If
                End Select
            Else
                If OnlZeit_ok Then
                    Select Case tablename
                        Case "OnlineCmd"
                            DST_tableExists = False
                    End Select
                End If

                If USE_AREA_ZUO And Not OPT_NEU_ZUO Then
                    If tablename = "HandheldCmd" Or _
                       tablename = "HandheldStamm" Then
                        DST_tableExists = False
                    ElseIf tablename = "Device_Zuordnung" Then
                        DST_tableExists = OPT_MODEM And (modemList <> "")
                        If DST_tableExists Then GOT_HANDHELD = True
                    End If
                End If
            End If

            If Not DO_VERSION31 Then
                Select Case tablename
                    Case "SPS_Config_ACM", _
                         "ACM_SPS_Zuordnung"
                        DST_tableExists = False
                End Select
            End If

            If Not DO_VERSION2102 Then
                Select Case tablename
                    Case "Device_OtherData", _
                         "Stamm_OtherData"
                        DST_tableExists = False
                End Select
            End If

            If Not DO_VERSION2103 Then
                Select Case tablename
                    Case "IO_Device_Zuordnung", _
                         "IO_ZE_Device_Zuordnung"
                        DST_tableExists = False
                End Select
            End If

            If Not DO_VERSION2104 Then
                Select Case tablename
                    Case "IO_Device_InputDesc", _
                         "IO_Device_OutputDesc"
                        DST_tableExists = False
                End Select
            End If

            If DO_ODBC2 And (USE_MSSQL Or USE_FBSQL) Then
                If tablename = "Users" Then
                    DST_tableExists = False
                End If
            End If

            Select Case tablename
                Case "OnlineCmd", "OnlineCmd_Failed"
                    DST_tableExists = False
                Case "Stamm_PicDataX"
                    DST_tableExists = (USE_FBSQL And DO_ODBC1)
            End Select

            If DST_tableExists Then

CREATE_TABLENAME:
                If Not SetConnection("sourceCon") Then GoTo DESTINATION_DISCONNECT
                If Not DO_VERSION20 Or (DO_STAMMS And SourceMandantNr > 1) Then
                    If tablename = "Devices" Or tablename = "Stamms" Then
                        'ReadLetzteAenderung
                        wsqlexecThread.RunAsThread = True
                        cmdEsc.Enabled = False
                        MandantLetzteAenderung = Get_Field(wsqlstr, "min(LetzteAenderung_am)", "", takeret)
                        cmdEsc.Enabled = True
                        wsqlexecThread.RunAsThread = False
                        If takeret Then GoTo DESTINATION_DISCONNECT
                    End If
                End If
                If USE_FBSQL And DO_ODBC1 Then
                    If Not Table_Columns_FB(tablename, siz, fetchNr, oldFlds, keyFld, pflds) Then
                        GoTo DESTINATION_DISCONNECT
                    End If
                Else
                    If Not Table_Columns(wsqlstr, siz, fetchNr, oldFlds, keyFld, pflds) Then
                        GoTo DESTINATION_DISCONNECT
                    End If
                End If

                If siz = 0 Then
                    If tablename = "FTagKalender" _
                   Then
                        DO_CREATE = True
                    End If
                    cnt4 = 0
                Else
                    wsqlexecThread.RunAsThread = True
                    cmdEsc.Enabled = False
                    cnt4 = Get_Count(wsqlstr, 0, takeret, "")
                    cmdEsc.Enabled = True
                    wsqlexecThread.RunAsThread = False
                    If takeret Then GoTo DESTINATION_DISCONNECT
                End If

                IDENTITY_INS = False
                If cnt4 > 0 Then
                    progstep = cnt4 / 100.0F
                    lblElsDb(5).Text = CStr(cnt4)
                    lblElsDb(5).Refresh()
                    sqlstr2 = "prepare S2 from select * from " & wsqlstr
                    Select Case tablename
                        Case "Devices"
                            sqlstr2 = sqlstr2 & " order by DeviceNr"
                        Case "Ereignis_Infos"
                            If OPT_IMP_EREIGN > 0 Then
                                wheres = using1I("where EreignisDatum >= months(now(*),-#)", OPT_IMP_EREIGN)
                                sqlstr2 = sqlstr2 & " " & wheres
                                sqlstr2 = sqlstr2 & " order by EreignisInfoNr"
                                wsqlexecThread.RunAsThread = True
                                cmdEsc.Enabled = False
                                cnt4 = Get_Count(wsqlstr, 0, takeret, wheres)
                                cmdEsc.Enabled = True
                                wsqlexecThread.RunAsThread = False
                                If takeret Then GoTo DESTINATION_DISCONNECT
                                progstep = cnt4 / 100.0F
                                lblElsDb(5).Text = CStr(cnt4)
                                lblElsDb(5).Refresh()
                            End If
                            IDENTITY_INS = USE_MSSQL
                        Case "Ereignisse"
                            If OPT_IMP_EREIGN > 0 Then
                                wheres = using1I("where EreignisDatum >= months(now(*),-#)", OPT_IMP_EREIGN)
                                sqlstr2 = sqlstr2 & " " & wheres
                                sqlstr2 = sqlstr2 & " order by LfdNr"

                                wsqlexecThread.RunAsThread = True
                                cmdEsc.Enabled = False
                                cnt4 = Get_Count(wsqlstr, 0, takeret, wheres)
                                cmdEsc.Enabled = True
                                wsqlexecThread.RunAsThread = False
                                If takeret Then GoTo DESTINATION_DISCONNECT
                                progstep = cnt4 / 100.0F
                                lblElsDb(5).Text = CStr(cnt4)
                                lblElsDb(5).Refresh()
                            Else
                                sqlstr2 = sqlstr2 & " order by LfdNr"
                            End If
                            IDENTITY_INS = USE_MSSQL
                        Case "FTagKalender"
                            IDENTITY_INS = USE_MSSQL
                        Case "Feiertage"
                            IDENTITY_INS = USE_MSSQL
                        Case "Ferientage"
                            IDENTITY_INS = USE_MSSQL
                        Case "HandheldCmd"
                            IDENTITY_INS = USE_MSSQL
                        Case "Journal"
                            If OPT_IMP_JOURNAL > 0 Then
                                wheres = using1I(" where Datum >= months(now(*),-#)", OPT_IMP_JOURNAL)
                                sqlstr2 = sqlstr2 & " " & wheres
                                sqlstr2 = sqlstr2 & " order by LfdNr"

                                wsqlexecThread.RunAsThread = True
                                cmdEsc.Enabled = False
                                cnt4 = Get_Count(wsqlstr, 0, takeret, wheres)
                                cmdEsc.Enabled = True
                                wsqlexecThread.RunAsThread = False
                                If takeret Then GoTo DESTINATION_DISCONNECT
                                progstep = cnt4 / 100.0F
                                lblElsDb(5).Text = CStr(cnt4)
                                lblElsDb(5).Refresh()
                            Else
                                sqlstr2 = sqlstr2 & " order by LfdNr"
                            End If
                            IDENTITY_INS = USE_MSSQL
                        Case "OnlineCmd"
                            IDENTITY_INS = USE_MSSQL
                        Case "OnlineCmd_Failed"
                            IDENTITY_INS = USE_MSSQL
                        Case "Stamms"
                            sqlstr2 = sqlstr2 & " order by StammNr"
                        Case "Gruppen"
                            sqlstr2 = sqlstr2 & " order by GruppenNr"
                        Case "Users"
                            sqlstr2 = sqlstr2 & " order by UserNr desc"
                        Case "ZE_TransferDaten"
                            IDENTITY_INS = USE_MSSQL
                        Case "Zeitzonen"
                            sqlstr2 = sqlstr2 & " order by ZeitzonenNr"
                        Case "Device_Zuordnung"
                            If GOT_HANDHELD Then
                                wheres = "where HandheldNr in (" & modemList & ")"
                                sqlstr2 = sqlstr2 & " " & wheres
                                wsqlexecThread.RunAsThread = True
                                cmdEsc.Enabled = False
                                cnt4 = Get_Count(wsqlstr, 0, takeret, wheres)
                                cmdEsc.Enabled = True
                                wsqlexecThread.RunAsThread = False
                                If takeret Then GoTo DESTINATION_DISCONNECT
                                progstep = cnt4 / 100.0F
                                lblElsDb(5).Text = CStr(cnt4)
                                lblElsDb(5).Refresh()
                            End If
                    End Select

                    If Not SendWsqlExec(sqlstr2, cnt, 2, exec_ret) Then GoTo DESTINATION_DISCONNECT
                    If Not SendWsqlExec("DECLARE C2 CURSOR FOR S2", cnt, 0, exec_ret) Then GoTo DESTINATION_DISCONNECT
                    If Not SendWsqlExec("OPEN C2", cnt, 0, exec_ret) Then GoTo DESTINATION_DISCONNECT

                    ReDim flds(siz)
                    tabInserted = False
                    For recNr = 1 To cnt4
                        Application.DoEvents()

                        If Not FetchSqlDb(fetchNr, siz, flds, 2, 0, exec_ret) Then
                            If Not DO_ODBC1 Then Exit For
                            GoTo DESTINATION_DISCONNECT
                        End If
                        progval = recNr / progstep
                        If pb1.Value <> CInt(progval) Then
                            If CInt(progval) < pb1.Maximum Then
                                pb1.Value = CInt(progval)
                                Application.DoEvents()
                            Else
                                pb1.Value = pb1.Maximum
                            End If
                        End If

                        If CancelRequest Then
                            CancelRequest = False
                            If MsgBox(lg(38), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then  ' Export unterbrechen?
                                MsgBox(lg(39), MsgBoxStyle.Exclamation) ' OK
                                If DstAutoCommit Then
                                    GoTo DESTINATION_DISCONNECT
                                Else
                                    If Not Commit() Then
                                        Rollback()
                                        GoTo DESTINATION_DISCONNECT
                                    Else
                                        GoTo DESTINATION_DISCONNECT
                                    End If
                                End If
                            End If
                            MousePointer = 13
                        End If

                        sqlstr3 = ""
                        sqlstr = ""
                        tabeleintrag = True
                        For i = 1 To siz
                            fldInsert = True
                            If tablename = "ELS_Config" Then
                                If InsStammOpt Then
                                    Select Case oldFlds(i)
                                        Case "Kunden_SerienNr"
                                            flds(i) = Server_Kunden_SerienNr
                                        Case "Optionen"
                                            flds(i) = CStr(TDBoptionen)
                                    End Select
                                End If
                            ElseIf tablename = "Devices" Then
                                Select Case oldFlds(i)
                                    Case "DeviceNr"
                                        LeserNrP01 = flds(i)

                                    Case "DeviceTyp"
                                        DevTyp = flds(i)
                                        If DevTyp = "04" Or DevTyp = "05" Then
                                            If alloff = "" Then
                                                alloff = "|" & LeserNrP01 & "|"
                                            Else
                                                alloff = alloff & LeserNrP01 & "|"
                                            End If
                                        ElseIf DevTyp = "0A" Or DevTyp = "0B" Then
                                            If modemList = "" Then
                                                modemList = SqlNumber(LeserNrP01)
                                            Else
                                                modemList = modemList & "," & SqlNumber(LeserNrP01)
                                            End If
                                        End If
                                    Case "Raumzone", "Zeit_A", "Zeit_B", "Zeit_C", "Zeit_D", "Zeit_E", "Zeit_F"
                                        DO_ZEIT = True
                                        fldInsert = False

                                    Case "FTagKalenderNr"
                                        If flds(i) = "" Then
                                            If DevTyp = "0A" Or DevTyp = "0B" Or DevTyp = "0F" Or DevTyp = "FF" Then
                                                flds(i) = "0"
                                            Else
                                                flds(i) = "1"
                                            End If
                                        End If

                                    Case "Sperr_ZZone"
                                        oldFlds(i) = "FTagKalenderNr"
                                        If DevTyp = "0A" Or DevTyp = "0B" Or DevTyp = "0F" Or DevTyp = "FF" Then
                                            flds(i) = "0"
                                        Else : flds(i) = "1"
                                        End If
                                        keyFld(i) = False

                                    Case "Frei_ZZone"
                                        oldFlds(i) = "DX_S0"

                                    Case "RaumzonenNr"
                                        oldFlds(i) = "LineNr"
                                        keyFld(i) = False

                                        If OPT_ONLINE2 Then
                                            For j = i To siz
                                                If oldFlds(j) = "Status" Then
                                                    VonTel = j
                                                    Exit For
                                                End If
                                            Next j
                                        End If
                                        If DevTyp = "04" Or DevTyp = "05" Then
                                            flds(i) = "0"
                                        ElseIf OPT_ONLINE2 Then
                                            If DevTyp = "0A" Or DevTyp = "0B" Then
                                                flds(i) = "1"
                                            ElseIf DevTyp = "11" Or DevTyp = "12" Or DevTyp = "13" Then
                                                If VonTel > 0 Then
                                                    If flds(VonTel) = "1" Then
                                                        flds(i) = "1"
                                                    Else
                                                        flds(i) = "0"
                                                    End If
                                                Else
                                                    flds(i) = "0"
                                                End If
                                            Else : flds(i) = "0"
                                            End If
                                        Else
                                            flds(i) = "0"
                                        End If
                                        OnlZeit_ok = True

                                    Case "LineNr"
                                        If Not DO_VERSION20 Or OnlZeit_ok Then
                                            If OPT_ONLINE2 And VonTel = 0 Then
                                                For j = i To siz
                                                    If oldFlds(j) = "Status" Then
                                                        VonTel = j
                                                        Exit For
                                                    End If
                                                Next j
                                            End If
                                            If DevTyp = "04" Or DevTyp = "05" Then
                                                flds(i) = "0"
                                            ElseIf OPT_ONLINE2 Then
                                                If DevTyp = "0A" Or DevTyp = "0B" Then
                                                    flds(i) = "1"
                                                ElseIf DevTyp = "11" Or DevTyp = "12" Or DevTyp = "13" Then
                                                    If VonTel > 0 Then
                                                        If flds(VonTel) = "1" Then
                                                            flds(i) = "1"
                                                        Else
                                                            flds(i) = "0"
                                                        End If
                                                    Else
                                                        flds(i) = "0"
                                                    End If
                                                Else : flds(i) = "0"
                                                End If
                                            Else
                                                flds(i) = "0"
                                            End If
                                        End If

                                        If DO_VERSION20 And DevTyp = "FF" Then
                                            If flds(i) <> "0" Then
                                                flds(i) = "0"
                                            End If
                                        End If

                                    Case "DX_I1"    'bei SUREVA ohne Inputstate=-256
                                        If Not DO_VERSION31 Then
                                            If flds(i) = "" Or flds(i) = "0" Then
                                                flds(i) = "-256"
                                            End If
                                        End If

                                    Case "DX_I2" 'bei SUREVA ohne Outputstate=0
                                        If Not DO_VERSION31 Then
                                            If flds(i) = "" Then
                                                flds(i) = "0"
                                            End If
                                        End If

                                End Select

                                If DO_STAMMS Then Check_DeviceField(i, recNr, SourceMandantNr, oldFlds(i), keyFld(i), flds(i), AddedDeviceNr)
                            ElseIf tablename = "Device_Zuordnung" Then
                                If DO_STAMMS And SourceMandantNr > 0 Then
                                    Check_DeviceZuordnungField(oldFlds(i), flds(i))
                                End If
                            ElseIf tablename = "Device_History" Then
                                If DO_STAMMS And SourceMandantNr = 0 Then
                                    If oldFlds(i) = "MandantNr" Then
                                        flds(i) = "0"
                                    End If
                                End If
                            ElseIf tablename = "MFS_SPS_Zuordnung" Then
                                If DO_STAMMS And SourceMandantNr > 0 Then
                                    Check_MfsSpsZuordnungField(oldFlds(i), flds(i))
                                End If
                            ElseIf tablename = "Gruppen" Then
                                If DO_STAMMS Then Check_GruppeField(i, recNr, SourceMandantNr, oldFlds(i), keyFld(i), flds(i))

                            ElseIf tablename = "Device_GpZuordnung" Then
                                If DO_STAMMS Then Check_DeviceGpZuordnungField(SourceMandantNr, oldFlds(i), flds(i))

                            ElseIf tablename = "Stamm_Typen" Then

                                Select Case oldFlds(i)
                                    Case "Beschreibung"
                                        If flds(i) = "" Then
                                            tabeleintrag = False
                                        End If

                                End Select

                            ElseIf tablename = "Device_Typen" Then

                                Select Case oldFlds(i)
                                    Case "Beschreibung"
                                        If flds(i - 1) = "07" Then
                                            flds(i) = "DOM-Programmiergerät ELS-V"
                                        End If
                                End Select

                            ElseIf tablename = "Transponder_Typen" Then
                                Select Case oldFlds(i)
                                    Case "TransponderTyp"
                                        If flds(i) = "04" Or flds(i) = "09" Then
                                            tabeleintrag = False
                                        End If
                                End Select

                            ElseIf tablename = "Stamms" Then
                                Select Case oldFlds(i)
                                    Case "Anrede", "x_I1", "x_I2", "x_L1", "x_L2", "x_DT1", "x_DT2", "x_S1", "x_S2"
                                        If oldFlds(i) = "x_S2" Then
                                            oldFlds(i) = "ZE_Buchung_Ok"
                                            keyFld(i) = False
                                            flds(i) = "0"
                                        Else
                                            DO_ZEIT = True
                                            fldInsert = False
                                        End If


                                    Case "ZE_Buchung_Ok"
                                        If DO_ZEIT Then
                                            flds(i) = "0"
                                        End If
                                    Case "ST_S1"
                                        If Not DO_VERSION20 Then
                                            flds(i) = "255"
                                        Else
                                            Select Case flds(i)
                                                Case "0", "1", "255"
                                                Case Else : flds(i) = "255"
                                            End Select
                                        End If
                                    Case "ST_I1"
                                        If Not DO_VERSION20 Then
                                            flds(i) = "0"
                                        End If
                                End Select
                                If DO_STAMMS Then Check_StammField(i, recNr, SourceMandantNr, oldFlds(i), keyFld(i), flds(i), AddedStammNr)
                            ElseIf tablename = "Stamm_History" Then
                                If DO_STAMMS And SourceMandantNr = 0 Then
                                    If oldFlds(i) = "MandantNr" Then
                                        flds(i) = "0"
                                    End If
                                End If
                            ElseIf tablename = "Stamm_Blacklist" Then
                                If DO_STAMMS And SourceMandantNr = 0 Then
                                    If oldFlds(i) = "MandantNr" Then
                                        flds(i) = "0"
                                    End If
                                End If
                            ElseIf tablename = "Stamm_OtherData" Then
                                If DO_STAMMS And SourceMandantNr = 0 Then
                                    If oldFlds(i) = "MandantNr" Then
                                        flds(i) = "0"
                                    End If
                                End If

                            ElseIf tablename = "Device_OtherData" Then
                                If DO_STAMMS And SourceMandantNr = 0 Then
                                    If oldFlds(i) = "MandantNr" Then
                                        flds(i) = "0"
                                    End If
                                End If
                            ElseIf tablename = "Device_Rechte" Then
                                If DO_STAMMS And SourceMandantNr > 0 Then
                                    Check_DeviceRechteField(oldFlds(i), flds(i))
                                End If
                            ElseIf tablename = "Stamm_PicData" Then
                                If USE_MSSQL Or USE_FBSQL Then

                                    Select Case oldFlds(i)
                                        Case "PicData_01"
                                            PicDataX = flds(i)
                                            fldInsert = False

                                        Case "PicData_02", "PicData_03", "PicData_04", "PicData_05", "PicData_06", "PicData_07", "PicData_08"
                                            PicDataX = PicDataX & flds(i)
                                            fldInsert = False
                                    End Select
                                End If

                                If DO_STAMMS And SourceMandantNr > 0 Then Check_StammPicDataField(oldFlds(i), flds(i))

                            ElseIf tablename = "Gruppen_Zuordnung" Then
                                If DO_STAMMS Then Check_GruppenZuordnungField(SourceMandantNr, oldFlds(i), flds(i))
                            ElseIf tablename = "Zeitzonen" Then
                                If DO_STAMMS And SourceMandantNr > 0 Then Check_ZeitzoneField(i, recNr, oldFlds(i), defaultZE_ok, flds(i))
                            ElseIf tablename = "ELS_VarConfig" Then
                                Select Case oldFlds(i)
                                    Case "I8"
                                        flds(i) = VARCFG_VER
                                End Select

                            ElseIf tablename = "Users" Then
                                Select Case oldFlds(i)
                                    Case "UserNr"
                                        SourceUserNr = valI(flds(i))
                                        If SourceUserNr > DestUserNr Then DestUserNr = SourceUserNr
                                        If SourceUserNr = 1 Then
                                            SourceUserNr = DestUserNr + 1
                                            flds(i) = CStr(SourceUserNr)
                                        End If

                                    Case "user_name"
                                        If flds(i) = "DOM" Then
                                            tabeleintrag = False
                                        End If
                                    Case "Zugriffsrechte"
                                        If Not DO_VERSION20 Then
                                            If Mid(flds(i), ZGR_HISTORY, 1) = "O" Then
                                                Mid(flds(i), ZGR_HISTORY_ZUTRITT, 1) = "O"
                                            End If
                                        End If

                                    Case "LetzteAenderung_am"
                                        flds(i) = TIMESTAMP_NOW

                                    Case "LetzteAenderung_von"
                                        flds(i) = "<import>"

                                End Select

                            ElseIf tablename = "Ereignisse" Then
                                Select Case oldFlds(i)
                                    Case "EreignisNr"
                                        ereignisNrVal = Val(flds(i))
                                        If ereignisNrVal >= 68 And ereignisNrVal <= 71 Then
                                            EreignisKomm = 4
                                        ElseIf ereignisNrVal >= 80 And ereignisNrVal <= 81 Then
                                            EreignisKomm = 4
                                        ElseIf ereignisNrVal >= 96 And ereignisNrVal <= 105 Then
                                            EreignisKomm = 4
                                        Else
                                            EreignisKomm = -1
                                        End If
                                    Case "EreignisLogNr"

                                        If EreignisKomm <> -1 Then
                                            flds(i) = CStr(EreignisKomm)
                                        End If

                                    Case "UniqueCheck"
                                        If Not DO_VERSION2103 Then
                                            If Not (DO_VERSION2101 Or DO_VERSION2102) Then
                                                ucChar = valI(Mid(flds(i), 13, 2)) + 65
                                                Mid(flds(i), ACCESS_ALL, 1) = CStr(Chr(ucChar))
                                                If ucChar > 65 Then
                                                    Mid(flds(i), 13, 2) = "00"
                                                End If
                                            End If

                                        End If

                                End Select
                            End If

                            If fldInsert Then
                                If i > 1 Then
                                    sqlstr = sqlstr & ","
                                    sqlstr3 = sqlstr3 & ","
                                End If

                                sqlstr3 = sqlstr3 & oldFlds(i)

                                If flds(i) = "" Then
                                    If keyFld(i) Then
                                        sqlstr = sqlstr & "null"
                                    Else
                                        sqlstr = sqlstr & "''"
                                    End If
                                ElseIf flds(i) = TIMESTAMP_NOW Then
                                    sqlstr = sqlstr & "now(*)"
                                ElseIf DO_STAMMS Then
                                    If InStr(1, flds(i), ",", CompareMethod.Text) > 0 Then
                                        If USE_MSSQL Then
                                            sqlstr = sqlstr & AddHk(Replace(flds(i), ",", ".", , , CompareMethod.Binary))
                                        Else
                                            sqlstr = sqlstr & StringToDbHex(flds(i))
                                        End If
                                    Else
                                        If DO_ODBC2 Then
                                            If StrEqual(pflds(i), "timestamp") Then
                                                sqlstr = sqlstr & Convert_DateTime(flds(i))
                                            Else
                                                sqlstr = sqlstr & SqlText(flds(i))
                                            End If
                                        Else
                                            sqlstr = sqlstr & SqlText(flds(i))
                                        End If
                                    End If
                                Else
                                    If DO_ODBC2 Then
                                        If StrEqual(pflds(i), "timestamp") Then
                                            sqlstr = sqlstr & Convert_DateTime(flds(i))
                                        Else
                                            sqlstr = sqlstr & SqlText(flds(i))
                                        End If
                                    Else
                                        sqlstr = sqlstr & SqlText(flds(i))
                                    End If
                                End If
                            End If
                        Next i
                        If DO_CREATE And tablename = "Feiertage" Then
                            sqlstr = sqlstr & ",'1','0'"
                            sqlstr3 = sqlstr3 & ",FTagKalenderNr,FTagNextYearOk"
                        End If

                        If Not SetConnection("destCon") Then GoTo DESTINATION_DISCONNECT

                        If recNr = 1 Then
                            If VB6.GetItemData(lstTables, tblIdx) = -3 Then
                                sqlstr2 = "EXECUTE IMMEDIATE delete from " & wsqlstr
                                If Not SendWsqlExec(sqlstr2, cnt, 100, exec_ret) Then GoTo DESTINATION_DISCONNECT
                                tabInserted = True
                            End If
                        End If

                        If DO_STAMMS Then
                            If SourceMandantNr > 0 Then
                                Select Case tablename
                                    Case "Devices"
                                        If Not Check_DeviceField(-1, recNr, SourceMandantNr, "", tabInserted, sqlstr, AddedDeviceNr) Then
                                            If Not tabInserted Or DstAutoCommit Then GoTo DESTINATION_DISCONNECT
                                            Rollback()
                                            GoTo DESTINATION_DISCONNECT
                                        Else
                                            If AddedDeviceNr <> "" Then If flds(1) = "$(DEVICENR)" Then flds(1) = AddedDeviceNr
                                            If flds(34) = "$(MANDANTNR)" Then flds(34) = CStr(SourceMandantNr)
                                            If flds(4) <> "" Then
                                                If Not Check_LeserNr(flds(4), ok_MandantenDevice) Then GoTo DESTINATION_DISCONNECT
                                                If ok_MandantenDevice Then
                                                    Do
                                                        If Len(flds(4)) >= 20 Then
                                                            flds(4) = ""
                                                            Exit Do
                                                        End If
                                                        flds(4) = flds(4) & "x"
                                                        If Not Check_LeserNr(flds(4), ok_MandantenDevice) Then GoTo DESTINATION_DISCONNECT
                                                    Loop While ok_MandantenDevice
                                                    RebuildValues(sqlstr, 4, flds(4), True)
                                                End If

                                            End If
                                        End If

                                    Case "Gruppen"
                                        If Not Check_GruppeField(-1, recNr, SourceMandantNr, "", defaultZE_ok, sqlstr) Then
                                            If Not tabInserted Or DstAutoCommit Then GoTo DESTINATION_DISCONNECT
                                            Rollback()
                                            GoTo DESTINATION_DISCONNECT
                                        Else
                                            If flds(18) <> "" Then
                                                If Not Check_GruppenNr(flds(18), ok_MandantenStamm) Then GoTo DESTINATION_DISCONNECT
                                                If ok_MandantenStamm Then
                                                    Do
                                                        If Len(flds(18)) >= 256 Then
                                                            flds(18) = ""
                                                            Exit Do
                                                        End If
                                                        flds(18) = flds(18) & "x"
                                                        If Not Check_GruppenNr(flds(18), ok_MandantenStamm) Then GoTo DESTINATION_DISCONNECT
                                                    Loop While ok_MandantenStamm
                                                    RebuildValues(sqlstr, 18, flds(18), True)
                                                End If
                                            End If
                                        End If

                                    Case "Stamms"
                                        If Not Check_StammField(-1, recNr, SourceMandantNr, "", tabInserted, sqlstr, AddedStammNr) Then
                                            If Not tabInserted Or DstAutoCommit Then GoTo DESTINATION_DISCONNECT
                                            Rollback()
                                            GoTo DESTINATION_DISCONNECT
                                        Else
                                            If AddedStammNr <> "" Then If flds(1) = "$(STAMMNR)" Then flds(1) = AddedStammNr
                                            If flds(37) = "$(MANDANTNR)" Then flds(37) = CStr(SourceMandantNr)
                                            If flds(5) <> "" Then
                                                If Not Check_KartenNr(flds(5), ok_MandantenStamm) Then GoTo DESTINATION_DISCONNECT
                                                If ok_MandantenStamm Then
                                                    Do
                                                        If Len(flds(5)) >= 20 Then
                                                            flds(5) = ""
                                                            Exit Do
                                                        End If
                                                        flds(5) = flds(5) & "x"
                                                        If Not Check_KartenNr(flds(5), ok_MandantenStamm) Then GoTo DESTINATION_DISCONNECT
                                                    Loop While ok_MandantenStamm
                                                    RebuildValues(sqlstr, 5, flds(5), True)
                                                End If
                                            End If
                                        End If

                                    Case "Zeitzonen"
                                        If SourceMandantNr > 0 Then
                                            If Not Check_ZeitzoneField(-1, recNr, "", tabeleintrag, sqlstr) Then GoTo DESTINATION_DISCONNECT
                                        End If

                                End Select
                            End If
                        End If
SKIP_CHECK:


                        'bei ELS V3,V4 bzw v5 DB sind Gruppennr bzgl. Mandantenabhaengigkeit komplett unterschiedlich!
                        If tablename = "Device_GpZuordnung" Then
                            If Not OPT_NEU_ZUO And USE_AREA_ZUO Then
                                If Not Build_AreaDeviceGpZuordnung(flds(2), flds(6)) Then GoTo DESTINATION_DISCONNECT
                                sqlstr = SqlNumber(flds(1)) & "," & SqlNumber(flds(2)) & "," & SqlNumber(flds(3)) & ","
                                sqlstr = sqlstr & Convert_DateTime(flds(4)) & ","
                                sqlstr = sqlstr & AddHk(flds(5)) & "," & SqlNumber(flds(6))
                            End If
                        End If

                        If tabeleintrag Then
                            sqlstr2 = "EXECUTE IMMEDIATE insert into " & wsqlstr
                            sqlstr2 = sqlstr2 & " (" & sqlstr3 & ") values (" & sqlstr & ")"

                            If DO_ODBC2 And IDENTITY_INS Then
                                If recNr = 1 Then
                                    If Not SendWsqlExec2(using1S("SET IDENTITY_INSERT quadalin.# ON", tablename), cnt, 0, exec_ret2) Then
                                        GoTo DESTINATION_DISCONNECT
                                    End If
                                End If
                            End If

                            If Not SendWsqlExec(sqlstr2, cnt, -193, exec_ret) Then
                                If Not (tablename = "Lines" And cnt = -195) Then
                                    GoTo DESTINATION_DISCONNECT
                                End If
                            End If

                            If DO_ODBC2 And IDENTITY_INS Then
                                If recNr = cnt4 Then
                                    If Not SendWsqlExec2(using1S("SET IDENTITY_INSERT quadalin.# OFF", tablename), cnt, 0, exec_ret2) Then
                                        GoTo DESTINATION_DISCONNECT
                                    End If
                                End If
                            End If

                            If exec_ret Then
                                If VB6.GetItemData(lstTables, tblIdx) = -2 Then
                                    sqlstr = ""
                                    For i = 2 To siz
                                        If i > 2 Then
                                            sqlstr = sqlstr & ","
                                        End If
                                        If flds(i) = "" Then
                                            If keyFld(i) Then
                                                sqlstr = sqlstr & oldFlds(i) & "=null"
                                            Else
                                                sqlstr = sqlstr & oldFlds(i) & "=''"
                                            End If
                                        ElseIf DO_ODBC2 Then
                                            If StrEqual(pflds(i), "timestamp") Then
                                                sqlstr = sqlstr & oldFlds(i) & "=" & Convert_DateTime(flds(i))
                                            Else
                                                sqlstr = sqlstr & oldFlds(i) & "=" & SqlText(flds(i))
                                            End If
                                        Else
                                            sqlstr = sqlstr & oldFlds(i) & "=" & SqlText(flds(i))
                                        End If
                                    Next i
                                    sqlstr2 = "EXECUTE IMMEDIATE update " & wsqlstr & " set " & sqlstr
                                    wheres = "where " & oldFlds(1) & "=" & AddHk(flds(1))
                                    sqlstr2 = sqlstr2 & " " & wheres

                                    If Not SendWsqlExec(sqlstr2, cnt, 0, exec_ret) Then GoTo DESTINATION_DISCONNECT
                                    tabInserted = True

                                End If
                            Else
                                cnt2 = cnt2 + 1
                                tabInserted = True
                                If tablename = "Users" Then
                                    If Val(flds(1)) > 1 Then
                                        sqlstr2 = "EXECUTE IMMEDIATE grant connect to """ & Replace(flds(2), """", """""") & """ identified by """ & Replace(SearchIniString(ELS5_IniFile, "Settings", "ImportUserPassword", "1234"), """", """""") & """"
                                        If Not SendWsqlExec(sqlstr2, cnt, 0, exec_ret) Then GoTo DESTINATION_DISCONNECT
                                        cnt3 = cnt3 + 1
                                    End If
                                ElseIf tablename = "Ereignisse" Then
                                    If Not DO_VERSION105 And siz = 18 Then
                                        sqlstr = SqlNumber(flds(ACCESS_ALL)) & "," & SqlNumber(flds(6))
                                        sqlstr2 = "EXECUTE IMMEDIATE insert into quadalin.Ereignis_Info_Devices"
                                        sqlstr2 = sqlstr2 & " values (" & sqlstr & ")"
                                        If Not SendWsqlExec(sqlstr2, cnt, -193, exec_ret) Then GoTo DESTINATION_DISCONNECT
                                    End If
                                ElseIf tablename = "Devices" Then
                                    If ((Not DO_VERSION20) Or (DO_STAMMS And SourceMandantNr > 1)) Then
                                        If siz = 34 Then
                                            'wenn anderer Mandant muss auch die letze Aenderungszeit verglichen werden!!
                                            sqlstr = Convert_DateTime(MandantLetzteAenderung) & ",'"
                                            sqlstr = sqlstr & Replace(flds(2) & flds(3), "'", "''") & "','"
                                            sqlstr = sqlstr & Replace(flds(4), "'", "''") & "','"
                                            sqlstr = sqlstr & Replace(flds(7), "'", "''") & "',"
                                            sqlstr = sqlstr & SqlNumber(flds(1)) & ","
                                            sqlstr = sqlstr & SqlNumber(flds(29)) & ",'"
                                            sqlstr = sqlstr & Replace(flds(33), "'", "''") & "',"
                                            sqlstr = sqlstr & SqlNumber(flds(34))

                                            sqlstr2 = "EXECUTE IMMEDIATE insert into quadalin.Device_History"
                                            sqlstr2 = sqlstr2 & " values (" & sqlstr & ")"
                                            If Not SendWsqlExec(sqlstr2, cnt, -193, exec_ret) Then GoTo DESTINATION_DISCONNECT
                                        End If
                                    End If

                                ElseIf tablename = "Stamms" Then
                                    If ((Not DO_VERSION20) Or (DO_STAMMS And SourceMandantNr > 1)) Then
                                        If siz = 37 Then
                                            'wenn anderer Mandant muss auch die letze Aenderungszeit verglichen werden!!
                                            sqlstr = Convert_DateTime(MandantLetzteAenderung) & ",'"
                                            sqlstr = sqlstr & Replace(flds(3) & flds(4), "'", "''") & "','"
                                            sqlstr = sqlstr & Replace(flds(5), "'", "''") & "','"
                                            sqlstr = sqlstr & Replace(flds(6), "'", "''") & "','"
                                            sqlstr = sqlstr & Replace(flds(7), "'", "''") & "',"
                                            sqlstr = sqlstr & SqlNumber(flds(1)) & ",'"
                                            sqlstr = sqlstr & Replace(flds(2), "'", "''") & "',"
                                            sqlstr = sqlstr & SqlNumber(flds(23)) & ",'"
                                            sqlstr = sqlstr & Replace(flds(36), "'", "''") & "',"
                                            sqlstr = sqlstr & SqlNumber(flds(37))

                                            sqlstr2 = "EXECUTE IMMEDIATE insert into quadalin.Stamm_History"
                                            sqlstr2 = sqlstr2 & " values (" & sqlstr & ")"
                                            If Not SendWsqlExec(sqlstr2, cnt, -193, exec_ret) Then GoTo DESTINATION_DISCONNECT
                                        End If
                                    End If

                                ElseIf tablename = "Stamm_PicData" Then
                                    If USE_MSSQL Or USE_FBSQL Then
                                        If Not PicDataX = "" Then
                                            If Not Insert_PicDataX(flds(1), PicDataX) Then GoTo DESTINATION_DISCONNECT
                                        End If
                                    End If

                                ElseIf tablename = "Device_Zuordnung" Then
                                    If Not DO_VERSION20 Or OnlZeit_ok Then
                                        If InStr(1, alloff, "|" & flds(1) & "|", CompareMethod.Text) > 0 Then
                                            sqlstr2 = "EXECUTE IMMEDIATE update quadalin.Devices set LineNr=0"
                                            wheres = " where " & oldFlds(2) & "=" & AddHk(flds(2))
                                            sqlstr2 = sqlstr2 & " " & wheres

                                            If Not SendWsqlExec(sqlstr2, cnt, 0, exec_ret) Then GoTo DESTINATION_DISCONNECT
                                        End If
                                    End If
                                End If

                            End If
                        End If

                        If recNr Mod 100 = 0 Then
                            lblElsDb(7).Text = CStr(recNr)
                            lblElsDb(7).Refresh()

                            If Not DstAutoCommit Then
                                If Not Commit() Then
                                    Rollback()
                                    GoTo DESTINATION_DISCONNECT
                                End If
                            End If
                        End If
                        If recNr = cnt4 Then
                            lblElsDb(7).Text = CStr(recNr)
                            pause(200)
                            If Not DstAutoCommit Then
                                If Not Commit() Then
                                    Rollback()
                                    GoTo DESTINATION_DISCONNECT
                                End If
                            End If
                        End If

                        If Not SetConnection("sourceCon") Then GoTo DESTINATION_DISCONNECT
                    Next recNr

                    If Not SendWsqlExec("CLOSE C2", cnt, 0, exec_ret) Then GoTo DESTINATION_DISCONNECT

                    If Not SendWsqlExec("DROP STATEMENT S2", cnt, 0, exec_ret) Then GoTo DESTINATION_DISCONNECT


                    pb1.Value = 0
                    lblElsDb(5).Text = ""
                    lblElsDb(5).Refresh()
                End If
            End If

        Next tblIdx

        If OPT_HAENDLER AndAlso SourceMandantNr = 0 Then
            If DO_STAMMS Then
                If Not SetConnection("destCon") Then GoTo DESTINATION_DISCONNECT

                Insert_MandantenDevice()
                Insert_MandantenStamm()

                pb1.Value = 0
                lblElsDb(5).Text = ""
                lblElsDb(5).Refresh()
            End If
        End If

        If DO_STAMMS Then

        Else

            If Not SetConnection("destCon") Then
                GoTo DESTINATION_DISCONNECT
            End If
            If Not WriteImportEvent(EreignisLogNr, SourceMaxMandanten) Then GoTo DESTINATION_DISCONNECT
            If Not WriteImportJournal(JournalLogNr, SourceMaxMandanten) Then GoTo DESTINATION_DISCONNECT

        End If
        COPY_OK = True

DESTINATION_DISCONNECT:

        pb1.Value = 0
        pb1.Visible = False
        lblElsDb(4).Text = ""
        lblElsDb(4).Refresh()
        lblElsDb(5).Text = ""
        lblElsDb(5).Refresh()
        lblElsDb(6).Text = ""
        lblElsDb(6).Refresh()
        lblElsDb(6).Visible = False
        lblElsDb(7).Text = ""
        lblElsDb(7).Refresh()

        If temp_dst_connected Then
            If DO_ODBC2 Then
                DisconnectUser1()
                DisconnectUser2()
            Else

                SetConnection("destCon")
                DisconnectUser("destCon", 1)
                pause(300)
                Stop_ELSDB("dest")
            End If


        End If

SOURCE_DISCONNECT:
        If temp_src_odbc And Not DO_ODBC2 Then
            DisconnectUser1()
        End If
        If temp_src_connected Then
            SetConnection("sourceCon")
            DisconnectUser("sourceCon", 0)
            pause(300)
            Stop_ELSDB("source")
        End If

        Frame2.Enabled = True
        cmdOk.Enabled = True
        cmdEsc.Text = lg(9) ' "&Beenden"
        MousePointer = 0
        Application.DoEvents()
        If Not COPY_OK Then Exit Sub

        If cnt2 > 0 Then
            sqlstr = lg(42) & vbNewLine 'Der Export der Daten wurde erfolgreich abgeschlossen!
            If cnt2 = 1 Then
                sqlstr = sqlstr & lg(43)  'Es wurde ein Datensatz in die Datenbank kopiert.
            Else
                sqlstr = sqlstr & using1I(lg(44), cnt2)
            End If
            If cnt3 > 0 Then
                sqlstr = sqlstr & vbNewLine & vbNewLine
                If cnt3 = 1 Then
                    sqlstr = sqlstr & lg(45) & vbNewLine 'Ein SQL-Benutzer wurde automatisch hinzugefuegt.
                    sqlstr = sqlstr & lg(46) & vbNewLine   'Bitte starten Sie ELS-V neu, und ändern Sie das Passwort"
                    sqlstr = sqlstr & lg(47) & "" 'des Users bei den Mandantendaten"
                Else
                    sqlstr = sqlstr & using1I(lg(48), cnt3) & vbNewLine 'SQL-Benutzer wurden automatisch hinzugefuegt.
                    sqlstr = sqlstr & lg(49) & vbNewLine  'Bitte starten Sie ELS-V neu, und aendern Sie das
                    sqlstr = sqlstr & lg(50)
                End If
            ElseIf USE_MSSQL Then
                sqlstr = sqlstr & vbNewLine & vbNewLine
                sqlstr = sqlstr & using1I(lg(48), cnt3) & vbNewLine
                sqlstr = sqlstr & lg(89) ' Bitte starten Sie ELS-VIP neu.
            End If

            If Not create_ELS_VarConfig Then
                sqlstr = sqlstr & vbNewLine & vbNewLine
                sqlstr = sqlstr & lg(51) & vbNewLine  '"Die Datenbank enthaelt keinen Kundensatz."
                sqlstr = sqlstr & lg(52) 'Bitte pflegen sie die Kundendaten mit dem ELS-Manager!
            End If
            If DO_ZEIT Then
                sqlstr = sqlstr & vbNewLine & vbNewLine
                sqlstr = sqlstr & lg(53) & vbNewLine 'VORSICHT: Die importierten Zeitzonen und Gruppen sind noch falsch verknuepft!"
                sqlstr = sqlstr & lg(54) 'Bitte geben Sie sich noch diese Verknuepfung ein.
            End If
        Else
            sqlstr = lg(55) & vbNewLine  '"Die Datenbank enthaelt keinen Datensatz."
            sqlstr = sqlstr & lg(56)
        End If

        Me.BringToFront()
        MsgBox(sqlstr, MsgBoxStyle.Information)


    End Sub

    ' A text value quoted for SQL, each ' doubled: O'Brien gives 'O''Brien'.
    Private Shared Function SqlText(ByVal value As String) As String
        Return "'" & Replace(value, "'", "''", 1, -1, CompareMethod.Text) & "'"
    End Function

    Private Shared Function SqlNumber(ByVal value As String) As String
        Dim d As Decimal
        If Decimal.TryParse(value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, d) Then Return value.Trim()
        Return "null"
    End Function
End Class
