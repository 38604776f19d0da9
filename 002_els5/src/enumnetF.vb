' Modal dialog that fills a tree with network domains through ENUMNET1 and lets the user pick a
' node whose Tag becomes ELS_5.SelectResult. Domains are loaded when the dialog is first shown; a
' domain's servers are loaded only when it is first expanded, which is signalled by a single "-"
' placeholder child. While either load runs, LoadingNet is set and both buttons are disabled;
' closing and tree clicks only beep. UnloadMode records whether the dialog closed through OK,
' Cancel, Unload or the user.
Option Strict Off
Option Explicit On

Partial Friend Class enumnetF
	Inherits System.Windows.Forms.Form
	
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	
	Private xNode As System.Windows.Forms.TreeNode
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	Private LoadingNet As Boolean
	''' <summary>
	''' Holds the Ok button's allowed state so it can be restored after each load, instead of simply
	''' re-enabling it.
	''' </summary>
	Private EnableCmd As Boolean
	
	Public Sub Unload()
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		' Setting DialogResult closes the modal dialog without an explicit Close call.
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		xNode = tv1.SelectedNode
		If xNode Is Nothing Then
			ELS5_FCT.BeepZ()
			tv1.Focus()
			Exit Sub
		End If
		' Nodes with an empty Tag are not valid results, so OK beeps and keeps the dialog open.
		If CStr(xNode.Tag) = "" Then
			ELS5_FCT.BeepZ()
			tv1.Focus()
			Exit Sub
		End If
		ELS_5.SelectResult = CStr(xNode.Tag)
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub enumnetF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		If Not (eventArgs.Shift Or eventArgs.Control Or eventArgs.Alt) Then
			Select Case eventArgs.KeyCode
				Case System.Windows.Forms.Keys.F1
					My.Forms.els5F.ShowHelpContextID(0)
			End Select
		End If
	End Sub
	
	Private FormLoaded As Boolean
	Private Sub enumnetF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		
		' The Ok button's enabled state is copied from lineF's Ok button, as the line state sets it
		' (Mono reports lineF's controls disabled while this dialog is modal), and restored after each
		' network load.
		EnableCmd = CStr(My.Forms.lineF.Frame1.Tag) <> ELS_5.LG(1110)
		
		cmdEsc.Enabled = False
		cmdOk.Enabled = False
		' Refresh paints the disabled buttons before the synchronous domain load blocks the UI
		' thread.
		Me.Refresh()
		LoadingNet = True
		ELS5_FCT.ScreenMousePointer = 11
		ENUMNET1.Get_Domains(tv1)
		ELS5_FCT.ScreenMousePointer = 0
		LoadingNet = False
		cmdOk.Enabled = EnableCmd
		cmdEsc.Enabled = True
		' Reset after loading so a later close by the window's close box counts as a user close.
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub

	Private Sub enumnetF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		' The Load body runs once per instance; the flag is cleared again on Disposed.
		If FormLoaded Then Exit Sub
		FormLoaded = True


		UnloadMode = CONSTS.UnloadModeEnum.ulLoading

		Me.CenterToParent()
		Me.Text = ELS_5.LG(1131)
		tv1.SmallIcons = imgNet
		tv1.ShowRootLines = False
		cmdOk.Text = ELS_5.LG(9)
		cmdEsc.Text = ELS_5.LG(10)

	End Sub

	Private Sub enumnetF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		If LoadingNet Then
			ELS5_FCT.BeepZ()
			' Closing is refused during a load because the load is still using the tree.
			eventArgs.Cancel = True
		End If
	End Sub
	
	Private Sub enumnetF_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
		FormLoaded = False
	End Sub
	
	Private Sub tv1_ClickX() Handles tv1.ClickX
		If LoadingNet Then
			ELS5_FCT.BeepZ()
			Exit Sub
		End If
		xNode = tv1.SelectedNode
	End Sub
	
	Private Sub tv1_DblClick() Handles tv1.DblClick
		If LoadingNet Then
			ELS5_FCT.BeepZ()
			Exit Sub
		End If
		If xNode Is Nothing Then Exit Sub
		If CStr(xNode.Tag) = "" Then Exit Sub
		' A double-click reuses the OK path, so it applies the same Tag checks and result
		' assignment.
		cmdOk_Click(cmdOk, New System.EventArgs())
	End Sub
	
	Private Sub tv1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv1.BeforeExpand
		If LoadingNet Then Exit Sub
		xNode = e.Node
		' Only a node with exactly one child whose text is "-" is treated as unloaded; once its
		' servers are filled in, later expansions skip this block.
		If xNode.GetNodeCount(False) <> 1 Then Exit Sub
		If xNode.FirstNode.Text <> "-" Then Exit Sub
		xNode.Nodes.RemoveAt(0)
		cmdEsc.Enabled = False
		cmdOk.Enabled = False
		LoadingNet = True
		ELS5_FCT.ScreenMousePointer = 11
		ENUMNET1.Get_Server(tv1, xNode, xNode.Text, CStr(Me.Tag))
		ELS5_FCT.ScreenMousePointer = 0
		LoadingNet = False
		cmdOk.Enabled = EnableCmd
		cmdEsc.Enabled = True
	End Sub
End Class
