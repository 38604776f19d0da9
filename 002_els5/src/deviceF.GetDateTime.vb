Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports CTRL = cyvilor.ctrl
Imports CONSTS = elsCOMMON1.consts
Imports DOMCOM1 = domcom5e.domcom1
Imports FCT = els5.ELS5_FCT
Imports COMMDLG = elsCOMMON1.CommDialog
Imports RN = elsCOMMON1.RegNodes
Imports MIFARE1 = domcom5e.MIFARE
Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

#Region "*** DEVICE-COMMAND (host=PC) ********"

    'PC = 185, Kdo_Org_FLn_pc, Kdo_W_FTKL_pc, "Req_Akt_%s:W_FTKL",
    'PC = E, Kdo(Kdo_Org_pc),  "Request_DXt2",
#End Region

#Region "*** DEVICE-EVENTS *******************"
    'UPGRADE_NOTE: DeviceF.cmdGetDateTime wurde aktualisiert. Klicken Sie hier, um weitere Informationen zu erhalten: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
    Private Sub cmdGetDateTime_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGetDateTime.Click
        Dim bOK As Boolean
        Dim sError As String = ""
        Dim sTmp As String
        Dim dbTmp As Double

        ' Cursor 11 is the wait cursor, restored to 0 at the end.
        MousePointer = 11
        _lblEdit_5.Text = ELS_5.LG(208) & " :"
        _lblEdit_6.ForeColor = System.Drawing.Color.Green
        _lblEdit_6.Height = 16
        _txtEdit_4.ForeColor = System.Drawing.SystemColors.WindowText 'black 32*17


        Buttons_Enable(False, True, True)
        ' Both result fields are cleared first, so a failed request leaves them empty.
        txtEdit(4).Text = ""
        lblEdit(6).Text = ""
        FCT.DoEvents(False)
        If IsXxxMFDevice Then
            DOMCOM1.domcom5e.Set_DataAddr(0, -1)
            'Send_DomCom: getDateTime for elsBasic
            bOK = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "D4*", -2, 2, False, sError)
            ' On success sError carries the reply data, not an error text.
            If bOK Then
                sTmp = FCT.valHexStrI(Mid(sError, 9, 2))

                ' The first 8 hex characters, or 4 bytes, hold the time value converted for
                ' Get_CurrentDateTimeS_1970.
                dbTmp = MIFARE1.valH8DLoHi_UInt(Mid(sError, 1, 2 * 4))
                txtEdit(4).Text = " " & MIFARE1.Get_CurrentDateTimeS_1970(dbTmp)

                sTmp = ELS_5.Get_Wt_DateTime
                lblEdit(6).Text = " " & sTmp
            End If
        Else
            ' PC = E, Kdo (Kdo_Org_pc), "Request_DXt2",
            bOK = DOMCOM1.Send_DomCom(ar(6), ar(7), _DeviceTyp, _DeviceSNr, ar(8), "E", -1, 0, deviceX.IsProgramer, sError)
            If bOK Then
                ' 1 + 6 -> D12 + "-" + _DeviceSNr
                txtEdit(4).Text = " " & Mid(sError, 1, DXT2_IDX)
                sTmp = ELS_5.Get_Wt_DateTime
                lblEdit(6).Text = " " & sTmp
            End If
        End If

        ' Buttons are re-enabled whatever the send returned.
        Buttons_Enable(True, True, True)
        MousePointer = 0
    End Sub
#End Region
End Class
