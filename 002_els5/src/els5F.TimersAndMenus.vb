Partial Friend Class els5F
    Inherits System.Windows.Forms.Form

    ' The edit commands set mEditIndex and start Timer1, so the command runs after the menu closed.
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        mEditX_EditMode(mEditIndex)
    End Sub

    ' Started by mFile_Login_Click: the new login runs after the menu closed.
    Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        mFileX_Login_Click()
    End Sub

    ' Started by els5F_Shown when the user's password must be changed (at this login, or expired):
    ' the change runs once the main window is up; without it the program ends.
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        If Not EditCurrentUser() Then mFile_Exit_Click(mFile_Exit, e)
    End Sub

    ' Each toolbar button's Tag names the menu command it runs.
    Private Sub tbToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _tbToolBar_Button1.Click, _tbToolBar_Button2.Click, _
            _tbToolBar_Button4.Click, _tbToolBar_Button5.Click, _tbToolBar_Button6.Click, _tbToolBar_Button8.Click, _tbToolBar_Button9.Click, _
            _tbToolBar_Button10.Click, _tbToolBar_Button11.Click, _tbToolBar_Button12.Click, _tbToolBar_Button13.Click, _tbToolBar_Button15.Click, _
            _tbToolBar_Button16.Click, _tbToolBar_Button17.Click, _tbToolBar_Button18.Click, _tbToolBar_Button20.Click, _tbToolBar_Button25.Click, _
            _tbToolBar_Button26.Click
        Select Case CStr(CType(sender, ToolStripItem).Tag)
            Case "Print" : mFile_Print_Click(mFile_Print, e)
            Case "Properties" : mFile_Properties_Click(mFile_Properties, e)
            Case "Login" : mFile_Login_Click(mFile_Login, e)
            Case "New" : mEdit_EditMode_New_Click(mEdit_EditMode_New, e)
            Case "Edit" : mEdit_EditMode_Edit_Click(mEdit_EditMode_Edit, e)
            Case "Cut" : mEdit_EditMode_Cut_Click(mEdit_EditMode_Cut, e)
            Case "Copy" : mEdit_EditMode_Copy_Click(mEdit_EditMode_Copy, e)
            Case "Paste" : mEdit_EditMode_Paste_Click(mEdit_EditMode_Paste, e)
            Case "Delete" : mEdit_EditMode_Delete_Click(mEdit_EditMode_Delete, e)
            Case "ViewLarge" : mView_ListMode_Click(mView_ListMode.Item(0), e)
            Case "ViewSmall" : mView_ListMode_Click(mView_ListMode.Item(1), e)
            Case "ViewList" : mView_ListMode_Click(mView_ListMode.Item(2), e)
            Case "ViewDetails" : mView_ListMode_Click(mView_ListMode.Item(3), e)
            Case "Refresh" : mView_Refresh_Click(mView_Refresh, e)
            Case "SearchName" : mStamm_Search_Click(mStamm_Search, e)
            Case "SearchDevice" : mDomCom_Search_Click(mDomCom_Search, e)
        End Select
    End Sub

    Private Sub mView_ListMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mView_ListMode.Click
        Dim Index As Short = mView_ListMode.GetIndex(CType(sender, ToolStripMenuItem))
        For i As Short = 0 To 3
            mView_ListMode.Item(i).Checked = i = Index
        Next
        lv1.View = CToVb8LvView(Index)
    End Sub

    Private Sub mView_Refresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mView_Refresh.Click
        If tv1.SelectedNode IsNot Nothing Then Refresh_tv1(False, True, False)
    End Sub

    ' The detail list lv2 is shown or hidden; its state is kept as els5F_lv2_Ok.
    Private Sub mView_lv2Visible_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mView_lv2Visible.Click
        lv2_Ok = Not lv2_Ok
        mView_lv2Visible.Checked = lv2_Ok
        If Not lv2_Maximized Then sc2.Panel2Collapsed = Not lv2_Ok
        SaveSetting(AppTitle, "Settings", els5_LV2_OK, CStr(lv2_Ok))
    End Sub

    Private Sub mFile_Properties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFile_Properties.Click
        propertiesF.ShowDialog()
    End Sub

    Private Sub mFile_SelectMandant_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFile_SelectMandant.Click
        Dim MandantNr As Integer
        If Not Select_Mandant(ShowMandant, MandantNr) Then Exit Sub
        If MandantNr = mandant.MandantNr Then Exit Sub
        Unload_Mandant_Forms()
        mandant.MandantNr = MandantNr
        Display_MandantInfo(True)
        Refresh_tv1(False, True, False)
    End Sub

    Private Sub mHelp_Contents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mHelp_Contents.Click
        ShowHelpContextID(0)
    End Sub

    Private Sub mHelp_License_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mHelp_License.Click
        licenseF.ShowDialog()
    End Sub

    Private Sub mJournal_Anzeigen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mJournal_Anzeigen.Click
        journalF.Show()
        journalF.Activate()
    End Sub

    Private Sub mZeitausw_Anzeigen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mZeitausw_Anzeigen.Click
        zeitauswF.Tag = "Key_nothing" ' every person with time bookings
        zeitauswF.Show()
        zeitauswF.Activate()
    End Sub

    Private Sub mStamm_Blacklist_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mStamm_Blacklist.Click
        blacklistF.ShowDialog()
    End Sub

    Private Sub mStamm_TrsProgCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mStamm_TrsProgCheck.Click
        trsprogcheckF.ShowDialog()
    End Sub

    ' The person picked in the search (OK) opens in stammF, as the device search opens its device;
    ' the search then shows again, the persons not yet opened still picked (searchstammF_Shown),
    ' until Esc.
    Private Sub mStamm_Search_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mStamm_Search.Click
        Dim d As String
        Do While searchstammF.ShowDialog() = System.Windows.Forms.DialogResult.OK
            d = CStr(searchstammF.lstFound.ItemData(searchstammF.lstFound.ListIndex))
            Edit_Stamm(valI(Microsoft.VisualBasic.Strings.Left(d, Len(d) - 2), False), Microsoft.VisualBasic.Strings.Right(d, 2))
        Loop
    End Sub

    ' The sibling programs start only when els5 has added their global atom first; each program
    ' finds and deletes it. Unload deletes what is left.
    Private Function StartWithAtom(ByVal exe As String, ByVal AtomName As String, ByRef atomX As String, _
                                   Optional ByVal para As String = "") As Short
        atomX = AtomName & vbNullChar
        StartWithAtom = GlobalAddAtom(atomX)
        StartProgramm(Me, exe, para, True)
    End Function

    Private Sub mStamm_KomGeh_Start_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mStamm_KomGeh_Start.Click
        AtomKomGeh = StartWithAtom(ELS5_KOMGEH_EXE, "DQRXP35885", atomXK)
    End Sub

    Private Sub mStamm_Aufenthalt_Start_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mStamm_Aufenthalt_Start.Click
        AtomAufenthalt = StartWithAtom(ELS5_AUFENTHALT_EXE, "QDPRX14875", atomXA)
    End Sub

    Private Sub mStamm_TempRechte_Start_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mStamm_TempRechte_Start.Click
        AtomTempRechte = StartWithAtom(ELS5_TEMPRECHTE_EXE, "RPHWD59255", atomTR, _
                                       " DIR=" & AppDir & ";USER=" & bediener & ";MNDT=" & mandant.MandantNr)
    End Sub

    Private Sub mDomCom_Alarm_Start_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mDomCom_Alarm_Start.Click
        AtomAlarmView = StartWithAtom(ELS5_ALARM_EXE, "TZPEX74865", atomAV)
    End Sub

    Private Sub mDomCom_EvtExport_Start_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mDomCom_EvtExport_Start.Click
        ' No DIR=: evt5-export upper-cases its arguments, which breaks a path on a case-sensitive
        ' file system; started from AppDir, it reads els5.ini there.
        AtomEvtExport = StartWithAtom(EVT5_EXP_EXE, "SZTWV93625", atomEE, " USER=" & bediener)
    End Sub


    ' Read or write a transponder with a handheld: the drop-down item's Tag is the handheld's
    ' DeviceNr; deviceF starts the card action that HHELD_ACTION names once it is shown.
    Private Sub tbToolBar_HHeldClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles _tbToolBar_Button22.DropDownItemClicked, _
            _tbToolBar_Button23.DropDownItemClicked
        DEVICE1.HHELD_ACTION = CStr(CType(sender, ToolStripItem).Tag)
        Edit_Device(valI(CStr(e.ClickedItem.Tag), False))
        DEVICE1.HHELD_ACTION = ""
    End Sub

    Private Sub mHelp_Info1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mHelp_Info1.Click
        loadinfoF.ShowDialog()
        loadinfoF.Dispose()
    End Sub

    ' The line menu works on the line selected in the lines' list, else on line 1.
    Private Function MenuLineNr() As Integer
        MenuLineNr = 1
        If CStr(lv2.Tag) = "Key_Lines" AndAlso SelectedKey <> "" AndAlso SelectedKey <> "multiselect" Then MenuLineNr = valI(Mid(SelectedKey, 6), False)
    End Function

    Private Sub mLine_Properties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mLine_Properties.Click
        lineF.Tag = "update"
        lineF.UsedLineNr = MenuLineNr()
        lineF.ShowDialog()
        DoEvents(False)
        lineF.Unload()
    End Sub

    Private Sub mLine_Start_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mLine_Start.Click
        StartProgramm(Me, AppDir & ELS5_LINE_EXE, " /LINE:" & MenuLineNr() & " /min", False)
    End Sub

    ' The line ends itself on its command XX in quadalin.OnlineCmd (lineF's Stop).
    Private Sub mLine_Stop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mLine_Stop.Click
        Send_OnlineCmd("XX", 0 - MenuLineNr(), 0, PC_NAME, True, 0, False)
    End Sub

    Private Sub mStamm_MastercardDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mStamm_MastercardDelete.Click
        Dim masterCardForm As New mastercardF With {.ShowEditMasterCards = True}
        masterCardForm.ShowDialog()
        pause(50)
        masterCardForm.Unload()
    End Sub

    ' A person type of the Stamm menu: its node under the persons' root lists its persons.
    Private Sub mStamm_Typen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mStamm_Typen.Click
        Dim Index As Short = mStamm_Typen.GetIndex(CType(sender, ToolStripMenuItem))
        Select_RootItem(tvlv_trspndr)
        Select_RootItem(tvlv_trspndr & "_" & str0(Index, 2))
        mStamm_Typen(Index).Checked = True
    End Sub

End Class
