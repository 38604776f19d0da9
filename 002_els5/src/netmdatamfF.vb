' Shows a dialog that asks for a number in txtNetMSNr and returns it in the form's Tag, prefixed
' with a two-digit type code. Load sets the title and the code from the current device type and
' prefills the number from DallevexPara. OK checks the entry and sets Tag, while Cancel leaves Tag
' as "cancel". MousePointer doubles as a busy flag: while it is nonzero, Cancel and closing are
' refused. UnloadMode records how the dialog was reached or left.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Friend Class netmdatamfF
    Inherits System.Windows.Forms.Form
    '*******************************************************************************
    ' TYPE:         Form
    '
    ' DESCRIPTION:  Kopplungsmodulauswahl RF-NetMaster
    '
    '*******************************************************************************

	#Region "Initialize/Terminate"
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Set on the first Load so the setup runs once, and cleared on Disposed.
    ''' </summary>
    Private FormLoaded As Boolean

	''' <summary>
	''' Closes the form only if it was loaded, marking the close as a programmatic unload.
	''' </summary>
	Public Sub Unload()
        If FormLoaded Then
            UnloadMode = CONSTS.UnloadModeEnum.ulUnload
            Me.Close()
        End If
	End Sub

	#End Region

    ''' <summary>
    ''' Maps the codes 0, 11 and 13 to the Default, WaitCursor and AppStarting cursors, and raises
    ''' error 5 for any other value. A nonzero value means an OK click is being handled.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property


    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        ' While busy, DialogResult None keeps the dialog open.
        If MousePointer <> 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            UnloadMode = CONSTS.UnloadModeEnum.ulCancel
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If MousePointer = 0 Then
            MousePointer = 11
            ' An empty number refocuses the field and beeps, and the dialog stays open because
            ' DialogResult is not set.
            If Me.txtNetMSNr.Text = "" Then
                ELS5_FCT.xSetFocus(txtNetMSNr, False)
                ELS5_FCT.BeepZ()
            Else
                ' For example, code "26" and number "12345678" give the Tag "2612345678".
                Me.Tag = txtSolnoRioTyp.Text & Me.txtNetMSNr.Text
                UnloadMode = CONSTS.UnloadModeEnum.ulOk
                MousePointer = 0
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
            ' Resets the cursor on both branches, so the busy state ends with the click.
            MousePointer = 0
        End If
    End Sub

    Private Sub netmdatamfF_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F1 opens help only when no Shift, Ctrl or Alt key is held.
        If Not (e.Shift Or e.Control Or e.Alt) Then
            Select Case e.KeyCode
                Case Keys.F1
                    My.Forms.els5F.ShowHelpContextID(CONSTS.HelpContextID.ELS5_Konfiguration_RF_Kommunikation_)
            End Select
        End If
    End Sub

    Private Sub netmdatamfF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub netmdatamfF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not FormLoaded Then
            FormLoaded = True
            UnloadMode = CONSTS.UnloadModeEnum.ulLoading
            ELS5_FCT.LoadFormSettings(Me)
            ' "cancel" stays the result unless OK replaces it.
            Me.Tag = "cancel"
            frmSolnoRio.Text = ""
            ' Device types "48", "28" and "29" use the code "26", and every other type uses "62".
            Select Case ELS_5.device.DeviceTyp2.Value
                Case "48", "28", "29"
                    Me.Text = "ELS ACM RF NetManager V7/V8"
                    txtSolnoRioTyp.Text = "26"
                Case Else
                    Me.Text = "ENiQ ACM RF NetManager"
                    txtSolnoRioTyp.Text = "62"
            End Select
            If ELS_5.device.DallevexPara.Length = 0 Then
                lblInfo.Text = DEVICE2.RenameIfRFOrITTNM(ELS_5.device.DeviceTyp2.Value, ELS_5.LG(CONSTS.LangID.i1559))
                txtNetMSNr.Text = ""
            Else
                lblInfo.Text = DEVICE2.RenameIfRFOrITTNM(ELS_5.device.DeviceTyp2.Value, ELS_5.LG(CONSTS.LangID.i1560))
                ' Mid is 1-based, so this takes characters 3 to 10. For example, "AB12345678"
                ' yields "12345678", and a shorter string yields fewer characters.
                txtNetMSNr.Text = Mid(ELS_5.device.DallevexPara, 3, 8)
            End If
            lblNetMSNr.Text = ELS_5.LG(CONSTS.LangID.i290) & " :"
            cmdOk.Text = ELS_5.LG(CONSTS.LangID.i9)
            cmdEsc.Text = ELS_5.LG(CONSTS.LangID.i10)
        End If
    End Sub

    Private Sub netmdatamfF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' While the form is busy, closing is cancelled with a beep, so settings are saved only on
        ' an allowed close.
        If MousePointer <> 0 Then
            ELS5_FCT.BeepX()
            e.Cancel = True
        Else
            ELS5_FCT.SaveFormSettings(Me)
        End If
    End Sub

    Private Sub netmdatamfF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub
End Class
