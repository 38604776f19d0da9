' Shuts the main window down and builds some of its menus from data found at run time. Unload
' tears down in a fixed order: it resets the views, closes the database and transport objects,
' deletes global atoms, unloads child forms, saves window settings, clears shared state and closes
' the form. Fill_HHeld_DropDownItems loads device rows into two toolbar drop-downs. The Check
' routines hide their menu items first and show only those backed by an import library on disk or
' by an ini entry; demo builds keep them hidden. MousePointer maps a small set of numeric codes
' onto cursors.
Partial Friend Class els5F
    Inherits System.Windows.Forms.Form

    Public WithEvents _tbToolBar_Button24 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Filled together with _tbToolBar_Button23 by Fill_HHeld_DropDownItems. Both end up with
    ''' identical items: the description as text and the device number as Tag.
    ''' </summary>
    Public WithEvents _tbToolBar_Button22 As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents _tbToolBar_Button23 As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents mConfig_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mConfig_MasterCard As System.Windows.Forms.ToolStripMenuItem

#Region "Const for MDI-Parameters"
    'Client-Save-Settings: Wird beim Verlassen der Appl. gesetzt
#End Region

    ''' <summary>
    ''' Arms the 40 ms timer and marks the form as unloading, so the timer's tick can carry out the
    ''' shutdown after the current event returns.
    ''' </summary>
    Private Sub StartUnloadTimer()
        With UnloadTimer
            .Interval = 40
            .Enabled = True
        End With
        UnloadMode = UnloadModeEnum.ulUnload
    End Sub
    Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Most teardown runs only while the form is flagged as loaded, but UnloadMode is set and Close
    ''' is called in every case. A second call therefore only closes the form again.
    ''' </summary>
    Public Sub Unload()
        If ELS_5.els5F_loaded Then
            ' Leaves the maximized list view first so it is not still enlarged when the views are
            ' cleared and the window size is saved.
            If lv2_Maximized Then mView_lv2Maximized_Click(mView_lv2Maximized, New EventArgs())
            Call UnloadNewFindTvF(f0)
            Call UnloadNewFindLvF(f1)
            Call UnloadNewFindLvF(f2)
            tv1.Nodes.Clear()
            lv1.Items.Clear()
            lv2.Items.Clear()

            ' Views are emptied before the root classes are removed and the database is stopped.
            ' No node or item is then left showing data that is about to go away.
            Call Remove_RootClasses()
            If IsRuntimeEngine Then
                QuadalinConnected = False
                Call DATABASE.DisconnectQuadalin()
            End If
            DATABASE.DisconnectUser()
            DATABASE.Stop_els5db()
            ' Each transport object is closed and then set to Nothing. The Nothing checks make
            ' this section harmless for any object that was never created.
            If USB_CloseCounter > 0 Then Call CloseUSB()
            If xcomm1 IsNot Nothing Then
                Call CloseComm(xcomm1)
                xcomm1 = Nothing
            End If
            If xsock4 IsNot Nothing Then
                Call CloseSock4(xsock4, False)
                xsock4 = Nothing
            End If
            If xsock5 IsNot Nothing Then
                Call CloseSock5(xsock5, False)
                xsock5 = Nothing
            End If
            If stkcom2 IsNot Nothing Then
                Call stkcom2.CleanUp()
                stkcom2 = Nothing
            End If
            If dalradex IsNot Nothing Then
                Call dalradex.CleanUp()
                dalradex = Nothing
            End If
            ' For dalvobex and domcom5e only the references to their transport objects are dropped.
            ' Nothing is closed on them here.
            If dalvobex IsNot Nothing Then
                dalvobex.SockObject = Nothing
                dalvobex.CommObject = Nothing
                dalvobex = Nothing
            End If
            If domcom5e IsNot Nothing Then
                domcom5e.USB_Object = Nothing
                domcom5e.RF_Object = Nothing
                domcom5e.Socket_Object = Nothing
                domcom5e.Comm_Object = Nothing
                domcom5e = Nothing
            End If
            ' An atom is deleted only if the atom now registered under the stored name is still
            ' the one this form saved. One kept by another owner is left alone. Whatever
            ' GlobalDeleteAtom returns is stored back, and the block at the end sets all five to
            ' Nothing anyway.
            If AtomAufenthalt <> Nothing Then _
                If GlobalFindAtom(atomXA) = AtomAufenthalt Then _
                AtomAufenthalt = GlobalDeleteAtom(AtomAufenthalt)
            If AtomKomGeh <> Nothing Then _
                If GlobalFindAtom(atomXK) = AtomKomGeh Then _
                AtomKomGeh = GlobalDeleteAtom(AtomKomGeh)
            If AtomTempRechte <> Nothing Then _
                If GlobalFindAtom(atomTR) = AtomTempRechte Then _
                AtomTempRechte = GlobalDeleteAtom(AtomTempRechte)
            If AtomAlarmView <> Nothing Then _
                If GlobalFindAtom(atomAV) = AtomAlarmView Then _
                AtomAlarmView = GlobalDeleteAtom(AtomAlarmView)
            If AtomEvtExport <> Nothing Then _
                If GlobalFindAtom(atomEE) = AtomEvtExport Then _
                AtomEvtExport = GlobalDeleteAtom(AtomEvtExport)
            ' The three arrays are erased together whenever arX has at least one element, so grX
            ' and zuX are expected to exist alongside it.
            If UBoundS(arX) >= 0 Then
                Erase arX
                Erase grX
                Erase zuX
            End If
            ' Child forms are unloaded only if their loaded flag is set. Their shutdown runs
            ' before this form saves its settings and clears shared state.
            If udpListenerF_loaded Then udpListenerF.Unload()
            If selectF_loaded Then selectF.Unload()
            If geraetenrF_loaded Then geraetenrF.Unload()
            If transpondernrF_loaded Then transpondernrF.Unload()
            If deviceF_loaded Then deviceF.Unload()
            If userF_loaded Then userF.Unload()
            If stammF_loaded Then stammF.Unload()
            If funktionF_loaded Then funktionF.Unload()
            If abteilungF_loaded Then abteilungF.Unload()
            If searchF_loaded Then searchF.Unload()
            If search1F_loaded Then search1F.Unload()
            If searchstammF_loaded Then searchstammF.Unload()
            If searchdeviceF_loaded Then searchdeviceF.Unload()
            If journalF_loaded Then journalF.Unload()
            If cardreadF_loaded Then cardreadF.Unload()
            If cardshowF_loaded Then cardshowF.Unload()
            If feiertagF_loaded Then feiertagF.Unload()
            If ferienF_loaded Then ferienF.Unload()
            If zeitzoneF_loaded Then zeitzoneF.Unload()
            If handheldF_loaded Then handheldF.Unload()
            If zeitauswF_loaded Then zeitauswF.Unload()
            If gruppeF_loaded Then gruppeF.Unload()
            If historyFX_loaded(1) Then historyFX(1).Unload()
            If historyFX_loaded(0) Then historyFX(0).Unload()
            If debugvlistF_loaded Then debugvlistF.Unload()
            If blacklistF_loaded Then blacklistF.Unload()
            ' The debug check expects exactly two open forms plus one per client. On any other
            ' count it shows the names joined with ", ", for example "els5F, selectF" for two
            ' forms.
            If DO_DEBUGMODE AndAlso Not IsRemoteApplication Then
                If My.Application.OpenForms.Count <> 2 + els5ClientCount Then
                    Dim c$ = ""
                    With My.Application.OpenForms
                        For k = 0 To .Count - 1
                            If c = "" Then
                                c = .Item(k).Name
                            Else
                                c = c & ", " & .Item(k).Name
                            End If
                        Next k
                        MsgBox1(Format2("OpenForms.Count=" & .Count, c), MsgBoxStyle.Exclamation, "DEBUGMODE")
                    End With
                End If
            End If
            ' The position is saved in twips, and only for a normal window, so a maximized or
            ' minimized size never overwrites the stored bounds. A minimized window stores Normal
            ' as its state so the next start does not open minimized.
            If Me.WindowState = FormWindowState.Normal Then
                SaveSetting(AppTitle, "Settings", els5_LEFT, CTwipsX(Me.Left))
                SaveSetting(AppTitle, "Settings", els5_TOP, CTwipsY(Me.Top))
                SaveSetting(AppTitle, "Settings", els5_WIDTH, CTwipsX(Me.Width))
                SaveSetting(AppTitle, "Settings", els5_HEIGHT, CTwipsY(Me.Height))
            ElseIf Me.WindowState = FormWindowState.Minimized Then
                SaveSetting(AppTitle, "Settings", "els5F_WindowState", FormWindowState.Normal)
            End If
            SaveSetting(AppTitle, "Settings", DB_SERV & "_LastUser", LCase(bediener))
            ' CInt(True) is -1 in Visual Basic, so Math.Abs turns the flag into "1" or "0".
            SaveSetting(AppTitle, "Settings", els5_LV2_OK, CStr(Math.Abs(CInt(lv2_Ok))))
            SaveSetting(AppTitle, "Settings", els5_LV1_LISTMODE, CStr(CToVb6LvView(lv1.View)))
            ' Removes the temporary "*.$$$" files whose names start with this session's id.
            KillX(AppDir & TS_SESSION_ID & "*.$$$")

            ' Clears every atom name and handle along with the view flags, so a later load starts
            ' from empty values.
            atomXA = "" : atomXK = "" : atomTR = "" : atomAV = "" : atomEE = ""
            AtomAufenthalt = Nothing : AtomKomGeh = Nothing : AtomTempRechte = Nothing : AtomAlarmView = Nothing : AtomEvtExport = Nothing
            NeedToActualizeTv1 = False : ShowLogo = False : lv2_Ok = False : lv2_Maximized = False : AppHelpFile = ""
        End If
        UnloadMode = UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

