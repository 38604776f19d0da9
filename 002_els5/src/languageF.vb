''' <summary>
''' A dialog that lets the user pick a program language and a database language from two groups of
''' six radio buttons, each preselected from xLG_PG and xLG_DB when it loads. Checking a program
''' language also checks the same database language and shows its flag. On OK, a new program
''' language is written to the INI file, and a new database language reloads the event descriptions.
''' UnloadMode records how the dialog was closed.
''' </summary>
Friend Class languageF
	
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	''' <summary>
	''' Makes Load set up the controls only once, until Disposed clears it.
	''' </summary>
	Private FormLoaded As Boolean
	
	Public Sub Unload()
		UnloadMode = CONSTS.UnloadModeEnum.ulUnload
		Me.Close()
	End Sub
	
	Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
		UnloadMode = CONSTS.UnloadModeEnum.ulCancel
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		Dim l As Integer
		Dim ix As Short
		Dim changed As Boolean
		
		' Option index ix maps to language number ix + 1, so the third button (ix = 2) gives 3; an
		' unchanged choice leaves the loop without writing anything.
		For ix = 0 To 5
			If optLgPG.Item(ix).Checked = True Then
				l = ix + 1
				If xLG_PG = l Then Exit For
				xLG_PG = l
				WriteIniString(ELS5_Inifile, "Settings", "Language", UCase(xLG_xx(xLG_PG)))
				changed = True
				Exit For
			End If
		Next ix
		
		For ix = 0 To 5
			If optLgDB.Item(ix).Checked = True Then
				l = ix + 1
				If xLG_DB = l Then Exit For
				xLG_DB = l
				Update_LGTables()
				changed = True
				Exit For
			End If
		Next ix
		
		' The message is shown once, even when both languages changed.
		If changed Then
			MsgBox1(LG(808) & vbCrLf & vbCrLf & LG(809), MsgBoxStyle.Information, "")
		End If
		
		UnloadMode = CONSTS.UnloadModeEnum.ulOk
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		
	End Sub
	
	Private Sub languageF_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Short = e.KeyCode
		' VB converts a True Boolean to -1, so Shift is nonzero whenever any modifier is held, and
		' F1 help is then skipped.
		Dim Shift As Short = e.Shift + e.Alt * 2 + e.Control * 4
		If Shift Then Exit Sub
		
		Select Case KeyCode
			Case System.Windows.Forms.Keys.F1 : els5F.ShowHelpContextID(1260)
		End Select
	End Sub
	
	Private Sub languageF_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
		' Replaces the ulLoading state set during Load, once the dialog is on screen.
		UnloadMode = CONSTS.UnloadModeEnum.ulUser
	End Sub
	
	Private Sub languageF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not FormLoaded Then
			FormLoaded = True
			UnloadMode = CONSTS.UnloadModeEnum.ulLoading
			CenterToParent()
			
			Me.Text = ELS5_INFO & LG(797)
			
			' imgFlags is indexed directly by language number, while the option arrays are
			' zero-based, hence xLG_PG - 1 below.
			Dim bmp As System.Drawing.Bitmap = imgFlags.Images.Item(xLG_PG)
			Me.Icon = IconOfBitmap(bmp)
			picFlag.Image = imgFlags.Images.Item(xLG_PG)
			
			Dim txt As String
			txt = LG(798) & vbCrLf
			txt = txt & LG(799)
			lblInfo.Text = txt
			
			'PG
			frmLgPG.Text = LG(800)
			optLgPG.Item(0).Text = LG(802)
			optLgPG.Item(1).Text = LG(803)
			optLgPG.Item(2).Text = LG(804)
			optLgPG.Item(3).Text = LG(805)
			optLgPG.Item(4).Text = LG(806)
			optLgPG.Item(5).Text = LG(807)
			
			optLgPG.Item(xLG_PG - 1).Checked = True
			
			'DB
			frmLgDB.Text = LG(801)
			optLgDB.Item(0).Text = optLgPG.Item(0).Text
			optLgDB.Item(1).Text = optLgPG.Item(1).Text
			optLgDB.Item(2).Text = optLgPG.Item(2).Text
			optLgDB.Item(3).Text = optLgPG.Item(3).Text
			optLgDB.Item(4).Text = optLgPG.Item(4).Text
			optLgDB.Item(5).Text = optLgPG.Item(5).Text
			
			optLgDB.Item(xLG_DB - 1).Checked = True
			
			cmdOk.Text = LG(9)
			cmdEsc.Text = LG(10)
		End If
	End Sub
	
	Private Sub languageF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		FormLoaded = False
	End Sub
	
	Private Sub optLgPG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optLgPG.CheckedChanged
		Dim Index As Short = optLgPG.GetIndex(sender)
		If CType(sender, System.Windows.Forms.RadioButton).Checked Then
			picFlag.Image = imgFlags.Images.Item(Index + 1)
			' This only moves the database selection; nothing is stored until OK reads it.
			optLgDB.Item(Index).Checked = True
		End If
	End Sub

	' The tables read in the database language xLG_DB are read again after it changes.
	Private Sub Update_LGTables()
		HISTORY1.Read_EventDesc()
	End Sub

End Class
