' Gathers the program's shared constants, record structures, one native DLL declaration and
' VB6-style enums in a single module, so every other file can use them without qualifying the
' module name. The constants fall into groups: message box styles, column tags, icon and button
' indexes, settings codes, display texts, punctuation pieces and qualified table and view names.
' Most structures hold FixedLengthString fields or arrays, which are Nothing in a freshly declared
' value, so their Initialize method must run before those fields are read. TReq is the one
' structure that parses input: SetData fills its nested TOnlineConfig from a single hex string at
' fixed offsets.
Imports Microsoft.VisualBasic.Compatibility.VB6

Module CONSTS
''' <summary>
''' vbNormal, vbMinimized and vbMaximized repeat the members of FormWindowStateConstants further
''' down as plain Integer constants, so they can be written without the enum name and compared with
''' Integer values directly.
''' </summary>
Public Const vbNormal As Integer = 0
Public Const vbMinimized As Integer = 1
Public Const vbMaximized As Integer = 2
''' <summary>
''' Each mbs_ name carries the number of the MsgBoxStyle it holds, as the Visual Basic runtime
''' defines them: OkCancel is 1, Critical 16, Information 64, DefaultButton2 256 and DefaultButton3
''' 512.
''' </summary>
Public Const mbs_1 As MsgBoxStyle = MsgBoxStyle.OkCancel
Public Const mbs_2 As MsgBoxStyle = MsgBoxStyle.AbortRetryIgnore
Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
Public Const mbs_5 As MsgBoxStyle = MsgBoxStyle.RetryCancel
Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2
Public Const mbs_512 As MsgBoxStyle = MsgBoxStyle.DefaultButton3
''' <summary>
''' Combined styles are built with Or because MsgBoxStyle values are bit flags: Question (32) Or
''' YesNo (4) gives 36, a Yes/No box with the question icon. The next constant adds DefaultButton2
''' (256) for 292, which also makes the second button, No, the default choice.
''' </summary>
Public Const mbs_32_4 As MsgBoxStyle = MsgBoxStyle.Question Or MsgBoxStyle.YesNo
Public Const mbs_256_32_4 As MsgBoxStyle = MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2

''' <summary>
''' Every TAG_ string is exactly four characters long, with an underscore filling the gap in short
''' names such as d_id or ip_a, so the values all have one width.
''' </summary>
Public Const TAG_DESC As String = "desc"
Public Const TAG_DTYP As String = "dtyp"
Public Const TAG_LESR As String = "lesr"
Public Const TAG_TRSP As String = "trsp"
Public Const TAG_KART As String = "kart"
Public Const TAG_GRUP As String = "grup"
Public Const TAG_AREA As String = "area"
Public Const TAG_GRTE As String = "grte"
Public Const TAG_PRSN As String = "prsn"
Public Const TAG_FLD1 As String = "fld1"
Public Const TAG_FLD2 As String = "fld2"
Public Const TAG_FLD3 As String = "fld3"
Public Const TAG_D_ID As String = "d_id"
Public Const TAG_S_ID As String = "s_id"
Public Const TAG_G_ID As String = "g_id"
Public Const TAG_DSNR As String = "dsnr"
Public Const TAG_MNDT As String = "mndt"
Public Const TAG_STAT As String = "stat"
Public Const TAG_DOOR As String = "door"
Public Const TAG_SABO As String = "sabo"
Public Const TAG_G_AM As String = "g_am"
Public Const TAG_GVON As String = "gvon"
Public Const TAG_B_ID As String = "b_id"
Public Const TAG_I_NR As String = "i_nr"
Public Const TAG_GU_B As String = "gu_b"
Public Const TAG_GBIS As String = "gbis"
Public Const TAG_DCNT As String = "gbis"
Public Const TAG_IP_A As String = "ip_a"
Public Const TAG_IP_M As String = "ip_m"
Public Const TAG_IP_G As String = "ip_g"

''' <summary>
''' x8F is eight hex digits, all F, which is 8 × 4 = 32 set bits, the full width of an Integer; x10F
''' has ten digits, 40 bits, one byte more than a 32-bit value can hold.
''' </summary>
Public Const x8F As String = "FFFFFFFF"
Public Const x10F As String = "FFFFFFFFFF"
Public Const MaxTrspndrBezType As Integer = 15

' LISTVIEW_BUTTONS 
Public Const LISTVIEW_EDITBUTTON As Integer = 8
Public Const LISTVIEW_MODEBUTTON As Integer = 15
Public Const LISTVIEW_READ_TRSP As Integer = 22
Public Const LISTVIEW_WRITE_TRSP As Integer = 23
Public Const LISTVIEW_SEARCHBUTTON_TRSP As Integer = 25
Public Const LISTVIEW_SEARCHBUTTON_XDEV As Integer = 26

''' <summary>
''' The IDX_ values run without gaps from 0 to 14, fifteen positions in all, so a new entry fits at
''' 15 unless every later value is renumbered together.
''' </summary>
Public Const IDX_NEW As Integer = 0
Public Const IDX_EDIT As Integer = 1
Public Const IDX_CUT As Integer = 2
Public Const IDX_COPY As Integer = 3
Public Const IDX_PASTE As Integer = 4
Public Const IDX_DELETE As Integer = 5
Public Const IDX_REFRESH As Integer = 6
Public Const IDX_CONNECT As Integer = 7
Public Const IDX_PRINTFORM As Integer = 8
Public Const IDX_SHOWCARDS As Integer = 9
Public Const IDX_WRITEDATA As Integer = 10
Public Const IDX_READEVENTS As Integer = 11
Public Const IDX_GROUPMEMBERS As Integer = 12
Public Const IDX_HHELDMODE As Integer = 13
Public Const IDX_PRINTCSV As Integer = 14

Public Const TIMER_START As Integer = 1
Public Const TIMER_DONE As Integer = 2

Public Const CLIP_BOARD As String = "clipboard"
Public Const Device_KomGeh As String = "Device_KomGeh"
'=====================================================================================================================
Public Const FIREBIRD_SERVER As String = "Firebird Server"
''' <summary>
''' SYSDBA is the name of the administrator account that Firebird creates by itself.
''' </summary>
Public Const FB_SYSDBA As String = "SYSDBA"
Public Const DOMELSDBA As String = "DOMELSDBA"

Public Const MS_EXCEL As String = "Microsoft Excel"
''' <summary>
''' XLMAIN is the window class of the Excel main window, usable with window lookup calls, while
''' Excel.Application is the COM programmatic identifier that CreateObject or GetObject use to start
''' Excel or attach to it.
''' </summary>
Public Const EXCEL_CLASS As String = "XLMAIN"
Public Const EXCEL_APPLICATION As String = "Excel.Application"

Public Const vbLightRed As Integer = 12632319
Public Const vbLightYellow As Integer = 12648447
Public Const vbWhiteYellow As Integer = 15794175

''' <summary>
''' vbColWhite holds the same number as vbWhiteYellow, so the two names give one and the same color.
''' </summary>
Public Const vbColWhite As Integer = 15794175
Public Const vbLightButtonFace As Integer = 14737632
''' <summary>
''' Unlike the other color values here, this one is negative, its top bit set, so it lies outside
''' the range 0 to 16777215 that any RGB combination can produce.
''' </summary>
Public Const vbRealWhite As Integer = -2147483643
'=========================================================================================================================
Public Const ELS5_WINDOWSTATE As String = "els5F_WindowState"
Public Const ELS5_LASTUSER As String = "_LastUser"

