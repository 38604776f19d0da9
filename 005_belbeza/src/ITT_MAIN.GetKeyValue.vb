' Holds the program-wide state shared through a partial module, plus Win32, COM and native
' packet-routine declarations and one registry helper, GetKeyValue. Every Public field of a Module
' is a single global that lives for the whole process. Until other code assigns them, fields start
' at their type defaults: Nothing, 0, False or an empty Date. Arrays declared with empty
' parentheses stay Nothing until some code ReDims them. Only hEnrDec is created here, by its As
' New declaration.
Option Strict Off
Imports System
Imports System.Math
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Data.SqlClient
Imports Microsoft
Imports skwsock5.STRUCTURES1
Imports System.Runtime.InteropServices
Imports skwsock5


Partial Module ITT_MAIN

#Region " ITT-MAIN"

    '================================================================StandardCursorLockForm

    Public cdat008rec As STRUCTURES1.CDat008Type 'HISTORY
    Public ExeFileNameNoExt As String
    Public hostName As String
    '========================
    Public DspNr As Byte 'in-client
    Public TaskNr As Byte       'in-client
    Public SrvNr As Integer       'in-client
    Public SwVers As Single     'in-client
    '========================
    Public Exe_File_Length As Long 'fuer tStatusType
    Public Exe_File_Date As Date 'fuer tStatusType
    '========================
    Public clSrvEvent As EventLog
    Public syslogger As clsSyslogJChem
    Public _syslogcat As Integer
    Public mAppStartPath As String      'z.B.: C:\mdev4sp\Common7\IDE
    Public mAppStartPath5 As String     'z.B bzw.: C:\mdev4sp5\Bin -or- C:\els2-isrv-5-0-x
    Public mSrvAppStartPath As String   'z.B.: C:\dbs-srv  or  D:\dbs-srv
    Public mSrvAppDataPath As String
    '---------------------------------------
    Public cEvLogName As String
    Public cEvSrcName As String 'ndt-srv,prog,ctrl1,srvevent
    Public cOptPrgName As String
    '\com/grid---------------------------------
    'ByRef com/grid
    Public NextClHi As Integer
    Public dspNoRst As Boolean
    'ByRef com/grid

    Public AppDir2 As String        'ITT-Plug-In
    Public AppPath8 As String       'ELS Software Directory

    Public AppPath As String


    Public NXTPNO As String 'ard.044
    Public ArdNumberCustomised As Byte 'ard.044
    Public FunTst As Integer
    Public ksnr_last As Integer
    Public sdat_lastz As String
    Public stim_last As String

    '============================================================================================================

    Public _ProgramIsTerminating As Boolean
    ''' <summary>
    ''' Both termination flags start False.
    ''' </summary>
    Public _ServerIsTerminating As Boolean

    '============================================================================================================
    Public mFormOpenedModal As Boolean
    Public logfname As String
    Public spFilePath As String
    Public bootFilePath As String
    Public kfgFilePath As String
    Public ITT_AUTO_SEND_MODE As Boolean
    ''' <summary>
    ''' ITT_MF5_IDS and ITT_MF5_ACMRFNM_SNRS have their counts in the separate Integer fields
    ''' ITT_MF5_IDS_COUNT and ITT_MF5_ACMRFNM_SNRS_COUNT. Nothing here ties a count to its array, so
    ''' any code that resizes an array must update its count too.
    ''' </summary>
    Public ITT_MF5_IDS() As Integer          '28.11.2010
    Public ITT_MF5_ACMRFNM_SNRS() As String '28.11.2010
    '# ITTENT/WAKEON
    Public ITT_MF5_WAKEON_IDS() As Integer
    ''' <summary>
    ''' The WAKEON arrays have no count field of their own here, so their bounds come only from
    ''' whatever ReDim sized them.
    ''' </summary>
    Public ITT_MF5_WAKEON_SNRS() As String
    '\ITTENT/WAKEON
    Public ITT_TOP As Integer              'ITT Ak Prog. - Restart-Pos.
    Public ITT_HT_TOP As Integer          'ITT Ak Prog. - Restart-Pos.
    Public ITT_MF5_IDS_COUNT As Integer    '28.11.2010
    Public ITT_MF5_ACMRFNM_SNRS_COUNT As Integer '28.11.2010
    Public fGetSpFile As Boolean
    ''' <summary>
    ''' As New builds this EncryptDecrypt instance once, when the module initializes, and every
    ''' caller in the program shares it.
    ''' </summary>
    Public hEnrDec As New STRUCTURES1.EncryptDecrypt
    '\isrvsg
    '############################################################################

    Public cdat2rec As STRUCTURES1.CDat0002Type
    Public ITT_SETTINGS As STRUCTURES1.ITT_SETTINGS_Type
    Public etprec As STRUCTURES1.EntprTyp
    Public XREAD As Byte
    ''' <summary>
    ''' CoInitialize and CoUninitialize must be called in pairs on the same thread; callers pass 0
    ''' for the reserved argument.
    ''' </summary>
    Declare Function CoInitialize Lib "ole32.dll" (ByVal pvReserved As Integer) As Integer
    Declare Function CoUninitialize Lib "ole32.dll" () As Integer
    ''' <summary>
    ''' This is the ANSI entry point. lpBuffer must already hold a string of at least nSize
    ''' characters. On a nonzero return, nSize comes back as the count of characters written,
    ''' without the terminator.
    ''' </summary>
    Public Declare Function GetComputerName Lib "kernel32" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    ''' <summary>
    ''' Each argument ending in _0 is a ByRef Byte, so callers pass the first element of a byte
    ''' array and the native routine addresses the buffer from there. The matching size or length
    ''' argument gives the extent of that buffer. utc_time is a 64-bit Long.
    ''' </summary>
    Public Declare Function DIALOGS_packPacket4 Lib "vbntsvc5.dll" (ByRef pRespBuf_0 As Byte, ByVal iRespBufSize As Integer, ByRef dstRoutingInfo_0 As Byte, ByVal utc_time As Long, ByVal cnt As Integer, ByVal subcnt As Integer, ByVal packet_timeout As Byte, ByVal packet_type As Byte, ByRef pPacket_data_0 As Byte, ByVal packet_data_len As Integer, ByRef pTypSnr_0 As Byte) As Integer
    ''' <summary>
    ''' Same buffer convention as the pack routine. Here packet_timeout comes back ByRef as an
    ''' Integer, whereas the pack routine takes it ByVal as a Byte.
    ''' </summary>
    Public Declare Function DIALOGS_unpackPacket4 Lib "vbntsvc5.dll" (ByRef pDataBuf_0 As Byte, ByVal iDataBufSize As Integer, ByRef pReqBuf_0 As Byte, ByVal iReqLen As Integer, ByRef srcRoutingInfo_0 As Byte, ByVal utc_time As Long, ByRef packet_timeout As Integer, ByRef pTypSnr_0 As Byte, ByRef pNonce_0 As Byte) As Integer
    ''' <summary>The registry value as text; False and KeyVal empty when the key or value is not there.</summary>
    Public Function GetKeyValue(ByVal KeyRoot As Integer, ByVal KeyName As String, ByVal SubKeyRef As String, ByRef KeyVal As String) As Boolean
        ' KeyRoot is cast straight to RegistryHive, so a number that is not a hive makes
        ' OpenBaseKey throw; nothing in this function catches that. OpenSubKey opens the key
        ' read-only and returns Nothing when the key is missing.
        Dim k As RegistryKey = RegistryKey.OpenBaseKey(CType(KeyRoot, RegistryHive), RegistryView.Default).OpenSubKey(KeyName)
        ' The "" default covers a missing value name. CStr turns a non-string value into text, so
        ' a DWORD 5 becomes "5".
        KeyVal = If(k Is Nothing, "", CStr(k.GetValue(SubKeyRef, "")))
        ' The result depends only on the text, so a value that exists but holds an empty string
        ' also returns False and cannot be told apart from a missing one.
        Return KeyVal <> ""
    End Function

    '================================================================
    '#3  VaultSize
    Public ST4_MaxVaultSize As Long
    Public ST4_RemVaultSize As Long
    '================================================================
    Public NewVggNr As Integer         'new group name counter
    Public ackString As String         'ACM-ITT serial
    Public AckTaskNr As Integer
    Public AckDspNr As Integer
    Public xPath As String      'bin, c#, log, Dat ... path

    Public ExeVers As Single
    Public ExeBuildDate As Date
    Public xServObjFname As String
    Public xServObjFDate As String
    ''' <summary>
    ''' xServIPAddresses and xServIPCount are separate fields, so code that fills the array must set
    ''' the count to match.
    ''' </summary>
    Public xServIPAddresses() As String
    Public xServHostName As String
    Public xServIPCount As Integer
    Public xClnObjFName As String
    Public xClnObjFDate As String
    Public ITTDebugFlag As Boolean

    Public Err_count As Integer
    '#r113
    Public stbusrTN As String
    '- - - - - - - -
    Public sSvcPath As String
    Public AppStartPath As String
    '- - - - - - - -
    '==============================================================
    'der naechste Bereich ist fuer EventLog-Handling
    Public clEvent As EventLog
    Public ordef As OrderDefType
    Public AppName As String
    Public UseItgraDB As Boolean
    '\err18
    Public FBit As Boolean
#End Region

End Module
