' Provides the shared constants, Win32 and native-DLL declarations and record structures that the
' rest of the program draws on: separator strings, device type codes, protocol command prefixes,
' ports and addresses. The three structures describe a device, a Dallevex entry and a line
' endpoint. Each has an Initialize method that must run before a new value is used, because a
' default structure leaves its String and FixedLengthString fields as Nothing. One constant
' defined near the end, IP_NONE, also serves as the starting value inside LineDataType.Initialize.
Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices

Module CONSTS

#Region "STRINGS"

    Public Const EmptyText As String = ""
    Public Const Space As String = " "
    Public Const Dot As String = "."
    Public Const CommaSpace As String = ", "
    Public Const Colon As String = ":"
    Public Const ColonSpace As String = ": "
    Public Const Equals As String = "="
    Public Const Dash As String = "-"
    Public Const SpacedDash As String = " - "
    Public Const Underscore As String = "_"
    Public Const OpenParen As String = "("
    Public Const CloseParen As String = ")"
    Public Const OpenBracket As String = "["
    Public Const CloseBracket As String = "]"
    Public Const Slash As String = "/"
    Public Const SpacedSlash As String = " / "
    Public Const Backslash As String = "\"
    Public Const DoubleGreater As String = ">>"
    Public Const Arrow As String = " -> "
    Public Const DigitZero As String = "0"
    Public Const DigitOne As String = "1"
    Public Const DigitEight As String = "8"

    Public Const xSETTINGS As String = "Settings"
    Public Const MaxByteHex As String = "FF"
    Public Const MaxDwordHex As String = "FFFFFFFF"

#End Region