Public Const ELS5_DBN As String = "els5db"
Public Const ELS5_DBF As String = "els5"

Public Const ELS5_TITLE As String = "DOM ELS5"
Public Const ELS5_MAIN As String = "ELS5-MAIN"
Public Const ELS5_ERRFILE As String = "els5.err"
Public Const PENTAGON As String = "Pentagon"
Public Const RS232 As String = "RS232"
'=========================================================================================================================
Public Const KEY_OK As String = "ok"
Public Const KEY_CANCEL As String = "cancel"
Public Const KEY_UPDATE As String = "update"
Public Const KEY_INSERT As String = "insert"
Public Const KEY_SUCCESS As String = "success"
Public Const KEY_FAILED As String = "failed"
Public Const KEY_SINGLESELECT As String = "singleselect"
Public Const KEY_MULTISELECT As String = "multiselect"
Public Const KEY_ERROR As String = "error"
Public Const KEY_DONE As String = "done"
Public Const KEY_NOTHING As String = "Key_nothing"
Public Const KEY_SELITEMS As String = "Key_SelItems"

Public Const KEY_LINES As String = "Key_Lines"
Public Const KEY_HANDHELDS As String = "Key_Handhelds"
Public Const KEY_AREAS As String = "Key_Areas"
Public Const KEY_DEVICES As String = "Key_Devices"
Public Const KEY_AREA_DEVICES As String = "Key_Area_Devices"
Public Const KEY_GROUP_DEVICES As String = "Key_Group_Devices"

Public Const KEY_STAMMS As String = "Key_Stamms"
Public Const KEY_SELSTAMMS As String = "Key_SelStamms"
Public Const KEY_STAMMTYPEN As String = "Key_StammTypen"

Public Const KEY_ZEITZONEN As String = "Key_Zeitzonen"
Public Const KEY_USERS As String = "Key_Users"
Public Const KEY_FEIERTAGE As String = "Key_Feiertage"
Public Const KEY_FTAGKALENDER As String = "Key_FTagKalender"
Public Const KEY_SOMMERZEIT As String = "Key_Sommerzeit"
Public Const KEY_ZEITAUSW As String = "Key_Zeitausw"
Public Const KEY_GRUPPEN As String = "Key_Gruppen"

Public Const xSETTINGS As String = "Settings"
Public Const KEY_RFNM As String = "Key_RFNM"
Public Const KEY_RFNM_6D As String = "Key_RFNM_6D"

Public Const UDP_SETTINGS As String = "UDP_Settings"
'=========================================================================================================================
' SEL_ICON INDIZES
Public Const SEL_ICON_SORT_ASC As Integer = 0
''' <summary>
''' SEL_ICON_ and ICON_ are separate numberings: a name can carry different numbers in each, such as
''' ZEITZONE at 14 here and 2 in the ICON_ list, so a value from one list must not be used as an
''' index into the other.
''' </summary>
Public Const SEL_ICON_SORT_DESC As Integer = 1
Public Const SEL_ICON_NEW As Integer = 2
Public Const SEL_ICON_KNAUFZYL As Integer = 3
Public Const SEL_ICON_HANDHELD As Integer = 4
Public Const SEL_ICON_TRSP_HITAG As Integer = 5
Public Const SEL_ICON_STG_MFS As Integer = 6
Public Const SEL_ICON_MODEM As Integer = 7
Public Const SEL_ICON_MANDANT As Integer = 8
Public Const SEL_ICON_PRINTER As Integer = 9
Public Const SEL_ICON_LESEREINHEIT As Integer = 10
Public Const SEL_ICON_STG_V10 As Integer = 11
Public Const SEL_ICON_AREA As Integer = 12
Public Const SEL_ICON_LINE As Integer = 13
Public Const SEL_ICON_ZEITZONE As Integer = 14
Public Const SEL_ICON_USER As Integer = 15
Public Const SEL_ICON_SQL32 As Integer = 16
Public Const SEL_ICON_STG_OEM As Integer = 17
Public Const SEL_ICON_PDA_OEM As Integer = 18
Public Const SEL_ICON_STG_BUT As Integer = 19
Public Const SEL_ICON_TRSP_BUTLER As Integer = 20
Public Const SEL_ICON_TRSP_DEISTER As Integer = 22
Public Const SEL_ICON_TRSP_DEISTER_2 As Integer = 23
Public Const SEL_ICON_PTG_RDR As Integer = 24
Public Const SEL_ICON_TRSP_HITAG_2 As Integer = 25
Public Const SEL_ICON_TRSP_HITAG_1 As Integer = 26
Public Const SEL_ICON_TRSP_HITAG_S As Integer = 27
Public Const SEL_ICON_PC As Integer = 28
Public Const SEL_ICON_DALLEVEX As Integer = 29
Public Const SEL_ICON_STG_ACM As Integer = 30
Public Const SEL_ICON_TRSP_EM_1 As Integer = 31
Public Const SEL_ICON_TRSP_EM_2 As Integer = 32
Public Const SEL_ICON_ZYL_PRO As Integer = 33
Public Const SEL_ICON_PELSAZO As Integer = 34
Public Const SEL_ICON_BSL_PRO As Integer = 35
Public Const SEL_ICON_CHAMELION_DEV As Integer = 36
Public Const SEL_ICON_ZYL_ELS_47 As Integer = 37
Public Const SEL_ICON_ACM_RFNM As Integer = 38
Public Const SEL_ICON_GUARD_28 As Integer = 39

' ICON INDIZES ... GLOBAL_ICONS: value generiert=.bmp; name legt Zweck/Text von tooltip fest
Public Const ICON_SORT_ASC As Integer = 0
''' <summary>
''' A _ZE0 constant does not always follow its plain form: ICON_KNAUFZYL is 3 but ICON_KNAUFZYL_ZE0
''' is 14, while ICON_STG_V10_ZE0 at 25 directly follows ICON_STG_V10 at 24.
''' </summary>
Public Const ICON_SORT_DESC As Integer = 1
Public Const ICON_ZEITZONE As Integer = 2
Public Const ICON_KNAUFZYL As Integer = 3
Public Const ICON_HANDHELD As Integer = 4
Public Const ICON_USER As Integer = 5
Public Const ICON_STG_MFS As Integer = 6
Public Const ICON_NEW As Integer = 7
Public Const ICON_NEW_ZE0 As Integer = 8   ' intern verwendet
Public Const ICON_INAKTIV As Integer = 9
Public Const ICON_GESPERRT As Integer = 10
Public Const ICON_TRSP_HITAG As Integer = 11
Public Const ICON_FEIERTAG As Integer = 12
Public Const ICON_SOMMERZEIT As Integer = 13
Public Const ICON_KNAUFZYL_ZE0 As Integer = 14 ' intern verwendet
Public Const ICON_STG_MFS_ZE0 As Integer = 15 ' intern verwendet
Public Const ICON_HANDHELD_0 As Integer = 16  ' intern verwendet
Public Const ICON_MODEM As Integer = 17
Public Const ICON_GRUPPE As Integer = 18
Public Const ICON_GRUPPE_NZUO As Integer = 19
Public Const ICON_LESEREINHEIT As Integer = 20
Public Const ICON_LESEREINHEIT_ZE0 As Integer = 21  ' intern verwendet
Public Const ICON_TRSP_HITAG_ZE0 As Integer = 22     ' intern verwendet
Public Const ICON_PROPERTY As Integer = 23
Public Const ICON_STG_V10 As Integer = 24
Public Const ICON_STG_V10_ZE0 As Integer = 25         ' intern verwendet
Public Const ICON_AREA As Integer = 26
Public Const ICON_AREAS As Integer = 27
Public Const ICON_USERS As Integer = 28
Public Const ICON_ONLINEDEVICES As Integer = 29
Public Const ICON_OFFLINEDEVICES As Integer = 30
Public Const ICON_GERAETE As Integer = 31
Public Const ICON_TRSP_BUTLER As Integer = 32
Public Const ICON_LINE As Integer = 33
Public Const ICON_ELS5 As Integer = 34
Public Const ICON_AREA_0 As Integer = 35
Public Const ICON_MODEM_0 As Integer = 36

Public Const ICON_OFFLINEDEVICES_ELS5 As Integer = 37
Public Const ICON_STG_OEM As Integer = 38
Public Const ICON_STG_OEM_ZE0 As Integer = 39
Public Const ICON_PDA_OEMBUTACM As Integer = 40
Public Const ICON_PDA_OEMBUTACM_0 As Integer = 41
Public Const ICON_KALENDER As Integer = 42
Public Const ICON_STG_BUT As Integer = 43
Public Const ICON_STG_BUT_ZE0 As Integer = 44
Public Const ICON_TRSP_BUTLER_ZE0 As Integer = 47
Public Const ICON_PTG_RDR As Integer = 48
Public Const ICON_PTG_RDR_ZE0 As Integer = 49
Public Const ICON_TRSP_DEISTER As Integer = 50
Public Const ICON_TRSP_DEISTER_ZE0 As Integer = 51
Public Const ICON_TRSP_DEISTER2 As Integer = 52
Public Const ICON_TRSP_DEISTER2_ZE0 As Integer = 53
Public Const ICON_TRSP_HITAG_2 As Integer = 54
Public Const ICON_TRSP_HITAG_1 As Integer = 55

Public Const ICON_TRSP_HITAG_S As Integer = 56
Public Const ICON_STG_ACM As Integer = 57
Public Const ICON_STG_ACM_ZE0 As Integer = 58
Public Const ICON_TRSP_EM_1 As Integer = 59
Public Const ICON_TRSP_EM_1_ZE0 As Integer = 60   ' intern verwendet
Public Const ICON_TRSP_EM_2 As Integer = 61
Public Const ICON_TRSP_EM_2_ZE0 As Integer = 62   ' intern verwendet
Public Const ICON_ZYL_PRO As Integer = 63
Public Const ICON_ZYL_PRO_ZE0 As Integer = 64
Public Const ICON_AREA_ITLG As Integer = 65
Public Const ICON_AREA_ITLG_0 As Integer = 66

Public Const ICON_PELSAZO As Integer = 67
Public Const ICON_PELSAZO_ZE0 As Integer = 68
Public Const ICON_BSL_GUARD As Integer = 69
Public Const ICON_BSL_PRO_ZE0 As Integer = 70
Public Const ICON_CHAMELION_DEV As Integer = 71
Public Const ICON_ZYL_ELS_47 As Integer = 72
Public Const ICON_ZYL_ELS_47_ZE0 As Integer = 73
Public Const ICON_ACM_RFNM As Integer = 74
Public Const ICON_GUARD_28 As Integer = 75
Public Const ICON_GUARD_28_ZE0 As Integer = 76

Public Const USE_ZE0_ICON As Boolean = True ' ==false ==> aktuelles Symbol wird verwendet

' SPRACHEN
Public Const LG_GR As Integer = 1
''' <summary>
''' Language numbers start at 1, not 0, and LG_UNDEF comes at 7, after the six named languages.
''' </summary>
Public Const LG_UK As Integer = 2
Public Const LG_NL As Integer = 3
Public Const LG_FR As Integer = 4
Public Const LG_SP As Integer = 5
Public Const LG_IT As Integer = 6
Public Const LG_UNDEF As Integer = 7

