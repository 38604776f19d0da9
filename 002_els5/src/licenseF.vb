' Shows a license-terms dialog. The Shown handler loads a rich-text terms file into rtbLicense,
' and the language index xLG_PG picks which file. The link labels open PDF documents in the same
' language through SHOW_PDF.Show_DataSheetOrAGB. UnloadMode records how the dialog ends: ulLoading
' during Load, ulUser once the text has loaded, ulOk or ulCancel from the buttons, and ulUnload
' from Unload. FormLoaded makes the Load setup run once until the form is disposed.
Option Strict Off
Option Explicit On

Friend Class licenseF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets ulUnload before closing, so a close started from code is told apart from the OK, Cancel
    ''' and user states.
    ''' </summary>
    Public Sub Unload()
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    '
    '   Selbst definierter MausPointer - braucht man kaum noch
    '

    ' MousePtr-Wert für Form Icon anpassen
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Accepts only 0 (default cursor), 11 (wait) and 13 (app-starting); any other value raises
    ''' error 5 after the value is stored.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value

            Select Case FormMousePtr

                ' default  (Ausgangscurser des Formulars)

                Case 0
                    Me.Cursor = Cursors.Default

                    ' Hourglass

                Case 11
                    Me.Cursor = Cursors.WaitCursor

                    ' WIN95 AppHourGlass - braucht Form nicht ins Cursorbild zu fassen

                Case 13
                    Me.Cursor = Cursors.AppStarting

                Case Else
                    ' bisher globaler Err-Handler ausreichend
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Setting DialogResult closes a modally shown form, so no explicit Close is needed.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click

        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Any key pressed together with Shift, Ctrl or Alt is ignored. Escape calls the Cancel
    ''' handler, so it gives the same UnloadMode and DialogResult as the button.
    ''' </summary>
    Private Sub licenseF_KeyDown(ByVal sender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        If eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt Then Exit Sub

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1 'hlp
                els5F.ShowHelpContextID(0)
            Case System.Windows.Forms.Keys.Escape
                cmdEsc_Click(cmdEsc, New System.EventArgs())
        End Select

    End Sub

    ''' <summary>
    ''' The file loads in Shown, so the dialog is already visible. Refresh paints it with the
    ''' hourglass before LoadFile blocks.
    ''' </summary>
    Private Sub licenseF_Shown(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown

        Dim FN As String

        MousePointer = 11 ' Hourglass

        Me.Refresh()

        ' For example, xLG_PG = 3 gives AppDir &
        ' "Lizenz\DOM_BRO_1824_Nutzungsbedingungen_ELS_NL_Ansicht.rtf". Values outside 2–6 fall
        ' back to DE. AppDir is joined without adding a separator.
        FN = AppDir & "Lizenz\" & "DOM_BRO_1824_Nutzungsbedingungen_ELS_"
        Select Case xLG_PG
            Case 2
                FN = FN & "EN_Ansicht"
            Case 3
                FN = FN & "NL_Ansicht"
            Case 4
                FN = FN & "FR_Ansicht"
            Case 5
                FN = FN & "ES_Ansicht"
            Case 6
                FN = FN & "IT_Ansicht"
            Case Else
                FN = FN & "DE_Ansicht"
        End Select
        FN = FN & ".rtf"

        ' From here on, any error jumps to ErrOpenFile. It shows the path, the formatted error
        ' number and the description, then resumes at ErrExit.
        On Error GoTo ErrOpenFile
        Me.rtbLicense.LoadFile(FN, System.Windows.Forms.RichTextBoxStreamType.RichText)

        MousePointer = 0

        ' Reached only when LoadFile succeeds. On failure UnloadMode stays ulLoading.
        UnloadMode = CONSTS.UnloadModeEnum.ulUser

        Exit Sub

' Resets the cursor and sets DialogResult to Abort, which ends a modal dialog with Abort instead
' of OK or Cancel.
ErrExit:
        MousePointer = 0
        ' Unload-Vorgang der Form abbrechen

        Me.DialogResult = Windows.Forms.DialogResult.Abort
        Exit Sub

ErrOpenFile:
        Dim [eNum] As Integer = Err.Number
        Dim eText As String = Err.Description
        MsgBoxDbg(FN & vbNewLine & using1I(LG(772), [eNum]) & vbNewLine & eText, MsgBoxStyle.Exclamation, "")
        Resume ErrExit

    End Sub

    Private Sub licenseF_Load(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim myMsg As String

        ' Guards against running the setup twice on the same instance.
        If FormLoaded = True Then Exit Sub
        FormLoaded = True


        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        CenterToScreen()

        ' ELS-Info-Titel bilden
        Text = ELS5_INFO & RemoveShortCut(els5F.mHelp_License.Text) & " ..."


        ' Texte anpassen
        llblPrivacyPolicy.Text = LG(1882)
        ' myMsg is inserted into the localized label text by Format2.
        myMsg = "ELS-Software"
        llblDatasheet.Text = Format2(LG(1880), myMsg)
        myMsg = "Beispielfirma Schliesssysteme AG"
        llblAGB.Text = Format2(LG(1879), myMsg)
        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)

    End Sub

    ''' <summary>
    ''' Cleared in Disposed, so only the guard in Load depends on it.
    ''' </summary>
    Private FormLoaded As Boolean
    Private Sub licenseF_Disposed(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False

    End Sub


    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

    ''' <summary>
    ''' The path is relative here, and AppDir is prepended at the call. The wait cursor covers only
    ''' the viewer call.
    ''' </summary>
    Private Sub llblPrivacyPolicy_LinkClicked(ByVal sender As System.Object, ByVal eventArgs As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblPrivacyPolicy.LinkClicked
        Dim FN As String


        FN = "Lizenz\" & "DOM_BRO_1824_Datenschutzerklaerung_ELS_"
        Select Case xLG_PG
            Case 2
                FN = FN & "EN_Ansicht"
            Case 3
                FN = FN & "NL_Ansicht"
            Case 4
                FN = FN & "FR_Ansicht"
            Case 5
                FN = FN & "ES_Ansicht"
            Case 6
                FN = FN & "IT_Ansicht"
            Case Else
                FN = FN & "DE_Ansicht"
        End Select
        FN = FN & ".pdf"

        MousePointer = 11 ' Hourglass

        SHOW_PDF.Show_DataSheetOrAGB(AppDir & FN)

        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Non-German files are named "datasheet ELS Software_XX". The default case uses "Datenblatt
    ''' ELS Software_DE"; xLG_PG = 4 gives "Lizenz\datasheet ELS Software_FR.pdf".
    ''' </summary>
    Private Sub llblDatasheet_LinkClicked(ByVal sender As System.Object, ByVal eventArgs As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblDatasheet.LinkClicked
        Dim FN As String


        FN = "Lizenz\"
        Select Case xLG_PG
            Case 2
                FN = FN & "datasheet ELS Software_EN"
            Case 3
                FN = FN & "datasheet ELS Software_NL"
            Case 4
                FN = FN & "datasheet ELS Software_FR"
            Case 5
                FN = FN & "datasheet ELS Software_ES"
            Case 6
                FN = FN & "datasheet ELS Software_IT"
            Case Else
                FN = FN & "Datenblatt ELS Software_DE"
        End Select
        FN = FN & ".pdf"

        MousePointer = 11 ' Hourglass

        SHOW_PDF.Show_DataSheetOrAGB(AppDir & FN)

        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Uses the same language switch as the privacy link: xLG_PG = 2 gives
    ''' "Lizenz\DOM_BRO_1823_AGBs_EN_Ansicht.pdf".
    ''' </summary>
    Private Sub llblAGB_LinkClicked(ByVal sender As System.Object, ByVal eventArgs As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblAGB.LinkClicked
        Dim FN As String


        FN = "Lizenz\" & "DOM_BRO_1823_AGBs_"
        Select Case xLG_PG
            Case 2
                FN = FN & "EN_Ansicht"
            Case 3
                FN = FN & "NL_Ansicht"
            Case 4
                FN = FN & "FR_Ansicht"
            Case 5
                FN = FN & "ES_Ansicht"
            Case 6
                FN = FN & "IT_Ansicht"
            Case Else
                FN = FN & "DE_Ansicht"
        End Select
        FN = FN & ".pdf"

        MousePointer = 11 ' Hourglass

        SHOW_PDF.Show_DataSheetOrAGB(AppDir & FN)

        MousePointer = 0
    End Sub
End Class
