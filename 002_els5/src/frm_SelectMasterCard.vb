''' <summary>
''' Shows a dialog that asks the user to pick the master card for the current device, showing its
''' picture and a translated prompt. The master card button opens mastercardF, copies the picked
''' entry into this form, and then ends this dialog through the OK handler. Callers read Tag ("ok",
''' "cancel" or empty) and SelectedMasterCardHRNumber.
''' </summary>
Public Class frm_SelectMasterCard
    ''' <summary>
    ''' Empties Tag so that a caller reading it sees neither "ok" nor "cancel".
    ''' </summary>
    Public Sub Unload()
        Me.Tag = ""
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stays ulUser unless Unload or one of the button handlers ends the form.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Public SelectedMasterCardHRNumber As String = ""

    Private Sub Clear_Fields()
        pic.Image = Nothing
        lblInfo.Text = ""
    End Sub

    Private Sub geraetenrF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        Me.Text = ELS5_FCT.Format2(Translation.Translate("Geräte-Verwaltung"), ELS_5.device.DeviceTypDesc)
        DEVICE2.SetDevicePicture(pic, ELS_5.device.DeviceTyp.Value)

        Frame1.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        Frame1.Text = ""

        lblInfo.Text = Translation.Translate("Bitte die Masterkarte für dieses Gerät auswählen:")

        cmdOK.Text = Translation.Translate("OK")
        cmdEsc.Text = Translation.Translate("Abbrechen")

        ' Reset on every showing, so a value only appears after a pick in this showing.
        SelectedMasterCardHRNumber = ""

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Tag = ("ok")
        Call Clear_Fields()
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = ("cancel")
        Call Clear_Fields()
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdMasterCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMasterCard.Click
        Dim dr As System.Windows.Forms.DialogResult

        ' Hands the number currently shown to the picker through its Tag.
        mastercardF.Tag = txtMasterCard.Text
        dr = mastercardF.ShowDialog

        ELS5_FCT.DoEvents(False)
        If dr = Windows.Forms.DialogResult.OK Then
            ' The selected item's Tag must split on tab into exactly two parts, e.g. "12<tab>0815"
            ' puts "12" in lblMasterCard.Tag and "0815" in the text box; any other count is
            ' ignored.
            Dim splitStrings() As String = Split(mastercardF.lvMasterCards.SelectedItem.Tag, vbTab, , 0)
            If splitStrings.Length = 2 Then
                ' Picking the number already shown leaves the text box and label as they were.
                If splitStrings(1) <> txtMasterCard.Text Then
                    lblMasterCard.Tag = splitStrings(0)
                    txtMasterCard.Text = splitStrings(1)
                End If
                SelectedMasterCardHRNumber = splitStrings(1)
            End If
        End If

        mastercardF.Unload()

        ' Runs whatever the picker returned, so this dialog always closes as OK here.
        cmdOK_Click(Nothing, Nothing)
    End Sub


End Class
