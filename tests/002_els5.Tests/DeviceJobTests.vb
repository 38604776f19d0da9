Imports System.Windows.Forms
Imports Xunit

' The device jobs of els5 as its main window runs them, behind the licence (what a licensed
' admin login sets, no licence row), against the device stand-in on 127.0.0.1 (a lock, type 11,
' serial 00950001, device 95001 of line 0, and an ACM reader, type 32, serial 00950032, device
' 95004, and on ports of their own a control unit V10 (14), a control unit OEM (15) and a PTG ACM
' reader (3C), devices 95014-95016; numbers 95001-95099 are this file's own).
<Collection("els5")>
Public Class DeviceJobTests

    Private Shared Port As Integer
    Private Shared St As String

    Private Shared Started As Boolean
    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        LoginAsAdmin("D")
        ' the 14, 15 and 3C each on a port of its own, as on a line of its own: the scrambled frames
        ' of devices on one port differ only in their checksum (the last start gives the RF stick's port)
        Dim own() As Integer = {"14:00950014", "15:00950015", "3C:0095003C"}.Select(Function(x) devices.NetManager.Start({"0", x})).ToArray()
        Port = devices.NetManager.Start({"0", "11:00950001", "32:00950032"})
        Sql("delete from Devices where DeviceNr between 95001 and 95099;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis) values " &
            "(95001, '11', '00950001', '127.0.0.1', " & Port & ", 'Door 95001', 0, 1, 100, repeat('1', 16), repeat('1', 256))," &
            "(95004, '32', '00950032', '127.0.0.1', " & Port & ", 'Reader 95004', 0, 1, 100, repeat('1', 16), repeat('1', 256))," &
            "(95014, '14', '00950014', '127.0.0.1', " & own(0) & ", 'Control unit 95014', 0, 1, 100, repeat('1', 16), repeat('1', 256))," &
            "(95015, '15', '00950015', '127.0.0.1', " & own(1) & ", 'Control unit 95015', 0, 1, 100, repeat('1', 16), repeat('1', 256))," &
            "(95016, '3C', '0095003C', '127.0.0.1', " & own(2) & ", 'Reader 95016', 0, 1, 100, repeat('1', 16), repeat('1', 256));")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Device > Properties of lock 95001: act gets the dialog, which Esc then closes.
    Private Shared Sub Properties95001(act As Action(Of els5.deviceF))
        WithDialog("deviceF", Sub(f)
                                  act(CType(f, els5.deviceF))
                                  CType(f, els5.deviceF).cmdEsc.PerformClick()
                              End Sub,
                   Sub()
                       els5.ELS_5.SelectedKey = "ge11_95001"
                       DeviceProperties()
                   End Sub)
    End Sub

    ' Device > Properties (Handle_Devices 1, deviceF): the dialog shows the stored address and
    ' port; OK refuses an address that is no IP address and leaves the dialog open; the stored
    ' address stays.
    <Fact>
    Public Sub DeviceProperties_RefuseAMalformedAddress()
        StartEls5()
        Dim shown As String = "", shownIp As String = ""
        Properties95001(Sub(d)
                            shownIp = d.txtEdit(5).Text & ":" & d.txtEdit(6).Text
                            d.txtEdit(5).Text = "127.0.0"
                            d.cmdOk.PerformClick()
                            shown = CStr(d.Visible)
                        End Sub)
        Assert.Equal("127.0.0.1:" & Port, shownIp)
        Assert.Equal("True", shown)
        Assert.Equal("127.0.0.1", Sql("select TCP_HostAdresse from Devices where DeviceNr=95001;"))
    End Sub

    ' Device > Properties: OK with the name cleared refuses it and gives no OK result, so the
    ' dialog stays open with the user's input; the stored name stays.
    <Fact>
    Public Sub DeviceProperties_RefuseAnEmptyName()
        StartEls5()
        Dim name As String = Sql("select Beschreibung from Devices where DeviceNr=95001;"), result As String = ""
        Properties95001(Sub(d)
                            d.txtEdit(1).Text = ""
                            d.cmdOk.PerformClick()
                            result = d.DialogResult.ToString()
                        End Sub)
        Assert.Equal("None", result)
        Assert.Equal(name, Sql("select Beschreibung from Devices where DeviceNr=95001;"))
    End Sub

    ' Device > Read events (Handle_Devices 11, eventF; els5 reads the device itself when the
    ' licence has no line online option) at the lock where the key of a person with a right on it
    ' was shown (the lock keeps the key, as Write data leaves it; the person's history row as the
    ' person window writes it): the readout stores the access event in quadalin.Ereignisse with the
    ' person, and opens the history, which shows the person.
    <Fact>
    Public Sub ReadEvents_StoresThePersonOfTheKey()
        StartEls5()
        Sql("delete from Ereignisse where DeviceNr=95001; delete from stamms where StammNr=95003; delete from device_rechte where StammNr=95003; delete from stamm_history where StammNr=95003;" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, Vorname, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values (95003, '00', '00', '00950073', 'Person 95003', 'Paul', 0, '2000-01-01', '2099-12-31', 0);" &
            "insert into stamm_history values ('2000-01-01', '0000950073', null, 'Person 95003', 'Paul', 95003, '00', 0, 'ADMIN', 0);" &
            "insert into device_rechte (StammNr, DeviceNr, ZeitzonenNr) values (95003, 95001, 1);")
        Dim lock = devices.NetManager.Find(&H11, &H950001UI)
        lock.Keys.Add(New Byte() {0, 0, &H95, 0, &H73, 1})
        lock.Present(0, &H950073UI)
        els5.ELS_5.ELSLINE_ONLINE2 = False
        WithDialog("-", Nothing, Sub() els5.DEVICE1.Read_Events("95001"))
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal("128 95003 00950073", Sql("select concat(EreignisNr, ' ', StammNr, ' ', TransponderSNr) from Ereignisse where DeviceNr=95001;"))
        Dim h = els5.HISTORY1.historyFX(1)
        Try
            Assert.Contains("Person 95003", String.Join("|", h.lvHistory.ListItems.Cast(Of ListViewItem).SelectMany(Function(x) x.SubItems.Cast(Of ListViewItem.ListViewSubItem)).Select(Function(x) x.Text)))
        Finally
            h.Close()
        End Try
    End Sub

    ' Line > Properties (Handle_Lines 1, lineF): the dialog shows the stored line; a new name
    ' and COM port are saved with OK.
    <Fact>
    Public Sub LineProperties_AreSaved()
        StartEls5()
        Sql("delete from quadalin.Lines where LineNr=95; insert into quadalin.Lines (LineNr, Beschreibung, PC_Name, LX_S1) values (95, 'Line 95', 'els5srv95', 1);")
        Dim shown As String = ""
        WithDialog("lineF", Sub(f)
                                Dim l = CType(f, els5.lineF)
                                shown = l.txtEdit(1).Text & "/" & l.cbCOM(0).SelectedIndex
                                l.txtEdit(1).Text = "Line 95 hall"
                                l.cbCOM(0).SelectedIndex = 1
                                l.cmdOk.PerformClick()
                            End Sub,
                   Sub()
                       els5.ELS_5.SelectedKey = "li95_95"
                       els5.LINE1.Handle_Lines(Nothing, Nothing, 1)
                   End Sub)
        Assert.Equal("Line 95/0", shown)
        Assert.Equal("Line 95 hall 2", Sql("select concat(Beschreibung, ' ', LX_S1) from quadalin.Lines where LineNr=95;"))
    End Sub

    ' Device > Search (els5F's search, searchdeviceF, RF search with waitbroadcast2F): the
    ' broadcast of a lock of type 58 on the air reaches the stick, and the search finds the
    ' device stored under that type and serial number.
    <Fact>
    Public Sub DeviceSearch_FindsTheBroadcastingLock()
        StartEls5()
        Sql("delete from Devices where DeviceNr=95002 or (DeviceTyp='58' and DeviceSerienNr='00950058');" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, Beschreibung, LineNr, Status) values (95002, '58', '00950058', 'Door 95002', 0, 1);")
        Environment.SetEnvironmentVariable("ELS5_RF_STICK", "127.0.0.1:" & Port)
        els5.RFSTICK1.stkcom2 = Nothing     ' no stick opened yet, as after the start (RfStickTests closed its own)
        Dim search As els5.searchdeviceF = Nothing
        WithDialog("waitbroadcast2F", Sub(f)
                                          Dim res As UInteger
                                          els5.RFSTICK1.stkcom2.SendRawPacket({&H10, 4}, 2, res, False)
                                          Threading.Thread.Sleep(200)
                                          devices.RadioLink.Broadcast(RfStickTests.DevicePacket("58", "00950058"), &HFFFF)
                                      End Sub,
                   Sub() WithDialog("searchdeviceF", Sub(f)
                                                         search = CType(f, els5.searchdeviceF)
                                                         Post(f, Sub() search.cmdSearchRFDevice.PerformClick())
                                                     End Sub,
                                    Sub() els5.My.MyProject.Forms.els5F.mDomCom_Search.PerformClick()))
        Assert.True(search.DeviceSearchedByRFOrIR)
        Assert.Equal("ok", CStr(search.Tag))
    End Sub

    ' Device > Write data (Handle_Devices 10, progselF and progdevF; els5 writes the device itself
    ' when the licence has no line online option): the time zones and the keys of the persons
    ' with a right on the lock go to it, which keeps them (zone 31 and person 95001 are this
    ' test's own).
    <Fact>
    Public Sub WriteData_PutsTheTimeZonesAndKeysIntoTheLock()
        StartEls5()
        Sql("delete from zeitzonen where ZeitzonenNr=31;" &
            "insert into zeitzonen (ZeitzonenNr, Beschreibung, ZeitenString, MandantNr) values (31, 'Zone 31', '0600200000000000000000000600200000000000', 0);" &
            "delete from stamms where StammNr=95001; delete from device_rechte where StammNr=95001;" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values (95001, '00', '00', '00950077', 'Person 95001', 0, '2000-01-01', '2099-12-31', 0);" &
            "insert into device_rechte (StammNr, DeviceNr, ZeitzonenNr) values (95001, 95001, 31);")
        els5.ELS_5.ELSLINE_ONLINE2 = False
        WithDialog("progselF", Sub(f) Post(f, Sub() CType(f, els5.progselF).cmdOk.PerformClick()),
                   Sub() els5.DEVICE1.Execute_Progdev("95001", "11", "<Door 95001>"))
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.True(devices.NetManager.Find(&H11, &H950001UI).Zones.ContainsKey(31))
        Assert.Contains(devices.NetManager.Find(&H11, &H950001UI).Keys, Function(k) k.SequenceEqual(New Byte() {0, 0, &H95, 0, &H77, 31}))
    End Sub

    ' Device > Write data at a PRO lock of type 48 (Handle_Devices 10 passes the device itself,
    ' no selection list): the options dialog offers the holidays of the PRO locks, as it does
    ' when the lock is picked from the selection list.
    <Fact>
    Public Sub WriteData_OffersTheProLockHolidaysForAType48Lock()
        StartEls5()
        Dim shown As String = ""
        WithDialog("progselF", Sub(f)
                                   shown = CType(f, els5.progselF).chkSelect(2).Text
                                   CType(f, els5.progselF).cmdEsc.PerformClick()
                               End Sub,
                   Sub() els5.DEVICE1.Execute_Progdev("95048", "48", "<Lock 95048>"))
        Assert.Equal(els5.ELS_5.LG(335) & "/" & els5.ELS_5.LG(1224), shown)
    End Sub

    ' Write data, then Read events, at an ACM reader (32): the reader keeps the key of the person
    ' with a right on it; of that key and an unknown one shown there, the readout (10-byte records)
    ' stores the access with the person and the denied event without one.
    <Fact>
    Public Sub AcmReader_KeepsTheKeyAndGivesItsEvents()
        StartEls5()
        Sql("delete from Ereignisse where DeviceNr=95004; delete from stamms where StammNr=95004; delete from device_rechte where StammNr=95004;" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values (95004, '00', '00', '00950074', 'Person 95004', 0, '2000-01-01', '2099-12-31', 0);" &
            "insert into device_rechte (StammNr, DeviceNr, ZeitzonenNr) values (95004, 95004, 1);")
        els5.ELS_5.ELSLINE_ONLINE2 = False
        WithDialog("progselF", Sub(f) Post(f, Sub() CType(f, els5.progselF).cmdOk.PerformClick()),
                   Sub() els5.DEVICE1.Execute_Progdev("95004", "32", "<Reader 95004>"))
        Dim reader = devices.NetManager.Find(&H32, &H950032UI)
        Assert.Contains(reader.Keys, Function(k) k.Take(5).SequenceEqual(New Byte() {0, 0, &H95, 0, &H74}))
        reader.Present(0, &H950074UI)
        reader.Present(0, &H950099UI)
        WithDialog("-", Nothing, Sub() els5.DEVICE1.Read_Events("95004"))
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal("128 95004 00950074|147 0 00950099", Sql("select concat(EreignisNr, ' ', StammNr, ' ', TransponderSNr) from Ereignisse where DeviceNr=95004 order by EreignisNr;").Replace(vbLf, "|"))
    End Sub

    ' Write data, then Read events, at a control unit V10 (14), a control unit OEM (15) and a PTG ACM reader (3C, PTG cards:
    ' key type 02, serial 0000 and the card number): each keeps the keys of the two persons with a
    ' right on it; of those keys and an unknown one shown there, the readout (10-byte records)
    ' stores the accesses (on the 14 as 132) with the persons and the denied event without.
    <Fact>
    Public Sub ControlUnitsAndPtgReader_KeepTheKeysAndGiveTheirEvents()
        StartEls5()
        Sql("delete from Ereignisse where DeviceNr in (95014, 95015, 95016); delete from stamms where StammNr between 95012 and 95017; delete from device_rechte where StammNr between 95012 and 95017;" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values (95012, '00', '00', '00950083', 'Person 95012', 0, '2000-01-01', '2099-12-31', 0), (95013, '00', '00', '00950084', 'Person 95013', 0, '2000-01-01', '2099-12-31', 0), (95014, '00', '00', '00950081', 'Person 95014', 0, '2000-01-01', '2099-12-31', 0), " &
            "(95015, '00', '00', '00950082', 'Person 95015', 0, '2000-01-01', '2099-12-31', 0), (95016, '00', '02', '00000016', 'Person 95016', 0, '2000-01-01', '2099-12-31', 0), (95017, '00', '02', '00000017', 'Person 95017', 0, '2000-01-01', '2099-12-31', 0);" &
            "insert into device_rechte (StammNr, DeviceNr, ZeitzonenNr) values (95012, 95014, 1), (95013, 95014, 1), (95014, 95015, 1), (95015, 95015, 1), (95016, 95016, 1), (95017, 95016, 1);")
        Dim found As New List(Of String)
        For Each d In {"14 95014 00950014 0 00950083 00950084", "15 95015 00950015 0 00950081 00950082", "3C 95016 0095003C 2 00000016 00000017"}
            Dim p = d.Split(" "c)
            els5.ELS_5.ELSLINE_ONLINE2 = False
            WithDialog("progselF", Sub(f) Post(f, Sub() CType(f, els5.progselF).cmdOk.PerformClick()),
                       Sub() els5.DEVICE1.Execute_Progdev(p(1), p(0), "<" & p(1) & ">"))
            Dim dev = devices.NetManager.Find(Convert.ToByte(p(0), 16), Convert.ToUInt32(p(2), 16))
            For Each k In {p(4), p(5), "00000099"}
                dev.Present(CByte(p(3)), Convert.ToUInt32(k, 16))
            Next
            WithDialog("-", Nothing, Sub() els5.DEVICE1.Read_Events(p(1)))
            els5.ELS_5.ELSLINE_ONLINE2 = True
            found.Add(Sql("select concat(EreignisNr, ' ', StammNr, ' ', TransponderSNr) from Ereignisse where DeviceNr=" & p(1) & " order by EreignisNr, TransponderSNr;").Replace(vbLf, "|"))
        Next
        Assert.Equal({"132 95012 00950083|132 95013 00950084|147 0 00000099", "128 95014 00950081|128 95015 00950082|147 0 00000099", "128 95016 00000016|128 95017 00000017|147 0 00000099"}, found)
    End Sub

End Class
