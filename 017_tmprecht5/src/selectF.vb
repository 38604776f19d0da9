' Shows a list view from which the user picks one entry, returning its Name in Tag with
' DialogResult OK. Load runs once per instance, guarded by selectF_loaded, which Disposed clears.
' Activation puts Tag at "cancel" and makes sure an entry is selected, and deactivation restores
' the size recorded at load. Enter and double-click both go through the OK handler, and searches
' go through Find_lv with the find form f1.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class selectF
	Inherits System.Windows.Forms.Form
	Private imgList As System.Windows.Forms.ImageList
	Private f1 As findlvF
	''' <summary>
	''' Width and height taken once in Load, so ResizeForm can undo any resizing when the form is
	''' deactivated.
	''' </summary>
	Private MeWidth As Integer
	Private MeHeight As Integer

	Private Sub ResizeForm()
		' Nothing to do at the stored size, which also avoids re-centering.
		If MeWidth = Me.Width And MeHeight = Me.Height Then Exit Sub
		Me.Width = MeWidth
		Me.Height = MeHeight
		CenterForm(Me, Nothing)
	End Sub
	
	Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim i As Integer
		Dim bSelected As Boolean '=bEingabe nicht auswertbar
		
		' ListItems is zero-based, hence i - 1, and only the first selected entry is used.
		For i = 1 To lvSelect.ListItems.Count
			With lvSelect.ListItems(i - 1)
				If .Selected Then
					' Tag carries the result to the caller and stays "cancel" from Activated
					' unless an entry is confirmed here.
					Me.Tag = .Name
					bSelected = True
					Exit For
				End If
			End With
		Next 
		If Not bSelected Then 
			MsgBox1(Using1S(lg(58), lvSelect.ColumnHeaders.Item(0).Text), MsgBoxStyle.Information, "")
			xSetFocus(lvSelect)
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
		End If
	End Sub
	
	
	Private Sub selectF_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Dim i As Integer
        Dim bSelected As Boolean '=bEingabe nicht auswertbar
        ' While findF_Active is set, focus changes from the find form leave selection and layout
        ' alone.
        If findF_Active Then Exit Sub
		lvSelect.FitColumnWidth0(0, lvSelect.ColumnHeaders(0).Width)
		Me.Refresh()
		Me.Tag = "cancel"
	
	
		With lvSelect
			.Focus()
			If .ListItems.Count > 0 Then
				For i = 1 To .ListItems.Count
					With .ListItems(i - 1)
                        If .Selected Then
                            .EnsureVisible()
							bSelected = True
							Exit For
						End If
					End With
				Next 
				' With nothing selected, the first visible entry is selected so OK has a choice.
				If Not bSelected Then .GetFirstVisible.Selected = True
			End If
		End With
    End Sub
	
	Private Sub selectF_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
        If findF_Active Then Exit Sub
        lvSelect.SortKey = -1
        If lvSelect.FullRowSelect Then lvSelect.FullRowSelect = False
        ResizeForm()
	End Sub
	
	Private Sub selectF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		If selectF_loaded Then Exit Sub
		
		imgList = imgTreeIcons
		lvSelect.SmallIcons = imgList
		'set treeview icons
		
		CenterForm(Me, Nothing)
		
		MeWidth = Me.Width
		MeHeight = Me.Height
		
		cmdOK.Text = lg(56) 'OK
		cmdEsc.Text = lg(57) 'Abbruch
		
		selectF_loaded = True
    End Sub
	
	Public Sub Unload()
		If Not selectF_loaded Then Exit Sub
		' The find form is released before this form is disposed.
		UnloadFindLVForm(f1)
		imgList = Nothing
        Me.Dispose()
	End Sub
	
    Private Sub selectF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        selectF_loaded = False
    End Sub

	
    Private Sub lvSelect_DblClick() Handles lvSelect.DblClick
        Call cmdOk_Click(cmdOK, New System.EventArgs)
    End Sub

    Private Sub lvSelect_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvSelect.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        Select Case KeyAscii
            ' Enter confirms like OK, and Handled keeps the list view from processing the key
            ' itself.
            Case 13
                e.Handled = True
                Call cmdOk_Click(cmdOK, New System.EventArgs)
        End Select
    End Sub
	
    Private Sub lvSelect_xStartFind(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvSelect.xStartFind
        Call Find_lv(Me, f1, lvSelect, FindNext)
        ' ByRef flag reports back to the list view that the find form is now loaded.
        findlvF_loaded = True
    End Sub
End Class
