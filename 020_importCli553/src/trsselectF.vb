''' <summary>
''' Dialog for choosing a transponder type plus a reverse option and a crypto-mode option. Load
''' reads the choices from the application's registry settings under xSettings, and FormClosing
''' writes them back only on OK. Load turns the stored tTyp2 code into a checked radio button, and
''' GetCheckedTrs turns the checked button back into the same code set. SetTrsMode runs on every
''' radio change and once at load, and enables the mode checkbox only for Hitag-2 and Hitag-S. The
''' checkbox Tag remembers the last mode choice so it can be restored when one of those types is
''' selected again.
''' </summary>
Public Class trsselectF

    ''' <summary>
    ''' Returns the code shown in brackets on each label. Hitag-S has no branch of its own, so "0C"
    ''' is returned for it and also when no button is checked, matching the load default.
    ''' </summary>
    Private Function GetCheckedTrs() As String

        If rbHitag1.Checked Then
            Return "01"
        ElseIf rbHitag2.Checked Then
            Return "00"
        ElseIf rbDeister2.Checked Then
            Return "02"
        ElseIf rbDeister3.Checked Then
            Return "03"
        ElseIf rbEM1.Checked Then
            Return "2A"
        ElseIf rbEM2.Checked Then
            Return "2B"
        Else
            Return "0C"
        End If

    End Function

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        ' Setting DialogResult closes the modal form, and FormClosing saves only for OK, so
        ' closing any other way leaves the stored settings unchanged.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub trsselectF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = LOAD_LG.lg(52)
        GroupBox1.Text = ""
        rbHitag1.Text = "Hitag-1 [01]"
        rbHitag2.Text = "Hitag-2 [00]"
        rbHitagS.Text = "Hitag-S [0C]"
        rbDeister2.Text = "Deister [02]"
        rbDeister3.Text = "Deister-2 [03]"
        rbEM1.Text = "EM4100/4102 [2A]"
        rbEM2.Text = "EM4450/4550 [2B]"
        chkReverse.Text = LOAD_LG.lg(53)
        chkTrsMode.Text = LOAD_LG.lg(57)

        ' Any stored value outside the six listed codes, like the "0C" default, selects Hitag-S.
        Select Case GetSetting(AppTitle, "xSettings", "tTyp2", "0C")
            Case "00"
                rbHitag2.Checked = True
            Case "01"
                rbHitag1.Checked = True
            Case "02"
                rbDeister2.Checked = True
            Case "03"
                rbDeister3.Checked = True
            Case "2A"
                rbEM1.Checked = True
            Case "2B"
                rbEM2.Checked = True
            Case Else
                rbHitagS.Checked = True
        End Select

        If GetSetting(AppTitle, "xSettings", "trsReverse", "0") = "1" Then
            chkReverse.Checked = True
        Else
            chkReverse.Checked = False
        End If

        ' Because chkTrsMode_CheckedChanged is wired, checking the box here also sets its Tag to
        ' "1".
        If GetSetting(AppTitle, "xSettings", "trsCryptoMode", "1") = "1" Then
            chkTrsMode.Checked = True
        Else
            chkTrsMode.Checked = False
        End If

        ' Applied explicitly so stored type and mode combine. For example, type "01" with mode "1"
        ' ends with the box disabled and unchecked, but with Tag "1".
        SetTrsMode(Me, New System.EventArgs)

        cmdOk.Text = LOAD_LG.lg(28)
        cmdEsc.Text = LOAD_LG.lg(29)

    End Sub

    Private Sub trsselectF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Dim tTmp As String = GetCheckedTrs()
            SaveSetting(AppTitle, "xSettings", "tTyp2", tTmp)

            Dim rTmp As String
            If chkReverse.Checked Then
                rTmp = "1"
            Else
                rTmp = "0"
            End If
            SaveSetting(AppTitle, "xSettings", "trsReverse", rTmp)

            Dim mTmp As String
            If chkTrsMode.Checked Then
                mTmp = "1"
            Else
                mTmp = "0"
            End If
            ' A disabled box is always unchecked, so types other than Hitag-2 and Hitag-S save
            ' trsCryptoMode "0".
            SaveSetting(AppTitle, "xSettings", "trsCryptoMode", mTmp)
        End If

    End Sub

    Private Sub SetTrsMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbHitag2.CheckedChanged, rbHitagS.CheckedChanged, rbHitag1.CheckedChanged, rbDeister2.CheckedChanged, rbDeister3.CheckedChanged, rbEM1.CheckedChanged, rbEM2.CheckedChanged

        If rbHitag2.Checked OrElse rbHitagS.Checked Then
            chkTrsMode.Enabled = True
            If CStr(chkTrsMode.Tag) = "1" Then
                chkTrsMode.Checked = True
            End If
        Else
            chkTrsMode.Enabled = False
            If chkTrsMode.Checked Then
                chkTrsMode.Checked = False
                ' Unchecking above fires chkTrsMode_CheckedChanged, which sets Tag to "0". Setting
                ' "1" afterwards keeps the remembered choice, so switching back to Hitag-2 or
                ' Hitag-S re-checks the box.
                chkTrsMode.Tag = "1"
            End If
        End If

    End Sub

    Private Sub chkTrsMode_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTrsMode.CheckedChanged

        If chkTrsMode.Checked Then
            chkTrsMode.Tag = "1"
        Else
            chkTrsMode.Tag = "0"
        End If

    End Sub

End Class