''' <summary>
''' The settings codes are short strings grouped by a leading letter, S, I, D and C, plus the VC_C
''' series; every value is distinct, so no two constants in these groups can be mistaken for one
''' another.
''' </summary>
Public Const MAX_LIST_ENTRIES As String = "S1"
Public Const MAX_LIST_MONTHS As String = "S2"
Public Const AUTODB_MASTERCARD As String = "S3"
Public Const ELS_LANGUAGE As String = "S4"
Public Const ELS_XDEVICES As String = "S5"
Public Const EREIGNIS_EXPORT_ZEIT As String = "S6"
Public Const PASSWORD_EXP_LEN As String = "S7"

Public Const NEW_OBJECT_ID As String = "I3"
Public Const PRO_OBJECT_PWD As String = "I4"
Public Const MAX_EVT_EREIGNISSE As String = "I5"
Public Const PTG_CUSTOM_NO As String = "I6"
Public Const BUT_OBJECT_ID As String = "I7"
Public Const DB_I8_VERSION As String = "I8"

Public Const MASTERCARD_ELS As String = "VC_C1"
Public Const MASTERCARD_MF As String = "VC_C2"
Public Const RF_ONLINECARDS_ELS As String = "VC_C5"
Public Const RF_ONLINECARDS_MF As String = "VC_C6"

Public Const EVENTS_DELETED_DATE As String = "D1"

Public Const KARTE_BEZEICHNER  As String = "C1"
Public Const LESER_BEZEICHNER  As String = "C2"
Public Const GRUPPE_BEZEICHNER  As String = "C3"
Public Const EREIGNIS_EXPORT_FILTER  As String = "C4"
Public Const EREIGNIS_EXPORT_ORDNER As String = "C5"
Public Const BATTERY_DEPASSIV_PARAMS As String = "C6"

Public Const DBSERVER_NAMES As String = "C7"
Public Const SM_PRIVATE_KEY As String = "C8"
'=========================================================================================================================
Public Const EVT5_EXP_EXE As String = "evt5-export.exe"

Public Const ELS5_PSRV_TITLE As String = "ELS5 PSRV"
Public Const ELS5_LINE_TITLE As String = "ELS5 LINE"
Public Const ELS5_LINE_EXE As String = "els5line.exe"

Public Const ELS5_KOMGEH_EXE As String = "els5-komgeh.exe"
Public Const ELS5_AUFENTHALT_EXE As String = "els5-aufenthalt.exe"
Public Const ELS5_TEMPRECHTE_EXE As String = "els5-temprechte.exe"
Public Const ELS5_PDAGATE_EXE As String = "els5-pdaGate.exe"
Public Const ELS5_ALARM_EXE As String = "els5-alarm.exe"
'=========================================================================================================================
Public Const ONL_RUNNING As String = "online5F_Running_#"
Public Const ONL_RUNNING_1 As String = "online5F_Running_1_#"

Public Const LINE_X_CHECKCMD As String = "LINE5_#_CHECKCMD"
Public Const ISRV_X_CHECKCMD As String = "ISRV5_#_CHECKCMD"

Public Const DEBUGstr As String = "DEBUGMODE"
''' <summary>
''' GU_BIS_ENDE starts with a dash and has no year, so it makes a complete timestamp only once a
''' four-digit year is placed in front; the result is the last day of that year at 23:50:59.
''' </summary>
Public Const GU_BIS_ENDE As String = "-12-31 23:50:59"
Public Const GU_JAHRPLUS As Integer = 25

Public Const MAX_ZEITZONE As Integer = 32
Public Const MAX_LINE As Integer = 16

Public Const ADR_SS_EPROMTYPE As Integer = 4
Public Const ADR_HH_EPROMTYPE As Integer = 6

Public Const LSE_Enable_Deister As String = "5A"
Public Const LSE_Disable_Deister As String = "0A"

Public Const STAMM_NR_LEN As Integer = 6
Public Const DEVICE_NR_LEN As Integer = 5
Public Const RESERVED_4A As String = "<Reserved-4A>"
Public Const RESERVED_IS As String = "<Reserved-IS>"

''' <summary>
''' These device family names are display strings, and several differ only in a leading word, such
''' as ELS RF NetManager and ACM RF NetManager, so a test against one of them must compare the whole
''' text.
''' </summary>
Public Const DOM_NetManager As String = "DOM NetManager"
Public Const ELS_NetManager As String = "ELS NetManager"
Public Const ELS_RF_NetManager As String = "ELS RF NetManager"
Public Const ELS_ACM_ITT As String = "ELS ACM ITT"
Public Const ELS_ACM_TERMINAL As String = "ELS ACM Terminal"
Public Const ELS_ACM_Device As String = "ELS AccessManager"
Public Const ELS_ACM_RF_NetManager As String = "ELS ACM RF NetManager V7/V8"
Public Const ACM_RF_NetManager As String = "ACM RF NetManager"
Public Const ENiQ_ACM_Device As String = "ENiQ AccessManager"
Public Const ENiQ_ACM_RF_NetManager As String = "ENiQ ACM RF NetManager"

