' Shared constants for the UDP forms: string fragments, settings section names, aliases for
' message box styles, two timer state codes, and kernel32 declarations for reading and writing INI
' values and for reading the system tick count in milliseconds.
Option Strict On
Option Explicit On

Namespace UDPListener
Module CONSTS

    Public Const XSETTINGS$ = "Settings"
    Public Const DEBUGstr$ = "DEBUG"

    Public Const sp_0$ = ""
    Public Const sp_1$ = " "
    Public Const bsl_1$ = "\"

    Public Const dp_2l$ = ": "

    Public Const tr_3$ = " - "

    Public Const char_0$ = "0"

    ''' <summary>
    ''' Calls the ANSI variant, so the caller must pass a string already padded to nSize characters
    ''' as the buffer; the return value is the number of characters copied into it.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
        (ByVal lpApplicationName As String, ByVal lpKeyName As String, _
        ByVal lpDefault As String, ByVal lpReturnedString As String, _
        ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer

    Public Declare Sub WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
        ByVal lpApplicationName As String, ByVal lpKeyName As String, _
        ByVal lpString As String, ByVal lpFileName As String)

    ''' <summary>
    ''' The count is a signed Integer that wraps, which is why the forms' wait loops stop waiting
    ''' when the start tick is greater than the current tick.
    ''' </summary>
    Public Declare Function GetTickCount Lib "kernel32" () As Integer

    'MsgBox-Styles
    Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
    Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
    Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
    Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2
    Public Const mbs_512 As MsgBoxStyle = MsgBoxStyle.DefaultButton3


    'Timer
    Public Const TIMER_START% = 1
    Public Const TIMER_DONE% = 2

End Module
End Namespace
