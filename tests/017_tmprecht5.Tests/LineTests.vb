Imports Xunit
Imports L = els5line

' A temporary right made in temprechte reaches the lock through the line: els5line's own start for
' line 7 (behind its licence row, as in tests/004_els5line.Tests) with the door 77101 on the device
' stand-in; once the period has begun, the line's Check_StammTempRechteVon sets the right and
' queues a ZU row in OnlineCmd, and executing it writes the key to the lock.
Partial Public Class TempRechteTests

    <Fact>
    Public Sub ATemporaryRightReachesTheDeviceThroughTheLine()
        Dim port As Integer = devices.NetManager.Start({"0", "11:00077101"})
        Exec("update quadalin.Devices set TCP_HostAdresse='127.0.0.1', TCP_HostPort=" & port & " where DeviceNr=77101")
        Exec("update quadalin.Stamms set Gueltig_von=now() - interval 1 day, Gueltig_bis=now() + interval 9 day where StammNr=77101")
        Exec("delete from quadalin.OnlineCmd where DeviceNr=77101")
        Exec("delete from quadalin.Lines where LineNr=7")
        Exec("insert into quadalin.Lines (LineNr, Beschreibung) values (7, 'Line 7')")
        Try
            Dim f = NewRights()
            Period(f, Today.AddDays(1).AddHours(8), Today.AddDays(2).AddHours(17))
            f.cmdOk.PerformClick()
            Pump(300)
            Assert.Equal("ok", CStr(f.Tag))
            ' the period has begun
            Exec("update quadalin.Device_TempRechte set Gueltig_von=now() - interval 1 minute where DeviceNr=77101")

            L.AppDir = IO.Path.GetDirectoryName(GetType(L.onlineF).Assembly.Location) & "/"
            L.AppDir0 = L.AppDir
            L.ELS5_Inifile = L.AppDir & "els5.ini"
            L.LINE_Inifile = L.AppDir & "els5line.ini"
            L.xLineNr = 7
            Assert.True(L.LoadTextFile(L.AppDir & "els5line.lg", "UK", L.MAX_SZ))
            L.TBL_KOMMANDO = L.lg(21)
            L.DB_SERV = "els5db"
            L.DB_START = L.DB_SERV & ":els5"
            Assert.True(L.Start_els5db() AndAlso L.ConnectAsELSline(L.DB_CONNECTION))
            L.ELS_VERSION = True : L.XXX_ELS_DEVICES = True : L.MAX_LESER = 50
            Dim err As Boolean
            Assert.True(L.Get_DB_I8_VERSION(err) AndAlso L.Create_DalvoBex() AndAlso L.Create_DomCom5e())
            L.Read_Lines(True, err)
            Assert.True(L.Get_ThisLineNr() AndAlso L.Check_PSrvPortDb() AndAlso L.Check_IPAddr2() AndAlso L.Read_Devices(0, ""))
            L.Send_Status_Command(L.xDevice(1))

            L.Check_StammTempRechteVon()
            Assert.Equal("72", Value("Device_Rechte", "ZeitzonenNr", "where StammNr=77101 and DeviceNr=77101"))
            Dim lfd As String = Value("OnlineCmd", "LfdNr", "where DeviceNr=77101 and StammNr=77101 and Kommando='ZU' and LineNr=7")
            L.Execute_OnlineCmd(lfd, "", "ZU", 77101, 77101, "72")
            Assert.Equal("0", Value("OnlineCmd", "count(*)", "where LfdNr=" & lfd))
            Assert.Equal(New Byte() {1, 0, 7, &H71, 1, 72}, devices.NetManager.Find(&H11, &H77101).Keys.Last())
        Finally
            Exec("delete from quadalin.Device_TempRechte where DeviceNr=77101")
            Exec("update quadalin.Device_Rechte set ZeitzonenNr=71 where DeviceNr=77101")
        End Try
    End Sub

End Class