Public Const PELSAZO_NetManager As String = "DOM ITT (NetManager)"
Public Const PELSAZO As String = "DOM ITT"
Public Const RFNM As String = "RFNM"

''' <summary>
''' The short string constants are named after their characters and their count, such as tr_3, a
''' dash with one space on each side, or pkt_10, ten periods; they are Strings, so they fit wherever
''' a String is expected.
''' </summary>
Public Const ZE0 As String = "---"
Public Const star_1 As String = "*"
Public Const und_1 As String = "&"
Public Const sp_0 As String = ""
Public Const sp_1 As String = " "
Public Const sp_2 As String = "  "
Public Const sp_3 As String = "   "
Public Const ul_1 As String = "_"
Public Const ul_2 As String = "__"
Public Const tr_1 As String = "-"
Public Const tr_2 As String = "--"
Public Const tr_3 As String = " - "
Public Const bs_1 As String = "\"
''' <summary>
''' Visual Basic string literals have no escape sequences, so bs_2 really is two backslash
''' characters, not one.
''' </summary>
Public Const bs_2 As String = "\\"
Public Const sl_1 As String = "/"
Public Const sl_3 As String = " / "
Public Const skl_1 As String = ";"
Public Const dp_1 As String = ":"
Public Const dp_2r As String = " :"
Public Const dp_2l As String = ": "
Public Const dp_3m As String = " : "
Public Const pkt_1 As String = "."
Public Const pkt_2 As String = ".."
Public Const pkt_3 As String = "..."
Public Const pkt_5 As String = "....."
Public Const pkt_10 As String = ".........."
Public Const az_1 As String = "!"
Public Const hdaz_3 As String = "<!>"
Public Const tr_3_att As String = " - <!>"
Public Const qm_1 As String = "?"
Public Const hk_1 As String = "'"
''' <summary>
''' hk_2 is two apostrophes, the form SQL uses to write one apostrophe inside a quoted literal.
''' </summary>
Public Const hk_2 As String = "''"
Public Const ko_1 As String = ","
Public Const ko_2l As String = ", "
Public Const kl_l As String = "("
Public Const kl_r As String = ")"
Public Const ekl_l As String = "["
Public Const ekl_r As String = "]"
Public Const prz_1 As String = "%"
Public Const xZUOx As String = "# --> #"
Public Const hd_1l As String = "<"
Public Const hd_1r As String = ">"
Public Const hd_2l As String = "<<"
Public Const hd_2r As String = ">>"
Public Const hd_5r As String = " >>> "
Public Const pf_3r As String = "-> "
Public Const pf_4r As String = " -> "
Public Const gl_1 As String = "="
Public Const gl_3 As String = " = "
Public Const plus_3 As String = " + "
Public Const tilde_1 As String = "~"
Public Const raute_1 As String = "#"

Public Const char_0 As String = "0"
Public Const char_1 As String = "1"
Public Const char_2 As String = "2"
Public Const char_3 As String = "3"
Public Const char_4 As String = "4"
Public Const char_5 As String = "5"
Public Const char_6 As String = "6"
Public Const char_7 As String = "7"
Public Const char_8 As String = "8"
Public Const char_9 As String = "9"
Public Const char_a As String = "a"
Public Const char_b As String = "b"
Public Const char_c As String = "c"
Public Const char_d As String = "d"
Public Const char_e As String = "e"
Public Const char_f As String = "f"
Public Const char_g As String = "g"
Public Const char_h As String = "h"
Public Const char_i As String = "i"
Public Const char_k As String = "k"
Public Const char_l As String = "l"
Public Const char_m As String = "m"
Public Const char_n As String = "n"
Public Const char_o As String = "o"
Public Const char_r As String = "r"
Public Const char_s As String = "s"
Public Const char_t As String = "t"
Public Const char_u As String = "u"
Public Const char_x As String = "x"

Public Const uchar_B As String = "B"
Public Const uchar_C As String = "C"
Public Const uchar_D As String = "D"
Public Const uchar_E As String = "E"
Public Const uchar_F As String = "F"

''' <summary>
''' Each SQL connective carries one space on both sides, so it can be joined between two clause
''' fragments that have no spaces at their ends.
''' </summary>
Public Const x_where_x As String = " where "
Public Const x_and_x As String = " and "
Public Const x_or_x As String = " or "

'**************************  TABEllENNAMEN ************************************
Public Const TABLE_MANDANTEN As String = "quadalin.Mandanten"
''' <summary>
''' Every table and view name here begins with the same quadalin. prefix, so a change to that prefix
''' must be made in every constant of this group.
''' </summary>
Public Const TABLE_ZEITZONEN As String = "quadalin.Zeitzonen"
Public Const TABLE_LINES As String = "quadalin.Lines"
Public Const TABLE_ONLINESTAT As String = "quadalin.OnlineStat"
Public Const TABLE_ONLINECMD As String = "quadalin.OnlineCmd"
Public Const TABLE_ONLINECMD_FAILED As String = "quadalin.OnlineCmd_Failed"

