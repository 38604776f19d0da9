''' <summary>
''' Shared client helpers: string and message-box constants, a message box wrapper, reading one INI
''' value through the Windows API, small number and text conversions, and a busy-wait pause. The
''' pause pair shares state: pause arms PauseTimer with TIMER_START and then polls it with
''' TIMER_DONE while pumping window messages, and PauseTimer keeps its start time in Static
''' variables between those calls.
''' </summary>
Friend Module INC_CLIENT
	
	Public Const sp_0 As String = ""
	Public Const sp_1 As String = " "
	Public Const hk_1 As String = "'"
	
	Public Const pkt_1 As String = "."
	Public Const dp_1 As String = ":"
	Public Const dp_2l As String = ": "
	
	Public Const tr_1 As String = "-"
	Public Const tr_3 As String = " - "
	
	Public Const kl_l As String = "("
	Public Const kl_r As String = ")"
	
	Public Const char_0 As String = "0"
	
	''' <summary>
	''' The numeric suffix of each alias is the value of its MsgBoxStyle member, so aliases can be
	''' combined with Or, e.g. mbs_4 Or mbs_32 is 36.
	''' </summary>
	Public Const mbs_3 As MsgBoxStyle = MsgBoxStyle.YesNoCancel
	Public Const mbs_4 As MsgBoxStyle = MsgBoxStyle.YesNo
	Public Const mbs_16 As MsgBoxStyle = MsgBoxStyle.Critical
	Public Const mbs_32 As MsgBoxStyle = MsgBoxStyle.Question
	Public Const mbs_48 As MsgBoxStyle = MsgBoxStyle.Exclamation
	Public Const mbs_64 As MsgBoxStyle = MsgBoxStyle.Information
	Public Const mbs_256 As MsgBoxStyle = MsgBoxStyle.DefaultButton2
	Public Const mbs_512 As MsgBoxStyle = MsgBoxStyle.DefaultButton3
	
	Public Const TIMER_START As Integer = 1
	Public Const TIMER_DONE As Integer = 2
	
	Public Function MsgBox1(ByVal s As String, ByVal x As MsgBoxStyle, Optional ByVal xcaption As String = "") As MsgBoxResult
		' Window messages are processed first so pending repaints finish before the modal box
		' blocks; an empty caption falls back to AppTitle of ELS_CLI_1.
		Application.DoEvents()
		If xcaption = "" Then
			MsgBox1 = MsgBox(s, x, ELS_CLI_1.AppTitle)
		Else
			MsgBox1 = MsgBox(s, x, xcaption)
		End If
	End Function
	
#Region "INI_DateiFunktionen"
	
	Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
	
	Function SearchIniString(ByVal Inifile As String, ByVal section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
		Dim a1, a2, b1, b2 As String
		Dim Zeichenzahl, Sz As Integer
		Dim Ergebnis As String
		a1 = section & vbNullChar
		a2 = SearchString & vbNullChar
		b1 = DefaultString & vbNullChar
		Sz = 256
		' The API copies into this preallocated 256-character buffer and returns how many
		' characters it wrote, so Mid keeps only the value; a longer value is cut to fit the
		' buffer.
		Ergebnis = New String(Chr(0), Sz)
		b2 = Inifile & vbNullChar
		Zeichenzahl = GetPrivateProfileString(a1, a2, b1, Ergebnis, Sz, b2)
		SearchIniString = Mid(Ergebnis, 1, Zeichenzahl)
		
	End Function
	
#End Region 
	
	Public Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
		' Pads with zeros and keeps the rightmost digits: str0(7, 4) is Right("00007", 4) =
		' "0007", while str0(12345, 4) gives "2345".
		str0 = Right(StringS("0", stellen) & x, stellen)
	End Function
	
	Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String
		
		If s2 = "" Then
			Format2 = s1
		Else
			Format2 = s1 & " (" & s2 & ")"
		End If
		
	End Function
	
	Public Function valI(ByVal v As String) As Integer
		' Val reads the leading number, so "12ab" gives 12; if CInt overflows, the error is
		' skipped and the result stays 0.
		On Error Resume Next
		valI = CInt(Val(v))
	End Function
	
	' valHexStrB and valHexStrI: the transponder type and serial number of the person import
	' (importCli553). Text that is not hex gives 0.
	Public Function valHexStrB(ByVal v As String) As Byte
		On Error Resume Next
		valHexStrB = CByte("&H" & v)
	End Function
	
	Public Function valHexStrI(ByVal v As String) As Integer
		On Error Resume Next
		' Eight digits above 7FFFFFFF give the negative Integer of the same bits.
		valHexStrI = Convert.ToInt32(v, 16)
	End Function
	
	Public Function minI(ByVal a As Integer, ByVal b As Integer) As Integer
		If a < b Then minI = a Else minI = b
	End Function
	
	Function StringS(ByVal c As String, ByVal count As Integer) As String
		StringS = New String(CChar(c), count)
	End Function
	
    Sub pause(ByVal msec As Integer)
        PauseTimer(msec, TIMER_START)
        Do While PauseTimer(0, TIMER_DONE) = False
            System.Windows.Forms.Application.DoEvents()
        Loop
		
	End Sub
	
	Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Static counts, toc As Integer
		Dim USec As Integer
		
		Select Case mode
			Case TIMER_START
				' Timer counts seconds since midnight, so times are kept in hundredths of a
				' second; pause(250) sets toc to 25.
				counts = CInt(DateAndTime.Timer * 100)
				toc = msec \ 10
	
			Case TIMER_DONE
				USec = CInt(DateAndTime.Timer * 100)
				' The wait ends once toc hundredths have passed, or when the current time is below
				' the start, which happens after Timer wraps at midnight.
				If (counts > USec) Or (USec - counts >= toc) Then
					toc = 0
					PauseTimer = True
				End If
		End Select
	End Function

End Module
