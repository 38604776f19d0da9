' Collects constants shared by the program, plus a thin wrapper around one HLIFCT4 SQL call object
' that is created only when first needed. wsqlexec creates that object on its first call and
' switches it to ODBC mode, while wsqlgetfield and wsqllasterror only forward to it, so wsqlexec
' must run before either of them. The rest are Win32 declarations, cursor statements, message box
' styles and text fragments.
Option Strict Off
Option Explicit On
Module CONSTS
	
	'0 -> User sets the value.
	'1 -> Unloaded by pressing the Cancel button or calling the MainForm unload method.
	'2 -> Unloaded by pressing the OK button.
	'3 -> Unloaded in response to the Windows or Control menu Close command, the Task List End command, or the Close method.
	'4 -> Set while the form is loading.
	Public Enum UnloadModeEnum
		ulUser = 0
		ulCancel = 1
		ulOk = 2
		ulUnload = 3
		ulLoading = 4
	End Enum
	
	''' <summary>
	''' FindWindow returns zero when no top-level window matches the class or title given.
	''' </summary>
	Public Declare Function FindWindow Lib "user32"  Alias "FindWindowA"(ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
	''' <summary>
	''' The caller must fill lpReturnedString with at least nSize characters beforehand; the return
	''' value is the number of characters copied into it.
	''' </summary>
	Public Declare Function GetPrivateProfileString Lib "kernel32"  Alias "GetPrivateProfileStringA"(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
	
	Public Const DEBUGstr As String = "DEBUG" 'only for VB-IDE Forms -> No Translation
	
	'SQL - Cursor
	Public Const WSQL_C1 As Integer = 1
	''' <summary>
	''' Each cursor is declared over the prepared statement with the same number, C1 over S1 and C2
	''' over S2, and MAX_CURSORS is the higher number, 2.
	''' </summary>
	Public Const WSQL_C1_DECL As String = "DECLARE C1 CURSOR FOR S1"
	Public Const WSQL_C1_OPEN As String = "OPEN C1"
	Public Const WSQL_C1_CLOSE As String = "CLOSE C1"
	Public Const WSQL_C1_DROP As String = "DROP STATEMENT S1"
	Public Const WSQL_C2 As Integer = 2
	Public Const WSQL_C2_DECL As String = "DECLARE C2 CURSOR FOR S2"
	Public Const WSQL_C2_OPEN As String = "OPEN C2"
	Public Const WSQL_C2_CLOSE As String = "CLOSE C2"
	Public Const WSQL_C2_DROP As String = "DROP STATEMENT S2"
	Public Const MAX_CURSORS As Long = WSQL_C2
	
	Public Const DB_SERV0 As String = "source"
	Public Const DB_SERV1 As String = "dest"
	Public Const xCON As String = "Con"
	
	' wsqlcalt.dll (the Watcom HLI) is hli2odbc4.HLIFCT4 in ODBC mode.
	Private wsqlcalt As hli2odbc4.HLIFCT4
	Public Function wsqlexec(ByVal cmd As String) As Integer
		' The object is created once and kept in the private field, so all three wrappers work on
		' the same instance.
		If wsqlcalt Is Nothing Then
			wsqlcalt = New hli2odbc4.HLIFCT4
			wsqlcalt.Set_ODBC_Mode(True, False, False)
		End If
		Return wsqlcalt.wsqlexec(cmd)
	End Function
	Public Function wsqlgetfield(ByVal cur As String, ByVal i As Integer, ByRef ind As Short, ByRef buf As String, ByVal l As Integer) As Integer
		' ind and buf are ByRef so values written by the call reach the caller; calling this
		' before wsqlexec would use a field that is still Nothing.
		Return wsqlcalt.wsqlgetfield(cur, i, ind, buf, l)
	End Function
	Public Function wsqllasterror(ByRef buf As String, ByVal i As Integer) As Integer
		Return wsqlcalt.wsqllasterror(buf, i)
	End Function
	
	Public Const NOTEPAD_EXE As String = "NOTEPAD.EXE"
	
	''' <summary>
	''' Each suffix is the numeric value of its style flag; flags combine with Or, so mbs_4 Or
	''' mbs_32 gives 36, Yes/No buttons with a question icon.
	''' </summary>
	Public Const mbs_3 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.YesNoCancel
	Public Const mbs_4 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.YesNo
	Public Const mbs_16 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.Critical
	Public Const mbs_32 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.Question
	Public Const mbs_48 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.Exclamation
	Public Const mbs_64 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.Information
	Public Const mbs_256 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.DefaultButton2
	Public Const mbs_512 As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.DefaultButton3
	
	Public Const sp_0 As String = ""
	Public Const sp_1 As String = " "
	Public Const tr_1 As String = "-"
	Public Const ko_1 As String = ","
	Public Const ko_2l As String = ", "
	Public Const pkt_1 As String = "."
	Public Const tr_3 As String = " - "
	Public Const dp_2r As String = " :"
	Public Const dp_2l As String = ": "
	Public Const kl_l As String = "("
	Public Const kl_r As String = ")"
	Public Const bs_1 As String = "\"
	
	Public Const char_0 As String = "0"
	Public Const char_1 As String = "1"
	Public Const char_255 As String = "255"
	
End Module
