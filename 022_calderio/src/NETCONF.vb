''' <summary>
''' Configures and reads an ELS NetManager (IP bridge) of one device over TCP port 19000, through
''' DomComLink.Send_DomCom: login (I_), IP parameters (T_/H_), protocol-server address (Q_/R_),
''' database server names of an ITT NetManager (1_), protector key (W_), alive (A_), logout (O_).
''' The NetManager is the one named in the device's DX_C3 (type, serial number, version and its
''' AES key encrypted with AES128.ELS2Key); a device without one is its own NetManager.
''' Error codes: 1 invalid IP data, 2 no answer or a command failed (text in ErrFile), 3 the
''' NetManager answered other data than was sent.
''' </summary>
Public Class NETCONF

    Private DevTyp As String = ""
    Private DevSNr As String = ""
    Private IpAdr As String = ""
    Private IpMask As String = ""
    Private IpGate As String = ""
    Private NmPara As String = ""
    Private PrtKey As String = ""
    Private PSrvAdr As String = ""
    Private PSrvPort As Integer
    Private DbServerNames As String = ""
    Private ReadOnly IPF As New IP_FCT
    Private ReadOnly AES As New AES128

    Public Sub New()
        If domcom Is Nothing Then
            domcom = New dalvobex.domcom
            xSock1 = New sylevio.xsock
            xComm1 = New skwcomm4.xcomm
            domcom.SockObject = xSock1
            domcom.CommObject = xComm1
        End If
    End Sub

    Public Function Set_DeviceData(ByVal Typ As String, ByVal SNr As String, ByVal Ip As String, ByVal Mask As String, ByVal Gate As String, ByVal ServerAdr As String, ByVal OnlyDp4 As String, ByVal Port As Integer, ByVal Line As Integer, ByVal Vers As Integer, ByRef ErrCode As Integer) As Boolean
        ErrCode = 0
        If Not (IPF.IsIpAddr(Ip) And IPF.IsIpAddr(Mask) And IPF.IsIpAddr(Gate)) Then
            ErrCode = 1
            Return False
        End If
        DevTyp = Typ : DevSNr = SNr : IpAdr = Ip : IpMask = Mask : IpGate = Gate
        NmPara = ServerAdr : PrtKey = OnlyDp4
        Return True
    End Function

    Public Function Set_PSrvData(ByVal Adr As String, ByVal Port As Integer, ByRef ErrCode As Integer) As Boolean
        ErrCode = 0
        If Not IPF.IsIpAddr(Adr) Then
            ErrCode = 1
            Return False
        End If
        PSrvAdr = Adr : PSrvPort = Port
        Return True
    End Function

    Public Sub Set_DbServerNames(ByVal Names As String)
        DbServerNames = Names
    End Sub

    Public Function NetManagerAlive(ByRef AliveStatus As Integer, ByRef ErrCode As Integer) As Boolean
        Dim ret As String = ""
        ErrCode = 0 : AliveStatus = 0
        If Not Cmd(TH_CMD_ALIVE, If(NmTyp() = "C1", DevTyp & DevSNr, ""), ret, ErrCode) Then Return False
        If Left(ret, 10) <> NmTyp() & NmSNr() Or Len(ret) <> 12 Then
            ErrCode = 3
            Return False
        End If
        AliveStatus = valHexStrB(Mid(ret, 11, 2))
        Return True
    End Function

    ''' <summary>Sends the IP parameters, the protocol-server address and, for an ITT NetManager,
    ''' the database server names, then logs out saving them.</summary>
    Public Function NetManagerConfig(ByRef ErrCode As Integer) As Boolean
        Dim ok As Boolean
        ErrCode = 0
        If Not Login(ErrCode) Then Return False
        ok = Echo(TH_CMD_IP_ASSIGN, IPF.IpToString4Hex(IpAdr) & IPF.IpToString4Hex(IpMask) & IPF.IpToString4Hex(IpGate), ErrCode)
        If ok And PSrvAdr <> "" Then ok = Echo(TH_CMD_SETPSRVIPPARA, hex0(PSrvPort, 4) & IPF.IpToString4Hex(PSrvAdr), ErrCode)
        If ok And DbServerNames <> "" Then ok = Echo(ITT_CMD_SETDSERVNAMES, StringToHex2x(DbServerNames), ErrCode)
        Return Logout(ok, ErrCode) And ok
    End Function

    ''' <summary>Reads back the IP parameters, the NetManager data for DX_C3, the protector key
    ''' (encrypted with ELS2Key, as DX_C1 keeps it) and the alive status.</summary>
    Public Function Get_DeviceData(ByVal Typ As String, ByVal SNr As String, ByRef Ip As String, ByRef Mask As String, ByRef Gate As String, ByRef NmKey As String, ByRef ProKey As String, ByRef I3Str As String, ByRef I3Val As Integer, ByRef AliveStatus As Integer, ByRef ErrCode As Integer) As Boolean
        Dim ret As String = ""
        Dim ok As Boolean
        ErrCode = 0 : I3Str = "" : I3Val = 0
        If Typ <> DevTyp Or SNr <> DevSNr Then
            ErrCode = 1
            Return False
        End If
        If Not Login(ErrCode) Then Return False
        ok = Cmd(TH_CMD_GETIPPARA, "", ret, ErrCode)
        If ok Then
            If Left(ret, 10) <> NmTyp() & NmSNr() Or Len(ret) <> 34 Then
                ErrCode = 3 : ok = False
            Else
                Ip = IPF.LongToIP(valHexStrI(Mid(ret, 11, 8)))
                Mask = IPF.LongToIP(valHexStrI(Mid(ret, 19, 8)))
                Gate = IPF.LongToIP(valHexStrI(Mid(ret, 27, 8)))
            End If
        End If
        NmKey = If(Len(NmPara) >= 14, NmPara, NmTyp() & NmSNr() & "0000")
        ProKey = PrtKey
        If ok And NmTyp() = "C1" Then
            ok = Cmd(TH_CMD_GETPROAESKEY, DevTyp & DevSNr, ret, ErrCode)
            If ok Then
                If Left(ret, 10) <> NmTyp() & NmSNr() Or Len(ret) <> 44 Then
                    ErrCode = 3 : ok = False
                Else
                    ProKey = AES.Encrypt4_32(Mid(ret, 13), AES.ELS2Key)
                End If
            End If
        End If
        If Not Logout(False, ErrCode) Then ok = False
        If ok Then ok = NetManagerAlive(AliveStatus, ErrCode)
        Return ok
    End Function

    Private Function NmTyp() As String
        If Len(NmPara) >= 14 Then Return Mid(NmPara, 1, 2)
        Return DevTyp
    End Function

    Private Function NmSNr() As String
        If Len(NmPara) >= 14 Then Return Mid(NmPara, 3, 8)
        Return DevSNr
    End Function

    ''' <summary>Sends one command to the NetManager with its key; False sets ErrCode 2.</summary>
    Private Function Cmd(ByVal Cmd2 As String, ByVal DataHex As String, ByRef Ret As String, ByRef ErrCode As Integer) As Boolean
        domcom.THK_AESCount = 0
        If Len(NmPara) = 46 Then
            domcom.THK_SetAESKeyBuf32(Mid(NmPara, 15, 32), True)
        Else
            domcom.THK_SetAESKeyBuf32(AES.Key(True), False)
        End If
        If DataHex <> "" Then
            domcom.Set_EpromAddr(Len(DataHex) \ 2, -1)
            domcom.Set_EpromHexBuf(DataHex)
        End If
        Ret = ""
        If Send_DomCom(IpAdr, TH_CONFIG_PORT, NmTyp(), NmSNr(), DOM_NetManager, Cmd2, 0, Ret) Then Return True
        ErrCode = 2
        Return False
    End Function

    ''' <summary>Sends a command whose answer must be the NetManager's type and serial number
    ''' followed by the data sent.</summary>
    Private Function Echo(ByVal Cmd2 As String, ByVal DataHex As String, ByRef ErrCode As Integer) As Boolean
        Dim ret As String = ""
        If Not Cmd(Cmd2, DataHex, ret, ErrCode) Then Return False
        If ret <> NmTyp() & NmSNr() & DataHex Then
            ErrCode = 3
            Return False
        End If
        Return True
    End Function

    Private Function Login(ByRef ErrCode As Integer) As Boolean
        Return Echo(TH_CMD_LOGIN, "", ErrCode)
    End Function

    Private Function Logout(ByVal Save As Boolean, ByRef ErrCode As Integer) As Boolean
        Dim e As Integer
        If Echo(TH_CMD_LOGOUT, If(Save, "01", "00"), e) Then Return True
        If ErrCode = 0 Then ErrCode = e
        Return False
    End Function

End Class
