''' <summary>
''' A dialog for picking a transponder type code, a reverse-reader flag and a transponder mode flag,
''' all stored with GetSetting and SaveSetting under the "xSettings" section. On load it reads the
''' stored values into the radio buttons and check boxes. It then calls SetTrsMode so the mode box
''' is enabled only for types that allow it. Values are written back only when the form closes with
''' DialogResult OK, which cmdOk sets. The mode box's Tag remembers the user's choice so it can come
''' back when an allowing type is selected again.
''' </summary>
Public Class trsselectF


    ''' <summary>
    ''' The final "0C" branch stands for rbHitagS, which has no test of its own, so "0C" is also
    ''' returned when no button is checked.
    ''' </summary>
    Private Function GetCheckedTrs() As String
        If (rbHitag1.Checked) Then
            Return "01"
        ElseIf (rbHitag2.Checked) Then
            Return "00"
        ElseIf (rbDeister2.Checked) Then
            Return "02"
        ElseIf (rbDeister3.Checked) Then
            Return "03"
        ElseIf (rbEM1.Checked) Then
            Return "2A"
        ElseIf (rbEM2.Checked) Then
            Return "2B"
        Else
            Return "0C"
        End If

    End Function

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub trsselectF_Load( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
        ) Handles MyBase.Load
        Me.Text = LOAD_LG.lg(LN.Transponder)
        Me.GroupBox1.Text = ""
        Me.rbHitag1.Text = "Hitag-1 [01]"
        Me.rbHitag2.Text = "Hitag-2 [00]"
        Me.rbHitagS.Text = "Hitag-S [0C]"
        Me.rbDeister2.Text = "Deister [02]"
        Me.rbDeister3.Text = "Deister-2 [03]"
        Me.rbEM1.Text = "EM4100/4102 [2A]"
        Me.rbEM2.Text = "EM4450/4550 [2B]"
        Me.chkReverse.Text = LOAD_LG.lg(LN.ReverseReader)
        Me.chkTrsMode.Text = LOAD_LG.lg(LN.TransponderMode)

        ' These codes must match GetCheckedTrs; a missing or unknown stored value such as "7F"
        ' falls to Case Else and selects Hitag-S.
        Dim tTyp2 = GetSetting(AppTitle, "xSettings", "tTyp2", "0C")
        Select Case (tTyp2)
            Case ("00") : Me.rbHitag2.Checked = True
            Case "01" : Me.rbHitag1.Checked = True
            Case "02" : Me.rbDeister2.Checked = True
            Case "03" : Me.rbDeister3.Checked = True
            Case "2A" : Me.rbEM1.Checked = True
            Case "2B" : Me.rbEM2.Checked = True
            Case Else : Me.rbHitagS.Checked = True
        End Select
        Dim trsReverse = GetSetting(AppTitle, "xSettings", "trsReverse", "0")
        If trsReverse = "1" Then
            Me.chkReverse.Checked = True
        Else
            Me.chkReverse.Checked = False
        End If

        Dim trsTrsMode = GetSetting(AppTitle, "xSettings", "trsCryptoMode", "1")
        If trsTrsMode = "1" Then
            Me.chkTrsMode.Checked = True
        Else
            Me.chkTrsMode.Checked = False
        End If
        ' The mode box is set after the radio buttons, so it may be checked for a type that
        ' forbids it. With stored "2A" and "1", for example, this call unchecks and disables it
        ' while its Tag stays "1".
        SetTrsMode(Me, New EventArgs)
        Me.cmdOk.Text = LOAD_LG.lg(LN.OK)
        Me.cmdEsc.Text = LOAD_LG.lg(LN.Cancel)
    End Sub

    Private Sub trsselectF_FormClosing( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosingEventArgs _
        ) Handles Me.FormClosing
        ' Any other result leaves the stored settings unchanged.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then

            Dim tTyp2 = GetCheckedTrs()
            SaveSetting(AppTitle, "xSettings", "tTyp2", tTyp2)

            Dim trsReverse As String
            If Me.chkReverse.Checked Then
                trsReverse = "1"
            Else
                trsReverse = "0"
            End If
            SaveSetting(AppTitle, "xSettings", "trsReverse", trsReverse)


            Dim trsCryptoMode As String
            If Me.chkTrsMode.Checked Then
                trsCryptoMode = "1"
            Else
                trsCryptoMode = "0"
            End If

            ' A disabled mode box is always unchecked by SetTrsMode, so "0" is saved for types
            ' other than Hitag-2 and Hitag-S.
            SaveSetting(AppTitle, "xSettings", "trsCryptoMode", trsCryptoMode)

        End If
    End Sub

    Private Sub SetTrsMode( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs _
            ) Handles rbHitag1.CheckedChanged, rbHitag2.CheckedChanged, _
                    rbEM1.CheckedChanged, rbEM2.CheckedChanged, _
                    rbDeister2.CheckedChanged, rbDeister3.CheckedChanged, _
                    rbHitagS.CheckedChanged

        ' Only Hitag-2 and Hitag-S enable the mode box. Its check is restored from the Tag when
        ' the box is re-enabled.
        If Me.rbHitag2.Checked OrElse Me.rbHitagS.Checked Then
            Me.chkTrsMode.Enabled = True
            If CStr(Me.chkTrsMode.Tag) = "1" Then Me.chkTrsMode.Checked = True
        Else
            Me.chkTrsMode.Enabled = False
            If Me.chkTrsMode.Checked = True Then
                Me.chkTrsMode.Checked = False
                ' Unchecking the box just raised chkTrsMode_CheckedChanged, which set the Tag to
                ' "0". This line puts back the "1" so the choice survives.
                Me.chkTrsMode.Tag = "1"
            End If
        End If
    End Sub

    Private Sub chkTrsMode_CheckedChanged( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles chkTrsMode.CheckedChanged
        ' The Tag follows every change, including changes made in code by SetTrsMode.
        If Me.chkTrsMode.Checked Then
            Me.chkTrsMode.Tag = "1"
        Else
            Me.chkTrsMode.Tag = "0"
        End If
    End Sub
End Class
