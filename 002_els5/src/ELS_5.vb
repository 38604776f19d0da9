Option Strict Off
Option Explicit On

''' <summary>
''' Globals of the main program and the helpers that read settings and the database for it,
''' as the program's files call them (ELS_5.x or unqualified).
''' </summary>
Module ELS_5

    Public bediener As String
Public Function ReadXRowsXFields(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
    ByVal xorder As String, ByVal maxcol As Int32, _
    ByVal maxrec As Int32, ByRef dest(,) As String, ByVal IgnoreRet As Int32, _
    ByRef recfound As Int32, Optional ByRef moredata As Boolean = False, _
    Optional ByVal StartRow As Int32 = 0, Optional ByVal SqlMaxRows As Int32 = 0) As Boolean
Dim cmd As String
' This guard blocks overlapping reads, which DoEvents or message boxes could otherwise cause.
' Every exit after it is set must clear it again.
Static bsy As Boolean
recfound = 0
moredata = False
If bsy Then MsgBox1("<Can't execute read(X)>" & vbCrLf + "<last reading from database still in progress>", vbExclamation) : Exit Function
bsy = True
If USE_MSSQL Or USE_FBSQL Then
    xfield = Check_SQLSyntax(xfield)
    xwhere = Check_SQLSyntax(xwhere)
    If USE_FBSQL Then
        xtable = Check_SQLSyntax(xtable)
    End If
End If

cmd = "prepare S1 from select " & xfield
If xtable <> "" Then cmd = cmd & " from " & xtable
If xwhere <> "" Then cmd = cmd & " " & xwhere
If CheckMandant Then
    If mandant.MandantSelected Then
        ' If xwhere is not empty it must already contain its own WHERE keyword, and xorder its
        ' ORDER BY. The client filter goes between the two.
        If xwhere = "" Then cmd = cmd + " where " Else cmd = cmd + " and "
        cmd = cmd + MandantSelectX(mandant.MandantNr, xtable)
    End If
    ' CheckMandant is one-shot. The caller sets it before a single read, and it is reset here
    ' whether or not a filter was added.
    CheckMandant = False
End If
If xorder <> "" Then cmd = cmd & " " & xorder

Dim ret As Int32, ret2 As Int32, msg As String, tabelle As String, komt As Boolean

If SendWsqlExec(cmd, ret, 1, komt, "") = False Then bsy = False : Exit Function
If SendWsqlExec("DECLARE C1 CURSOR FOR S1", ret, 0, komt, "") = False Then bsy = False : Exit Function
' With IgnoreRet -141, an OPEN that sets komt counts as success with zero rows.
If IgnoreRet = -141 Then
    If SendWsqlExec("OPEN C1", ret, IgnoreRet, komt, "") = False Then bsy = False : Exit Function
    If komt = True Then SendWsqlExec("DROP STATEMENT S1", ret, 0, komt, "") : ReadXRowsXFields = True : bsy = False : Exit Function
Else
    If IgnoreRetOpenCursor <> 0 Then
        IgnoreOpenCursorDone = False
        If SendWsqlExec("OPEN C1", ret, IgnoreRetOpenCursor, IgnoreOpenCursorDone, cmd) = False Then bsy = False : Exit Function
        If IgnoreOpenCursorDone Then SendWsqlExec("DROP STATEMENT S1", ret, 0, komt, "") : ReadXRowsXFields = True : bsy = False : Exit Function
    ElseIf SendWsqlExec("OPEN C1", ret, 0, komt, cmd) = False Then
        bsy = False : Exit Function
    End If
End If

Dim ff As Int32, colcnt As Int32, i As Int32, reccnt As Int32, d() As String

