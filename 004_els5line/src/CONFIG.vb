' Holds the shared constants and record layouts for the line program. These cover message-type and
' palette colour numbers, setting key names, database file and table names, two-character device
' and transponder type codes with SQL-ready lists of them, and short punctuation and letter
' strings for building text and queries. The structures use the VBFixedString and VBFixedArray
' attributes and the FixedLengthString type from the imported
' Microsoft.VisualBasic.Compatibility.VB6 namespace, so their fields keep fixed widths. Structures
' that hold arrays or FixedLengthString fields leave them Nothing until their Initialize runs.
' Several Initialize methods size those buffers from MAX_FEIERTAG and MAX_ZEITZONE, which ties
' these two constants to the record widths.
Imports Microsoft.VisualBasic.Compatibility.VB6

Module CONFIG
    Public Const MAX_TEXTLEN As Integer = 60000 '-> Anzahl ClearOnlineCmd (in DomHli)
    ''' <summary>
    ''' CLR_TEXTLEN (6000) is one tenth of MAX_TEXTLEN (60000). Both are Integer constants, so
    ''' length comparisons against them need no conversion.
    ''' </summary>
    Public Const CLR_TEXTLEN As Integer = 6000 '-> clear textbuffer
    ''' <summary>
    ''' These three values equal COL_BLAU (9), COL_D_VIOLETT (5) and COL_D_GRUEN (2) below. They
    ''' also equal MsgTyp.Hinweis, MsgTyp.ShortStatus and MsgTyp.Ausgang, so one number serves as
    ''' both a colour and a message type.
    ''' </summary>
    Public Const Color_Char As Integer = 9
    Public Const Color_Command As Integer = 5
    Public Const Color_Status As Integer = 2
    Public Const BOLD_NO As Boolean = False
    ''' <summary>
    ''' Each MsgTyp value equals a COL_ palette constant below: 2 is COL_D_GRUEN, 5 is
    ''' COL_D_VIOLETT, 9 is COL_BLAU, 12 is COL_ROT and 13 is COL_VIOLETT. CInt of a message type is
    ''' therefore already a colour index, and renumbering a member changes the colour it lines up
    ''' with.
    ''' </summary>
    Public Enum MsgTyp
        Ausgang = 2
        ShortStatus = 5
        Hinweis = 9
        Alarm = 12
        Warnung = 13
    End Enum
    ''' <summary>
    ''' CHAR_ wraps a single Char in a value type. A new instance holds Chr(0) in c until something
    ''' is assigned.
    ''' </summary>
    Public Structure CHAR_
        Public c As Char
    End Structure
    '-> RegEintragungen
    Public Const FIREBIRD_SERVER As String = "Firebird Server"
    Public Const DOMELSDBA As String = "DOMELSDBA"
    Public Const PARAMETER As String = "Parameter"
    Public Const MAX_ZUGRIFFSRECHTE As Integer = 60
    Public Const CHECK_TCP_EVENT As String = "CHECK_TCP_EVENT5_#"
    Public Const CHECK_PSRV_FILE As String = "CHECK_PSRV5_FILE_#"
    Public Const CHECK_ISRV_FILE As String = "CHECK_ISRV5_FILE_#"
    Public Const SAVE_PSRV_RTF As String = "SAVE_PSRV5_RTF_#"
    Public Const LINE_X_CHECKCMD As String = "LINE5_#_CHECKCMD"
    Public Const LINE_X_UMMELD As String = "LINE5_#_UMMELD"
    Public Const CHECK_ALARM_EVENT As String = "CHECK_ALARM5_EVENT"

    ''' <summary>
    ''' The square brackets are part of each value, so a comparison against these names must include
    ''' them.
    ''' </summary>
    Public Const ELS_NETMANAGER_NAME As String = "[ELS NetManager]"
    Public Const ELS_RF_NETMANAGER_NAME As String = "[ELS RF NetManager]"
    Public Const PELSAZO_NETMANAGER_NAME As String = "[DOM ITT NetManager]"
    Public Const ENiQ_ACM_RF_NETMANAGER_NAME As String = "[ENiQ ACM RF NetManager]"
    '~.p-Files
    Public Const P_FILE_EOF As String = "EOF"  '-> End Of File
    Public Const P_FILE_CLS As String = "CLS"  '-> Clear Of File
    Public Const ONL_WINDOWSTATE As String = "onlineF_WindowState"

    '-> Window States
    Public Const vbNormal As Integer = 0
    Public Const vbMinimized As Integer = 1
    Public Const vbMaximized As Integer = 2

    ''' <summary>
    ''' Each name carries the numeric value of its MsgBoxStyle member: YesNoCancel is 3, YesNo 4,
    ''' Critical 16, Question 32, Exclamation 48, Information 64 and DefaultButton2 256. They are
    ''' flags that combine with Or. For example, mbs_4 Or mbs_32 Or mbs_256 is 4 + 32 + 256 = 292, a
    ''' Yes/No question box whose default button is the second one.
    ''' </summary>
    Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
    Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
    Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
    Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2

    '-> fConsoleStat Farben
    Public Const COL_SCHWARZ As Integer = 0
    Public Const COL_D_BLAU As Integer = 1
    Public Const COL_D_GRUEN As Integer = 2
    Public Const COL_TUERKIS As Integer = 3
    Public Const COL_D_ROT As Integer = 4
    Public Const COL_D_VIOLETT As Integer = 5
    Public Const COL_OCKER As Integer = 6
    Public Const COL_BLAU As Integer = 9
    Public Const COL_ROT As Integer = 12
    Public Const COL_VIOLETT As Integer = 13
    Public Const COL_GELB As Integer = 14
    Public Const COL_WEISS As Integer = 15

    '-> Debug Flag
    Public Const NODEBUG As Boolean = False
    Public Const XDEBUG As Boolean = True
    '-> msg_format
    Public Const fm_10 As String = "##########"
    '-> ClearOnlineCmd
    Public Const Handheld_ComPort As String = "Handheld_ComPort"
    Public Const DeviceXX_ComPort As String = "DeviceXX_ComPort"
    Public Const Mod_ISDN_ComPort As String = "Mod_ISDN_ComPort"
    Public Const x60_DeviceCount As String = "x60DeviceCount"
    Public Const Repeat_FailedCmd As String = "RepeatFailedCmd"
    Public Const Shut_Down_RF As String = "ShutDownRF"
    Public Const Write_Logfile As String = "WriteLogFile"
    Public Const Multi_Line As String = "MultiLine"
    Public Const OEM_Com_Settings As String = "OEM_ComSettings"
    Public Const BUT_Com_Settings As String = "BUT_ComSettings"
    Public Const KDS_Com_Settings As String = "KDS_ComSettings"
    Public Const PTG_Com_Settings As String = "PTG_ComSettings"
    Public Const ACM_Com_Settings As String = "ACM_ComSettings"
    Public Const PRO_Com_Settings As String = "PRO_ComSettings"
    '-> CheckMsgDevice
    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2
    '-> LowHighLevelDone
    Public Const CHECK_LOW_LEVEL As Integer = 1
    Public Const CHECK_HIGH_LEVEL As Integer = 2
    Public Const CHECK_LOW_LEVEL_SolnoRio As Integer = 4
    Public Const CHECK_HIGH_LEVEL_SolnoRio As Integer = 8
    '-> TCP/IP Handling: erstmal alles der reihe nach, kein wildes connecten
    Public Const TCP_IP_ON_ACCESS As String = "TCP_IP_ON_ACCESS"
    '-> Database-File names
    Public Const EVT5_DB As String = "evt5.db"
    Public Const EVT5_FDB As String = "evt5.fdb"
    Public Const EVT4_EXPORT_EXE As String = "evt5-export.exe"

    Public Const ELS5_DBN As String = "els5db" 'BinaryFileDescriptor (BFD)
    Public Const ELS5_DBF As String = "els5"
    Public Const ELS5_DB_TITLE As String = "DOM ELS5"
    Public Const ELS5_LINE_ERRFILE As String = "els5line.err"
    Public Const ELS5_PSRV As String = "ELS5 PSRV"
    Public Const NOTEPAD_EXE As String = "Notepad.exe"
    Public Const ELS5_LINE_EXE As String = "els5line.exe"
    Public Const ONL_RUNNING As String = "online5F_Running_#"
    Public Const ONL_RUNNING_1 As String = "online5F_Running_1_#"
    Public Const ISRV_X_CHECKCMD As String = "ISRV5_#_CHECKCMD"
    ''' <summary>
    ''' A negative value, so it cannot equal a zero-based index or a positive line number.
    ''' </summary>
    Public Const ALL_LINES As Integer = -1
    '-> Language
    Public Const RFNM As String = "RFNM"
    ''' <summary>
    ''' The language codes run consecutively from LG_GR (1) to LG_IT (6), with LG_UNDEF (7) after
    ''' them. A range check from LG_GR to LG_IT therefore accepts every named language and rejects
    ''' LG_UNDEF.
    ''' </summary>
    Public Const LG_GR As Integer = 1
    Public Const LG_UK As Integer = 2
    Public Const LG_NL As Integer = 3
    Public Const LG_FR As Integer = 4
    Public Const LG_SP As Integer = 5
    Public Const LG_IT As Integer = 6
    Public Const LG_UNDEF As Integer = 7 '-> aus DB-I10: enthalten
    '-> SysParameterProperty-Key für..
    Public Const MAX_LIST_ENTRIES As String = "S1" '(-> Liste Ver-/Entladungen)
    Public Const MAX_LIST_MONTHS As String = "S2" '(-> Ereignisse-Suche)
    Public Const AUTODB_MASTERCARD As String = "S3"
    Public Const ELS_LANGUAGE As String = "S4"
    Public Const ELS_XDEVICES As String = "S5"

    Public Const EREIGNIS_EXPORT_ZEIT As String = "S6" '-> fDauAutoExport.vb
    Public Const NEW_OBJECT_ID As String = "I3"
    Public Const PRO_OBJECT_PWD As String = "I4"
    Public Const MAX_EVT_EREIGNISSE As String = "I5"
    Public Const PTG_CUSTOM_NO As String = "I6"
    Public Const BUT_OBJECT_ID As String = "I7"
    Public Const DB_I8_VERSION As String = "I8"
    Public Const MASTERCARD_ELS As String = "VC_C1" 'ELS-Erstinbetriebnahme-RF-Mastercard
    Public Const MASTERCARD_MF As String = "VC_C2" 'MF-Erstinbetriebnahme-RF-Mastercard
    Public Const RF_ONLINECARDS_ELS As String = "VC_C5" 'ELS-Offline-RFCards (Character)
    Public Const RF_ONLINECARDS_MF As String = "VC_C6" 'MF-Offline-RFCards (Character)
    '-> eventuell später..
    Public Const EVENTS_DELETED_DATE As String = "D1"
    Public Const KARTE_BEZEICHNER As String = "C1"
    Public Const LESER_BEZEICHNER As String = "C2"
    Public Const GRUPPE_BEZEICHNER As String = "C3"
    Public Const EREIGNIS_EXPORT_FILTER As String = "C4"
    Public Const EREIGNIS_EXPORT_ORDNER As String = "C5"
    Public Const BATTERY_DEPASSIV_PARAMS As String = "C6"
    Public Const KUNDE_BEZEICHNER As String = "C8"
    'zur Transition können die Monate-Programmwerte in VMEV.Stoerung gecastet werden
    Public Const GU_BIS_ENDE As String = "-12-31 23:50:59"
    Public Const GU_JAHRPLUS As Integer = 25

    ''' <summary>
    ''' These two constants also size records. MAX_FEIERTAG - 1 gives the 16-element byte arrays
    ''' matching VBFixedArray(15), and MAX_FEIERTAG gives DialDays its length of 16. MAX_ZEITZONE
    ''' gives PRO_AESKey32 its 32 characters, matching VBFixedString(32). Changing either constant
    ''' changes those widths and breaks their agreement with the attributes.
    ''' </summary>
    Public Const MAX_FEIERTAG As Integer = 16
    Public Const MAX_ZEITZONE As Integer = 32

    Public Const ADR_SS_EPROMTYPE As Integer = 4
    Public Const ADR_HH_EPROMTYPE As Integer = 6

    Public Const LSE_Enable_Deister As String = "5A"
    Public Const LSE_Disable_Deister As String = "0A"

    ''' <summary>
    ''' The names give the number of 'F' characters: x8F holds eight and x10F holds ten.
    ''' </summary>
    Public Const x8F As String = "FFFFFFFF"
    Public Const x10F As String = "FFFFFFFFFF"

    ''' <summary>
    ''' Each name gives the mark and how many characters the value holds. The suffix l or r tells
    ''' the side the mark stands on: dp_2l is ": " and dp_2r is " :", hd_1l is "&lt;" and hd_1r is
    ''' "&gt;". An m suffix, as in dp_3m " : ", puts the mark in the middle.
    ''' </summary>
    Public Const star_1 As String = "*"
    Public Const und_1 As String = "&"
    Public Const sp_0 As String = ""
    Public Const sp_1 As String = " "
    Public Const sp_2 As String = "  "
    Public Const sp_3 As String = "   "
    Public Const tr_1 As String = "-"
    Public Const tr_2 As String = "--"
    Public Const tr_3 As String = " - "
    Public Const tr_4 As String = "----"
    Public Const ul_1 As String = "_"
    Public Const bs_1 As String = "\"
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
    Public Const qm_1 As String = "?"
    Public Const hk_1 As String = "'"
    ''' <summary>
    ''' Two apostrophes side by side are how standard SQL writes one apostrophe inside a quoted
    ''' string literal.
    ''' </summary>
    Public Const hk_2 As String = "''"
    Public Const ko_1 As String = ","
    Public Const ko_2l As String = ", "
    Public Const kl_l As String = "("
    Public Const kl_r As String = ")"
    Public Const ekl_l As String = "["
    Public Const ekl_r As String = "]"
    Public Const hd_1l As String = "<"
    Public Const hd_1r As String = ">"
    Public Const hd_2l As String = "<<"
    Public Const hd_2r As String = ">>"
    Public Const hd_3r As String = ">>>"
    Public Const hd_3l As String = "<<<"
    Public Const hd_5r As String = " >>> "
    Public Const pf_3r As String = "-> "
    Public Const pf_4r As String = " -> "
    Public Const xZUOx As String = "# --> #"
    Public Const az_1 As String = "!"
    Public Const tr_3_att As String = " - <!>"
    Public Const gl_3 As String = " = "
    Public Const plus_3 As String = " + "
    Public Const tilde_1 As String = "~"

    ''' <summary>
    ''' These are one-character Strings, not Char values. Comparing one with a Char needs a
    ''' conversion. char_XA is the only uppercase letter, and under binary comparison "a" and "A"
    ''' are unequal.
    ''' </summary>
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
    Public Const char_h As String = "h"
    Public Const char_i As String = "i"
    Public Const char_l As String = "l"
    Public Const char_m As String = "m"
    Public Const char_n As String = "n"
    Public Const char_o As String = "o"
    Public Const char_r As String = "r"
    Public Const char_s As String = "s"
    Public Const char_t As String = "t"
    Public Const char_x As String = "x"
    Public Const char_y As String = "y"

    Public Const char_XA As String = "A"

    ''' <summary>
    ''' Each keyword is padded with a space on both sides, so queries can be built by plain
    ''' concatenation. For example, TABLE_LINES &amp; x_where_x &amp; "a=1" &amp; x_and_x &amp;
    ''' "b=2" yields "quadalin.Lines where a=1 and b=2".
    ''' </summary>
    Public Const x_where_x As String = " where "
    Public Const x_and_x As String = " and "
    Public Const x_or_x As String = " or "

    Public Const XSETTINGS As String = "Settings"
    Public Const UDP_SETTINGS As String = "UDP_Settings"
    ''' <summary>
    ''' Every table and view name carries the same "quadalin." qualifier. Queries built from these
    ''' constants use it as given.
    ''' </summary>
    Public Const TABLE_ZEITZONEN As String = "quadalin.Zeitzonen"
    Public Const TABLE_DEVICES As String = "quadalin.Devices"
    Public Const VIEW_vDEVICES As String = "quadalin.VDevices"
    Public Const TABLE_DEVICE_TYPEN As String = "quadalin.Device_Typen"
    Public Const TABLE_DEVICE_RECHTE As String = "quadalin.Device_Rechte"
    Public Const VIEW_vDEVICE_RECHTE As String = "quadalin.VDevice_Rechte"
    Public Const TABLE_DEVICE_HISTORY As String = "quadalin.Device_History"
    Public Const TABLE_DEVICE_OTHERDATA As String = "quadalin.Device_OtherData"
    Public Const TABLE_DEVICE_ZUORDNUNG As String = "quadalin.Device_Zuordnung"
    Public Const VIEW_vDEVICE_ZUORDNUNG As String = "quadalin.VDevice_Zuordnung"
    Public Const TABLE_FTAGKALENDER As String = "quadalin.FTagKalender"
    Public Const TABLE_FEIERTAGE As String = "quadalin.Feiertage"
    Public Const TABLE_FERIENTAGE As String = "quadalin.Ferientage"
    Public Const TABLE_STAMMS As String = "quadalin.Stamms"
    Public Const VIEW_vSTAMMS As String = "quadalin.VStamms"
    Public Const TABLE_AUFENTHALT As String = "quadalin.Aufenthalt"
    Public Const TABLE_STAMM_HISTORY As String = "quadalin.Stamm_History"
    Public Const VIEW_vSTAMMS_GPZUORDNUNG As String = "quadalin.VStamms_GpZuordnung"
    Public Const VIEW_vSTAMMS_BE_GPZUORDNUNG As String = "quadalin.VStamms_BE_GpZuordnung"
    Public Const TABLE_GRUPPEN_ZUORDNUNG As String = "quadalin.Gruppen_Zuordnung"
    Public Const TABLE_EREIGNIS_NUMMERN As String = "quadalin.Ereignis_Nummern"
    Public Const TABLE_EREIGNISSE As String = "quadalin.Ereignisse"
    Public Const TABLE_EREIGNIS_INFOS As String = "quadalin.Ereignis_Infos"
    Public Const TABLE_EREIGNIS_INFO_DEVICES As String = "quadalin.Ereignis_Info_Devices"
    Public Const TABLE_EREIGNIS_LOCKNR As String = "quadalin.Ereignis_LockNr"
    Public Const TABLE_ONLINECMD As String = "quadalin.OnlineCmd"
    Public Const TABLE_ONLINESTAT As String = "quadalin.OnlineStat"
    Public Const TABLE_LINES As String = "quadalin.Lines"
    Public Const TABLE_ONLINECMD_FAILED As String = "quadalin.OnlineCmd_Failed"
    Public Const TABLE_SPS_CONFIG As String = "quadalin.SPS_Config"
    Public Const TABLE_MFS_SPS_ZUORDNUNG As String = "quadalin.MFS_SPS_Zuordnung"
    Public Const TABLE_SPS_CONFIG_OEM As String = "quadalin.SPS_Config_OEM"
    Public Const TABLE_OEM_SPS_ZUORDNUNG As String = "quadalin.OEM_SPS_Zuordnung"
    Public Const TABLE_SPS_CONFIG_ACM As String = "quadalin.SPS_Config_ACM"
    Public Const TABLE_ACM_SPS_ZUORDNUNG As String = "quadalin.ACM_SPS_Zuordnung"
    Public Const TABLE_IO_DEVICE_ZUORDNUNG As String = "quadalin.IO_Device_Zuordnung"
    Public Const TABLE_IO_ZE_DEVICE_ZUORDNUNG As String = "quadalin.IO_ZE_Device_Zuordnung"
    Public Const TABLE_IO_DEVICE_INPUTDESC As String = "quadalin.IO_Device_InputDesc"
    Public Const TABLE_IO_DEVICE_OUTPUTDESC As String = "quadalin.IO_Device_OutputDesc"
    Public Const TABLE_STAMM_OTHERDATA As String = "quadalin.Stamm_OtherData"
    Public Const TABLE_DEVICE_TEMPRECHTE As String = "quadalin.Device_TempRechte"
    Public Const VIEW_vDEVICE_TEMPRECHTE As String = "quadalin.VDevice_TempRechte"
    Public Const TABLE_STAMM_GUELTIGX As String = "quadalin.Stamm_GueltigX"
    Public Const VIEW_vSTAMMS_GUELTIGX As String = "quadalin.VStamms_GueltigX"
    Public Const TABLE_STAMM_BLACKLIST As String = "quadalin.Stamm_Blacklist"

    '... X.05.00
    '-> Transponder-Typen
    Public Const TTYP_HITAG_2 As String = "00"
    Public Const TTYP_HITAG_1 As String = "01"
    Public Const TTYP_DEISTER_ALT As String = "02"
    Public Const TTYP_DEISTER_NEU As String = "03"
    Public Const TTYP_DEISTER_0X As String = "0X"
    Public Const TTYP_BUTLER As String = "0A"
    Public Const TTYP_HITAG_S As String = "0C"
    Public Const TTYP_EM_1 As String = "2A"
    Public Const TTYP_EM_2 As String = "2B"
    Public Const TTYP_UNDEFINIERT As String = "FF"
    Public Const TTYP_MASTERCARD_X As String = "F2"
    Public Const TTYP_MIFARE_C As String = "09"
    Public Const TTYP_MIFARE_D As String = "47"
    '-> Device-Typen
    Public Const TYP_HHELD_04 As String = "04"
    Public Const TYP_HHELD_05 As String = "05"
    Public Const TYP_HHELD_06 As String = "06"
    Public Const TYP_HHELD_07 As String = "07"
    Public Const TYP_HHELD_08 As String = "08"
    Public Const TYP_HHELD_09 As String = "09"
    Public Const TYP_ANALOGMODEM As String = "0A"
    Public Const TYP_ISDN_TA As String = "0B"
    Public Const TYP_KNAUFZYLINDER As String = "11"
    Public Const TYP_STG_MFS As String = "12"
    Public Const TYP_LESESTEUEREINHEIT As String = "13"
    Public Const TYP_STG_V10 As String = "14"
    Public Const TYP_STG_OEM As String = "15"
    Public Const TYP_STG_BUT As String = "16"
    Public Const TYP_STG_KDS As String = "17"
    Public Const TYP_PTG_RDR As String = "18"
    '-> Flag für Vergessene Karte Öffnung des Türkontakts
    Public Const TYP_BSL_PRO_22 As String = "22"
    Public Const TYP_STG_ACM_32 As String = "32"
    Public Const TYP_STG_ACM_34 As String = "34"
    Public Const TYP_STG_ACM_36 As String = "36"
    Public Const TYP_PTG_ACM_3C As String = "3C"
    Public Const TYP_STG_ACM_3E As String = "3E"
    Public Const TYP_STG_ACM_3F As String = "3F"
    Public Const TYP_RDR_ACM_25 As String = "25"
    Public Const TYP_STG_ACM_26 As String = "26"
    Public Const TYP_ELS_Guard_28 As String = "28"
    Public Const TYP_ELS_LoQ_29 As String = "29"
    Public Const TYP_STG_ACM_2D As String = "2D"
    Public Const TYP_STG_ACM_2E As String = "2E"
    Public Const TYP_STG_ACM_2F As String = "2F"
    Public Const TYP_ZYL_VDX_42 As String = "42"
    Public Const TYP_ZYL_PRO_43 As String = "43"
    Public Const TYP_ZYL_PRO_47 As String = "47"
    Public Const TYP_ZYL_PRO_48 As String = "48"
    Public Const TYP_ZYL_PRO_4B As String = "4B"
    Public Const TYP_ZYL_PRO_4F As String = "4F"
    Public Const TYP_RDR_ACM_31 As String = "31"
    Public Const TYP_RDR_ACM_33 As String = "33"
    Public Const TYP_RDR_ACM_35 As String = "35"
    Public Const TYP_RDR_ACM_3B As String = "3B"
    Public Const TYP_RDR_ACM_3D As String = "3D"
    Public Const TYP_NETMANAGER As String = "C0"
    Public Const TYP_RF_NETMANAGER As String = "C1" 'Türen und Antriebe via FuBus.User-KOM..
    Public Const TYP_ITT_NETMANAGER As String = "CF"
    ''' <summary>
    ''' TYP_ACM_RF_NETMANAGER has the same value "26" as TYP_STG_ACM_26, so the code alone cannot
    ''' tell the two apart. In a Select Case that lists both, only the first matching Case runs.
    ''' </summary>
    Public Const TYP_ACM_RF_NETMANAGER As String = "26" '!!! achtung: dieser Devicetyp ist derjenige vom Knauf SF, war schon mal als 19SF
    Public Const TYP_ZYL_PRO_50 As String = "50"
    Public Const TYP_ZYL_PRO_51 As String = "51"
    Public Const TYP_ZYL_ENiQ_52SC As String = "52"
    Public Const TYP_ZYL_ENiQ_53 As String = "53"
    Public Const TYP_ZYL_PRO_58 As String = "58"
    Public Const TYP_ZYL_PRO_5C As String = "5C"
    Public Const TYP_RDR_ACM_61 As String = "61"
    Public Const TYP_STG_ACM_62 As String = "62"
    Public Const TYP_STG_ACM_6D As String = "6D"
    Public Const TYP_BSL_GUARD_71 As String = "71"

    ''' <summary>
    ''' TYP_SENDDEVICE and TYP_AREA share "FF", which is also the value of TTYP_UNDEFINIERT. A test
    ''' against one of them is equally a test against the others.
    ''' </summary>
    Public Const TYP_SENDDEVICE As String = "FF" '-> Device on HD für Senden TCP, WEB
    Public Const TYP_AREA As String = "FF" '-> Device on HD für Senden TCP, WEB
    '-> Module für SPS
    Public Const INTELLIGENT_DEVICE_ALL As String = "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E', '2F'" 'ACM_D_L "26", 36 dazu
    Public Const MODEM_TYPES As String = "'0A','0B'"
    Public Const HANDHELD_TYPES As String = "'04','05'"
    '-> Mantrailer
    Public Const ACCESS_DEVICES_ELS1 As String = "'11','12','13'" ' Knauf-Zylinder ' Remote-Controller
    Public Const ACCESS_DEVICES_ELS_ALL As String = "'11','12','13','15','16','18','22','26','2E','2F','32','34','36','3C','3E','3F','42','47','48','28','4B','4F'" '4B, ACM-D 36E und L "26", 36 dazu
    Public Const ACCESS_DEVICES_MF_ALL As String = "'50','53','58','5C','62','6E','71'" ' Remote-Controller
    ''' <summary>
    ''' This value is MODEM_TYPES, ACCESS_DEVICES_ELS_ALL and ACCESS_DEVICES_MF_ALL written out in
    ''' that order as one literal, not built from them. Adding a code to one of those lists leaves
    ''' it unchanged unless it is edited too.
    ''' </summary>
    Public Const ONLINE_DEVICES_ELS_ALL As String = "'0A','0B','11','12','13','15','16','18','22','26','2E','2F','32','34','36','3C','3E','3F','42','47','48','28','4B','4F','50','53','58','5C','62','6E','71'" '4B
    '-> Text für Events mit ev. keinem Kartendatensatz (z.BsP. Analogmodem)
    Public Const EVENT_NO_DATA As String = "<NODATA>"

    ''' <summary>
    ''' Ten byte-array fields, each with upper bound 15, give 16 bytes apiece and 160 bytes in all.
    ''' VBFixedArray fixes the size used by FileGet and FilePut but allocates nothing, so the arrays
    ''' are Nothing until Initialize runs. Arrays are references, so assigning this structure to
    ''' another variable makes both copies share the same buffers.
    ''' </summary>
    Public Structure PSrvFileType
        <VBFixedArray(15)> Public tf1_TypSNrAk() As Byte 'ReDim aktivieren bei loading...
        <VBFixedArray(15)> Public tf2_IPAddr() As Byte
        <VBFixedArray(15)> Public tf3_xdesc() As Byte 'empty 
        <VBFixedArray(15)> Public tf4_xdesc() As Byte 'empty
        <VBFixedArray(15)> Public tf5_xdesc() As Byte 'empty
        <VBFixedArray(15)> Public tf6_xdesc() As Byte 'empty
        <VBFixedArray(15)> Public tf7_AESKey() As Byte
        <VBFixedArray(15)> Public tf8_AESKey() As Byte
        <VBFixedArray(15)> Public tf9_AESKey() As Byte
        <VBFixedArray(15)> Public tfA_AESKey() As Byte
        ''' <summary>
        ''' MAX_FEIERTAG - 1 is 15, so each ReDim creates indexes 0 to 15, matching
        ''' VBFixedArray(15). ReDim without Preserve replaces any existing array with a zero-filled
        ''' one, so calling Initialize again wipes the loaded contents.
        ''' </summary>
        Public Sub Initialize()
            ReDim tf1_TypSNrAk(MAX_FEIERTAG - 1)
            ReDim tf2_IPAddr(MAX_FEIERTAG - 1)
            ReDim tf3_xdesc(MAX_FEIERTAG - 1) 'empty 
            ReDim tf4_xdesc(MAX_FEIERTAG - 1) 'empty
            ReDim tf5_xdesc(MAX_FEIERTAG - 1) 'empty
            ReDim tf6_xdesc(MAX_FEIERTAG - 1) 'empty
            ReDim tf7_AESKey(MAX_FEIERTAG - 1)
            ReDim tf8_AESKey(MAX_FEIERTAG - 1)
            ReDim tf9_AESKey(MAX_FEIERTAG - 1)
            ReDim tfA_AESKey(MAX_FEIERTAG - 1)
        End Sub
    End Structure

    '-> allg. Modem-Daten-Typ
    Public Structure ModemType ' für AnalogModem/ISDN-Modem direkt von DomTapi
        '... 1st table: LineOfTable modified by call.. keyfields
        Public xCOM1 As Integer
        Public xCOM2 As Integer
        Public RedoComm As Boolean

        Public DeviceNr As Integer 'key
        Public DeviceTyp As String 'key
        ',2nd table: merged DevNr,DevTyp -> array.. kwn. parameters
        Public DT_Desc As String ','select from device_typen
        Public DeviceDesc As String ','device.bezeichnung
        Public DeviceSNumber As String ','device.snummer
        Public xIP As String '', xport.. aus Devices
        Public xPort As String '', aus Devices
        ',3rd table: merged Devices-Data + device_Zuordnung->incl. DTP
        Public DialPrefix As String ', aus DevZ/Prefix
        Public DialNumber As String ', aus DevZ/Telefonnr
        ''' <summary>
        ''' DialDays is created with MAX_FEIERTAG (16) characters and DialTimes with 256, the same
        ''' widths as their VBFixedString attributes.
        ''' </summary>
        <VBFixedString(16)> Public DialDays As FixedLengthString ', aus DevZ/Quittwahlen
        <VBFixedString(256)> Public DialTimes As FixedLengthString ', aus DevZ/Dialall
        Public MandantNr As Integer
        ''' <summary>
        ''' Creates only the two fixed-length strings and leaves every other field as it was.
        ''' Calling it on a filled record does not reset DeviceNr, DeviceTyp or the dial data.
        ''' </summary>
        Public Sub Initialize()
            DialDays = New FixedLengthString(MAX_FEIERTAG)
            DialTimes = New FixedLengthString(256)
        End Sub
    End Structure

    ''' <summary>
    ''' Holds all per-device data in one value type. Numeric and Boolean fields start at zero and
    ''' False, while the arrays and FixedLengthString fields stay Nothing until Initialize creates
    ''' them.
    ''' </summary>
    Public Structure DeviceType
        '... no 1st table -> for ComDevices only tablename "Devices" 
        Public DeviceNr As Int32 'key -> LONG
        <VBFixedString(2)> Public DeviceTyp1 As FixedLengthString
        <VBFixedString(2)> Public DeviceTyp2 As FixedLengthString
        <VBFixedString(8)> Public DeviceSNr As FixedLengthString
        Public LeserNr As String ' jetzt mit Hash zB. 023#-> Klartext mit Adresse Leser, ex als INTeger
        Public IP_Adresse As String ' aus Devices-> Path, -> Klartext
        Public Port As String ' aus Devices-> Header, -> Klartext
        ',2nd table: DT_Desc,DeviceDesc
        Public DeviceTypDesc As String ' DeviceTyp2+Desc -> merged with DevTyp1+2 from Devices
        Public DeviceDesc As String ' Devices->Bezeichnung

        ',2nd table: DeviceSNr, LeserNr
        <VBFixedArray(15)> Public SP_EreigLogs() As Byte '-> Werte aus Case Puffer- und Eventdaten
        <VBFixedArray(255)> Public SP_Ereignis() As Byte '-> Datenbereich aus Timer und CaseEvent
        Public Max_Transponder As Integer ' aus SPS-Daten
        Public DeviceMndt As Integer ' aus SPS-Daten
        Public SPS_ConfigNr As Integer ' für Verkn. zur Konfig-Tabelle
        Public ZE_Buchung As Integer ' für Verkn. zur Konfig-Tabelle
        Public FTagKalenderNr As Integer ' für Verkn. zur Konfig-Tabelle

        Public Step1Done As Boolean 'für Init-Phase der Öffnungsrechte: Step1 -> Init Stamm-Datensätze
        ''' <summary>
        ''' An upper bound of 4 gives five elements, indexes 0 to 4, for each of these six I/O
        ''' arrays.
        ''' </summary>
        <VBFixedArray(4)> Public eingang() As Boolean ' aus SPS-Daten
        <VBFixedArray(4)> Public ausgang() As Boolean ' aus SPS-Daten
        <VBFixedArray(4)> Public ausgZeit() As Integer ' aus SPS-Daten
        <VBFixedArray(4)> Public TagesSek() As Integer ' aus SPS-Daten
        <VBFixedArray(4)> Public ausgZZone() As Integer ' aus SPS-Daten -> SSoll
        <VBFixedArray(4)> Public statZZone() As Integer ' aus SPS-Daten -> HHand
        Public Wochentag As Integer ' aktueller Wochentag
        Public MaxEventDateDb As Double
        Public AkStatus As Boolean ' aus SP_EreigLogs(15)
        Public DallevexReOnline As Boolean
        Public OnlineStatus As Integer '-> ex. Boolean -> WEB!
        Public OfflineStatus As Integer '-> ex. Boolean -> WEB!
        Public BusyStatus As Integer ' 1=Unlocking 2=Locking -> keine weiteren Tasks zulassen
        Public BusyPending As Boolean 'STOPP_TASK_ONLINE error? am 25.11.2002
        Public CheckForMsg As Integer '0=kein Status, 1=Start wait, 2=Done wait -> TimeOut!
        Public TransponderCfg As Integer 'Anzahl in SPS
        Public IsSendDevice As Boolean ' Device auf HD, kein DialTask startet, muß direkt verarbeitet werden
        Public RepeatCmdCnt As Integer 'für alle x60-Devices -> Counter RepeatCommando's (max=5)
        Public AddOnInfo As Integer '-> Z.Info Seriell Analogmodem, le245U
        Public UmStatus As Integer '-> upload/download from stammdata
        Public Index As Integer '-> Index on Devices Table, used for count,spideed up
        Public LowHighLevelDone As Integer
        Public IsRandomDevice As Boolean '-> Limit Cards allowed
        Public IsVisitor1DayDevice As Boolean '-> Ablauftag Visitor Eigenschaft
        Public IsUdp2Device As Boolean
        Public IsUdp3Device As Boolean
        Public IsUdp4Device As Boolean
        Public IsUdp56Device As Boolean
        Public IsUdp78Device As Boolean
        Public UdpMFIndex As Integer 'VC_UDPTCU.MFNr tcusn = DevicesTyp+@+MFNr
        Public AESKeyOk As Boolean

        Public LastStatusTime As Integer '-> Timestamp for Battery-Status on BQ Devices
        Public LastDCReturnCode As Integer 'letzter UDP/TCP Rückgabecode 0,8006.. analog HHDCMFCU.ourdccusulk
        <VBFixedString(4)> Public TuerStatDbg As FixedLengthString 'Webanwendung
        <VBFixedString(2)> Public DallevexTyp As FixedLengthString
        <VBFixedString(8)> Public DallevexSNr As FixedLengthString
        <VBFixedString(32)> Public PRO_AESKey32 As FixedLengthString
        Public TuerStatus As String 'entstanden aus TuerStatDbg1+2
        Public DeviceVersion As String
        Public EpromType As String
        Public IO_Description As String 'Eingang 1..8 und Ausgang 1..8
        Public OnlCmdFailed As String 'message
        Public UTC_LocalInitDate As String '"hhmmss tt.mm.yyyy"
        Public EventCounterMF_DB As Long '6-8 Byte SN
        ''' <summary>
        ''' ReDim without Preserve discards earlier contents, so calling this on a live device
        ''' clears its event buffers and I/O arrays. Every String field is set to empty and the
        ''' fixed strings are recreated. Numeric and Boolean fields such as OnlineStatus, Index,
        ''' LowHighLevelDone and EventCounterMF_DB are not touched and keep their values.
        ''' </summary>
        Public Sub Initialize()
            DeviceTyp1 = New FixedLengthString(2)
            DeviceTyp2 = New FixedLengthString(2)
            DeviceSNr = New FixedLengthString(8)
            LeserNr = ""
            IP_Adresse = ""
            Port = ""
            DeviceTypDesc = ""
            DeviceDesc = ""
            ReDim SP_EreigLogs(MAX_FEIERTAG - 1)
            ReDim SP_Ereignis(255)
            ReDim eingang(4)
            ReDim ausgang(4)
            ReDim ausgZeit(4)
            ReDim TagesSek(4)
            ReDim ausgZZone(4)
            ReDim statZZone(4)

            TuerStatDbg = New FixedLengthString(4)
            DallevexTyp = New FixedLengthString(2)
            DallevexSNr = New FixedLengthString(8)
            ' PRO_AESKey32 is sized by MAX_ZEITZONE (32), matching its VBFixedString(32). It is
            ' then filled through StringS, so it holds a full-width value from the start.
            PRO_AESKey32 = New FixedLengthString(MAX_ZEITZONE)
            PRO_AESKey32.Value = StringS(char_0, MAX_ZEITZONE)
            TuerStatus = ""
            DeviceVersion = ""
            EpromType = ""
            IO_Description = ""
            OnlCmdFailed = ""
            UTC_LocalInitDate = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Options for laying out an outgoing message, together with an embedded DeviceType in xdev
    ''' that describes the device involved.
    ''' </summary>
    Public Structure SendDeviceType
        Public SendWhat As String ' e.g. "OK",..
        Public SendLength As Integer
        Public FormatLeft As Boolean ' Reader-Number: left (True) or right (False) aligned?
        Public FormatZero As Boolean ' add leading zeros in line to SendLength
        Public IncludeDateTime As Boolean
        Public IncludeDeviceID As Boolean
        Public IncludeDeviceTyp2 As Boolean
        Public IncludeDeviceRdr1 As Boolean
        Public IncludeReaderNr As Boolean
        Public SendReaderLength As Integer
        Public FormatReaderLeft As Boolean
        Public FormatReaderZero As Boolean
        Public FieldSeparator As String
        Public EndMessageWith As String
        Public xdev As DeviceType
        ''' <summary>
        ''' Resets the three String options and initialises xdev. Because xdev is a field rather
        ''' than a property, calling Initialize on it changes this instance's own copy. The Integer
        ''' and Boolean options keep their values.
        ''' </summary>
        Public Sub Initialize()
            SendWhat = ""
            FieldSeparator = ""
            EndMessageWith = ""
            xdev.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' A fixed-width text record of 64 characters: tserv (1), six separators (6), datum (8), zeit
    ''' (6), karte (6), nameA (30), leser (3), aktion (2) and CrLf (2). Initialize creates only the
    ''' FixedLengthString fields. The Char fields keep Chr(0) until they are assigned.
    ''' </summary>
    Public Structure KomGehRecType ' für CheckForMsg von ElsWin
        Public tserv As Char 'ex. Gpolg -> evtl. nicht mehr interessant
        Public sep0 As Char
        <VBFixedString(8)> Public datum As FixedLengthString
        Public sep1 As Char
        <VBFixedString(6)> Public zeit As FixedLengthString '6stellig hhmmss
        Public sep2 As Char
        <VBFixedString(6)> Public karte As FixedLengthString 'vormals kurzer Name
        Public sep3 As Char
        <VBFixedString(30)> Public nameA As FixedLengthString
        Public sep4 As Char
        <VBFixedString(3)> Public leser As FixedLengthString
        Public sep5 As Char
        <VBFixedString(2)> Public aktion As FixedLengthString ' see Sounddefinitions in ElsWin
        <VBFixedString(2)> Public CrLf As FixedLengthString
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
    ''' Unlike DeviceType, its Initialize resets every one of the twelve fields. Without it, the
    ''' String fields of a new instance are Nothing rather than empty.
    ''' </summary>
    Public Structure RTIDataType
        Public SourceTyp As String '6 Bytes Own-Id Typ+Snr
        Public SourceSNr As String 'or 6 Bytes if fuBUS-Device: A0001001101E -> Left("A0", "0001001101E")
        Public AliveTime As Integer '0=not alive -> 3-120 sec. -> key="IRTI.Time" Int16 -> hexa in KeyHEX
        Public Crypto As Byte '1 Byte 0=unkrypt; 1=blowfish; 2=spare.. ktbl.. -> Key="IRTI.Crypto"
        Public Signature As Byte '1 Byte 0=noSig==unsigned; 1=Crc16-Byte xx+xx; 2=Sig4-Bytes; 3=MD5..4Byte
        Public NonceEnabled As Boolean '0=nonce excluded; 1=included RND-Byte(Y..)
        Public PacketCounter As Integer '1..65535 PackageNumber -> max. log=65536
        Public AutoIncrPacketCounter As Boolean
        Public IntFace As Byte '0=TCP/IP, 1=UDP/IP..  10=WebAppPFile, 11=WebAppCpuId, 20=CAN_RS485CF, 21=FuBus/I2C, 22=FuBus/XdS, 23=FuBus/SII-LR, 30=Deister-LF1, 31=DLFD125DL
        Public IntFaceData As String 'string for special intface-data e.g. von Webapp 33 Bytes cpuid-lz0=32
        Public PublicKey As String 'öffentlicher Schlüssel 6,8,12..16 var. 20 Byte max -> Key="IRTI.PublicKey"
        Public SharedKey As String 'dazu passender Sharedkey = Result: 7,14,24 Byte -> Key="IRTI.SharedKey" Hash=hxD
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

    ''' <summary>
    ''' The comments above each field give its width and character positions inside the broadcast
    ''' text. The fields themselves hold the parsed values as Strings and Integers.
    ''' </summary>
    Public Structure BroadcastDataType
        'DEST_TYP_SNr = TTSSSSSS 1-18
        Public _00_DEST_TYP_SNR As String  'priv. req. DEVICES.TYP+SNR
        'SOURCE_TYP_SNr = TTSSSSSS 19-36
        Public _01_SOURCE_TYP_SNR As String  'priv. req. IMPORTANT BQ3 otherwise undefined FF000000
        'DEVICE_TYP_SNR = TTSSSSSS 37-54 -> DEVICES.TYP+SNR - Physical_Device
        Public _02_DEVICE_TYP_SNR As String  'TYP_SNR
        'CPU_ID = CCCCCCCCCCCCCCCC 55-86
        Public _03_CPU_ID As String  ' priv. req. SPARE 000
        'KEY_DEV_PUB = PPPPPPPPPPPP 87-98  SPARE 000000000000
        Public _04_KEY_DEV_PUB As String  'public key \inintal 000000000000, SPARE
        'ROUTING_NO = RR       99-100  SPARE 00
        Public _05_ROUTING_NO As Integer  'limited spare <<1-60>> -> BQ3 shows 1 (0-99).. echo=abgleich zulässig
        'CNT_SMS_DL = LLLL       101-104  SPARE 0000
        Public _06_CNT_SM_DL As Integer  'limited spare <<0-50>> -> BQ3 logs private DL-counter -> if DL then raise else login >10 to stay
        'CNT_SMS_UL = LLLL      105-108  SPARE 0000
        Public _07_CNT_SM_UL As Integer 'limited spare <<0-50>> -> BQ3 shows 0 - 
        'CRYPTO =       C 109      SPARE 0 / 0=nocrypt (BQ3) 1=blowfish (BQ) - limited spare <<0-4>>
        Public _08_CRYPTO As Integer
        'SIGNATURE =    S 110      SPARE 0 / 0=nosig 1=CRC16 2=SIG3 3=MD5_4BYTE
        Public _09_SIGNATURE As Integer
        'NONCE =        X 111      SPARE 0 / 0=nononce 1=sending 2=nonce_ack on BQ3
        Public _10_NONCE As Integer
        ''' <summary>
        ''' The String fields become empty and every Integer field becomes -1, which lies outside
        ''' each range noted in the field comments (for example 0 to 4 for crypto). A field still
        ''' holding -1 has therefore not been assigned since Initialize.
        ''' </summary>
        Public Sub Initialize()
            _00_DEST_TYP_SNR = ""
            _01_SOURCE_TYP_SNR = ""
            _02_DEVICE_TYP_SNR = ""
            _03_CPU_ID = ""
            _04_KEY_DEV_PUB = ""
            _05_ROUTING_NO = -1
            _06_CNT_SM_DL = -1
            _07_CNT_SM_UL = -1
            _08_CRYPTO = -1
            _09_SIGNATURE = -1
            _10_NONCE = -1
        End Sub
    End Structure

    '-> ClearOnlineCmd
    Public Enum UnloadModeEnum
        ulUser
        ulCancel
        ulOk
        ulUnload
        ulLoading
    End Enum
End Module
