Imports System.Windows.Forms
Imports Xunit

' els5's main window after a login (behind the licence, as Els5Start): File > Login again, the
' journal's search cancelled by a DBA, the password change that a login asks for, and the Stamm
' and time-evaluation menus. The user T36USER (UserNr 936) and journal texts "T36 ..." are this
' file's.
<Collection("els5")>
Public Class MainWindowTests

    Private Shared ReadOnly Shown As New List(Of String)

    ' The main window as a login shows it: the one open is unloaded first (as File > Login does),
    ' login connects, and a new one shows and sets up its menus.
    Private Shared Function NewMain(Optional login As Action = Nothing) As els5.els5F
        For Each m In Application.OpenForms.OfType(Of els5.els5F).ToList()
            m.Unload()
        Next
        Sql("insert ignore into stamm_typen (StammTyp, Beschreibung) values ('00', 'Personen');")
        If login Is Nothing Then login = Sub() LoginAsAdmin("36")
        login()
        Assert.True(els5.ELS_5.Check_User(els5.ELS_5.bediener))
        Dim f = els5.My.MyProject.Forms.els5F
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' Runs start while a timer gives each window that shows (the main window aside) to answer,
    ' whose action (Nothing: not yet) runs after the tick, and confirms message boxes; until done.
    Private Shared Sub Run(start As Action, answer As Func(Of Form, Action), done As Func(Of Boolean))
        Shown.Clear()
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each w As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not w.Visible OrElse TypeOf w Is els5.els5F OrElse Shown.Contains(w.GetType().Name) Then Continue For
                                       If w.GetType().Name.Contains("MessageBox") Then
                                           w.DialogResult = BoxAnswer(w)
                                       Else
                                           Dim act = answer(w)
                                           If act IsNot Nothing Then Shown.Add(w.GetType().Name) : Post(w, act)
                                       End If
                                   Next
                               End Sub
            t.Start()
            start()
            WaitFor(done)
        End Using
    End Sub

    <Fact>
    Public Sub FileLogin_BringsTheLoginWindowBack_AndTheNextLoginTheMainWindowWithItsDevices()
        Dim f = NewMain()
        Dim l = els5.My.MyProject.Forms.loginF
        f.mFile_Login.PerformClick()
        WaitFor(Function() l.Visible)
        Dim back = l.Visible
        ' loginF's own login is refused without a licence row: the login behind it hides the
        ' login window and shows the main window, as loginF's timer does.
        l.Hide()
        Assert.True(back)
        Assert.True(f.IsDisposed)
        Assert.Equal("admin", l.txtUsername.Text) ' the last user on this server
        Assert.Null(els5.DOMCOM1.domcom5e)
        Dim f2 = NewMain()
        Assert.True(f2.Visible)
        Assert.NotNull(els5.DOMCOM1.domcom5e)
        Assert.NotNull(els5.DOMCOM1.dalvobex)
    End Sub

    ' Journal > Show, its search cancelled: a DBA gets the window that purges entries older than
    ' MaxListMonths (File > Delete) instead of the search's list.
    <Fact>
    Public Sub JournalSearchCancelledByADba_LeavesThePurgeWindow_WhichDeletesTheOldEntries()
        Dim f = NewMain()
        Sql("delete from journal where Vorgang like 'T36 %';" &
            "insert into journal (Datum, SQL_Aktion, Vorgang, Bediener) values ('2000-01-01 10:00:00', 'O', 'T36 old', 'ADMIN'), (now(), 'O', 'T36 new', 'ADMIN');")
        Run(AddressOf f.mJournal_Anzeigen.PerformClick,
            Function(w) If(TypeOf w Is els5.search1F AndAlso w.Cursor Is Cursors.Default, Sub() CType(w, els5.search1F).cmdEsc.PerformClick(), Nothing), ' once set up
            Function() Shown.Contains("search1F") AndAlso els5.ELS_5.journalF_loaded AndAlso els5.My.MyProject.Forms.journalF.Visible)
        Dim j = els5.My.MyProject.Forms.journalF
        Try
            Assert.True(j.mFile_Delete.Available)
            Assert.True(j.tbToolBar.Items(2).Available) ' Delete
            Assert.False(j.tbToolBar.Items(5).Available) ' Search
            Assert.False(j.mSearch.Available)
            Assert.Equal(View.List, j.lvJournal.View)
            Run(AddressOf j.mFile_Delete.PerformClick, Function(w) Nothing, Function() Sql("select count(*) from journal where Vorgang='T36 old';") = "0")
            Assert.Equal("0", Sql("select count(*) from journal where Vorgang='T36 old';"))
            Assert.Equal("1", Sql("select count(*) from journal where Vorgang='T36 new';"))
        Finally
            j.Unload()
        End Try
    End Sub

    ' A user whose password is to change at the next login (User_OtherData xx3 bit 256, which
    ' File > Properties of a user sets): after his login the main window asks for the new password
    ' (userF for himself); it is his from then on, and the flag is cleared.
    <Fact>
    Public Sub LoginWithPasswordToChange_AsksForTheNewPasswordOnceTheMainWindowIsUp()
        Sql("drop user if exists 'T36USER'@'%'; create user 'T36USER'@'%' identified by 'pw3601';" &
            "grant all privileges on *.* to 'T36USER'@'%' with grant option;" &
            "delete from users where UserNr=936 or user_name='T36USER'; delete from user_otherdata where user_name='T36USER';" &
            "insert into users (UserNr, user_name, Beschreibung, Zugriffsrechte) values (936, 'T36USER', 'T36 Benutzer', repeat('O', 40));" &
            "insert into user_otherdata (user_name, xx3) values ('T36USER', 256);")
        Dim restricted As Boolean
        Try
            Run(Sub() NewMain(Sub()
                                  els5.DATABASE.DisconnectUser()
                                  els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "36W"
                                  Assert.True(els5.DATABASE.ConnectAsUser("T36USER", "pw3601", 0, restricted))
                                  els5.ELS_5.bediener = "T36USER" : els5.ELS_5.kennwort = "pw3601"
                              End Sub),
                Function(w) If(TypeOf w Is els5.userF, Sub()
                                                           Dim u = CType(w, els5.userF)
                                                           Assert.False(u.TabX.Visible) ' only the password
                                                           u.txtEdit(3).Text = "pw3602" : u.txtEdit(4).Text = "pw3602"
                                                           u.cmdOk.PerformClick()
                                                       End Sub, Nothing),
                Function() Shown.Contains("userF") AndAlso Not els5.ELS_5.userF_loaded)
            Assert.Contains("userF", Shown)
            Assert.Equal("0", Sql("select xx3 & 256 from user_otherdata where user_name='T36USER';"))
            els5.DATABASE.DisconnectUser()
            els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "36V"
            Assert.True(els5.DATABASE.ConnectAsUser("T36USER", "pw3602", 0, restricted))
        Finally
            LoginAsAdmin("36")
            Sql("drop user if exists 'T36USER'@'%'; delete from users where UserNr=936; delete from user_otherdata where user_name='T36USER';")
        End Try
    End Sub

    ' els5 started with /DEBUG (DO_DEBUGMODE, as MainInit sets it): the main window shows and
    ' beside it the UDP monitor, which lists the device whose two alives it got.
    <Fact>
    Public Sub DebugMode_ShowsTheUdpMonitor_WhichListsTheAlivesSentToIt()
        els5.ELS_5.DO_DEBUGMODE = True
        Try
            Dim f As els5.els5F
            ' A window that freezes holds this thread: the run ends with the reason instead.
            Using freeze As New Threading.Timer(Sub() Environment.FailFast("els5 /DEBUG: the main window froze"), Nothing, 60000, -1)
                f = NewMain()
            End Using
            Dim m = els5.My.MyProject.Forms.udpListenerF
            Dim alive(&HBE) As Byte
            Array.Copy(New Byte() {&HFF, &HFF, &HFF, &HFF, &HFF, &H26, 0, &H93, &H61, 1}, alive, 10)
            alive(13) = &H61
            Using u As New Net.Sockets.UdpClient
                For i = 1 To 2
                    u.Send(alive, alive.Length, Split(m.Text, """")(1), 47138)
                Next
            End Using
            Dim alives = Function() m.lvIPData.Items.Cast(Of ListViewItem).Where(Function(r) r.SubItems(3).Text = "2600936101").Select(Function(r) r.SubItems(6).Text).FirstOrDefault()
            WaitFor(Function() alives() = "2")
            Assert.True(f.Visible)
            Assert.True(m.Visible)
            Assert.Equal("2", alives())
        Finally
            els5.ELS_5.DO_DEBUGMODE = False
            NewMain()
        End Try
    End Sub

    ' Stamm and Zeitauswertung (hidden in the designer) show after a login; their items open their
    ' windows: a person type its branch of the tree, the blacklist, the transponder check, the
    ' master cards and the time evaluation.
    <Fact>
    Public Sub StammAndTimeEvaluationMenus_ShowAfterALogin_AndOpenTheirWindows()
        Dim f = NewMain()
        Assert.True(f.mStamm.Available)
        Assert.True(f.mZeitausw.Available)
        f.mStamm_Typen(0).PerformClick()
        Assert.Equal("tvlv-trspndr_00", f.tv1.SelectedNode.Name)
        For Each item In {f.mStamm_Blacklist, f.mStamm_TrsProgCheck, f.mStamm_MastercardDelete}
            Assert.True(item.Available And item.Enabled, item.Name)
            Run(AddressOf item.PerformClick,
                Function(w)
                    Select Case True
                        Case TypeOf w Is els5.blacklistF : Return Sub() CType(w, els5.blacklistF).mFile_Exit.PerformClick()
                        Case TypeOf w Is els5.trsprogcheckF : Return Sub() CType(w, els5.trsprogcheckF).cmdEsc.PerformClick()
                        Case TypeOf w Is els5.mastercardF : Return Sub() CType(w, els5.mastercardF).cmdEsc.PerformClick()
                    End Select
                    Return Nothing
                End Function,
                Function() Shown.Count > 0 AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(w) w.Visible AndAlso w.GetType().Name = Shown(0)))
            Assert.Single(Shown)
        Next
        Run(AddressOf f.mZeitausw_Anzeigen.PerformClick, Function(w) If(TypeOf w Is els5.zeitauswF, Sub() CType(w, els5.zeitauswF).Unload(), Nothing),
            Function() Shown.Contains("zeitauswF") AndAlso Not els5.ELS_5.zeitauswF_loaded)
        Assert.Contains("zeitauswF", Shown)
    End Sub

    ' Stamm > transponder program check, run to list all: the report it writes opens in Notepad (the
    ' stand-in stubs/notepad, on the PATH by db/setup.sh), given the file, which lists the person
    ' with a Hitag-S card in authentication mode. Person 93601 is this file's.
    <Fact>
    Public Sub TransponderProgramCheck_OpensItsReportInNotepad()
        Dim f = NewMain()
        Sql("delete from stamms where StammNr=93601; insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, gesperrt, ST_S1, Gueltig_von, Gueltig_bis, MandantNr)" &
            " values (93601, '00', '0C', '00936001', 'T36 Hitag', 'Hanna', 0, 1, '2000-01-01', '2099-12-31', 0);")
        Dim file = els5.ELS_5.TS_SESSION_ID & "HitagSTrsProgCheck.txt", notepad = "Notepad.exe" & vbNullChar & file
        IO.File.Delete(file)
        els5.ELS_5.PRO_TRSMODE_INTELLIGENT = True
        Try
            Run(AddressOf f.mStamm_TrsProgCheck.PerformClick,
                Function(w) If(TypeOf w Is els5.trsprogcheckF, Sub()
                                                                    CType(w, els5.trsprogcheckF).chkListAll.Checked = True
                                                                    CType(w, els5.trsprogcheckF).cmdStart.PerformClick()
                                                                End Sub, Nothing),
                Function() SiblingStartTests.Running(notepad).Length > 0)
            Assert.Single(SiblingStartTests.Running(notepad))
            Assert.Contains("T36 Hitag", IO.File.ReadAllText(file))
        Finally
            els5.ELS_5.PRO_TRSMODE_INTELLIGENT = False
            For Each p In SiblingStartTests.Running(notepad)
                Process.GetProcessById(p).Kill()
            Next
        End Try
    End Sub

End Class
