' Holds the shared communication objects and counters for device links over a serial port, two
' socket libraries, USB and a radio stick, together with helpers that use them. DC_Initialize
' fills the DlgMF table from a tab-separated file in the application folder.
' Build_Online_AA_Config packs a TReq configuration into one fixed-length hex string of 104 bytes.
' The Close routines shut a link down and show errors only in debug mode. Write_SecretKey and
' THK_SetAES128Key prepare buffers in the shared dalvobex object, and Write_SecretKey then sends
' them through Send_DomCom.
Imports els5.ELS_5
Imports els5.ELS5_FCT
Imports skwcomm4
Imports sylevio
Imports skwsock5
Imports dalvobex
Imports domcom5e
Imports DOMHID

Partial Module DOMCOM1           'Inhalt:
    '   DC_Initialize            ond
    '   Communication routines
    '   CloseComm                 old
    '   CloseSock4                old
    '   CloseSock5                Standard ELS
    '   Write_SecretKey           old
    '   Set_IPProtocol4           old
    '   THK_SetAES128Key          NEW Standard ELS
    '   PRO_SetAES128Key          NEW Standard ELS

    Public Const MAX_TIMEOUT1 As Integer = 400
    Const MAX_TIMEOUT2 As Integer = 600
    Const MAX_TIMEOUT2_L1 As Integer = 4000
    Const MAX_TIMEOUT2_L2 As Integer = 30000
    Const MAX_TIMEOUT1_RETRY As Integer = 3
    Const MAX_TIMEOUT2_RETRY As Integer = 3
    Const MAX_TIMEOUT2x_RETRY As Integer = 3
    Const MAX_STATUS1_RETRY As Integer = 7
    Const MAX_AUSWERT1_RETRY As Integer = 3
    Const MAX_AUSWERT2_RETRY As Integer = 3
    Public Const MAX_WAITDATA As Integer = 1000

    Public xxCOM(3) As Integer
    Public LastIP As String = ""
    Public LastPort As String = ""
    Public RF_OnlineChannel As Integer = 2

    ''' <summary>
    ''' Shared library instances used by the routines below: Write_SecretKey and THK_SetAES128Key
    ''' work on dalvobex, and Set_IPProtocol4 changes the protocol of xsock4.
    ''' </summary>
    Public dalvobex As Global.dalvobex.domcom
    Public xcomm1 As skwcomm4.xcomm
    Public xsock4 As sylevio.xsock
    Public xsock5 As skwsock5.xsock

    Public WithEvents domcom5e As Global.domcom5e.domcom
    Public xBroadcastData As RFSTICK2.BroadcastDataType

    Public AddTimeout2 As Integer
    Public IP_CloseCounter As Integer
    Public USB_CloseCounter As Integer
    Public IRDongle1, IRDongle2 As Integer
    'Variablen für das Event DomCom5_ReceivedData
    Public DC_CancelRequest As Boolean
    Public DC_Busy As Boolean
    Public ModemProgIsActive As Boolean
    Public IPDeviceIncluded As Boolean
    Public RoutingAlreadySet As Boolean
    ''' <summary>
    ''' CloseUSB treats mFindDev being Nothing as "no USB link open" and then leaves mDevComm alone.
    ''' </summary>
    Private mDevComm As DeviceComm = Nothing
    Private mFindDev As FindDevices = Nothing
    Private PRO_AESKey32 As String = ""
    Public LastDCReturnCode As Integer      '--> Rückgabe der Funktion Send_DomCom
    Public VERSION_CHECK As Boolean
    Private LastRFTickCount4 As Integer

    ''' <summary>
    ''' 256 rows by 3 columns, filled by DC_Initialize: column 0 holds the first file field, column
    ''' 1 the second field and column 2 the description. The row is the last two hex digits of the
    ''' second field. Rows with no matching line stay Nothing.
    ''' </summary>
    Private DlgMF(255, 2) As String

    ''' <summary>
    ''' If DlgMF.dat does not exist, nothing is read and the table keeps whatever it held before.
    ''' </summary>
    Public Sub DC_Initialize()
        Const xMethod As String = "DC_Initialize"
        Dim p1, t() As String

        p1 = AppDir & ("DlgMF.dat")
        If FileExists(p1, False) Then
            Dim f_no As Integer
            Dim AddrInt As Integer
            Dim Addr8 As String
            Dim text3 As String
            t = {"", "", ""}

            Try
                f_no = FreeFile()
                FileOpen(f_no, p1, OpenMode.Input)

                While Not EOF(f_no)
                    ' Split is limited to 3 parts, so tabs inside the description stay in the
                    ' third field. A line with fewer than three fields only beeps and is skipped.
                    t = Split(LineInput(f_no), vbTab, 3, CompareMethod.Text)
                    If t.Length = 3 Then
                        Addr8 = t(0)
                        ' Only the last two characters of the second field select the row. For
                        ' example "0A1F" gives "1F", which is row 31. When two lines end in the
                        ' same two digits, the later line overwrites the earlier one.
                        AddrInt = valHexStrI(Right(t(1), 2))
                        text3 = t(2)
                        DlgMF(AddrInt, 0) = Addr8
                        DlgMF(AddrInt, 1) = t(1)
                        ' An empty description is replaced by a placeholder, so rows that were
                        ' loaded never hold an empty column 2.
                        If text3 = "" Then text3 = "<No command description available>"
                        DlgMF(AddrInt, 2) = text3
                    Else
                        Beep()
                    End If
                End While
            Catch ex As Exception

            End Try
            ' Closing has its own Try so that it still runs after an exception has cut the read
            ' loop short. The lines read before the exception stay in the table.
            Try
                FileClose(f_no)
            Catch ex As Exception
                Beep()
            End Try
        End If

        Return

    End Sub

    ''' <summary>
    ''' Maps an error code given as hex text to its symbolic name by exact string comparison. Codes
    ''' containing XX are compared as literal text like every other Case. Several codes share one
    ''' name, and an unmatched code gives "&lt;Unknown STK_ERROR.!&gt;". With DoEnclose the name is
    ''' wrapped, so "20000006" returns "(STK_ERROR_TIMEOUT)".
    ''' </summary>
    Function STKCom_Error(ByVal HexErrNr8 As String, Optional ByVal DoEnclose As Boolean = True) As String
        Const xMethod As String = "STKCom_Error"
        Dim ErrNrStr As String
        Dim ErrText As String

        Select Case HexErrNr8
            Case "80"
                ErrText = "WaitForSingleObject returned <WAIT_ABANDONED>"
            Case "20000001"
                ErrText = "STK_ERROR_NOT_INITIALIZED"
            Case "20000002"
                ErrText = "STK_ERROR_ALREADY_INITIALIZED"
            Case "20000003"
                ErrText = "STK_ERROR_VCP_NOT_OPENED"
            Case "20000004"
                ErrText = "STK_ERROR_BAD_LENGTH"
            Case "20000005"
                ErrText = "STK_ERROR_WAIT_ABANDONED"
            Case "20000006"
                ErrText = "STK_ERROR_TIMEOUT"
            Case "20000007"
                ErrText = "STK_ERROR_CANNOT_OPEN_TRACEFILE"
            Case "20000008"
                ErrText = "STK_ERROR_RECEIVE_NOT_ACTIVE"
            Case "20000009"
                ErrText = "STK_ERROR_WRONG_DATA_RECEIVED"
            Case "2000000A"
                ErrText = "STK_ERROR_PHY_ACK_TIMEOUT"
            Case "2000004A"
                ErrText = "STK_ERROR_PHY_ACK_TIMEOUT"
            Case "2000000B"
                ErrText = "STK_ERROR_RECEIVE_TIMEOUT"
            Case "2000E00B"
                ErrText = "STK_ERROR_PHY_ACK_TIMEOUT_X"
            Case "2000000C"
                ErrText = "STK_ERROR_PHY_NACK_RECEIVED"
            Case "2000000D"
                ErrText = "STK_ERROR_RECEIVE_ACTIVE"
            Case "2000000E"
                ErrText = "STK_ERROR_RECEIVE_NOT_SET"
            Case "2000000F"
                ErrText = "STK_ERROR_RECEIVE_THREAD2_ERROR"
            Case "2000E01D"
                ErrText = "STK_ERROR_RECEIVE_ACTIVE"
            Case "3000101E"
                ErrText = "STK_ERROR_WRONG_DATA_RECEIVED"
            Case "2000A006"
                ErrText = "STK_ERROR_PHY_ACK_TIMEOUT"
            Case "2000D0XX", "2000E0XX"
                ErrText = "STK_ERROR_PHY_ACK_TIMEOUT"
            Case "3000FFXX"
                ErrText = "STK_ERROR_WRONG_PHY_ACK_DATA_RECEIVED"
            Case "300010XX"
                ErrText = "STK_ERROR_WRONG_DATA_RECEIVED"
            Case Else
                ErrText = "<Unknown STK_ERROR.!>"
        End Select
        If DoEnclose Then
            STKCom_Error = "(" & ErrText & ")"
        Else
            STKCom_Error = ErrText
        End If

    End Function
    ''' <summary>
    ''' Layout in bytes: update 1, disable 1, MAC 6, five 4-byte address fields, name 64, then three
    ''' 4-byte check times. That gives 1+1+6+20+64+12 = 104, which is 208 hex digits. Any field that
    ''' comes out longer or shorter than its width breaks the total and raises error 10003 at the
    ''' end.
    ''' </summary>
    Public Function Build_Online_AA_Config(ByVal TRequest As CONSTS.TReq) As String
        Const xMethod As String = "Build_Online_AA_Config"
        Dim MAC_Str As String

        MAC_Str = TRequest.T02_Config.C02_MAC_17
        ' Nothing is turned into "" first, so only the length rule can reject the MAC. Accepted
        ' lengths are 0, 12 and 17.
        If MAC_Str Is Nothing Then
            MAC_Str = ""
        End If
        If MAC_Str Is Nothing OrElse Not (MAC_Str.Length = 0 Or MAC_Str.Length = 12 Or MAC_Str.Length = 17) Then
            Err.Raise(10003, , "Valid data length for TRequest.T02_Config.C02_MAC_17 is 0, 12 or 17 and not " & MAC_Str.Length)
        End If
        Dim Mac_Str2 As String
        Select Case MAC_Str.Length
            Case 0
                ' An empty MAC is sent as twelve zeros.
                Mac_Str2 = "000000000000"
            Case 12
                ' The 12-character form is copied unchanged and is not checked for hex digits.
                Mac_Str2 = MAC_Str
            Case Else
                ' The 17-character form takes two characters at positions 1, 4, 7, 10, 13 and 16,
                ' so "00:1A:2B:3C:4D:5E" becomes "001A2B3C4D5E". The separator characters are
                ' never examined. The joined result must then parse as hex.
                Mac_Str2 = Mid(MAC_Str, 1, 2) & Mid(MAC_Str, 4, 2) & Mid(MAC_Str, 7, 2) _
                         & Mid(MAC_Str, 10, 2) & Mid(MAC_Str, 13, 2) & Mid(MAC_Str, 16, 2)
                If Not IsNumeric("&H" & Mac_Str2) Then Err.Raise(10003, , "Invalid data for TRequest.T02_Config.C02_MAC_17 (" & MAC_Str & ")")
        End Select

        ' MAC_Str is reused here to hold the name. Nothing becomes "", and anything longer than 64
        ' characters raises error 10003.
        MAC_Str = TRequest.T02_Config.C08_SL_NAME_64
        If MAC_Str Is Nothing Then
            MAC_Str = ""
        End If
        If MAC_Str.Length <= 64 Then
        Else
            Err.Raise(10003, , "Valid data length for TRequest.T02_Config.C10_SL_NAME_64 is max. 64 and not " & MAC_Str.Length)
        End If
        ' The name is padded with Chr(0) to exactly 64 characters before it is converted to hex,
        ' which keeps the name field at a fixed size.
        Do While MAC_Str.Length < 64
            MAC_Str += Chr(0)
        Loop
        Dim SL_Name64 As String = MIFARE1.ByteArrayToHexAscii(MIFARE1.StringToByteArray(MAC_Str), False)

        Dim SendStr, RetrStr As String
        With TRequest.T02_Config
            SendStr = hex0(TRequest.T01_Update, 2)
            SendStr &= hex0(.C01_Disable, 2)
            SendStr &= Mac_Str2
            SendStr &= hex0(.C03_Dev_IP, 8)
            SendStr &= hex0(.C04_Dev_SNM, 8)
            SendStr &= hex0(.C05_Dev_Gateway, 8)
            SendStr &= hex0(.C06_DNS_IP, 8)
            SendStr &= hex0(.C07_SL_IP, 8)
            SendStr &= SL_Name64
            SendStr &= MIFARE1.hex0LoHi(.C09_ARP_CheckTime, 8)
            SendStr &= MIFARE1.hex0LoHi(.C10_DHCP_CheckTime, 8)
            SendStr &= MIFARE1.hex0LoHi(.C11_DNS_CheckTime, 8)
            RetrStr = SendStr
            ' The byte count is half the string length. The normal 208 characters give 104, which
            ' is &H68 and passes the check.
            Dim SendLen As Byte = CByte((RetrStr.Length \ 2) And &HFF)
            If SendLen = &H68 Then
            Else
                Err.Raise(10003, , "Valid data length for BUILD_ONLINE_AA_CONFIG is 104 and not " & SendLen.ToString)
            End If
        End With

        Return RetrStr

    End Function
    ''' <summary>
    ''' Drops the USB monitoring objects. If mDevComm.Close raises, the handler resumes at Merke, so
    ''' both references stay set. Errors are shown only when DO_DEBUGMODE is on.
    ''' </summary>
    Public Sub CloseUSB()
        'Close the USB - Monitoring
        On Error GoTo ErrorHandler
        If (mFindDev Is Nothing) Then Exit Sub
        If (Not mDevComm Is Nothing) Then
            mDevComm.Close()
            mDevComm = Nothing
        End If
        mFindDev = Nothing
Merke:
        Exit Sub 'And Resume Merke

ErrorHandler:
        If DO_DEBUGMODE Then
            Display_ErrMsg(Err, "DOMCOM1", "CloseUSB", "", False)
        End If
        Resume Merke
    End Sub
    ''' <summary>
    ''' Closes the serial port only if it exists and is open. Any error is swallowed, and shown only
    ''' in debug mode.
    ''' </summary>
    Public Sub CloseComm(ByVal xcomm As skwcomm4.xcomm)
        'Close the communication
        Const xMethod As String = "CloseComm"

        On Error GoTo ErrorHandler
        If (xcomm Is Nothing) Then Exit Sub
        If (Not xcomm.PortOpen) Then Exit Sub
        xcomm.PortOpen = False
Merke:
        Exit Sub 'And Resume Merke

ErrorHandler:

        If DO_DEBUGMODE Then
            Display_ErrMsg(Err, "DOMCOM1", "CloseComm", "", False)
        End If

        Resume Merke

    End Sub
    ''' <summary>
    ''' DoEvents(False) runs before the Nothing check, so it is called even when xsock is Nothing.
    ''' Pass Do_Events = False to skip it.
    ''' </summary>
    Public Sub CloseSock4(ByVal xsock As sylevio.xsock, Optional ByVal Do_Events As Boolean = True)
        'Close the xSocket
        On Error GoTo ErrorHandler
        If Do_Events Then DoEvents(False)
        If (xsock Is Nothing) Then Exit Sub
        If (Not xsock.PortOpen) Then Exit Sub
        xsock.PortOpen = False
Merke:
        Exit Sub 'And Resume Merke

ErrorHandler:
        If DO_DEBUGMODE Then
            Display_ErrMsg(Err, "DOMCOM1", "CloseSock4", "", False)
        End If

        Resume Merke

    End Sub
    ''' <summary>
    ''' Same sequence as CloseSock4, but for the skwsock5 socket type.
    ''' </summary>
    Public Sub CloseSock5(ByVal xsock As skwsock5.xsock, Optional ByVal Do_Events As Boolean = True)
        Const xMethod As String = "CloseSock5"

        On Error GoTo ErrorHandler
        If Do_Events Then DoEvents(False)

        If (xsock Is Nothing) Then Exit Sub
        If (xsock.PortOpen = False) Then Exit Sub
        xsock.PortOpen = False