#Region "SOFTWARE.CS.VB"

    ''' <summary>
    ''' With the ANSI alias, lpBuffer must already hold at least nSize characters before the call,
    ''' because the API writes into that buffer, and nSize is passed ByRef so the API can report
    ''' back a character count.
    ''' </summary>
    Public Declare Function GetComputerName Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    ''' <summary>
    ''' The returned text is written into lpReturnedString, so the caller must pre-size that string
    ''' to nSize characters and then cut it to the returned length. The lpDefault value comes back
    ''' when the section or key is absent from the INI file.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
    ''' <summary>
    ''' Declared as a Sub, so the API's success result is discarded and a failed write to the INI
    ''' file goes unnoticed by callers.
    ''' </summary>
    Public Declare Sub WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String)


#End Region

#Region "SOFTWARE.MAIN.VB"

    Public Const RS232 As String = "RS232"
    Public Const ELS4_PSRV_TITLE As String = "ELS4 PSRV"

#End Region

#Region "SOFTWARE.PRG.VB"

    ''' <summary>
    ''' The Short running value is passed and returned by value, so a caller computing over several
    ''' bytes has to feed each returned value into the next call.
    ''' </summary>
    Public Declare Function M16C_crc16 Lib "vbntsvc.dll" (ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short
    Public Const MAX_LINE As Integer = 16
    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2
    ''' <summary>
    ''' Being a compile-time constant, this fixes any code guarded by it at build time; changing it
    ''' requires a rebuild.
    ''' </summary>
    Public Const DO_DEBUGMODE As Boolean = False

    ''' <summary>
    ''' Holds one device's identity and network settings. The fixed widths of 2 and 8 characters
    ''' match the width of the TYP_ codes and of the serial number text.
    ''' </summary>
    Public Structure DeviceType
        <VBFixedString(2)> Public DeviceTyp As VB6.FixedLengthString 'zB. "41"
        <VBFixedString(8)> Public DeviceSNr As VB6.FixedLengthString
        Public LineNr As Integer 'immer NULL
        Public IP_Adresse As String
        Public IP_SubnetMask As String
        Public IP_Gateway As String
        Public DallevexPara As String
        Public ProAESKey32 As String '#### Kompatibilitaetsupdate AES Verschl.
        Public NetManFlag As Integer
        Public OnlineStatus As Integer
        Public AliveStatus As Integer

        Public Sub Initialize()
            LineNr = 0
            IP_Adresse = ""
            IP_SubnetMask = ""
            IP_Gateway = ""
            DallevexPara = ""
            ProAESKey32 = "" ' #### Kompatibilitaetsupdate AES Verschl.
            NetManFlag = 0
            OnlineStatus = 0
            ' AliveStatus starts at -1 while the other status fields start at 0, so a freshly
            ' initialized record can be told apart from one whose alive status was later set to 0.
            AliveStatus = -1
            ' A FixedLengthString pads shorter assignments with spaces and truncates longer ones,
            ' so a device type of "4" would be stored as "4 ".
            DeviceTyp = New VB6.FixedLengthString(2, " ")
            DeviceSNr = New VB6.FixedLengthString(8, " ")
        End Sub
    End Structure

    ''' <summary>
    ''' The codes are two-character strings, and some contain letters ("3C", "4B"), so they must be
    ''' compared as text rather than parsed as decimal numbers. Their width fits the 2-character
    ''' type fields in DeviceType and DallevexType.
    ''' </summary>
    Public Const TYP_KNAUFZYLINDER As String = "11"
    Public Const TYP_STG_MFS As String = "12"
    Public Const TYP_LESESTEUEREINHEIT As String = "13"
    Public Const TYP_STG_OEM As String = "15"
    Public Const TYP_STG_BUT As String = "16"
    Public Const TYP_PTG_RDR As String = "18"
    Public Const TYP_GUARD_PRO_22 As String = "22"
    Public Const TYP_STG_ACM1 As String = "32"
    Public Const TYP_STG_ACM2 As String = "34"
    Public Const TYP_STG_ACM3 As String = "36"
    Public Const TYP_PTG_ACM3C As String = "3C"
    Public Const TYP_STG_ACM3E As String = "3E"
    Public Const TYP_ACM3_PELSAZO As String = "3F"
    Public Const TYP_ZYL_PRO_40 As String = "40"
    Public Const TYP_ZYL_PRO_41 As String = "41"
    Public Const TYP_ZYL_PRO_42 As String = "42"
    Public Const TYP_ZYL_PRO_43 As String = "43"
    Public Const TYP_ZYL_PRO_47 As String = "47"
    Public Const TYP_ZYL_PRO_49 As String = "49"
    Public Const TYP_ZYL_PRO_4B As String = "4B"
    Public Const TYP_ZYL_PRO_4D As String = "4D"
    Public Const TYP_ZYL_PRO_4F As String = "4F"

    ''' <summary>
    ''' LabelNr and LabelNrI hold the same label as text and as an integer; Initialize keeps them
    ''' consistent as "0" and 0, so code updating one should update the other.
    ''' </summary>
    Public Structure DallevexType
        Public IP_Adresse As String
        Public Description As String
        Public LabelNr As String
        Public LabelNrI As Integer
        <VBFixedString(2)> Public Typ As VB6.FixedLengthString
        <VBFixedString(8)> Public SerienNr As VB6.FixedLengthString
        <VBFixedString(4)> Public Version As VB6.FixedLengthString

        Public Sub Initialize()
            IP_Adresse = ""
            Description = ""
            LabelNr = "0"
            LabelNrI = 0
            Typ = New VB6.FixedLengthString(2, " ")
            SerienNr = New VB6.FixedLengthString(8, " ")
            Version = New VB6.FixedLengthString(4, " ")
        End Sub
    End Structure

    ''' <summary>
    ''' The hex fields are 8 and 4 characters wide: four address bytes at two hex digits each, and a
    ''' 16-bit port at four hex digits. For example, port 19000 would be written as "4A38".
    ''' </summary>
    Public Structure LineDataType

        '### 5.6.2.3651
        Public ipHex8 As String
        Public portHex4 As String
        '### 5.6.2.3651

        Public ip As String
        Public port As Integer

        Public Sub Initialize()
            '### 5.6.2.3651
            ipHex8 = FUNCTIONS.StringS("0", 8)
            portHex4 = FUNCTIONS.StringS("0", 4)
            '### 5.6.2.3651

            ip = IP_NONE
            port = 0
        End Sub

    End Structure

    Public Const DOM_NetManager As String = "DOM NetManager"
    Public Const DOM_RF_NetManager As String = "DOM RF NetManager"
    Public Const PELSAZO_NetManager As String = "DOM ITT NetManager"
    Public Const IP_NONE As String = "0.0.0.0"
    Public Const BROADCAST_IP As String = "255.255.255.255"
    Public Const TH_AES_RECV As String = "Error message: <AES> received.!"
    Public Const TH_BSY_RECV As String = "Error message: <BSY> received.!"
    ''' <summary>
    ''' The ports are kept as strings, so code that needs a number must convert them.
    ''' </summary>
    Public Const TH_CONFIG_PORT As String = "19000"
    Public Const TH_NETWORK_PORT As String = "19001"
    ''' <summary>
    ''' Broadcast commands are single letters, whereas the directed commands below are two
    ''' characters ending in an underscore.
    ''' </summary>
    Public Const TH_BC_CMD_DEVICE As String = "D"
    Public Const TH_BC_CMD_ERROR As String = "E"
    Public Const TH_BC_CMD_IP_ASSIGN As String = "P"
    Public Const TH_BC_CMD_VIRGIN As String = "V"
    Public Const ITT_CMD_GETSERIALNR As String = "0_"
    Public Const ITT_CMD_SETDSERVNAMES As String = "1_"
    Public Const TH_CMD_ALIVE As String = "A_"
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
    ' #### Kompatibilitaetsupdate AES Verschl. -->
    Public Const TH_CMD_GETPROAESKEY As String = "W_"
    ' #### Kompatibilitaetsupdate AES Verschl. <--

#End Region

End Module
