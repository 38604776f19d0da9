' Shows a list from which the user picks one entry, and returns the result in the form's Tag: the
' chosen item's Name after OK, "cancel" after Cancel or a plain window close, and an empty string
' after Unload. Load does its setup once and saves the layout, and Shown focuses the list and
' makes sure an item is selected. UnloadMode records how the form is closing so FormClosing can
' tell these cases apart, and FormClosing also undoes any width change.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class selectF
	Inherits System.Windows.Forms.Form
	
	Private imgList As System.Windows.Forms.ImageList
	Private UnloadMode As UnloadModeEnum = UnloadModeEnum.ulUser
	
	''' <summary>
	''' Layout saved at load so FormClosing can undo a resize.
	''' </summary>
	Dim MeWidth, LvWidth, OkLeft, EscLeft As Integer
	Dim FormLoaded As Boolean
	
	Public Sub Unload()
		'UPGRADE_NOTE: Setting an object to nothing can cause default instances to re-create themselves. Click for more: 'ms-help://MS.VSCC.10/commoner/redir/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		imgList = Nothing
		Me.Tag = ""
		' Setting ulUnload keeps FormClosing from replacing the empty Tag with "cancel".
		UnloadMode = UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		Me.Tag = "cancel"
		UnloadMode = UnloadModeEnum.ulCancel
		Me.DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		
		Dim i As Integer
		Dim found As Boolean
		
		' Only the first selected item counts; its Name becomes the result.
		For i = 0 To lvSelect.Items.count - 1
			If lvSelect.Items(i).Selected() Then
				'UPGRADE_WARNING: Couldn't resolve default property of object selectF.Tag. Click for more: 'ms-help://MS.VSCC.10/commoner/redir/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                Me.Tag = lvSelect.Items(i).Name
                found = True
                Exit For
            End If
        Next 

        ' With nothing selected DialogResult stays unset, so the dialog stays open after the
        ' message.
        If found = False Then
            Beep()
            MsgBox(USINGX.using1S(lg(67), lvSelect.Columns(0).Text), MsgBoxStyle.Information)
            xSetFocus(lvSelect)
        Else
            UnloadMode = UnloadModeEnum.ulOk
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub
	
	Private Sub selectF_Shown(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
		
		Dim i As Integer
		Dim Found As Boolean
		
		Me.Refresh()
		
		'UPGRADE_WARNING: Couldn't resolve default property of object selectF.Tag. Click for more: 'ms-help://MS.VSCC.10/commoner/redir/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		Me.Tag = ""
		xSetFocus(lvSelect)
		With lvSelect
			' The count check matters because an empty list has no TopItem to select.
			If .Items.count > 0 Then
				For i = 0 To .Items.count - 1
					If .Items(i).Selected() Then
						.Items(i).EnsureVisible()
						.Items(i).Focused = True
						Found = True
						Exit For
					End If
				Next 
				If Not Found Then
					.TopItem.Selected = True
				End If
			End If
		End With
		
		' Back to ulUser once shown, so a window close from now on counts as cancel.
		UnloadMode = UnloadModeEnum.ulUser
		
	End Sub
	
	Private Sub selectF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		' FormLoaded keeps this setup from running more than once per instance.
		If Not FormLoaded Then
			FormLoaded = True
			UnloadMode = UnloadModeEnum.ulLoading
			Me.CenterToParent()
			imgList = imgTreeIcons
			lvSelect.SmallImageList = imgList
			
			CenterForm(Me, My.Forms.importF)
			
			MeWidth = Me.Width 'for resize back
			LvWidth = lvSelect.Width
			OkLeft = cmdOK.Left
			EscLeft = cmdEsc.Left
			
			cmdOK.Text = lg(68) 'OK
			cmdEsc.Text = lg(8) 'Cancel
			
			selectF_loaded = True
		End If
		
	End Sub
	
	Private Sub selectF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		
		If UnloadMode = UnloadModeEnum.ulUser Then Me.Tag = "cancel"
		lvSelect.SortKey = -1
		lvSelect.FullRowSelect = False
		' Only a changed width triggers the restore, e.g. a form widened from 400 to 600 is set
		' back to 400 and re-centred.
		If MeWidth <> Me.Width Then 'only call resize event if width changed
			Me.Width = MeWidth
			lvSelect.Width = LvWidth
			cmdOK.Left = OkLeft
			cmdEsc.Left = EscLeft
			CenterForm(Me, Nothing)
		End If
		
	End Sub
	
	Private Sub selectF_Disposed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
		FormLoaded = False
		' Clears the shared flag that Load set.
		selectF_loaded = False
	End Sub
	
	Private Sub lvSelect_ColumnClickX(ByRef SortOk As Boolean) Handles lvSelect.ColumnClickX
		' Answers through the ByRef argument that every column click may sort the list.
		SortOk = True
	End Sub
	
	Private Sub lvSelect_DblClick() Handles lvSelect.DblClick
		' A double click takes the same path as OK, including the message when nothing is
		' selected.
		cmdOk_Click(cmdOK, New System.EventArgs())
	End Sub
End Class