Public Const TABLE_DEVICES As String = "quadalin.Devices"
''' <summary>
''' A VIEW_ name differs from its TABLE_ partner by a V right after the prefix, as in
''' quadalin.Devices and quadalin.VDevices.
''' </summary>
Public Const VIEW_vDEVICES As String = "quadalin.VDevices"
''' <summary>
''' TABLE_DEVICES_DX adds the alias dx after the table name, so it fits only where SQL allows an
''' alias, such as a FROM or JOIN clause, and columns are then written as dx followed by a period
''' and the column name.
''' </summary>
Public Const TABLE_DEVICES_DX As String = "quadalin.Devices dx"

Public Const TABLE_DEVICE_TYPEN As String = "quadalin.Device_Typen"
Public Const TABLE_DEVICE_RECHTE As String = "quadalin.Device_Rechte"
Public Const VIEW_vDEVICE_RECHTE As String = "quadalin.VDevice_Rechte"

Public Const TABLE_DEVICE_ZUORDNUNG As String = "quadalin.Device_Zuordnung"
Public Const VIEW_vDEVICE_ZUORDNUNG As String = "quadalin.VDevice_Zuordnung"
Public Const VIEW_vDEVICE_ZUORDNUNG2 As String = "quadalin.VDevice_Zuordnung2"
Public Const TABLE_DEVICE_HISTORY As String = "quadalin.Device_History"
Public Const TABLE_DEVICE_OTHERDATA As String = "quadalin.Device_OtherData"

Public Const TABLE_SPS_CONFIG As String = "quadalin.SPS_Config"
Public Const TABLE_MFS_SPS_ZUORDNUNG As String = "quadalin.MFS_SPS_Zuordnung"

Public Const TABLE_SPS_CONFIG_OEM As String = "quadalin.SPS_Config_OEM"
Public Const TABLE_OEM_SPS_ZUORDNUNG As String = "quadalin.OEM_SPS_Zuordnung"

Public Const TABLE_SPS_CONFIG_ACM As String = "quadalin.SPS_Config_ACM"
Public Const TABLE_ACM_SPS_ZUORDNUNG As String = "quadalin.ACM_SPS_Zuordnung"

Public Const TABLE_GRUPPEN As String = "quadalin.Gruppen"
Public Const VIEW_vGRUPPEN As String = "quadalin.VGruppen"
Public Const TABLE_GRUPPEN_ZUORDNUNG As String = "quadalin.Gruppen_Zuordnung"
Public Const VIEW_vGRUPPEN_ZUORDNUNG As String = "quadalin.VGruppen_Zuordnung"
Public Const TABLE_DEVICE_GPZUORDNUNG As String = "quadalin.Device_GpZuordnung"
Public Const VIEW_vDEVICE_GPZUORDNUNG As String = "quadalin.VDevice_GpZuordnung"

Public Const VIEW_vSTAMMS_GPZUORDNUNG As String = "quadalin.VStamms_GpZuordnung"
Public Const VIEW_vDEVICE_BE_GPZUORDNUNG As String = "quadalin.VDevice_BE_GpZuordnung"
Public Const VIEW_vSTAMMS_BE_GPZUORDNUNG As String = "quadalin.VStamms_BE_GpZuordnung"

Public Const TABLE_FTAGKALENDER As String = "quadalin.FTagKalender"
Public Const TABLE_FEIERTAGE As String = "quadalin.Feiertage"
Public Const TABLE_FERIENTAGE As String = "quadalin.Ferientage"

Public Const TABLE_USERS As String = "quadalin.Users"
Public Const VIEW_vUSERS As String = "quadalin.VUsers"
Public Const TABLE_USER_OTHERDATA As String = "quadalin.User_OtherData"
Public Const VIEW_DATABASE_USER As String = "quadalin.VBediener2"

Public Const TABLE_TRANSPONDER_TYPEN As String = "quadalin.Transponder_Typen"

Public Const TABLE_STAMMS As String = "quadalin.Stamms"
Public Const TABLE_STAMM_TYPEN As String = "quadalin.Stamm_Typen"
Public Const VIEW_vSTAMMS As String = "quadalin.VStamms"
Public Const TABLE_AUFENTHALT As String = "quadalin.Aufenthalt"
Public Const TABLE_STAMM_HISTORY As String = "quadalin.Stamm_History"
Public Const TABLE_STAMM_OTHERDATA As String = "quadalin.Stamm_OtherData"

Public Const TABLE_EREIGNISSE As String = "quadalin.Ereignisse"
Public Const VIEW_vEREIGNISSE As String = "quadalin.VEreignisse"
Public Const TABLE_EREIGNIS_INFOS As String = "quadalin.Ereignis_Infos"
Public Const TABLE_EREIGNIS_INFO_DEVICES As String = "quadalin.Ereignis_Info_Devices"
Public Const VIEW_vEREIGNIS_INFO_DEVICES As String = "quadalin.VEreignis_Info_Devices"
Public Const TABLE_EREIGNIS_LOCKNR As String = "quadalin.Ereignis_LockNr"

Public Const TABLE_JOURNAL As String = "quadalin.Journal"
' INPUTS OUTPUTS
Public Const TABLE_IO_DEVICE_ZUORDNUNG As String = "quadalin.IO_Device_Zuordnung"
Public Const VIEW_IO_DEVICE_ZUORDNUNG As String = "quadalin.VIO_Device_Zuordnung"
Public Const TABLE_IO_ZE_DEVICE_ZUORDNUNG As String = "quadalin.IO_ZE_Device_Zuordnung"
Public Const TABLE_IO_DEVICE_INPUTDESC As String = "quadalin.IO_Device_InputDesc"
Public Const TABLE_IO_DEVICE_OUTPUTDESC As String = "quadalin.IO_Device_OutputDesc"

Public Const TABLE_STAMM_GUELTIGX As String = "quadalin.Stamm_GueltigX"
Public Const VIEW_vSTAMMS_GUELTIGX As String = "quadalin.VStamms_GueltigX"
Public Const TABLE_STAMM_BLACKLIST As String = "quadalin.Stamm_Blacklist"

''' <summary>
''' Each ByRef As Byte parameter hands over the address of one byte, so passing the first element of
''' a Byte array gives the native code the whole buffer, whose length goes in the size argument that
''' follows it. In VB.NET, Integer is 32 bits and Long 64 bits, so utc_time travels as a 64-bit
''' value, and the native signature must use the same widths for every argument.
''' </summary>
Declare Function DIALOGS_unpackPacket3 Lib "vbntsvc5.dll" (ByRef pData7Buf As Byte, _
                                                          ByVal iData7BufSize As Integer, _
                                                          ByRef pReqBuf As Byte, _
                                                          ByVal iReqLen As Integer, _
                                                          ByRef srcRoutingInfo As Byte, _
                                                          ByVal utc_time As Long, _
                                                          ByVal cnt As Integer, _
                                                          ByRef pTypSnr As Byte) As Integer

Structure RTIDataType
 Public SourceTyp As String
 Public SourceSNr As String
 Public AliveTime As Integer
 Public Crypto As Byte
 Public Signature As Byte
 Public NonceEnabled As Boolean
 Public PacketCounter As Integer
 Public AutoIncrPacketCounter As Boolean
 Public IntFace As Byte
 Public IntFaceData As String
 Public PublicKey As String
 Public SharedKey As String

 ''' <summary>
 ''' Initialize puts all twelve fields back to an empty string, zero or False, so a value reused
 ''' from earlier starts from the same state as a new one.
 ''' </summary>
 Public Sub Initialize()
 SourceTyp = ""
 SourceSNr = ""
 AliveTime = 0
 Crypto = 0
 Signature = 0
 NonceEnabled = False
 PacketCounter = 0
 AutoIncrPacketCounter = False
 IntFace = 0
 IntFaceData = ""
 PublicKey = ""
 SharedKey = ""
 End Sub
 End Structure

Structure IPDeviceType
Public IP_Addr As String
Public IP_Mask As String
Public IP_Gate As String
Public Description  As String
Public LabelNr As String
''' <summary>
''' The VBFixedString attribute records the width for the Visual Basic file functions, while the
''' FixedLengthString object keeps it in memory; both must give the same length, 2 here, as must the
''' New call in Initialize.
''' </summary>
<VBFixedString(2)> Public Typ As FixedLengthString
<VBFixedString(8)> Public SerienNr As FixedLengthString
<VBFixedString(4)> Public Version As FixedLengthString

