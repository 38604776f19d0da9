Imports System.Windows.Forms
Imports Xunit

' One start of els5 for all test classes, as the program starts once: MainInit (els5.ini, els5.lg,
' database engine) runs once a process, since a second run meets its own els5.lg entries and opens
' a modal box. The first DoEvents opens the display, which stays open to the end of the run (Xvfb
' resets when its last client leaves). The licence flags a licensed admin login sets (no licence
' row ships) stand before any class shows the main window, whose tree they shape; each class
' logs in under its own connection name.
Public Class Els5Start
    Public ReadOnly Started As Boolean
    Public Sub New()
        Started = els5.ELS5_FCT.MainInit("")
        OPTIONEN = &H2 : ELSLINE_ONLINE2 = True : ELS_VERSION = True : XXX_ELS_DEVICES = True
        XXX_TRANSPONDER = True : XXX_GRUPPEN = True : XXX_FEIERTAGE = True : MAX_LESER = 25 : DEFAULT_ELS_VERSION = True
        Windows.Forms.Application.DoEvents()
    End Sub
End Class

<CollectionDefinition("els5")>
Public Class Els5Collection
    Implements ICollectionFixture(Of Els5Start)
End Class

' The tests' own look at the database: runs text with the mariadb client on quadalin and returns
' its output (columns separated by tabs, rows by line ends).
Public Module TestDb
    Public Function Sql(text As String) As String
        Dim p As New ProcessStartInfo("mariadb", "-N quadalin") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using pr = Process.Start(p)
            pr.StandardInput.Write(text)
            pr.StandardInput.Close()
            Dim out = pr.StandardOutput.ReadToEnd()
            pr.WaitForExit()
            Return out.Trim()
        End Using
    End Function

    ' Logs in as the README's ADMIN under the class's own connection name, with the rights and the
    ' card and reader labels a licensed admin login gives; as loginF before a login, the earlier
    ' class's connection is closed first (HLI has 8).
    Public Sub LoginAsAdmin(suffix As String)
        els5.DATABASE.DisconnectUser()
        els5.DATABASE.UserConnName = els5.DATABASE.ConnectionName() & suffix
        Dim restricted As Boolean
        Assert.True(els5.DATABASE.ConnectAsUser("ADMIN", "els5admin", 0, restricted))
        els5.ELS_5.bediener = "ADMIN"
        els5.ELS_5.karte = els5.ELS_5.Read_VarConfig("C1", restricted)
        els5.ELS_5.leser = els5.ELS_5.Read_VarConfig("C2", restricted)
        For i = 1 To els5.USER1.MAX_ZUGRIFFSRECHTE
            els5.USER1.ZUGRIFFSRECHT(i) = 15
        Next
    End Sub

    ' Lets the main window run what a menu item started, until done holds (or 30 s pass).
    Public Sub WaitFor(done As Func(Of Boolean))
        Dim t = Now.AddSeconds(30)
        Do Until done() OrElse Now > t
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ' Device > Properties (Handle_Devices 1, deviceF) as the main window runs it: its loop unloads
    ' the closed dialog (deviceF's UnloadTimer) before the user's next step; opened again before
    ' that, the pending unload would hit the dialog while it shows.
    Public Sub DeviceProperties()
        els5.DEVICE1.Handle_Devices(Nothing, Nothing, Nothing, 1)
        WaitFor(Function() Not els5.ELS_5.deviceF_loaded)
    End Sub

    ' Esc on deviceF from a timer's tick (see Post); one at a time, as a busy dialog stays open and
    ' a later tick presses again.
    Private EscPending As Boolean
    Friend Sub Esc(d As els5.deviceF)
        If EscPending Then Return
        EscPending = True
        Post(d, Sub()
                    EscPending = False
                    d.cmdEsc.PerformClick()
                End Sub)
    End Sub

    ' Runs act on c's thread after the timer's tick (BeginInvoke; directly once c has no handle),
    ' then posts c an empty message (WM_NULL, through Mono's internal XplatUI.PostMessage, which no
    ' public member offers). Mono runs ticks and BeginInvoke inside GetMessage, which returns to a
    ' modal loop, and lets it see that act closed its dialog, only with a message; while none is
    ' queued it checks its timers first. A user's click is such a message. Without it a pause of
    ' 40 ms (load, a collection) let the dialog's own UnloadTimer (deviceF's) unload it while still
    ' modal, and the next opening failed in deviceF_Shown (IPF Nothing).
    Private ReadOnly Msg As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.Msg")
    Private ReadOnly PostMessage As Reflection.MethodInfo = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage",
        Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static, Nothing, {GetType(IntPtr), Msg, GetType(IntPtr), GetType(IntPtr)}, Nothing)
    Friend Sub Post(c As Control, act As Action)
        Dim run As Action = Sub()
                                act()
                                If c.IsHandleCreated AndAlso Not c.IsDisposed Then PostMessage.Invoke(Nothing, {c.Handle, [Enum].ToObject(Msg, 0), IntPtr.Zero, IntPtr.Zero})
                            End Sub
        If c.IsHandleCreated Then c.BeginInvoke(run) Else run()
    End Sub

    ' A message box's answer: answer (Yes unless given) where it has a Yes button, OK where not.
    Public Function BoxAnswer(box As Form, Optional answer As DialogResult = DialogResult.Yes) As DialogResult
        Return If(box.Controls.Cast(Of Control).Any(Function(c) c.Text.Contains("Yes") OrElse c.Text.Contains("Ja")), answer, DialogResult.OK)
    End Function

    ' Runs act on the first visible form of the given class while run's modal dialog is open;
    ' message boxes with a Yes button are answered answer (Yes unless given), the others OK.
    ' act runs through Post.
    Public Sub WithDialog(formName As String, act As Action(Of Form), run As Action, Optional answer As DialogResult = DialogResult.Yes)
        Dim done As Boolean
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible Then Continue For
                                       If f.GetType().Name.Contains("MessageBox") Then
                                           f.DialogResult = BoxAnswer(f, answer)
                                       ElseIf f.GetType().Name = formName AndAlso Not done Then
                                           done = True
                                           Post(f, Sub() act(f))
                                       End If
                                   Next
                               End Sub
            t.Start()
            run()
        End Using
    End Sub
End Module

' A socat pty pair for a COM port's test: link (/dev/ttySn, the port els5 opens) and other, the
' free end the device stand-in serves; both go when the class is done.
Public Class PtyPair
    Implements IDisposable
    Private ReadOnly Link, Other As String, Socat As Process
    Public Sub New(link As String, other As String)
        Me.Link = link : Me.Other = other
        Dispose()
        Socat = Process.Start("socat", "pty,link=" & link & ",raw,echo=0 pty,link=" & other & ",raw,echo=0")
        Do Until IO.File.Exists(other) : Threading.Thread.Sleep(50) : Loop
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Socat?.Kill()
        IO.File.Delete(Link) : IO.File.Delete(Other)
    End Sub
End Class
