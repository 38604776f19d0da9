Imports System.Windows.Forms
Imports Xunit
Imports komgeh5

' Runs on the MariaDB of db/setup.sh. It begins behind MainInit's atom and licence checks: what
' MainInit sets, then the program's own Start_els5db and ConnectAsQuadalin; the rows it needs are
' its own (StammNr 77001-77099).
Public Class KomGehTests

    Shared Sub New()
        AppDir = IO.Path.GetDirectoryName(GetType(komgehF).Assembly.Location) & "/"
        ELS5_IniFile = AppDir & "els5.ini"
        AppTitle = "KOMGEH"
        Assert.True(LoadTextFile(AppDir & "els5-komgeh.lg", "UK", MAX_SZ))
        AppTitle = lg(1)
        DB_SERV = "els5db"
        DB_START = DB_SERV & ":els5"
        Assert.True(Start_els5db())
        Assert.True(ConnectAsQuadalin())
    End Sub

    Private Shared Sub Exec(ByVal sql As String)
        Dim done As Boolean
        Assert.True(SQL_ExecSqlStatement(sql, IGNORE_NOTHING, done, True))
    End Sub

    ' A person present in area zone RaumzonenNr, arrived daysAgo days and hoursAgo hours ago
    Private Shared Sub Arrive(ByVal nr As Integer, ByVal name As String, ByVal feld3 As String, ByVal zone As Integer, ByVal daysAgo As Integer, ByVal hoursAgo As Integer)
        Exec("insert into quadalin.Stamms (StammNr, StammTyp, Name, Feld3) values (" & nr & ", '00', '" & name & "', '" & feld3 & "')")
        Exec("insert into quadalin.Aufenthalt (StammNr, Datum, DeviceNr, RaumzonenNr, Name_Vorname) values (" & nr & ", " &
             "now() - interval " & daysAgo & " day - interval " & hoursAgo & " hour, 1, " & zone & ", '" & name & "')")
    End Sub

    Private Shared Function Names(ByVal lv As ListView) As List(Of String)
        Dim l As New List(Of String)
        For Each it As ListViewItem In lv.Items
            l.Add(it.SubItems(1).Text)
        Next
        Return l
    End Function

    Private Shared Sub Pump(ByVal ms As Integer)
        Dim t = Now.AddMilliseconds(ms)
        Do While Now < t
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub PersonsShowInTheirAreaListInTheChosenOrderAndARefreshAddsANewArrival()
        Exec("delete from quadalin.Aufenthalt where StammNr between 77001 and 77099")
        Exec("delete from quadalin.Stamms where StammNr between 77001 and 77099")
        Arrive(77001, "Zeta, Zora", "B", 1, 0, 0)
        Arrive(77002, "Alpha, Anton", "A", 1, 1, 0)
        Arrive(77003, "Mitte, Max", "C", 2, 0, 0)

        Dim f As New komgehF
        f.Show()
        Pump(1500)
        Dim inList = Names(f._lst_0), outList = Names(f._lst_1)
        ' date descending: today's arrival first; yesterday's is marked blue
        Assert.True(inList.IndexOf("Zeta, Zora") >= 0 AndAlso inList.IndexOf("Zeta, Zora") < inList.IndexOf("Alpha, Anton"))
        Assert.Equal(Drawing.Color.Blue, f._lst_0.Items(inList.IndexOf("Alpha, Anton")).ForeColor)
        Assert.NotEqual(Drawing.Color.Blue, f._lst_0.Items(inList.IndexOf("Zeta, Zora")).ForeColor)
        Assert.Contains("Mitte, Max", outList)
        Assert.DoesNotContain("Mitte, Max", inList)
        Assert.DoesNotContain("Zeta, Zora", outList)

        f._optSort_1.Checked = True
        Pump(500)
        inList = Names(f._lst_0)
        Assert.True(inList.IndexOf("Alpha, Anton") < inList.IndexOf("Zeta, Zora"))

        ' a new arrival in area 2 shows after the next tick of the refresh timer
        Arrive(77004, "Neu, Nina", "D", 2, 0, 0)
        GetType(Timer).GetMethod("OnTick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.Timer1, {EventArgs.Empty})
        Pump(500)
        Assert.Contains("Neu, Nina", Names(f._lst_1))
        f.Dispose()
    End Sub

    ' Answers the program's modal boxes as a user would: Yes in the print question, OK in the
    ' printer dialog. The machine's default printer els5print (CUPS, README) writes the job as
    ' PostScript into /tmp/els5-print.ps.
    Private Shared Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each fo As Form In Application.OpenForms
            If fo.Modal Then
                For Each b As Button In AllButtons(fo)
                    If b.Text = "Yes" OrElse b.Text = "OK" Then b.PerformClick() : Exit Sub
                Next
            End If
        Next
    End Sub

    Private Shared Iterator Function AllButtons(ByVal c As Control) As IEnumerable(Of Button)
        For Each x As Control In c.Controls
            If TypeOf x Is Button Then Yield CType(x, Button)
            For Each b In AllButtons(x)
                Yield b
            Next
        Next
    End Function

    ' The list printed as its button prints it, with its dialogs answered: the printer's
    ' PostScript file as text.
    Private Function PrintedList() As String
        Const PrintFile As String = "/tmp/els5-print.ps"
        IO.File.Delete(PrintFile)
        Dim f As New komgehF
        f.Show()
        Pump(1500)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, AddressOf AnswerDialogs
        t.Start()
        f._cmdList_0.PerformClick()
        t.Stop()
        Assert.True(f.Enabled)
        Dim until = Now.AddSeconds(20)
        Do Until IO.File.Exists(PrintFile) AndAlso IO.File.ReadAllText(PrintFile).Contains("%%EOF") OrElse Now > until
            Threading.Thread.Sleep(200)
        Loop
        Assert.StartsWith("%!PS", IO.File.ReadAllText(PrintFile))
        Dim p = Process.Start(New ProcessStartInfo("ps2ascii", PrintFile) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        PrintedList = p.StandardOutput.ReadToEnd()
        f.Dispose()
    End Function

    <Fact>
    Public Sub ThePrintedListGoesThroughThePrinterIntoItsFile()
        Exec("delete from quadalin.Aufenthalt where StammNr between 77101 and 77199")
        Exec("delete from quadalin.Stamms where StammNr between 77101 and 77199")
        Arrive(77101, "Druck, Dora", "P", 1, 0, 0)
        Dim text As String = PrintedList()
        Assert.Contains("Druck, Dora", text)
        Assert.Contains(using1I(lg(51), 1), text) ' the footer stays on the page
        Assert.False(IO.File.Exists(AppDir & "komgeh_lst0.tmp"))
    End Sub

    ' A tab in a shown text gives its print line one field more than the list has columns; the
    ' page is printed all the same.
    <Fact>
    Public Sub ATabInAShownTextStillPrintsThePage()
        Exec("delete from quadalin.Aufenthalt where StammNr between 77201 and 77299")
        Exec("delete from quadalin.Stamms where StammNr between 77201 and 77299")
        Arrive(77201, "Reiter, Rita", "Halle" & vbTab & "Ost", 1, 0, 0)
        Dim text As String = PrintedList()
        Assert.Contains("Reiter, Rita", text)
        Assert.Contains(using1I(lg(51), 1), text)
    End Sub

End Class
