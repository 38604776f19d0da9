Imports System.Windows.Forms
Imports Xunit

' The reader and PRO lock jobs of els5's main window against the device stand-in: an ACM reader
' (type 31, device 95501) and a PRO lock (type 47, device 95547, no key of its own: the zero
' key), both on TCP; numbers 95501-95599 are this file's own.
<Collection("els5")>
Public Class ReaderStickTests

    Private Shared Port As Integer
    Private Shared ReadOnly Messages As New List(Of String)

    Private Shared Started As Boolean
    Private Shared Sub StartEls5()
        If Started Then Return
        Started = True
        LoginAsAdmin("K")
        Port = devices.NetManager.Start({"0", "31:00955501", "47:00955547"})
        Sql("delete from Devices where DeviceNr between 95501 and 95599;" &
            "insert into Devices (DeviceNr, DeviceTyp, DeviceSerienNr, TCP_HostAdresse, TCP_HostPort, Beschreibung, LineNr, Status, Max_Transponder, SP_EreigLogs, SP_Ereignis, DX_C1) values " &
            "(95501, '31', '00955501', '127.0.0.1', " & Port & ", 'Reader 95501', 0, 1, 100, repeat('1', 16), repeat('1', 256), '')," &
            "(95547, '47', '00955547', '127.0.0.1', " & Port & ", 'Lock 95547', 0, 1, 100, repeat('1', 16), repeat('1', 256), '');")
        els5.My.MyProject.Forms.els5F.Show()
        Application.DoEvents()
    End Sub

    ' Runs run while a timer answers message boxes OK/Yes (No when a text comes again, which
    ' ends a retry; their texts kept) and hands each
    ' visible form to act, which returns True once it is done with it.
    Private Shared Sub WithForms(act As Func(Of Form, Boolean), run As Action)
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible Then Continue For
                                       If f.GetType().Name.Contains("MessageBox") Then
                                           Dim text = String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text))
                                           Dim again = Messages.Contains(text)
                                           Messages.Add(text)
                                           f.DialogResult = BoxAnswer(f, If(again, DialogResult.No, DialogResult.Yes))
                                       Else
                                           act(f)
                                       End If
                                   Next
                               End Sub
            t.Start()
            run()
        End Using
    End Sub

    Private Shared Function Texts(c As Control) As String
        Return c.Text & " " & String.Join(" ", c.Controls.Cast(Of Control).Select(Function(x) Texts(x)))
    End Function

    ' Toolbar drop-down 22 (read transponder): the entry of the reader opens deviceF, which reads
    ' the card presented at the reader and opens the key's record (stammF) for its person.
    <Fact>
    Public Sub ToolbarRead_OpensTheRecordOfThePresentedKey()
        StartEls5()
        Sql("delete from stamms where StammNr=95501;" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, Name, gesperrt, Gueltig_von, Gueltig_bis, MandantNr) values (95501, '00', '02', '00955502', 'Person 95501', 0, '2000-01-01', '2099-12-31', 0);")
        devices.NetManager.Find(&H31, &H955501UI).Present(2, &H955502UI)
        Dim main = els5.My.MyProject.Forms.els5F
        main.Fill_HHeld_DropDownItems()
        Dim item = main._tbToolBar_Button22.DropDownItems.Cast(Of ToolStripItem).First(Function(i) CStr(i.Tag) = "95501")
        Dim shown As String = "", stammDone As Boolean, clock = Stopwatch.StartNew()
        WithForms(Function(f)
                      If f.GetType().Name = "stammF" AndAlso Not stammDone Then
                          stammDone = True : shown = Texts(f) : f.Close()
                      ElseIf f.GetType().Name = "deviceF" AndAlso (stammDone Or clock.ElapsedMilliseconds > 20000) Then
                          CType(f, els5.deviceF).cmdEsc.PerformClick()
                      End If
                      Return True
                  End Function,
                  Sub() main._tbToolBar_Button22.DropDown.Items.Cast(Of ToolStripItem).First(Function(i) i Is item).PerformClick())
        Assert.Contains("Person 95501", shown)
    End Sub

    ' Device > Write data (progselF, progdevF) to the PRO lock: after the date and time zones it
    ' sets the transponder mode and ID data, reads the lock's version, which els5 stores (DX_S3),
    ' writes the header and last the time zone info, after which it stamps DX_T2.
    <Fact>
    Public Sub WriteData_ToTheProLock_Completes()
        StartEls5()
        Sql("update Devices set DX_S3=0, DX_T2=null where DeviceNr=95547;")
        els5.ELS_5.ELSLINE_ONLINE2 = False
        WithForms(Function(f)
                      If f.GetType().Name = "progselF" Then Post(f, Sub() CType(f, els5.progselF).cmdOk.PerformClick())
                      Return True
                  End Function,
                  Sub() els5.DEVICE1.Execute_Progdev("95547", "47", "<Lock 95547>"))
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal("30 1", Sql("select concat(DX_S3, ' ', DX_T2 is not null) from Devices where DeviceNr=95547;"))
    End Sub

    ' Device > Read events (eventF) from the PRO lock: it tells its event count (E8°) and hands
    ' out its records (I°); a key shown at the lock lands in quadalin.Ereignisse.
    <Fact>
    Public Sub ReadEvents_FromTheProLock_StoresTheEvent()
        StartEls5()
        Sql("delete from Ereignisse where DeviceNr=95547;")
        devices.NetManager.Find(&H47, &H955547UI).Present(2, &H955555UI)
        els5.ELS_5.ELSLINE_ONLINE2 = False
        WithForms(Function(f) True, Sub() els5.DEVICE1.Read_Events("95547"))
        els5.ELS_5.ELSLINE_ONLINE2 = True
        Assert.Equal("00955555", Sql("select TransponderSNr from Ereignisse where DeviceNr=95547;"))
    End Sub

End Class
