' Two form procedures for RF cards. The first builds a Hitag1 card description, registers the card
' through MIFARE1 and shows the result in an information box. The second reads the transponder in
' the device's field and looks up its master record by type and serial. If no record matches, the
' user picks or creates one, and the record is then opened for editing.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form
    Private Sub Set_Hitag1Card_RFOnline_SNr(ByVal tTyp2 As String, ByVal tSNr8 As String, ByVal CardInfo As String, ByVal KartenBez As String)

        Dim Msg As String = MASTERCARD1.Hitag1_Description(tTyp2, tSNr8, CardInfo, KartenBez)

        Dim Dummy1 As Boolean
        Dim Dummy2 As Boolean

        ' The two Booleans are filled by this call and alone choose the closing text below. Dummy1
        ' wins over Dummy2, and neither set gives the third text.
        Call MIFARE1.Set_ELSRFOnlineCard_Database(tTyp2, tSNr8, KartenBez, Dummy1, Dummy2)

        Msg += vbCrLf & vbCrLf

        Msg += ELS_5.LG(1360) & " :" & vbCrLf


        If Dummy1 Then
            Msg += ELS_5.LG(1767)
        ElseIf Dummy2 Then
            Msg += ELS_5.LG(1768)
        Else
            Msg += ELS_5.LG(1826)
        End If


        Call ELS5_FCT.MsgBox1(Msg, MsgBoxStyle.Information, "")


    End Sub
    ' Mifare and ELS MF readers: "IA*" reads the transponder in the field. Its reply is the type
    ' (2 hex digits) and the serial number (8 hex digits for ELS, 14 for Mifare), "<NODATA>" when
    ' no card is there. The card's key record is found or created and opened, as in cmdGetCard_Click.
    Private Sub Get_MifareOrELSCard()
        Dim Rd As String = ""
        Dim TrType, TrsHSNr As String
        Dim xStaNr, StaMandNr As Integer
        Dim StaTyp As String = "", StaLonr As String = "", StaBez As String = ""
        Dim MandantStaOk As Boolean

        With ELS_5.device
            DOMCOM1.domcom5e.Set_DataAddr(0, -1)
            ' On a failed send the procedure ends without a message of its own. Otherwise Rd holds
            ' the reply.
            If Not Send_DomCom(.IP_Adresse, .IP_Port, .DeviceTyp.Value, .DeviceSNr.Value, .DeviceDesc, DC_CMD_MF_GETMIFARETRSP, -2, 2, False, Rd) Then Exit Sub
        End With
        ' A valid reply needs 2 type digits plus at least 8 serial digits. "<NODATA>" has only 8
        ' characters, so it lands here.
        If Len(Rd) < 10 Then
            MsgBox1(ELS_5.LG(1387), MsgBoxStyle.Information, "")
            Exit Sub
        End If

        ' For example, reply "0A1B2C3D4E" gives type "'0A'" and serial "1B2C3D4E" passed through
        ' AddHk.
        TrType = "'" & Mid(Rd, 1, 2) & "'"
        TrsHSNr = AddHk(Mid(Rd, 3))
        If Not Get_StammInfo("", TrType, TrsHSNr, xStaNr, StaTyp, StaLonr, StaBez, MandantStaOk, StaMandNr) Then
            Get_TTyp_Undefiniert(Mid(Rd, 1, 2), Mid(Rd, 3), "")
            If CStr(selectF.Tag) = "cancel" Then Exit Sub
            With selectF.lvSelect
                ' The selected item's Name carries the type at characters 7–8 and the record
                ' number from MTRA_IDX on.
                StaTyp = Mid(.SelectedItem.Name, 7, 2)
                xStaNr = valI(Mid(.SelectedItem.Name, MTRA_IDX), False)
            End With
            ' Number 0 means a new record is inserted. Otherwise the chosen record gets this type
            ' and serial.
            If xStaNr = 0 Then
                If Not Insert_Stamm_Dummy(255, StaTyp, TrType, TrsHSNr, "", "", "", "", "", "", _
                                          bediener, Get_MandantNr_cb(cbMandant), xStaNr, True) Then Exit Sub
            ElseIf Not Update_FFTyp_TransponderSNr(xStaNr, TrType, TrsHSNr, valI(Mid(selectF.lvSelect.SelectedItem.Name, 3, 3), False)) Then
                Exit Sub
            End If
        End If
        Edit_Stamm(xStaNr, StaTyp, True)
    End Sub
End Class
