' Checks and loads modem devices from the quadalin tables, and opens the connect form only when
' the modem's line, status, dial number and PC binding all pass. Prepare_Modem copies one VDevices
' row into a ModemType. When asked, and when the modem has no TCP host, it also moves the shared
' port xcomm1 onto the line number that Connect_Modem stored in xxCOM(3). It saves the old port
' values in the ModemType so that Redo_Comm can put them back. Get_ModemDevices_lvX fills a list
' view with the devices assigned to a modem, along with their online data.
Imports VB = Microsoft.VisualBasic

Module MODEM1
    Sub Connect_Modem(ByVal ModemNr As Integer)

        Dim noerr As Boolean
        Dim xModem As New CONSTS.ModemType
        xModem.Initialize()

        'Get xModem Values
        '=================
        If Prepare_Modem(xModem, ModemNr, False) = False Then GoTo go_exit

        Dim xstr1 As String = LG(833) & vbCrLf & vbCrLf & LG(1072) & ": "
        xstr1 = xstr1 & xModem.DeviceDesc & vbCrLf & " -> " 'Prepare_Modem sets xModem.DeviceDesc to Device.Besch

        Dim LineNr As Integer = Get_LineNr(ModemNr, noerr)
        ' In this module a True noerr from a lookup leads straight to exit, while a False one lets
        ' the code go on.
        If noerr = True Then GoTo go_exit

        ' multisingle is True only when the modem has no line (LineNr 0) and the program runs in
        ' MultiLine or SingleLine mode. In that case the status check and the line checks below
        ' are skipped.
        Dim multisingle As Boolean = LineNr = 0 And (MultiLine Or SingleLine)
        Dim modstatus As Integer = Get_Device_Status(ModemNr, noerr)
        If noerr = True Then GoTo go_exit

        If modstatus = 0 And multisingle = False Then
            MsgBox1(xstr1 & LG(248), MsgBoxStyle.Exclamation)
            GoTo go_exit
        End If

        If xModem.DialNumber = "" Then
            MsgBox1(xstr1 & LG(837), MsgBoxStyle.Exclamation)
            GoTo go_exit
        End If

        If multisingle = False Then

            If MultiLine = True Then

                If LineNr = 0 Then
                    MsgBox1(xstr1 & LG(1117) & ": " & "0", MsgBoxStyle.Exclamation) ' ProgLine
                    GoTo go_exit
                End If

                Dim sWhere As String = "where LineNr=" & LineNr
                Dim xFldName As String = "LX_S2"
                Dim Lines As String = Get_Field("quadalin.Lines", xFldName, sWhere, noerr, False)
                If noerr = True Then GoTo go_exit

                ' A value of 9 is folded into 0, so an LX_S2 of "9" or "0" both mean no program
                ' line and stop the connect.
                Dim prgline As Integer = StringToInt(Lines, 0, 0, 9)
                If prgline = 9 Then prgline = 0
                If prgline = 0 Then
                    MsgBox1(xstr1 & LG(1121) & ": " & "0", MsgBoxStyle.Exclamation) 'ProgLine specified
                    GoTo go_exit
                End If


                ' The program line is kept in xxCOM(3) so that a later Prepare_Modem call with
                ' InitComm True can copy it into xxCOM(2) and use it as the serial port.
                xxCOM(3) = prgline
                xFldName = "PC_Name"
                Lines = Get_Field("quadalin.Lines", xFldName, sWhere, noerr, False)
                If noerr = True Then GoTo go_exit

                ' An empty PC_Name leaves the line open to any PC. A non-empty name must match
                ' this PC, or the connect is refused.
                If Lines <> "" Then
                    If StrUnEqual(Lines, PC_NAME) = True Then
                        MsgBox1(xstr1 & LG(1119) & ": " & Lines, MsgBoxStyle.Exclamation)
                        GoTo go_exit
                    End If
                End If

            End If
        End If

        'Open GUI
        '========
        modemconnectF.Tag = CStr(ModemNr)
        els5F.Visible = False
        modemconnectF.Show()

