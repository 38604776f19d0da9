Imports System.Windows.Forms
Imports Xunit

' The handheld jobs of els5 on the handhelds HandheldProgTests and HandheldEventTests leave: a P400
' (04) of older firmware, the P700 (06) and the P900 (08), from els5's main window behind the
' licence, against the device stand-in on COM19 (/dev/ttyS18). Handheld nr (e.g. 96810), its
' serial 00<nr>0, device nr + 1 (serial 00<nr>1), person nr + 5 (key 00<nr>5): numbers
' 96800-96899 are this file's own.
<Collection("els5")>
Public Class HandheldOldTests
    Implements IClassFixture(Of SerialLine)

    ' COM19 (/dev/ttyS18): one end of a pty pair whose other end the stand-in serves.
    Public Class SerialLine
        Inherits PtyPair
        Public Sub New()
            MyBase.New("/dev/ttyS18", "/tmp/hhold-ttyS18")
            devices.NetManager.Start({"0", "04:00968100", "11:00968101", "06:00968200", "14:00968201", "08:00968300", "11:00968301",
                                      "04:00968400", "11:00968401", "04:00968500", "11:00968501", "08:00968600", "11:00968601", "08:00968700", "11:00968701",
                                      "06:00968800", "14:00968801", "08:00968900", "11:00968901", "04:00968000", "11:00968001", "/tmp/hhold-ttyS18"})
        End Sub
    End Class

    ' Handheld nr (type t, firmware version) and device nr + 1 (type dt, assigned to it if
    ' assigned) in the database; the stand-in's handheld.
    Private Shared Function Handheld(nr As Integer, t As String, dt As String, version As Byte, assigned As Boolean) As devices.Device
        LoginAsAdmin("X")
        Sql($"delete from Devices where DeviceNr between {nr} and {nr + 9} or DeviceSerienNr='00{nr}1'; delete from Device_Zuordnung where HandheldNr={nr}; delete from HandheldCmd where HandheldNr={nr};" &
            $"delete from Ereignisse where DeviceNr between {nr} and {nr + 9}; delete from stamms where StammNr={nr + 5}; delete from device_rechte where StammNr={nr + 5};" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            $"({nr}, '{t}', '00{nr}0', 'Handheld {nr}', 0, 1, 100, repeat('1', 16), repeat('1', 256));" &
            If(assigned, "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            $"({nr + 1}, '{dt}', '00{nr}1', 'Door {nr + 1}', 0, 1, 100, repeat('1', 16), repeat('1', 256));" &
            $"insert into Device_Zuordnung (HandheldNr, DeviceNr) values ({nr}, {nr + 1});" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values " &
            $"({nr + 5}, '00', '00', '00{nr}5', 'Person {nr + 5}', 0, '2000-01-01', '2099-12-31', 0); insert into device_rechte (StammNr, DeviceNr, ZeitzonenNr) values ({nr + 5}, {nr + 1}, 1);", ""))
        Dim hh = devices.NetManager.Find(Convert.ToByte(t, 16), Convert.ToUInt32($"00{nr}0", 16))
        hh.Version = version
        els5.DOMCOM1.xxCOM(1) = 19
        Return hh
    End Function

    ' The devices' key of device nr + 1 in the stand-in: "type-serial".
    Private Shared Function Key(nr As Integer, dt As String) As String
        Return dt & "-" & String.Join("-", Enumerable.Range(0, 4).Select(Function(i) $"00{nr}1".Substring(2 * i, 2)))
    End Function

    ' Config > Devices > programming devices, the handheld nr (type t) picked, then item (Edit >
    ' Write data or Read events) with every device offered taken: what the window then shows, the
    ' lock's line of the result list (handheldF) or the history (historyF).
    Friend Shared Function Run(nr As Integer, t As String, item As Func(Of els5.els5F, ToolStripMenuItem)) As String
        Dim m = els5.My.MyProject.Forms.els5F
        m.Show()
        els5.ELS_5.ELSLINE_ONLINE2 = False
        Dim shown As String = "", picked, chosen As Boolean, earlier = Application.OpenForms.OfType(Of els5.historyF).ToList()
        Try
            m.mConfig_Device.PerformClick()
            WaitFor(Function() m.tv1.FindNode("tvlv-geraet_HX") IsNot Nothing)
            WaitFor(Function()
                        m.tv1.NodeSelect(m.tv1.FindNode("tvlv-geraet_HX"))
                        m.tv1.DoClick()
                        Dim li = m.lv1.ListItems($"tvlv-geraet_HX_{t}_{nr}")
                        ' View > Refresh, once the lists hold another test's devices
                        If li Is Nothing OrElse m.lv2.ListItems($"D-{t}-{nr}") Is Nothing Then m.mView_Refresh.PerformClick() : Return False
                        m.lv1.SelectedItems.Clear() : m.lv2.SelectedItems.Clear()
                        m.lv2.ListItems($"D-{t}-{nr}").Focused = True
                        li.Selected = True : li.Focused = True
                        m.lv1.DoClick(True)
                        Return item(m).Available AndAlso m.lv2.SelectedItem?.Name = $"D-{t}-{nr}"
                    End Function)
            Using tm As New Timer With {.Interval = 300}
                AddHandler tm.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            If Not f.Visible Then Continue For
                                            If f.GetType().Name.Contains("MessageBox") Then
                                                f.DialogResult = BoxAnswer(f)
                                            ElseIf TypeOf f Is els5.progselF AndAlso Not picked Then
                                                picked = True
                                                Post(f, Sub() CType(f, els5.progselF).cmdOk.PerformClick())
                                            ElseIf TypeOf f Is els5.lvselF AndAlso Not chosen Then
                                                Dim l = CType(f, els5.lvselF)
                                                chosen = True
                                                Post(f, Sub()
                                                                  l.cmdSetAll.PerformClick()
                                                                  l.cmdOk.PerformClick()
                                                              End Sub)
                                            ElseIf TypeOf f Is els5.handheldF Then
                                                Dim h = CType(f, els5.handheldF)
                                                shown = String.Join("|", h.lv1.ListItems(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(4).Select(Function(x) x.Text))
                                                h.cmdEsc.PerformClick()
                                            ElseIf TypeOf f Is els5.historyF AndAlso shown = "" AndAlso Not earlier.Contains(f) Then
                                                shown = String.Join("|", CType(f, els5.historyF).lvHistory.Items.Cast(Of ListViewItem).SelectMany(Function(x) x.SubItems.Cast(Of ListViewItem.ListViewSubItem)).Select(Function(x) x.Text))
                                                If shown <> "" Then f.Close()
                                            End If
                                        Next
                                    End Sub
                tm.Start()
                Assert.True(item(m).Available)
                item(m).PerformClick()
                WaitFor(Function() shown <> "" AndAlso Not m.Timer1.Enabled AndAlso m.MousePointer = 0)
            End Using
        Finally
            els5.ELS_5.ELSLINE_ONLINE2 = True
        End Try
        Return shown
    End Function

    ' Handheld nr (type t, firmware version) was carried to device nr + 1 (type dt), which logged
    ' key 00<nr>5: Read events; the key lands in the database and the history shows the device.
    Private Shared Sub ReadEvents(nr As Integer, t As String, dt As String, version As Byte)
        Dim hh = Handheld(nr, t, dt, version, True)
        hh.Carried("S " & Key(nr, dt)) = Text.Encoding.ASCII.GetBytes("DOOR")
        devices.NetManager.Find(Convert.ToByte(dt, 16), Convert.ToUInt32($"00{nr}1", 16)).Present(1, Convert.ToUInt32($"00{nr}5", 16))
        Assert.Contains(dt & ".00" & CStr(nr) & "1", Run(nr, t, Function(m) m.mEdit_ReadEvents))
        Assert.Equal($"00{nr}5", Sql($"select TransponderSNr from Ereignisse where DeviceNr={nr + 1};"))
    End Sub

    ' A P400 before firmware 2.8 lists the devices it keeps with B8 (not O8), which are read with J
    ' and I; its version is stored.
    <Fact>
    Public Sub ReadEvents_P400Before28_ListsItsDevicesWithB8()
        ReadEvents(96810, "04", "11", &H27)
        Assert.Equal("27", Sql("select DX_S3 from Devices where DeviceNr=96810;"))
    End Sub

    ' A P700 (06) lists its type 14 devices with B8 and hands their events over with I (a 10-byte
    ' header, 10-byte records), without asking its version.
    <Fact>
    Public Sub ReadEvents_P700_ListsItsType14DevicesWithB8()
        ReadEvents(96820, "06", "14", &H30)
    End Sub

    ' A P900 (08) lists its devices with O8 in blocks and hands their events over with I in blocks
    ' of 10-byte records.
    <Fact>
    Public Sub ReadEvents_P900_ReadsEventBlocks()
        ReadEvents(96830, "08", "11", &H53)
        Assert.Equal("53", Sql("select DX_S3 from Devices where DeviceNr=96830;"))
    End Sub

    ' Handheld nr (type t, firmware version) keeps lock nr + 1, which the database does not know;
    ' Edit on the handheld (deviceF), its handheld tab, Get devices (cmdGetDevices), the lock taken
    ' on (msgbox4F: Yes): the lock as the question names it, and its type and description in the
    ' database.
    Private Shared Function GetDevices(nr As Integer, t As String, version As Byte) As String
        Dim hh = Handheld(nr, t, "11", version, False)
        hh.Carried("S " & Key(nr, "11")) = Text.Encoding.ASCII.GetBytes("DOOR " & CStr(nr + 1))
        Dim asked As String = ""
        ReaderConfigTests.Run(nr, t, Function(d) d.cmdGetDevices, "msgbox4F", Sub(f)
                                                                                  asked = els5.ELS5_FCT.MsgInfo.txt
                                                                                  CType(f, els5.msgbox4F).cmdYes.PerformClick()
                                                                              End Sub)
        Return asked & " / " & Sql($"select concat(DeviceTyp, ' ', Beschreibung) from Devices where DeviceSerienNr='00{nr}1'; delete from Devices where DeviceSerienNr='00{nr}1';")
    End Function

    ' A P400 before firmware 3.0 lists the devices it keeps with B8 (5-byte records).
    <Fact>
    Public Sub GetDevices_P400Before30_ListsWithB8()
        Assert.Matches("(?s)11\.00968401\s.* / 11 11\.00968401$", GetDevices(96840, "04", &H29))
    End Sub

    ' From firmware 3.0 on, a P400 lists them with P8X (6-byte records).
    <Fact>
    Public Sub GetDevices_P400_ListsWithP8X()
        Assert.Matches("(?s)11\.00968501\s.* / 11 11\.00968501$", GetDevices(96850, "04", &H30))
    End Sub

    ' A P900 before firmware 4.4 lists them with A8 (65-byte records with the description).
    <Fact>
    Public Sub GetDevices_P900Before44_ListsWithA8()
        Assert.Matches("(?s)11\.00968601 <DOOR 96861>.* / 11 DOOR 96861$", GetDevices(96860, "08", &H43))
    End Sub

    ' From firmware 4.4 on, a P900 lists them with 7 (75-byte records).
    <Fact>
    Public Sub GetDevices_P900_ListsWith7()
        Assert.Matches("(?s)11\.00968701 <DOOR 96871>.* / 11 DOOR 96871$", GetDevices(96870, "08", &H53))
    End Sub

    ' A P400 before firmware 2.8 takes all devices assigned to it, without the choice of them.
    <Fact>
    Public Sub WriteData_P400Before28_TakesAllItsDevices()
        Dim hh = Handheld(96800, "04", "11", &H27, True)
        Assert.Equal("Door 96801|96801||x", Run(96800, "04", Function(m) m.mEdit_WriteData))
        Assert.Equal({0, 0, &H96, &H80, &H5, 1}, hh.Carried("F " & Key(96800, "11")).Take(6).Select(Function(b) CInt(b)))
    End Sub

    ' A P700 (06), whose version is not asked: Write data relays the person's key to the handheld
    ' for the lock, and the result list shows the lock.
    <Fact>
    Public Sub WriteData_P700_RelaysTheLocksData()
        Dim hh = Handheld(96880, "06", "14", &H30, True)
        Assert.Equal("Door 96881|96881||x", Run(96880, "06", Function(m) m.mEdit_WriteData))
        Assert.Equal({0, 0, &H96, &H88, &H5, 1}, hh.Carried("F " & Key(96880, "14")).Take(6).Select(Function(b) CInt(b)))
    End Sub

    ' A P900 (08) of firmware 5.5 also takes its system data (O) and the holidays (P8), and the keys
    ' with D8.
    <Fact>
    Public Sub WriteData_P900_AlsoTakesItsSystemData()
        Dim hh = Handheld(96890, "08", "11", &H55, True)
        Assert.Equal("Door 96891|96891||x", Run(96890, "08", Function(m) m.mEdit_WriteData))
        Assert.Equal({0, 0, &H96, &H89, &H5, 1}, hh.Carried("F " & Key(96890, "11")).Take(6).Select(Function(b) CInt(b)))
        Assert.Equal(32, hh.Conf(Asc("O"c)).Length)
        Assert.Equal("55", Sql("select DX_S3 from Devices where DeviceNr=96890;"))
    End Sub

End Class
