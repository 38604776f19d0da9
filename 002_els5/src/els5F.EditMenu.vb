' Handles the main form's menus: the edit commands, the file commands and two configuration
' shortcuts. Edit menu and context-menu clicks only store a command number in mEditIndex and start
' Timer1. mEditX_EditMode receives such a number as Index, builds a selected key from the tree
' where the command needs one, and passes the command to the handler chosen by the tag of lv2. The
' edit menu items and the cmEdit context menu are kept in step by item Name, and Tag strings
' record each item's intended visibility. Most commands share one busy guard: a nonzero
' MousePointer makes them beep and return, and they set it nonzero while they work.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class els5F
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Menu items that run client slots 4 to 7 when clicked; mFile_Paint decides whether each one
    ''' is enabled.
    ''' </summary>
    Public WithEvents mFile_Import_DLLClient1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_Import_DLLClient2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_Import_DLLClient3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_Import_DLLClient4 As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Runs edit command Index against the current tree and list selection. Edit (1), Cut (2) and
    ''' Delete (5) need SelectedKey. If it is empty, the key is built from the parts of the selected
    ''' tree node's Name, and the command stops with a message when no key results. Index 6 first
    ''' reads the Stamm type number, and after the handler runs it refreshes the tree or leaves only
    ''' New enabled.
    ''' </summary>
    Private Sub mEditX_EditMode(ByVal Index As Integer)
        ' Busy guard: a nonzero pointer means another command is still running, so this one is
        ' refused with a beep.
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        ' In debug mode no handler is installed, so errors surface where they occur instead of
        ' unloading the Mandant forms.
        If Not DO_DEBUGMODE Then On Error GoTo ErrExit
        MousePointer = 11
        Select Case Index
            Case 1, 2, 5
                If SelectedKey = "" Then
                    ' Part 0 of the node Name selects the branch; parts 1 to 3 carry the key
                    ' values used below.
                    Dim tvlv_RootKey = tvlv_SplitX(tv1.SelectedNode.Name, 0)
                    Dim tvlv_Key1 = tvlv_SplitX(tv1.SelectedNode.Name, 1)
                    Dim tvlv_Key2 = tvlv_SplitX(tv1.SelectedNode.Name, 2)
                    Dim tvlv_Key3 = tvlv_SplitX(tv1.SelectedNode.Name, 3)
                    Select Case tvlv_RootKey
                        Case "tvlv-area"
                            ' tvlv-area nodes give a key only under area FF and only when part 2
                            ' is present; for example, parts tvlv-area, FF, 12 fill the D-#-#
                            ' pattern with FF and 12.
                            If tvlv_Key1 = "FF" AndAlso tvlv_Key2 <> "" Then
                                SelectedKey = using2S("D-#-#", tvlv_Key1, tvlv_Key2)
                            End If
                        Case "tvlv-geraet"
                            ' tvlv-geraet nodes use parts 2 and 3, so a node without part 3 gives
                            ' no key.
                            If tvlv_Key3 <> "" Then
                                SelectedKey = using2S("D-#-#", tvlv_Key2, tvlv_Key3)
                            End If
                        Case "tvlv-gruppe"
                            If tvlv_Key1 <> "" Then SelectedKey = using1S("G-#", tvlv_Key1)
                        Case "tvlv-ftagkl"
                            If tvlv_Key1 <> "" Then SelectedKey = using1S("FTKL-#", tvlv_Key1)
                    End Select
                    ' The pointer is reset here because this exit bypasses ExitEdit.
                    If SelectedKey = "" Then
                        MsgBox1(LG(893), MsgBoxStyle.Information, "")
                        MousePointer = 0
                        Exit Sub
                    End If
                End If
            Case 6
                ' Only for the Key_SelStamms list: a node Name with exactly one underscore, such
                ' as x_4, gives the type number 4, and column 4 of row 4 of xFeld gives the type.
                If CStr(lv2.Tag) = "Key_SelStamms" Then
                    Dim s = Split(tv1.SelectedNode.Name, "_", -1, CompareMethod.Text)
                    If UBound(s) = 1 Then
                        xUsedStammTypNr = valI(s(1), False)
                        xUsedStammTyp = xFeld(xUsedStammTypNr, 4)
                    End If
                End If
        End Select
        ' Every branch tag receives the same Index. Key_nothing only beeps, and a tag not listed
        ' here does nothing.
        Select Case CStr(lv2.Tag)
            Case "Key_nothing" : BeepZ()
            Case "Key_Zeitzonen"
                Handle_Zeitzonen(lv1, lv2, Index)
            Case "Key_Lines"
                Handle_Lines(lv1, lv2, Index)
            Case "Key_Handhelds"
                Handle_Handhelds(tv1, lv1, lv2, Index)
            Case "Key_Areas" : Handle_Devices(tv1, lv1, lv2, Index)
            Case "Key_Area_Devices" : Handle_Devices(tv1, lv1, lv2, Index)
            Case "Key_Devices" : Handle_Devices(tv1, lv1, lv2, Index)
            Case "Key_RFNM" : Handle_RFNM_2D(tv1, lv1, lv2, Index)
            Case "Key_RFNM_6D" : Handle_RFNM_6D(tv1, lv1, lv2, Index)
            Case "Key_Gruppen" : Handle_Gruppen(tv1, lv1, lv2, Index)
            Case "Key_Group_Devices" : Handle_Gruppen(tv1, lv1, lv2, Index)
            Case "Key_Users" : Handle_Users(lv2, Index)
            Case "Key_FTagKalender"
                Handle_FTagKalender(tv1, lv1, lv2, Index)
            Case "Key_Feiertage"
                Handle_Feiertage(tv1, lv1, lv2, Index)
            Case "Key_Sommerzeit" : Handle_Sommerzeit(lv2, Index)
            ' Both Stamm tags share one handler. For Index 6 it uses the type number set above;
            ' otherwise it uses the number left from an earlier call.
            Case "Key_Stamms", "Key_SelStamms"
                Handle_Stamms(lv1, lv2, Index, xUsedStammTypNr, False)
        End Select
        ' After command 6 the view is rebuilt. List-only branches get New enabled alone. Tree
        ' branches reload tv1 with the second flag set, and any other tag reloads it with all
        ' flags cleared.
        If Index = 6 Then
            Select Case CStr(lv2.Tag)
                Case "Key_Zeitzonen", "Key_Lines", "Key_RFNM", "Key_RFNM_6D"
                    DoEditModeNew()
                Case "Key_Handhelds", "Key_Areas", "Key_Area_Devices", "Key_Devices"
                    Refresh_tv1(False, True, False)
                Case "Key_Gruppen", "Key_Group_Devices", "Key_Users", "Key_FTagKalender", "Key_Feiertage"
                    Refresh_tv1(False, True, False)
                Case "Key_Stamms", "Key_SelStamms"
                    DoEditModeNew()
                Case Else
                    Refresh_tv1(False, False, False)
            End Select
        End If
' The normal path and the error path both end here, so the pointer is reset after every dispatch.
ExitEdit:
        MousePointer = 0
        ' Commands 9, 10 and 11 return without bringing this form to the front.
        Select Case Index
            Case 9, 10, 11 : Exit Sub
        End Select
        Me.BringToFront()
        Exit Sub
' On error the message is shown, the Mandant forms are unloaded, and execution resumes at ExitEdit
' so the pointer is cleared.
ErrExit:
        MsgBoxDbg("Error in function: mEditX_EditMode()" & vbNewLine &
                  Err().Description, MsgBoxStyle.Exclamation, "")
        Unload_Mandant_Forms()
        Resume ExitEdit
    End Sub

    ''' <summary>
    ''' Context menu that mirrors the edit menu. Its items are looked up by the Name of the matching
    ''' menu item, so each mirrored item must exist here under that Name or the lookup yields
    ''' Nothing.
    ''' </summary>
    Private WithEvents cmEdit As New System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' Default indexed property that keeps visibility in Tag as "1" or "0". The getter reads Tag
    ''' rather than Visible because a ToolStripItem reports Visible as False while its menu is not
    ''' shown.
    ''' </summary>
    Default Property mStamm_TypenX_Visible(ByVal mStamm_TypenX As System.Windows.Forms.ToolStripMenuItem) As Boolean
        Get
            mStamm_TypenX_Visible = (CStr(mStamm_TypenX.Tag) = "1")
        End Get
        Set(ByVal SetVisible As Boolean)
            If SetVisible Then
                mStamm_TypenX.Visible = True
                mStamm_TypenX.Tag = "1"
            Else
                mStamm_TypenX.Visible = False
                mStamm_TypenX.Tag = "0"
            End If
        End Set
    End Property
    ''' <summary>
    ''' Enabling an edit item also enables the cmEdit item with the same Name, so both menus stay in
    ''' step.
    ''' </summary>
    WriteOnly Property mEditX_Enabled(ByVal mEditX As System.Windows.Forms.ToolStripMenuItem) As Boolean
        Set(ByVal SetEnabled As Boolean)
            cmEdit.Items(mEditX.Name).Enabled = SetEnabled
            mEditX.Enabled = SetEnabled
        End Set
    End Property

    ''' <summary>
    ''' Works like mStamm_TypenX_Visible, but it also shows or hides the twin item in cmEdit; Tag
    ''' holds the intended state.
    ''' </summary>
    Property mEditX_Visible(ByVal mEditX As System.Windows.Forms.ToolStripMenuItem) As Boolean
        Get
            mEditX_Visible = (CStr(mEditX.Tag) = "1")
        End Get
        Set(ByVal SetVisible As Boolean)
            If SetVisible Then
                cmEdit.Items(mEditX.Name).Visible = True
                mEditX.Visible = True
                mEditX.Tag = "1"
            Else
                cmEdit.Items(mEditX.Name).Visible = False
                mEditX.Visible = False
                mEditX.Tag = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Applies the same rule to separators, so separators in both menus appear and vanish together
    ''' with their items.
    ''' </summary>
    Property mEditXx_Visible(ByVal mEditXx As System.Windows.Forms.ToolStripSeparator) As Boolean
        Get
            mEditXx_Visible = (CStr(mEditXx.Tag) = "1")
        End Get
        Set(ByVal SetVisible As Boolean)
            If SetVisible Then
                cmEdit.Items(mEditXx.Name).Visible = True
                mEditXx.Visible = True
                mEditXx.Tag = "1"
            Else
                cmEdit.Items(mEditXx.Name).Visible = False
                mEditXx.Visible = False
                mEditXx.Tag = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Enables the edit commands New, Edit, Cut, Copy, Paste and Delete for the branch shown:
    ''' none, only New, or all of them.
    ''' </summary>
    Private Sub DoEditModeNone()
        SetEditModeItems(False, False)
    End Sub

    Private Sub DoEditModeNew()
        SetEditModeItems(True, False)
    End Sub

    Private Sub DoEditModeAll()
        SetEditModeItems(True, True)
    End Sub

    ''' <summary>
    ''' New follows NewOk, while the other five commands all follow EditOk, so those five are always
    ''' enabled or disabled together.
    ''' </summary>
    Private Sub SetEditModeItems(ByVal NewOk As Boolean, ByVal EditOk As Boolean)
        mEditX_Enabled(mEdit_EditMode_New) = NewOk
        mEditX_Enabled(mEdit_EditMode_Edit) = EditOk
        mEditX_Enabled(mEdit_EditMode_Cut) = EditOk
        mEditX_Enabled(mEdit_EditMode_Copy) = EditOk
        mEditX_Enabled(mEdit_EditMode_Paste) = EditOk
        mEditX_Enabled(mEdit_EditMode_Delete) = EditOk
    End Sub

    ''' <summary>
    ''' Context-menu items carry their command number in Tag and go through the same deferred Timer1
    ''' path as the menu clicks.
    ''' </summary>
    Private Sub cmEdit_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmEdit.ItemClicked
        mEditIndex = valI(CStr(e.ClickedItem.Tag), False)
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Each edit menu click stores its command number (New 0, Edit 1, Cut 2, Copy 3, Paste 4,
    ''' Delete 5) and starts Timer1 at 10 ms, so the click handler returns before any work starts.
    ''' </summary>
    Private Sub mEdit_EditMode_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_New.Click
        mEditIndex = 0
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_Edit.Click
        mEditIndex = 1
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_Cut.Click
        mEditIndex = 2
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_Copy.Click
        mEditIndex = 3
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_Paste.Click
        mEditIndex = 4
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_EditMode_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_EditMode_Delete.Click
        mEditIndex = 5
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' The remaining commands use 7 to 14 the same way: Connect 7, PrintForm 8, ShowCards 9,
    ''' WriteData 10, ReadEvents 11, GroupMembers 12, HheldMode 13, PrintCSV 14.
    ''' </summary>
    Private Sub mEdit_Connect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_Connect.Click
        mEditIndex = 7
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_PrintForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_PrintForm.Click
        mEditIndex = 8
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_PrintCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_PrintCSV.Click
        mEditIndex = 14
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_ShowCards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_ShowCards.Click
        mEditIndex = 9
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_WriteData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_WriteData.Click
        mEditIndex = 10
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_Readevents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_ReadEvents.Click
        mEditIndex = 11
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_GroupMembers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_GroupMembers.Click
        mEditIndex = 12
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub mEdit_HheldMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mEdit_HheldMode.Click
        mEditIndex = 13
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' splanF is shown modally only when ExcelOk(True) returns True, and it is unloaded afterwards.
    ''' </summary>
    Private Sub mExcCom_ShowCards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mExcCom_ShowCards.Click
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        If ExcelOk(True) Then
            splanF.ShowDialog()
            DoEvents(False)
            splanF.Unload()
        End If
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Each time the File menu paints, a client item is enabled only while its clntApp slot is
    ''' Nothing. Slots 0 to 3 belong to the mFile_ELS_Client items and slots 4 to 7 to the import
    ''' items.
    ''' </summary>
    Private Sub mFile_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mFile.Paint
        If mFile_ELS_Client1.Visible Then
            Dim isnotAS(7) As Boolean
            For i As Integer = 0 To 7
                isnotAS(i) = clntApp(i) Is Nothing
            Next
            ' The comparison binds before And, so each right-hand side is a Boolean: the access
            ' right must have the ACCESS_INSERT bit set to give a value above zero. The fourth
            ' import item checks no right.
            mFile_Import_DLLClient1.Enabled = isnotAS(4) And (ZUGRIFFSRECHT(ZGR_STAMMTYP_0) And ACCESS_INSERT) > 0
            mFile_Import_DLLClient2.Enabled = isnotAS(5) And (ZUGRIFFSRECHT(ZGR_GERAETE) And ACCESS_INSERT) > 0
            mFile_Import_DLLClient3.Enabled = isnotAS(6) And (ZUGRIFFSRECHT(ZGR_STAMMTYP_0) And ACCESS_INSERT) > 0
            mFile_Import_DLLClient4.Enabled = isnotAS(7)
            mFile_ELS_Client1.Enabled = isnotAS(0)
            mFile_ELS_Client2.Enabled = isnotAS(1)
            mFile_ELS_Client3.Enabled = isnotAS(2)
            mFile_ELS_Client4.Enabled = isnotAS(3)
        End If
    End Sub

    Private Sub mFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mFile.Click
    End Sub

    ''' <summary>
    ''' clntNr is the same slot index that mFile_Paint checks in clntApp; clntPrjCls comes from the
    ''' clicked menu item's Tag.
    ''' </summary>
    Private Sub ELS_Client(ByVal clntNr As Integer, ByVal clntPrjCls As String)
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Run_ELS_Client(clntNr, clntPrjCls)
        MousePointer = 0
    End Sub

    Private Sub mFile_Import_DLLClient1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Import_DLLClient1.Click
        ELS_Client(4, CType(mFile_Import_DLLClient1.Tag, String))
    End Sub

    Private Sub mFile_Import_DLLClient2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Import_DLLClient2.Click
        ELS_Client(5, CType(mFile_Import_DLLClient2.Tag, String))
    End Sub

    Private Sub mFile_Import_DLLClient3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Import_DLLClient3.Click
        ELS_Client(6, CType(mFile_Import_DLLClient3.Tag, String))
    End Sub

    Private Sub mFile_Import_DLLClient4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Import_DLLClient4.Click
        ELS_Client(7, CType(mFile_Import_DLLClient4.Tag, String))
    End Sub
    Private Sub mFile_ELS_Client1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_ELS_Client1.Click
        ELS_Client(0, CType(mFile_ELS_Client1.Tag, String))
    End Sub

    Private Sub mFile_ELS_Client2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_ELS_Client2.Click
        ELS_Client(1, CType(mFile_ELS_Client2.Tag, String))
    End Sub

    Private Sub mFile_ELS_Client3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_ELS_Client3.Click
        ELS_Client(2, CType(mFile_ELS_Client3.Tag, String))
    End Sub

    Private Sub mFile_ELS_Client4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_ELS_Client4.Click
        ELS_Client(3, CType(mFile_ELS_Client4.Tag, String))
    End Sub

    ''' <summary>
    ''' USE_MSSQL selects MS_DbBackup, and DbBackup is used otherwise; backupF is unloaded
    ''' afterwards if it was loaded.
    ''' </summary>
    Private Sub mFile_DbBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_DbBackup.Click
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        If USE_MSSQL Then
            MS_DbBackup(DB_NAME)
        Else
            DbBackup(DB_NAME)
        End If
        MousePointer = 0
        If backupF_loaded Then backupF.Unload()
    End Sub
    ''' <summary>
    ''' Refused while busy; otherwise this form is unloaded first and then loginF.
    ''' </summary>
    Private Sub mFile_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Exit.Click
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        Me.Unload()
        loginF.Unload()
    End Sub
    ''' <summary>
    ''' The Tag tells mandantF to insert when mandant.MandantNr is below 1 and to update otherwise.
    ''' Afterwards the Mandant forms are unloaded and the Mandant info is redrawn.
    ''' </summary>
    Private Sub mFile_InsertMandant_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_InsertMandant.Click
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        If mandant.MandantNr < 1 Then
            mandantF.Tag = "insert"
        Else
            mandantF.Tag = "update"
        End If
        mandantF.ShowDialog()
        DoEvents(False)
        mandantF.Unload()
        Unload_Mandant_Forms()
        Display_MandantInfo(False)
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Both language numbers are saved before the dialog opens; a change to either one exits
    ''' through mFile_Exit_Click.
    ''' </summary>
    Private Sub mFile_Language_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Language.Click
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Dim xNewLG_PG, xNewLG_DB As Integer
        xNewLG_PG = xLG_PG
        xNewLG_DB = xLG_DB
        languageF.ShowDialog()
        DoEvents(False)
        ' The pointer must be back at 0 before mFile_Exit_Click is called, because its busy guard
        ' would otherwise refuse the exit.
        MousePointer = 0
        If xLG_PG <> xNewLG_PG Or xLG_DB <> xNewLG_DB Then mFile_Exit_Click(mFile_Exit, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Defers the work by starting Timer3 at 10 ms, so this click handler returns at once.
    ''' </summary>
    Private Sub mFile_Login_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Login.Click
        Timer3.Interval = 10
        Timer3.Enabled = True
    End Sub

    ''' <summary>
    ''' Unloads the main form and runs the service check and start through Check_ASANYservice and
    ''' Start_els5db. It then either reconnects through loginF's timer or shows the login form.
    ''' </summary>
    Private Sub mFileX_Login_Click()
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        ' The current drive and folder are switched back to AppDir0 first.
        ChDrive(AppDir0)
        ChDir(AppDir0)
        Me.Unload()
        pause(400)
        PRO_SetAES128Key("  ", Space(8), False)
        ' DB_SERV is saved before the engine start so the code can tell afterwards whether it
        ' changed.
        Dim DB_SERV_Active = DB_SERV
        Dim asStatus As Integer
        Check_ASANYservice(asStatus)
        Start_els5db(asStatus, True)
        Dim canceled As Boolean
        ' With EngineSelection set, an unchanged server only clears the flag. A changed server
        ' tries bediener and kennwort; if that succeeds and was not canceled, loginF.els5Timer
        ' starts at 200 ms and the login form is not shown.
        If EngineSelection Then
            If DB_SERV = DB_SERV_Active Then
                EngineSelection = False
            Else
                If ConnectAsUser(bediener, kennwort, -103, canceled) Then
                    If Not canceled Then
                        loginF.els5Timer.Interval = 200
                        loginF.els5Timer.Enabled = True
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' Otherwise the last user for this server is read from the registry value named
        ' <DB_SERV>_LastUser. Focus goes to the password box when a name was found, and to the
        ' username box when none was.
        Dim Setting_Text = DB_SERV & "_LastUser"
        Dim Setting_Value = GetSetting(AppTitle, "Settings", Setting_Text, "")
        loginF.txtUsername.Text = Setting_Value
        loginF.Visible = True
        loginF.BringToFront()
        If loginF.txtUsername.Text = "" Then
            xSetFocus(loginF.txtUsername, False)
        Else
            xSetFocus(loginF.txtPassword, False)
        End If
    End Sub
    ''' <summary>
    ''' lv2 is printed when it is active or maximized; otherwise lv1 is printed, except for the
    ''' branches refused below with a message.
    ''' </summary>
    Private Sub mFile_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_Print.Click
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        Dim Active_lv As cyvilor.ctrl_lv
        If lv2_Ok Or lv2_Maximized Then
            Active_lv = lv2
        Else
            Select Case tv1.SelectedNode.Name
                Case "tvlv-root", "tvlv-geraet", "tvlv-trspndr"
                    MsgBox1(LG(764), MsgBoxStyle.Information, "")
                    Exit Sub
                Case Else
                    Active_lv = lv1
            End Select
        End If

        Dim n As Integer = Active_lv.SelectCount
        ' If exactly one item or every item is selected, the selection is cleared before printing.
        If n = 1 Or n = Active_lv.ListItems.Count Then Call lv12_Unselect(False)
        ' The temporary file name starts with TS_SESSION_ID, so each session writes its own file.
        Dim Print_File As String = TS_SESSION_ID & "els5.$$$"
        Print_ListView_lv(Me, Active_lv, Last_Edit, lblTitle.Text, Print_File, False)
    End Sub
    Private Sub mFile_PrnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mFile_PrnSelect.Click
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Select_Printer()
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Both configuration items jump to a root branch of the tree, given by its node key.
    ''' </summary>
    Private Sub mConfig_Device_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Device.Click
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Call Select_RootItem("tvlv-geraet")
        MousePointer = 0
    End Sub

    Private Sub mConfig_Timezone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mConfig_Timezone.Click
        If MousePointer <> 0 Then
            BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        Call Select_RootItem("tvlv-zzone")
        MousePointer = 0
    End Sub

End Class
