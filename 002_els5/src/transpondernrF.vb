' Shows a dialog that asks for a transponder serial number for the type currently in stamm, checks
' the entry by type and stores a padded result in stamm.TransponderSNrX. Shown reads the type,
' sets the PtgDeisterTrsp and MifareTrsp flags and matching input rules, and cmdOk_Click later
' relies on the same type and flags to validate the entry. Enter in the form runs the same path as
' OK. Load sets captions once, guarded by transpondernrF_loaded, which Disposed resets. UnloadMode
' and Tag record how the dialog was closed.
Imports cyvilor.ctrl_txt.KeyCheckEnum
Imports CONSTS.UnloadModeEnum
Imports DOMCOM1.dalvobex
Imports STAMM1
Imports ELS5_FCT
Imports MIFARE1
Imports els5_multi.ELS_5
Friend Class transpondernrF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copied from stamm in Shown. Both the type-specific input rules and the validation in
    ''' cmdOk_Click branch on this value.
    ''' </summary>
    Dim TransponderTyp As String
    ''' <summary>
    ''' Load, Shown, Unload, cancel and OK each set their own value.
    ''' </summary>
    Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Dim PtgDeisterTrsp As Boolean
    Dim MifareTrsp As Boolean

    ''' <summary>
    ''' Closes from code and leaves Tag empty, so it reads neither "ok" nor "cancel".
    ''' </summary>
    Public Sub Unload()
        Me.Tag = ""
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Close()
    End Sub

    Private Sub transpondernrF_Clear_Fields()
        Me.txtTrspTyp.Text = ""
        Me.txtTrspSNr.Text = ""
        lblInfo.Text = ""
        lblTrspNr.Text = ""
    End Sub
    ''' <summary>
    ''' Setting DialogResult closes a modal form. stamm is left untouched on cancel.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        Me.Tag = "cancel"
        Call transpondernrF_Clear_Fields()
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Validates by the same priority as Shown: type "0A", then Ptg, then Mifare, then the general
    ''' hex case. Only input that passes is written to stamm.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim wert_str As String
        Dim trsp_code As Integer

        wert_str = Trim(Me.txtTrspSNr.Text)

        If TransponderTyp = "0A" Then
            trsp_code = valHexStrI(wert_str)
            ' A parsed value of 32000 is above 31990, so trsp_code becomes -1, the warning appears
            ' and focus returns to the box.
            If trsp_code < 1 Or trsp_code > 31990 Then
                trsp_code = -1
            Else
                wert_str = StringS("0", 4) & hex0(trsp_code, 4)
            End If

        ElseIf PtgDeisterTrsp Then

            ' Read as decimal here, matching the kcInteger key check set in Shown for this type.
            trsp_code = valI(wert_str, False)

            If trsp_code < 1 Or trsp_code > dalvobex.Max_Ptg_CardNr Then
                trsp_code = -1
            Else
                wert_str = PTG_CUSTOM_DATA & hex0(trsp_code, 4)
            End If

        ElseIf MifareTrsp Then
            ' In this branch trsp_code keeps its default of 0 when the check passes, so only a
            ' zero value is rejected.
            If valHexStrL(wert_str) = 0 Then
                trsp_code = -1
            End If
        Else
            trsp_code = valHexStrI(wert_str)

            If trsp_code = 0 Then trsp_code = -1
        End If

        ' A value of -1 marks rejected input and keeps the dialog open for correction.
        If trsp_code = -1 Then
            Call MsgBox1(LG(405), vbExclamation + vbOKOnly, "")
            Me.txtTrspSNr.Focus()
            Exit Sub
        End If

        Me.Tag = "ok"

        ' Mifare entries are padded to 14 characters, the same as their MaxLength in Shown. Every
        ' other type is padded to 8.
        If MifareTrsp Then
            stamm.TransponderSNrX = str0S(wert_str, 14)
        Else
            stamm.TransponderSNrX = str0S(wert_str, 8)
        End If

        Call transpondernrF_Clear_Fields()
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub transpondernrF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode

        If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
            Select Case KeyCode
                Case System.Windows.Forms.Keys.F1

                    els5F.ShowHelpContextID(0)
            End Select
        End If
    End Sub

    Private Sub transpondernrF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        ' Enter (13) first tabs focus off the text box, waits briefly, then runs OK. Handled stops
        ' further processing of the key.
        If KeyAscii = 13 Then
            Windows.Forms.SendKeys.SendWait("{Tab}")
            pause(100)
            Me.cmdOk_Click(Me.cmdOK, New System.EventArgs())
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub transpondernrF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim bild_index As Integer

        ' Read on every showing, so a reused form picks up the current type.
        TransponderTyp = stamm.TransponderTyp.Value
        Me.txtTrspTyp.Text = TransponderTyp & "."

        Me.Text = Format2(LG(158), stamm.TransponderTypDesc)

        bild_index = Select_Trsp_Icon(TransponderTyp, False)

        pic.Image = els5F.imgLargeIcons.Images.Item(bild_index)

        ' The Ptg flag needs both XXX_PTG_DEVICES and a type of "02" or "03". When both flags are
        ' false, the general hex branch applies.
        PtgDeisterTrsp = (XXX_PTG_DEVICES And (TransponderTyp = "02" Or TransponderTyp = "03"))

        MifareTrsp = (TransponderTyp = "09" Or TransponderTyp = "47")

        ' Reset first, because only the Mifare branch widens the box.
        txtTrspSNr.Width = 85

        If TransponderTyp = "0A" Then
            txtTrspSNr.MaxLength = 4
            txtTrspSNr.HexLength = 4
            txtTrspSNr.KeyCheck = ctrl_txt.KeyCheckEnum.kcHex
        ElseIf PtgDeisterTrsp Then
            txtTrspSNr.MaxLength = 5
            txtTrspSNr.HexLength = 0
            txtTrspSNr.KeyCheck = ctrl_txt.KeyCheckEnum.kcInteger
        ElseIf MifareTrsp Then
            txtTrspSNr.MaxLength = 14
            txtTrspSNr.HexLength = 0
            txtTrspSNr.KeyCheck = ctrl_txt.KeyCheckEnum.kcArray
            txtTrspSNr.Width = 120
        Else
            txtTrspSNr.MaxLength = 8
            txtTrspSNr.HexLength = 8
            txtTrspSNr.KeyCheck = ctrl_txt.KeyCheckEnum.kcHex
        End If

        If PtgDeisterTrsp Then

            lblInfo.Text = LG(521)
            lblTrspNr.Text = LG(12) & " :"

        Else

            ' Restores the default captions stored in Tag during Load, since an earlier Ptg
            ' showing may have replaced them.
            lblInfo.Text = lblInfo.Tag
            lblTrspNr.Text = lblTrspNr.Tag
        End If

        Call xSetFocus((txtTrspSNr), False)
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub transpondernrF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs the setup once per form instance. Disposed clears the flag.
        If Not transpondernrF_loaded Then
            transpondernrF_loaded = True
            UnloadMode = CONSTS.UnloadModeEnum.ulLoading
            Me.CenterToParent()
            Me.Text = LG(158)
            Frame1.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            Frame1.Text = ""
            lblInfo.Tag = LG(159)
            lblTrspNr.Tag = LG(160) & " :"
            Me.txtTrspTyp.Text = ""
            Me.txtTrspSNr.Text = ""
            Me.txtTrspTyp.Enabled = False
            cmdOK.Text = LG(9)
            cmdEsc.Text = LG(10)
        End If
    End Sub

    Private Sub transpondernrF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        transpondernrF_loaded = False
    End Sub

    ''' <summary>
    ''' For Mifare, lets digits, A-F and Backspace through. Lowercase a-f becomes uppercase, for
    ''' example 'b' (98) minus 32 gives 'B' (66). Setting KeyAscii to 0 drops any other key.
    ''' </summary>
    Private Sub txtTrspSNr_KeyPressX(ByRef KeyAscii As Integer) Handles txtTrspSNr.KeyPressX
        Dim keychar As String
        If MifareTrsp Then
            If KeyAscii <> System.Windows.Forms.Keys.Back Then
                keychar = ChrW(KeyAscii)
                Select Case keychar
                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"

                    Case "A", "B", "C", "D", "E", "F"

                    Case "a", "b", "c", "d", "e", "f"

                        KeyAscii = KeyAscii - 32
                    Case Else

                        KeyAscii = 0
                End Select
            End If
        End If
    End Sub
End Class
