' This form relays TCP traffic between a single ELS client and a single PDA client from the tray.
' Two listeners each accept one connection and reject further ones. Data arriving on either
' accepted socket is forwarded unchanged to the other, if that one is connected. Socket close
' events only set flags. Timer1 polls every 100 ms to close the socket, clear the state and redraw
' the tray icon, and it also installs the tray icon once after the form is shown. The exit menu
' caption comes from lg(1), so LoadTextFile must have filled it beforehand.
Imports sylevio
Imports System.Net.Sockets

Public Class elspdaF
    ''' <summary>
    ''' The listener sockets only accept connections; elsSock and pdaSock carry the relayed data.
    ''' </summary>
    Private WithEvents elsListSock As New sylevio.winsock
    Private WithEvents pdaListSock As New sylevio.winsock
    Private WithEvents elsSock As New sylevio.winsock
    Private WithEvents pdaSock As New sylevio.winsock

    Private WithEvents Timer1 As New Timer
    Private WithEvents ShowTimer As New Timer
    Private WithEvents ExitTimer As New Timer

    ''' <summary>
    ''' The Connected flags mean the socket holds an accepted connection. The Disconnected flags are
    ''' set by Close events and consumed by Timer1.
    ''' </summary>
    Private elsConnected, elsDisconnected As Boolean
    Private pdaConnected, pdaDisconnected As Boolean
    Private SetNotifyIcon As Boolean
    ''' <summary>
    ''' Holds the icon handle currently shown in the tray, so it can be destroyed when a new one
    ''' replaces it.
    ''' </summary>
    Private trayHIcon As IntPtr = IntPtr.Zero

    Private Declare Function DestroyIcon Lib "user32" (hIcon As IntPtr) As Boolean

    Public Delegate Sub AddListCallback(s As String)


    ''' <summary>
    ''' Calls are removed outside DEBUG builds. Calls from other threads are marshalled to the UI
    ''' thread through Invoke.
    ''' </summary>
    <Conditional("DEBUG")> _
    Private Sub AddToList(s As String)
        If lst1.InvokeRequired Then
            Dim d As New AddListCallback(AddressOf AddToList)
            Me.Invoke(d, New Object() {s})
        Else
            lst1.Items.Add(TimeString & ": " & s)
            lst1.SelectedIndex = lst1.Items.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' Listens on all interfaces. It returns True only if Bind and Listen raise no error; otherwise
    ''' the handler reports the error and the function returns the default False.
    ''' </summary>
    Private Function Start_ELS_Listener() As Boolean
        On Error GoTo oops

        With elsListSock
            .Protocol = ProtocolType.Tcp
            .LocalIP = "0.0.0.0"
            .Bind(ELSPDA.elsConnectPort, "")
            .Listen(False)
        End With

        Return True

fin:
        Exit Function
oops:
        ELSPDA.DisplayErrMsg(Err, using2S("Start_ELS_Listener - # - #", elsListSock.LocalIP, elsConnectPort))
        Resume fin
    End Function

    Private Function Start_PDA_Listener() As Boolean
        On Error GoTo oops

        With pdaListSock
            .Protocol = ProtocolType.Tcp
            .LocalIP = "0.0.0.0"
            .Bind(ELSPDA.pdaConnectPort, "")
            .Listen(False)
        End With

        Return True

fin:
        Exit Function
oops:
        ELSPDA.DisplayErrMsg(Err, using2S("Start_PDA_Listener - IP: # - Port: #", pdaListSock.LocalIP, pdaConnectPort))
        Resume fin
    End Function

    Private Sub HandleTrayIcon()
        Dim idx As Integer
        Dim bmp As Bitmap

        ' Bit 0 marks ELS and bit 1 marks PDA, e.g. only PDA gives 2 and both give 3. ImageList1
        ' therefore needs images 0 to 3.
        If elsConnected Then idx = 1
        If pdaConnected Then idx = idx Or 2

        bmp = ImageList1.Images(idx)
        Dim oldHIcon As IntPtr = trayHIcon
        trayHIcon = bmp.GetHicon
        NotifyIcon1.Icon = Icon.FromHandle(trayHIcon)
        ' The old handle is freed only after the new icon is assigned, so the tray never shows a
        ' destroyed handle.
        If oldHIcon <> IntPtr.Zero Then DestroyIcon(oldHIcon)
    End Sub

    Private Sub NotifyIcon()
        Dim bmp As Bitmap

        With NotifyIcon1
            bmp = ImageList1.Images(0)
            .Icon = Icon.FromHandle(bmp.GetHicon)
            .Text = " " & Me.Text & " "
            .ContextMenuStrip = cmStrip1
            .Visible = True
        End With
    End Sub

    ''' <summary>
    ''' Tray setup is deferred to Timer1 after the first show.
    ''' </summary>
    Private Sub elspdaF_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        SetNotifyIcon = True
    End Sub

    Private Sub elspdaF_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = My.Application.Info.Description & using2I(" (#/#)", elsConnectPort, pdaConnectPort)
        ControlBox = False
        lst1.Visible = False
        cmStrip1_show.Visible = False
        ' Only the exit item is used; the show item stays hidden.
        cmStrip1_exit.Text = lg(1)

        ' Both listeners must start, otherwise the application exits.
        If (Start_ELS_Listener()) Then
            If (Start_PDA_Listener()) Then
                Timer1.Interval = 100
                Timer1.Start()
            Else
                Application.Exit()
            End If
        Else
            Application.Exit()
        End If

    End Sub

    Private Sub elspdaF_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        If WindowState = FormWindowState.Minimized Then
            If Visible = True Then
                ' After a pause the form is hidden, leaving only the tray icon.
                pause(400)
                Visible = False
            End If
        End If
    End Sub

    Private Sub elspdaF_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Timer1 is stopped first, so no tick runs while sockets are being closed.
        Timer1.Stop()
        Visible = False
        DoEvents()

        NotifyIcon1.Dispose()

        elsListSock.xClose()
        If elsSock.SocketState <> winsock.SocketStateEnum.Closed Then elsSock.xClose()

        pdaListSock.xClose()
        If pdaSock.SocketState <> winsock.SocketStateEnum.Closed Then pdaSock.xClose()
    End Sub

    ''' <summary>
    ''' Only one ELS connection is allowed: a second request is accepted and closed immediately.
    ''' </summary>
    Private Sub elsListSock_ConnectionRequest(Handle As Integer) Handles elsListSock.ConnectionRequest
        If elsConnected Then
            elsListSock.Accept(Handle).Close()
        Else
            elsSock.AcceptedSocket = elsListSock.Accept(Handle)
            elsConnected = True
            HandleTrayIcon()
        End If
    End Sub

    Private Sub elsListSock_xError(Number As Integer, Description As String, Source As String) Handles elsListSock.xError
        '.   wg. ChkXErr() im Projekt sylevio
        '.   For AsynchMode
        '.
        '.   ignorieren, sonst kein Austritt aus Bind()
        If Number = 10048 Then Err.Raise(Number, Source, Description)

        ELSPDA.RaiseHandledError(Number, Source, Description, "ELS_ListSocket_Error")
    End Sub
    Private Sub elsSock_DataArrival(bytesTotal As Integer) Handles elsSock.DataArrival
        Dim sdata As String

        sdata = ""
        elsSock.GetData(sdata)

        ' Without a PDA connection the data is dropped; nothing is buffered.
        If pdaConnected Then pdaSock.SendData(sdata)
    End Sub

    Private Sub elsSock_xError(Number As Integer, Description As String, Source As String) Handles elsSock.xError
        '.   Err in elsSock nur möglich bei SendData
        '.   wird aber über Close_USER bereits erkannt und gehandelt
    End Sub

    Private Sub elsSock_Close() Handles elsSock.Close
        '.   wg. Close_USER
        '.   For AsynchMode
        elsDisconnected = True
    End Sub

    ''' <summary>
    ''' Works the same as the ELS side: one PDA connection at a time.
    ''' </summary>
    Private Sub pdaListSock_ConnectionRequest(Handle As Integer) Handles pdaListSock.ConnectionRequest
        If pdaConnected Then
            pdaListSock.Accept(Handle).Close()
        Else
            pdaSock.AcceptedSocket = pdaListSock.Accept(Handle)
            pdaConnected = True
            HandleTrayIcon()
        End If
    End Sub

    Private Sub pdaListSock_xError(Number As Integer, Description As String, Source As String) Handles pdaListSock.xError
        '.   wg. ChkXErr() im Projekt sylevio
        '.   For AsynchMode
        '.
        '.   ignorieren, sonst kein Austritt aus Bind()
        If Number = 10048 Then Err.Raise(Number, Source, Description)

        ELSPDA.RaiseHandledError(Number, Source, Description, "PDA_ListSock_Error")
    End Sub

    Private Sub pdaSock_DataArrival(bytesTotal As Integer) Handles pdaSock.DataArrival
        Dim sdata As String

        sdata = ""
        pdaSock.GetData(sdata)

        ' Data from the PDA is dropped while no ELS client is connected.
        If elsConnected Then elsSock.SendData(sdata)
    End Sub

    Private Sub pdaSock_xError(Number As Integer, Description As String, Source As String) Handles pdaSock.xError
        '.   Err in pdaSock nur möglich bei SendData
        '.   wird aber über Close_USER bereits erkannt und gehandelt
    End Sub

    Private Sub pdaSock_Close() Handles pdaSock.Close
        '.   wg. Close_USER
        '.   For AsynchMode
        pdaDisconnected = True
    End Sub

    ''' <summary>
    ''' The action runs on a later timer tick, after the click handler has returned.
    ''' </summary>
    Private Sub cmStrip1_show_Click(sender As Object, e As EventArgs) Handles cmStrip1_show.Click
        ShowTimer.Interval = 100
        ShowTimer.Start()
    End Sub

    Private Sub cmStrip1_exit_Click(sender As Object, e As EventArgs) Handles cmStrip1_exit.Click
        ExitTimer.Interval = 100
        ExitTimer.Start()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The Static flag blocks re-entry if another tick fires while this one is still running,
        ' for example during pause.
        Static inTimer1 As Boolean
        ' Lock() verhindern
        If inTimer1 = False Then
            inTimer1 = True

            ' This runs only once after the first Shown. It waits, shows the tray icon, waits
            ' again, then hides the form.
            If SetNotifyIcon = True Then
                pause(400)
                NotifyIcon()
                pause(2000)
                Visible = False                     '.   zur Sicherheit
                SetNotifyIcon = False
            End If

            ' The socket is closed and the state reset here on the timer, not inside the Close
            ' event, and the icon is redrawn to the new bits.
            If elsDisconnected = True Then
                elsSock.xClose()
                elsConnected = False
                elsDisconnected = False
                HandleTrayIcon()
            End If

            If pdaDisconnected = True Then
                pdaSock.xClose()
                pdaConnected = False
                pdaDisconnected = False
                HandleTrayIcon()
            End If

            inTimer1 = False
        End If
    End Sub

    Private Sub ShowTimer_Tick(sender As Object, e As EventArgs) Handles ShowTimer.Tick
        ' Stopping first makes this a one-shot action.
        ShowTimer.Stop()
        Visible = True
        WindowState = FormWindowState.Normal
        BringToFront()
    End Sub

    Private Sub ExitTimer_Tick(sender As Object, e As EventArgs) Handles ExitTimer.Tick
        ExitTimer.Stop()
        Application.Exit()
    End Sub
End Class
