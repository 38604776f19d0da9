''' <summary>
''' Modal pick list: OK, a double-click or Enter stores the Name of the first selected item of
''' lvSelect in Tag and closes with DialogResult.OK, while the cmdEsc button closes with Cancel.
''' Button captions and the no-selection message come from lg.
''' </summary>
Friend Class selectF
    Inherits System.Windows.Forms.Form
	
	Private imgList As System.Windows.Forms.ImageList
	
	Public Sub Unload()
		imgList = Nothing
		Close()
	End Sub
	
Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
	DialogResult = System.Windows.Forms.DialogResult.Cancel
End Sub

Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
	
	Dim ok As Boolean
	Dim i As Integer
	' ListItems is indexed from 0, hence i - 1.
	For i = 1 To lvSelect.ListItems.Count
		If lvSelect.ListItems.Item(i - 1).Selected Then
			Tag = lvSelect.ListItems.Item(i - 1).Name
			ok = True
			Exit For
		End If
	Next i
	If Not ok Then
        ' With nothing selected the dialog stays open; lg(39) is filled with the first column
        ' header text.
        MsgBox1(using1S(lg(39), lvSelect.ColumnHeaders(0).Text), MsgBoxStyle.Information)
        lvSelect.Focus()
	Else
		DialogResult = System.Windows.Forms.DialogResult.OK
	End If
	
End Sub

Private Sub selectF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
	
	' Preselecting the first item lets Enter accept it at once; an empty list is left unselected.
	If lvSelect.Count > 0 Then
		lvSelect.ListItems.Item(0).Selected = True
		lvSelect.ListItems.Item(0).Focused = True
	End If
	
End Sub

Private Sub selectF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
	
    CenterToParent()
	imgList = imgTreeIcons
	lvSelect.SmallIcons = imgList
	cmdOK.Text = lg(40)
	cmdEsc.Text = lg(41)
	
End Sub

Private Sub lvSelect_DblClick() Handles lvSelect.DblClick
	
	cmdOk_Click(cmdOK, New System.EventArgs())
	
End Sub

Private Sub lvSelect_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvSelect.KeyPress
	Dim keyAscii As Char = e.KeyChar
	If keyAscii = ControlChars.Cr Then
		' Handled stops the Enter key from further processing.
		e.Handled = True
		cmdOk_Click(cmdOK, New System.EventArgs())
	End If
End Sub
End Class