Merke:
        Exit Sub 'And Resume Merke

ErrorHandler:

        If DO_DEBUGMODE Then
            Display_ErrMsg(Err, "DOMCOM1", "CloseSock5", "", False)
        End If

        Resume Merke

    End Sub

    ''' <summary>
    ''' Writes the same three 4-hex-byte blocks at EEPROM address 4 as Write_SecretKey. Here each
    ''' block gets up to 4 attempts of its own, 200 apart, instead of restarting the whole sequence.
    ''' The first two blocks must be echoed back exactly.
    ''' </summary>
    Private Function Write_SecretKey_Unused(ByRef xdev As CONSTS.DeviceType, ByVal IsHandheld As Boolean) As Boolean
        Const xMethod As String = "Write_SecretKey"

        'Parameterversion, 22.10.2019

        Dim CommandOk, CommandOkAlready, b As Boolean 'erfolgreich?
        Dim Errtext, HP_antw0, HP_antw As String '|Rückgabe und Antwort
        Dim WriteHex, ReadHex As String '       | 
        Dim i As Integer

        HP_antw0 = ""
        dalvobex.Set_EpromAddr(4) '  |HBC-Commander adresse Min  (LitNr1)
        WriteHex = "00457386" '|String HEXADEZIMAL, geht zum geschriebenen schreiben. Kann irgendein Wort sein.
        dalvobex.Set_EpromHexBuf(WriteHex) '        |und an BlockBuffer geschickt.

        CommandOkAlready = False
        For i = 1 To 4
            If Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, HP_antw0) = False Then GoTo ErrHP '|Write
            ReadHex = StringToHex2x(HP_antw0, False) '|die erste taste nachher gleich
            CommandOkAlready = (ReadHex = WriteHex)
            If CommandOkAlready Then Exit For '(Secret-Key ist bereits geschrieben.)
            pause(200)
        Next
        If CommandOkAlready = False Then GoTo ErrHP

        pause(40)
        WriteHex = "01235377"
        dalvobex.Set_EpromHexBuf(WriteHex) '        |und an BlockBuffer geschickt.
        For i = 1 To 4
            If Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, HP_antw0) = False Then GoTo ErrHP '|Write
            ReadHex = StringToHex2x(HP_antw0, False) '|die erste taste nachher gleich
            CommandOkAlready = (ReadHex = WriteHex)
            If CommandOkAlready Then Exit For '(Secret-Key ist bereits geschrieben.)
            pause(200)
        Next
        If CommandOkAlready = False Then GoTo ErrHP

        pause(40)
        WriteHex = "02659200"
        dalvobex.Set_EpromHexBuf(WriteHex) '        |und an BlockBuffer geschickt.
        For i = 1 To 4
            If Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, HP_antw0) = False Then GoTo ErrHP '|Write
            ReadHex = StringToHex2x(HP_antw0, False) '|die erste taste nachher gleich
            ' For the third block only the first 6 hex digits are compared. A reply with "BBBB" at
            ' digits 5 to 8 leaves the loop at once with b set.
            CommandOkAlready = (Mid(ReadHex, 1, 6) = Mid(WriteHex, 1, 6))
            If Not CommandOkAlready AndAlso Mid(ReadHex, 5, 4) = "BBBB" Then b = True : Exit For '(Secret-Key ist bereits geschrieben.)
            If CommandOkAlready Then Exit For
            pause(200)
        Next
        If CommandOkAlready = False Then GoTo ErrHP

        pause(40)
Merke:
        CommandOk = True
        GoTo Ende1

ErrHP:
        'Find Error
        If DO_DEBUGMODE Then
            If b = True Then
                Errtext = "Secret-Key konnte nicht in den ID-Geber geschrieben werden.!" & vbCrLf
                Errtext &= "(Secret-Key ist bereits geschrieben.)"
            Else
                Errtext = "Secret-Key konnte nicht in den ID-Geber geschrieben werden.!"
            End If
            MsgBox1(Errtext, vbExclamation Or vbApplicationModal, "DEBUGMODE")
        End If
        GoTo Merke

Ende1:
        Write_SecretKey_Unused = CommandOk

    End Function

    ''' <summary>
    ''' Sends three 4-byte hex blocks through dalvobex to EEPROM address 4 with Send_DomCom command
    ''' "9". Each reply, converted to hex, is checked against what was sent. A mismatch restarts the
    ''' whole sequence from the first block, up to 4 passes in total, with a pause of MAX_TIMEOUT1
    ''' between passes. A failed Send_DomCom ends the routine without retrying and returns False.
    ''' </summary>
    Public Function Write_SecretKey(ByRef xdev As CONSTS.DeviceType, ByVal IsHandheld As Boolean) As Boolean
        Const xMethod As String = "Write_SecretKey"

        'Parameterversion, 22.10.2019

        Dim i As Integer = 4
        Dim CommandOk, b As Boolean ' erfolgreich?
        Dim Errtext, HP_antw0, HP_antw As String '|Rückgabe und Antwort
        Dim WriteHex, ReadHex As String '|

' Every retry re-sets the EEPROM address and the first buffer, so a pass always starts from block
' one.
Merke:
        HP_antw0 = ""
        dalvobex.Set_EpromAddr(4) '  |HBC-Commander adresse Min  (LitNr1)
        WriteHex = "00457386" '|String HEXADEZIMAL, geht zum geschriebenen schreiben. Kann irgendein Wort sein.
        dalvobex.Set_EpromHexBuf(WriteHex) '        |und an BlockBuffer geschickt.

        ' Setting i to 1 makes the decrement at ErrHP reach 0, so a transport failure is never
        ' retried.
        If Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, HP_antw0) = False Then i = 1 : GoTo ErrHP
        ReadHex = StringToHex2x(HP_antw0, False) '|die erste taste nachher gleich
        If ReadHex <> WriteHex Then GoTo ErrHP
        pause(40)

        WriteHex = "01235377"
        dalvobex.Set_EpromHexBuf(WriteHex) '        |und an BlockBuffer geschickt.
        If Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, HP_antw0) = False Then i = 1 : GoTo ErrHP
        ReadHex = StringToHex2x(HP_antw0, False) '|die erste taste nachher gleich
        If ReadHex <> WriteHex Then GoTo ErrHP

        pause(40)
        WriteHex = "02659200"
        dalvobex.Set_EpromHexBuf(WriteHex) '        |und an BlockBuffer geschickt.
        If Send_DomCom(xdev.IP_Adresse, xdev.IP_Port, xdev.DeviceTyp.Value, xdev.DeviceSNr.Value, xdev.DeviceDesc, "9", 96, 2, IsHandheld, HP_antw0) = False Then i = 1 : GoTo ErrHP
        ReadHex = StringToHex2x(HP_antw0, False) '|die erste taste nachher gleich
        ' The third block is accepted only when the reply is its first 6 digits followed by "42".
        ' For "02659200" the expected reply is "02659242".
        If ReadHex <> WriteHex.Substring(0, 6) & "42" Then
            ' "BBBB" at digits 5 to 8 marks a key that is already present. ErrHP then reports
            ' success through Merke2 instead of retrying.
            If Mid(ReadHex, 5, 4) = "BBBB" Then b = True
            GoTo ErrHP
        End If

Merke2:
        CommandOk = True
        GoTo Ende1

ErrHP:
        'Find Error
        If b = True Then
            If DO_DEBUGMODE Then
                Errtext = "Secret-Key konnte nicht in den ID-Geber geschrieben werden.!" & vbCrLf
                Errtext &= "(Secret-Key ist bereits geschrieben.)"
                MsgBox1(Errtext, vbExclamation Or vbApplicationModal, "DEBUGMODE")
            End If
            GoTo Merke2
        End If
        ' i counts the passes that remain. It starts at 4, so there are at most three retries
        ' after the first pass.
        i -= 1
        If i > 0 Then
            pause(MAX_TIMEOUT1)
            GoTo Merke
        End If
        If DO_DEBUGMODE Then
            Errtext = "Secret-Key konnte nicht in den ID-Geber geschrieben werden.!"
            MsgBox1(Errtext, vbExclamation Or vbApplicationModal, "DEBUGMODE")
        End If
        GoTo Ende1

Ende1:
        Write_SecretKey = CommandOk

    End Function

    ''' <summary>
    ''' Reads DX_S0 for the device from quadalin.Devices and sets the shared xsock4 protocol. The
    ''' values 2, 3 and 4 select UDP, and every other value, including a missing row, selects TCP.
    ''' </summary>
    Private Sub Set_IPProtocol4(ByVal DeviceTyp As String, ByVal DeviceSNumber As String)
        Const xMethod As String = "Set_IPProtocoll"

        'Warum nicht als boolean
        'Das wurde später implementiert
        Dim WhereStr1 As String
        Dim xresult As Integer
        Dim UseLongLoad As Boolean

        ' The two '#' placeholders are filled in order with the device type and the serial number.
        WhereStr1 = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", DeviceTyp, DeviceSNumber)
        xresult = Get_Result("quadalin.Devices", "DX_S0", WhereStr1, UseLongLoad)

        Select Case xresult
            Case 2, 3, 4 '---> Devices online
                xsock4.xProtocol = sylevio.xsock.ProtocolEnum.Protocol_UDP
            Case Else '----> Devixce offline; don't  use Wakeup
                xsock4.xProtocol = sylevio.xsock.ProtocolEnum.Protocol_TCP
        End Select

        Return
    End Sub

    ''' <summary>
    ''' For the DeviceTyp2 values "22", "47", "4B" and "4F", this passes the work to
    ''' PRO_SetAES128Key and clears THK_AESCount. For any other type the key comes from the DX_C3
    ''' database field.
    ''' </summary>
    Private Function THK_SetAES128Key(ByVal DeviceTyp As String, ByVal DeviceTyp2 As String, ByVal DeviceSNr As String) As Boolean
        Const xMethod As String = "THK_SetAES128Key"
        Dim WhereStr1, KeyStr3 As String
        Dim UseLongWait As Boolean

        Select Case DeviceTyp2
            Case "22", "47", "4B", "4F"
                Dim rslt1 As Boolean = PRO_SetAES128Key(DeviceTyp, DeviceSNr, False)
                dalvobex.THK_AESCount = 0
                Return rslt1
        End Select

        WhereStr1 = using2S("where DeviceTyp='#' and DeviceSerienNr='#'", DeviceTyp, DeviceSNr)
        KeyStr3 = Get_Field("quadalin.Devices", "DX_C3", WhereStr1, UseLongWait, False)
        ' Only a value of exactly 46 characters is used. Characters 15 to 46, 32 in total, are
        ' loaded as the key with index 1. Any other length returns False and leaves the dalvobex
        ' key fields unchanged.
        If Len(KeyStr3) = 46 Then
            dalvobex.THK_AESCount = 1
            dalvobex.THK_AESIndex = 1
            Dim AESKey32_str As String = Mid(KeyStr3, 15, 32)
            dalvobex.THK_SetAESKeyBuf32(AESKey32_str, True)
            THK_SetAES128Key = True
        End If

    End Function

End Module