#Region "Form-Properties - Lokale KopieFormProperties"
    Public Property HelpContextID() As Integer
        Get
            Return FormHelpContextID
        End Get
        Set(ByVal Value As Integer)
            FormHelpContextID = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored before it is checked, so an unsupported code stays in FormMousePtr even
    ''' though error 5 is raised. Only 0, 11 and 13 change the cursor.
    ''' </summary>
    Public Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Cursor = Cursors.Default
                Case 11
                    Cursor = Cursors.WaitCursor
                Case 13
                    Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)  '"Invalid procedure call or argument"
            End Select
        End Set
    End Property


#End Region

#Region "Globale Variable"
    ''' <summary>
    ''' Both drop-downs are cleared only after a successful read. If the count is zero, fails, or
    ''' the read fails, the previous items stay.
    ''' </summary>
    Public Sub Fill_HHeld_DropDownItems()
        With Me
            Dim f$ = "DeviceNr,Beschreibung"
            ' Selects only devices with Status=1 whose DeviceTyp is one of the five listed codes.
            ' The sort begins with MandantNr, so the menus are grouped by it.
            Dim w$ = using1S("where DeviceTyp in (#) and (Status=1)", "'24','31','33','35','63'")
            Dim s$ = "order by MandantNr,DeviceTyp,Beschreibung,LeserNr,DeviceNr"
            Dim ArrD$(,)
            Dim countErr As Boolean
            Dim n% = Get_Count("quadalin.Devices", w, 0, countErr)
            If n <> 0 AndAlso Not countErr Then
                Dim m% = 2
                ' Sized to n by 2, matching the n rows counted. The loop below uses rows 1 to
                ' readCount, with field 1 as DeviceNr and field 2 as Beschreibung, following the
                ' order in f.
                ReDim ArrD(n, m)
                Dim readCount%
                Dim ok As Boolean
                CheckMandant = True
                If ReadXRowsXFields("quadalin.Devices", f, w, s, m, n, ArrD, 100, readCount, ok, 0, 0) Then
                    ._tbToolBar_Button22.DropDownItems.Clear()
                    ._tbToolBar_Button23.DropDownItems.Clear()
                    For i = 1 To readCount
                        ._tbToolBar_Button22.DropDownItems.Add(ArrD(i, 2)).Tag = ArrD(i, 1)
                        ._tbToolBar_Button23.DropDownItems.Add(ArrD(i, 2)).Tag = ArrD(i, 1)
                    Next i
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Every import item, its parent menu and its separator start hidden. Each library found makes
    ''' its own item visible along with the parent and separator, so these two show once at least
    ''' one library exists. In a demo build the routine exits with all of them hidden.
    ''' </summary>
    Private Sub CheckDLLClientMenuItems()
        'Prüfen, ob importCli#.dll's vorhanden sind
        With Me
            .mFile_Import.Text = "&" & LG(1454) 'Importieren ...
            .mFile_Import.Visible = False
            .mFile_x2.Visible = False
            .mFile_Import_DLLClient1.Visible = False
            .mFile_Import_DLLClient2.Visible = False
            .mFile_Import_DLLClient3.Visible = False
            .mFile_Import_DLLClient4.Visible = False
            If DEMO_VERSION Then Exit Sub
            Dim s$
            Dim i% = 1
            Do
                ' s is "55" followed by the loop index, for example "552" when i is 2. It forms
                ' the file name that is checked and the Tag that is stored.
                s = CStr(5) & CStr(5) & i
                If FileExists(AppDir & using1S("importCli#.dll", s), False) Then
                    Select Case i
                        Case 1
                            .mFile_Import_DLLClient1.Text = "&" & LG(1455) 'Personen-Import
                            .mFile_Import_DLLClient1.Tag = using1S("importCli#.ELS_Client", s)
                            .mFile_Import_DLLClient1.Visible = True
                            .mFile_Import.Visible = True
                            .mFile_x2.Visible = True
                        Case 2
                            .mFile_Import_DLLClient2.Text = "&" & LG(1456) 'Geräte-Import
                            .mFile_Import_DLLClient2.Tag = using1S("importCli#.ELS_Client", s)
                            .mFile_Import_DLLClient2.Visible = True
                            .mFile_Import.Visible = True
                            .mFile_x2.Visible = True
                        Case 3
                            .mFile_Import_DLLClient3.Text = "&" & LG(1457) 'Logik-Import
                            .mFile_Import_DLLClient3.Tag = using1S("importCli#.ELS_Client", s)
                            .mFile_Import_DLLClient3.Visible = True
                            .mFile_Import.Visible = True
                            .mFile_x2.Visible = True
                        Case 4
                            ' The fourth item has a fixed caption; the other three take theirs
                            ' from LG.
                            .mFile_Import_DLLClient4.Text = "&<Undefinierter>-Import"
                            .mFile_Import_DLLClient4.Tag = using1S("importCli#.ELS_Client", s)
                            .mFile_Import_DLLClient4.Visible = True
                            .mFile_Import.Visible = True
                            .mFile_x2.Visible = True
                    End Select
                End If
                i += 1
            Loop While i < 5
        End With
    End Sub

    ''' <summary>
    ''' Sets the ByRef flag only to True, and only when a listed entry matches the compared client
    ''' string. A False value passed in stays False unless such an entry is found.
    ''' </summary>
    Private Sub CheckELSClientMenuItems(ByRef FenvoLioCliFound As Boolean)
        'Prüfen, ob externe ELSClient-Programme-Paths hinzugefügt werden müssen
        With Me
            .mFile_ELS_Client1.Visible = False
            .mFile_ELS_Client2.Visible = False
            .mFile_ELS_Client3.Visible = False
            .mFile_ELS_Client4.Visible = False
            .mFile_x3.Visible = False
            If DEMO_VERSION Then Exit Sub
            ' The client entries are read only when the user has full access to both rights.
            ' Otherwise all four items and the separator stay hidden.
            If USER1.ZUGRIFFSRECHT(ZGR_GERAETE) = ACCESS_ALL AndAlso USER1.ZUGRIFFSRECHT(ZGR_STAMMTYP_0) = ACCESS_ALL Then
                Dim s$, t$
                Dim i% = 1
                Do
                    s = SearchIniString(ELS5_Inifile, "Settings", "ELS_Client" & i, "")
                    If s <> "" Then
                        ' The entry needs a dot after at least one character. An empty name before
                        ' the dot, or no dot at all, is ignored.
                        Dim iPP% = InStr(1, s, ".", CompareMethod.Text)
                        If (iPP > 1) Then
                            Dim ok As Boolean = True
                            ' A dot at position 11 fits "importCli" plus one digit. If the first
                            ' 10 characters equal importCli1 to importCli4, the entry is skipped
                            ' so an import library is not listed again as a client. For example,
                            ' "importCli3.ELS_Client" is skipped.
                            If iPP = 11 Then
                                Dim ii As Integer
                                For ii = 1 To 4
                                    If StrEqual(Microsoft.VisualBasic.Strings.Left(s, 10), "importCli" & ii) Then
                                        ok = False
                                        Exit For
                                    End If
                                Next ii
                            End If
                            If ok Then
                                ' The caption defaults to the text before the dot, for example
                                ' "Demo" for "Demo.ELS_Client". An "ELS_Client#_Title" entry in
                                ' the ini overrides it.
                                t = Microsoft.VisualBasic.Strings.Left(s, iPP - 1)
                                t = SearchIniString(ELS5_Inifile, "Settings", "ELS_Client" & i & "_Title", t)

                                If StrEqual(s, "FenvoLioCli.ELS_Client") Then
                                    FenvoLioCliFound = True
                                End If

                                ' The index i fixes which of the four items is used. A missing
                                ' entry leaves its slot hidden, and the later entries keep their
                                ' own slots.
                                Select Case i
                                    Case 1
                                        .mFile_ELS_Client1.Text = t
                                        .mFile_ELS_Client1.Tag = s
                                        .mFile_ELS_Client1.Visible = True
                                        .mFile_x3.Visible = True
                                    Case 2
                                        .mFile_ELS_Client2.Text = t
                                        .mFile_ELS_Client2.Tag = s
                                        .mFile_ELS_Client2.Visible = True
                                        .mFile_x3.Visible = True
                                    Case 3
                                        .mFile_ELS_Client3.Text = t
                                        .mFile_ELS_Client3.Tag = s
                                        .mFile_ELS_Client3.Visible = True
                                        .mFile_x3.Visible = True
                                    Case 4
                                        .mFile_ELS_Client4.Text = t
                                        .mFile_ELS_Client4.Tag = s
                                        .mFile_ELS_Client4.Visible = True
                                        .mFile_x3.Visible = True
                                End Select
                            End If
                        End If
                    End If
                    i += 1
                Loop While i < 5
            End If
        End With
    End Sub

    ''' <summary>
    ''' The license item is shown in every non-demo build.
    ''' </summary>
    Private Sub CheckLicenseFile()
        With Me
            If DEMO_VERSION Then
                .mHelp_License.Visible = False
            Else
                .mHelp_License.Visible = True
            End If
        End With
    End Sub
#End Region

#Region "Form-Variable"
    ''' <summary>
    ''' Used by Unload as the name to look up before deleting AtomAufenthalt. Unload then clears it.
    ''' </summary>
    Private atomXA$
#End Region

#Region "Events: Form, mFile and mHelp"


#End Region
End Class
