Option Strict On
Option Explicit On 

Module DOMCOM1

Public domcom as dalvobex.domcom

Public xComm1 as skwcomm4.xcomm
Public xSock1 as sylevio.Xsock

Public IsRS232IPConfig As Boolean

Private LastIP As String = ""
Private LastPort As String = ""

Public Function NetworkIpv4Cards(ByVal PCName As String, ByVal SearchForIP As String, ByRef IPfoundIdx As Integer) As String()

Dim Get_RemoteIP  As New IP_FCT
Dim RIp(3)  As String
Dim i As Integer
Dim NetworkIpCount As Integer = -1
IPfoundIdx = -1

For i = 0 To 3
  RIp(i) = Get_RemoteIP.Get_RemoteIP(PCName,i)
  If RIp(i) = "" Then Exit For  
  If rIp(i) = SearchForIP Then IPfoundIdx = i  
  NetworkIpCount = i
Next   

Get_RemoteIP = Nothing

ReDim Preserve RIp(NetworkIpCount)
NetworkIpv4Cards = RIp
  
End Function

Dim DC_Busy As Boolean  'new183

Public Sub CloseComm(ByVal xcomm As skwcomm4.xcomm)

On Error GoTo ErrHandler

If xcomm.PortOpen = False Then Return

xcomm.PortOpen = False

ExitHere:
Exit Sub

ErrHandler:
Display_ErrMsg(Err, "DOMCOM1", "CloseComm")
Resume ExitHere
End Sub

Public Sub CloseSock(ByVal xsock As sylevio.xsock, Optional ByVal Do_Events As Boolean = True)

On Error GoTo ErrHandler

If Do_Events = True Then DoEvents
If xsock.PortOpen = False Then Return

xsock.PortOpen = False

ExitHere:
Exit Sub

ErrHandler:
Display_ErrMsg(Err, "DOMCOM1", "CloseSock")
Resume ExitHere
End Sub


Private Function Build_SendDeviceDesc(ByVal DeviceTyp As String, ByVal DeviceSNumber As String, ByVal DeviceDesc As String) As String

Dim devt As String
Dim dev2typsn As String


  devt = FUNCTIONS.using2S("#.#", DeviceTyp, DeviceSNumber)
  dev2typsn = FUNCTIONS.using2S(LOAD_LG.LG(38), Trim(DeviceDesc), devt) & vbCrLf & vbCrLf

Build_SendDeviceDesc = dev2typsn

End Function

Public Function Send_DomCom(ByVal xIP As String, ByVal xPort As String, ByVal DeviceTyp As String _
, ByVal DeviceSNumber As String, ByVal DeviceDesc As String _
, ByVal cmd2 As String, ByRef retinfo As String) As Boolean

If DC_Busy Then
  retinfo = "<Send_DomCom() already in use.!>"
  Return False
End If

DC_Busy = True

On Error GoTo ErrHandler

Send_DomCom = Send_DomComX(xIP, xPort, DeviceTyp, DeviceSNumber, DeviceDesc, cmd2, retinfo)

ExitHere:
DC_Busy = false
Exit Function

ErrHandler:
Display_ErrMsg(Err, "DOMCOM1", "Send_DomCom", DeviceDesc)
retinfo = ""
Resume ExitHere
End Function

Public Function Send_DomComX(ByVal xIP As String, ByVal xPort As String, ByVal DeviceTyp As String _
, ByVal DeviceSNr As String, ByVal DeviceDesc As String _
, ByVal cmd2 As String, ByRef retinfo As String) As Boolean

Dim retcode As Integer
Dim retinf As String
Dim cmd As String
Dim timeout As Integer = 600
Dim RS232wait As Boolean
Dim IsPingWait As Boolean
Dim exe_onerror As Boolean
Dim tmpRetCode As Integer

retinfo = ""
retinf = ""

Dim IsNetS2 As Boolean  'new476
Dim WithBeeps As Boolean  'new600

IsNetS2 = (xIP <> "")

If Len(cmd2) >= 2 Then   '2km*2
  cmd = Mid(cmd2, 1, 1)
  If Mid(cmd2, 2, 1) = "8" Then cmd = Chr(Asc(cmd) Or &H80)
Else
  cmd = cmd2
End If