''' <summary>
''' In a freshly declared IPDeviceType the three FixedLengthString fields are Nothing, because they
''' are class references; Initialize creates them filled with spaces at widths 2, 8 and 4 and
''' empties the five strings, so it must run before any field is read.
''' </summary>
Public Sub Initialize()
 IP_Addr = ""
 IP_Mask = ""
 IP_Gate = ""
Description = ""
 LabelNr = ""
 Typ = New FixedLengthString(2, " ")
 SerienNr = New FixedLengthString(8, " ")
 Version = New FixedLengthString(4, " ")
End Sub
End Structure

Structure DallevexType
Public IP_Adresse As String
Public Description  As String
Public LabelNr As String
<VBFixedString(2)> Public Typ As FixedLengthString
<VBFixedString(8)> Public SerienNr As FixedLengthString
<VBFixedString(4)> Public Version As FixedLengthString

''' <summary>
''' Follows the same pattern as IPDeviceType.Initialize, with one address field in place of three.
''' </summary>
Public Sub Initialize()
 IP_Adresse = ""
Description = ""
 LabelNr = ""
 Typ = New FixedLengthString(2, " ")
 SerienNr = New FixedLengthString(8, " ")
 Version = New FixedLengthString(4, " ")
End Sub
End Structure


Structure ModemType
Public xCOM1 As Integer
Public xCOM2 As Integer
Public RedoComm As Boolean
Public DeviceTyp As String
Public DT_Desc As String
Public DeviceDesc As String
Public DeviceSNumber As String
Public xIP As String
Public xPort As String
Public DialPrefix As String
Public DialNumber As String
Public MandantNr As Integer
<VBFixedString(16)> Public DialDays As FixedLengthString
<VBFixedString(256)> Public DialTimes As FixedLengthString
''' <summary>
''' Only the string fields are reset here: xCOM1, xCOM2, RedoComm and MandantNr keep their current
''' values, which are zero or False only in a newly declared structure. DialTimes is 256 characters
''' wide, sixteen times the 16 of DialDays.
''' </summary>
Public Sub Initialize()
 DeviceTyp = ""
 DT_Desc = ""
 DeviceDesc = ""
 DeviceSNumber = ""
 xIP = ""
 xPort = ""
 DialPrefix = ""
 DialNumber = ""
 DialDays = New FixedLengthString(16, " ")
 DialTimes = New FixedLengthString(256, " ")
End Sub
End Structure


Structure DeviceType
Public LineNr As Integer
Public DeviceNr As Integer
Public LeserNr As String
''' <summary>
''' The IP fields of a device are held as text, while TReq.TOnlineConfig keeps its addresses as
''' 32-bit Integers.
''' </summary>
Public IP_Adresse As String
Public IP_Port As String
Public IP_SubnetMask As String
Public IP_Gateway As String
Public DallevexPara As String
Public ProAESKey32 As String
Public ProCPUSharedKey As String
Public DeviceTypDesc As String
Public DeviceDesc As String
Public ZuoDeviceDesc As String

Public Max_Transponder As Integer
Public DeviceMndt As Integer
Public SPS_ConfigNr As Integer
Public ZE_Buchung As Integer
Public ProgFlag As Integer
Public OnlineStatus As Integer
Public Step1Done As Boolean
Public FTagKalenderNr As Integer
Public EventsOutOfDate As Integer

Public MaxEventDateDb As Double
Public BuzzerOn As Boolean
Public ExtReadersReadFromDevice As String

Public UTC_LocalInitDate As String
''' <summary>
''' HTEventCounter1 and HTEventCounter2 are plain dynamic arrays with no VBFixedArray attribute;
''' they stay Nothing until Initialize sizes each one to four bytes, indices 0 to 3.
''' </summary>
Public HTEventCounter1() As Byte
Public HTEventCounter2() As Byte
''' <summary>
''' DeviceTyp and DeviceTyp2 are two characters wide and DeviceSNr eight, the same widths as the Typ
''' and SerienNr fields of IPDeviceType and DallevexType.
''' </summary>
<VBFixedString(2)> Public DeviceTyp As FixedLengthString
<VBFixedString(2)> Public DeviceTyp2 As FixedLengthString
<VBFixedString(8)> Public DeviceSNr As FixedLengthString

''' <summary>
''' VBFixedArray(15) and VBFixedArray(255) give upper bounds, not counts: the arrays hold 16 and 256
''' bytes from index 0, and the ReDim calls in Initialize make the same sizes.
''' </summary>
<VBFixedArray(15)> Public SP_EreigLogs() As Byte
<VBFixedArray(255)> Public SP_Ereignis() As Byte
''' <summary>
''' Numeric and Boolean fields such as LineNr, OnlineStatus and Step1Done are not touched here,
''' while ReDim without Preserve replaces every array with a new one filled with zeros, so bytes
''' from an earlier use do not survive.
''' </summary>
Public Sub Initialize()
 LeserNr = ""
 IP_Adresse = ""
 IP_Port = ""
 IP_SubnetMask = ""
 IP_Gateway = ""
 DallevexPara = ""
 ProAESKey32 = ""
 ProCPUSharedKey = ""
 DeviceTypDesc = ""
 DeviceDesc = ""
 ZuoDeviceDesc = ""
 UTC_LocalInitDate = ""
 ExtReadersReadFromDevice = ""

 DeviceTyp = New FixedLengthString(2, " ")
 DeviceTyp2 = New FixedLengthString(2, " ")
 DeviceSNr = New FixedLengthString(8, " ")
 ReDim SP_EreigLogs(15)
 ReDim SP_Ereignis(255)
 ReDim HTEventCounter1(3)
 ReDim HTEventCounter2(3)
End Sub
End Structure

Structure ZuoDeviceType
Public DeviceNr As Integer
Public MandantNr As Integer
Public IsProgramer As Boolean
Public IsModem As Boolean
Public IsArea As Boolean
<VBFixedString(2)> Public DeviceTyp As FixedLengthString
Public DevKey As String

''' <summary>
''' Only DeviceTyp is created here; DevKey stays Nothing until it is assigned, unlike the empty
''' strings the other Initialize methods set.
''' </summary>
Public Sub Initialize()
 DeviceTyp = New FixedLengthString(2, " ")
End Sub
End Structure

Structure StammType
Public StammNr As Integer
Public StammTypDesc As String
Public KartenNr As String
Public TransponderTypDesc As String
Public ZuoDeviceNr As Integer
Public CallerIsProgDevice As Boolean
<VBFixedString(2)> Public StammTyp As FixedLengthString
<VBFixedString(2)> Public TransponderTyp As FixedLengthString
Public TransponderSNrX As String ' nur fuer IP-Ereignisse