' d and dest are used 1-based. dest must be dimensioned at least (maxrec, maxcol), and at most
' maxrec rows are copied. A field is read up to 512 characters, so that FTagKalender's
' FeiertageDesc1..4 (ten 40-character holiday names each) read whole.
ReDim d(maxcol)
' SqlMaxRows > 0 reads at most that many rows; the first StartRow rows are passed over.
If SqlMaxRows > 0 And SqlMaxRows < maxrec Then maxrec = SqlMaxRows
For i = 1 To StartRow
    If FetchSqlDb(512, maxcol, d, 1, IgnoreRet, komt) = False Then Exit For
Next i
reccnt = 0
Do
    reccnt = reccnt + 1
    If reccnt > maxrec Then reccnt = reccnt - 1 : Exit Do
 
    If FetchSqlDb(512, maxcol, d, 1, IgnoreRet, komt) = False Then reccnt = reccnt - 1 : Exit Do
    If reccnt > maxrec Then reccnt = reccnt - 1 : moredata = True : Exit Do
    For i = 1 To maxcol
        dest(reccnt, i) = d(i)
    Next i
Loop

' The cursor and statement are always released. Their return codes are not checked.
SendWsqlExec("CLOSE C1", ret, 0, komt, "")
SendWsqlExec("DROP STATEMENT S1", ret, 0, komt, "")
recfound = reccnt
ReadXRowsXFields = True
bsy = False
End Function
Public Function Get_Field(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
        Optional ByRef Get_FieldError As Boolean = False, Optional ByVal DisplayError As Boolean = False) As String
Dim d(,) As String, xorder As String
Get_FieldError = False
If USE_FBSQL Then
    ' Firebird needs a FROM clause, and rdb$database supplies a single row.
    If xtable = "" Then xtable = "rdb$database"
End If
xorder = ""
' Fields named separated by tabs (Get_StammDesc, ferienF: "Name" & vbTab & "', '" & vbTab &
' "Vorname") are read together and joined into one string.
Dim reccnt As Int32 = 1, colcnt As Int32 = UBound(Split(xfield, vbTab)) + 1, recfound As Int32, moredata As Boolean, i As Int32
ReDim d(reccnt, colcnt)
If ReadXRowsXFields(xtable, Replace(xfield, vbTab, ","), xwhere, xorder, colcnt, reccnt, d, 100, recfound, moredata) = False Then
    d = Nothing
    Get_FieldError = True
    Get_Field = ""
Else
    ' No row gives "", as a field that is read.
    Get_Field = ""
    For i = 1 To colcnt
        Get_Field = Get_Field & d(1, i)
    Next i
    d = Nothing
End If
End Function
    Public Function AddByComma(ByVal s1 As String, _
            ByVal s2 As String) As String
        If (s1 = "") Then
            AddByComma = s2
        Else
            AddByComma = s1 & ", " & s2
        End If
    End Function
    Public DO_DEBUGMODE As Boolean
    Public PRO_TRSMODE_INTELLIGENT As Boolean
Public Function Get_Count(ByVal xtable As String, Optional ByVal xwhere As String = "", Optional ByVal DefaultValue As Int32 = 0, _
        Optional ByRef Get_CountError As Boolean = False) As Int32
Dim dx(,) As String, x As String, xorder As String, cval As Int32
Get_CountError = False
x = "count(*)"
xorder = ""
Dim reccnt As Int32, colcnt As Int32 = 1, recfound As Int32, moredata As Boolean
reccnt = 1
ReDim dx(reccnt, colcnt)
If ReadXRowsXFields(xtable, x, xwhere, xorder, colcnt, reccnt, dx, 100, recfound, moredata) = False Then
    dx = Nothing
    Get_CountError = True
    Get_Count = DefaultValue
Else
    cval = valI(dx(1, 1))
    dx = Nothing
    ' A count of 0, or a failed read, returns DefaultValue.
    If cval = 0 Then Get_Count = DefaultValue Else Get_Count = cval
End If
End Function
    Public AppTitle As String
    Public UserIsDBA As Boolean
    Public ShowMandant As Boolean
    Public mandant As MandantType
Public Function Get_Result(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, _
    ByRef Get_ResultError As Boolean) As Int32
