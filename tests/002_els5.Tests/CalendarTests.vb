Imports System.Windows.Forms
Imports Xunit

' Holidays, vacations and summer time as a user keeps them from els5's main window (Config >
' Holiday / Summer time, then Edit > New/Edit/Delete and their dialogs), logged in as admin behind
' the licence. Calendar 935 (made as the shipped calendar 1 stands, a name only), device 93501
' and the texts "T935 ..." are this file's own.
<Collection("els5")>
Public Class CalendarTests

    Private Shared ReadOnly Year As String = CStr(Today.Year + 1)

    Private Shared Started As Boolean
    Private Shared Function Main() As els5.els5F
        If Not Started Then
            Started = True
            LoginAsAdmin("CK")
        End If
        els5.LINE1.LineArray = {0, 935} : els5.LINE1.xLineCount = 1 ' the lines the load reads
        Dim f = els5.My.MyProject.Forms.els5F
        If Not f.Visible Then f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' Config > Holiday, Edit on calendar 935: act gets the calendar dialog (ftagkalenderF).
    Private Shared Sub EditCalendar(act As Action(Of els5.ftagkalenderF), ParamArray more As (Form As String, Act As Action(Of Form))())
        Dim f = Main()
        AdminJobTests.Run(f.mConfig_Holiday)
        f.lv2.SelectedItems.Clear()
        Dim li = f.lv2.ListItems("FTKL-935")
        li.Selected = True : li.Focused = True
        f.lv2.DoClick(True)
        Application.DoEvents()
        Dim first As (Form As String, Act As Action(Of Form)) = ("ftagkalenderF", Sub(w) act(CType(w, els5.ftagkalenderF)))
        AdminJobTests.Run(f.mEdit_EditMode_Edit, {first}.Concat(more).ToArray())
    End Sub

    ' Calendar 935 as a new database holds calendar 1: its name alone. The first OK in its dialog
    ' stores the default holidays' names (four columns of up to 400 characters).
    Private Shared Sub NewCalendar()
        Sql("delete from feiertage where FTagKalenderNr=935; delete from ferientage where FTagKalenderNr=935; delete from ftagkalender where FTagKalenderNr=935;" &
            "insert into ftagkalender (FTagKalenderNr, Beschreibung) values (935, 'T935 Kalender');")
    End Sub

    ' The holiday dialog's rows: name and the three years' dates.
    Private Shared Function Rows(k As els5.ftagkalenderF) As List(Of String)
        Return k.lvFTag.Items.Cast(Of ListViewItem).Select(Function(i) String.Join(" ", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text.Trim()))).ToList()
    End Function

    ' Edit on calendar 935, its names stored: New adds the 22nd of December of next year
    ' (feiertagF), which is stored with no error box; opened again (the stored names read back
    ' whole), the calendar lists it beside the default holidays; Delete removes it.
    <Fact>
    Public Sub Holiday_IsStoredShownAgainAndDeleted()
        NewCalendar()
        EditCalendar(Sub(k)
                         k.cmdOk.PerformClick()
                         k.lvFTag.SelectedItems.Clear() : k.lvFTag.Items(0).Focused = True : k.lvFTag.Items(0).Selected = True
                         k.cmdNew.PerformClick()
                         k.cmdEsc.PerformClick()
                     End Sub,
                     ("feiertagF", Sub(w)
                                       Dim h = CType(w, els5.feiertagF)
                                       h.txtEdit(1).Text = "22.12." & Year
                                       h.txtEdit(2).Text = "T935 Vorabend"
                                       h.cmdOk.PerformClick()
                                   End Sub))
        Assert.Empty(AdminJobTests.Messages.Where(Function(b) b.Contains("Error")))
        Assert.Equal(Year & "-12-22 T935 Vorabend", Sql("select date(Datum), Beschreibung from feiertage where FTagKalenderNr=935 and Beschreibung like 'T935%';").Replace(vbTab, " "))
        Dim shown As List(Of String) = Nothing
        EditCalendar(Sub(k)
                         shown = Rows(k)
                         k.lvFTag.SelectedItems.Clear()
                         Dim r = k.lvFTag.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T935 Vorabend")
                         r.Focused = True : r.Selected = True
                         k.cmdDelete.PerformClick()
                         k.cmdEsc.PerformClick()
                     End Sub)
        Assert.Empty(AdminJobTests.Messages.Where(Function(b) b.Contains("Error")))
        Assert.True(shown.Any(Function(r) r.StartsWith("T935 Vorabend  22.12." & Year)), String.Join(" | ", shown))
        Assert.True(shown.Count > 1, String.Join(" | ", shown))
        Assert.True("" = Sql("select FeiertagsNr from feiertage where FTagKalenderNr=935 and Beschreibung like 'T935%';"), String.Join(" | ", AdminJobTests.Messages))
    End Sub

    ' Edit on calendar 935, vacations (offered with a device that keeps them, an OEM reader):
    ' New stores a vacation (ferienF); opened again, the calendar lists it, and a second vacation
    ' that overlaps it is refused with the first's period; Delete removes the first.
    <Fact>
    Public Sub Vacation_IsStoredShownOverlapRefusedAndDeleted()
        NewCalendar()
        Sql("delete from devices where DeviceNr=93501; insert into devices (DeviceNr, DeviceTyp, LineNr, LeserNr, Beschreibung) values (93501, '15', 0, '9351', 'T935 Leser');")
        Dim shown As List(Of String) = Nothing
        Dim vacation = Function(von As String, bis As String, text As String) (Form:="ferienF", Act:=Sub(w As Form)
                                                                                                          Dim v = CType(w, els5.ferienF)
                                                                                                          v.txtEdit(1).Text = von & Year : v.txtEdit(2).Text = bis & Year : v.txtEdit(3).Text = text
                                                                                                          v.cmdOk.PerformClick()
                                                                                                          If CStr(v.Tag) <> "ok" Then v.cmdEsc.PerformClick() ' refused: the dialog stays open
                                                                                                      End Sub)
        Try
            EditCalendar(Sub(k)
                             k.cmdOk.PerformClick()
                             k.lvFTag.Items(0).Focused = True : k.lvFTag.Items(0).Selected = True ' New is offered once a row is picked
                             k.cbSelect.ListIndex = 1
                             k.cmdNew.PerformClick()
                             k.cmdEsc.PerformClick()
                         End Sub, vacation("01.07.", "10.07.", "T935 Sommerferien"))
            Assert.Equal(Year & "-07-01 " & Year & "-07-10 T935 Sommerferien", Sql("select DatumVon, DatumBis, Beschreibung from ferientage where FTagKalenderNr=935;").Replace(vbTab, " "))
            EditCalendar(Sub(k)
                             k.cbSelect.ListIndex = 1
                             shown = k.lvFerien.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & " " & i.SubItems(1).Text).ToList()
                             k.cmdNew.PerformClick()
                             k.lvFerien.Items(0).Focused = True : k.lvFerien.Items(0).Selected = True
                             k.cmdDelete.PerformClick()
                             k.cmdEsc.PerformClick()
                         End Sub, vacation("05.07.", "20.07.", "T935 Doppelt"))
        Finally
            Sql("delete from devices where DeviceNr=93501;")
        End Try
        Assert.StartsWith("01.07." & Year & " - 10.07." & Year & "  (", Assert.Single(shown))
        Assert.EndsWith(") T935 Sommerferien", shown(0))
        Assert.Contains(AdminJobTests.Messages, Function(b) b.Contains("01.07." & Year & " - 10.07." & Year))
        Assert.Equal("", Sql("select FerienNr from ferientage where FTagKalenderNr=935;"))
    End Sub

    ' Config > Holiday, Delete on a calendar with a holiday and a vacation, at the first free
    ' number: none of its holidays and vacations stays, and New, which takes that number again,
    ' lists neither when its calendar is opened (holidays and the vacations the dialog loads).
    <Fact>
    Public Sub DeletedCalendar_TakesItsHolidaysAndVacations()
        Dim f = Main()
        Sql("delete from ftagkalender where Beschreibung in ('T935 Alt', 'T935 Neu');")
        Dim nr = Sql("select min(FTagKalenderNr) + 1 from ftagkalender where FTagKalenderNr + 1 not in (select FTagKalenderNr from ftagkalender);")
        Sql(String.Format("insert into ftagkalender (FTagKalenderNr, Beschreibung) values ({0}, 'T935 Alt');" &
            "insert into feiertage (Beschreibung, Datum, FTagKalenderNr) values ('T935 Vorabend', '{1}-12-23', {0});" &
            "insert into ferientage (Beschreibung, DatumVon, DatumBis, FTagKalenderNr) values ('T935 Ferien', '{1}-08-01', '{1}-08-05', {0});", nr, Year))
        AdminJobTests.Run(f.mConfig_Holiday)
        AdminJobTests.Run(f.mView_Refresh) ' the list shown already does not reload
        AdminJobTests.SelectItem("FTKL-" & nr.PadLeft(3, "0"c))
        AdminJobTests.Run(f.mEdit_EditMode_Delete)
        Assert.Equal("0 0", Sql(String.Format("select (select count(*) from feiertage where FTagKalenderNr={0}), (select count(*) from ferientage where FTagKalenderNr={0});", nr)).Replace(vbTab, " "))
        AdminJobTests.Run(f.mEdit_EditMode_New, ("ftagkalenderF", Sub(w)
                                                                      Dim k = CType(w, els5.ftagkalenderF)
                                                                      k.txtEdit(1).Text = "T935 Neu"
                                                                      k.cmdOk.PerformClick()
                                                                      k.cmdEsc.PerformClick()
                                                                  End Sub))
        Assert.Equal(nr, Sql("select FTagKalenderNr from ftagkalender where Beschreibung='T935 Neu';"))
        Dim shown As List(Of String) = Nothing, vacations = -1
        AdminJobTests.SelectItem("FTKL-" & nr.PadLeft(3, "0"c))
        AdminJobTests.Run(f.mEdit_EditMode_Edit, ("ftagkalenderF", Sub(w)
                                                                       Dim k = CType(w, els5.ftagkalenderF)
                                                                       shown = Rows(k) : vacations = k.lvFerien.Items.Count
                                                                       k.cmdEsc.PerformClick()
                                                                   End Sub))
        Sql("delete from ftagkalender where Beschreibung='T935 Neu';")
        Assert.True(shown.Count > 1 AndAlso Not shown.Any(Function(r) r.StartsWith("T935")), String.Join(" | ", shown))
        Assert.Equal(0, vacations)
    End Sub

    ' Config > Summer time, New: the period (sommerzeitF) is stored at 2:00 and 3:00 and listed;
    ' Edit shows its dates again; Delete, confirmed, removes it.
    <Fact>
    Public Sub SummerTime_IsStoredShownAgainAndDeleted()
        Dim f = Main()
        Sql("delete from sommerzeit;")
        AdminJobTests.Run(f.mConfig_Summertime)
        AdminJobTests.Run(f.mEdit_EditMode_New, ("sommerzeitF", Sub(w)
                                                      Dim s = CType(w, els5.sommerzeitF)
                                                      s.txtEdit(1).Text = "28.03." & Year : s.txtEdit(2).Text = "31.10." & Year
                                                      s.cmdOk.PerformClick()
                                                  End Sub))
        Assert.Equal(Year & "-03-28 02:00:00 " & Year & "-10-31 03:00:00 ADMIN", Sql("select EinDatum, AusDatum, LetzteAenderung_von from sommerzeit;").Replace(vbTab, " "))
        Dim li = f.lv2.ListItems("S-001")
        Assert.Equal("31.10." & Year, li.SubItems(1).Text)
        li.Selected = True : li.Focused = True
        f.lv2.DoClick(True)
        Dim shown As String = Nothing
        AdminJobTests.Run(f.mEdit_EditMode_Edit, ("sommerzeitF", Sub(w)
                                                       Dim s = CType(w, els5.sommerzeitF)
                                                       shown = s.txtEdit(1).Text & " " & s.txtEdit(2).Text
                                                       s.cmdEsc.PerformClick()
                                                   End Sub))
        Assert.Equal("28.03." & Year & " 31.10." & Year, shown)
        AdminJobTests.Run(f.mEdit_EditMode_Delete)
        Assert.Equal("", Sql("select EinDatum from sommerzeit;"))
        Assert.Equal(0, f.lv2.ListItems.Count)
    End Sub

End Class