''' <summary>
''' StammNr, ZuoDeviceNr and CallerIsProgDevice keep their values; only the texts and the two type
''' codes, two characters each, are reset.
''' </summary>
Public Sub Initialize()
StammTypDesc = ""
KartenNr = ""
TransponderTypDesc = ""
StammTyp = New FixedLengthString(2, " ")
TransponderTyp = New FixedLengthString(2, " ")
TransponderSNrX = ""
End Sub
End Structure

Structure UserType
Public UserNr As Integer
''' <summary>
''' A FixedLengthString always holds its full width, so a name shorter than 256 characters is read
''' back with padding at its end.
''' </summary>
<VBFixedString(256)> Public Username As FixedLengthString
<VBFixedString(256)> Public UserDesc As FixedLengthString
<VBFixedString(60)> Public UserAccess As FixedLengthString

''' <summary>
''' UserNr is left as it was; only the three fixed-width texts are recreated.
''' </summary>
Public Sub Initialize()
 Username = New FixedLengthString(256, " ")
 UserDesc = New FixedLengthString(256, " ")
 UserAccess = New FixedLengthString(60, " ")
End Sub
End Structure


''' <summary>
''' Lays out one text record as fixed-width fields with one separator character between them and a
''' two-character CrLf field at the end; the widths add up to 64 characters: 1 + 1 + 8 + 1 + 6 + 1 +
''' 6 + 1 + 30 + 1 + 3 + 1 + 2 + 2.
''' </summary>
Structure KomGehRecType
Public tserv As Char
Public sep0 As Char
<VBFixedString(8)> Public datum As FixedLengthString
Public sep1 As Char
<VBFixedString(6)> Public zeit As FixedLengthString
Public sep2 As Char
<VBFixedString(6)> Public karte As FixedLengthString
Public sep3 As Char
<VBFixedString(30)> Public nameA As FixedLengthString
Public sep4 As Char
<VBFixedString(3)> Public leser As FixedLengthString
Public sep5 As Char
<VBFixedString(2)> Public aktion As FixedLengthString
<VBFixedString(2)> Public CrLf As FixedLengthString

''' <summary>
''' The one-argument FixedLengthString constructor is used here, with no fill character given,
''' unlike the other Initialize methods; the Char fields tserv and sep0 to sep5 are not set at all.
''' </summary>
Public Sub Initialize()
 datum = New FixedLengthString(8)
 zeit = New FixedLengthString(6)
 karte = New FixedLengthString(6)
 nameA = New FixedLengthString(30)
 leser = New FixedLengthString(3)
 aktion = New FixedLengthString(2)
 CrLf = New FixedLengthString(2)
End Sub
End Structure

''' <summary>
''' Differs from DOMProddataType below: it has no _07_TRS, _08_OEM, _12_X or _14_AIK but adds
''' _10_KMat, so the same item carries another number, such as ALen at _08 here and at _10 there.
''' </summary>
Structure DOMProddataSCType
Public _01_HW_M As String '   HW - Major
Public _02_HW_E As String   ' HW - Minor
Public _03_ProdJahr As String   ' Produktionsjahr
Public _04_ProdTag As String   ' Produktionstag
Public _05_ProdTyp As String   ' ProductionsTyp
Public _06_ProdLfdNr As String   ' Produktionsdaten 
Public _07_ProdVariante As String   ' Produktionsvariante
Public _08_ALen As String   ' Stammnummer-Laenge
Public _09_ILen As String   ' ID-Length
Public _10_KMat As String   ' Kartenmaterial
Public _11_Reserve As String ' Reserve
Public Sub Initialize()
_01_HW_M = "" '   HW - Major
_02_HW_E = ""   ' HW - Minor
_03_ProdJahr = ""   ' Produktionsjahr
_04_ProdTag = ""   ' Produktionstag
_05_ProdTyp = ""   ' ProductionsTyp
_06_ProdLfdNr = ""   ' Produktionsdaten 
_07_ProdVariante = ""   ' Produktionsvariante
_08_ALen = ""   ' Stammnummer-Laenge
_09_ILen = ""   ' ID-Length
_10_KMat = ""   ' Kartenmaterial
_11_Reserve = "" ' Reserve
End Sub
End Structure
''' <summary>
''' All fields are plain Strings, so the lengths noted beside them are not enforced by the type; a
''' field will take text of any length.
''' </summary>
Structure DOMProddataType
Public _01_HW_M As String 'const length: 1; //    HW - Major
Public _02_HW_E As String        'const length: 1; //   HW - Minor
Public _03_ProdJahr As String        'const length: 2; //   Produktionsjahr
Public _04_ProdTag As String        'const length: 1; //    Produktionstag
Public _05_ProdTyp As String        'const length: 1; //   ProductionsTyp
Public _06_ProdLfdNr As String        'const length: 4; //   Produktionsdaten 
Public _07_TRS As String        'const length: 1; //   Transponder (Feature) 0=ID48; 1=HITAG; 4=ELS; 7=Mifare
Public _08_OEM As String        'const length: 1; //   OEM-Platine (Feature) 0=eeprom 93C46; 9=calibrier-sparte
Public _09_ProdVariante As String        'const length: 1; //   Produktionsvariante
Public _10_ALen As String        'const length: 1; //   Stammnummer-Laenge
Public _11_ILen As String        'const length: 1; //   ID-Length
Public _12_X As String           ' 1 Byte
Public _13_Reserve As String      ' const length: 5;  //  Reserve
Public _14_AIK As String          ' const length: 8;  //  aik/aek als UID
Public Sub Initialize()
 _01_HW_M = "" '    HW - Major
 _02_HW_E = ""        '   HW - Minor
 _03_ProdJahr = ""        '   Produktionsjahr
 _04_ProdTag = ""        '    Produktionstag
 _05_ProdTyp = ""        '   ProductionsTyp
 _06_ProdLfdNr = ""        '   Produktionsdaten 
 _07_TRS = ""        '   Transponder (Feature) 0=ID48; 1=HITAG; 4=ELS; 7=Mifare
 _08_OEM = ""        '   OEM-Platine (Feature) 0=eeprom 93C46; 9=calibrier-sparte
 _09_ProdVariante = ""        '   Produktionsvariante
 _10_ALen = ""        '   Stammnummer-Laenge
 _11_ILen = ""        '   ID-Length
 _12_X = ""           ' 1 Byte
 _13_Reserve = ""      ' const length: 5;  //  Reserve
 _14_AIK = ""          ' const length: 8;  //  aik/aek als UID
End Sub
End Structure
Structure TReq
Public T01_Update As Byte '  0-ok 1-update_enq 2-update_ack
Public T02_Config As TOnlineConfig
''' <summary>
''' C03 to C07 are Integers filled from eight hex digits each, and 8 × 4 = 32 bits is exactly the
''' width of an Integer.
''' </summary>
Public Structure TOnlineConfig
 Public C01_Disable As Byte
 Public C02_MAC_17 As String
 Public C03_Dev_IP As Integer
 Public C04_Dev_SNM As Integer
 Public C05_Dev_Gateway As Integer
 Public C06_DNS_IP As Integer
 Public C07_SL_IP As Integer
 Public C08_SL_NAME_64 As String
 Public C09_ARP_CheckTime As Integer
 Public C10_DHCP_CheckTime As Integer
 Public C11_DNS_CheckTime As Integer
End Structure

