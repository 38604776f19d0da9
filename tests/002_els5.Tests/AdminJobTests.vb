Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' The administration jobs as a user runs them from els5's main window: a Config menu item selects
' the branch, Edit > New/Edit/Delete dispatch through mEditX_EditMode to the module's Handle_*
' routine and its dialogs; behind the licence (what a licensed admin login sets, no licence row).
' Time zone 31, group and calendar names "T956..." are this file's own.
<Collection("els5")>
Public Class AdminJobTests

    Friend Shared ReadOnly Messages As New List(Of String)

    Private Shared Function Sql(text As String) As String
        Return TestDb.Sql(text).Replace(vbTab, " ")
    End Function

    Private Shared Started As Boolean
    Friend Shared Function Main() As els5.els5F
        If Not Started Then
            Started = True
            els5.DATABASE.DisconnectUser() ' as loginF before a login: the earlier classes' logins fill HLI's 8 connections, userF needs one more
            els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "A"
            Dim restricted As Boolean
            Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted))
        End If
        els5.ELS_5.bediener = "ADMIN"
        Assert.True(els5.ELS_5.Check_User("ADMIN")) ' the login's rights: a DBA holds them all
        els5.LINE1.LineArray = {0, 956} : els5.LINE1.xLineCount = 1 ' the lines the load reads
        Dim f = els5.My.MyProject.Forms.els5F
        If Not f.Visible Then f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' Clicks the menu item and runs its command: each dialog named in steps gets its action in
    ' turn when it shows; message boxes are answered Yes/OK and their texts kept.
    Friend Shared Sub Run(item As ToolStripItem, ParamArray steps As (Form As String, Act As Action(Of Form))())
        Dim f = els5.My.MyProject.Forms.els5F
        Dim todo As New Queue(Of (Form As String, Act As Action(Of Form)))(steps)
        Dim limit = Now.AddSeconds(30)
        Messages.Clear()
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each w As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not w.Visible OrElse w Is f Then Continue For
                                       If Now > limit Then ' a dialog the steps don't expect
                                           Messages.Add("left open: " & w.GetType().Name)
                                           w.DialogResult = DialogResult.Cancel
                                       ElseIf w.GetType().Name.Contains("MessageBox") Then
                                           Messages.Add(CStr(w.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(w)))
                                           w.DialogResult = If(w.Controls.Cast(Of Control).Any(Function(c) c.Text = "Yes" OrElse c.Text = "Ja"), DialogResult.Yes, DialogResult.OK)
                                       ElseIf todo.Count > 0 AndAlso w.GetType().Name = todo.Peek().Form Then
                                           Dim act = todo.Dequeue().Act ' run after the tick: Mono's timer doesn't tick within its own handler
                                           Post(w, Sub()
                                                             Try
                                                                 act(w)
                                                             Catch ex As Exception
                                                                 Messages.Add(ex.ToString())
                                                             End Try
                                                         End Sub)
                                       End If
                                   Next
                               End Sub
            t.Start()
            item.PerformClick()
            Do
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop Until (Not f.Timer1.Enabled AndAlso f.MousePointer = 0 AndAlso todo.Count = 0) OrElse Now > limit
        End Using
        Assert.True(todo.Count = 0, String.Join(" | ", Messages))
    End Sub

    ' The key of the main window's list item whose text holds the given text.
    Friend Shared Function KeyOf(text As String) As String
        Return els5.My.MyProject.Forms.els5F.lv2.ListItems.Cast(Of ListViewItem).Where(Function(i) i.Text.Contains(text)).Select(Function(i) i.Name).FirstOrDefault()
    End Function

    ' Selects the list item of the key in the main window's right list, as a click does.
    Friend Shared Sub SelectItem(key As String)
        Dim lv2 = els5.My.MyProject.Forms.els5F.lv2
        lv2.SelectedItems.Clear()
        Dim li = lv2.ListItems(key)
        li.Selected = True : li.Focused = True
        lv2.DoClick(True)
        Application.DoEvents()
    End Sub

    ' Config > Time zone, New: zone 31 is picked, named and saved; the list shows it and the
    ' devices are told (OnlineCmd ZE); Delete removes it and tells them again.
    <Fact>
    Public Sub TimeZone_IsSavedShownAndDeleted()
        Dim f = Main()
        Sql("delete from zeitzonen where ZeitzonenNr=31; delete from onlinecmd where Kommando='ZE';")
        Run(f.mConfig_Timezone)
        Run(f.mEdit_EditMode_New,
            ("selectF", Sub(w)
                            Dim s = CType(w, els5.selectF)
                            s.lvSelect.ListItems("Z-31").Selected = True
                            s.cmdOK.PerformClick()
                        End Sub),
            ("zeitzoneF", Sub(w)
                              Dim z = CType(w, els5.zeitzoneF)
                              z.txtEdit(1).Text = "T956 Nacht"
                              z.cmdOk.PerformClick()
                          End Sub))
        Assert.Equal("31 T956 Nacht", Sql("select ZeitzonenNr, Beschreibung from zeitzonen where ZeitzonenNr=31;"))
        Assert.Contains("T956 Nacht", f.lv2.ListItems("Z-031").Text)
        Assert.Equal("ZE 956 0 31", Sql("select Kommando, LineNr, DeviceNr, Parameter from onlinecmd where Kommando='ZE';"))
        SelectItem("Z-031")
        Run(f.mEdit_EditMode_Delete)
        Assert.Equal("", Sql("select ZeitzonenNr from zeitzonen where ZeitzonenNr=31;"))
        Assert.Null(f.lv2.ListItems("Z-031"))
        Assert.Equal("ZE 956 0 31" & vbLf & "ZE 956 0 Z-031", Sql("select Kommando, LineNr, DeviceNr, Parameter from onlinecmd where Kommando='ZE' order by LfdNr;"))
    End Sub

    ' File > Select mandant picks mandant 956; Config > Group, New: a named group is saved for
    ' it and listed; Delete removes it.
    <Fact>
    Public Sub Group_IsSavedShownAndDeleted()
        Dim f = Main()
        Sql("delete from gruppen where Beschreibung='T956 Gruppe'; delete from mandanten where MandantNr=956;" &
            "insert into mandanten (MandantNr, Beschreibung) values (956, 'T956 Mandant');")
        Run(f.mFile_SelectMandant, ("selectF", Sub(w)
                                                   Dim s = CType(w, els5.selectF)
                                                   s.lvSelect.ListItems("M-0956").Selected = True
                                                   s.cmdOK.PerformClick()
                                               End Sub))
        Assert.Equal(956, els5.ELS_5.mandant.MandantNr)
        Run(f.mConfig_Group)
        Run(f.mEdit_EditMode_New, ("gruppeF", Sub(w)
                                                  Dim g = CType(w, els5.gruppeF)
                                                  g.txtEdit(1).Text = "T956 Gruppe"
                                                  g.cmdOk.PerformClick()
                                              End Sub))
        Dim nr = Sql("select GruppenNr from gruppen where Beschreibung='T956 Gruppe' and MandantNr=956;")
        Assert.NotEqual("", nr)
        Run(f.mConfig_Group)
        Assert.Equal("G-" & nr.PadLeft(4, "0"c), KeyOf("T956 Gruppe"))
        SelectItem(KeyOf("T956 Gruppe"))
        Run(f.mEdit_EditMode_Delete)
        Assert.Equal("", Sql("select GruppenNr from gruppen where Beschreibung='T956 Gruppe';"))
        Assert.Null(KeyOf("T956 Gruppe"))
        els5.ELS_5.mandant.MandantNr = 0
    End Sub

    ' Config > Holiday, New: a named calendar is saved (with the default holidays), the 23rd of December
    ' added to it and written, the devices told (OnlineCmd FE); the list shows the calendar;
    ' Delete removes it from the database and the list.
    <Fact>
    Public Sub HolidayCalendarWithHoliday_IsSavedShownAndDeleted()
        Dim f = Main()
        Dim year = Today.Year + 1
        Sql("delete from ftagkalender where Beschreibung='T956 Kalender'; delete from onlinecmd where Kommando='FE';" &
            "delete from feiertage where FTagKalenderNr not in (select FTagKalenderNr from ftagkalender);")
        Run(f.mConfig_Holiday)
        Run(f.mEdit_EditMode_New,
            ("ftagkalenderF", Sub(w)
                                  Dim k = CType(w, els5.ftagkalenderF)
                                  k.txtEdit(1).Text = "T956 Kalender"
                                  k.cmdOk.PerformClick() ' saved with the default holidays
                                  k.lvFTag.SelectedItems.Clear() : k.lvFTag.Items(0).Selected = True ' New needs a saved calendar and a row
                                  k.cmdNew.PerformClick()
                                  k.cmdEsc.PerformClick()
                              End Sub),
            ("feiertagF", Sub(w)
                              Dim h = CType(w, els5.feiertagF)
                              h.txtEdit(1).Text = "23.12." & year
                              h.txtEdit(2).Text = "T956 Vorabend"
                              h.cmdOk.PerformClick()
                          End Sub))
        Dim nr = Sql("select FTagKalenderNr from ftagkalender where Beschreibung='T956 Kalender';")
        Assert.NotEqual("", nr)
        Assert.Equal(nr & " " & year & "-12-23", Sql("select FTagKalenderNr, date(Datum) from feiertage where Beschreibung='T956 Vorabend';"))
        Assert.Contains("FE 956 0", Sql("select Kommando, LineNr, DeviceNr from onlinecmd where Kommando='FE';"))
        Run(f.mConfig_Holiday)
        Assert.Equal("FTKL-" & nr.PadLeft(3, "0"c), KeyOf("T956 Kalender"))
        SelectItem(KeyOf("T956 Kalender"))
        Run(f.mEdit_EditMode_Delete)
        Assert.Equal("", Sql("select FTagKalenderNr from ftagkalender where Beschreibung='T956 Kalender';"))
        Assert.Null(KeyOf("T956 Kalender"))
    End Sub

    ' Config > User, New: a program user without rights is saved by userF (his login and user
    ' row); logged in as the login does it (Check_User), the person search is hidden from the
    ' toolbar and disabled in the menu; the admin's rights show it again; Delete drops both.
    <Fact>
    Public Sub UserWithoutRights_IsSavedHidesThePersonSearchAndIsDeleted()
        Dim f = Main()
        Sql("drop user if exists 'T956USER'@'%'; delete from users where user_name='T956USER';")
        els5.ELS_5.MAX_USER = 956 ' the licence's user count
        Run(f.mConfig_User)
        Run(f.mEdit_EditMode_New,
            ("selectF", Sub(w)
                            Dim s = CType(w, els5.selectF)
                            s.lvSelect.ListItems("U-0956").Selected = True
                            s.cmdOK.PerformClick()
                        End Sub),
            ("userF", Sub(w)
                          Dim u = CType(w, els5.userF)
                          u.txtEdit(1).Text = "T956USER" : u.txtEdit(2).Text = "T956 Benutzer"
                          u.txtEdit(3).Text = "pw9560" : u.txtEdit(4).Text = "pw9560"
                          For Each b In {u.tb0, u.tb1, u.tb2, u.tb3, u.tb4, u.tb5, u.tb6, u.tb7, u.tb8, u.tb9}.SelectMany(Function(t) t.Items.OfType(Of ToolStripButton)())
                              b.Checked = False ' no rights
                          Next
                          u.cmdOk.PerformClick()
                      End Sub))
        Assert.Equal("956 T956 Benutzer", Sql("select UserNr, Beschreibung from users where user_name='T956USER';"))
        Assert.NotNull(KeyOf("T956USER"))
        Assert.True(els5.ELS_5.Check_User("T956USER"))
        Assert.Equal(0, els5.USER1.ZUGRIFFSRECHT(10))
        Assert.True(els5.STAMM1.Get_Stamm_Typen(False))
        Assert.False(f.tbToolBar.Items(25).Visible)
        Assert.False(f.mStamm_Search.Enabled)
        Assert.True(els5.ELS_5.Check_User("ADMIN"))
        Assert.True(els5.STAMM1.Get_Stamm_Typen(False))
        Assert.True(f.tbToolBar.Items(25).Visible)
        SelectItem(KeyOf("T956USER"))
        Run(f.mEdit_EditMode_Delete)
        Assert.Equal("", Sql("select UserNr from users where user_name='T956USER';"))
        Assert.Equal("", Sql("select user from mysql.user where user='T956USER';"))
        Assert.Null(KeyOf("T956USER"))
    End Sub

    ' Time zone New with an empty name: OK beeps, keeps the dialog open and writes nothing.
    <Fact>
    Public Sub TimeZoneWithoutName_IsRefused()
        Dim f = Main()
        Sql("delete from zeitzonen where ZeitzonenNr=31;")
        Dim open As Boolean
        Run(f.mConfig_Timezone)
        Run(f.mEdit_EditMode_New,
            ("selectF", Sub(w)
                            Dim s = CType(w, els5.selectF)
                            s.lvSelect.ListItems("Z-31").Selected = True
                            s.cmdOK.PerformClick()
                        End Sub),
            ("zeitzoneF", Sub(w)
                              Dim z = CType(w, els5.zeitzoneF)
                              z.txtEdit(1).Text = "  "
                              z.cmdOk.PerformClick()
                              open = z.Visible
                              z.cmdEsc.PerformClick()
                          End Sub))
        Assert.True(open)
        Assert.Equal("", Sql("select ZeitzonenNr from zeitzonen where ZeitzonenNr=31;"))
    End Sub

End Class