Dim dx(,) As String, xorder As String
Dim reccnt As Int32, colcnt As Int32 = 1, recfound As Int32, moredata As Boolean
Get_ResultError = False
xorder = ""
reccnt = 1
ReDim dx(reccnt, colcnt)
If ReadXRowsXFields(xtable, xfield, xwhere, xorder, colcnt, reccnt, dx, 100, recfound, moredata) = False Then
    dx = Nothing
    Get_ResultError = True
Else
    Get_Result = valI(dx(1, 1))
    dx = Nothing
End If
End Function
    Public XXX_PRO_DEVICES As Boolean
    Public PRO_TRSMODE_INDIZIERT As Boolean
    Public ANLAGEN_NR As Int32
    Public XXX_ELS_DEVICES As Boolean
    Public XXX_BUT_DEVICES As Boolean
    Public XXX_OEM_DEVICES As Boolean
    Public CheckMandant As Boolean
    Public ELS5_IniFile As String
    Public AppDir As String
Public Function WriteIniString(ByRef Inifile As String, ByRef section As String, _
    ByRef KeyString As String, ByRef WriteString As String) As Boolean
Dim s1 As String, s2 As String, s3 As String
s1 = section + vbNullChar
s2 = KeyString + vbNullChar
s3 = WriteString + vbNullChar

Dim x2 As String
x2 = Inifile + vbNullChar

WriteIniString = WritePrivateProfileString(s1, s2, s3, x2)
End Function
Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, ByVal SearchString As String, _
    ByVal DefaultString As String) As String
Dim ild As Int32, x1 As String, x2 As String
Dim x As String, sect As String, key As String, dflt As String

sect = section + vbNullChar
key = SearchString + vbNullChar

dflt = DefaultString + vbNullChar

Dim Size As Int32
Size = 256
x1 = StringC(vbNullChar, Size)
x2 = Inifile + vbNullChar
' The buffer holds 256 characters, so longer values come back truncated. ild is the number of
' characters copied.
ild = GetPrivateProfileString(sect, key, dflt, x1, Size, x2)
SearchIniString = Mid(x1, 1, ild)
End Function
    Public Function strSpaceS(ByVal s As String, ByVal stellen As Integer) As String
        strSpaceS = Right(StringS(" ", stellen) & Trim(s), stellen)
    End Function
    Public TBL_LESER As String
    Public MANDANTEN_VERSION As Boolean
    Public XXX_ACM_DEVICES As Boolean
    Public xLG_PG As Int32
    Public Const ELS5_INFO As String = "ELS5 "
Public Function Read_VarConfig(ByVal xfield As String, ByRef Get_FieldError As Boolean) As String
Read_VarConfig = Get_Field("quadalin.ELS_VarConfig", xfield, "", Get_FieldError)
End Function
    Public XXX_V10_DEVICES As Boolean
    Public USE_AREA_ZUO As Boolean
    Public XXX_PTG_DEVICES As Boolean
    Public leser As String
    Public PC_NAME As String
    Public TBL_STAMMSATZ As String
Public Function xTimer1(ByVal msec As Int32, ByVal mode As Int32) As Boolean
' Mode 1 arms the timer and mode 2 polls it. Start_els5db and Stop_els5db share this one instance.
Static ax As Int32, ay As Int32
Dim az As Int32
Select Case mode
    Case 1
        ax = DateAndTime.Timer * 100
        ay = msec \ 10
    Case 2
        az = DateAndTime.Timer * 100
        If ax > az Or az - ax > ay Then
            ay = 0
            xTimer1 = True
        End If