go_exit:

    End Sub

    ''' <summary>
    ''' Returns a quoted list for use in an SQL IN clause. It gives '0A' if any 0A device exists,
    ''' otherwise '0B' if any 0B device exists, otherwise both. It returns "" on a database error.
    ''' </summary>
    Function Get_ModemTypes(ByRef DbError As Boolean) As String

        Dim sWhere As String = using1S("where DeviceTyp='#'", "0A")
        Dim TypAvail As Integer = Get_Count("quadalin.Devices", sWhere, 0, DbError)
        If DbError = True Then Return ""

        If TypAvail > 0 Then
            Return "'0A'"
        Else
            sWhere = using1S("where DeviceTyp='#'", "0B")
            TypAvail = Get_Count("quadalin.Devices", sWhere, 0, DbError)
            If DbError = True Then Return ""

            If TypAvail > 0 Then
                Return "'0B'"
            Else
                Return "'0A','0B'"
            End If
        End If

    End Function

    Function Get_ModemDevices_lvX(ByVal ModemNr As Integer, ByVal lvX As cyvilor.ctrl_lv) As Boolean

        On Error GoTo err_exit

        'Initialize ListView
        lvX.Clear(False)
        lvX.FitColumnWidth1(1, 2100)

        Dim ActLine As System.Windows.Forms.ListViewItem = Nothing

        Dim DZ As New CONSTS.ZuoDeviceType
        DZ.Initialize()

        Dim xTbl As String = "quadalin.VDevices"
        ' The subquery picks the DeviceNr values assigned to this modem in Device_Zuordnung. These
        ' limit the VDevices rows that are counted and read.
        Dim xWhere As String = using2S("select DeviceNr" _
                                       & " from # where HandheldNr=#", _
                                       "quadalin.Device_Zuordnung", CStr(ModemNr))
        xWhere = using1S("where DeviceNr in (#)", xWhere)

        'Lese Count Records
        Dim DevCount As Integer
        Dim noerr As Boolean
        DevCount = Get_Count(xTbl, xWhere, 1, noerr)
        If noerr = True Then GoTo go_exit

        'Read DB
        '=======
        Dim xvalues As String
        xvalues = "DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,Beschreibung,DX_C2,Max_Transponder"

        Dim xorder As String
        xorder = "order by DeviceTyp,Beschreibung,LeserNr,DeviceNr"

        Dim RecordCount As Integer

        Const xColCount As Integer = 8
        ' The array is sized from the count, and filled rows start at index 1, matching the column
        ' constants below.
        Dim DevRec(DevCount, xColCount) As String
        If ReadXRowsXFields(xTbl, xvalues, xWhere, xorder, xColCount, DevCount, DevRec, 100, RecordCount, noerr) = False Then GoTo go_exit

        '"DeviceNr,DeviceTyp,DT_Beschreibung,DeviceSerienNr,LeserNr,Beschreibung,DX_C2,Max_Transponder"
        Const i_DevNr As Integer = 1
        Const i_DevTyp As Integer = 2
        Const i_DTBeschr As Integer = 3
        Const i_SN As Integer = 4
        Const i_LN As Integer = 5
        Const i_Beschr As Integer = 6
        Const i_DX_C2 As Integer = 7
        Const i_MaxTrans As Integer = 8

        'Fill ListView
        '=============
        Dim i, j As Integer

        For i = 1 To RecordCount

            DZ.DeviceNr = valI(DevRec(i, i_DevNr))
            DZ.DeviceTyp = DevRec(i, i_DevTyp)
            DZ.DevKey = "D-" & DZ.DeviceTyp & "-" & CStr(DZ.DeviceNr)

            Dim ix As Integer = IconIdx_Device(DZ.DeviceTyp, DZ.DeviceNr)

            ' The item key has the form D-type-number, for example D-0A-12, so each device gets
            ' its own key in the list.
            ActLine = lvX.ListItems.Add(DZ.DevKey, DevRec(i, i_Beschr), ix)

            Dim j_li As Integer = ActLine.Index

            'X1 in DevRec(i, i_DTBeschr) checken
            DevRec(i, i_DTBeschr) = Check_XL(DZ.DeviceTyp, DevRec(i, i_DTBeschr), DevRec(i, i_MaxTrans))

            lvX.xSubItems(j_li, 1) = Format2(DevRec(i, i_DTBeschr), SplitField(DevRec(i, i_DX_C2), DZ.DeviceTyp))
            lvX.xSubItems(j_li, 2) = DevRec(i, i_DevNr)
            If UserIsDBA = True Then
                lvX.xSubItems(j_li, 3) = DZ.DeviceTyp & "." & DevRec(i, i_SN)
                ' j marks the last filled column. DBA users get the extra type.serial column in 3,
                ' so the reader number and every later column move one place to the right: column
                ' 4 instead of 3 for the reader number.
                j = 3
            Else
                j = 2
            End If

            incrI(j)

            lvX.xSubItems(j_li, j) = strSpaceS(DevRec(i, i_LN), DEVICE1.LeserNrLen)
            Dim ro As String = Get_OnlineVersion(DZ.DeviceNr, noerr)
            If noerr = True Then GoTo go_exit

            incrI(j)
            lvX.xSubItems(j_li, j) = ro
            ro = Get_OnlineStat(DZ.DeviceNr, noerr)
            If noerr = True Then GoTo go_exit

            incrI(j)
            lvX.xSubItems(j_li, j) = ".........."
            lvX.xSubItems(j_li, j + 1) = ".........."
            ' The status cells are filled only when the online status string has exactly four
            ' characters. Otherwise the dotted placeholders stay.
            If Len(ro) = 4 Then
                DEVICE1.Set_DevStat(DZ.DeviceTyp, DZ.DeviceNr, ro, ActLine, j)
            End If
        Next

        ' When there is a single device, it is preselected.
        If RecordCount = 1 Then
            ActLine.Selected = True
        End If

        Get_ModemDevices_lvX = True

