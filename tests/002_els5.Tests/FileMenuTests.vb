Imports System.IO
Imports System.Windows.Forms
Imports Xunit

' The locking plan, event history and inquiry, the File and Help dialogs, the list helpers (find,
' device list, question box) and the person form print as a user runs them from els5's main
' window, logged in as admin (db/setup.sh) with the rights a licensed admin login gives (no
' licence row is made). Each dialog is answered as the test's own answer says; message boxes
' OK/Yes. An exception that reaches WinForms fails the test. Numbers 975xx are this file's.
<Collection("els5")>
Public Class FileMenuTests

    Private Shared Started As Boolean
    Private Shared ReadOnly Errors As New List(Of String)
    Private Shared Boxes As Integer

    Private Shared Function Main() As els5.els5F
        If Not Started Then
            Started = True
            AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception.ToString())
            els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & "F"
            Dim restricted As Boolean
            Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted))
            els5.ELS_5.bediener = "ADMIN"
            els5.ELS_5.kennwort = "els5admin"
            For i = 1 To els5.USER1.MAX_ZUGRIFFSRECHTE
                els5.USER1.ZUGRIFFSRECHT(i) = 15
            Next
            els5.My.MyProject.Forms.els5F.Show()
            Application.DoEvents()
        End If
        Return els5.My.MyProject.Forms.els5F
    End Function

    ' Runs a menu command; answer gets each window that shows (the main window aside) and gives
    ' what the user does there, run after the tick (a dialog it opens has its own loop), or
    ' Nothing; a message box is confirmed.
    Private Shared Sub Run(item As ToolStripItem, answer As Func(Of Form, Action), Optional seconds As Integer = 4)
        Assert.True(item.Available, item.Name)
        Run(AddressOf item.PerformClick, answer, seconds)
    End Sub

    Private Shared Sub Run(start As Action, answer As Func(Of Form, Action), seconds As Integer)
        Errors.Clear()
        Boxes = 0
        Dim tick = Sub(s As Object, e As EventArgs)
                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                           If Not f.Visible OrElse TypeOf f Is els5.els5F Then Continue For
                           Dim act = answer(f)
                           If act IsNot Nothing Then
                               Post(f, act)
                           ElseIf f.GetType().Name.Contains("MessageBox") Then
                               Boxes += 1
                               f.DialogResult = BoxAnswer(f)
                           End If
                       Next
                   End Sub
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, tick
            timer.Start()
            start()
            Dim t As Date = Now.AddSeconds(seconds)
            Do While Now < t
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        End Using
        Assert.Empty(Errors)
    End Sub

    ' A person with a key and rights on a door at time zone 3: Abruf > locking plan (Excel) shows
    ' the plan in Excel, whose workbook (the stand-in's file) holds the zone where the person and
    ' the door cross.
    <Fact>
    Public Sub LockingPlan_WritesTheWorkbookWithThePlan()
        Dim m = Main()
        Sql("delete from device_rechte where StammNr=97501 or DeviceNr=97501; delete from stamms where StammNr=97501; delete from devices where DeviceNr=97501;" &
            "insert into devices (DeviceNr, DeviceTyp, LineNr, LeserNr, Beschreibung) values (97501,'11',0,'9751','Plan door');" &
            "insert into stamms (StammNr,StammTyp,TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,Gesperrt,Gueltig_von,Gueltig_bis) values (97501,'00','00','9750AA01','97501','Plan','Paula',0,'2000-01-01','2099-12-31');" &
            "insert into device_rechte (StammNr,DeviceNr,ZeitzonenNr) values (97501,97501,3);")
        Array.ForEach(Directory.GetFiles(".", "Book*.xml"), AddressOf File.Delete)
        Run(m.mExcCom_ShowCards, Function(f)
                                     Dim p = TryCast(f, els5.splanF), sel = TryCast(f, els5.selectF)
                                     If p IsNot Nothing AndAlso p.cmdShow.Enabled Then
                                         If Directory.GetFiles(".", "Book*.xml").Length = 0 Then Return AddressOf p.cmdShow.PerformClick
                                         Return AddressOf p.cmdEsc.PerformClick
                                     End If
                                     If sel IsNot Nothing Then ' more than 25 devices: ours is picked
                                         sel.lvSelect.ListItems.Cast(Of ListViewItem).Single(Function(i) i.Name = "D-11-97501").Selected = True
                                         Return AddressOf sel.cmdOk.PerformClick
                                     End If
                                     Return Nothing
                                 End Function, 8)
        ' Persons run across, devices down the plan sheet.
        Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
        Dim sheet = XDocument.Load(Directory.GetFiles(".", "Book*.xml").Single()).Descendants(ss + "Worksheet").Single(Function(w) w.Value.Contains("Plan door"))
        Dim plan = sheet.Descendants(ss + "Cell").Select(Function(c) New With {.Row = CInt(c.Parent.Attribute(ss + "Index")), .Col = CInt(c.Attribute(ss + "Index")), .Value = c.Value}).ToList()
        Dim person = plan.Single(Function(c) c.Value = "Plan, Paula"), door = plan.Single(Function(c) c.Value = "Plan door")
        Assert.Equal("3", plan.Single(Function(c) c.Row = door.Row AndAlso c.Col = person.Col).Value)
    End Sub

    ' Two persons' events at a door: Abruf > history asks in the event inquiry (searchF); with one
    ' person's entry picked, the history lists that person's event alone.
    <Fact>
    Public Sub History_InquiryForAPerson_ListsTheInsertedEvent()
        Dim m = Main()
        Sql("delete from ereignisse where EreignisInfoNr in (97511,97512); delete from ereignis_infos where EreignisInfoNr in (97511,97512);" &
            "insert into ereignis_infos (EreignisInfoNr,EreignisDatum,StammNr,KartenNr,EreignisInfo,MandantNr) values (97511,now(),97511,'97511','Event, Emil',0),(97512,now(),97512,'97512','Event, Otto',0);" &
            "insert into ereignisse (SystemDatum,EreignisDatum,EreignisNr,EreignisLogNr,DeviceNr,DeviceTyp,LeserNr,DeviceDesc,StammNr,KartenNr,EreignisInfoNr) " &
            "values (now(),now(),42,2,97511,'11','9761','History door',97511,'97511',97511),(now(),now(),42,2,97511,'11','9761','History door',97512,'97512',97512);")
        Run(m.mDomCom_History, Function(f)
                                   Dim q = TryCast(f, els5.searchF)
                                   If q Is Nothing OrElse Not q.cmdOk.Enabled Then Return Nothing
                                   q.chkErInfoAll.CheckState = CheckState.Unchecked
                                   q.lvEreignisInfo.ListItems.Cast(Of ListViewItem).Single(Function(i) CStr(i.Tag) = "97511").Selected = True
                                   Return AddressOf q.cmdOk.PerformClick
                               End Function)
        Dim h = els5.HISTORY1.historyFX(0)
        Try
            Dim rows = h.lvHistory.ListItems.Cast(Of ListViewItem).ToList()
            Dim ev = rows.Single()
            Assert.Equal({"9761", "History door", "97511", "Event, Emil"}, {1, 2, 3, 5}.Select(Function(i) ev.SubItems(i).Text.Trim()))
        Finally
            h.Unload()
        End Try
    End Sub

    ' Properties (with its second page), licence, program info and language open from the File
    ' and Help menus and close again without an error.
    <Fact>
    Public Sub FileAndHelpDialogs_OpenAndClose()
        Dim m = Main()
        Dim more As Boolean
        Dim close = Function(f As Form) As Action
                        Dim p = TryCast(f, els5.propertiesF)
                        If p IsNot Nothing AndAlso Not more Then more = True : Return AddressOf p.cmdMore.PerformClick
                        If f.GetType().Name.Contains("MessageBox") Then Return Nothing
                        Dim esc = f.Controls.Find("cmdEsc", True).OfType(Of Button).FirstOrDefault()
                        If esc IsNot Nothing Then Return AddressOf esc.PerformClick
                        Return AddressOf f.Close
                    End Function
        For Each item In {m.mFile_Properties, m.mHelp_License, m.mHelp_Info1, m.mFile_Language}
            Run(item, close, 2)
        Next
    End Sub

    ' Help > licence shows the terms of use (no error box); its datasheet link opens the PDF the
    ' code names with the desktop's opener (here an xdg-open that notes its argument).
    <Fact>
    Public Sub Licence_ShowsTheTerms_AndItsDatasheetLinkOpensThePdf()
        Dim m = Main()
        Dim dir = Path.Combine(Path.GetTempPath(), "els5-opener"), opened = Path.Combine(Path.GetTempPath(), "els5-opener", "opened")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > " & opened & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(dir, "xdg-open")).WaitForExit()
        File.Delete(opened)
        Dim pdf = els5.ELS_5.AppDir & "Lizenz/datasheet ELS Software_EN.pdf", path0 = Environment.GetEnvironmentVariable("PATH")
        File.WriteAllText(pdf, "")
        Environment.SetEnvironmentVariable("PATH", dir & ":" & path0)
        Try
            Dim clicked As Boolean
            Run(m.mHelp_License, Function(f)
                                     Dim l = TryCast(f, els5.licenseF)
                                     If l Is Nothing Then Return Nothing
                                     If clicked Then Return AddressOf l.cmdEsc.PerformClick
                                     clicked = True
                                     Return Sub() GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                         Invoke(l.llblDatasheet, {New LinkLabelLinkClickedEventArgs(l.llblDatasheet.Links(0))})
                                 End Function)
            Assert.Equal(0, Boxes)
            Assert.Equal(pdf.Replace("\", "/"), File.ReadAllText(opened).Trim())
        Finally
            Environment.SetEnvironmentVariable("PATH", path0)
            File.Delete(pdf)
        End Try
    End Sub

    ' Config > devices lists the devices; Ctrl+F in the list asks for a text (findlvF) and selects
    ' the device it names; Ctrl+F in the tree does the same for its nodes (findtvF).
    <Fact>
    Public Sub FindInListAndTree_SelectsWhatTheTextNames()
        Dim m = Main()
        Sql("delete from devices where DeviceNr=97521; insert into devices (DeviceNr, DeviceTyp, LineNr, LeserNr, Beschreibung) values (97521,'11',0,'9752','Find door');")
        Run(m.mConfig_Device, Function(f) Nothing, 2)
        Dim ctrlF = Sub(c As Control) GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {New KeyEventArgs(Keys.Control Or Keys.F)})
        Dim node = m.tv1.Nodes(0).Nodes(0)
        Dim find = Sub(c As Control, text As String)
                       Dim searched = False
                       Run(Sub() ctrlF(c), Function(f)
                                               Dim cb = f.Controls.Find("cbFind", True).FirstOrDefault()
                                               If cb Is Nothing Then Return Nothing
                                               If searched Then Return AddressOf CType(f.Controls.Find("cmdEsc", True)(0), Button).PerformClick
                                               searched = True
                                               cb.Text = text
                                               Return AddressOf CType(f.Controls.Find("cmdSearch", True)(0), Button).PerformClick
                                           End Function, 2)
                       Assert.True(searched)
                       Assert.Equal(0, Boxes)
                   End Sub
        find(m.lv2, "find door")
        Assert.Equal("97521", m.lv2.SelectedItems.Cast(Of ListViewItem).Single().SubItems(2).Text)
        find(m.tv1, node.Text)
        Assert.Same(node, m.tv1.SelectedNode)
    End Sub

    ' Abruf > show cards: the device list (selectF) picks a door; the card list then shows the
    ' person with rights on it, with the time zone, as the only one with rights there.
    <Fact>
    Public Sub ShowCards_ForAPickedDoor_ListsThePersonWithRights()
        Dim m = Main()
        Sql("delete from device_rechte where StammNr=97531 or DeviceNr=97531; delete from stamms where StammNr=97531; delete from devices where DeviceNr=97531;" &
            "insert into devices (DeviceNr, DeviceTyp, LineNr, LeserNr, Beschreibung) values (97531,'11',0,'9753','Cards door');" &
            "insert into stamms (StammNr,StammTyp,TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,Gesperrt,Gueltig_von,Gueltig_bis) values (97531,'00','00','9753AA01','97531','Card','Carl',0,'2000-01-01','2099-12-31');" &
            "insert into device_rechte (StammNr,DeviceNr,ZeitzonenNr) values (97531,97531,5);")
        Run(m.mDomCom_ShowCards, Function(f)
                                     Dim sel = TryCast(f, els5.selectF)
                                     If sel Is Nothing Then Return Nothing
                                     sel.lvSelect.ListItems.Cast(Of ListViewItem).Single(Function(i) i.Name = "D-11-97531").Selected = True
                                     Return AddressOf sel.cmdOk.PerformClick
                                 End Function)
        Dim c = els5.My.MyProject.Forms.cardshowF
        Try
            Dim withRights = c.lvCardShow.ListItems.Cast(Of ListViewItem).Where(Function(i) i.SubItems(3).Text.Trim() <> "--").Single()
            Assert.Equal({"Card, Carl", "97531", "5"}, {0, 1, 3}.Select(Function(x) withRights.SubItems(x).Text.Trim()))
        Finally
            c.Unload()
        End Try
    End Sub

    ' A person picked in the persons' list: Edit > print form fills the form template (form01UK.rtf
    ' beside els5.exe) with the person's data and, set to save, writes it to RTF01\<name (nr)>.rtf.
    ' Printed again with a second person, the existing form is not overwritten when the question
    ' (msgbox4F) is answered No; the second person's form is written.
    <Fact>
    Public Sub PrintForm_SavesThePersonsFilledForm()
        Dim m = Main()
        Sql("delete from stamms where StammNr in (97541,97542);" &
            "insert into stamms (StammNr,StammTyp,TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,Gesperrt,Gueltig_von,Gueltig_bis) values " &
            "(97541,'00','00','9754AA01','97541','Print','Pia',0,'2000-01-01','2099-12-31'),(97542,'00','00','9754AA02','97542','Print','Paul',0,'2000-01-01','2099-12-31');")
        Dim dir = els5.ELS_5.AppDir & "RTF01"
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Run(Sub() m.mStamm_Typen(0).PerformClick(), Function(f) Nothing, 2)
        Dim print = Sub(names As String())
                        m.lv1.UnSelectAll()
                        For Each n In names
                            m.lv1.ListItems.Cast(Of ListViewItem).Single(Function(i) i.Name = "tvlv-trspndr_00_" & n).Selected = True
                        Next
                        m.lv1.DoClick()
                        Dim ok = False
                        Run(m.mEdit_PrintForm, Function(f)
                                                   If TypeOf f Is els5.msgbox4F Then Return AddressOf CType(f, els5.msgbox4F).cmdNo.PerformClick
                                                   Dim p = TryCast(f, els5.printform01F)
                                                   If p Is Nothing OrElse ok Then Return Nothing
                                                   ok = True
                                                   p.chkFileRTF.CheckState = CheckState.Checked
                                                   Return AddressOf p.cmdOk.PerformClick
                                               End Function)
                        Assert.Equal(0, Boxes)
                    End Sub
        print({"97541"})
        Dim pia = Directory.GetFiles(dir).Single()
        Dim form = File.ReadAllText(pia)
        Assert.Contains("Print", form)
        Assert.Contains("Pia", form)
        Assert.Contains("97541", form)
        File.WriteAllText(pia, "kept")
        print({"97541", "97542"})
        Assert.Equal("kept", File.ReadAllText(pia))
        Assert.Contains("Paul", File.ReadAllText(Directory.GetFiles(dir).Single(Function(x) x <> pia)))
    End Sub

End Class
