''' <summary>
''' Defines the fixed command codes, ports and message texts used to talk to controllers and
''' transponder devices, as module-level constants with no code or state of their own. Most codes
''' are short strings, and a group is told apart mostly by its tail: plain letters or letter-digit
''' pairs, a trailing ChrW(&amp;HB0), ChrW(&amp;HB3) or ChrW(&amp;HB2), or a trailing "*". The
''' DC_GET and DC_SEND modes and the BI_CMD values are Integers instead. Because this is a Module,
''' every constant can be used by name anywhere in the project without qualification. Some values
''' appear in more than one group, so a code only means something together with the group it belongs
''' to.
''' </summary>
Module DC_CMD

    ' Statische Schnittstelleninformationen der Vorgangssteuerung
    Public Const DC_GET_SHORTACK_AND_DATA = 0
    ''' <summary>
    ''' These have no As clause, so together with the value 0 above they are Integer constants 0 to
    ''' 3, each naming a different mode.
    ''' </summary>
    Public Const DC_GET_SHORTACK = 1
    Public Const DC_GET_DATA = 2
    Public Const DC_SEND_ONLY = 3

    ' Transpondercontroller Definitionen
    Public Const DC_STRING_STATUS1 As String = "STATUS 1"

    ''' <summary>
    ''' The ports are Strings, not numbers, so anywhere a numeric port is needed they must be
    ''' converted first, for example CInt("19000") = 19000.
    ''' </summary>
    Public Const TH_CONFIG_PORT = "19000"
    Public Const TH_NETWORK_PORT = "19001"

    ''' <summary>
    ''' These single-letter codes differ from the TH_CMD codes below, which are a letter followed by
    ''' "_". So "P" and "T_" are different values even though both names contain IP_ASSIGN.
    ''' </summary>
    Public Const TH_BC_CMD_DEVICE = "D"
    Public Const TH_BC_CMD_ERROR = "E"
    Public Const TH_BC_CMD_IP_ASSIGN = "P"
    Public Const TH_BC_CMD_VIRGIN = "V"

    ''' <summary>
    ''' Each code is exactly two characters, and no letter repeats within this group.
    ''' </summary>
    Public Const TH_CMD_ALIVE = "A_"
    Public Const TH_CMD_SETSTATUS = "B_"
    Public Const TH_CMD_GETDEVICE = "G_"
    Public Const TH_CMD_GETIPPARA = "H_"
    Public Const TH_CMD_LOGIN = "I_"
    Public Const TH_CMD_GETPUSHPARA = "J_"
    Public Const TH_CMD_AESKEY = "K_"
    Public Const TH_CMD_SETPUSHPARA = "L_"
    Public Const TH_CMD_LOGOUT = "O_"
    Public Const TH_CMD_SETPSRVIPPARA = "Q_"
    Public Const TH_CMD_GETPSRVIPPARA = "R_"
    Public Const TH_CMD_SETDEVICE = "S_"
    Public Const TH_CMD_IP_ASSIGN = "T_"
    Public Const TH_CMD_GETPROAESKEY = "W_"

    ''' <summary>
    ''' These are single digit strings. "9" is used again for DC_CMD_OTHER_PTG_CMD, so the two
    ''' constants are equal.
    ''' </summary>
    Public Const DC_CMD_LOGOUT As String = "0"
    Public Const DC_CMD_TESTMODE_OFF As String = "1"
    Public Const DC_CMD_TESTMODE_ON As String = "2"
    Public Const DC_CMD_GET_IDG_PRODDATA As String = "3"
    Public Const DC_CMD_WRITE_IDG_DATA As String = "4"
    Public Const DC_CMD_WRITE_IDG_TYP As String = "5"
    Public Const DC_CMD_WRITE_IDG_PRODDATA As String = "6"
    Public Const DC_CMD_OTHER_BI_CMD As String = "9"



    ''' <summary>
    ''' These are Integer hex values: &amp;H17 = 23, &amp;H1C = 28, &amp;H55 = 85 and &amp;H56 = 86.
    ''' Write and read of the IDG type are the adjacent values 85 and 86.
    ''' </summary>
    Public Const BI_CMD_READ_INPUTS = &H17
    Public Const BI_CMD_SHORT_DISTANCE = &H1C
    Public Const BI_CMD_WRITE_IDG_TYP = &H55
    Public Const BI_CMD_READ_IDG_TYP = &H56


    ''' <summary>
    ''' This has the same value as DC_CMD_OTHER_BI_CMD, so a Select Case on the value alone cannot
    ''' tell the two apart.
    ''' </summary>
    Public Const DC_CMD_OTHER_PTG_CMD As String = "9"
    Public Const DC_CMD_SETEPROM As String = "B"
    Public Const DC_CMD_GETEPROM As String = "C"
    Public Const DC_CMD_SETDATETIME As String = "D"
    Public Const DC_CMD_GETDATETIME As String = "E"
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
    ''' "S1" and "S2" begin with the same letter as DC_CMD_GETCARD_S ("S"). A prefix test for "S"
    ''' would match all three, so the longer codes have to be checked first.
    ''' </summary>
    Public Const DC_CMD_SETDEVICEDESC As String = "S1"
    Public Const DC_CMD_SETKEYDESC As String = "S2"
    Public Const DC_CMD_GETCARDS As String = "T"
    Public Const DC_CMD_GETCARD_U As String = "U"
    Public Const DC_CMD_GETCARD_S As String = "S"
    Public Const DC_CMD_GETHIGHLEVEL As String = "V"
    Public Const DC_CMD_GETLOWLEVEL As String = "W"
    Public Const DC_CMD_SOFTRESET As String = "X"
    Public Const DC_CMD_READPAGE As String = "Y"
    Public Const DC_CMD_READPAGE_4 As String = "L8"
    Public Const DC_CMD_SETSPSCONST As String = "T8"
    Public Const DC_CMD_SENDTOHOST As String = ">"

    Public Const DC_CMD_GETDEVICEINFO As String = "A8"
    Public Const DC_CMD_GETDEVICES As String = "B8"
    Public Const DC_CMD_GETEVENTDEVICES As String = "O8"
    ''' <summary>
    ''' "P8X" extends DC_CMD_SETFERIEN ("P8"), and "S8X" further down extends DC_CMD_SENDAUTHENT
    ''' ("S8"). So the same prefix-ordering rule applies to these pairs.
    ''' </summary>
    Public Const DC_CMD_GETDEVICES_V3X As String = "P8X"
    Public Const DC_CMD_DELETELIST As String = "C8"
    ''' <summary>
    ''' The list flags are 1, 2 and 4, each setting a different bit, but they are stored as
    ''' two-digit strings.
    ''' </summary>
    Public Const LISTFLAG_DEVICES As String = "01"
    Public Const LISTFLAG_KEYS As String = "02"
    Public Const LISTFLAG_EVENTS As String = "04"
    Public Const DC_CMD_SETPDATRANSPONDER As String = "D8"
    Public Const DC_CMD_GETTRANSPONDERINFO As String = "E8"
    Public Const DC_CMD_SPS_DATA As String = "F8"
    Public Const DC_CMD_SPS_TABELLE As String = "G8"
    Public Const DC_CMD_SETNAEPROM As String = "J8"
    Public Const DC_CMD_GETNAEPROM As String = "K8"
    Public Const DC_CMD_SETFERIEN As String = "P8"
    Public Const DC_CMD_SETGETSERVICE As String = "Q8"
    Public Const DC_CMD_SENDAUTHENT As String = "S8"
    Public Const DC_CMD_GETADDONCONFIG As String = "S8X"
    Public Const DC_CMD_SETADDONREADER As String = "U8"
    Public Const DC_CMD_GETADDONREADER As String = "V8"
    Public Const DC_CMD_SETUMSTATUS As String = "X8"

    ' Modem replacement command ---------------------------------------------------
    Public Const DC_CMD_MODEM_CONNECT As String = "&"
    ''' <summary>
    ''' These single punctuation characters occur in no other constant here.
    ''' </summary>
    Public Const DC_CMD_MODEM_DISCONNECT As String = "%"

    ''' <summary>
    ''' These are complete error texts, including the angle brackets and the trailing ".!". Any text
    ''' comparison must reproduce them character for character.
    ''' </summary>
    Public Const TH_AES_RECV As String = "Error message: <AES> received.!"
    Public Const TH_BSY_RECV As String = "Error message: <BSY> received.!"

    ' -----------------------------------------------------------------------------------
    ' P R O X I M I T Y   C O M M A N D S
    Public Const DC_CMD_PRO_SETKEYINDEX As String = "M" & ChrW(&HB0)
    ''' <summary>
    ''' Each proximity code ends in ChrW(&amp;HB0), that is U+00B0. Several stems also exist
    ''' unsuffixed: "U8" is DC_CMD_SETADDONREADER, while "U8" &amp; ChrW(&amp;HB0) is
    ''' DC_CMD_PRO_SETIDDATA. Dropping that last character, or encoding it in a character set that
    ''' lacks it, makes such codes collide.
    ''' </summary>
    Public Const DC_CMD_PRO_DELKEYINDEX As String = "Z"
    Public Const DC_CMD_PRO_DELKEYINDEX_ALL As String = "F8" & ChrW(&HB0)
    Public Const DC_CMD_PRO_SETBLACKLIST As String = "V" & ChrW(&HB0)
    Public Const DC_CMD_PRO_DELBLACKLIST As String = "U" & ChrW(&HB0)
    Public Const DC_CMD_PRO_DELBLACKLIST_ALL As String = "W" & ChrW(&HB0)
    Public Const DC_CMD_PRO_SETTRSPMODE As String = "H8" & ChrW(&HB0)
    Public Const DC_CMD_PRO_SETDEVICEPARA As String = "Q8" & ChrW(&HB0)
    Public Const DC_CMD_PRO_GETDEVICEPARA As String = "R8" & ChrW(&HB0)
    Public Const DC_CMD_PRO_SETIDDATA As String = "U8" & ChrW(&HB0)
    Public Const DC_CMD_PRO_OPENDOOR As String = "M8" & ChrW(&HB0)
    Public Const DC_CMD_PRO_SHUTDOWN_RF As String = "G8" & ChrW(&HB0)
    Public Const DC_CMD_PRO_GETBATTERYDATA As String = "S8" & ChrW(&HB0)


    'Access Control Module
    Public Const DC_CMD_ACM3_SETKEYINDEX As String = "O8" & ChrW(&HB3)
    ''' <summary>
    ''' These use the same two-character stems as the proximity group but end in ChrW(&amp;HB3). For
    ''' example, "M8" appears in both groups and is told apart only by the final character.
    ''' </summary>
    Public Const DC_CMD_ACM3_DELKEYINDEX As String = "E8" & ChrW(&HB3)
    Public Const DC_CMD_ACM3_DELKEYINDEX_ALL As String = "G8" & ChrW(&HB3)
    Public Const DC_CMD_ACM3_SETBLACKLIST As String = "B8" & ChrW(&HB3)
    Public Const DC_CMD_ACM3_DELBLACKLIST As String = "A8" & ChrW(&HB3)
    Public Const DC_CMD_ACM3_DELBLACKLIST_ALL As String = "C8" & ChrW(&HB3)
    Public Const DC_CMD_ACM3_SETTRSPMODE As String = "J8" & ChrW(&HB3)
    Public Const DC_CMD_ACM3_SETIDDATA As String = "M8" & ChrW(&HB3)

    Public Const DC_CMD_ACM3F_ACCESS_CHANGED As String = "0" & ChrW(&HB3)
    Public Const DC_CMD_ACM3E_WRITEVALIDTO As String = "3" & ChrW(&HB3)
    Public Const DC_CMD_PRO_ACM3_EVTXMODE As String = "4" & ChrW(&HB3)

    ''' <summary>
    ''' This is the only constant ending in ChrW(&amp;HB2). It pairs with the plain "R" of
    ''' DC_CMD_TUERSTATUS.
    ''' </summary>
    Public Const DC_CMD_TUERSTATUS_2 As String = "R" & ChrW(&HB2)


    ' Versorgungsmodule
    Public Const DC_CMD_PRO_SETVEPROM As String = "C8" & ChrW(&HB0)
    ''' <summary>
    ''' The stems "C8" and "D8" also exist without a suffix, as DC_CMD_DELETELIST and
    ''' DC_CMD_SETPDATRANSPONDER.
    ''' </summary>
    Public Const DC_CMD_PRO_GETVEPROM As String = "D8" & ChrW(&HB0)

    ' MIFARE Commands

    ' ---------------------------------------------------------------------------------------
    ' M I F A R E   T R A N S P O N D E R K E S
    Public Const DC_CMD_MF_SETDATETIME As String = "C4*"
    ''' <summary>
    ''' Every DC_CMD_MF_ code except the two at the end of the module ends in "*". Stems such as "U"
    ''' and "Q" are shared with the plain codes above and differ only by that asterisk.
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
    Public Const DC_CMD_MF_DELTRSPAUTH As String = "G4*"
    Public Const DC_CMD_MF_DELTRSPAUTHALL As String = "H4*"
    Public Const DC_CMD_MF_SETFERIEN As String = "U4*"
    Public Const DC_CMD_MF_DELFERIENALL As String = "X4*"

    Public Const DC_CMD_MF_SETRTCCONFIG As String = "GA*"
    ' PTR
    Public Const DC_CMD_MF_GETEVENTS_F5 As String = "UA*"
    ''' <summary>
    ''' "UA*" and "VA*" differ only in their first letter, like the neighbouring "A2*", "B2*" and
    ''' "C2*" alive requests.
    ''' </summary>
    Public Const DC_CMD_MF_GETEVENT_PTR_F6 As String = "VA*"

    Public Const DC_CMD_MF_RF_ALIVE_REQUEST As String = "A2*"
    Public Const DC_CMD_MF_ALIVE_REQUEST As String = "B2*"
    Public Const DC_CMD_MF_RF_ALIVE_REQUEST_2 As String = "C2*"

    Public Const DC_CMD_MF_GETMIFARETRSP As String = "IA*"
    Public Const DC_CMD_MF_GETTRSPAUTH As String = "F4*"

    Public Const DC_CMD_MF_GETOEMPRODDATA_52SC As String = "7*"
    ''' <summary>
    ''' These stems are a single digit plus "*", and they take the same digits as
    ''' DC_CMD_OTHER_BI_CMD ("9") and DC_CMD_MF_UNKNOWN ("0*").
    ''' </summary>
    Public Const DC_CMD_MF_GETDOMPRODDATA_53SC As String = "9*"
    '' ACM 3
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
    Public Const DC_CMD_MF_SEND_WOR As String = "S6*"

    ''ZEITEN
    Public Const DC_CMD_PRO_SETTZI As String = "68" & ChrW(&HB0)


    ''' <summary>
    ''' A backslash has no escape meaning in a Visual Basic string literal, so "\6*" is exactly
    ''' three characters, just as "]6*" is.
    ''' </summary>
    Public Const DC_CMD_MF_GETSPECIALTRSP As String = "]6*"
    Public Const DC_CMD_MF_SETSPECIALTRSP As String = "\6*"


    Public Const DC_CMD_MF_GETDEVICEREADER As String = "YA*"
    Public Const DC_CMD_MF_SETDEVICEREADER As String = "XA*"


    Public Const DC_CMD_MF_SOFTRESET As String = "T6*"

    ''' <summary>
    ''' These two codes lack the trailing "*" that every other DC_CMD_MF_ constant has. "CA" and
    ''' "DA" are also not equal to "GA*" or "IA*" style codes of the same letters.
    ''' </summary>
    Public Const DC_CMD_MF_ACM3E_WRITEVALIDTO As String = "CA"
    Public Const DC_CMD_MF_ACM3E_READVALIDTO As String = "DA"
End Module
