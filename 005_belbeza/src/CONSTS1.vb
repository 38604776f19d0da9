Module CONSTS1

  ' string definitions                                                    ' Description
  Public Const MAX_SZ As Integer = 47                                     ' Max Server Name Size ( changed from 32 )

  Public Const DEBUGstr As String = "DEBUG"                               ' DEBUG string

  Public Const FIREBIRD_SERVER As String = "Firebird Server"            ' Firebird service name  Firebird 2.5
  Public Const FB_SYSDBA As String = "SYSDBA"
  Public Const DOMELSDBA As String = "DOMELSDBA"

  Public Const ELS5_DBN As String = "els5db"                              ' els5 Datenbank unter MS-SQL-Servern
  Public Const ELS5_DBF As String = "els5"
  Public Const ELS5_DB_TITLE As String = "DOM ELS5"                       ' Datenbank-Titel unter MS-SQL-Servern

  Public Const ELS5_ITT_ERRFILE As String = "belbeza.err"

  Public Const ISRV_X_CHECKCMD As String = "ISRV5_#_CHECKCMD"           ' Ueberpruefen SID KEY ( interner Test )

  Public Const SQL_servername As String = "SQLservername"
  Public Const SQL_start As String = "SQLstart"
  ''' <summary>
  ''' This is the SQL keyword as text. Inside quotes it would be stored as the four letters rather
  ''' than as NULL.
  ''' </summary>
  Public Const DB_NULL As String = "null"
  ''' <summary>
  ''' These are SQL expression text, not values. They only work if placed unquoted in the statement,
  ''' since quoting would turn them into literal strings.
  ''' </summary>
  Public Const DB_NOW As String = "now(*)"
  Public Const DB_DATENOW As String = "date(now(*))"

  Public Const NEW_OBJECT_ID As String = "I3"                           ' neue Objekt-ID ( 3 ist eine Platzhalter-ID )

  ' error definitions, last update 11.09.2014 (v.2.6)
  Public Const IGNORE_NOTHING As Integer = 0                            ' no error, operationen done ok
  ''' <summary>
  ''' These values are far above the SQLCODE values here (100, 101), so they cannot be mistaken for
  ''' IGNORE_ROWNOTFOUND or IGNORE_VALUETRUNCATED.
  ''' </summary>
  Public Const CHECK_ROWNOTFOUND As Integer = 100100
  Public Const CHECK_INFOSUCCESS As Integer = 100101

  ' Software error definitions for SQLCA.SQLCODE -------------------------------------------------------
  ' all of the following errors are software errors and needs to be treated as SQLCODE is stated below!!
  ' Microsoft SQL Server 11.00.2148
  Public Const IGNORE_DATABASENOTFOUND As Integer = -83   ' database ELS5 is not found, we couldn't find/open database file '......'
  ''' <summary>
  ''' Positive codes are warnings and negative codes are errors, so a test like "&lt; 0" would not
  ''' catch this one.
  ''' </summary>
  Public Const IGNORE_ROWNOTFOUND As Integer = 100        ' row not found, or row cannot be found, primary key may be violated, the row you are looking for does not exists
  Public Const IGNORE_VALUETRUNCATED As Integer = 101     ' string to large for database field ('value truncated')
  Public Const IGNORE_INVALID_LOGIN As Integer = -103     ' invalid password, ( see next entry as well )
  Public Const IGNORE_ITEM_EXISTS As Integer = -110       ' e.g. personeneinreise schon vorhanden
  Public Const IGNORE_HASGRANT_PERMISSION As Integer = -120 ' Software has the permission to operate on table|view, but default user hasn't it
  Public Const IGNORE_NO_PERMISSION As Integer = -121     ' default user has no permission to operate on table|view, this is an error !!!!!!!
  Public Const IGNORE_TABLE_NOT_FOUND As Integer = -141   ' unknown table|view name
  Public Const IGNORE_COLUMN_NOT_FOUND As Integer = -143  ' default user may have tables with same name but different columns
  ' primary key error, these errors are detected in ODBC and may have a return value
  Public Const IGNORE_PRIMARYKEY_ERROR As Integer = -193
  Public Const IGNORE_FOREIGNKEY_ERROR As Integer = -194  ' the foreign key allready exists
  Public Const IGNORE_UNIQUE_ERROR As Integer = -196      ' could not modify table|column allready exists
  Public Const IGNORE_REFERENZ_ERROR As Integer = -198

  ' Hardware error definitions for SQLCA.SQLCODE ( error numbers are negative (-) ) --------------------
  ' these definitions are not used in the moment ! -------------------------------------------------------
  Public Const NOT_CONNECTED As Integer = -101            ' not connected
  ''' <summary>
  ''' This has the same value as IGNORE_INVALID_LOGIN (-103), so a Select Case on the code cannot
  ''' tell the two apart.
  ''' </summary>
  Public Const INVALID_LOGIN As Integer = -103            ' invalid login or password
  ''' <summary>
  ''' This has the same value as IGNORE_NO_PERMISSION (-121).
  ''' </summary>
  Public Const NO_PERMISSION As Integer = -121            ' operation requires authority which the connection may not possess
  Public Const UNKNOWN_FUNCTION As Integer = -148         ' unknown function name
  Public Const COMMUNICATION_LINK_FAILURE As Integer = -85 ' Data source unavailable, communication link failure

  ' error definitions for VB-Codings
  Public Const DBENGINE_NOT_RUNNING As Integer = -100     ' DBEngine is not running
  ''' <summary>
  ''' This has the same value as NOT_CONNECTED (-101), so both names stand for one code.
  ''' </summary>
  Public Const NOT_CONNECTED_TO_DATABASE As Integer = -101  ' no connection to database
  ''' <summary>
  ''' This is 1, the value ODBC uses for success with information.
  ''' </summary>
  Public Const SQL_SUCCESS_WITH_INFO As Integer = 1       ' falling back to not found

  ' sql_any defintions (DB - kein DOM mehr)
  Public Const SQLANY_DEFAULT_SERVICENAME As String = "SQLANYs_els5dbsvc" ' SQL Anywhere Service Name
  Public Const ASANY_DEFAULT_SERVICENAME As String = "ASANYs_els5dbsvc"   ' Adaptive Server Service Name

  ' INTEROUTEr-Protocol
  Public Const LINE_SERVICENAME As String = "els5line#svc"
  Public Const SERVICE_DLLNAME As String = "vbntsvc.dll"
  Public Const INIFILE_SERVICENAME As String = "ServiceName"
  ' service settings status
  Public Const SERVICE_CONTROL_STOP As Integer = 1
  Public Const SERVICE_CONTROL_SHUTDOWN As Integer = 5
  ''' <summary>
  ''' 129 is 128 + 1. Windows accepts custom service control codes only from 128 to 255, so keep any
  ''' new user codes in that range.
  ''' </summary>
  Public Const SERVICE_CONTROL_USERSTOP As Integer = 129  ' 0x00000081
  ''' <summary>
  ''' The values 1 to 7 match the Windows SERVICE_STATUS current-state values, so they can be
  ''' compared with what the service manager reports.
  ''' </summary>
  Public Const SERVICE_STOPPED As Integer = 1
  Public Const SERVICE_START_PENDING As Integer = 2
  Public Const SERVICE_STOP_PENDING As Integer = 3
  Public Const SERVICE_RUNNING As Integer = 4
  Public Const SERVICE_CONTINUE_PENDING As Integer = 5
  Public Const SERVICE_PAUSE_PENDING As Integer = 6
  Public Const SERVICE_PAUSED As Integer = 7

  ' SQL-Datenbank-Objekte
  Public Const TABLE_ELS_CONFIG As String = "quadalin.ELS_Config"
  Public Const VIEW_VELS_CONFIG As String = "quadalin.VELS_Config"      ' weg
  Public Const TABLE_ELS_VARCONFIG As String = "quadalin.ELS_VarConfig" ' weg

  ' STAMMM-Datenbank-Objekte
  Public Const TABLE_STAMMS As String = "quadalin.Stamms"
  Public Const VIEW_vSTAMMS_GPZUORDNUNG As String = "quadalin.VStamms_GpZuordnung"

  ' Geraete-Datenbank-Objekte
  Public Const TABLE_DEVICES As String = "quadalin.Devices"

  ' Device_Zuordnung: ( Devices +IO_Devices ) -> Stamms
  Public Const TABLE_DEVICE_ZUORDNUNG As String = "quadalin.Device_Zuordnung"
  Public Const VIEW_vDEVICE_ZUORDNUNG As String = "quadalin.VDevice_Zuordnung"

  Public Const TABLE_DEVICE_RECHTE As String = "quadalin.Device_Rechte"
  Public Const VIEW_vDEVICE_RECHTE As String = "quadalin.VDevice_Rechte"
  Public Const TABLE_GRUPPEN As String = "quadalin.Gruppen"
  Public Const TABLE_IO_DEVICE_INPUTDESC As String = "quadalin.IO_Device_InputDesc"

  ' Zeitzonen-Datenbank-Objekte
  Public Const TABLE_ZEITZONEN As String = "quadalin.Zeitzonen"

  Public Const TABLE_FEIERTAGE As String = "quadalin.Feiertage"
  Public Const TABLE_FERIENTAGE As String = "quadalin.Ferientage"

  Public Const TABLE_BLACKLIST As String = "quadalin.stamm_blacklist"


  ''' <summary>
  ''' With these values the clear amount, 20000, is one third of the 60000-character limit.
  ''' </summary>
  Public Const MAX_RTBTEXTLEN As Integer = 60000
  Public Const CLR_RTBTEXTLEN As Integer = 20000

  ' WSA errors ( winsock error return values )
  Public Const WSABASEERR As Integer = 10000
  ''' <summary>
  ''' Each code is WSABASEERR plus an offset, for example 10035 = 10000 + 35. They match the Winsock
  ''' error numbers.
  ''' </summary>
  Public Const WSAEWOULDBLOCK As Integer = 10035    ' nichtblockierender Socket und Funktion kann nicht sofort abgeschlossen werden
  Public Const WSAEINPROGRESS As Integer = 10036    ' Es wird gewartet, dass Blockieren ein Winsock-Funktionsaufruf aufgehoben wird .
  Public Const WSAEADDRNOTAVAIL As Integer = 10049  ' Die angeforderte Adresse ist im Kontext nicht gültig
  Public Const WSAETIMEDOUT As Integer = 10060      ' Timeout for a request
  Public Const WSAECONNREFUSED As Integer = 10061   ' Keine Verbindung hergestellt werden konnte, da das Zielsystem die Verbindung aktiv verweigerte
  Public Const WSANOTINITIALISED As Integer = 10093 ' Successful WSAStartup not yet performed

  ' language Keys ( Lang_Type = dbint (Nr,!), Lang_Id = char(2), Lang_Desc = varchar(32) )
  Public Const LG_GR As Integer = 1                 ' Lang_Id = 'GR', Lang_Desc = 'Deutsch'
  Public Const LG_UK As Integer = 2                 ' Lang_Id = 'UK', Lang_Desc = 'Englisch'
  Public Const LG_NL As Integer = 3                 ' Lang_Id = 'NL', Lang_Desc = 'Niederländisch'
  Public Const LG_FR As Integer = 4                 ' Lang_Id = 'FR', Lang_Desc = 'Französisch' ( noch nicht bestückt )
  Public Const LG_SP As Integer = 5                 ' Lang_Id = 'SP', Lang_Desc = 'Spanisch'    ( noch nicht bestückt )
  Public Const LG_IT As Integer = 6                 ' Lang_Id = 'IT', Lang_Desc = 'Italienisch' ( noch nicht bestückt )
  Public Const LG_UNDEF As Integer = 7              ' Lang_Id = 'UU', Lang_Desc = 'UNDEF'

  ''' <summary>
  ''' Each suffix is the numeric value of the style. The styles are flags, so they combine with Or:
  ''' mbs_4 Or mbs_32 = 36 gives a Yes/No question box.
  ''' </summary>
  Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
  Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
  Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
  Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
  Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
  Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
  ''' <summary>
  ''' DefaultButton2 (256) makes the second button the default, for example No in a Yes/No box.
  ''' </summary>
  Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2

  ' Timer
  Public Const TIMER_START As Integer = 1
  Public Const TIMER_DONE As Integer = 2


  ' Bereich ( Alle Türen ). Der erste Wert 00 - FE kennzeichnet den Modus AND/OR
  ' 00 - FE = -- keine Ausgabe an diesem Transponder – sollte immer als AND-Verknuepfung interpretiert werden.
  ' ( -- A --, also value = FF für alle Türen ), damit dieser TypeSNr sicher evaluiert werden kann.
  Public Const TYP_AREA As String = "FF"        ' area ( all doors )

  ''' <summary>
  ''' This is a complete SQL list of quoted two-character codes, ready to place inside IN ( ... ). A
  ''' new entry needs its own single quotes and a separating comma.
  ''' </summary>
  Public Const INTELLIGENT_DEVICE_ALL As String = "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E', '2F'"

  Public Const TTYP_HITAG_S As String = "0C"       ' Hitag-S transponder

  ' string proposes
  Public Const star_1 As String = "*"             ' 1 x asterisk
  Public Const und_1 As String = "&"              ' 1 x ampersand
  Public Const sp_0 As String = ""                ' 0 x space
  Public Const sp_1 As String = " "               ' 1 x space
  Public Const sp_2 As String = "  "              ' 2 x space
  Public Const sp_3 As String = "   "             ' 3 x space
  Public Const tr_1 As String = "-"               ' 1 x trenner
  Public Const tr_2 As String = "--"              ' 2 x trenner
  Public Const tr_3 As String = " - "             ' 3 x trenner
  Public Const tr_4 As String = "----"            ' 4 x trenner
  Public Const ul_1 As String = "_"               ' 1 x unterstrich
  Public Const bs_1 As String = "\"               ' 1 x backslash char
  Public Const sl_1 As String = "/"               ' 1 x slash char
  Public Const sl_3 As String = " / "             ' 1 x slash char + spaces
  Public Const skl_1 As String = ";"              ' 1 x semikolon
  Public Const dp_1 As String = ":"               ' 1 x doppelpunkt
  Public Const dp_2r As String = " :"              ' 1 x doppelpunkt, rechtsbündig
  Public Const dp_2l As String = ": "              ' 1 x doppelpunkt, linksbündig
  Public Const dp_3m As String = " : "             ' 1 x doppelpunkt, mittig
  Public Const pkt_1 As String = "."               ' 1 x Punkt
  Public Const pkt_2 As String = ".."              ' 2 x Punkt
  Public Const pkt_3 As String = "..."            ' 3 x Punkt
  Public Const pkt_5 As String = "....."           ' 5 x Punkt
  Public Const pkt_10 As String = ".........."     ' 10 x Punkt
  Public Const qm_1 As String = "?"               ' 1 x fragezeichen
  Public Const hk_1 As String = "'"               ' 1 x hochkomma
  ''' <summary>
  ''' In SQL string literals two single quotes stand for one, and this is that doubled form.
  ''' </summary>
  Public Const hk_2 As String = "''"              ' 2 x hochkomma
  Public Const ko_1 As String = ","               ' 1 x komma
  Public Const ko_2l As String = ", "             ' 1 x komma + spaces
  Public Const kl_l As String = "("               ' 1 x kleine klammer, links
  Public Const kl_r As String = ")"               ' 1 x kleine klammer, rechts
  Public Const ekl_l As String = "["              ' 1 x eckige klammer, links
  Public Const ekl_r As String = "]"              ' 1 x eckige klammer, rechts
  Public Const hd_1l As String = "<"              ' 1 x head-char
  Public Const hd_1r As String = ">"              ' 1 x head-char
  Public Const hd_2l As String = "<<"             ' 2 x head-char
  Public Const hd_2r As String = ">>"             ' 2 x head-char
  Public Const hd_3r As String = ">>>"            ' 3 x head-char
  Public Const hd_3l As String = "<<<"            ' 3 x head-char
  ''' <summary>
  ''' This is five characters: the three &gt; signs with a space on each side.
  ''' </summary>
  Public Const hd_5r As String = " >>> "          ' 3 x head-char
  Public Const pf_3r As String = "-> "            ' 2 x + 1 x space
  Public Const pf_4r As String = " -> "           ' 1 x space + 2 x + 1 x space
  ''' <summary>
  ''' The two # signs are placeholders for the two sides of the assignment.
  ''' </summary>
  Public Const xZUOx As String = "# --> #"        ' Zuordnung von x nach x ( mit Hash-Platzhaltern )
  Public Const az_1 As String = "!"               ' 1 x ausrufungszeichen
  Public Const tr_3_att As String = " - <!>"      ' trenner + 1 x !
  Public Const gl_3 As String = " = "             ' 1 x gleichheitszeichen
  Public Const plus_3 As String = " + "           ' 1 x plus-character
  Public Const char_0 As String = "0"             ' 1 x char
  Public Const char_1 As String = "1"             ' 1 x char
  Public Const char_2 As String = "2"             ' 1 x char
  Public Const char_3 As String = "3"             ' 1 x char
  Public Const char_4 As String = "4"             ' 1 x char
  Public Const char_5 As String = "5"             ' 1 x char
  Public Const char_6 As String = "6"             ' 1 x char
  Public Const char_7 As String = "7"             ' 1 x char
  Public Const char_8 As String = "8"             ' 1 x char
  Public Const char_9 As String = "9"             ' 1 x char
  Public Const char_a As String = "a"             ' 1 x char
  Public Const char_b As String = "b"             ' 1 x char
  Public Const char_c As String = "c"             ' 1 x char
  Public Const char_d As String = "d"             ' 1 x char
  Public Const char_e As String = "e"             ' 1 x char
  Public Const char_f As String = "f"             ' 1 x char
  Public Const char_h As String = "h"             ' 1 x char
  Public Const char_i As String = "i"             ' 1 x char
  Public Const char_l As String = "l"             ' 1 x char
  Public Const char_m As String = "m"             ' 1 x char
  Public Const char_n As String = "n"             ' 1 x char
  Public Const char_o As String = "o"             ' 1 x char
  Public Const char_r As String = "r"             ' 1 x char
  Public Const char_s As String = "s"             ' 1 x char
  Public Const char_t As String = "t"             ' 1 x char
  Public Const char_x As String = "x"             ' 1 x char
  Public Const char_y As String = "y"             ' 1 x char
  Public Const x_where_x As String = " where "    ' 1 x where-char
  Public Const x_and_x As String = " and "         ' 1 x and-char
  Public Const x_or_x As String = " or "           ' 1 x or-char
  Public Const EMPTY_IP_STRING As String = "- - -. - - -. - - -. - - -"
  ' check file for ISRV5.exe startup
  Public Const CHECK_ISRV_FILE As String = "CHECK_ISRV5_FILE_#"
  Public Const FINFO_OPEN As String = "(open)"
  Public Const FINFO_PRINT As String = "(print)"
  Public Const FINFO_CLOSE As String = "(close)"

  ' ini file handling
  Public XSETTINGS As String = "Settings"

  ''' <summary>
  ''' The fields are written in declaration order, ten fields of 16 bytes each, so one record is 160
  ''' bytes. Reordering or resizing a field moves every following byte of the record.
  ''' </summary>
  Structure PSrvFileType
    ''' <summary>
    ''' VBFixedArray(15) sets an upper bound of 15, so each field is 16 bytes. FilePut and FileGet
    ''' use that size, but the array itself is Nothing until Initialize runs.
    ''' </summary>
    <VBFixedArray(15)> Dim tf1_TypSNrAk() As Byte
    <VBFixedArray(15)> Dim tf2_IPAddr() As Byte
    <VBFixedArray(15)> Dim tf3_xdesc() As Byte
    <VBFixedArray(15)> Dim tf4_xdesc() As Byte
    <VBFixedArray(15)> Dim tf5_xdesc() As Byte
    <VBFixedArray(15)> Dim tf6_xdesc() As Byte
    <VBFixedArray(15)> Dim tf7_AESKey() As Byte
    <VBFixedArray(15)> Dim tf8_AESKey() As Byte
    <VBFixedArray(15)> Dim tf9_AESKey() As Byte
    <VBFixedArray(15)> Dim tfA_AESKey() As Byte

    ''' <summary>
    ''' Call this before filling or writing the record. Each ReDim(15) must match its
    ''' VBFixedArray(15), or the array length no longer fits the declared record size.
    ''' </summary>
    Sub Initialize()
      ReDim tf1_TypSNrAk(15)
      ReDim tf2_IPAddr(15)
      ReDim tf3_xdesc(15)
      ReDim tf4_xdesc(15)
      ReDim tf5_xdesc(15)
      ReDim tf6_xdesc(15)
      ReDim tf7_AESKey(15)
      ReDim tf8_AESKey(15)
      ReDim tf9_AESKey(15)
      ReDim tfA_AESKey(15)
    End Sub

  End Structure

  ' ----------------------------------------------------------------------------- ---------------------------------------------------------
  ' Geraeteverwaltung
  ' ----------------------------------------------------------------------------- ---------------------------------------------------------
  Structure DeviceType
    Dim DeviceTyp As String               ' Gerätetyp
    Dim DeviceSNr As String               ' Gerätenummer
    Dim AkStatus As Boolean               ' Akustische technische Verständigung fertig ( ohne DB-Update )
    Dim IsHTDevice As Boolean
    Dim IsMF5Device As Boolean            ' Device is a mifare device
    Dim IsMF7Device As Boolean            ' Die Geräte muss ein Nummern Crypto19 machen 
    Dim Cancel6NextOk As Boolean          ' Bypass cancel6, wenn nach einem Fehler der naechste einwandfrei ist
    ''' <summary>
    ''' This is an Integer counter per device. It holds its count only while the structure value is
    ''' kept, since copies of a structure are independent.
    ''' </summary>
    Dim Cancel6ErrCnt2 As Integer         ' Counter fuer Geraete-init sind mehr als 5 Fehler fuer ein Geraet. reboot jetzt
    ''' <summary>
    ''' This is an Integer in milliseconds, so the largest value is 2147483647 ms, about 24.8 days.
    ''' </summary>
    Dim CancelTimer As Integer            ' Integer timer in millisecunds
    Dim ReceiveErrPort As Integer
    Dim IPAddr As String                  ' IP-Adresse des bestimmten Gerätes
    Dim DeviceDesc As String              ' Beschreibung des Gerätes
    Dim AESKey32 As String                ' Geraeteschluessel des Devices ( Lizenz )
    Dim ACM_RFNM_SNr As String            ' Allocated connectionModel RFNM SeriennummerNr
    Dim ACM_RFNM_SharedKey64 As String    ' Allocated connectionModel SharedKey
    Dim DEV_SharedKey64 As String
    Dim RFNM_DL_Counter As Integer        ' nicht mehr wohl -jetzt- RFNM-PK-Change Trigger Lifetime counter
    Dim XDEV_DL_Counter As Integer        ' DEVICE-PK-Change Trigger Lifetime counter
    ''' <summary>
    ''' After Initialize this array holds 4 bytes, indexes 0 to 3.
    ''' </summary>
    Dim HTEventCounter1() As Byte         ' Event Counter in text format ( 0 to 99999999 ) ("HT-S-Device"-Event)
    Dim HTEventCounter2() As Byte         ' Event Counter in text format ( 0 to 99999999 ) ("old Transponder"-Event)

    ''' <summary>
    ''' Booleans and integers keep their default False and 0. Each ReDim(3) gives a 4-byte counter
    ''' with indexes 0 to 3. Without this call the strings and arrays are Nothing.
    ''' </summary>
    Sub Initialize()
      DeviceTyp = ""
      DeviceSNr = ""
      IPAddr = ""
      DeviceDesc = ""
      AESKey32 = ""
      ACM_RFNM_SNr = ""
      ACM_RFNM_SharedKey64 = ""
      DEV_SharedKey64 = ""
      ReDim HTEventCounter1(3)
      ReDim HTEventCounter2(3)
    End Sub

  End Structure

  ' ----------------------------------------------------------------------------- ---------------------------------------------------------
  ' Stammverwaltung
  ' ----------------------------------------------------------------------------- ---------------------------------------------------------
  Structure StammType

    Dim _01_StammNr As Integer
    Dim _02_StammTyp As Integer
    Dim _03_TransponderSNr As String
    Dim _04_KartenNr As String                    ' Ganzzahliger Wert z.B. 12345678
    ''' <summary>
    ''' Eight hex digits cover 32 bits, up to 4294967295 decimal. For example, 12345678 decimal is
    ''' 00BC614E.
    ''' </summary>
    Dim _04_KartenNr8 As String                   ' Hexzahliger Wert z.B. 1A2B3C4D
    Dim _05_Name As String
    Dim _06_Vorname As String
    Dim _07_Feld1 As String
    Dim _08_Feld2 As String
    Dim _09_Feld3 As String
    ''' <summary>
    ''' This is a Boolean, so converting a stored 0 gives False and any nonzero value 1 to n gives
    ''' True.
    ''' </summary>
    Dim _10_gesperrt As Boolean                   ' 0=nein, 1-n=ja
    Dim _11_Gueltig_von As String
    Dim _12_Gueltig_bis As String
    Dim _13_LetzteAenderung_am As String

    Dim _14_TransponderTyp As String
    Dim _15_ST_S1 As String
    Dim _16_ST_S2 As String
    Dim _17_ST_T1 As String
    Dim _18_ST_T2 As String
    Dim _19_ST_S3 As String
    Dim _20_ST_C7 As String
    Dim _21_ST_C8 As String
    Dim _22_ST_ExtensionParticipation As String

    ''' <summary>
    ''' StammNr and StammTyp start at -1 rather than the default 0. The text fields listed here
    ''' start as empty strings instead of Nothing.
    ''' </summary>
    Sub Initialize()
      _01_StammNr = -1
      _02_StammTyp = -1
      _03_TransponderSNr = ""
      _04_KartenNr = ""
      _05_Name = ""
      _06_Vorname = ""
      _07_Feld1 = ""
      _08_Feld2 = ""
      _09_Feld3 = ""
      _10_gesperrt = False
      _11_Gueltig_von = ""
      _12_Gueltig_bis = ""
      _13_LetzteAenderung_am = ""
      _14_TransponderTyp = ""
      _15_ST_S1 = ""
      _16_ST_S2 = ""
      _17_ST_T1 = ""
      _18_ST_T2 = ""
      _19_ST_S3 = ""
      _20_ST_C7 = ""
      _21_ST_C8 = ""
    End Sub

  End Structure

  ''' <summary>
  ''' There is no Initialize here, so a new value has strings set to Nothing, integers set to 0 and
  ''' booleans set to False.
  ''' </summary>
  Structure TrsProgData255Type
    Dim _01_StammNr As Integer
    Dim _02_ProgIncomplete As Integer
    Dim _03_xname As String
    Dim _04_guBis19 As String
    Dim _05_gesperrt As String
    Dim _06_ZZone As Integer
    Dim _07_NichtGueltig As Boolean
    Dim _08_CheckAccess As Boolean
    Dim _09_CheckAccessOk As Boolean
    Dim _10_WriteAll As Boolean
    Dim _11_DoValidNotNeccessary As Boolean
    Dim _12_ObjectPWDDone As Boolean
  End Structure

End Module