''' <summary>
''' C02_MAC_17 starts as twelve "0" characters, the same width SetData reads for it, and
''' C08_SL_NAME_64 as 64 null characters.
''' </summary>
Public Sub Initialize()
 T01_Update = 0
 With T02_Config
  .C01_Disable = 0
  .C02_MAC_17 = StringS("0", 12)
  .C03_Dev_IP = 0
  .C04_Dev_SNM = 0
  .C05_Dev_Gateway = 0
  .C06_DNS_IP = 0
  .C07_SL_IP = 0
  .C08_SL_NAME_64 = StringS(vbNullChar, 64)
  .C09_ARP_CheckTime = 0
  .C10_DHCP_CheckTime = 0
  .C11_DNS_CheckTime = 0
 End With
End Sub
''' <summary>
''' SetData reads the whole configuration from one hex string at fixed offsets: 2 characters for
''' C01_Disable, 12 for the MAC text kept as it is, five 8-character address fields from 15 to 54,
''' 128 characters of name from 55 to 182 and three 8-character times from 183 to 206, so a complete
''' input is 206 characters long.
''' </summary>
Public Sub SetData(ByVal xdata As String)
 ' T01_Update is set back to 0 on every call, whatever value it held before.
 T01_Update = 0
 With T02_Config
  ' Mid$ returns a shorter or empty piece when xdata ends early, so a truncated input gives the
  ' helpers partial or empty fields instead of raising an error.
  .C01_Disable = valHexStrB(Mid$(xdata, 1, 2))
  .C02_MAC_17 = Mid$(xdata, 3, 12)
  .C03_Dev_IP = valHexStrI(Mid$(xdata, 15, 8))
  .C04_Dev_SNM = valHexStrI(Mid$(xdata, 23, 8))
  .C05_Dev_Gateway = valHexStrI(Mid$(xdata, 31, 8))
  .C06_DNS_IP = valHexStrI(Mid$(xdata, 39, 8))
  .C07_SL_IP = valHexStrI(Mid$(xdata, 47, 8))
  .C08_SL_NAME_64 = Mid$(xdata, 55, 128)
  ' The three check times are converted with valH8LoHi, not with the valHexStrI used for the
  ' address fields above.
  .C09_ARP_CheckTime = valH8LoHi(Mid$(xdata, 183, 8))
  .C10_DHCP_CheckTime = valH8LoHi(Mid$(xdata, 191, 8))
  .C11_DNS_CheckTime = valH8LoHi(Mid$(xdata, 199, 8))
  ' The name is first stored as 128 raw hex characters, twice the 64 that Initialize uses, and
  ' converted only at this point; running the conversion before the Mid$ assignment would convert
  ' the previous value.
  .C08_SL_NAME_64 = Hex2StringToString(.C08_SL_NAME_64)
 End With
End Sub
End Structure
Structure ColumnType
 Public cDesc As String
 Public cTag As String
 Public cWidth As Single
 Public cIsOk As Boolean
End Structure
Structure DeviceXType
 Public IsZuoDevice As Boolean
 Public IsProgramer As Boolean
 Public IsModem As Boolean
 Public IsArea As Boolean
 Public IsProgramerDevice As Boolean
 Public IsModemDevice As Boolean
 Public IsAreaDevice As Boolean
End Structure
''' <summary>
''' The date and time of an entry are split into six separate Integers, and nothing in this
''' structure checks that together they form a valid date.
''' </summary>
Structure EreigLogDataType
Public lfdnr As Integer
Public EreigNr As Integer
Public erTag As Integer
Public erMonat As Integer
Public erJahr As Integer
Public erStunde As Integer
Public erMinute As Integer
Public erSekunde As Integer
Public tTypSNr As String
Public EreigInfo As String
End Structure
Structure FeiertagType
Public FeiertagNr As Integer
Public FeiertagDesc As String
Public FeiertagDatum As String
Public FTagKalenderNr As Integer
End Structure
Enum FormConsts
fUnloaded = 0
fLoaded = 1
fActivated = 2
fDeactivated = 3
End Enum
''' <summary>
''' Position and size are kept as Strings, so they need converting before they can be used as
''' numbers.
''' </summary>
Structure FormSettingsType
Public fsLeft As String
Public fsTop As String
Public fsWidth As String
Public fsHeight As String
End Structure
Structure LicenseType
Public xKUNDEN_SERIENNR As String ' kundens seriennr
Public xKUNDEN_NAME As String
Public xDB_VERSION As String ' db version
Public xANLAGEN_NR As Integer
Public xMAX_LESER As Integer
Public xMAX_MANDANT As Integer
Public xMAX_USER As Integer
Public xMAX_PERSON As Integer
Public xOPTIONEN As Integer
End Structure
Structure LineDataType
Public portHex4 As String
Public ipHex8 As String
Public ip As String
Public PSrvPort As Integer
End Structure
Structure MandantType
Public MandantNr As Integer
Public MandantDesc As String
Public MandantSelected As Boolean
Public MandantSelect2 As String
End Structure
Structure MsgInfoType
 Public cpt As String
 Public txt As String
 Public mbRes As MsgBoxResult
End Structure
''' <summary>
''' ParamCount is a separate field, and nothing in this structure ties it to the length of
''' ParamString, which stays Nothing until it is assigned.
''' </summary>
Structure ParamType
 Public ParamCount As Integer
 Public ParamString() As String
End Structure
Enum UnloadModeEnum
ulUser = 0
ulCancel = 1
ulOk = 2
ulUnload = 3
ulLoading = 4
End Enum


'--- VB6 runtime names that the compatibility library does not hold ---
Enum MousePointerConstants
''' <summary>
''' vbArrowHourglass and vbAppStarting share the value 13; an enum may repeat values, but turning 13
''' back into text gives only one of the two names.
''' </summary>
vbDefault = 0
vbArrow = 1
vbHourglass = 11
vbArrowHourglass = 13
vbAppStarting = 13
End Enum
''' <summary>
''' These constants copy the enum members as Integer, so they can be used where an Integer is
''' expected without converting from the enum; vbArrow has no such copy.
''' </summary>
Public Const vbDefault As Integer = MousePointerConstants.vbDefault
Public Const vbHourglass As Integer = MousePointerConstants.vbHourglass
Public Const vbArrowHourglass As Integer = MousePointerConstants.vbArrowHourglass
Public Const vbAppStarting As Integer = MousePointerConstants.vbAppStarting
''' <summary>Help topics named in the code; 0 opens the table of contents, as the other RF and IP forms do.</summary>
Enum HelpContextID
ELS5_Konfiguration_RF_Kommunikation_ = 0
End Enum
''' <summary>Whether a device output is switched on.</summary>
Enum OutputEnableEnum
oeDisabled = 0
oeEnabled = 1
End Enum
Enum FormWindowStateConstants
''' <summary>
''' These members have the same numbers as vbNormal, vbMinimized and vbMaximized at the top of the
''' module; in this form they must be written with the enum name, as
''' FormWindowStateConstants.vbNormal.
''' </summary>
vbNormal = 0
vbMinimized = 1
vbMaximized = 2
End Enum
''' <summary>
''' Numbers of the language file entries that are named in the code (LG(LangID.i9) = LG(9)).
''' </summary>
Enum LangID
i9 = 9
i10 = 10
i290 = 290
i1559 = 1559
i1560 = 1560
End Enum

End Module