go_exit:
        ActLine = Nothing
        DevRec = Nothing

        Exit Function

' Any runtime error shows a debug message and resumes at the cleanup. The function then returns
' False, because the True result is set only after the loop.
err_exit:
        MsgBoxDbg("Error in function: Get_ModemDevices_lvX()" _
            & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)
        Resume go_exit

    End Function

    ''' <summary>
    ''' Types 0A and 0B count as modems. A failed lookup returns False.
    ''' </summary>
    Function Is_Modem(ByVal DeviceNr As Integer) As Boolean

        Dim xWhere As String = "where DeviceNr=" & CStr(DeviceNr)
        Dim noerr As Boolean
        Dim DeviceTyp As String = Get_Field("quadalin.Devices", "DeviceTyp", xWhere, noerr)

        If noerr = False Then
            If DeviceTyp = "0A" Or DeviceTyp = "0B" Then
                Is_Modem = True
            End If
        End If

    End Function

    Function Prepare_Modem(ByRef xModem As CONSTS.ModemType, _
                               ByVal ModemNr As Integer, ByVal InitComm As Boolean) As Boolean

        Dim xTbl As String = "quadalin.VDevices"
        Dim noerr As Boolean
        Dim x(,) As String

        'Get xModem.DialPrefix,xModem.DialNumber
        '=======================================
        Dim xvalues As String = "DeviceTyp,DT_Beschreibung,DeviceSerienNr,TCP_HostAdresse," _
            & "TCP_HostPort,Beschreibung,DX_C1,DX_C2,Sp_EreigLogs,SP_Ereignis,MandantNr"

        Dim xWhere As String = "where DeviceNr=" & CStr(ModemNr)
        Dim xorder As String = ""

        ' The 11 columns match the xvalues list in order, so x(1, k) is the k-th named field. For
        ' example, x(1, 8) is DX_C2, the dial number.
        Const xColCount As Integer = 11
        Dim DevCount As Integer = 1

        ReDim x(DevCount, xColCount)
        Dim xRowsRead As Integer

        If ReadXRowsXFields(xTbl, xvalues, xWhere, xorder, xColCount, DevCount, _
                            x, 0, xRowsRead, noerr) = False Then GoTo go_exit

        ' Returns False when the read fails or finds no device with this number.
        If xRowsRead = 0 Then GoTo go_exit

        xModem.DeviceTyp = x(1, 1)
        xModem.DT_Desc = x(1, 2)

        'Bezeichnung des Modems holen
        xModem.DeviceDesc = x(1, 6)

        'Get DeviceSerienNr
        '==================
        xModem.DeviceSNumber = x(1, 3)

        'Get xIP
        '=======
        xModem.xIP = x(1, 4)

        'Get xPort
        '=========
        xModem.xPort = x(1, 5)

        xModem.DialPrefix = x(1, 7)
        xModem.DialNumber = x(1, 8)
        xModem.DialDays.Value = x(1, 9)
        xModem.DialTimes.Value = x(1, 10)
        ' CShort raises an error if MandantNr is not numeric, and this function has no handler for
        ' it.
        xModem.MandantNr = CShort(x(1, 11))

        ' The combined dial string is stored for DOMCOM1 even when InitComm is False.
        DOMCOM1.dalvobex.DialNumber = xModem.DialPrefix & " " & xModem.DialNumber

        x = Nothing

        'Komm init?
        '==========
        If InitComm = False Then
            Prepare_Modem = True
            GoTo go_exit
        End If

        'Establish Comm for Modem
        '==========================

        If xModem.xIP = "" Then
            CloseComm(xcomm1)
            xModem.xCOM1 = xcomm1.CommPort
            xModem.xCOM2 = xxCOM(2)
            xxCOM(2) = xxCOM(3)
            xcomm1.CommPort = xxCOM(2)
            xcomm1.Settings = "9600,n,8,1"
            xcomm1.Handshaking = skwcomm4.xcomm.HandshakeEnum.RTS
            xModem.RedoComm = True
        End If

        Prepare_Modem = True

go_exit:

    End Function

    ''' <summary>
    ''' Undoes the port switch made by Prepare_Modem. Resetting RedoComm makes any further call do
    ''' nothing until the next switch. The port always comes back as 9600, even parity, with no
    ''' handshake.
    ''' </summary>
    Sub Redo_Comm(ByRef xModem As CONSTS.ModemType)

        If xModem.RedoComm = True Then
            CloseComm(xcomm1)
            xxCOM(2) = xModem.xCOM2
            xcomm1.Handshaking = skwcomm4.xcomm.HandshakeEnum.None
            xcomm1.CommPort = xModem.xCOM1
            xcomm1.Settings = "9600,e,8,1"
            xModem.RedoComm = False
        End If

    End Sub

End Module
