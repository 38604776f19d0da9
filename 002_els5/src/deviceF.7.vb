Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class deviceF
	Inherits System.Windows.Forms.Form
    Private Sub Set_Hitag1Card_RFOnline_SNr(ByVal tTyp2 As String, ByVal tSNr8 As String, ByVal CardInfo As String, ByVal KartenBez As String)

        Dim Msg As String = MASTERCARD1.Hitag1_Description(tTyp2, tSNr8, CardInfo, KartenBez)

        ' Both flags start False and are read only after the database call.
        Dim Dummy1 As Boolean
        Dim Dummy2 As Boolean

        Call MIFARE1.Set_ELSRFOnlineCard_Database(tTyp2, tSNr8, KartenBez, Dummy1, Dummy2)

        Msg += vbCrLf & vbCrLf

        Msg += ELS_5.LG(1360) & " :" & vbCrLf


        ' Dummy1 wins when both flags are True; if neither is True, the third text is shown.
        If Dummy1 Then
            Msg += ELS_5.LG(1767)
        ElseIf Dummy2 Then
            Msg += ELS_5.LG(1768)
        Else
            Msg += ELS_5.LG(1826)
        End If


        Call ELS5_FCT.MsgBox1(Msg, MsgBoxStyle.Information, "")


    End Sub
End Class
