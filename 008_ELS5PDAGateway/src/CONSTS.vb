' Declares the ANSI kernel32 functions for reading and writing INI files and for the tick count,
' plus shared constants. ELSPDA calls these functions and uses the Settings and PDA_Settings names
' defined here as section names in els5.ini.
Option Strict Off
Option Explicit On

Module CONSTS
    ' Definitionen fuer API-Aufrufe

    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileNameAs As String) As Int32
    ''' <summary>
    ''' Declared as a Sub, so the API's success flag is dropped and callers never see whether the
    ''' write happened.
    ''' </summary>
    Declare Sub WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String)


    ''' <summary>
    ''' Gives milliseconds since system start. Held in an Int32, it turns negative after about 24.8
    ''' days and wraps after about 49.7 days.
    ''' </summary>
    Declare Function GetTickCount Lib "kernel32" () As Int32

    Public Const XSETTINGS As String = "Settings"
    Public Const PDA_SETTINGS As String = "PDA_Settings"

    Public Const DEBUGstr As String = "DEBUG"

    Public Const sp_0 As String = ""
    Public Const sp_1 As String = " "
    Public Const bsl_1 As String = "\"
    Public Const dp_2l As String = ": "

    Public Const tr_3 As String = " - "

    Public Const char_0 As String = "0"

    Public Const TIMER_START As Int32 = 1
    Public Const TIMER_DONE As Int32 = 2


    ' Flag Definitions
    Public Const mbs_3 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public Const mbs_4 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const mbs_16 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.Critical
    Public Const mbs_32 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.Question
    Public Const mbs_48 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const mbs_64 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.Information
    Public Const mbs_256 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.DefaultButton2
    Public Const mbs_512 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.DefaultButton3

End Module
