' Relays TCP traffic between an ELS client and a PDA client while sitting in the tray. Each side
' has its own listening port and accepts one client at a time, and data arriving on one client
' socket is forwarded to the other. Close events only set the Disconnected flags. Timer1 starts in
' Load after both listeners are up; it closes dropped sockets, resets the flags and redraws the
' tray icon. After the first Shown, it also creates that icon and hides the form.
Imports sylevio

Public Class elspdaF
    ''' <summary>
    ''' Conditional("DEBUG") drops calls in builds without the DEBUG symbol. From another thread it
    ''' re-invokes itself through AddListCallback so lst1 is only touched on its own thread.
    ''' </summary>
    <Conditional("DEBUG")> _
    Private Sub AddToList(ByVal s As String)
        If lst1.InvokeRequired Then
            Dim d As New AddListCallback(AddressOf AddToList)
            Me.Invoke(d, New Object() {s})
        Else
            lst1.Items.Add(TimeString & ": " & s)
            lst1.SelectedIndex = lst1.Items.Count - 1
        End If
    End Sub

    Delegate Sub AddListCallback(ByVal s As String)


    Private WithEvents elsListSock As New winsock
    Private WithEvents pdaListSock As New winsock
    Private WithEvents elsSock As New winsock
    Private WithEvents pdaSock As New winsock
    Private WithEvents Timer1 As New Timer, ShowTimer As New Timer, ExitTimer As New Timer
    ''' <summary>
    ''' Set when a client is accepted and cleared by Timer1; while True, further connection requests
    ''' on that port are accepted and closed at once.
    ''' </summary>
    Private elsConnected As Boolean
    ''' <summary>
    ''' Set by the socket's Close event; Timer1 performs the actual close and resets both flags.
    ''' </summary>
    Private elsDisconnected As Boolean

    Private pdaConnected As Boolean
    Private pdaDisconnected As Boolean
    Private SetNotifyIcon As Boolean

    ''' <summary>
    ''' Binds to all local addresses on elsConnectPort and listens; on any error it shows a message
    ''' and returns the default False, which makes Load exit the application.
    ''' </summary>
    Private Function Start_ELS_Listener() As Boolean
        On Error GoTo Err
        With elsListSock
            .Protocol = Net.Sockets.ProtocolType.Tcp
            .LocalIP = "0.0.0.0"
            .Bind(elsConnectPort, "")
            .Listen(False)
        End With
        Start_ELS_Listener = True
Ex:     Exit Function
Err:    DisplayErrMsg(
        Err, _
        USINGX.using2S( _
            "Start_ELS_Listener - # - #", elsListSock.LocalIP, _
            CStr(elsConnectPort)))
        Resume Ex
    End Function

    Private Function Start_PDA_Listener() As Boolean
        On Error GoTo Err
        With pdaListSock
            .Protocol = Net.Sockets.ProtocolType.Tcp
            .LocalIP = "0.0.0.0"
            .Bind(pdaConnectPort, "")
            .Listen(False)
        End With
        Start_PDA_Listener = True
Ex:     Exit Function
Err:    DisplayErrMsg(
        Err, _
        USINGX.using2S( _
            "Start_PDA_Listener - IP: # - Port: #", pdaListSock.LocalIP, _
            CStr(pdaConnectPort)))
        Resume Ex
    End Function

    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' The image index is a bit mask, 1 for ELS and 2 for PDA, so ELS only gives 1 and both give 3.
    ''' The icon is cloned before DestroyIcon frees the GetHicon handle, and the old icon is
    ''' disposed only once it has been replaced.
    ''' </summary>
    Private Sub HandleTrayIcon()
        Dim bm As Bitmap
        Dim idx As Integer
        Dim hIcon As IntPtr
        Dim oldIcon As Icon
        If elsConnected Then idx = 1
        If pdaConnected Then idx = idx Or 2
        bm = CType(ImageList1.Images(idx), Bitmap)
        hIcon = bm.GetHicon
        oldIcon = NotifyIcon1.Icon
        NotifyIcon1.Icon = CType(Icon.FromHandle(hIcon).Clone(), Icon)
        DestroyIcon(hIcon)
        If oldIcon IsNot Nothing Then oldIcon.Dispose()
    End Sub

    Private Sub NotifyIcon()
        Dim bm As Bitmap
        With NotifyIcon1
            bm = CType(ImageList1.Images(0), Bitmap)
            .Icon = Icon.FromHandle(bm.GetHicon)
            .Text = " " & Me.Text & " "
            .ContextMenuStrip = cmStrip1
            .Visible = True
        End With
    End Sub


    ''' <summary>
    ''' Only raises a flag; Timer1 builds the tray icon and hides the form on its next tick.
    ''' </summary>
    Private Sub elspdaF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        SetNotifyIcon = True
    End Sub

    Private Sub elspdaF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Text = My.Application.Info.Description & _
            USINGX.using2I(" (#/#)", elsConnectPort, pdaConnectPort)
        Me.ControlBox = False
        lst1.Visible = False
        cmStrip1_show.Visible = False
        cmStrip1_exit.Text = LOAD_LG.lg(1)
        If Not Start_ELS_Listener() Then GoTo Ex1
        If Not Start_PDA_Listener() Then GoTo Ex1
        Timer1.Interval = 100
        Timer1.Start()
        Exit Sub
Ex1:    Application.Exit()
End Sub


    Private Sub elspdaF_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            If Me.Visible Then
                pause(400)
                Me.Visible = False
            End If
        End If
    End Sub

    Private Sub elspdaF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Timer1 stops first so a tick cannot act on sockets or the tray icon while they are being
        ' closed and disposed; client sockets are closed only when SocketState tests True.
        Timer1.Stop()
        Me.Visible = False
        DoEvents()
        NotifyIcon1.Dispose()

        elsListSock.xClose()
        If elsSock.SocketState Then elsSock.xClose()

        pdaListSock.xClose()
        If pdaSock.SocketState Then pdaSock.xClose()
    End Sub


#Region "Listen Sockets"

    Private Sub elsListSock_ConnectionRequest(ByVal Handle As Integer) _
        Handles elsListSock.ConnectionRequest
        ' Only one ELS client at a time: a further request is accepted and immediately closed, so
        ' it is rejected rather than left pending.
        If elsConnected Then
            Dim x As System.Net.Sockets.Socket
            x = elsListSock.Accept(Handle)
            x.Close()
            x = Nothing
        Else
            elsSock.AcceptedSocket = elsListSock.Accept(Handle)
            elsConnected = True
            HandleTrayIcon()
        End If
    End Sub

    Private Sub elsListSock_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) _
    Handles elsListSock.xError
    'this event is raised if any errors occur.
        If Number = &H2740 Then
            Err.Raise(
                Number, Source, Description)
        Else
            RaiseHandledError(
            Number, Source, Description, "ELS_ListSocket_Error")
        End If
    End Sub

    Private Sub pdaListSock_ConnectionRequest(ByVal Handle As Integer) Handles pdaListSock.ConnectionRequest
        If pdaConnected Then
            Dim x As System.Net.Sockets.Socket
            x = pdaListSock.Accept(Handle)
            x.Close()
            x = Nothing
        Else
            pdaSock.AcceptedSocket = pdaListSock.Accept(Handle)
            pdaConnected = True
            HandleTrayIcon()
        End If
    End Sub

    Private Sub pdaListSock_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) Handles pdaListSock.xError
        If Number = &H2740 Then
            Err.Raise(
                Number, Source, Description)
        Else
            RaiseHandledError(
            Number, Source, Description, "PDA_ListSock_Error")
        End If
    End Sub

#End Region

#Region "Connect Sockets"
    ''' <summary>
    ''' Relays ELS data to the PDA client; if no PDA client is connected, the data is discarded.
    ''' </summary>
    Private Sub elsSock_DataArrival(ByVal bytesTotal As Integer) Handles elsSock.DataArrival
        Dim data As String
        data = ""
        elsSock.GetData(data)
        If pdaConnected Then pdaSock.SendData(data)
    End Sub

    Private Sub elsSock_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) Handles elsSock.xError

    End Sub

    ''' <summary>
    ''' Closing is deferred to Timer1, which calls xClose and clears elsConnected.
    ''' </summary>
    Private Sub elsSock_Close() Handles elsSock.Close
        elsDisconnected = True
    End Sub

    Private Sub pdaSock_DataArrival(ByVal bytesTotal As Integer) Handles pdaSock.DataArrival
        Dim data As String
        data = ""
        pdaSock.GetData(data)
        If elsConnected Then elsSock.SendData(data)
    End Sub

    Private Sub pdaSock_xError(ByVal Number As Integer, ByVal Description As String, ByVal Source As String) Handles pdaSock.xError

    End Sub

    Private Sub pdaSock_Close() Handles pdaSock.Close
        pdaDisconnected = True
    End Sub

#End Region


    ''' <summary>
    ''' Menu actions start a one-shot 100 ms timer, so the form is shown or the application exits
    ''' after the click handler and menu have finished.
    ''' </summary>
    Private Sub cmStrip1_show_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmStrip1_show.Click
        ShowTimer.Interval = 100
        ShowTimer.Start()
    End Sub
    Private Sub cmStrip1_exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmStrip1_exit.Click
        ExitTimer.Interval = 100
        ExitTimer.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' busy keeps a tick from re-running the body while an earlier one is still inside it, for
        ' example during the pauses.
        Static busy As Boolean
        If busy Then Exit Sub
        busy = True
        ' Runs once after the first Shown: wait, create the tray icon, wait, hide the form, then
        ' clear the flag.
        If SetNotifyIcon Then pause(400) : NotifyIcon() : pause(2000) : Me.Visible = False : SetNotifyIcon = False
        If elsDisconnected Then
            elsSock.xClose() : elsConnected = False : elsDisconnected = False
            HandleTrayIcon()
        End If
        If pdaDisconnected Then
            pdaSock.xClose() : pdaConnected = False : pdaDisconnected = False
            HandleTrayIcon()
        End If
        busy = False
    End Sub

    Private Sub ShowTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowTimer.Tick
        ShowTimer.Stop()
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
        Me.BringToFront()
    End Sub

    Private Sub ExitTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitTimer.Tick
        ExitTimer.Stop()
        Application.Exit()
    End Sub

End Class
