''' <summary>
''' A modal notice that tells the user no master card has been read into the software yet, and asks
''' them to read one on the desk reader. When the form is shown, its captions and explanatory text
''' are set through Translation.Translate, so they appear in the current language. Clicking OK
''' stores "ok" in Tag and sets DialogResult to OK, which the caller can read after the dialog
''' closes.
''' </summary>
Public Class frm_NoMasterCard

    Private Sub NoMasterCardAtDatabase_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.cmdOk.Text = Translation.Translate("Ok")

        Me.Text = Translation.Translate("Hinweis:")
        Me.Label1.Text = Translation.Translate("Hinweis:")
        Me.Label2.Text = Translation.Translate("Es wurde noch keine Masterkarte in die ELS Software eingelesen.!")
        ' The row of underscores also goes through Translate, and it draws a separator line above
        ' the explanation. Label4 repeats the same line below it.
        Me.Label3.Text = Translation.Translate("_____________________________________________________________________")
        Me.TextBox1.Text = Translation.Translate("Das Einlesen der Masterkarte ist für das Gerät ELS Pro (Typ 48), " & _
                                                 "ELS Guard (Typ 28), der Geräte ELS AccessManager V7/V8 (Typ 26) und " & _
                                                 "der ELSmobile Software erforderlich.")
        ' Using &= after a newline keeps the first translated sentence and puts the second one on
        ' its own line.
        Me.TextBox1.Text &= vbNewLine & Translation.Translate("Die Masterkarte wird mit der ELS Software, in die Geräte und " & _
                                                 "der ELSmobile Software eingetragen.")
        Me.Label4.Text = Translation.Translate("_____________________________________________________________________")
        Me.Label5.Text = Translation.Translate("")
        Me.Label6.Text = Translation.Translate("Bitte Masterkarte über den Tischleser einlesen.")
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' Tag gives callers a string result alongside DialogResult. Setting DialogResult closes a
        ' form that was opened with ShowDialog.
        Me.Tag = "ok"
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Tag = "cancel"
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
