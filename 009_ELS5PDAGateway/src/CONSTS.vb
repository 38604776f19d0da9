''' <summary>
''' Shared constants: settings section names, short separator strings, two timer state codes and
''' MsgBoxStyle aliases. It also declares kernel32 functions for reading and writing INI-style
''' profile entries and for reading the millisecond tick count. The module holds no state.
''' </summary>
Module CONSTS
    Public Const XSETTINGS As String = "Settings"
    Public Const PDA_SETTINGS As String = "PDA_Settings"
    Public Const DEBUGstr As String = "DEBUG"
    Public Const sp_0 As String = ""
    Public Const sp_1 As String = " "
    Public Const bsl_1 As String = "\"
    Public Const dp_2l As String = ": "
    Public Const tr_3 As String = " - "
    Public Const char_0 As String = "0"
    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2
    ''' <summary>
    ''' Each mbs_ suffix is the numeric value of the MsgBoxStyle member it names; Exclamation is 48,
    ''' for example.
    ''' </summary>
    Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
    Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
    Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
    Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
    Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
    Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
    Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2
    Public Const mbs_512 As MsgBoxStyle = MsgBoxStyle.DefaultButton3
    ''' <summary>
    ''' ANSI variant: the caller passes a pre-sized lpReturnedString buffer and gets back the number
    ''' of characters copied into it.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
        (ByVal lpApplicationName As String, _
         ByVal lpKeyName As String, _
         ByVal lpDefault As String, _
         ByVal lpReturnedString As String, _
         ByVal nSize As Integer, _
         ByVal lpFileNameAs As String) _
        As Integer
    Public Declare Sub WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
        (ByVal lpApplicationName As String, _
         ByVal lpKeyName As String, _
         ByVal lpString As String, _
         ByVal lpFileName As String)
    Public Declare Function GetTickCount Lib "kernel32" () As Integer

End Module
