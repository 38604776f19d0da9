Option Strict On
Option Explicit On 

Imports System.Threading  'for thread.sleep in sub "Pause()"
Imports VB6=Microsoft.VisualBasic.Compatibility.VB6

Module FUNCTIONS

	Public Function CheckSql(ByVal s1 As String, Optional ByVal DoTrim As Boolean = True) As String
	
	Dim j As Integer
	Dim tmp As String
	
	If DoTrim Then tmp = Trim(s1) Else tmp = s1
	For j = 1 To Len(tmp)
		If Mid(tmp, j, 1) = "'" Then
			Mid(tmp, j, 1) = "´"
		End If
	Next 
	
	CheckSql = tmp
	
	End Function
	
Public Sub xSetFocus(ctrl As Control, Optional ByVal SetToVisible As Boolean = False)

On Error GoTo ErrHandler

If SetToVisible = True Then
   If ctrl.Visible = False Then ctrl.Visible = True
	If ctrl.Enabled = False Then ctrl.Enabled = True
End If

ctrl.Focus()
If ctrl.Equals(CType(ctrl, TextBox)) Then
	With CType(ctrl, TextBox)
	  If .SelectionLength = 0 Then
		  .SelectionStart = 0
		  .SelectionLength = Len(.Text)
	  End If
	End With
End If

ExitHere:
DoEvents()
Exit Sub

ErrHandler:
Resume ExitHere

End Sub

Public Sub DoEvents(Optional DoSleep1 as boolean= False)

If DoSleep1 = True Then thread.sleep(1) 'don't use just Sleep(1), cause its' ambigous with Audio.Sleep(1)

Application.DoEvents()

End Sub

Public Sub BeepZ()

Beep

End Sub

Public Function StringS(ByVal c As String, ByVal count As Integer) As String
    StringS = New String(CChar(c), count)
End Function

Public Function AddChr34(ByVal s As String) As String
    Dim s98 As String
    If s = "" Then
      AddChr34 = Chr(34) & Chr(34)
    Else
      s98 = Replace(s, Chr(34), "")
      AddChr34 = Chr(34) & s98 & Chr(34)
    End If
End Function

Public Function IntToPaddedString(ByVal v As Integer, ByVal stellen As Integer) As String

If stellen<1 Then stellen=1
Dim t as string
t = CStr(v)
If Len(t) >= stellen Then
  IntToPaddedString = t
  Exit Function
End If

IntToPaddedString = right(StringS("0", stellen) & t, stellen)

End Function

Public Function HexToPaddedString(ByVal x As Integer, ByVal stellen As Integer) As String

HexToPaddedString = right(StringS("0", stellen) & Hex$(x), stellen)

End Function

Public Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String

hex0 = HexToPaddedString(x, stellen)

End Function

Public Function valI(ByVal v As String) As Integer

On Error GoTo ErrHandler

valI = CInt(v)

ExitHere:
Exit Function

ErrHandler:
If v = "" Then
  Resume ExitHere
End If

Resume ExitHere
End Function

Public Function valHexStrI(ByVal v As String) As Integer

On Error GoTo ErrHandler

'due to 4byte unsigned have to cast to Int64
Dim vL as Int64
vL = CLng( "&H" & v)
If  vL > 2147483647 Then vL = CLng( Val("&H" & v) )

ExitHere:
On Error Resume Next

valHexStrI = CType(vL, Integer)

Exit Function

ErrHandler:
If v = "" Or v= "&H" Then 
   Resume ExitHere
End If

ShowMessage(using1S("Overflow in function valHexStrI(#)", v) , MsgBoxStyle.Exclamation, "DEBUG")  

Resume ExitHere
End Function

Public Function valHexStrB(ByVal v As String) As Byte

On Error GoTo ErrHandler

valHexStrB = CByte( "&H" & v)

ExitHere:
Exit Function

ErrHandler:
If v = "" Or v= "&H" Then 
   Resume ExitHere
End If

Resume ExitHere
End Function

