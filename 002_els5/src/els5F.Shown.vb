Partial Friend Class els5F
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once after Load (a remote start without a window calls it from Load): the mandant
    ''' caption, the person types, the texts of events, device types, key types and bookings, the
    ''' menus that depend on files and rights, then the tree.
    ''' </summary>
    Private Sub els5F_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim FenvoLioCliFound As Boolean
        Dim SearchIsVisible As Boolean
        If els5F_ShownDone Then Exit Sub
        els5F_ShownDone = True
        MousePointer = 11
        Me.Tag = AppTitle
        If MANDANTEN_VERSION Then Display_MandantInfo(True)
        Get_Stamm_Typen(SearchIsVisible)
        HISTORY1.Read_EventDesc()
        DEVICE1.Get_Device_Typen() : STAMM1.Read_TransponderDesc() : HISTORY1.Read_ZEBucDesc()
        CheckDLLClientMenuItems()
        CheckELSClientMenuItems(FenvoLioCliFound)
        CheckLicenseFile()
        mExcCom_ShowCards.Visible = ExcelAvailable
        Display_LineAndAufenthalt()
        ' The Stamm menu with its person jobs, and the time evaluation by the user's right.
        For Each m As ToolStripItem In {mStamm, mStamm_x3, mStamm_TrsProgCheck, mStamm_Blacklist, mStamm_x4, mStamm_MastercardDelete}
            m.Visible = True
        Next
        mStamm_MastercardDelete.Enabled = (USER1.ZUGRIFFSRECHT(ZGR_CARDSHOW) = ACCESS_ALL)
        mZeitausw.Visible = (USER1.ZUGRIFFSRECHT(USER1.ZGR_ZEITAUSW) <> 0)
        ' A password to be changed at this login, or expired, is changed once the window is up.
        Dim PwdRules, PwdExpires, PwdChangeNextLogin, DbError As Boolean, ExpireDays, PwdLen As Integer, PwdChanged As Date
        If SelectOrInsertUserOtherData_xx3_xx4(bediener, PwdRules, PwdExpires, PwdChangeNextLogin, ExpireDays, PwdLen, PwdChanged, DbError) Then
            Timer2.Enabled = PwdChangeNextLogin Or (PwdExpires And PwdChanged.AddDays(ExpireDays) < Now)
        End If
        ' The device objects that the Unload of File > Login dropped.
        If domcom5e Is Nothing Then Create_DomCom()
        udpListenerF.Show()
        If xLG_PG = 1 Then AppHelpFile = AppDir & "els5-gr.chm" Else AppHelpFile = AppDir & "els5-uk.chm"
        If Not FileExists(AppHelpFile, False) Then AppHelpFile = ""
        Add_RootItems(RootNode)
        LoadingForm = False
        tv1X_Click(False, False)
        MousePointer = 0
        ' From here a click on the close button unloads through the timer (els5F_FormClosing).
        UnloadMode = UnloadModeEnum.ulUser
    End Sub

    ''' <summary>
    ''' F1 in every window: the help file at the topic ContextID, its contents for 0. Without a help
    ''' file nothing happens.
    ''' </summary>
    Public Sub ShowHelpContextID(ByVal ContextID As Integer)
        If AppHelpFile = "" Then Exit Sub
        On Error Resume Next
        If ContextID = 0 Then
            Help.ShowHelp(Me, AppHelpFile, HelpNavigator.TableOfContents)
        Else
            Help.ShowHelp(Me, AppHelpFile, HelpNavigator.TopicId, CStr(ContextID))
        End If
    End Sub

    ''' <summary>
    ''' F9: the detail list lv2 fills the window (tree and list hidden), and back.
    ''' </summary>
    Private Sub mView_lv2Maximized_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mView_lv2Maximized.Click
        lv2_Maximized = Not lv2_Maximized
        mView_lv2Maximized.Checked = lv2_Maximized
        If lv2_Maximized Then
            sc2.Panel2Collapsed = False
            sc2.Panel1Collapsed = True
        Else
            sc2.Panel1Collapsed = False
            sc2.Panel2Collapsed = Not lv2_Ok
        End If
    End Sub

End Class