End Select
End Function
    Public DEMO_VERSION As Boolean
    Public OBJECT_PWD As Integer
    Public karte As String
    Public HAENDLER_VERSION As Boolean
    Public MASTER_CARD As String
    Public AUSSENSTELLEN As Boolean
    Public AppDir0 As String
    Public DB_SERV As String
    Public PRO_VERSION As Boolean
    Public ACM_VERSION As Boolean
    Public MAX_PERSON As Integer
    Public wtag() As String = {"Mo", "Di", "Mi", "Do", "Fr", "Sa", "So"}
    Public xLG_DB As Integer
    Public KOMGEH As Boolean
    Public TBL_GRUPPENZUORDNUNG As String
    Public BUT_VERSION As Boolean
    Public EXTERN_KOMGEH As Boolean
    Public OEM_VERSION As Boolean
    Public gruppe As String
    Public MAX_LESER As Integer
	Public Function Add_BS(ByVal f As String) As String
		If f = "" Then
			Add_BS = ""
		Else
			If Right(f, 1) = "\" Then
				Add_BS = f
			Else
				Add_BS = f & "\"
			End If
		End If
	End Function
    Public TBL_HANDHELD_CMD As String
    Public OBJECT_ID6 As String
    Public ButIdProgOk As Boolean
    Public DB_START As String
    Public MAX_MANDANT As Int32
    Public ANLAGEN_NR_ALT As Int32
    Public PassControlOk As Boolean
    Public PRO_TRSCONFIG As Byte
    Public IsRuntimeEngine As Boolean
    Public TBL_AUFENTHALT As String
    Public KUNDEN_NAME As String
    Public MAX_USER As Integer
    Public TBL_HANDHELD_STAMM As String
    Public TBL_ZUTRITTSRECHT As String
    Public VALID_CHECK As String
    Public XXX_PRO_SELTAVAN As Boolean
    Public OPTIONEN As Int32
    Public XXX_PRO_DEISTER As Boolean
    Public selectF_loaded As Boolean
    Public ELS_VERSION As Boolean
    Public ELS_ZA_KOMGEH As Boolean
    Public TBL_EREIGNISINFO As String
    Public IDE_ACTIVE As Boolean
    Public SQLANY1X As Boolean
    Public EventDeleteDone As Boolean
    Public TBL_EREIGNIS As String
    Public MASTERCARD_DELETE_1_OK As Boolean
    Public MASTERCARD_INSERT_OK As Boolean
    Public MASTERCARD_DELETE_ALL_OK As Boolean
    Public TBL_ONLINE_CMD As String
    Public AppHelpFile As String
    Public KUNDEN_SERIENNR As String
    Public SQLCLIENT As Boolean

    Public CancelRequest As Boolean
    Public DebugOn As Boolean
    Public Do_DbStop As Boolean
    Public Const MAX_SZ As Integer = 1894
    Public LG(MAX_SZ) As String
    Public MNDT_TO_CHK As Int32
    Public ScrMousePtr As Integer
    Public TBL_TEMPRECHT As String

    Public WindowCaption As String
    Public WindowHWnd As Int32
    Public ansiX(255) As Byte

    '--- globals that only the main program uses ---
    Public device As CONSTS.DeviceType
    Public stamm As CONSTS.StammType
    Public feiertag As CONSTS.FeiertagType
    Public lic As CONSTS.LicenseType
    Public xxuser As CONSTS.UserType
    Public xFeld(4, 4) As String
    Public StammTypMandant(4) As Integer
    Public ReadOnly xBit() As Integer = {1, 2, 4, 8, 16, 32, 64, 128}
    Public ReadOnly xLG_xx() As String = {"", "GR", "UK", "NL", "FR", "SP", "IT"}
    Public ReadOnly wtagFull() As String = {"Montag", "Dienstag", "Mittwoch", "Donnerstag", "Freitag", "Samstag", "Sonntag"}
    Public SelectedKey As String = ""
    Public SelectedKeyMultiSel As String = ""
    Public SelectResult As String = ""
    Public ELSLINE_ONLINE2 As Boolean
    Public ELSDB_ONLINE1 As Boolean
    Public IsRemoteApplication As Boolean
    Public ELS_NoVisible As Boolean
    Public IsInsertFromExcel As Boolean
    Public DO_SILENTMODE As Boolean
    Public DO_EVENTX As Boolean
    Public LoopActive As Boolean
    Public Last_Edit As String = ""
    Public Last_EditTitle As String = ""
    Public kennwort As String = ""
    Public TS_SESSION_ID As String = ""
    Public UserIsQuadalin As Boolean
    Public ExecutedAsAdmin As Boolean
    Public LicenseUpdateRequired As Boolean
    Public EngineSelection As Boolean
    Public PermissionSelectCheck As Boolean
    Public ExcelAvailable As Boolean
    Public els5ClientCount As Integer
    Public AppVersionMajor, AppVersionMinor, AppVersionBuild, AppVersionRevision As Integer
    Public MaxListEntries As Integer = 1000
    Public MaxListTrspndr As Integer = 1000
    Public MaxListMonths As Integer = 12
    Public BattDepassivParams4 As String = ""
    Public stamm_index_max, stamm_index_count, stamm_index_max_delta, rechte_index_max_delta As Integer
    Public stamm_da_index_max As Boolean
    Public Const SekPkt As String = "sec."
    Public Const ZERO As Integer = 0
    Public Const ONE As Integer = 1
    Public Const PROG_CARD As String = "PROG-CARD"
    Public Const READ_CARD As String = "READ-CARD"
    Public Const PTG_CUSTOM_DATA As String = "0000"
    Public Const AliveOffset As Integer = 3
    Public Const Rights_io As Integer = USER1.ACCESS_UPDATE
    Public Const Y10_SPERRZEITEN As Integer = USER1.ZGR_STAMMTYP_0
    Public Const Y11_SPERRZEITEN As Integer = USER1.ZGR_STAMMTYP_1
    Public Const Y12_SPERRZEITEN As Integer = USER1.ZGR_STAMMTYP_2
    Public Const Y13_SPERRZEITEN As Integer = USER1.ZGR_STAMMTYP_3
    Public Const Y14_SPERRZEITEN As Integer = USER1.ZGR_STAMMTYP_4
    '--- licence options, set from the licence data at the start ---
    Public V10_VERSION, DEFAULT_ELS_VERSION, BEREICHGRUPPEN, NEW_STANDARD_PROG, PentagonOnly As Boolean
    Public XXX_TRANSPONDER, XXX_ACM_LESER, XXX_PDA_DEVICES, XXX_PG1_DEVICES, XXX_GRUPPEN, XXX_BUT_LESER, XXX_FEIERTAGE As Boolean
    Public SQLANY1201_OEM, RFNM_eXtendedDevices, mLineStartVisible As Boolean
    '--- table names for the journal ---
    Public TBL_SPSCONFIG, TBL_SPSZUORDNUNG, TBL_FEIERTAG, TBL_FERIEN, TBL_FTAGKALENDER, TBL_SOMMERZEIT As String
    Public TBL_ZEITZONE, TBL_GERAETEZUORDNUNG, TBL_BILDDATEN, TBL_BEDIENER, TBL_GRUPPE, TBL_LINE As String
    '--- which form is open (set by the forms' Load and FormClosed) ---
    Public els5F_loaded, loginF_loaded, stammF_loaded, deviceF_loaded, userF_loaded, gruppeF_loaded As Boolean
    Public searchF_loaded, search1F_loaded, searchstammF_loaded, searchdeviceF_loaded, cardreadF_loaded, cardshowF_loaded As Boolean
    Public zeitzoneF_loaded, journalF_loaded, blacklistF_loaded, udpListenerF_loaded, transpondernrF_loaded, geraetenrF_loaded As Boolean
    Public feiertagF_loaded, ferienF_loaded, abteilungF_loaded, funktionF_loaded, handheldF_loaded, zeitauswF_loaded As Boolean
    Public conf_ipmfF_loaded, debugvlistF_loaded, backupF_loaded As Boolean
    Public directconnectF_active, modemconnectF_active As Boolean

    ''' <summary>
    ''' A menu or button caption without its access key marker.
    ''' </summary>
    Public Function RemoveShortCut(ByVal s As String) As String
        RemoveShortCut = Replace(Replace(Replace(s, "&&", Chr(1)), "&", ""), Chr(1), "&")
    End Function

    ''' <summary>
    ''' Selects the entry of a combo box that starts with s; with none, the entry DefaultIndex
    ''' (-1 leaves the text as s).
    ''' </summary>
    Public Sub Select_cb(ByVal cb As ComboBox, ByVal s As String, ByVal DefaultIndex As Integer)
        Dim i As Integer
        For i = 0 To cb.Items.Count - 1
            If StrEqual(Trim(CStr(cb.Items(i))), Trim(s)) Then cb.SelectedIndex = i : Exit Sub
        Next i
        If DefaultIndex >= 0 And DefaultIndex < cb.Items.Count Then
            cb.SelectedIndex = DefaultIndex
        Else
            cb.Text = s
        End If
    End Sub

    ''' <summary>
    ''' Upper bound of an array, -1 for an array not dimensioned.
    ''' </summary>
    Public Function UBoundS(ByVal a As Array) As Integer
        If a Is Nothing Then Return -1
        Return a.GetUpperBound(0)
    End Function

    ''' <summary>
    ''' Image index of a device in the tree and lists: the symbol of the tree's device branch.
    ''' </summary>
    Public Function IconIdx_Device(ByVal DeviceTyp As String, ByVal DeviceNr As Integer) As Integer
        IconIdx_Device = ICON_GERAETE
    End Function


    Public Sub DisplayDebug(ByVal s As String, ByVal NewLine As Boolean)
        If debugvlistF_loaded Then My.Forms.debugvlistF.AddDebug(s)
    End Sub


    Public AutoDbMasterCard As Integer
    Public USE_WAKEUPCARD As Boolean
    ''' <summary>
    ''' Country code of the Excel installation (31 NL, 33 FR, 49 DE), which decides the
    ''' separators of the exported figures.
    ''' </summary>
    Public ExcelCountryCode As Integer = 49

    ''' <summary>
    ''' The PC's weekday, date and time in the form the device times are shown in
    ''' (MIFARE1.Get_CurrentDateTimeS_1970).
    ''' </summary>
    Public ReadOnly Property Get_Wt_DateTime() As String
        Get
            Dim dt As DateTime = Now
            Get_Wt_DateTime = wTag(Weekday(dt, FirstDayOfWeek.Monday) - 1) & " " &
                str0(dt.Day, 2) & "." & str0(dt.Month, 2) & "." & str0(dt.Year, 4) & " " &
                str0(dt.Hour, 2) & ":" & str0(dt.Minute, 2) & ":" & str0(dt.Second, 2)
        End Get
    End Property

    ''' <summary>Image index of a device in the zone-extension and map lists: the device symbol.</summary>
    Public Function IconIdx_Device_ZE0(ByVal DeviceTyp As String, ByVal DeviceNr As Integer) As Integer
        Return IconIdx_Device(DeviceTyp, DeviceNr)
    End Function
    Public Function Select_MapIcon(ByVal DeviceTyp As String, ByVal DeviceNr As Integer) As Integer
        Return IconIdx_Device(DeviceTyp, DeviceNr)
    End Function

    ''' <summary>Whether the number of transponders per device is checked (Check_MaxTransponder).</summary>
    Public CheckTransponder As Boolean = True


    ''' <summary>
    ''' The licence row (quadalin.VELS_Config) and what follows from it, read after the login as the
    ''' sibling programs do: limits, version and device flags from the option bits, then C1 and C2
    ''' (card and reader label), I3 (installation number), I4 (object password), S5 (extra device
    ''' types), S3 (master cards), I7 (BUT id), I6 (PTG) and C6 (battery depassivation) of
    ''' ELS_VarConfig. Without a licence row the login is refused.
    ''' </summary>
    Public Function Get_ELS_Config() As Boolean
        Dim c(,) As String, recfound As Int32, DbError As Boolean, ci As Int32, lm As Int32
        ReDim c(1, 7)
        If Not ReadXRowsXFields("quadalin.VELS_Config", "kunden_seriennr,kunden_name,max_personen,max_user,max_mandanten,max_geraete,optionen", _
                                "", "", 7, 1, c, 100, recfound) Then Exit Function
        If recfound = 0 Then MsgBox1(LG(643) & " (ELS_Config)", MsgBoxStyle.Critical) : Exit Function
        KUNDEN_SERIENNR = c(1, 1) : KUNDEN_NAME = c(1, 2)
        MAX_PERSON = valI(c(1, 3)) : MAX_USER = valI(c(1, 4)) : MAX_MANDANT = valI(c(1, 5))
        MAX_LESER = valI(c(1, 6)) + 25
        OPTIONEN = valI(c(1, 7))
        DEMO_VERSION = (KUNDEN_SERIENNR = "0-0-0")
        ' The installation number is the hex part of the serial before its first dash, less the
        ' last four characters; ELS_VarConfig I3 replaces it after a master card change (MASTERCARD1).
        lm = InStr(1, KUNDEN_SERIENNR, "-", CompareMethod.Text)
        If lm > 7 Then ANLAGEN_NR = valHexStrI(Mid(KUNDEN_SERIENNR, 1, lm - 5))
        ' The names the program gives a card and a reader (propertiesF writes them as C1 and C2).
        karte = Read_VarConfig("C1", DbError) : If DbError Then Exit Function
        leser = Read_VarConfig("C2", DbError) : If DbError Then Exit Function
        ci = valI(Read_VarConfig("I3", DbError)) : If DbError Then Exit Function
        If ci <> 0 Then
            ANLAGEN_NR_ALT = ANLAGEN_NR
            ANLAGEN_NR = valI(hex0(ci, 8))
            If ANLAGEN_NR = ANLAGEN_NR_ALT Then ANLAGEN_NR_ALT = 0
        End If
        ELSDB_ONLINE1 = (OPTIONEN And &H1) = &H1
        ELSLINE_ONLINE2 = (OPTIONEN And &H2) = &H2
        KOMGEH = (OPTIONEN And &HC) > 0
        EXTERN_KOMGEH = (OPTIONEN And &H8) = &H8
        ELS_ZA_KOMGEH = (OPTIONEN And &HC) = &HC
        AUSSENSTELLEN = (OPTIONEN And &H10) = &H10
        USE_AREA_ZUO = (OPTIONEN And &H20) = &H20
        ' Without the area assignment the devices stand in one list (tvlv-geraet): the default ELS version.
        DEFAULT_ELS_VERSION = Not USE_AREA_ZUO
        HAENDLER_VERSION = (OPTIONEN And &H80) = &H80
        MANDANTEN_VERSION = (MAX_MANDANT > 1)
        ' The highest of the bits 13 .. 8 names the version (PRO, ACM, BUT, OEM); none gives ELS.
        PRO_TRSMODE_INTELLIGENT = (OPTIONEN And &H2000) = &H2000
        PRO_TRSMODE_INDIZIERT = Not PRO_TRSMODE_INTELLIGENT And (OPTIONEN And &H1000) = &H1000
        PRO_TRSCONFIG = 0
        If PRO_TRSMODE_INTELLIGENT Then PRO_TRSCONFIG = CByte(((OPTIONEN And &H800) \ &H800) Or ((OPTIONEN And &H1000) \ &H800))
        PRO_VERSION = (OPTIONEN And &H3800) <> 0
        ACM_VERSION = Not PRO_VERSION And (OPTIONEN And &H400) = &H400
        BUT_VERSION = Not (PRO_VERSION Or ACM_VERSION) And (OPTIONEN And &H200) = &H200
        OEM_VERSION = Not (PRO_VERSION Or ACM_VERSION Or BUT_VERSION) And (OPTIONEN And &H100) = &H100
        ELS_VERSION = Not (OEM_VERSION Or BUT_VERSION Or ACM_VERSION Or PRO_VERSION)
        XXX_PRO_DEVICES = PRO_VERSION : XXX_ACM_DEVICES = PRO_VERSION Or ACM_VERSION
        XXX_BUT_DEVICES = BUT_VERSION : XXX_OEM_DEVICES = OEM_VERSION : XXX_ELS_DEVICES = ELS_VERSION
        ' Persons, groups and holiday calendars come with every licence: no option bit names them.
        XXX_TRANSPONDER = True : XXX_GRUPPEN = True : XXX_FEIERTAGE = True
        If Not Check_ObjectPWD() Then Exit Function
        ' S5 adds device types to the licence's (properties1F writes it); &H2 turns the ELS devices off.
        ci = valI(Read_VarConfig("S5", DbError)) : If DbError Then Exit Function
        If (ci And &H1) = &H1 Then XXX_ELS_DEVICES = True
        If (ci And &H2) = &H2 Then XXX_ELS_DEVICES = False
        If (ci And &H4) = &H4 Then XXX_OEM_DEVICES = True
        If (ci And &H8) = &H8 Then XXX_BUT_DEVICES = True
        If (ci And &H10) = &H10 Then XXX_ACM_DEVICES = True
        If (ci And &H20) = &H20 Then XXX_PRO_DEVICES = True
        ci = valI(Read_VarConfig("S3", DbError)) : If DbError Then Exit Function
        AutoDbMasterCard = ci
        MASTERCARD_INSERT_OK = (ci And 1) = 1 : MASTERCARD_DELETE_1_OK = (ci And 2) = 2 : MASTERCARD_DELETE_ALL_OK = (ci And 4) = 4
        ci = valI(Read_VarConfig("I7", DbError)) : If DbError Then Exit Function
        ButIdProgOk = (ci > 0)
        If ButIdProgOk Then OBJECT_ID6 = str0(ci, 6) Else OBJECT_ID6 = StringS("-", 6)
        ci = valI(Read_VarConfig("I6", DbError)) : If DbError Then Exit Function
        XXX_PTG_DEVICES = (ci > 0) : XXX_PRO_DEISTER = XXX_PTG_DEVICES
        ' The battery depassivation times that BatteryDepassivF writes and SPS1 sends to the devices.
        BattDepassivParams4 = Read_VarConfig("C6", DbError) : If DbError Then Exit Function
        LINE1.MultiLine = SearchIniString(AppDir & "els5line.ini", "Settings", "MultiLine", "0") = "1"
        ' The lines, which every queued command (Send_OnlineCmd) and the remote API read.
        If Not LINE1.Read_Lines() Then Exit Function
        Get_ELS_Config = True
    End Function

    ''' <summary>
    ''' The logged-in user's rights: a DBA holds every right (15), another user those of his
    ''' Zugriffsrechte in quadalin.VUsers (character - 64 per right); and his mandant.
    ''' </summary>
    Public Function Check_User(ByVal uid As String) As Boolean
        Dim s(,) As String, recfound As Int32, i As Int32, nv As Int32
        ReDim s(1, 2)
        UserIsDBA = USER1.Get_User_DBAauth(uid, False)
        If Not ReadXRowsXFields("quadalin.VUsers", "Zugriffsrechte,MandantNr", using1S("where user_name='#'", Replace(uid, "'", "''")), _
                                "", 2, 1, s, 100, recfound) Then Exit Function
        For i = 1 To USER1.MAX_ZUGRIFFSRECHTE
            nv = 0
            If UserIsDBA Then
                nv = 15
            ElseIf i <= Len(s(1, 1)) Then
                nv = Asc(Mid(s(1, 1), i, 1)) - 64
            End If
            If nv >= 0 And nv <= 15 Then USER1.ZUGRIFFSRECHT(i) = nv Else USER1.ZUGRIFFSRECHT(i) = 0
        Next i
        mandant.MandantNr = valI(s(1, 2))
        Check_User = recfound > 0 Or UserIsDBA
    End Function

End Module