Public Function ShowMessage(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult

DoEvents()
If xCaption = "" Then
  ShowMessage = MsgBox(xText, xType, "SolnoRio-IPConfig")
Else
  ShowMessage = MsgBox(xText, xType, xCaption)
End If
DoEvents()

End Function

Public Function using1I(ByVal u As String, ByVal p1 As Integer) As String
Dim s As String
Dim tmp As String
Dim t As String
Dim p12 As Integer
Dim j, k, p, i, le As Integer

s = u
p = InStr(1, u, "#", CompareMethod.Text)
le = 1
If p = 0 Then
	using1I = s
	Exit Function
End If

p12 = p + 1
For j = p12 To Len(u)
	k = InStr(j, u, "#", CompareMethod.Text)
	If k <> j Then Exit For
	le = le + 1
Next 

t = LTrim(str(p1))
j = Len(t)
If j > le Then
  i = j - le
  tmp = s
  s = Mid(tmp, 1, p - 1) & Microsoft.VisualBasic.Space(i) & Mid(tmp, p)
  le = j
End If

Mid(s, p, le) = Compatibility.VB6.Format(p1, StringS("@", le))

using1I = s

End Function

Public Function using1S(ByVal u As String, ByVal p1 As String) As String
Dim s As String
Dim tmp As String
Dim p12 As Integer
Dim j, k, p, i, le As Integer

s = u
p = InStr(1, u, "#", CompareMethod.Text)
le = 1
If p = 0 Then
	using1S = s
	Exit Function
End If

p12 = p + 1
For j = p12 To Len(u)
	k = InStr(j, u, "#", CompareMethod.Text)
	If k <> j Then Exit For
	le = le + 1
Next 

j = Len(p1)
If j > le Then
  i = j - le
  tmp = s
  s = Mid(tmp, 1, p - 1) & Microsoft.VisualBasic.Space(i) & Mid(tmp, p)
  le = j
End If

Mid(s, p, le) = p1

using1S = s

End Function

Public Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
Dim s As String, tmp As String
Dim j, p, p13, le, i, p23 As Integer
Dim p12, p123 As Integer
s = u
p = InStr(1, u, "#", CompareMethod.Text)
le = 1
If p = 0 Then
	using2S = s
	Exit Function
End If

p12 = p + 1
For j = p12 To Len(u)
	p13 = InStr(j, u, "#", CompareMethod.Text)
	If p13 <> j Then Exit For
	le = le + 1
Next 
If p13 < p + le Then p13 = 0
j = Len(p1)
If j > le Then
	i = j - le
	If p13 > 0 Then p13 = p13 + i
  tmp = s
	s = Mid(tmp, 1, p - 1) & Microsoft.VisualBasic.Space(i) & Mid(tmp, p)
	le = j
End If
Mid(s, p, le) = p1
p23 = p13
le = 1

If p23 < p Then
	using2S = s
	Exit Function
End If

p123 = p23 + 1
For j = p123 To Len(s)
	p13 = InStr(j, s, "#", CompareMethod.Text)
	If p13 <> j Then Exit For
	le = le + 1
Next 
j = Len(p2)
If j > le Then
	tmp = s
	s = Mid(tmp, 1, p23 - 1) & Microsoft.VisualBasic.Space(j - le) & Mid(tmp, p23)
	le = j
End If
Mid(s, p23, le) = p2

using2S = s

End Function

Public Function Format2(ByVal s1 As String, ByVal s2 As String) As String

If s2 = "" Then
	Format2 = s1
Else
	Format2 = using2S("# (#)", s1, s2)
End If
End Function

Public Function Hex2StringToString(ByVal h2 As String) As String
Dim s As String
Dim i As Integer
Dim l As Integer

Dim c As Byte

s = ""
l = Len(h2)
If l = 0 Then
	Hex2StringToString = ""
	Exit Function
End If
If l Mod 2 = 1 Then
	Hex2StringToString = h2
	Exit Function
End If
For i = 1 To l Step 2
	c = valHexStrB(Mid(h2, i, 2))
	s = s & Chr(c)
Next 

Hex2StringToString = s

End Function

Public Function Display_ErrMsg(ByVal ErrObj As ErrObject, ByVal xModule As String _
    , ByVal xFctName As String, Optional ByVal AdditionalInfo As String = "" _
    , Optional ByVal AskForContinue As Boolean = False) As Boolean

Dim ErrNr As Integer
Dim ErrDescription As String
Dim ErrSource As String
Dim ErrNrHexStr As String
Dim ErrText As String

ErrNr = ErrObj.Number()
ErrDescription = ErrObj.Description()
ErrSource = ErrObj.Source()

ErrNrHexStr = Hex(ErrNr)

If Len(ErrNrHexStr) > 4 Then
    If ErrNrHexStr = "80131500" Then
        If IsNumeric(ErrSource) Then ErrNr = valI(ErrSource)
        ErrNr = (ErrNr And &HFFFF) 'geht so noch nicht, da der Code aber komplett (u.a. auch in calling functions) auf SignedNR = <False> ist.
    ElseIf Left(ErrNrHexStr, 4) = "8004" Then  'schlampige Programme returnen SignedNr = True, also gibts hier ueberlauf
        ErrNr = (ErrNr And &HFFFF)
    End If
End If

'getestet wird der Absoluteerror von Visual-Basic. Vc-Errorcodes <&H10000 sind bei SignedErrorCode = True grösser als 0x8000FFFF.

ErrNrHexStr = Format2("0x" & Hex(ErrNr), CStr(ErrNr))

ErrText = xModule & ":" & xFctName
If AdditionalInfo <> "" Then
    ErrText = ErrText & "(" & AdditionalInfo & ")"
Else
    ErrText = ErrText & "()"
End If
ErrText = ErrText & vbNewLine & vbNewLine
ErrText = ErrText & using1S(LOAD_LG.LG(35), ErrNrHexStr) & vbNewLine
ErrText = ErrText & ErrDescription

If AskForContinue = False Then
    Call ShowMessage(ErrText, MsgBoxStyle.Exclamation)
Else
    ErrText = ErrText & vbNewLine & vbNewLine
    ErrText = ErrText & LOAD_LG.LG(47)  'continuing may be dangerous

    Display_ErrMsg = (ShowMessage(ErrText, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes)
End If

End Function

Public Sub Pause(ByVal msec As Integer)

Dim pStart As Integer = Get_TickCount(), t As Integer = pStart
PauseTimer(msec, 1)
Do While t >= pStart AndAlso t - pStart < msec
  DoEvents(true)
  t = Get_TickCount()
Loop

End Sub

Private lasttick As Integer
Private MyTimeout As Integer 

Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean

Dim akt As Integer

Select Case mode
Case 1
  lasttick = Get_TickCount()
  MyTimeout = msec
 
Case 2
  akt = Get_TickCount()
  If lasttick > akt OrElse akt - lasttick >= MyTimeout Then
    MyTimeout = 0
    Return True
  End If
End Select

End Function

Public Function Get_TickCount() As Integer
               'MC6code checks msec astec 32bit register B25 
    Return My.Computer.Clock.TickCount and &H3FFFFFFF   'so msec is always have to be below 1073.741.824   
End Function

Public Sub SaveFormSettings(ByVal f As Form)

If f.WindowState = FormWindowState.Normal Then
  Dim s as string
  s = f.Name & "_LeftP"
  SaveSetting("SolnoRio-IPConfig", "Settings", s, CStr(f.Left))
  s = f.Name & "_TopP"
  SaveSetting("SolnoRio-IPConfig", "Settings", s, CStr(f.Top))
  s = f.Name & "_WidthP"
  SaveSetting("SolnoRio-IPConfig", "Settings", s, CStr(f.Width))
  s = f.Name & "_HeightP"
  SaveSetting("SolnoRio-IPConfig", "Settings", s, CStr(f.Height))
End If

End Sub

Public Sub LoadFormSettings(ByVal f As Form)

Dim ss As String
Dim reslen As Integer

If f.StartPosition <> FormStartPosition.Manual Then f.StartPosition = FormStartPosition.Manual

ss = f.Name & "_HeightP"
reslen = valI(GetSetting("SolnoRio-IPConfig", "Settings", ss, "0"))
    
If reslen = 0 Then
  CenterForm(f)
End If
    
Dim rect as System.Drawing.Rectangle
rect = My.Computer.Screen.WorkingArea                    
 
ss = f.Name & "_HeightP"
reslen = valI(GetSetting("SolnoRio-IPConfig", "Settings", ss, CStr(f.Height)))
reslen = MaxI(reslen, 50)
reslen = MinI(reslen, rect.Height - 50)

Dim fw As Integer

ss = f.Name & "_WidthP"
fw = valI(GetSetting("SolnoRio-IPConfig", "Settings", ss, CStr(f.Width)))
fw = MaxI(fw, 50)
fw = MinI(fw, rect.Width - 50)

Dim st As Integer

ss = f.Name & "_LeftP"
st = valI(GetSetting("SolnoRio-IPConfig", "Settings", ss, CStr(f.Left)))
st = MaxI(st, 50)
st = MinI(st, rect.Width - fw - 50)

Dim sl As Integer

ss = f.Name & "_TopP"
sl = valI(GetSetting("SolnoRio-IPConfig", "Settings", ss, CStr(f.Top)))
sl = MaxI(sl, 50)
sl = MinI(sl, rect.Height - reslen - 50)

If f.FormBorderStyle = FormBorderStyle.Sizable Then
  f.SetBounds(st, sl, fw, reslen)
Else
	f.SetBounds(st, sl, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
End If

End Sub

Public Sub CenterForm(ByVal f As Form)

f.SetBounds((ScreenWidth() - f.Width) \ 2, (ScreenHeight() - f.Height) \ 2, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)

End Sub

Public Function ScreenWidth() As Integer

ScreenWidth = Screen.PrimaryScreen.Bounds.Width

End Function

Public Function ScreenHeight() As Integer

ScreenHeight = Screen.PrimaryScreen.Bounds.Height

End Function

Public Function MaxI(ByVal a As Integer, ByVal b As Integer) As Integer

If a > b Then MaxI = a Else MaxI = b

End Function

Public Function MinI(ByVal a As Integer, ByVal b As Integer) As Integer

If a < b Then MinI = a Else MinI = b

End Function

End Module
