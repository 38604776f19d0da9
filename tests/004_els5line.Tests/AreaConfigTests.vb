Imports System.Windows.Forms
Imports Xunit
Imports els5line

Partial Public Class LineTests

    ' /AREACONFIG: what MainInit sets for it (DoAreaConfig, the window's title), then areaconfigF
    ' as the start makes it the main form. Its login (loginF) is answered as its Login does for the
    ' README's ADMIN behind the licence row (Get_ELS_Config): the user's connection and DBA check.
    ' Area 1 gets lock 90401 as in reader and lock 90402 as out reader; OK saves them in
    ' els5line.ini (put back after) and journals the change, read back once its Close has closed
    ' the window; job runs between OK and Close.
    Private Sub AreaConfig(ByVal hall As String, ByVal job As Action(Of areaconfigF))
        Dim ini As String = IO.File.ReadAllText(LINE_Inifile)
        Dim title As String = AppTitle
        Exec("delete from quadalin.Journal where Vorgang like '%" & hall & "'")
        DoAreaConfig = True
        AppTitle = Format2(lg(180), lg(198)) & " - LINE" & xLineNr
        Dim f As areaconfigF = Global.els5line.My.MyProject.Forms.areaconfigF
        Try
            Using t As New Timer With {.Interval = 200}
                AddHandler t.Tick, Sub()
                                       Dim l As loginF = Application.OpenForms.OfType(Of loginF)().FirstOrDefault()
                                       If l Is Nothing OrElse Not l.Visible Then Return
                                       t.Stop()
                                       UserConnName = "ADMIN" & using1I("LineCon#", xLineNr)
                                       Dim ignored As Boolean
                                       If ConnectAsUser("ADMIN", "els5admin", 0, ignored) AndAlso Get_User_DBAauth("ADMIN") Then l.DialogResult = DialogResult.OK
                                   End Sub
                t.Start()
                f.Show()
            End Using
            Assert.True(f.Visible)
            f.txtXXDesc.Text = "Plant 90400"
            f.txtDesc.Text = hall
            f.txtTime.Text = "01:30"
            f.lv3.ListItems("DSNR-90401").Selected = True
            f.lv3.DoClick(False)
            f.cmdDevZuo(0).PerformClick()
            f.lv3.ListItems("DSNR-90402").Selected = True
            f.lv3.DoClick(False)
            f.cmdDevZuo(2).PerformClick()
            f.cmdOk.PerformClick()
            job(f)
            f.cmdEsc.PerformClick()
            Assert.True(f.IsDisposed)
        Finally
            If Not f.IsDisposed Then f.Close()
            DoAreaConfig = False
            AppTitle = title
            IO.File.WriteAllText(LINE_Inifile, ini)
            Assert.True(ConnectAsELSline(DB_CONNECTION))
            Read_Devices(0, "")
        End Try
        Assert.Equal(1, Count("quadalin.Journal", "where Bediener='ADMIN' and SQL_Aktion='U' and Vorgang like '%" & hall & "'"))
    End Sub

    <Fact>
    Public Sub AreaConfigSavesAnArea()
        AreaConfig("Hall 90400", Sub(f)
                                     Assert.Equal("Hall 90400", SearchIniString(LINE_Inifile, "AREA_01", "AreaDescription", ""))
                                     Assert.Equal("90401", SearchIniString(LINE_Inifile, "AREA_01", "InDeviceID", ""))
                                     Assert.Equal("90402", SearchIniString(LINE_Inifile, "AREA_01", "OutDeviceID", ""))
                                     Assert.Equal("0130", SearchIniString(LINE_Inifile, "AREA_01", "TimeDuration", ""))
                                 End Sub)
    End Sub

    ' A person is inside area 1 when its stay time goes from 01:30 to 02:15 (and its name to
    ' Annex 90412): the person's limit becomes 135 minutes, as the line reads the saved time.
    <Fact>
    Public Sub AChangedStayTimeGivesThePersonsInsideItsMinutes()
        Exec("delete from quadalin.Stamm_OtherData where StammNr=90412")
        Try
            AreaConfig("Hall 90412", Sub(f)
                                         Exec("insert into quadalin.Stamm_OtherData (StammNr, STOD_I1, STOD_I2, STOD_T1, STOD_C1) values (90412, 1, 90, now(), '90401')")
                                         f.txtDesc.Text = "Annex 90412"
                                         f.txtTime.Text = "02:15"
                                         f.cmdOk.PerformClick()
                                         Assert.Equal("0215", SearchIniString(LINE_Inifile, "AREA_01", "TimeDuration", ""))
                                     End Sub)
            Assert.Equal(1, Count("quadalin.Stamm_OtherData", "where StammNr=90412 and STOD_I2=135"))
        Finally
            Exec("delete from quadalin.Stamm_OtherData where StammNr=90412")
            Exec("delete from quadalin.Journal where Vorgang like '%Annex 90412'")
        End Try
    End Sub

    ' Areas ... opens the area's persons (aufenthaltF) modally; its toolbar Exit hides it, and the
    ' area window is usable again: its Close then closes it and commits the journal.
    <Fact>
    Public Sub TheAreasListClosedWithItsExitGivesTheAreaWindowBack()
        AreaConfig("Hall 90409", Sub(f)
                                     Using t As New Timer With {.Interval = 200}
                                         AddHandler t.Tick, Sub()
                                                                Dim a As aufenthaltF = Application.OpenForms.OfType(Of aufenthaltF)().FirstOrDefault()
                                                                If a IsNot Nothing AndAlso a.Visible AndAlso Not a.Timer1.Enabled AndAlso a.Cursor Is Cursors.Default Then a._tbToolBar_Button3.PerformClick()
                                                            End Sub
                                         t.Start()
                                         f.cmdShow.PerformClick()
                                     End Using
                                     Assert.True(f.Enabled)
                                 End Sub)
    End Sub

    ' The line's window: a click on area 1's panel has the polling loop write the persons in
    ' the area (AUFENTHALT1.TXT) and open it in Notepad (stubs/notepad, on the PATH by db/setup.sh).
    <Fact>
    Public Sub AnAreasPanelOpensItsPersonsInNotepad()
        Dim txt As String = AppDir & "AUFENTHALT1.TXT"
        IO.File.Delete(txt)
        AreaConfig("Hall 90411", Sub(f)
                                     Assert.True(Read_Devices(0, ""))
                                     Dim w As onlineF = Global.els5line.My.MyProject.Forms.onlineF
                                     w.stb2.Items(3).PerformClick()
                                     w.Timer1.Enabled = True
                                     Until(Function() Processes(txt).Length > 0, 10)
                                     w.Timer1.Enabled = False
                                 End Sub)
        Dim ids As Integer() = Processes(txt)
        Assert.Single(ids)
        Process.GetProcessById(ids(0)).Kill()
        Assert.Contains("Hall 90411", IO.File.ReadAllText(txt))
    End Sub

End Class
