' Checks whether a device command may be sent, turns some commands into device-specific variants,
' and passes the send to Send_DomComX. A module-level busy flag lets only one call run at a time.
' The flag is set before sending and cleared on both the normal and the error exit, together with
' the routing and version flags.
Option Strict Off
Option Explicit On

Imports skwsock5
Imports calderio
Imports skwcomm4
Imports hli2odbc4
Imports DOMHID

Partial Module DOMCOM1

    Public Function Send_DomCom(ByVal xIP As String, ByVal xPort As String, ByVal DeviceTyp As String, ByVal DeviceSNumber As String, ByVal DeviceDesc As String, _
                               ByVal cmd As String, ByVal BlockNr As Integer, ByVal DataRequest As Integer, ByVal IsHandheld As Boolean, _
                               ByRef retinfo As String) As Boolean
        Dim ELScmd As String

        '--------------------------------------------------------------------
        '   Instructions in ungültig Schaltstellung verhindern
        '--------------------------------------------------------------------
        If ELS_5.ELSLINE_ONLINE2 And Not (IsHandheld) AndAlso Not (ELS_5.modemconnectF_active Or ELS_5.directconnectF_active Or ELS_5.conf_ipmfF_loaded) Then
            ' Only the listed commands pass this gate. Any other command returns False with a
            ' message, before the busy flag is touched.
            Select Case cmd
                Case "B", "F8", "G8", "A_", "B_", "G_", "H_", "I_", "K_", "O_", "Q_", "R_", "S_", "T_", "J_", "L_", "W_", "N8°", "3³", "0_", "1_", "U_", "X_", "9*", "Q*", "B2*", "N8*", "U*", "IA*", "JA*", "KA*", "O6*", "P6*", "L2*", "K2*", "J6*", "R6", "U6", "\6*", "YA*"

                Case Else
                    retinfo = "<Send_DomCom() not available.!>"
                    Exit Function
            End Select
        End If

        ' A second call made while one is running returns False without sending and leaves the
        ' flag set for the call already in progress.
        If DC_Busy Then
            retinfo = "<Send_DomCom() already in use.!>"
            Exit Function
        Else
            DC_CancelRequest = False
            DC_Busy = True
        End If

        ELScmd = cmd
        ' A handheld "F" becomes "D8" for the listed types. For other types it changes only when
        ' HheldInDomcomIsPdaV21 returns True.
        If cmd = "F" AndAlso IsHandheld Then
            Select Case DeviceTyp
                Case "15", "16"         'OM
                    ELScmd = "D8" '96_990_078
                Case "21", "22"         'OM-Autoscaner
                    ELScmd = "D8" '96_990_078
                Case "32", "34", "36", "3C", "3E", "3F" 'GOLD UNI & PLUS
                    ELScmd = "D8" '96_990_078
                Case "40", "41", "42", "47", "49", "4B", "4D", "4F"
                    ELScmd = "D8" '96_990_078
                Case Else
                    If HheldInDomcomIsPdaV21() Then ELScmd = "D8"
            End Select
        End If

        ' This check runs after the handheld mapping and tests cmd, not ELScmd. A handheld of type
        ' "3C" sending "F" therefore ends with "O8³", which overrides "D8".
        If DeviceTyp = "3C" Then
            Select Case cmd
                Case "F" : ELScmd = "O8³"
                Case "G" : ELScmd = "E8³"
                Case "H" : ELScmd = "G8³"
            End Select
        End If

        '------------------------
        On Error GoTo L_ERR
        Send_DomCom = Send_DomComX(xIP, xPort, DeviceTyp, DeviceSNumber, DeviceDesc, ELScmd, BlockNr, DataRequest, IsHandheld, retinfo)
' Both success and errors reach this cleanup through Resume, so the busy flag is released on both
' paths.
L_Z:
        DC_Busy = False
        RoutingAlreadySet = False
        VERSION_CHECK = False
        If LastIP <> "" Then IP_CloseCounter = IP_CLOSECOUNT
        If Not mFindDev Is Nothing Then USB_CloseCounter = IP_CLOSECOUNT
        Exit Function

' An error leaves the result False, reports the error and empties retinfo.
L_ERR:
        Call Display_ErrMsg(Err, "DOMCOM1", "Send_DomCom", DeviceDesc, False)
        retinfo = ""
        Resume L_Z
    End Function

End Module
