' Holds the shared constants for talking to access-control hardware: command codes sent between an
' Ethernet board, handheld or PDA software and devices (DC_CMD), and two-character device type
' codes with ready-made lists of them (DC_XDEV). Every member is a Public or Private Const in one
' of two modules, so callers use them without qualification. Every concatenated list is a constant
' expression that the compiler folds into one literal. Lists are built from the type constants, so
' changing one type code changes every list that contains it. No code here runs; the values matter
' only in how callers compare or splice them.
Option Strict Off
Option Explicit On
Imports cyvilor
Imports calderio

'##ModelId=3B5A124202FE
Module DC_CMD
	
	''' <summary>
	''' The four DC_GET_* modes, 0 to 3, are distinct Integers that say how much reply a send waits
	''' for: from short acknowledgement plus data (0) down to no waiting at all (3). Each German
	''' comment in this group describes the constant just above it, not the one below.
	''' </summary>
	Public Const DC_GET_SHORTACK_AND_DATA As Integer = 0
	'für async ComSend ohne Daten
	Public Const DC_GET_SHORTACK As Integer = 1
	Public Const DC_GET_DATA As Integer = 2
	'Long Ack oder nur Daten
	Public Const DC_SEND_ONLY As Integer = 3
	'nicht auf return warten
	
	Public Const DC_STRING_STATUS1 As String = "STATUS 1"
	
	''' <summary>
	''' Both ports are Strings ("19000" and "19001") that differ by one, so any socket code that
	''' needs a numeric port must convert them first.
	''' </summary>
	Public Const TH_CONFIG_PORT As String = "19000"
	Public Const TH_NETWORK_PORT As String = "19001"
	'---------------------------------------------------------------------------
	' Kommando vom Ethernet-Board an die Handheld-Software
	'---------------------------------------------------------------------------
	
	'Broadcast Kommandos
	Public Const TH_BC_CMD_DEVICE As String = "D"
	''' <summary>
	''' Broadcast codes are a single letter, while the replies further down are a letter plus
	''' underscore, so a parser can tell the two groups apart by length or by the underscore.
	''' </summary>
	Public Const TH_BC_CMD_ERROR As String = "E"
	Public Const TH_BC_CMD_IP_ASSIGN As String = "P"
	Public Const TH_BC_CMD_VIRGIN As String = "V"
	
	''' <summary>
	''' ITT codes are a digit plus underscore, so they cannot collide with the
	''' letter-plus-underscore TH_CMD codes below.
	''' </summary>
	Public Const ITT_CMD_GETSERIALNR As String = "0_"
	Public Const ITT_CMD_SETDSERVNAMES As String = "1_"
	
	'Antworten werden bis auf IP_ASSIGN ohne Prefix verschickt
	Public Const TH_CMD_ALIVE As String = "A_"
	''' <summary>
	''' All sixteen TH_CMD codes have different letters, so the first character alone identifies a
	''' reply once the underscore is confirmed.
	''' </summary>
	Public Const TH_CMD_SETSTATUS As String = "B_"
	Public Const TH_CMD_GETDEVICE As String = "G_"
	Public Const TH_CMD_GETIPPARA As String = "H_"
	Public Const TH_CMD_LOGIN As String = "I_"
	Public Const TH_CMD_GETPUSHPARA As String = "J_"
	Public Const TH_CMD_AESKEY As String = "K_"
	Public Const TH_CMD_SETPUSHPARA As String = "L_"
	Public Const TH_CMD_LOGOUT As String = "O_"
	Public Const TH_CMD_SETPSRVIPPARA As String = "Q_"
	Public Const TH_CMD_GETPSRVIPPARA As String = "R_"
	Public Const TH_CMD_SETDEVICE As String = "S_"
	Public Const TH_CMD_IP_ASSIGN As String = "T_"
	Public Const TH_CMD_VERSION_IO As String = "U_"
	Public Const TH_CMD_GETPROAESKEY As String = "W_"
	Public Const TH_CMD_SENDRESET As String = "X_"
	
	'---------------------------------------------------------------------------
	' Kommando von der Handheld-Software an DC
	'---------------------------------------------------------------------------
	
	'Handheld-Kommandos
	Public Const DC_CMD_LOGOUT As String = "0"
	''' <summary>
	''' Handheld commands are single digits from "0" to "6" plus "9"; "7" is not used here but
	''' appears later as DC_CMD_GETDEVICEINFO2, a separate command.
	''' </summary>
	Public Const DC_CMD_TESTMODE_OFF As String = "1"
	Public Const DC_CMD_TESTMODE_ON As String = "2"
	Public Const DC_CMD_GET_IDG_PRODDATA As String = "3"
	Public Const DC_CMD_WRITE_IDG_DATA As String = "4"
	Public Const DC_CMD_WRITE_IDG_TYP As String = "5"
	Public Const DC_CMD_WRITE_IDG_PRODDATA As String = "6"
	Public Const DC_CMD_OTHER_BI_CMD As String = "9"
	
	''' <summary>
	''' BI_CMD_* values are Integers, unlike the String codes around them, so they cannot be
	''' compared directly with DC_CMD_* text without conversion.
	''' </summary>
	Public Const BI_CMD_READ_INPUTS As Integer = 23
	Public Const BI_CMD_SHORT_DISTANCE As Integer = 28
	Public Const BI_CMD_WRITE_IDG_TYP As Integer = 85
	Public Const BI_CMD_READ_IDG_TYP As Integer = 86
	
	''' <summary>
	''' This has the same text "9" as DC_CMD_OTHER_BI_CMD, so a received "9" alone does not show
	''' which of the two names applies; the calling context has to decide.
	''' </summary>
	Public Const DC_CMD_OTHER_PTG_CMD As String = "9"
	
	' für PocketTerminal Funktions-Byte
	Public Const DC_CMD_SETEPROM As String = "B"
	Public Const DC_CMD_GETEPROM As String = "C"
	Public Const DC_CMD_SETDATETIME As String = "D"
	Public Const DC_CMD_GETDATETIME As String = "E"
	
	' für PocketTerminal Funktions-Byte
	Public Const DC_CMD_SETTRANSPONDER As String = "F"
	Public Const DC_CMD_DELETEKEY As String = "G"
	Public Const DC_CMD_DELETEALLKEYS As String = "H"
	Public Const DC_CMD_GETHIGHLEVEL_ALL As String = "I"
	Public Const DC_CMD_GETLOWLEVEL_ALL As String = "J"
	
	Public Const DC_CMD_SETFEIERTAGE As String = "K"
	Public Const DC_CMD_SETZEITZONEN As String = "L"
	Public Const DC_CMD_OPENDOOR As String = "M"
	Public Const DC_CMD_GETSERIALNO As String = "N"
	Public Const DC_CMD_SETCOPR As String = "P"
	
	Public Const DC_CMD_GETVERSION As String = "Q"
	Public Const DC_CMD_TUERSTATUS As String = "R"
	
	''' <summary>
	''' S1 and S2 start with the same letter as DC_CMD_GETCARD_S ("S"), so matching on the first
	''' character cannot separate them; compare the whole code.
	''' </summary>
	Public Const DC_CMD_SETDEVICEDESC As String = "S1"
	Public Const DC_CMD_SETKEYDESC As String = "S2"
	
	Public Const DC_CMD_GETCARDS As String = "T"
	Public Const DC_CMD_GETCARD_U As String = "U"
	Public Const DC_CMD_GETCARD_S As String = "S"
	
	Public Const DC_CMD_GETHIGHLEVEL As String = "V"
	Public Const DC_CMD_GETLOWLEVEL As String = "W"
	Public Const DC_CMD_SOFTRESET As String = "X"
	'für ISDN-Test
	Public Const DC_CMD_READPAGE As String = "Y"
	Public Const DC_CMD_WRITEPAGE As String = "Z"
	''' <summary>
	''' Codes ending in 8 form a two-character range (L8, T8, W8, Z8, A8, ...) next to the single
	''' letters; the 8 is part of the code, so "L8" is a different command from "L"
	''' (DC_CMD_SETZEITZONEN).
	''' </summary>
	Public Const DC_CMD_READPAGE_4 As String = "L8"
	Public Const DC_CMD_SETSPSCONST As String = "T8"
	Public Const DC_CMD_CRYPT_HITAG_S As String = "W8"
	Public Const DC_CMD_WRITEPAGE_4 As String = "Z8"
	Public Const DC_CMD_SENDTOHOST As String = ">"
	Public Const DC_CMD_GETDEVICEINFO As String = "A8"
	Public Const DC_CMD_GETDEVICEINFO2 As String = "7"
	Public Const DC_CMD_GETDEVICES As String = "B8"
	Public Const DC_CMD_GETEVENTDEVICES As String = "O8"
	''' <summary>
	''' "P8X" extends "P8" (DC_CMD_SETFERIEN) by one character, so a StartsWith test for "P8" also
	''' matches it; test the longer code first or compare for equality.
	''' </summary>
	Public Const DC_CMD_GETDEVICES_V3X As String = "P8X" 'für Universal GetList
	Public Const DC_CMD_DELETELIST As String = "C8"
	''' <summary>
	''' The list flags are the powers of two 1, 2, 4 and 8, held as two-character strings, so
	''' combining them bitwise needs a numeric conversion first; for example devices plus events is
	''' 1 Or 4 = 5.
	''' </summary>
	Public Const LISTFLAG_DEVICES As String = "01"
	Public Const LISTFLAG_KEYS As String = "02"
	Public Const LISTFLAG_EVENTS As String = "04"
	Public Const LISTFLAG_BLACKLIST As String = "08"
	Public Const DC_CMD_SETPDATRANSPONDER As String = "D8"
	Public Const DC_CMD_GETTRANSPONDERINFO As String = "E8"
	Public Const DC_CMD_SPS_DATA As String = "F8"
	Public Const DC_CMD_SPS_TABELLE As String = "G8"
	Public Const DC_CMD_SETNAEPROM As String = "J8"
	Public Const DC_CMD_GETNAEPROM As String = "K8"
	Public Const DC_CMD_SETFERIEN As String = "P8"
	Public Const DC_CMD_SETGETSERVICE As String = "Q8"
	Public Const DC_CMD_SENDAUTHENT As String = "S8"
	''' <summary>
	''' "S8X" has "S8" (DC_CMD_SENDAUTHENT) as its prefix, so the same ordering caution as for "P8X"
	''' applies.
	''' </summary>
	Public Const DC_CMD_GETADDONCONFIG As String = "S8X"
	Public Const DC_CMD_SETADDONREADER As String = "U8"
	Public Const DC_CMD_GETADDONREADER As String = "V8"
	Public Const DC_CMD_SETUMSTATUS As String = "X8"
	
	Public Const DC_CMD_MODEM_CONNECT As String = "&"
	Public Const DC_CMD_MODEM_DISCONNECT As String = "%"
	
	''' <summary>
	''' These are complete message texts, including the trailing ".!", so detecting them needs the
	''' exact wording and punctuation, not just the bracketed tag.
	''' </summary>
	Public Const TH_AES_RECV As String = "Error message: <AES> received.!"
	Public Const TH_BSY_RECV As String = "Error message: <BSY> received.!"
	
	' ---- ProDuction-Handheld-Commands !!Achtung Funktion und Device: beim Senden der Commands Byte erstellen
	Public Const DC_CMD_PRO_GETEVENTS As String = "I°"
	''' <summary>
	''' Production codes end in °, ACM3 codes in ³ and multifunction codes in *. The same leading
	''' letters recur across families ("I°" here, "I" in the pocket-terminal set), so only the
	''' suffix tells them apart. ° and ³ are outside ASCII, so the bytes sent for them depend on the
	''' text encoding in use.
	''' </summary>
	Public Const DC_CMD_PRO_SETEVENTS_ALL As String = "J°"
	Public Const DC_CMD_PRO_GETAESKEY As String = "O°"
	Public Const DC_CMD_PRO_SENDAUTHENT As String = "R°"
	Public Const DC_CMD_PRO_SETKEYINDEX As String = "M°"
	Public Const DC_CMD_PRO_DELKEYINDEX_ALL As String = "F8°"
	''' <summary>
	''' "M8" has no family suffix and is the leading part of "M8°" (DC_CMD_PRO_OPENDOOR), so these
	''' two must be compared in full.
	''' </summary>
	Public Const DC_CMD_PDA_SETBLACKLIST As String = "M8"
	Public Const DC_CMD_PRO_SETBLACKLIST As String = "V°"
	Public Const DC_CMD_PRO_DELBLACKLIST_ALL As String = "W°"
	Public Const DC_CMD_PRO_GETEVENTCNT As String = "E8°"
	Public Const DC_CMD_PRO_SETTRSPMODE As String = "H8°"
	Public Const DC_CMD_PRO_SETDEVICEPARA As String = "Q8°"
	Public Const DC_CMD_PRO_GETDEVICEPARA As String = "R8°"
	Public Const DC_CMD_PRO_SETIDDATA As String = "U8°"
	Public Const DC_CMD_PRO_OPENDOOR As String = "M8°"
	Public Const DC_CMD_PRO_GETBATTERYDATA As String = "S8°"
	Public Const DC_CMD_PRO_SETRFNMCFG As String = "N8°"
	
	''' <summary>
	''' ACM3 codes reuse the two-character shapes of other sets; "O8³" differs from "O8"
	''' (DC_CMD_GETEVENTDEVICES) only by the ³.
	''' </summary>
	Public Const DC_CMD_ACM3_SETKEYINDEX As String = "O8³"
	Public Const DC_CMD_ACM3_GETKEYINDEX As String = "Y8³"
	Public Const DC_CMD_ACM3_DELKEYINDEX As String = "E8³"
	Public Const DC_CMD_ACM3_DELKEYINDEX_ALL As String = "G8³"
	Public Const DC_CMD_ACM3_SETBLACKLIST As String = "B8³"
	Public Const DC_CMD_ACM3_GETBLACKLIST As String = "D8³"
	Public Const DC_CMD_ACM3_DELBLACKLIST As String = "A8³"
	Public Const DC_CMD_ACM3_DELBLACKLIST_ALL As String = "C8³"
	Public Const DC_CMD_ACM3_SETTRSPMODE As String = "J8³"
	Public Const DC_CMD_ACM3_GETTRSPMODE As String = "K8³"
	Public Const DC_CMD_ACM3_SETIDDATA As String = "M8³"
	Public Const DC_CMD_ACM3_GETIDDATA As String = "N8³"
	Public Const DC_CMD_PDA_SET_ACM3_IDDATA As String = "O³"
	''' <summary>
	''' Unlike the letter-plus-8 ACM3 codes, these use a leading digit before the ³.
	''' </summary>
	Public Const DC_CMD_ACM3_WRITEBLOCK_224 As String = "1³"
	Public Const DC_CMD_ACM3E_WRITEVALIDTO As String = "3³"
	Public Const DC_CMD_PRO_ACM3_EVTXMODE As String = "4³"
	
	Public Const DC_CMD_PRO_SETVEPROM As String = "C8"
	Public Const DC_CMD_PRO_GETVEPROM As String = "D8"
	Public Const DC_CMD_PRO_GETDOMPRODDATA As String = "R6"
	
	Public Const DC_CMD_PRO_GETDOMPRODDATA_SC As String = "U6"
	Public Const DC_CMD_PRO_SETTZI As String = "V6"
	Public Const DC_CMD_PRO_GETTZI As String = "W6"
	
	' ---- Multufunktions-Handheld-Commands
	Public Const DC_CMD_MF_SETDATETIME As String = "C4*"
	''' <summary>
	''' Multifunction codes carry a trailing '*'; "C4*" and "D4*" have no unsuffixed counterpart in
	''' this module, so the '*' keeps them apart from the pocket-terminal letters "C" and "D".
	''' </summary>
	Public Const DC_CMD_MF_GETDATETIME As String = "D4*"
	Public Const DC_CMD_MF_GETVERSION As String = "U*"
	Public Const DC_CMD_MF_GETBATTERYDATA As String = "Q6*"
	Public Const DC_CMD_MF_GETEVTXMODE As String = "_4*"
	
	Public Const DC_CMD_MF_GETROUTING As String = "L2*"
	Public Const DC_CMD_MF_SETROUTING As String = "K2*"
	Public Const DC_CMD_MF_DELROUTING As String = "M2*"
	Public Const DC_CMD_MF_SETDELIVERSTATE2 As String = "N8*"
	
	Public Const DC_CMD_MF_SETTAGPLAN As String = "P4*"
	Public Const DC_CMD_MF_SETWOPLAN As String = "K4*"
	Public Const DC_CMD_MF_SETTRSPAUTH As String = "E4*"
	Public Const DC_CMD_MF_DELTRSPAUTHALL As String = "H4*"
	Public Const DC_CMD_MF_SETFERIEN As String = "U4*"
	Public Const DC_CMD_MF_DELFERIENALL As String = "X4*"
	Public Const DC_CMD_MF_SETRTCCONFIG As String = "GA*"
	
	Public Const DC_CMD_MF_GETEVENTS_F5 As String = "UA*"
	Public Const DC_CMD_MF_GETEVENT_PTR_F6 As String = "VA*"
	
	Public Const DC_CMD_MF_RF_ALIVE_REQUEST As String = "A2*"
	Public Const DC_CMD_MF_ALIVE_REQUEST As String = "B2*"
	Public Const DC_CMD_MF_RF_ALIVE_REQUEST_2 As String = "C2*"
	
	Public Const DC_CMD_MF_GETMIFARETRSP As String = "IA*"
	
	Public Const DC_CMD_MF_GETDESFIREFILEDATA As String = "JA*"
	Public Const DC_CMD_MF_SETDESFIREFILEDATA As String = "KA*"
	
	''' <summary>
	''' Unlike the surrounding multifunction codes, these two have no trailing '*', so any test that
	''' relies on that suffix treats them differently from their neighbours.
	''' </summary>
	Public Const DC_CMD_MF_GETCLASSICSECTORDATA As String = "PA"
	Public Const DC_CMD_MF_SETCLASSICSECTORDATA As String = "LA"
	
	Public Const DC_CMD_MF_GETTRSPAUTH As String = "F4*"
	
	''' <summary>
	''' "7*" differs from "7" (DC_CMD_GETDEVICEINFO2) only by the '*', so these digit codes must be
	''' matched including the suffix.
	''' </summary>
	Public Const DC_CMD_MF_GETOEMPRODDATA_52SC As String = "7*"
	Public Const DC_CMD_MF_GETDOMPRODDATA_53SC As String = "9*"
	Public Const DC_CMD_MF_GETDOMPRODDATA As String = "Q*"
	Public Const DC_CMD_MF_GETSFDIV As String = "E6*"
	Public Const DC_CMD_MF_SETSFDIV As String = "D6*"
	Public Const DC_CMD_MF_SETSFWOPLAN As String = "A6*"
	Public Const DC_CMD_MF_GETDEVICECONFIG As String = "P6*"
	Public Const DC_CMD_MF_SETDEVICECONFIG As String = "O6*"
	Public Const DC_CMD_MF_GETSFTIMES As String = "N6*"
	Public Const DC_CMD_MF_SETSFTIMES As String = "M6*"
	Public Const DC_CMD_MF_ONLINE_CONFIG As String = "J6*"
	
	Public Const DC_CMD_MF_UNKNOWN As String = "0*"
	
	Public Const DC_CMD_MF_OPENDOOR As String = "G6*"
	
	Public Const DC_CMD_MF_GETRFNMCFGX As String = "FA*"
	Public Const DC_CMD_MF_SETRFNMCFGX As String = "EA*"
	
	''' <summary>
	''' These marker texts include their parentheses and are compared as whole strings, not parsed.
	''' </summary>
	Public Const DIALOG_OK As String = "(Dialog: OK)"
	Public Const DIALOG_NO_DATA As String = "(Dialog: NO_DATA)"
	
	Public Const DC_CMD_MF_SOFTRESET As String = "T6*"
	
	Public Const DC_CMD_MF_GETDEVICEREADER As String = "YA*"
	Public Const DC_CMD_MF_SETDEVICEREADER As String = "XA*"
	
	Public Const DC_CMD_MF_LED_CHECK As String = "H*"
	
	''' <summary>
	''' VB string literals have no escape sequences, so "\6*" is three characters with a literal
	''' backslash, just as "]6*" starts with a literal bracket.
	''' </summary>
	Public Const DC_CMD_MF_GETSPECIALTRSP As String = "]6*"
	Public Const DC_CMD_MF_SETSPECIALTRSP As String = "\6*"
	
	Public Const DC_CMD_MF_ACM3E_WRITEVALIDTO As String = "CA*"
	Public Const DC_CMD_MF_ACM3E_READVALIDTO As String = "DA*"
	
	
	''' <summary>
	''' These PDA codes share the '*' suffix with the multifunction set, so the suffix alone does
	''' not separate PDA from multifunction commands.
	''' </summary>
	Public Const DC_CMD_PDA_SETGET_MASTERCARD As String = "5*"
	Public Const DC_CMD_PDA_SETGET_MASTERCARD_DEVICE As String = "6*"
	Public Const DC_CMD_PDA_GETDEVICE_ID As String = "8*"
	
End Module
'##ModelId=3B5A1242030A
Module DC_XDEV
	''' <summary>
	''' Device type codes are two-character strings, mostly two hexadecimal digits such as "3C" or
	''' "FF". "HX", "MX", "X0" and "X1" are not hexadecimal, so code that parses types as hex
	''' numbers has to handle them separately.
	''' </summary>
	Public Const TYP_PC_03 As String = "03"
	
	'##ModelId=3B5A124202ED
	Public Const TYP_HHELD_04 As String = "04"
	'##ModelId=3B5A124202EF
	Public Const TYP_HHELD_05 As String = "05"
	Public Const TYP_HHELD_06 As String = "06"
	Public Const TYP_HHELD_07 As String = "07"
	Public Const TYP_HHELD_08 As String = "08"
	Public Const TYP_HHELD_09 As String = "09"
	Public Const TYP_HHELD_X As String = "HX"
	
	Public Const TYP_ANALOGMODEM As String = "0A"
	Public Const TYP_ISDN_TA As String = "0B"
	Public Const TYP_MODEM_X As String = "MX"
	''' <summary>
	''' "X0" and "X1" follow the non-hexadecimal pattern of "HX" and "MX" rather than the numeric
	''' device codes.
	''' </summary>
	Public Const TYP_OFFLINE As String = "X0"
	Public Const TYP_ONLINE As String = "X1"
	
	Public Const TYP_KNAUFZYLINDER As String = "11"
	Public Const TYP_STG_MFS As String = "12"
	Public Const TYP_LESESTEUEREINHEIT As String = "13"
	Public Const TYP_STG_V10 As String = "14"
	Public Const TYP_STG_OEM As String = "15"
	Public Const TYP_STG_BUT As String = "16"
	Public Const TYP_PTG_RDR As String = "18"
	Public Const TYP_GUARD_PRO_21 As String = "21"
	Public Const TYP_GUARD_PRO_22 As String = "22"
	Public Const TYP_STG_ACM_32 As String = "32" ' ACM-1
	Public Const TYP_STG_ACM_34 As String = "34" ' ACM-2
	Public Const TYP_STG_ACM_36 As String = "36" ' ACM-3
	Public Const TYP_PTG_ACM_3C As String = "3C"
	Public Const TYP_STG_ACM_3E As String = "3E" ' ACM-3E
	Public Const TYP_STG_ACM_3F As String = "3F" ' Rückmelde-ACM3
	Public Const TYP_TLS_ACM_24 As String = "24"
	Public Const TYP_RDR_ACM_25 As String = "25"
	Public Const TYP_STG_ACM_26 As String = "26"
	Public Const TYP_STG_ACM_2D As String = "2D"
	Public Const TYP_STG_ACM_2E As String = "2E"
	Public Const TYP_STG_ACM_2F As String = "2F"
	Public Const TYP_ZYL_PRO_40 As String = "40"
	Public Const TYP_ZYL_PRO_41 As String = "41"
	Public Const TYP_ZYL_VDX_42 As String = "42"
	Public Const TYP_ZYL_PRO_43 As String = "43"
	Public Const TYP_ZYL_PRO_47 As String = "47"
	Public Const TYP_ZYL_PRO_48 As String = "48"
	Public Const TYP_ZYL_PRO_49 As String = "49"
	Public Const TYP_ZYL_PRO_4B As String = "4B"
	Public Const TYP_ZYL_PRO_4D As String = "4D"
	Public Const TYP_ZYL_PRO_4F As String = "4F"
	Public Const TYP_ELS_Guard_28 As String = "28"
	'##ModelId=3B5A12420346
	Public Const TYP_ELS_LoQ_29 As String = "29"
	
	
	Public Const TYP_ZYL_PRO_50 As String = "50"
	Public Const TYP_ZYL_PRO_51 As String = "51"
	Public Const TYP_ZYL_ENiQ_52SC As String = "52"
	Public Const TYP_ZYL_ENiQ_53 As String = "53"
	Public Const TYP_ZYL_PRO_58 As String = "58"
	Public Const TYP_ZYL_PRO_5C As String = "5C"
	Public Const TYP_RDR_ACM_61 As String = "61"
	Public Const TYP_STG_ACM_62 As String = "62"
	Public Const TYP_TLS_ACM_63 As String = "63"
	Public Const TYP_STG_ACM_6D As String = "6D"
	Public Const TYP_BSL_GUARD_71 As String = "71"
	
	Public Const TYP_AREA As String = "FF"
	
	Public Const TYP_BUT_LESER As String = "0E"
	
	Public Const TYP_RDR_ACM_31 As String = "31"
	Public Const TYP_RDR_ACM_33 As String = "33"
	Public Const TYP_RDR_ACM_35 As String = "35"
	Public Const TYP_RDR_ACM_3B As String = "3B"
	Public Const TYP_RDR_ACM_3D As String = "3D"
	
	''' <summary>
	''' Each list constant is single-quoted codes joined by commas; this one folds to '0A','0B', and
	''' a new list must keep the same quoting to be joinable with the others.
	''' </summary>
	Public Const MODEM_TYPES As String = "'" & TYP_ANALOGMODEM & "','" & TYP_ISDN_TA & "'"
	
	' alte Handheld
	'##ModelId=3B5A124400CE
	Public Const HANDHELD_TYPES_ELS1 As String = "'" & TYP_HHELD_04 & "','" & TYP_HHELD_05 & "'"
	' V1.0 Handheld
	Public Const HANDHELD_TYPES_V10 As String = "'" & TYP_HHELD_06 & "','" & TYP_HHELD_07 & "'"
	' alle PDA
	Public Const HANDHELD_TYPES_ELS_PDA As String = "'" & TYP_HHELD_08 & "','" & TYP_HHELD_09 & "'"
	' alle Handhelde, das Generatormodul TH_GEN testen lassen
	Public Const HANDHELD_TYPES_ALL As String = HANDHELD_TYPES_ELS1 & "," & HANDHELD_TYPES_V10 & "," & HANDHELD_TYPES_ELS_PDA
	'##ModelId=3B5A1244011A
	Public Const HHELD_DEVICES_ELS1 As String = "'" & TYP_KNAUFZYLINDER & "','" & TYP_STG_MFS & "','" & TYP_LESESTEUEREINHEIT & "'"
	' V1.0 Handheld
	Public Const HHELD_DEVICE_V10 As String = "'" & TYP_STG_V10 & "'"
	
	''' <summary>
	''' Single-element lists keep their quotes ('15'), so they can be joined with commas into the
	''' larger lists below without more quoting.
	''' </summary>
	Public Const HHELD_DEVICE_OEM As String = "'" & TYP_STG_OEM & "'"
	Public Const HHELD_DEVICE_BUT As String = "'" & TYP_STG_BUT & "'"
	
	Public Const HHELD_DEVICE_ACM1 As String = "'" & TYP_STG_ACM_32 & "'"
	Public Const HHELD_DEVICE_ACM2 As String = "'" & TYP_STG_ACM_34 & "'"
	Public Const HHELD_DEVICE_ACM3 As String = "'" & TYP_STG_ACM_36 & "'"
	
	Public Const HHELD_DEVICE_PRO42 As String = "'" & TYP_ZYL_VDX_42 & "'"
	Public Const HHELD_DEVICE_PRO47 As String = "'" & TYP_ZYL_PRO_47 & "'"
	Public Const HHELD_DEVICE_PRO As String = "'" & TYP_ZYL_PRO_49 & "'"
	
	''' <summary>
	''' Private, so visible only inside DC_XDEV; it folds to '40','41','49','4B','4D','4F' and is
	''' used only through the PDA lists below.
	''' </summary>
	Private Const HHELD_DEVICE_PRO_41 As String = "'" & TYP_ZYL_PRO_40 & "','" & TYP_ZYL_PRO_41 & "','" & TYP_ZYL_PRO_49 & "','" & TYP_ZYL_PRO_4B & "','" & TYP_ZYL_PRO_4D & "','" & TYP_ZYL_PRO_4F & "'"
	''' <summary>
	''' Adds '42' and '47' to the set of HHELD_DEVICE_PRO_41, giving eight codes.
	''' </summary>
	Private Const HHELD_DEVICE_PRO_53 As String = "'" & TYP_ZYL_PRO_40 & "','" & TYP_ZYL_PRO_41 & "','" & TYP_ZYL_VDX_42 & "','" & TYP_ZYL_PRO_47 & "','" & TYP_ZYL_PRO_49 & "','" & TYP_ZYL_PRO_4B & "','" & TYP_ZYL_PRO_4D & "','" & TYP_ZYL_PRO_4F & "'"
	
	''' <summary>
	''' Extends the 53 set with '26', '48', '28' and '29'; here the last two entries are joined with
	''' a comma followed by a space.
	''' </summary>
	Private Const HHELD_DEVICE_PRO_54 As String = "'" & TYP_STG_ACM_26 & "','" & TYP_ZYL_PRO_40 & "','" & TYP_ZYL_PRO_41 & "','" & TYP_ZYL_VDX_42 & "','" & TYP_ZYL_PRO_47 & "','" & TYP_ZYL_PRO_48 & "','" & TYP_ZYL_PRO_49 & "','" & TYP_ZYL_PRO_4B & "','" & TYP_ZYL_PRO_4D & "','" & TYP_ZYL_PRO_4F & "', '" & TYP_ELS_Guard_28 & "', '" & TYP_ELS_LoQ_29 & "'"
	
	''' <summary>
	''' Each PDA list from 20 to 32 contains the one before it: PDA20 is '15','16'; PDA21 adds
	''' '11','12','13' and '32'; PDA22 adds '34'; PDA30 adds the six-code PRO_41 set; PDA32 adds
	''' '36'.
	''' </summary>
	Public Const HHELD_DEVICES_PDA20 As String = HHELD_DEVICE_OEM & "," & HHELD_DEVICE_BUT
	Public Const HHELD_DEVICES_PDA21 As String = HHELD_DEVICES_ELS1 & "," & HHELD_DEVICE_OEM & "," & HHELD_DEVICE_BUT & "," & HHELD_DEVICE_ACM1
	Public Const HHELD_DEVICES_PDA22 As String = HHELD_DEVICES_ELS1 & "," & HHELD_DEVICE_OEM & "," & HHELD_DEVICE_BUT & "," & HHELD_DEVICE_ACM1 & "," & HHELD_DEVICE_ACM2
	Public Const HHELD_DEVICES_PDA30 As String = HHELD_DEVICES_ELS1 & "," & HHELD_DEVICE_OEM & "," & HHELD_DEVICE_BUT & "," & HHELD_DEVICE_ACM1 & "," & HHELD_DEVICE_ACM2 & "," & HHELD_DEVICE_PRO_41
	Public Const HHELD_DEVICES_PDA32 As String = HHELD_DEVICES_ELS1 & "," & HHELD_DEVICE_OEM & "," & HHELD_DEVICE_BUT & "," & HHELD_DEVICE_ACM1 & "," & HHELD_DEVICE_ACM2 & "," & HHELD_DEVICE_ACM3 & "," & HHELD_DEVICE_PRO_41
	
	''' <summary>
	''' Unlike PDA32, this list leaves out the ELS1 types and '16', so the 4x lists are not
	''' supersets of the 3x lists.
	''' </summary>
	Public Const HHELD_DEVICES_PDA40 As String = HHELD_DEVICE_OEM & "," & HHELD_DEVICE_ACM1 & "," & HHELD_DEVICE_ACM2 & "," & HHELD_DEVICE_ACM3 & "," & HHELD_DEVICE_PRO_41
	''' <summary>
	''' ACCESS_DEVICE_GUARD_21 and _22 are declared further down; VB resolves constant references
	''' inside a module regardless of declaration order, as long as they form no cycle. The result
	''' differs from PDA40 only by '21','22'.
	''' </summary>
	Public Const HHELD_DEVICES_PDA41 As String = HHELD_DEVICE_OEM & "," & ACCESS_DEVICE_GUARD_21 & "," & ACCESS_DEVICE_GUARD_22 & "," & HHELD_DEVICE_ACM1 & "," & HHELD_DEVICE_ACM2 & "," & HHELD_DEVICE_ACM3 & "," & HHELD_DEVICE_PRO_41
	''' <summary>
	''' Same as PDA41 except that the production set is the eight-code PRO_53 list.
	''' </summary>
	Public Const HHELD_DEVICES_PDA53 As String = HHELD_DEVICE_OEM & "," & ACCESS_DEVICE_GUARD_21 & "," & ACCESS_DEVICE_GUARD_22 & "," & HHELD_DEVICE_ACM1 & "," & HHELD_DEVICE_ACM2 & "," & HHELD_DEVICE_ACM3 & "," & HHELD_DEVICE_PRO_53
	Public Const HHELD_DEVICES_PDA54 As String = HHELD_DEVICE_OEM & "," & ACCESS_DEVICE_GUARD_21 & "," & ACCESS_DEVICE_GUARD_22 & "," & HHELD_DEVICE_ACM1 & "," & HHELD_DEVICE_ACM2 & "," & HHELD_DEVICE_ACM3 & "," & HHELD_DEVICE_PRO_54
	' alle Device-Typen (am Board)
	Public Const ACCESS_DEVICES_ELS1 As String = "'" & TYP_KNAUFZYLINDER & "','" & TYP_STG_MFS & "','" & TYP_LESESTEUEREINHEIT & "'"
	''' <summary>
	''' Folds to '15','16','32','34','36','3C','3E','3F'.
	''' </summary>
	Public Const ACCESS_DEVICES_ELS2 As String = "'" & TYP_STG_OEM & "','" & TYP_STG_BUT & "','" & TYP_STG_ACM_32 & "','" & TYP_STG_ACM_34 & "','" & TYP_STG_ACM_36 & "','" & TYP_PTG_ACM_3C & "','" & TYP_STG_ACM_3E & "','" & TYP_STG_ACM_3F & "'"
	Public Const ACCESS_DEVICE_V10 As String = "'" & TYP_STG_V10 & "'"
	Public Const ACCESS_DEVICE_OEM As String = "'" & TYP_STG_OEM & "'"
	Public Const ACCESS_DEVICE_BUT As String = "'" & TYP_STG_BUT & "'"
	Public Const ACCESS_DEVICE_PTG As String = "'" & TYP_PTG_RDR & "'"
	Public Const ACCESS_DEVICE_GUARD_21 As String = "'" & TYP_GUARD_PRO_21 & "'"
	Public Const ACCESS_DEVICE_GUARD_22 As String = "'" & TYP_GUARD_PRO_22 & "'"
	Public Const ACCESS_DEVICE_ACM_26 As String = "'" & TYP_STG_ACM_26 & "'"
	
	Public Const ACCESS_DEVICE_ACM_2E As String = "'" & TYP_STG_ACM_2E & "'"
	Public Const ACCESS_DEVICE_ACM_2F As String = "'" & TYP_STG_ACM_2F & "'"
	
	Public Const ACCESS_DEVICE_ACM_32 As String = "'" & TYP_STG_ACM_32 & "'"
	Public Const ACCESS_DEVICE_ACM_34 As String = "'" & TYP_STG_ACM_34 & "'"
	Public Const ACCESS_DEVICE_ACM_36 As String = "'" & TYP_STG_ACM_36 & "'"
	
	Public Const ACCESS_DEVICE_ACM_3C As String = "'" & TYP_PTG_ACM_3C & "'"
	Public Const ACCESS_DEVICE_ACM_3E As String = "'" & TYP_STG_ACM_3E & "'"
	Public Const ACCESS_DEVICE_ACM_3F As String = "'" & TYP_STG_ACM_3F & "'"
	
	Public Const ACCESS_DEVICE_PRO_42 As String = "'" & TYP_ZYL_VDX_42 & "'"
	Public Const ACCESS_DEVICE_PRO_47 As String = "'" & TYP_ZYL_PRO_47 & "'"
	Public Const ACCESS_DEVICE_PRO_48 As String = "'" & TYP_ZYL_PRO_48 & "'"
	Public Const ACCESS_DEVICE_PRO_49 As String = "'" & TYP_ZYL_PRO_49 & "'"
	Public Const ACCESS_DEVICE_PRO_53 As String = "'" & TYP_ZYL_ENiQ_53 & "'"
	
	Public Const ACCESS_DEVICE_PRO_58 As String = "'" & TYP_ZYL_PRO_58 & "'"
	
	Public Const ACCESS_DEVICE_ACM_62 As String = "'" & TYP_STG_ACM_62 & "'"
	Public Const ACCESS_DEVICE_GUARD_71 As String = "'" & TYP_BSL_GUARD_71 & "'"
	
	Public Const ACCESS_DEVICE_Guard_28 As String = "'" & TYP_ELS_Guard_28 & "'"
	Public Const ACCESS_DEVICE_LoQ_29 As String = "'" & TYP_ELS_LoQ_29 & "'"
	
	''' <summary>
	''' Mixes named single-code constants with quoted literals for 41, 4B, 4D and 4F. It folds to
	''' '21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'; '40' and '42'
	''' are absent.
	''' </summary>
	Public Const INTELLIGENT_DEVICE_ALL As String = ACCESS_DEVICE_GUARD_21 & "," & ACCESS_DEVICE_GUARD_22 & "," & ACCESS_DEVICE_ACM_26 & "," & ACCESS_DEVICE_ACM_36 & "," & ACCESS_DEVICE_ACM_3F & ",'" & TYP_ZYL_PRO_41 & "'," & ACCESS_DEVICE_PRO_47 & "," & ACCESS_DEVICE_PRO_48 & "," & ACCESS_DEVICE_Guard_28 & "," & ACCESS_DEVICE_PRO_49 & ",'" & TYP_ZYL_PRO_4B & "','" & TYP_ZYL_PRO_4D & "','" & TYP_ZYL_PRO_4F & "'," & ACCESS_DEVICE_ACM_2E & "," & ACCESS_DEVICE_ACM_2F & ""
	
	''' <summary>
	''' Folds to '21','22'.
	''' </summary>
	Public Const ACCESS_DEVICE_BSL_ALL As String = ACCESS_DEVICE_GUARD_21 & "," & ACCESS_DEVICE_GUARD_22 ' BSL20/21 für ASC50-Profil
	''' <summary>
	''' Codes 40, 41, 4B, 4D and 4F enter as quoted literals because they have no single-code
	''' ACCESS_DEVICE constant.
	''' </summary>
	Public Const ACCESS_DEVICE_PRO_ALL As String = "'" & TYP_ZYL_PRO_40 & "','" & TYP_ZYL_PRO_41 & "'," & ACCESS_DEVICE_PRO_42 & "," & ACCESS_DEVICE_PRO_47 & "," & ACCESS_DEVICE_PRO_48 & "," & ACCESS_DEVICE_Guard_28 & "," & ACCESS_DEVICE_PRO_49 & ",'" & TYP_ZYL_PRO_4B & "','" & TYP_ZYL_PRO_4D & "','" & TYP_ZYL_PRO_4F & "', " & ACCESS_DEVICE_Guard_28 & ", " & ACCESS_DEVICE_LoQ_29
	
	''' <summary>
	''' Folds to '50','53','58','5C'; TYP_ZYL_ENiQ_52SC ("52") is not part of it.
	''' </summary>
	Public Const ACCESS_DEVICE_MF_PRO_ALL As String = "'" & TYP_ZYL_PRO_50 & "'," & ACCESS_DEVICE_PRO_53 & "," & ACCESS_DEVICE_PRO_58 & ",'" & TYP_ZYL_PRO_5C & "'"
	
	'##ModelId=3B5A1244031C
	Public Const ACCESS_DEVICE_MF_ALL As String = ACCESS_DEVICE_MF_PRO_ALL & "," & ACCESS_DEVICE_ACM_62 & "," & ACCESS_DEVICE_GUARD_71
	
	''' <summary>
	''' Built from other lists, including ACCESS_DEVICE_PRO_ALL and ACCESS_DEVICE_MF_ALL, so any
	''' code added to those lists appears here too; '20' is written inline as a literal.
	''' </summary>
	Public Const ACCESS_DEVICES_ELS_ALL As String = ACCESS_DEVICES_ELS1 & "," & ACCESS_DEVICE_V10 & "," & ACCESS_DEVICE_OEM & "," & ACCESS_DEVICE_BUT & "," & ACCESS_DEVICE_PTG & ",'20'," & ACCESS_DEVICE_BSL_ALL & "," & ACCESS_DEVICE_ACM_26 & "," & ACCESS_DEVICE_ACM_2E & "," & ACCESS_DEVICE_ACM_2F & "," & ACCESS_DEVICE_ACM_32 & "," & ACCESS_DEVICE_ACM_34 & "," & ACCESS_DEVICE_ACM_36 & "," & ACCESS_DEVICE_ACM_3C & "," & ACCESS_DEVICE_ACM_3E & "," & ACCESS_DEVICE_ACM_3F & "," & ACCESS_DEVICE_PRO_ALL & "," & ACCESS_DEVICE_MF_ALL
	''' <summary>
	''' Folds to '11','12','13','15','18','32','34'.
	''' </summary>
	Public Const MODEM_DEVICES_ELS_ALL As String = ACCESS_DEVICES_ELS1 & "," & ACCESS_DEVICE_OEM & "," & ACCESS_DEVICE_PTG & "," & ACCESS_DEVICE_ACM_32 & "," & ACCESS_DEVICE_ACM_34 ' OEM-ZY mit Modem !
	
	''' <summary>
	''' Shares '31','33','35' and '63' with DESKTOP_READER_DEVICES; '24' is only in that list, and
	''' '0E','25','3B','3D' are only in this one.
	''' </summary>
	Public Const ACCESS_DEVICE_NONE As String = "'" & TYP_BUT_LESER & "','" & TYP_RDR_ACM_25 & "','" & TYP_RDR_ACM_31 & "','" & TYP_RDR_ACM_33 & "','" & TYP_RDR_ACM_35 & "','" & TYP_RDR_ACM_3B & "','" & TYP_RDR_ACM_3D & "','" & TYP_TLS_ACM_63 & "'"
	''' <summary>
	''' Folds to '26','2E','2F','48','28'.
	''' </summary>
	Public Const ACCESS_DEVICES_ELS_TW As String = "'" & TYP_STG_ACM_26 & "','" & TYP_STG_ACM_2E & "','" & TYP_STG_ACM_2F & "','" & TYP_ZYL_PRO_48 & "','" & TYP_ELS_Guard_28 & "'"
	
	
	Public Const DESKTOP_READER_DEVICES As String = "'" & TYP_TLS_ACM_24 & "','" & TYP_RDR_ACM_31 & "','" & TYP_RDR_ACM_33 & "','" & TYP_RDR_ACM_35 & "','" & TYP_TLS_ACM_63 & "'"
	
	''' <summary>
	''' The angle brackets are part of the marker, so a match must include them.
	''' </summary>
	Public Const EVENT_NO_DATA As String = "<NODATA>"
	
	
	''' <summary>
	''' These are key names, not port values; the first three and the two IRDongle names have values
	''' equal to their identifiers.
	''' </summary>
	Public Const Handheld_ComPort As String = "Handheld_ComPort"
	Public Const DeviceXX_ComPort As String = "DeviceXX_ComPort"
	Public Const Mod_ISDN_ComPort As String = "Mod_ISDN_ComPort"
	''' <summary>
	''' The ComSettings values drop the underscore before "Settings" that the identifiers have
	''' (OEM_Com_Settings holds "OEM_ComSettings"), so stored keys must be spelled as the value, not
	''' as the constant name.
	''' </summary>
	Public Const OEM_Com_Settings As String = "OEM_ComSettings"
	Public Const BUT_Com_Settings As String = "BUT_ComSettings"
	Public Const PTG_Com_Settings As String = "PTG_ComSettings"
	Public Const ACM_Com_Settings As String = "ACM_ComSettings"
	Public Const PRO_Com_Settings As String = "PRO_ComSettings"
	Public Const Handheld_IRDongle As String = "Handheld_IRDongle"
	Public Const DeviceXX_IRDongle As String = "DeviceXX_IRDongle"
	
	
End Module
