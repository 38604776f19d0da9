''' <summary>
''' Lets the user pick one of six languages and stores the choice. xLG_PG holds the current language
''' as a number from 1 to 6: it selects the flag image and the checked option when the form loads.
''' Picking an option shows its flag. OK writes the new language code to both ini files and reloads
''' the text file, but only if the choice differs from xLG_PG.
''' </summary>
Friend Class languageF
	
    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean
    
    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		
		Dim i As Short
		Dim myFlag As Integer
		Dim myLg As String
        Dim sFile As String
		
		
		For i = 0 To 5
			If optLg(i).Checked Then
				myFlag = i + 1
				' If the current language is chosen again, nothing is written, yet the dialog
				' still returns OK.
				If (xLG_PG = myFlag) Then Exit For
				
				xLG_PG = myFlag
				
				' For example, optLg(2) gives 3 and "NL"; the value 1 (Deutsch) falls to Case Else
				' and gives "GR".
				Select Case xLG_PG
					Case 2
						myLg = "UK"
					Case 3 
						myLg = "NL"
					Case 4
						myLg = "FR"
					Case 5
						myLg = "SP"
                    Case 6
                        myLg = "IT"
					Case Else
						myLg = "GR"
				End Select
                Call WriteIniString(ITT_Inifile, "Settings", "Language", myLg)
                Call WriteIniString(ITT_Inifile2, "Settings", "Language", myLg)

                sFile = AppDir & "pelsazo.lg"
                Call LoadTextFile(sFile, myLg, 96)
                Exit For
            End If
            Next i
		Me.DialogResult = Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub languageF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = using1S("# - Select language ...", XXX_ITT)
        Dim bmpFrm As System.Drawing.Bitmap = imgFlags.Images.Item(xLG_PG)
        Dim hIcon As IntPtr = bmpFrm.GetHicon
        ' Icon.FromHandle does not own the handle, so the clone keeps the form icon valid after
        ' DestroyIcon releases the handle made by GetHicon.
        Me.Icon = CType(Icon.FromHandle(hIcon).Clone(), Icon)
        Call DestroyIcon(hIcon)
        picFlag.Image = imgFlags.Images(xLG_PG)
		
		Dim myTxt As String = "Wählen Sie hier die gewünschte Sprache." & vbCrLf
		myTxt = myTxt & "(Choose desired language.)"
		lblInfo.Text = myTxt
		
        frmLg.Text = ""
		optLg(0).Text = "Deutsch"
		optLg(1).Text = "English"
		optLg(2).Text = "Nederlands"
		optLg(3).Text = "Français"
		optLg(4).Text = "Español"
        optLg(5).Text = "Italiano"

        ' The options are numbered from 0, so xLG_PG 3 checks optLg(2), Nederlands.
        optLg(xLG_PG - 1).Checked = True

        cmdOk.Text = "OK"
        cmdEsc.Text = "[Esc]"
	End Sub
	
	Private Sub optLgPG_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optLg.CheckedChanged
        Dim sndr As RadioButton = eventSender
        Dim Index As Short = optLg.GetIndex(eventSender)
        If sndr.Checked Then
			' Flag images use the same numbering as xLG_PG, one above the option index.
			picFlag.Image = imgFlags.Images(index + 1)
			optLg(index).Checked = True
		End If
	End Sub
End Class
