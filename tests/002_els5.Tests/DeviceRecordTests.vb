Imports System.Windows.Forms
Imports Xunit

' The device record jobs as a user runs them from els5's main window (Config > devices, then Edit >
' New/Edit/Delete and the dialogs of deviceF), logged in as admin with the rights a licensed admin
' login gives (no licence row is made). Serial numbers 00951xxx and devices 95101-95199 are this
' file's own; New takes the next free number, which lies above every other file's.
<Collection("els5")>
Public Class DeviceRecordTests

    Private Shared Started As Boolean
    Private Shared ReadOnly Errors As New List(Of String)
    Private Shared ReadOnly Boxes As New List(Of String)

    Private Shared Function Main() As els5.els5F
        If Not Started Then
            Started = True
            AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception.ToString())
            LoginAsAdmin("R")
            els5.My.MyProject.Forms.els5F.Show()
            Application.DoEvents()
        End If
        Return els5.My.MyProject.Forms.els5F
    End Function

    ' Runs start while each window that shows gets once what answer gives for it (run after the
    ' tick, a dialog it opens has its own loop; Nothing: not yet); message boxes are kept and
    ' confirmed (Yes/OK). An exception that reaches WinForms fails the test.
    Private Shared Sub Run(start As Action, answer As Func(Of Form, Action), Optional seconds As Integer = 6)
        Errors.Clear() : Boxes.Clear()
        Dim done As New HashSet(Of Form)
        Dim tick = Sub(s As Object, e As EventArgs)
                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                           If Not f.Visible OrElse TypeOf f Is els5.els5F OrElse done.Contains(f) Then Continue For
                           If f.GetType().Name.Contains("MessageBox") Then
                               Boxes.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                               f.DialogResult = BoxAnswer(f)
                               Continue For
                           End If
                           Dim act = answer(f)
                           If act IsNot Nothing Then done.Add(f) : Post(f, act)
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

    Private Shared Function Dev(serial As String, column As String) As String
        Return Sql("select " & column & " from Devices where DeviceTyp='11' and DeviceSerienNr='" & serial & "';")
    End Function

    ' The events of deviceF's event list (lstSpEreig) that are not ticked, by number.
    Private Shared Function UntickedEvents(d As els5.deviceF) As String
        Return String.Join(" ", Enumerable.Range(0, d.lstSpEreig.Items.Count).Where(Function(i) Not d.lstSpEreig.GetItemChecked(i)).Select(Function(i) Microsoft.VisualBasic.Compatibility.VB6.GetItemData(d.lstSpEreig, i) And 255))
    End Function

    ' Config > devices, Edit > New: the type (lock, 11, a row db/schema.sql ships) is picked, the
    ' serial number entered (geraetenrF) and the name given (deviceF, whose event list shows every
    ' event ticked); the new lock shows in the list and the database, with a five-digit number that
    ' DeviceNrX keeps as the last one handed out, and every event logged. Edit > Edit, with the
    ' access event (128) stored off, shows that one unticked, renames the lock and keeps it off;
    ' Edit > Delete, confirmed, removes it from both.
    <Fact>
    Public Sub NewEditDelete_TheDeviceRecord()
        Dim m = Main()
        Dim events As String = Nothing, unticked As String = Nothing
        Sql("delete from Devices where DeviceTyp='11' and DeviceSerienNr='00951001';")
        m.mConfig_Device.PerformClick()
        Application.DoEvents()
        Run(AddressOf m.mEdit_EditMode_New.PerformClick,
            Function(f)
                Select Case True
                    Case TypeOf f Is els5.selectF
                        Dim s = CType(f, els5.selectF)
                        Return Sub()
                                   For Each it As ListViewItem In s.lvSelect.Items
                                       it.Selected = it.SubItems(1).Text = "11"
                                   Next
                                   If s.lvSelect.SelectedItems.Count = 0 Then s.cmdEsc.PerformClick() Else s.cmdOK.PerformClick()
                               End Sub
                    Case TypeOf f Is els5.geraetenrF AndAlso CType(f, els5.geraetenrF).cbDeviceTyp.SelectedIndex >= 0
                        Dim g = CType(f, els5.geraetenrF)
                        Return Sub()
                                   g.txtDeviceSNr.Text = "00951001"
                                   g.cmdOK.PerformClick()
                               End Sub
                    Case TypeOf f Is els5.deviceF
                        Dim d = CType(f, els5.deviceF)
                        Return Sub()
                                   events = CStr(d.lstSpEreig.Items.Count) : unticked = UntickedEvents(d)
                                   d.txtEdit(1).Text = "Door 95101"
                                   d.cmdOk.PerformClick()
                               End Sub
                End Select
                Return Nothing
            End Function)
        Assert.Equal("Door 95101", Dev("00951001", "Beschreibung"))
        Assert.Matches("^[1-9][0-9]{4}$", Dev("00951001", "DeviceNr"))
        Assert.Equal(Sql("select DeviceNr from DeviceNrX;"), Dev("00951001", "DeviceNr"))
        Assert.Equal("Door 95101", m.lv2.SelectedItems.Cast(Of ListViewItem).Single().Text)
        Assert.NotEqual("0", events)
        Assert.Equal("", unticked)
        Assert.Equal(New String("1"c, 256), Dev("00951001", "SP_Ereignis"))

        Sql("update Devices set SP_Ereignis=concat(repeat('1', 128), '0', repeat('1', 127)) where DeviceTyp='11' and DeviceSerienNr='00951001';")
        Run(AddressOf m.mEdit_EditMode_Edit.PerformClick,
            Function(f) If(TypeOf f Is els5.deviceF, Sub()
                                                        unticked = UntickedEvents(CType(f, els5.deviceF))
                                                        CType(f, els5.deviceF).txtEdit(1).Text = "Door 95101 hall"
                                                        CType(f, els5.deviceF).cmdOk.PerformClick()
                                                    End Sub, Nothing))
        Assert.Equal("Door 95101 hall", Dev("00951001", "Beschreibung"))
        Assert.Equal("Door 95101 hall", m.lv2.SelectedItems.Cast(Of ListViewItem).Single().Text)
        Assert.Equal("128", unticked)
        Assert.Equal(New String("1"c, 128) & "0" & New String("1"c, 127), Dev("00951001", "SP_Ereignis"))

        Run(AddressOf m.mEdit_EditMode_Delete.PerformClick, Function(f) Nothing)
        Assert.Equal("", Dev("00951001", "DeviceNr"))
        Assert.DoesNotContain(m.lv2.Items.Cast(Of ListViewItem), Function(i) i.Text.StartsWith("Door 95101"))
    End Sub

    ' With the licence's area option (the tree's area branch, as the start adds it): Config > areas
    ' selects the area root, where Edit > New opens the area record (deviceF, type FF) on calendar 0, the one an area gets
    ' (db/schema.sql ships it); OK stores the area, which shows in the list.
    <Fact>
    Public Sub NewArea_AtTheAreaRoot_IsStored()
        Dim m = Main()
        Sql("delete from Devices where DeviceTyp='FF' and Beschreibung='Area 95103';")
        els5.ELS_5.USE_AREA_ZUO = True
        els5.TVLV_FCT.clsArea.Class_Init(m.tv1.FindNode("tvlv-root"), "Areas")
        Try
            m.mConfig_Area.PerformClick()
            Application.DoEvents()
            Run(AddressOf m.mEdit_EditMode_New.PerformClick,
                Function(f) If(TypeOf f Is els5.deviceF, Sub()
                                                            CType(f, els5.deviceF).txtEdit(1).Text = "Area 95103"
                                                            CType(f, els5.deviceF).cmdOk.PerformClick()
                                                        End Sub, Nothing))
            Assert.Equal("0", Sql("select FTagKalenderNr from Devices where DeviceTyp='FF' and Beschreibung='Area 95103';"))
            Assert.Contains(m.lv2.Items.Cast(Of ListViewItem), Function(i) i.Text = "Area 95103")
        Finally
            els5.ELS_5.USE_AREA_ZUO = False
            m.tv1.FindNode("tvlv-area").Remove()
        End Try
    End Sub

    ' Device > Properties (Handle_Devices 1) on an ACM terminal (type 2F, a PRO device): deviceF reads its IO settings from
    ' Device_OtherData (DXOD_S1/DXOD_S2) and opens without a database error; Cancel closes it.
    <Fact>
    Public Sub EditProDevice_ReadsItsIOSettings()
        Dim m = Main()
        Sql("delete from Devices where DeviceNr=95102; delete from Device_OtherData where DeviceNr=95102;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values (95102, '2F', '00951002', 'Door 95102', 0, 1, 100, repeat('1', 16), repeat('1', 256));" &
            "insert into Device_OtherData (DeviceNr, LeserIdx, DXOD_S1, DXOD_S2) values (95102, 200, '1', '12');")
        Dim shown = False
        els5.ELS_5.SelectedKey = "ge2F_95102"
        Run(Sub() DeviceProperties(),
            Function(f) If(TypeOf f Is els5.deviceF, Sub()
                                                        shown = True
                                                        CType(f, els5.deviceF).cmdEsc.PerformClick()
                                                    End Sub, Nothing))
        Assert.True(shown)
        Assert.Empty(Boxes)
    End Sub

    ' The area design with every device family's licence, the PRO intelligent mode and the Butler
    ' reader licence (the area and handheld roots added as the start adds them): Edit > New in an
    ' area offers the ELS AccessManager (26) and the Pro cylinder (47), which only the device type
    ' names read at the start let in, and all its types, past 20 (62 and 71 last), and at the
    ' handheld root the Butler reader at its control unit by their names. Area 95190 is this file's.
    ' The licence counts the readers a New may add (MAX_LESER): one for 100, as the other tests'
    ' devices stay in the database.
    <Fact>
    Public Sub NewInAnAreaAndAtTheHandheldRoot_OffersTheTypesByTheirNames()
        Dim m = Main(), offered As New List(Of String), name = Function(t As String) Sql("select Beschreibung from device_typen where DeviceTyp='" & t & "';")
        Sql("delete from Devices where DeviceNr=95190; insert into Devices (DeviceNr, DeviceTyp, Beschreibung, LineNr, Status) values (95190, 'FF', 'Area 95190', 0, 1);")
        Dim NewAt = Sub(node As String)
                        WaitFor(Function()
                                    m.tv1.FindNode("tvlv-area").Expand()
                                    m.tv1.NodeSelect(m.tv1.FindNode(node))
                                    m.tv1.DoClick()
                                    Return m.tv1.SelectedNode?.Name = node AndAlso m.MousePointer = 0
                                End Function)
                        offered.Clear()
                        Run(AddressOf m.mEdit_EditMode_New.PerformClick,
                            Function(f) If(TypeOf f Is els5.selectF, Sub()
                                                                          Dim s = CType(f, els5.selectF)
                                                                          offered.AddRange(s.lvSelect.Items.Cast(Of ListViewItem).Select(Function(i) i.Name & "=" & i.Text))
                                                                          s.cmdEsc.PerformClick()
                                                                      End Sub, Nothing))
                    End Sub
        Dim maxLeser = els5.ELS_5.MAX_LESER, area = els5.ELS_5.USE_AREA_ZUO, acm = els5.ELS_5.XXX_ACM_DEVICES, pro = els5.ELS_5.XXX_PRO_DEVICES, but = els5.ELS_5.XXX_BUT_LESER
        Dim families = {els5.ELS_5.XXX_ELS_DEVICES, els5.ELS_5.XXX_V10_DEVICES, els5.ELS_5.XXX_OEM_DEVICES, els5.ELS_5.XXX_BUT_DEVICES, els5.ELS_5.XXX_PTG_DEVICES, els5.ELS_5.PRO_TRSMODE_INTELLIGENT}
        els5.ELS_5.MAX_LESER = 100 : els5.ELS_5.USE_AREA_ZUO = True : els5.ELS_5.XXX_ACM_DEVICES = True : els5.ELS_5.XXX_PRO_DEVICES = True : els5.ELS_5.XXX_BUT_LESER = True
        els5.ELS_5.XXX_ELS_DEVICES = True : els5.ELS_5.XXX_V10_DEVICES = True : els5.ELS_5.XXX_OEM_DEVICES = True : els5.ELS_5.XXX_BUT_DEVICES = True : els5.ELS_5.XXX_PTG_DEVICES = True : els5.ELS_5.PRO_TRSMODE_INTELLIGENT = True
        els5.TVLV_FCT.clsArea.Class_Init(m.tv1.FindNode("tvlv-root"), "Areas")
        els5.TVLV_FCT.clsHheld.Class_Init(m.tv1.FindNode("tvlv-root"), "Handhelds")
        Try
            NewAt("tvlv-area_FF_95190")
            Assert.Contains(offered, Function(o) o.StartsWith("gtyp-26="))
            Assert.Contains("gtyp-47=" & name("47"), offered)
            Assert.Contains("gtyp-62=" & name("62"), offered) : Assert.Contains("gtyp-71=" & name("71"), offered)
            NewAt("tvlv-hheld")
            Assert.Contains("gtyp-0E16=" & name("0E") & " -> " & name("16"), offered)
        Finally
            els5.ELS_5.MAX_LESER = maxLeser : els5.ELS_5.USE_AREA_ZUO = area : els5.ELS_5.XXX_ACM_DEVICES = acm : els5.ELS_5.XXX_PRO_DEVICES = pro : els5.ELS_5.XXX_BUT_LESER = but
            els5.ELS_5.XXX_ELS_DEVICES = families(0) : els5.ELS_5.XXX_V10_DEVICES = families(1) : els5.ELS_5.XXX_OEM_DEVICES = families(2) : els5.ELS_5.XXX_BUT_DEVICES = families(3) : els5.ELS_5.XXX_PTG_DEVICES = families(4) : els5.ELS_5.PRO_TRSMODE_INTELLIGENT = families(5)
            m.tv1.FindNode("tvlv-area").Remove() : m.tv1.FindNode("tvlv-hheld").Remove()
        End Try
    End Sub

End Class
