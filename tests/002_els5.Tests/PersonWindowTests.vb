Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' The person window (stammF) as a user opens it from els5's main window (Persons, select the
' person, Edit) behind the licence, with AdminJobTests' login and line 956: its groups, rights with
' their time zones and picture are saved by OK, shown again on the next opening and deleted.
' Person and devices 935xx, group 935 (a number below 10000, as new groups take the next) and
' the zones 7 and 8 are this file's own.
<Collection("els5")>
Public Class PersonWindowTests

    Private Shared Function Sql(text As String) As String
        Return TestDb.Sql(text).Replace(vbTab, " ")
    End Function

    ' Person 93501 without groups, rights or picture; group 935 gives door 93501 at zone 7, door
    ' 93502 (100 keys at most) is in no group.
    Private Shared Sub NewPerson()
        Sql("delete from gruppen_zuordnung where StammNr=93501; delete from device_rechte where StammNr=93501; delete from stamm_picdata where StammNr=93501;" &
            "delete from onlinecmd where StammNr=93501; delete from stamms where StammNr=93501; delete from device_gpzuordnung where GruppenNr=935;" &
            "delete from gruppen where GruppenNr=935; delete from devices where DeviceNr in (93501,93502); delete from zeitzonen where ZeitzonenNr in (7,8);" &
            "insert into zeitzonen (ZeitzonenNr, Beschreibung) values (7,'T935 Tag'),(8,'T935 Nacht');" &
            "insert into devices (DeviceNr, DeviceTyp, LineNr, LeserNr, Beschreibung, Max_Transponder) values (93501,'11',956,'9351','T935 Tuer 1',100),(93502,'11',956,'9352','T935 Tuer 2',100);" &
            "insert into gruppen (GruppenNr, Beschreibung) values (935,'T935 Gruppe'); insert into device_gpzuordnung (GruppenNr, DeviceNr, ZeitzonenNr) values (935,93501,7);" &
            "insert into stamms (StammNr,StammTyp,TransponderTyp,TransponderSNr,KartenNr,Name,Vorname,Gesperrt,Gueltig_von,Gueltig_bis) values (93501,'00','00','9350AA01','93501','T935','Tom',0,'2000-01-01','2099-12-31');")
    End Sub

    ' Persons > Edit on the person: act gets the window after its Timer1 has read the picture (the
    ' picture or the button to choose one shows), which it starts as the last step of its Shown. So
    ' act never runs within the DoEvents of Shown that an open Rights tab brings, before the person
    ' has loaded. It ends with OK; more answers the dialogs it opens.
    Private Shared Sub Edit(act As Action(Of els5.stammF), ParamArray more As (Form As String, Act As Action(Of Form))())
        Dim f = AdminJobTests.Main()
        AdminJobTests.Run(f.mStamm_Typen(0))
        AdminJobTests.SelectItem(AdminJobTests.KeyOf("T935"))
        Dim s = els5.My.MyProject.Forms.stammF
        Dim loaded As EventHandler = Sub() Post(s, Sub()
                                                       Try
                                                           act(s)
                                                       Catch ex As Exception
                                                           AdminJobTests.Messages.Add(ex.ToString())
                                                       End Try
                                                   End Sub)
        AddHandler s.Timer1.Tick, loaded
        Try
            AdminJobTests.Run(f.mEdit_EditMode_Edit, more)
        Finally
            RemoveHandler s.Timer1.Tick, loaded
        End Try
    End Sub

    Private Shared Function Row(lv As ListView, text As String) As ListViewItem
        Return lv.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = text)
    End Function

    ' A click on the row: selected and focused.
    Private Shared Sub Pick(row As ListViewItem)
        row.Selected = True : row.Focused = True
    End Sub

    ' A double click on the list (its DoubleClick event).
    Private Shared Sub DoubleClick(lv As ListView)
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lv, {EventArgs.Empty})
    End Sub

    ' Persons > New: the key types db/schema.sql ships are offered (selectF), Hitag 1 (01) is picked,
    ' its number entered (transpondernrF) and the name given (stammF); OK stores the person with
    ' that key, which reads back with its type's name; the main list shows the person at once.
    <Fact>
    Public Sub NewPerson_TakesAShippedKeyType()
        Sql("delete from stamms where TransponderTyp='01' and TransponderSNr='9350AB01';")
        els5.ELS_5.MAX_PERSON = 1000 ' the licence's number of persons
        Dim f = AdminJobTests.Main()
        AdminJobTests.Run(f.mStamm_Typen(0))
        Dim offered As String = ""
        AdminJobTests.Run(f.mEdit_EditMode_New,
            ("selectF", Sub(w)
                            Dim s = CType(w, els5.selectF)
                            offered = String.Join(",", s.lvSelect.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
                            Pick(s.lvSelect.Items.Cast(Of ListViewItem).Single(Function(i) i.SubItems(1).Text = "01"))
                            s.cmdOK.PerformClick()
                        End Sub),
            ("transpondernrF", Sub(w)
                                   CType(w, els5.transpondernrF).txtTrspSNr.Text = "9350AB01"
                                   CType(w, els5.transpondernrF).cmdOK.PerformClick()
                               End Sub),
            ("stammF", Sub(w)
                           Dim s = CType(w, els5.stammF)
                           s.txtEdit(1).Text = "T935 New" : s.txtEdit(2).Text = "Nina"
                           s.cmdOk.PerformClick()
                       End Sub))
        Assert.StartsWith("00,01,02,03,", offered)
        Assert.Equal("T935 New Nina Hitag 1", Sql("select Name, Vorname, TT_Beschreibung from vstamms where TransponderTyp='01' and TransponderSNr='9350AB01';"))
        Assert.Equal("T935 New, Nina", f.lv2.ListItems("S-01-" & Sql("select StammNr from stamms where TransponderSNr='9350AB01';")).Text)
    End Sub

    ' Groups tab: a double click moves the group to the person's groups (its door shows zone 7 in
    ' the rights); OK stores the group, the door's right and its ZU for the device. The next opening
    ' shows both; the group taken back the same way and OK remove both.
    <Fact>
    Public Sub Group_IsSavedShownAgainAndRemoved()
        NewPerson()
        Edit(Sub(s)
                 s.TabStamm.SelectedTab = s._TabStamm_TabPage1
                 Pick(Row(s._lvGroup_0, "T935 Gruppe"))
                 DoubleClick(s._lvGroup_0)
                 s.cmdOk.PerformClick()
             End Sub)
        Assert.Equal("93501 935", Sql("select StammNr, GruppenNr from gruppen_zuordnung where StammNr=93501;"))
        Assert.Equal("93501 7", Sql("select DeviceNr, ZeitzonenNr from device_rechte where StammNr=93501;"))
        Assert.Equal("ZU 93501 7", Sql("select Kommando, DeviceNr, Parameter from onlinecmd where StammNr=93501;"))
        Dim shown As String = ""
        Edit(Sub(s)
                 shown = String.Join(",", s._lvGroup_1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text)) & " " & Row(s.lvRechte, "T935 Tuer 1").SubItems(3).Text
                 s.TabStamm.SelectedTab = s._TabStamm_TabPage1
                 Pick(Row(s._lvGroup_1, "T935 Gruppe"))
                 DoubleClick(s._lvGroup_1)
                 s.cmdOk.PerformClick()
             End Sub)
        Assert.Equal("T935 Gruppe 7", shown)
        Assert.Equal("", Sql("select GruppenNr from gruppen_zuordnung where StammNr=93501; select DeviceNr from device_rechte where StammNr=93501;"))
    End Sub

    ' Rights tab: the door and the zone selected, Assign gives the door that zone; OK stores the
    ' right and its ZU. The next opening shows the zone; "---" assigned and OK remove the right.
    <Fact>
    Public Sub RightWithTimeZone_IsSavedShownAgainAndRemoved()
        NewPerson()
        Edit(Sub(s)
                 s.TabStamm.SelectedTab = s._TabStamm_TabPage2
                 Pick(Row(s.lvRechte, "T935 Tuer 2"))
                 Pick(Row(s.lvZzone, "T935 Nacht"))
                 s.cmdZzoneZuo.PerformClick()
                 s.cmdOk.PerformClick()
             End Sub)
        Assert.Equal("93502 8", Sql("select DeviceNr, ZeitzonenNr from device_rechte where StammNr=93501;"))
        Assert.Equal("ZU 93502 8", Sql("select Kommando, DeviceNr, Parameter from onlinecmd where StammNr=93501;"))
        Dim shown As String = ""
        Edit(Sub(s)
                 shown = Row(s.lvRechte, "T935 Tuer 2").SubItems(3).Text
                 s.TabStamm.SelectedTab = s._TabStamm_TabPage2
                 Pick(Row(s.lvRechte, "T935 Tuer 2"))
                 Pick(s.lvZzone.Items(0)) ' "---", no right
                 s.cmdZzoneZuo.PerformClick()
                 s.cmdOk.PerformClick()
             End Sub)
        Assert.Equal("8", shown)
        Assert.Equal("", Sql("select DeviceNr from device_rechte where StammNr=93501;"))
    End Sub

    ' A PRO key (0C) in indexed mode: the Extension Participation box unticked and OK store 0 and
    ' tell the person's devices (ZU); the next opening shows it unticked, and ticked with OK it is 1.
    <Fact>
    Public Sub ExtensionParticipation_IsSavedAndShownAgain()
        NewPerson()
        Sql("update stamms set TransponderTyp='0C' where StammNr=93501; insert into device_rechte (StammNr, DeviceNr, ZeitzonenNr) values (93501, 93501, 7);")
        Dim indexed = els5.ELS_5.PRO_TRSMODE_INDIZIERT, shown = True
        els5.ELS_5.PRO_TRSMODE_INDIZIERT = True
        Try
            Edit(Sub(s)
                     s.chkExtensionParticipation.Checked = False
                     s.cmdOk.PerformClick()
                 End Sub)
            Assert.Equal("0", Sql("select ExtensionParticipation from stamms where StammNr=93501;"))
            Assert.Equal("ZU", Sql("select distinct Kommando from onlinecmd where StammNr=93501;"))
            Edit(Sub(s)
                     shown = s.chkExtensionParticipation.Checked
                     s.chkExtensionParticipation.Checked = True
                     s.cmdOk.PerformClick()
                 End Sub)
            Assert.False(shown)
            Assert.Equal("1", Sql("select ExtensionParticipation from stamms where StammNr=93501;"))
        Finally
            els5.ELS_5.PRO_TRSMODE_INDIZIERT = indexed
        End Try
    End Sub

    ' A picture of 20 x 30 pixels, saved as a PNG file of that name in the temp folder.
    Private Shared Function PictureFile(name As String) As String
        PictureFile = IO.Path.Combine(IO.Path.GetTempPath(), name)
        Using b As New Drawing.Bitmap(20, 30)
            b.Save(PictureFile, Drawing.Imaging.ImageFormat.Png)
        End Using
    End Function

    ' Edit: the picture button opens the file dialog, where the file's name is typed and Enter
    ' pressed; then OK. Mono's file view makes thumbnails of the folder's pictures on a thread that
    ' holds its lock while the window takes each one, and Open stops that thread under the same
    ' lock: Open during a hand-over waited for ever. So the step takes the lock first, with the
    ' messages served meanwhile, and keeps it over Open.
    Private Shared Sub ChoosePicture(file As String)
        Edit(Sub(s)
                 s.cmdPicUser.PerformClick()
                 s.cmdOk.PerformClick()
             End Sub,
             ("DialogForm", Sub(d)
                                Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
                                Dim view = d.Controls.Cast(Of Control).Single(Function(c) c.GetType().Name = "MWFFileView")
                                Dim creator = view.GetType().GetField("thumbCreator", flags).GetValue(view)
                                Dim gate = If(creator Is Nothing, New Object(), creator.GetType().GetField("lockobject", flags).GetValue(creator))
                                WaitFor(Function() Threading.Monitor.TryEnter(gate))
                                Try
                                    d.Controls.OfType(Of ComboBox).Single(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                    d.AcceptButton.PerformClick()
                                Finally
                                    If Threading.Monitor.IsEntered(gate) Then Threading.Monitor.Exit(gate)
                                End Try
                            End Sub))
    End Sub

    ' The picture button opens the file dialog; the picture chosen there is stored by OK (its bytes
    ' as hex). The next opening shows it; its menu's Delete and OK remove it.
    <Fact>
    Public Sub Picture_IsSavedShownAgainAndDeleted()
        NewPerson()
        Dim file = PictureFile("t935.png")
        ChoosePicture(file)
        Dim bytes = IO.File.ReadAllBytes(file)
        Assert.Equal(bytes.Length & " " & BitConverter.ToString(bytes).Replace("-", ""), Sql("select PicFile_Len, PicData_01 from stamm_picdata where StammNr=93501;"))
        Dim shown As String = ""
        Edit(Sub(s)
                 shown = s.picUser.Visible & " " & s.picUser.Image.Size.ToString()
                 s.picUser.ContextMenuStrip.Items("cmsPicUser_Delete").PerformClick()
                 s.cmdOk.PerformClick()
             End Sub)
        Assert.Equal("True {Width=20, Height=30}", shown)
        Assert.Equal("", Sql("select StammNr from stamm_picdata where StammNr=93501;"))
    End Sub

    ' A picture file of 32768 bytes, the most the window takes from a file, fills the eight parts
    ' of the row exactly and is stored whole.
    <Fact>
    Public Sub Picture_OfTheLargestSize_IsSaved()
        NewPerson()
        Dim file = PictureFile("t935big.png")
        Dim bytes = IO.File.ReadAllBytes(file)
        Array.Resize(bytes, 32768) ' zeros after the image's end
        IO.File.WriteAllBytes(file, bytes)
        ChoosePicture(file)
        Assert.Equal("32768 " & BitConverter.ToString(bytes).Replace("-", ""),
                     Sql("select PicFile_Len, concat(PicData_01, PicData_02, PicData_03, PicData_04, PicData_05, PicData_06, PicData_07, PicData_08) from stamm_picdata where StammNr=93501;"))
    End Sub

End Class