RS232wait = (Mid(cmd2, 2, 1) = "_")
If RS232wait = True Then   'event specific timout for DomCom Send_Command()
   if  cmd2  = "I_"  Then  ' Init: internal pause for 500 cyles
     timeout = 4000
   Elseif  IsNetS2  Then
     timeout = 500   '2. <send_12> returns ack_ok, longer timeout nec. otherwise real error occurs ...
   Else
     timeout = 1000
   End If
End If

'set the socket address and port, but don't open
If IsNetS2 Then
  If xIP <> LastIP Or xPort <> LastPort Then
    CloseSock(xSock1)
    xSock1.Settings = xIP
    xSock1.CommPort = valI(xPort)
    LastIP = xIP
    LastPort = xPort
  End If
End If

Dim DevTyp As Byte
Dim DevSNumber As Integer
Dim Devbtyp As Integer = -1
Dim SelectBank As Integer
Dim IgnoreLong As Boolean
Dim SerialNr_Pos3 As Boolean
Dim IsDTcommand As Boolean
Dim OpenCommStay  As Boolean

DevTyp = valHexStrB(DeviceTyp)

DevSNumber = valHexStrI(DeviceSNr)

retcode = domcom.Send_Command(DevTyp, DevSNumber, cmd, Devbtyp, SelectBank _
, timeout, tmpRetCode, IgnoreLong, SerialNr_Pos3 _
, IsDTcommand, IsNetS2, OpenCommStay, retinf)


Select Case retcode
Case -10  'comm port open failed
  If Len(retinf) = 3 Then
    retinfo = using1S(LOAD_LG.LG(35), retinf) 'ErrNr (no=&H#) 
  Else
    retinfo = retinf
  End If
Case -9
  retinfo = "domcom.xComm not initialized.!"
Case -8
  'serial nr. not found
  retinfo = LOAD_LG.LG(39)
  If retinf <> "" Then retinfo = retinfo & vbNewLine & vbNewLine & "(" & retinf & ")"
Case -6
  'no answer (ws2comm.OpenComWriteReadData returned false)
  If isNetS2 Then
      retinfo = using2S(LOAD_LG.LG(40), xIP, xPort) 'ws200 - Ack_OK
  Else
    retinfo = using1I(LOAD_LG.LG(41), xComm1.CommPort)   'comPort.
  End If
  If retinf <> "" Then retinfo = retinfo & vbNewLine & vbNewLine & retinf
Case -5
  If cmd = "V" Then 'disable display if version
    Exit Function
  ElseIf exe_onerror = True Then 'commmand has internal response checking
    retinfo = LOAD_LG.LG(42)
  Else
    retinfo = LOAD_LG.LG(43) 'read back error
    If retinf <> "" Then retinfo = retinfo & vbNewLine & vbNewLine & "(" & retinf & ")"
  End If
Case -1
  retinfo = using1S("INTERNER FEHLER: Kommando: # wurde in 'DOMCOM' nicht gefunden.!", cmd2)
  If retinf <> "" Then retinfo = retinfo & vbNewLine & vbNewLine & "(" & retinf & ")"
Case 2  'z.B.Rueckkanal für Pseudobank included_before_Send ...
  retinfo = LOAD_LG.LG(44) & vbCrLf  'opcode: not available for selected devicetypnr in your application version.
  retinfo = retinfo & "(" & LOAD_LG.LG(45) & ")" 
Case -4  'UNKNOWN_DEVICE
Case 0 'NO_ERROR: Operation OK.
Case Else  'domcom doesn't know ReturnCode
  retinfo = "Unknown ReturnCode: " & retcode & " received from domcom.Send_Command()."
End Select

'retinfo contains now an error message, or nothing if all ok
If retinfo <> "" Then
  If IsPingWait = True AndAlso IsNetS2 = False Then
    CloseComm(xComm1)
  End If
  Call FUNCTIONS.ShowMessage(Build_SendDeviceDesc(DeviceTyp, DeviceSNr, DeviceDesc) & retinfo, vbExclamation, LOAD_LG.LG(46))
ElseIf RS232wait = True Then
  retinfo = retinf
  WithBeeps = (cmd2 <> "U_")
  If retcode <> 0 Then  'loaded
     if WithBeeps Then FUNCTIONS.BeepZ()
  End If
  Send_DomComX = CBool(RetCode = 0)
Else
  Send_DomComX = True
End If

Exit Function

End Function

End Module
