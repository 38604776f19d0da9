Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

' The copy job of importF (cmdOk_Click) between two MariaDB servers of this machine, started by
' 029_els5import/mariadb2.sh: source DSN els5import17-els5 (port 3307), destination IMPORT-els5
' (port 3308). Message boxes are answered Yes/OK and their texts kept.
Public Class ImportTests

    Private Const SrcPort As Integer = 3307, DstPort As Integer = 3308
    Private Shared ReadOnly Root As String = FindRoot()
    Private ReadOnly Messages As New List(Of String)

    Private Shared Function FindRoot() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(d, "db", "schema.sql"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        Loop
        Return d
    End Function

    Private Shared Function Run(file As String, args As String, Optional input As String = "", Optional home As String = "") As String
        Dim p As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        If home <> "" Then p.EnvironmentVariables("MYSQL_HOME") = home
        Using pr = Process.Start(p)
            pr.StandardInput.Write(input)
            pr.StandardInput.Close()
            Dim out = pr.StandardOutput.ReadToEnd()
            Dim err = pr.StandardError.ReadToEnd()
            pr.WaitForExit()
            Assert.True(pr.ExitCode = 0, args & ": " & err)
            Return out.Trim()
        End Using
    End Function

    Private Shared Function Sql(port As Integer, text As String) As String
        Return Run("mariadb", "-N quadalin", text, "/var/lib/els5-" & port)
    End Function

    ' Both servers with a new ELS database as db/setup.sh makes it (no customer row).
    Private Shared Sub NewDatabases()
        NewDatabase("IMPORT-els5", DstPort)
        NewDatabase("els5import17-els5", SrcPort)
    End Sub

    Private Shared Sub NewDatabase(dsn As String, port As Integer)
        Run("bash", Path.Combine(Root, "029_els5import", "mariadb2.sh") & " " & dsn & " " & port)
        ' a new server's ADMIN has setup.sh's password (an import gives the program users it copies,
        ' ADMIN's row of setup.sh too, the password 1234 on the destination: importF's grant connect)
        Sql(port, "drop database quadalin; drop database domtronic; alter user ADMIN identified by 'els5admin';")
        Run("bash", Path.Combine(Root, "029_els5import", "mariadb2.sh") & " " & dsn & " " & port)
    End Sub

    ' site: the first digit of the card and device serial numbers, so that two sites differ.
    Private Shared Sub SourceData(Optional site As String = "0")
        Sql(SrcPort, ("update ELS_VarConfig set I8 = 50506;" &
            "insert into ELS_Config (Kunden_SerienNr, Kunden_Name, Max_Mandanten, Optionen) values ('0506-0-1', 'Quelle', 1, 0);" &
            "insert into Mandanten (MandantNr, Beschreibung) values (1, 'Haupt');" &
            "insert into Stamms (StammNr, KartenNr, Name, Vorname, MandantNr) values (1, '00A1', 'Meier', 'Anna', 1), (2, '00A2', 'Huber', 'Max', 1), (3, '00A3', 'Roth', 'Eva', 1);" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, LeserNr, Beschreibung, LineNr, MandantNr) values (1, '11', '00000001', 'T1', 'Tür 1', 0, 1), (2, '11', '00000002', 'T2', 'Tür 2', 0, 1);" &
            "insert into Zeitzonen (ZeitzonenNr, Beschreibung) values (1, 'Immer'), (2, 'Tag');" &
            "insert into Device_Rechte (StammNr, DeviceNr, ZeitzonenNr) values (1, 1, 1), (1, 2, 1), (2, 1, 1), (3, 2, 2);").Replace("'00", "'" & site & "0"))
    End Sub

    ' Answers every message box of the job with Yes (OK) and keeps its text.
    Private Sub AnswerMessages(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If TypeOf f Is els5import.selectF AndAlso f.Visible Then
                CType(f, els5import.selectF).cmdOK.PerformClick() ' the preselected mandant
            ElseIf f.GetType().Name.Contains("MessageBox") Then
                Messages.Add(String.Join(" ", f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f)))))
                f.DialogResult = If(f.Controls.Cast(Of Control).Any(Function(c) c.Text.Contains("Yes") OrElse c.Text.Contains("Ja")), DialogResult.Yes, DialogResult.OK)
            End If
        Next
    End Sub

    ' What importF does from its start to cmdOk in ODBC mode: MainInit (config True: the start
    ' option CONFIG, the configuration with the customer row is copied too), the DSN list, the
    ' entered source and destination, then the copy.
    Private Sub RunImport(Optional config As Boolean = True, Optional destinationCode As String = "els5admin")
        Environment.SetEnvironmentVariable("SQLANY17", "/opt/sqlanywhere17")
        Dim sourceFile = Path.Combine(Path.GetTempPath(), "els.db")
        File.WriteAllText(sourceFile, "")
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, AddressOf AnswerMessages
            timer.Start()
            Array.Clear(els5import.IMPORT1.lg, 0, els5import.IMPORT1.lg.Length) ' a program starts once
            Assert.True(els5import.IMPORT1.MainInit())
            Assert.True(els5import.IMPORT1.DO_ODBC2)
            els5import.IMPORT1.DO_CONFIG = config
            Using f As New els5import.importF
                els5import.IMPWSQL2.GetDSNsAndDrivers(f.lstSort, f.cbDSN)
                f.cbDSN.SelectedIndex = f.cbDSN.Items.IndexOf("IMPORT-els5")
                f.txtElsDb(0).Text = sourceFile
                f.txtName(0).Text = "ADMIN" : f.txtCode(0).Text = "els5admin"
                f.txtName(1).Text = "ADMIN" : f.txtCode(1).Text = destinationCode
                f.GetType().GetMethod("cmdOk_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.cmdOk, EventArgs.Empty})
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CopiesPersonsDevicesAndRightsIntoAnEmptyDatabase()
        NewDatabases()
        SourceData()
        RunImport()
        For Each t In {"Stamms", "Devices", "Device_Rechte", "Mandanten"}
            Assert.Equal(Sql(SrcPort, "select count(*) from " & t), Sql(DstPort, "select count(*) from " & t))
        Next
        Assert.Equal("Huber", Sql(DstPort, "select Name from Stamms where StammNr = 2"))
        Assert.Equal("1", Sql(DstPort, "select count(*) from Ereignisse where DeviceDesc = '<import>'"))
        Assert.Contains(Messages, Function(m) m.Contains(els5import.IMPORT1.lg(42)))
    End Sub

    ' A database of two mandants, the second one empty, takes a one-mandant database as its
    ' second mandant: the program's copy job makes it from the first, then the mandant import.
    <Fact>
    Public Sub MandantImportAddsOneMandantsRows()
        NewDatabases()
        SourceData()
        Sql(SrcPort, "update ELS_Config set Max_Mandanten = 2; insert into Mandanten (MandantNr, Beschreibung) values (2, 'Zweig');")
        RunImport()
        NewDatabase("els5import17-els5", SrcPort)
        SourceData("1")
        Messages.Clear()
        ' the first import gave the copied program users, ADMIN too, the password 1234
        RunImport(config:=False, destinationCode:="1234")
        Assert.Equal("6", Sql(DstPort, "select count(*) from Stamms"))
        Assert.Equal("3", Sql(DstPort, "select count(*) from Stamms where MandantNr = 2"))
        Assert.Equal("2", Sql(DstPort, "select count(*) from Devices where MandantNr = 2"))
        ' the rights join the new numbers of the imported persons and devices
        Assert.Equal("4", Sql(DstPort, "select count(*) from Device_Rechte r join Stamms s on s.StammNr = r.StammNr join Devices d on d.DeviceNr = r.DeviceNr where s.MandantNr = 2 and d.MandantNr = 2"))
        Assert.Contains(Messages, Function(m) m.Contains(els5import.IMPORT1.lg(42)))
    End Sub

    ' Text may hold an apostrophe: a name in the copy, a card number in the mandant import, which
    ' also looks it up in the destination before it inserts the person.
    <Fact>
    Public Sub CopyAndMandantImportTakeTextWithAnApostrophe()
        NewDatabases()
        SourceData()
        Sql(SrcPort, "update ELS_Config set Max_Mandanten = 2; insert into Mandanten (MandantNr, Beschreibung) values (2, 'Zweig'); update Stamms set Name = 'O''Brien' where StammNr = 3;")
        RunImport()
        Assert.Equal("O'Brien", Sql(DstPort, "select Name from Stamms where StammNr = 3"))
        NewDatabase("els5import17-els5", SrcPort)
        SourceData("1")
        Sql(SrcPort, "update Stamms set KartenNr = '10A''1' where StammNr = 1;")
        RunImport(config:=False, destinationCode:="1234")
        Assert.Equal("10A'1", Sql(DstPort, "select KartenNr from Stamms where MandantNr = 2 and Name = 'Meier'"))
    End Sub

    ' The copied program users log in to the destination with the password that els5.ini names
    ' under ImportUserPassword (1234 without it).
    <Fact>
    Public Sub CopiedUsersGetThePasswordOfTheSetting()
        NewDatabases()
        SourceData()
        Sql(SrcPort, "insert into users (UserNr, user_name) values (2, 'KASSE');")
        Dim ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "els5.ini"), text As String = File.ReadAllText(ini)
        Try
            File.WriteAllText(ini, text.Replace("[Settings]", "[Settings]" & vbCrLf & "ImportUserPassword=Kasse7"))
            RunImport()
        Finally
            File.WriteAllText(ini, text)
        End Try
        Assert.Equal("1", Run("mariadb", "-h 127.0.0.1 -P " & DstPort & " -u KASSE -pKasse7 -N -e ""select 1"""))
    End Sub

    <Fact>
    Public Sub RefusesADestinationThatHoldsDevices()
        NewDatabases()
        SourceData()
        Sql(DstPort, "insert into Devices (DeviceNr, DeviceTyp, Beschreibung, MandantNr) values (7, '11', 'alt', 1);")
        RunImport()
        Assert.Equal("0", Sql(DstPort, "select count(*) from Stamms"))
        Assert.Contains(Messages, Function(m) m.Contains("IMPORT-els5"))
    End Sub

    <Fact>
    Public Sub DestinationWithoutCustomerDataNeedsALicence()
        NewDatabases()
        SourceData()
        Sql(DstPort, "insert into ELS_Config (Kunden_SerienNr, Max_Mandanten, Optionen) values ('0-0-0', 1, 0);")
        RunImport()
        Assert.Equal("0", Sql(DstPort, "select count(*) from Stamms"))
        Assert.Contains(Messages, Function(m) m.Contains(els5import.IMPORT1.lg(106)))
    End Sub

End Class
