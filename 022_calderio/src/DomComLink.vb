Friend Module DomComLink

#Region "Public-Variables"
    Public domcom As dalvobex.domcom
    Public xComm1 As skwcomm4.xcomm
    Public xSock1 As sylevio.xsock
#End Region

#Region "Private-Variables"
    Public DC_Busy As Boolean
    Private LastIP As String = ""
    Private LastPort As String = ""
#End Region

#Region "Public-Functions"

    Public Sub CloseComm(ByVal xcomm As skwcomm4.xcomm)
        On Error GoTo ERR1

        If xcomm.PortOpen Then
            xcomm.PortOpen = False
        End If

ExitSub:
        Exit Sub
ERR1:
        FUNCTIONS.ErrWrite_ErrMsg(Err(), "DC", "CloseComm", "")
        Resume ExitSub
    End Sub
    Public Sub CloseSock(ByVal xsock As sylevio.xsock)
        On Error GoTo ERR1

        If xsock.PortOpen Then
            xsock.PortOpen = False
        End If

ExitSub:
        Exit Sub
ERR1:
        FUNCTIONS.ErrWrite_ErrMsg(Err(), "DC", "CloseSock", "")
        Resume ExitSub
    End Sub

    Public Function Send_DomCom(xIP As String, xPort As String, DeviceTyp As String, DeviceSNumber As String, DeviceDesc As String, cmd As String, BlockNr As Integer, ByRef retinfo As String) As Boolean

        If DC_Busy Then
            retinfo = "<Send_DomCom() already in use.!>"
        Else
            DC_Busy = True
            On Error GoTo Error1
            Send_DomCom = Send_DomComX(xIP, xPort, DeviceTyp, DeviceSNumber, DeviceDesc, cmd, BlockNr, retinfo)

ExitFct:
            DC_Busy = False
            Exit Function

Error1:
            FUNCTIONS.ErrWrite_ErrMsg(Err(), "DC", "Send_DomCom", DeviceDesc)
            retinfo = ""
            Resume ExitFct

        End If
    End Function

    Private Function Send_DomComX(xIP As String, xPort As String, DeviceTyp As String, DeviceSNr As String, DeviceDesc As String, cmd2 As String, BlockNr As Integer, ByRef retinfo As String) As Boolean

        Dim rcode As Integer
        Dim cmd As String
        Dim ret1 As String = ""
        Dim IPComm As Boolean
        Dim delay As Integer
        Dim xPort1 As Integer
        Dim debug_wereo As Boolean
        Dim THKOG As Boolean

        retinfo = ""
        debug_wereo = False
        delay = 600
        IPComm = (xIP <> "")
        If Len(cmd2) >= 2 Then
            cmd = Mid(cmd2, 1, 1)
            If (Mid(cmd2, 2, 1) = "8") Then
                cmd = Chr(Asc(cmd) Or 128)
            End If
        Else
            cmd = cmd2
        End If
        THKOG = Mid(cmd2, 2, 1) = "_"
        If THKOG Then
            If cmd2 = "I_" Then
                delay = 4000
            Else
                If IPComm Then
                    delay = 500
                Else
                    delay = 1000
                End If
            End If
        End If

        If IPComm Then
            If xIP <> LastIP Or xPort <> LastPort Then
                CloseSock(xSock1)
                xSock1.Settings = xIP
                xSock1.CommPort = FUNCTIONS.valI(xPort)
                If Not THKOG Then
                    domcom.THK_AESCount = 0
                End If
                LastIP = xIP
                LastPort = xPort
            End If
        Else
            If LastIP <> "" Then
                LastIP = ""
                LastPort = ""
            End If
            xPort1 = 1  ' wird hier nur noch nebenbei mitgeprüft
            If xComm1.CommPort <> xPort1 Then
                CloseComm(xComm1)
                xComm1.CommPort = xPort1
            End If
            If Not THKOG Then
                domcom.THK_AESCount = 0
            End If
        End If

        rcode = domcom.Send_Command(FUNCTIONS.valHexStrB(DeviceTyp), FUNCTIONS.valHexStrI(DeviceSNr), cmd, BlockNr, 0, delay, 0, False, False, False, IPComm, False, ret1)

        Select Case rcode
            Case -9 ' domcom.xComm not initialized.!<cr>"
                retinfo = "domcom.xComm not initialized.!"
            Case -8 ' Auswertefehler in der Antwort auf die Kommandosequenz.!
                retinfo = "Auswertefehler in der Antwort auf die Kommandosequenz.!"
            Case -6 ' Modul antwortet nicht. Pruefen ob Modul/Verbindung ok.!
                If IPComm Then
                    retinfo = FUNCTIONS.using2S("Verbindung mit Host: # - Port: # konnte nicht aufgebaut werden.!", xIP, xPort)
                Else
                    retinfo = FUNCTIONS.using1I("COM # kann nicht geöffnet werden.!", xComm1.CommPort)
                End If
            Case -5 '  + "REQUEST_TIMEOUT" + #3 ;//Allgemeine Zeitüberschreitung.
                If THKOG Then
                    If cmd = "V" Then
                        ' Treiber-Version - Kommando immer positiv behandeln!
                        GoTo ExitFct
                    End If
                End If
                If debug_wereo Then
                    retinfo = "Zeitüberschreitung (Daten-Kommunikation) mit Auswertefehler.!"
                Else
                    retinfo = "Zeitüberschreitung (Daten-Kommunikation).!"
                End If
            Case -1
                retinfo = FUNCTIONS.using1S("INTERNER FEHLER: Kommando: # wurde in 'DOMCOM' nicht gefunden.!", cmd2)
            Case 2 ' General Error
                retinfo = "Antwortet mit Fehlercode: 2.!" & vbCrLf
                retinfo = retinfo & "(Datenübernahme nicht möglich.!)"
            Case -4
            Case 0 ' everything seems to be OK
            Case Else ' all other error codes from domcom.Send_Command() - should not happen
                retinfo = "Unexpected ReturnCode: " & rcode & " received from domcom.Send_Command()."
        End Select

        If retinfo <> "" Then
            If Not IPComm Then
                CloseComm(xComm1)
            End If
            WriteLogFile(ErrFile, "DC:" & FUNCTIONS.using1S("Send_DomComX(#)", DeviceDesc))
            WriteLogFile(ErrFile, retinfo)
            WriteLogFile(ErrFile, FUNCTIONS.StringS("-", 90))
        Else
            If THKOG Then
                retinfo = ret1
                Send_DomComX = (rcode = 0)
            Else
                retinfo = ret1
                Send_DomComX = True
            End If
        End If

ExitFct:
    End Function

#End Region

End Module
