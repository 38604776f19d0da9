' Edits one line's row in quadalin.Lines and manages that line's devices and process from a modal
' form. Load builds the fixed controls. Shown then either reads the row into ar (update) or picks
' the first free line number and fills ar with defaults (insert), and GetAndSetLineStatus sets the
' buttons from the line's current status. cmdOkX_Click validates the boxes and writes an UPDATE or
' INSERT, then rebuilds the main form's lists and broadcasts a command. The context-menu handlers
' change, reassign or detach the selected devices inside one database transaction and send online
' commands. MousePointer doubles as a busy flag that several handlers test, and a disabled Esc
' button blocks closing.
Imports VB = Microsoft.VisualBasic

Partial Friend Class lineF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Number of columns in a quadalin.Lines row as this form handles it. ar is filled at indexes 1
    ''' to 14, and the insert statement supplies exactly 14 values in the same order: 1 line number,
    ''' 2 description, 3 PC name, 4 and 5 COM digits, 10 reader directory, 11 IP, 12 change date, 13
    ''' user.
    ''' </summary>
    Private Const MAX_TABLE_FIELDS As Short = 14

    ''' <summary>
    ''' Highest index of the txtEdit array. Load clears boxes 0 to MAX_EDIT: box 0 shows the line
    ''' number, 1 the description, 2 the PC name and 3 the reader directory.
    ''' </summary>
    Private Const MAX_EDIT As Short = 3
    '
    Private f As findlvF
    ''' <summary>
    ''' Row snapshot indexed 1 to MAX_TABLE_FIELDS, with index 0 unused. Shown fills it from the
    ''' database or with insert defaults. cmdOkX_Click and cbCOM_SelectedIndexChanged compare
    ''' against it to detect which values the user changed.
    ''' </summary>
    Private ar() As String
    ''' <summary>
    ''' Records how the form is being closed. Load sets ulLoading, Shown sets ulUser when it
    ''' finishes, the Esc and Ok paths set ulCancel and ulOk, and Unload sets ulUnload.
    ''' txtEdit_Leave only reacts while it is 0.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
    ''' <summary>
    ''' IP shown for the line. It comes from column 11 of the row, otherwise from a lookup by PC
    ''' name, and is replaced by the card picked in cmdNet_Click.
    ''' </summary>
    Private LineIP As String '5.6.2
    ''' <summary>
    ''' Line being edited. A caller sets it through UsedLineNr; in insert mode Shown overwrites it
    ''' with the first free number from 1 to 16. Online commands aimed at the whole line pass it
    ''' negated.
    ''' </summary>
    Private LineNr As Integer
    ''' <summary>
    ''' Index of the status column in lvDevices: 4 when Load adds the optional area column,
    ''' otherwise 3.
    ''' </summary>
    Private SubItemStatus As Integer

    ''' <summary>
    ''' Backing value of MousePointer. Besides choosing the cursor, it acts as the busy flag that
    ''' several handlers test before doing anything.
    ''' </summary>
    Private FormMousePtr As Integer
    Private FormHelpContextID As Integer

    ''' <summary>
    ''' True when the PC name box names a machine other than this PC; CheckIfRemoteLine recomputes
    ''' it.
    ''' </summary>
    Private IsRemoteLine As Boolean
    ''' <summary>
    ''' Shown sets these two so that at most one of them is True. cmdUM is shown only when one of
    ''' them is, and cmdUM_Click passes IsAcmLine on.
    ''' </summary>
    Private IsPtgLine As Boolean
    Private IsAcmLine As Boolean
    ''' <summary>
    ''' Guards Load against running twice on one instance; Disposed resets it.
    ''' </summary>
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Closes the form with UnloadMode ulUnload. The device list and find form are released here
    ''' only when FormLoaded is already False, which is the case after Disposed or before Load has
    ''' run.
    ''' </summary>
    Public Sub Unload()
        If Not FormLoaded Then
            lvDevices.Clear(True)
            ELS5_FCT.UnloadNewFindLvF(f)
        End If
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps the numeric cursor codes 0, 11 and 13 to the default, wait and app-starting cursors.
    ''' Any other value raises run-time error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Cursor = Cursors.Default
                Case 11
                    Cursor = Cursors.WaitCursor
                Case 13
                    Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Must be set by the caller before the form is shown in update mode, because Load, Shown and
    ''' every handler read LineNr.
    ''' </summary>
    Public WriteOnly Property UsedLineNr() As Integer
        Set(ByVal Value As Integer)
            LineNr = Value
        End Set
    End Property

    ''' <summary>
    ''' Load sets this to 8300, and F1 in lineF_KeyDown passes it to els5F.ShowHelpContextID.
    ''' </summary>
    Public Property HelpContextID() As Integer
        Get
            HelpContextID = FormHelpContextID
        End Get
        Set(ByVal value As Integer)
            FormHelpContextID = value
        End Set
    End Property

    ' 5.6.2
    Private Sub ReceiveRtfFile()
        '
        Dim Retries As Integer
        ' Holding Ctrl when the method starts selects prefix B and the els5psrv file name instead
        ' of A and els5line. The key state is read once here and reused at the end.
        Dim Prefix As String = "A"
        Dim CtrlDown As Boolean = My.Computer.Keyboard.CtrlKeyDown
        If CtrlDown Then
            Prefix = "B"
        End If
        Dim Listener As System.Net.Sockets.TcpListener = Nothing
        Dim Client As System.Net.Sockets.Socket = Nothing
        ' Listens on all local IPv4 interfaces; the port actually bound is sent to the line inside
        ' the command string.
        Dim LocalAddr As System.Net.IPAddress = System.Net.IPAddress.Parse("0.0.0.0")
        ' Starting port. Each bind failure with socket error code 10048 moves on to the next port.
        Dim Port As Integer = 18030
        Dim LocalIP As String
        Dim Cmd As String
        Dim Buffer() As Byte
        Dim Chunk() As Byte
        Dim Content As System.IO.MemoryStream
        Dim Received As Integer
        Dim Avail As Integer
        Dim FileLen As Integer
        Dim FileName As String
        Dim FileNr As Integer
        '
        Do
            Try
                Listener = New System.Net.Sockets.TcpListener(LocalAddr, Port)
                Listener.Start()
                Exit Do
            Catch ex As System.Net.Sockets.SocketException
                ' Only this error code leads to another port. For any other code the listener is
                ' stopped and the error is re-raised with the socket message, so
                ' cmdRecvRtf_Click's handler displays it.
                If ex.ErrorCode <> 10048 Then
                    Listener.Stop()
                    Listener = Nothing
                    Err.Raise(ex.ErrorCode, , ex.Message)
                    Exit Sub
                End If
                Port += 1
                Retries += 1
                ' Retries counts failed ports. After the 33rd failure, the last port tried being
                ' 18062, the user is told and the method returns without raising.
                If Retries > 32 Then
                    MsgBox1("Unable to start TcpListener.!", MsgBoxStyle.Exclamation, "")
                    Exit Sub
                End If
                ' The failed listener is stopped and dropped before the loop builds a new one on
                ' the incremented port.
                Listener.Stop()
                Listener = Nothing
            End Try
        Loop
        '
        If DOMCOM1.xsock5.LocalHostIP2 <> "" AndAlso Not LINE1.SelectNetworkCardDialog() Then
            ' When a second local host IP is configured, the user must pick a network card first;
            ' cancelling stops the listener and beeps.
            Listener.Stop()
            Call ELS5_FCT.BeepZ()
            Exit Sub
        End If
        '
        If DOMCOM1.xsock5.LocalHostIP2 <> "" Then
            ' The advertised address is the configured second host IP if there is one, otherwise
            ' Get_RemoteIP called with an empty host name.
            LocalIP = DOMCOM1.xsock5.LocalHostIP2
        Else
            Dim IpFct As New IP_FCT
            LocalIP = IpFct.Get_RemoteIP("", 0)
        End If
        '
        Cmd = Prefix & LocalIP & ":" & CStr(Port)
        ' Cmd is the prefix, the local IP, a colon and the port; for example, with prefix A and
        ' port 18031 it starts with A and ends in ':18031'. It goes out as an SF command addressed
        ' to the line by its negated number.
        Call ONLINE.Send_OnlineCmd("SF", 0 - LineNr, 0, Cmd, True, 0, False)
        '
        ELS_5.xTimer1(15000, 1)
        ' Waits for the line to connect back. The loop keeps the UI responsive and ends on the
        ' first pending connection, or when xTimer1, armed with 15000, reports expiry. Only one
        ' connection is accepted.
        Do While Not ELS_5.xTimer1(0, 2)
            Call ELS5_FCT.DoEvents(True)
            If Listener.Pending() Then
                Client = Listener.AcceptSocket()
                Exit Do
            End If
        Loop
        ' Stopping the listener closes only the listening socket, so the transfer continues on the
        ' accepted Client.
        Listener.Stop()
        '
        If Client Is Nothing Then
            ' With no connection in time the user sees LG(749) and no file is written.
            MsgBox1(LG(749), MsgBoxStyle.Exclamation, "")
        Else
            ' Laenge lesen
            ELS_5.xTimer1(4000, 1)
            ' -1 marks that no length has been read. If Available is anything other than exactly 4
            ' when data first arrives, or the 4000 timer runs out first, the loop ends with
            ' FileLen still -1.
            FileLen = -1
            Buffer = New Byte(3) {}
            Do While Not ELS_5.xTimer1(0, 2)
                Call ELS5_FCT.DoEvents(True)
                Avail = Client.Available
                If Avail > 0 Then
                    If Avail <> 4 Then Exit Do
                    Avail = Client.Receive(Buffer, 4, System.Net.Sockets.SocketFlags.None)
                    ' The four length bytes are formatted with hex0 in the order received, byte 0
                    ' first, and the joined string is parsed by valHexStrI. Byte 0 therefore forms
                    ' the leading, most significant part of the length.
                    FileLen = ELS5_FCT.valHexStrI(ELS5_FCT.hex0(Buffer(0), 2) & ELS5_FCT.hex0(Buffer(1), 2) & _
                                                  ELS5_FCT.hex0(Buffer(2), 2) & ELS5_FCT.hex0(Buffer(3), 2))
                    Exit Do
                End If
            Loop
            '
            If FileLen < 1 Then
                ' A length below 1, including a timeout or a wrongly sized first packet, closes
                ' the socket without any reply.
                Client.Close()
            Else
                ' ACK!
                Buffer(0) = 65
                ' These four bytes are sent back only once a positive length has been read, and
                ' the body is read only after they are sent.
                Buffer(1) = 67
                Buffer(2) = 75
                Buffer(3) = 33
                Client.Send(Buffer, 4, System.Net.Sockets.SocketFlags.None)
                '
                ELS_5.xTimer1(4000, 1)
                ' The body is collected in memory. xTimer1 is re-armed with 4000 after every
                ' chunk, so the limit applies to each pause between chunks rather than to the
                ' whole transfer.
                Content = New System.IO.MemoryStream()
                Received = 0
                Do While Not ELS_5.xTimer1(0, 2)
                    Call ELS5_FCT.DoEvents(True)
                    Avail = Client.Available
                    If Avail > 0 Then
                        ' Each read takes exactly what is available, as long as the total stays
                        ' within FileLen. With FileLen 1000, chunks of 600 and 400 end the loop;
                        ' 600 followed by 500 available bytes closes the socket and jumps to
                        ' GetOut without writing a file.
                        If Received + Avail <= FileLen Then
                            Chunk = New Byte(Avail - 1) {}
                            Avail = Client.Receive(Chunk, 0, Avail, System.Net.Sockets.SocketFlags.None)
                            Content.Write(Chunk, 0, Avail)
                            Received += Avail
                            If Received = FileLen Then Exit Do
                            ELS_5.xTimer1(4000, 1)
                        Else
                            Client.Close()
                            Content.Dispose()
                            GoTo GetOut
                        End If
                    End If
                Loop
                ' After the loop the socket is closed and whatever was collected becomes the file
                ' content.
                Client.Close()
                Buffer = Content.ToArray()
                Content.Dispose()
                '
                If CtrlDown Then
                    ' The file is placed in ELS_5.AppDir, with ELS_5.TS_SESSION_ID in front of the
                    ' fixed name.
                    FileName = ELS_5.AppDir & ELS_5.TS_SESSION_ID & "els5psrv.$$$"
                Else
                    FileName = ELS_5.AppDir & ELS_5.TS_SESSION_ID & "els5line.$$$"
                End If
                '
                FileNr = FreeFile()
                ' Opening for Output and closing at once empties any earlier file. Binary mode
                ' alone would write from the start but keep the trailing bytes of a longer old
                ' file.
                FileOpen(FileNr, FileName, OpenMode.Output)
                FileClose(FileNr)
                FileNr = FreeFile()
                ' The received bytes are then written in Binary mode to the now empty file.
                FileOpen(FileNr, FileName, OpenMode.Binary)
                FilePut(FileNr, Buffer)
                FileClose(FileNr)
                '
                If CtrlDown Then
                    ' Runs capt5psrv.exe with the file path as its argument and waits up to 2000
                    ' ms for it to finish.
                    Shell("capt5psrv.exe " & FileName, AppWinStyle.NormalFocus, True, 2000)
                Else
                    Shell("capt5psrv.exe " & FileName, AppWinStyle.NormalFocus, True, 2000)
                End If
            End If
        End If
        '
GetOut:
        ' Both the normal end and the oversize exit land here; the sockets were already closed, so
        ' only the references are dropped.
        Client = Nothing
        Listener = Nothing
    End Sub

    ' Leser
    Private Sub CheckIfRemoteLine()

        Dim x As String

        x = Trim(txtEdit(2).Text)
        If x = "" Then
            '9.4.2014
            If LINE1.MultiLine AndAlso Not ELS_5.SQLCLIENT Then
                txtEdit(2).Text = ELS_5.PC_NAME  'like LineF_Shown
                '5.6.2
                If LineNr = 1 Then
                    If Trim(txtEdit(3).Text) = "" Then
                        txtEdit(3).Text = ELS_5.AppDir0
                    End If
                End If
                '5.6.2
            End If
            IsRemoteLine = False
        Else
            ' Otherwise the line is remote exactly when the name differs from PC_NAME under
            ' StrUnEqual's comparison.
            IsRemoteLine = StrUnEqual(x, ELS_5.PC_NAME)
        End If

    End Sub

    ''' <summary>
    ''' Switches the selected devices between active and inactive in one database transaction. After
    ''' the optional Yes/No question it decides on replication, then for each device reads type,
    ''' client number and status, writes the new status and sends online commands. Any lookup or
    ''' SetDeviceStatus failure rolls back and returns False. On commit the status texts are updated
    ''' and True is returned; a declined question returns False before the cursor changes.
    ''' </summary>
    Private Function StatusAendern(ByVal DoActivate As Boolean, _
                                    Optional ByVal abfragen As Boolean = True _
                                    ) As Boolean
        '
        Dim x As String
        Dim y As String
        Dim DeviceTyp As String
        Dim AbortFunc As Boolean
        Dim StatusAbort As Boolean
        Dim DeviceNr As Integer
        Dim Stat As Integer
        Dim Mand As Integer
        Dim Item As System.Windows.Forms.ListViewItem
        '
        Dim i As Integer
        Dim Replication As Boolean
        '
        If abfragen Then
            ' Column 3 of the selected rows, joined with commas, is inserted into the question
            ' text.
            x = lvDevices.SelectedItemsString(3, ",")
            If DoActivate Then
                y = using1S(LG(263), x)
            Else
                y = using1S(LG(264), x)
            End If
            If MsgBox1(y, vbQuestion Or vbYesNo, "") <> vbYes Then Exit Function
        End If
        '
        MousePointer = 11
        '

        '11.3.2010
        Replication = False
        ' Replication is chosen only when all rows, or all but one, are selected, more than four
        ' are selected, and DeviceTypExists reports none of the listed types. For example, 9 of 10
        ' rows qualifies, while 8 of 10 rows or 4 of 4 rows does not.
        With lvDevices

            If .SelectCount = .ListItems.Count Or ( _
                                              .SelectCount = .ListItems.Count - 1) _
                                            Then
                If .SelectCount > 4 Then
                    Replication = Not DEVICE1.DeviceTypExists("'50','53','58','5C','62','71'", AbortFunc)
                End If
            End If
        End With
        '11.3.2010

        For i = 0 To lvDevices.SelectCount - 1
            '
            Item = lvDevices.SelectedItems.Item(i)
            '
            DeviceNr = ELS5_FCT.valI(Item.SubItems(1).Text, False)
            ' The device number comes from subitem 1 of each selected row.
            DeviceTyp = DEVICE1.Get_DeviceTyp(DeviceNr, AbortFunc)
            If AbortFunc Then GoTo GetOutFalse
            Mand = MANDANT1.Get_Device_Mandant(DeviceNr, AbortFunc)   ' Mandant des Device
            If AbortFunc Then GoTo GetOutFalse
            '
            Stat = DEVICE1.Get_Device_Status(DeviceNr, AbortFunc)
            If AbortFunc Then GoTo GetOutFalse
            '
            If DoActivate Then
                ' Only 0 to 1 on activate and 1 to 0 on deactivate are real changes. Any other
                ' stored status becomes -1, which skips SetDeviceStatus for that device but not
                ' the commands sent below.
                If Stat = 0 Then
                    Stat = 1    ' active
                Else
                    Stat = -1   ' error !
                End If
            Else
                If Stat = 1 Then
                    Stat = 0    ' inactive
                Else
                    Stat = -1   ' error !
                End If
            End If
            '
            If Stat <> -1 Then
                ' The main form's lv2 item is looked up by the key 'D-<type>-<number>' and handed
                ' to SetDeviceStatus; it is Nothing when that key is absent.
                y = using2S("D-#-#", DeviceTyp, CStr(DeviceNr))
                If els5F.lv2.ItemExists(y) Then
                    Item = els5F.lv2.ListItems.Item(y)

                Else
                    Item = Nothing
                End If

                If Not ONLINE.SetDeviceStatus(Item, _
                                          DeviceNr, _
                                          Stat, _
                                          LineNr, _
                                          bediener, _
                                          Mand, _
                                          True, _
                                          False, _
                                          StatusAbort) _
                                            Then GoTo GetOutFalse
                '
            End If
            '
            '11.3.2010
            If Replication Then
                ' With replication each device gets R1 with argument 1 for activate and 0 for
                ' deactivate: CInt(True) is -1, which Math.Abs turns into 1, and CInt(False) is 0.
                Call ONLINE.Send_OnlineCmd("R1", _
                              DeviceNr, _
                              0, _
                              CStr(Math.Abs(CInt(DoActivate))), _
                              False, _
                              0, _
                              False)

            Else
                '29.1.2012
                Call ONLINE.Send_OnlineCmd("RD", _
                              DeviceNr, _
                              0, _
                              "null", _
                              False, _
                              0, _
                              False)


                ' Without replication every device gets RD. Devices that MIFARE1.IsMifareDevice
                ' accepts also get R2 with '1' or '0' plus the line number.
                If MIFARE1.IsMifareDevice(DeviceTyp, True) Then
                    If DoActivate Then
                        Call ONLINE.Send_OnlineCmd("R2", _
                              DeviceNr, _
                              0, _
                              "1", _
                              False, _
                              LineNr, _
                              False)
                    Else
                        Call ONLINE.Send_OnlineCmd("R2", _
                              DeviceNr, _
                              0, _
                              "0", _
                              False, _
                              LineNr, _
                              False)
                    End If
                End If
                '29.1.2012
            End If
            '11.3.2010
        Next
        '11.3.2010
        If Replication Then
            '                                 DeviceNr
            Call ONLINE.Send_OnlineCmd("R1", _
                          0 - LineNr, _
                          0, _
                          "null", _
                          False, _
                          0, _
                          False)

        End If
        '11.3.2010


        If Not DATABASE.Commit Then
            ' A failed commit is rolled back and the function returns False. When replicating, the
            ' single line-wide R1 with the negated line number has already been sent after the
            ' loop.
            Call DATABASE.Rollback()

        Else
            '
            For i = 0 To lvDevices.SelectCount - 1
                '
                Item = lvDevices.SelectedItems.Item(i)
                '
                If DoActivate Then
                    ' The list text changes only after a successful commit; SubItemStatus selects
                    ' the right column whether or not the area column exists.
                    Item.SubItems(SubItemStatus).Text = LG(249)
                Else
                    Item.SubItems(SubItemStatus).Text = LG(248)
                End If
                '
            Next
            '
            StatusAendern = True
            '
        End If
        '
GetOut:
        ' Every path, including GetOutFalse after its rollback, restores the default cursor here.
        MousePointer = 0
        Exit Function
        '
GetOutFalse:
        Call DATABASE.Rollback()
        GoTo GetOut
        '
    End Function

    ''' <summary>
    ''' Reads the line's status text and derives the form state from it. It returns False only when
    ''' the read aborts, and Shown then closes the form with Abort. While the text equals LG(1110),
    ''' editing is locked and Start/Stop offers the stop action with Tag '1'; otherwise it offers
    ''' start with Tag '0'. cmdStartStop_Click and cmdUM_Click read that Tag.
    ''' </summary>
    Private Function GetAndSetLineStatus() As Boolean
        '
        Dim AbortFunc As Boolean
        Dim LS As Integer
        Dim txt As String
        '
        txt = LINE1.Get_LineStat(LineNr, LS, AbortFunc, "x", "x")
        '
        If Not AbortFunc Then
            '
            cmdOk.Enabled = txt <> LG(1110)
            cbCOM(0).Enabled = cmdOk.Enabled
            cbCOM(1).Enabled = cmdOk.Enabled
            '
            If cmdOk.Enabled Then
                cmdStartStop.Text = RemoveShortCut(els5F.mLine_Start.Text)
                cmdStartStop.Tag = "0"
                cmdRecvRtf.Visible = False
            Else
                ' In the locked state the receive button appears only on multi-line installations,
                ' and only for an SQL client or a remote line.
                cmdStartStop.Text = RemoveShortCut(els5F.mLine_Stop.Text)
                cmdStartStop.Tag = "1"
                '
                cmdRecvRtf.Visible = (SQLCLIENT OrElse IsRemoteLine) AndAlso LINE1.MultiLine
                '
            End If
            '
            txtEdit(1).ReadOnly = Not cmdOk.Enabled
            '
            If txtEdit(1).ReadOnly Then
                ' Read-only text is fully selected and gets a different back colour from the
                ' editable state, and focus moves to Esc when Esc is enabled.
                txtEdit(1).SelectionStart = 0
                txtEdit(1).SelectionLength = Len(txtEdit(1).Text)
                txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)
                If cmdEsc.Enabled Then cmdEsc.Focus()
            Else
                txtEdit(1).BackColor = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
            End If
            '
            If CStr(Me.Tag) = "update" Then
                ' In update mode the status text goes into the frame caption and into Frame1.Tag.
                ' cmdStartStop_Click later compares that Tag with LG(1110) and writes it into the
                ' main lists.
                Frame1.Text = ("[" & LG(206)) & " : " & txt & "]"
                Frame1.Tag = txt
            End If
            '
            GetAndSetLineStatus = True
        End If
        '
    End Function

    ''' <summary>
    ''' In update mode Start/Stop is enabled only while both combos still match the stored COM
    ''' digits ar(4) and ar(5), so the line cannot be started or stopped with unsaved port changes.
    ''' The busy test also skips the selections Shown makes under the wait cursor.
    ''' </summary>
    Private Sub cbCOM_SelectedIndexChanged(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) _
                                             Handles cbCOM.SelectedIndexChanged
        '
        Dim Cancel0 As Boolean
        Dim Cancel1 As Boolean
        Dim Index As Short = cbCOM.GetIndex(DirectCast(sender, System.Windows.Forms.ComboBox))
        '
        If MousePointer <> 0 Then Exit Sub

        If CStr(Me.Tag) = "update" Then
            ' The last character of the item text is the port digit, because the items are
            ' LG(1121) followed by 1 to 8.
            Cancel0 = StrUnEqual(VB.Right(cbCOM(0).Text, 1), ar(4))
            Cancel1 = StrUnEqual(VB.Right(cbCOM(1).Text, 1), ar(5))
            cmdStartStop.Enabled = Not (Cancel0 Or Cancel1)
        End If
        '
    End Sub

    Private Sub cbCOM_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCOM.Enter
        '
        Dim Index As Short = cbCOM.GetIndex(DirectCast(sender, System.Windows.Forms.ComboBox))

        ' A disabled combo that gets focus passes it on with a Tab key press.
        If Not cbCOM(Index).Enabled Then
            SendKeys.Send("{Tab}")
        End If
        '
    End Sub

    Private Sub cbCOM_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbCOM.KeyDown
        '
        Dim Index As Short = cbCOM.GetIndex(DirectCast(sender, System.Windows.Forms.ComboBox))

        If cbCOM(Index).Enabled Then
            If Not (e.Shift Or e.Control Or e.Alt) Then
                '
                If e.KeyCode = Windows.Forms.Keys.Delete Then
                    ' Delete without modifiers clears the selection. cmdOkX_Click then refuses an
                    ' empty first combo, while an empty second combo is stored as null on insert.
                    cbCOM(Index).SelectedIndex = -1
                End If

            End If
        End If
        '
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        ' Setting DialogResult closes the modal form through FormClosing, which refuses only while
        ' Esc is disabled.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Validates the boxes and writes the line row, in a fixed order. It sanitizes the boxes,
    ''' checks required fields and directory rules, checks the first COM port, runs the
    ''' duplicate-directory and server-file checks for a line on this PC, and updates the ini file
    ''' for a single local line. It then runs an UPDATE of the changed columns or an INSERT of a
    ''' full row. On success the main lists are rebuilt, RL is broadcast and DialogResult OK closes
    ''' the form; any failure resets the cursor and leaves the form open.
    ''' </summary>
    Private Sub cmdOkX_Click()
        '
        Dim DeviceTyp As String
        Dim where As String
        Dim x As String
        Dim AbortFunc As Boolean
        Dim i As Short
        Dim X1 As Boolean
        Dim X2 As Boolean
        Dim COM1 As String
        Dim COM2 As String
        Dim txt As String
        Dim tbl, columns As String
        '

        For i = 1 To 3

            ' Each box is passed through DATABASE.CheckSql and written back. The PC name is also
            ' lowercased, so the comparisons and the stored value use lowercase.
            txt = DATABASE.CheckSql(txtEdit(i).Text, True)
            If i = 2 Then
                txtEdit(i).Text = LCase(txt)
            Else
                txtEdit(i).Text = txt
            End If

        Next
        '
        For i = 1 To 3

            txt = txtEdit(i).Text
            ' The description is always required. The PC name is required only when this PC has a
            ' name, and the reader directory only for a local line. Each failure beeps, focuses
            ' the box or the directory button, and returns before the cursor changes.
            If txt = "" Then
                If i = 1 Then
                    Call ELS5_FCT.BeepZ()
                    Me.txtEdit(1).Focus()
                    Exit Sub
                ElseIf i = 2 Then
                    If PC_NAME <> "" Then
                        Call ELS5_FCT.BeepZ()
                        Me.txtEdit(2).Focus()
                        Exit Sub
                    End If
                ElseIf i = 3 Then
                    If Not IsRemoteLine Then  '5.6.2
                        Call ELS5_FCT.BeepZ()
                        Me.cmdLine.Focus()
                        Exit Sub
                    End If
                End If

            End If
        Next
        '

        '9.4.2014
        If IsRemoteLine Then
            ' A remote line being inserted keeps no directory. A local directory must not contain
            ' characters that ContainsUnicodeChar reports.
            If CStr(Me.Tag) = "insert" Then
                If Me.txtEdit(3).Text <> "" Then Me.txtEdit(3).Text = ""
            End If

        Else
            ' 4.6.2012
            If Me.txtEdit(3).Text <> "" Then
                If ContainsUnicodeChar(Me.txtEdit(3).Text) Then
                    MsgBox1(LG(1562) & vbCrLf & _
                            "(" & Me.txtEdit(3).Text & ")", vbExclamation, "")
                    Me.txtEdit(3).Focus()
                    Exit Sub
                End If

            End If
        End If
        '

        If cbCOM(0).SelectedIndex = -1 Then
            ' A first COM port must be selected.
            Call ELS5_FCT.BeepZ()
            Me.cbCOM(0).Focus()
            Exit Sub
        End If
        '
        MousePointer = 11
        '
        If StrEqual(txtEdit(2).Text, ELS_5.PC_NAME) Then

            ' For a line on this PC, the query looks for another line on the same PC with the same
            ' directory. A non-empty result is that line's number, and it appears in the message.
            txt = txtEdit(3).Text

            tbl = "LineNr"
            where = using2S("where LineNr <> # and LX_C1 = #", _
                            CStr(LineNr), AddHk(txt))
            where = where & using1S(" and PC_Name=#", AddHk(ELS_5.PC_NAME))

            tbl = Get_Field("quadalin.Lines", tbl, where, AbortFunc, False)
            If AbortFunc Then GoTo GetOut

            If tbl <> "" Then
                MsgBox1(using2S(LG(1134), _
                    DATABASE.AddChr34(txt), tbl), vbExclamation, "")
                Me.cmdLine.Focus()
                GoTo GetOut
            End If

            ' CheckLineServerFiles gets the lowercased AppDir0, the directory and the line number;
            ' False stops the save.
            If Not LINE1.CheckLineServerFiles( _
                            LCase(ELS_5.AppDir0), _
                            txt, LineNr) Then GoTo GetOut
        End If


        ' The COM digits also go to the ini file and to DOMCOM1.xxCOM(2) and (3) only with exactly
        ' one line, when updating a local line, and when not an SQL client. An empty second combo
        ' leaves its setting untouched.
        If (LINE1.xLineCount = 1) Then
            If (SQLCLIENT Or IsRemoteLine Or CStr(Me.Tag) = "insert") = False Then

                COM1 = VB.Right(cbCOM(0).Text, 1)
                ELS_5.WriteIniString( _
                            ELS_5.ELS5_Inifile, _
                               "Settings", "DeviceXX_ComPort", COM1)
                DOMCOM1.xxCOM(2) = valI(COM1, False)


                COM2 = VB.Right(cbCOM(1).Text, 1)
                If COM2 <> "" Then
                    ELS_5.WriteIniString( _
                                ELS_5.ELS5_Inifile, _
                                    "Settings", "Mod_ISDN_ComPort", COM2)
                    DOMCOM1.xxCOM(3) = valI(COM2, False)
                End If
            End If
        End If


        Select Case CStr(Me.Tag)
            '
            Case "update"
                '
                X1 = StrUnEqual(txtEdit(1).Text, ar(2))
                X2 = StrUnEqual(txtEdit(2).Text, ar(3))
                '
                Dim X3, X4, X5 As Boolean
                X3 = txtEdit(3).Text <> ar(10)
                '
                COM1 = VB.Right(cbCOM(0).Text, 1)
                X4 = StrUnEqual(COM1, ar(4))
                '
                COM2 = VB.Right(cbCOM(1).Text, 1)
                X5 = StrUnEqual(COM2, ar(5))
                '
                If Not (X1 Or X2 Or X3 Or X4 Or X5) Then
                    MousePointer = 0
                    cmdEsc_Click(cmdEsc, New System.EventArgs)
                    Exit Sub
                Else
                    ' x collects 'column=value,' pieces. txt collects a readable 'old -> new'
                    ' list, joined by AddByComma, which SQL_ExecUpdateStatement receives as the
                    ' change text.
                    x = ""
                    txt = ""
                    ' 

                    If X1 Then
                        x = x & "Beschreibung=" & AddHk(txtEdit(1).Text) & ","
                        txt = using2S("# -> #", ar(2), txtEdit(1).Text)
                    End If
                    '
                    If X2 Then
                        ' DeviceTyp and, below, where are reused as scratch strings for values and
                        ' messages here, not for device types or filters.
                        DeviceTyp = AddHk(txtEdit(2).Text)
                        x = x & "PC_Name=" & DeviceTyp & ","
                        txt = ELS_5.AddByComma(txt, using2S("# -> #", ar(3), txtEdit(2).Text))
                    End If
                    '
                    If X3 Then
                        DeviceTyp = DATABASE.EncloseOrNull(txtEdit(3).Text)
                        x = x & "LX_C1=" & DeviceTyp & ","
                        txt = ELS_5.AddByComma(txt, using2S("# -> #", ar(10), txtEdit(3).Text))
                    End If


                    '
                    If X4 Then
                        x = x & "LX_S1=" & DATABASE.EncloseOrNull(COM1) & ","
                        where = using2S("# -> #", ar(4), COM1)
                        txt = ELS_5.AddByComma(txt, LG(1113) & " " & LG(1121) & where)
                    End If
                    '
                    If X5 Then
                        x = x & "LX_S2=" & DATABASE.EncloseOrNull(COM2) & ","
                        where = using2S("# -> #", ar(5), COM2)
                        txt = ELS_5.AddByComma(txt, RemoveShortCut(LG(812)) & " " & LG(1121) & where)
                    End If

                    '
                    x = x & "letzteaenderung_am=now(*),"
                    x = x & using1S("letzteaenderung_von='#'", ELS_5.bediener)
                    DeviceTyp = using1S("set #", x)
                    where = " where LineNr=" & LineNr

                    columns = using1S("update # ", "quadalin.Lines")
                    columns = columns & DeviceTyp & where
                    '
                    where = using1I(LG(1116), LineNr)
                    If Not DATABASE.SQL_ExecUpdateStatement(where, "", txt, columns, 0, _
                                                    AbortFunc, bediener, _
                                                    MANDANT.MandantNr, True) Then

                        GoTo GetOut
                    End If
                    '
                End If
                '
            Case Else
                '
                where = cbCOM(0).Text
                ' An empty combo becomes the unquoted SQL null; otherwise the port digit goes in
                ' unquoted.
                If where = "" Then
                    COM1 = "null"
                Else
                    COM1 = VB.Right(where, 1)
                End If
                '
                where = cbCOM(1).Text
                If where = "" Then
                    COM2 = "null"
                Else
                    COM2 = VB.Right(where, 1)
                End If
                '
                where = LineNr & ","
                '
                where = where & ELS5_FCT.AddHk(txtEdit(1).Text) & ","
                ' The value list is positional and must match the table's 14 columns in order:
                ' line number, description, PC name, COM1, COM2, four nulls, directory, null for
                ' the IP, now(*), user and 0. Adding a column means changing this list and
                ' MAX_TABLE_FIELDS together.
                where = where & ELS5_FCT.AddHk(txtEdit(2).Text) & ","
                where = where & COM1 & ","
                where = where & COM2 & ","
                where = where & "null, null, null, null,"
                where = where & DATABASE.EncloseOrNull(txtEdit(3).Text) & ","
                where = where & "null,"
                where = where & "now(*),'" & bediener & "',0"
                '

                columns = using2S("insert into # values(#)", _
                                    "quadalin.Lines", _
                                        where)


                x = txtEdit(1).Text

                where = using1I(LG(1116), LineNr)
                If Not DATABASE.SQL_ExecInsertStatement( _
                                    where, _
                                    "", _
                                    x, _
                                    columns, _
                                    0, _
                                    AbortFunc, _
                                    bediener, _
                                    MANDANT.MandantNr, _
                                    True) Then GoTo GetOut
                ' After an insert the line list is read again, so the new line is known before the
                ' main lists are rebuilt.
                If Not LINE1.Read_Lines Then GoTo GetOut
                '
        End Select
        '
        Call LINE1.Get_Lines_lv12(els5F.lv1, els5F.lv2, LineNr, False)
        ' Both paths rebuild the main form's lv1 and lv2 for this line and broadcast RL with
        ' device 0.
        Call ONLINE.Send_OnlineCmd("RL", 0, 0, "null", True, 0, False)
        '
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub
GetOut:
        MousePointer = 0
        '
    End Sub

    ' Leser
    Private Sub cmdLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLine.Click
        '
        Dim DefaultDir As String

        ' Ignored with a beep while another action holds the wait cursor.
        If MousePointer <> 0 Then
            Call ELS5_FCT.BeepZ()
            Exit Sub
        End If

        '5.6.2
        If IsRemoteLine Then
            ' For a remote line the directory cannot be browsed here; the message names the line's
            ' PC instead.
            DefaultDir = LG(1120) & " ..."
            DefaultDir = DefaultDir & vbCrLf & vbCrLf & LG(401)
            DefaultDir = DefaultDir & vbCrLf
            DefaultDir = DefaultDir & "(" & Chr(160) & LG(1119) & ": " & txtEdit(2).Text & Chr(160) & ")"
            MsgBox1(DefaultDir, vbInformation, "")
            Exit Sub
        End If
        '

        If StrEqual(txtEdit(3).Text, "") Then
            ' The directory browser starts at the entered directory, or at AppDir0 when the box is
            ' empty, lowercased. Its choice comes back in ELS_5.SelectResult, which is cleared
            ' first so that a cancelled dialog changes nothing.
            DefaultDir = ELS_5.AppDir0
        Else
            DefaultDir = txtEdit(3).Text
        End If

        ELS_5.SelectResult = ""
        showdirF.UsedLabelText = using1I(LG(1133), LineNr)
        showdirF.Tag = LCase(DefaultDir)
        showdirF.ShowDialog()
        '
        Call ELS5_FCT.DoEvents(False)
        '
        Call showdirF.Unload()
        If ELS_5.SelectResult <> "" Then
            txtEdit(3).Text = ELS_5.SelectResult
        End If
        '

    End Sub

    ' 5.6.2
    Private Sub cmdRecvRtf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRecvRtf.Click
        '
        If MousePointer <> 0 Then
            Call ELS5_FCT.BeepZ()
            Exit Sub
        End If
        '
        MousePointer = 11
        ' With Esc disabled, FormClosing also refuses to close while the transfer runs. Errors
        ' jump to the handler, which resumes at GetOut, so Esc and the cursor are restored on
        ' every path.
        cmdEsc.Enabled = False
        '
        On Error GoTo Error_Renamed
        '
        ReceiveRtfFile()

GetOut:
        cmdEsc.Enabled = True
        MousePointer = 0
        Exit Sub


Error_Renamed:
        '
        Call ELS5_FCT.Display_ErrMsg(Err, Me.Name, "ReceiveRtfFile", "", False)
        '
        Resume GetOut
        '
    End Sub


    ''' <summary>
    ''' Re-entry guard for cmdOk_Click: a second click that arrives while cmdOkX_Click still runs,
    ''' for example with a message box open, is ignored.
    ''' </summary>
    Private bx As Boolean
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If Not bx Then
            bx = True
            cmdOkX_Click()
            bx = False
        End If
    End Sub

    Private Sub cmdNet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNet.Click
        '
        Dim Cards As String
        Dim IpAddr As String = ""
        Dim CardAbort, AbortFunc As Boolean
        '
        Dim CardCount As Integer
        Dim CardNr As Integer
        '
        If MousePointer <> 0 Then
            Call ELS5_FCT.BeepZ()
            Exit Sub
        End If
        '
        If PC_NAME = "" Then
            ' Without a name for this PC, no network browsing is offered.
            MsgBox1(LG(1109), vbInformation, "")
            Exit Sub
        End If

        SelectResult = ""
        ' The chooser starts at the entered PC name, lowercased, or at this PC's name when the box
        ' is empty.
        If txtEdit(2).Text = "" Then
            enumnetF.Tag = PC_NAME
        Else
            enumnetF.Tag = LCase(txtEdit(2).Text)
        End If
        enumnetF.ShowDialog()

        '
        Call ELS5_FCT.DoEvents(False)
        '
        Call enumnetF.Unload()
        '
        If SelectResult = "" Then
            ' A cancelled choice falls back to this PC's name only while editing is allowed and
            ' the line is local; otherwise nothing changes.
            If cmdOk.Enabled Then
                If Not IsRemoteLine Then
                    SelectResult = PC_NAME
                End If
            End If
        End If
        '
        If SelectResult = "" Then GoTo GetOut

        '
        txtEdit(2).Text = LCase(SelectResult)
        '
        Dim oldIsRemotLine As Boolean
        ' The remote flag from before the change is kept for the card decision below.
        oldIsRemotLine = IsRemoteLine
        '
        Call CheckIfRemoteLine()

        '
        If CStr(Me.Tag) = "update" Then
            Cards = ""
            CardCount = LINE1.NetworkCardCount(txtEdit(2).Text, Cards, CardAbort)
            ' In update mode a card choice is offered when the chosen PC has several network
            ' cards. It is also offered with one card when the line already stores an IP or was
            ' remote before; one card plus a stored IP sets CardCount to 2. The current LineIP is
            ' preselected, and a non-empty choice replaces it in the label.
            If CardCount = 1 Then
                IpAddr = LINE1.Get_LinePSrvIP2(LineNr, AbortFunc)
                If AbortFunc Then GoTo GetOut
                If IpAddr <> "" OrElse oldIsRemotLine Then CardCount = 2
            End If
            If CardCount > 1 Then
                IpAddr = LineIP
                Call LINE1.SelectNetworkCard(txtEdit(2).Text, IpAddr, CardNr, LineNr, True)
                If IpAddr <> "" Then
                    LineIP = IpAddr
                    lblIPAddress.Text = using1S(LG(185), LineIP)
                End If
            End If
        End If
        '
GetOut:
    End Sub

    ''' <summary>
    ''' Starts or stops the line's process depending on cmdStartStop.Tag, then polls the status and
    ''' refreshes the form and the main lists. Ok and Esc stay disabled during the run, which also
    ''' blocks closing. The final label re-enables Esc, and re-enables Ok unless Frame1.Tag equals
    ''' LG(1110).
    ''' </summary>
    Private Sub cmdStartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStartStop.Click
        '
        Dim DeviceTyp As String
        Dim i As Short
        Dim DebugP As String
        '
        '
        Dim Computer As String
        Dim AbortFunc As Boolean
        Dim LS As Integer
        '
        Dim where1 As String
        Dim Leser As String
        Dim Kommando As String
        Dim NewStatus As Boolean

        If MousePointer <> 0 Then
            Call ELS5_FCT.BeepZ()
            Exit Sub
        End If

        MousePointer = 11
        cmdOk.Enabled = False
        cmdEsc.Enabled = False

        If ELS_5.DO_DEBUGMODE Then
            DebugP = " /DEBUGMODE"
        Else
            DebugP = " "
        End If
        '

        Call LINE1.Get_LineStat(LineNr, LS, AbortFunc, "x", "x")
        If AbortFunc Then GoTo GetOut

        ' The PC name and, on multi-line setups, the reader directory are read fresh from the
        ' database and copied into the boxes, replacing unsaved edits.
        Computer = Get_Field("quadalin.Lines", "PC_Name", "where LineNr=" & LineNr, AbortFunc, False)
        If AbortFunc Then GoTo GetOut

        'Else Single-Reader LINE !
        If LINE1.MultiLine Then
            Leser = Get_Field("quadalin.Lines", "LX_C1", "where LineNr=" & LineNr, AbortFunc, False)
            If AbortFunc Then GoTo GetOut
        Else
            Leser = ""
        End If
        '

        '
        ' Available

        txtEdit(2).Text = Computer
        txtEdit(3).Text = Leser
        '
        If CStr(cmdStartStop.Tag) = "0" Then
            ' Start: if LS is already non-zero, the form is only refreshed. Otherwise a line on
            ' this PC, or with no PC name, is launched as els5line.exe minimized, from the reader
            ' directory if one is set, else from AppDir. A line on another PC instead gets an RD
            ' command carrying this PC's name.
            If LS <> 0 Then
                Call GetAndSetLineStatus()
                GoTo GetOutGetAndSetLineStatus
            End If
            If StrEqual(Computer, ELS_5.PC_NAME) _
                    Or (Computer = "") Then
                If Leser = "" Then
                    Call ELS5_FCT.StartProgramm(Me, ELS_5.AppDir & "els5line.exe", _
                              " /min" & DebugP, False)
                Else
                    Call ELS5_FCT.StartProgramm(Me, ELS_5.Add_BS(Leser) & "els5line.exe", _
                              " /min" & DebugP, False)
                End If
            Else
                Call ONLINE.Send_OnlineCmd("RD", 0 - LineNr, 0, ELS_5.PC_NAME, True, 0, False)
            End If

        Else
            '
            NewStatus = True
            ' Stop: XX is used when the line has no PC name or runs on this PC, and ZZ when it
            ' runs on another PC. If a command of that kind for this line is still in
            ' quadalin.OnlineCmd, the user is told and nothing is sent.
            Kommando = "XX" ' requeststatus
            If Computer <> "" Then
                If Computer <> ELS_5.PC_NAME Then
                    Kommando = "ZZ" ' shutdown line
                End If
            End If
            '
            where1 = using2S("where Kommando='#' and LineNr=#", Kommando, CStr(LineNr))
            DeviceTyp = Get_Field("quadalin.OnlineCmd", "Kommando", where1, AbortFunc, False)
            If AbortFunc Then GoTo GetOut
            '
            If DeviceTyp <> "" Then
                MsgBox1(using1S(LG(75), "ELS5 LINE" & LineNr), vbInformation, "")
                GoTo GetOutGetAndSetLineStatus
                '
            End If
            '
            Call ONLINE.Send_OnlineCmd(Kommando, 0 - LineNr, 0, ELS_5.PC_NAME, True, 0, False)
            '
        End If
        '

        Frame1.Text = ""

        '
        For i = 1 To 6
            ' Polls at most six times, calling pause(2000) before each status read. It stops early
            ' once LS is 0 after a stop, or non-zero after a start, because NewStatus is set only
            ' in the stop branch.
            Call ELS5_FCT.pause(2000)
            Call LINE1.Get_LineStat(LineNr, LS, AbortFunc, "x", "x")
            If AbortFunc Then GoTo GetOutGetAndSetLineStatus

            If NewStatus Then
                If LS = 0 Then Exit For
            Else
                If LS <> 0 Then Exit For
            End If

        Next
        '
        Call GetAndSetLineStatus()

        With els5F
            ' The main form's selected lv1 and lv2 rows get the new status text in their 'stat'
            ' column.
            Call TVLV_FCT.lv12_SetColumnText( _
                            "stat", _
                            CStr(Frame1.Tag), _
                            .lv1, _
                            .lv2, _
                            .lv1.SelectedItem, _
                            .lv2.SelectedItem _
                                    )
        End With


' GetOut falls through into the shared cleanup below.
GetOut:

GetOutGetAndSetLineStatus:
        cmdEsc.Enabled = True
        cmdOk.Enabled = CStr(Frame1.Tag) <> LG(1110)
        MousePointer = 0

    End Sub


    ''' <summary>
    ''' Opens ummeldF for this line with the ACM flag, and hands it the start/stop Tag ('0' or '1')
    ''' through its chkUM(1).Tag. Blocked while busy.
    ''' </summary>
    Private Sub cmdUM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUM.Click

        If MousePointer <> 0 Then
            Call ELS5_FCT.BeepZ()
            Exit Sub
        End If
        MousePointer = 11
        '
        Application.DoEvents()
        '
        Call ummeldF.SetAcmLine(IsAcmLine, LineNr)
        '
        ummeldF.Tag = CStr(LineNr)
        ummeldF.chkUM(1).Tag = cmdStartStop.Tag
        ummeldF.ShowDialog()
        '
        Call ELS5_FCT.DoEvents(False)
        '
        Call ummeldF.Unload()
        MousePointer = 0

    End Sub

    Private Sub lineF_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        '
        If KeyAscii = 13 Then ' Enter
            ' Enter is swallowed and replaced by a Tab key press, so it moves focus to the next
            ' control.
            KeyAscii = 0
            SendKeys.SendWait("{Tab}")
            e.Handled = True
        End If
    End Sub

    Private Sub lineF_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '
        If Not (e.Shift Or e.Control Or e.Alt) Then
            '
            Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode
            ' Plain F1 opens help for HelpContextID; with Shift, Ctrl or Alt held, nothing
            ' happens.
            If KeyCode = Windows.Forms.Keys.F1 Then
                els5F.ShowHelpContextID(HelpContextID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the form once it is visible. In update mode the row is read into ar, and a failed read
    ''' or a missing row closes the form with Abort. In insert mode the first free line number up to
    ''' 16 is chosen and ar gets defaults. Both modes then set the combos, boxes, remote flag, IP
    ''' label and status, and finally load the devices. The wait cursor set first stops
    ''' cbCOM_SelectedIndexChanged from acting on the programmatic selections.
    ''' </summary>
    Private Sub lineF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        '
        Dim AbortFunc As Boolean
        Dim ReadAbort As Boolean
        Dim i As Short
        Dim x As String
        Dim tbl As String
        Dim tbls As String
        Dim where As String
        Dim columns As String
        Dim tblAry(,) As String
        Dim Count As Integer
        Dim FieldCount As Integer
        Dim ErrNbr As Integer
        Dim DevicesOk As Boolean
        Dim MultiReader As Boolean
        Dim PtgLine As Boolean
        Dim AcmLine As Boolean
        '
        MousePointer = 11
        '
        cmdStartStop.Enabled = CStr(Me.Tag) = "update"
        '
        Call Me.Refresh()

        tbl = "quadalin.Lines"
        tbls = DATABASE.Remove_QuadaLin(tbl)
        '
        ' Form-Labels und COM lePort-Kombi abarbeiten
        '
        If CStr(Me.Tag) = "update" Then
            '
            cmdEsc.Text = LG(379)
            '
            With txtEdit(0)
                .Text = CStr(LineNr)
            End With
            '
            Count = 1
            ' One row of MAX_TABLE_FIELDS columns is requested; tblAry is sized (1, 14), so row 1
            ' and columns 1 to 14 are used.
            FieldCount = MAX_TABLE_FIELDS
            ReDim tblAry(Count, FieldCount)

            x = "*"
            where = "where LineNr=" & CStr(LineNr)
            columns = ""
            DevicesOk = ReadXRowsXFields( _
                            tbl, _
                            x, _
                            where, _
                            columns, _
                            FieldCount, _
                            Count, _
                            tblAry, _
                            100, _
                            ErrNbr, _
                            ReadAbort, _
                            0, _
                            0)

            ' A failed read closes the form with Abort. An ErrNbr of 0 is handled as no row read,
            ' with a message naming the table and the line.
            If Not DevicesOk Then
                Erase tblAry
                MousePointer = 0
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
            End If

            If ErrNbr = 0 Then
                Erase tblAry
                MousePointer = 0
                Call MsgBoxDbg(tbls & "." & using1S(LG(1123), txtEdit(0).Text), vbExclamation, "")
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
            End If
            '
            ReDim ar(MAX_TABLE_FIELDS)
            ' Index 0 of ar stays unused, so that ar(n) is column n of the row.
            For i = 1 To MAX_TABLE_FIELDS
                ar(i) = tblAry(1, i)
            Next
            '
            Erase tblAry
            '
            lblLastChanged.Text = DATABASE.DateTimeDbToGr(ar(12)) & vbCrLf & ar(13)
            lblAction.Text = using1I(LG(1122), LineNr)
            '
        Else
            '
            cmdEsc.Text = LG(10)
            ' wieviele sind max. angelegt ?
            x = " where LineNr >0"

            Count = Get_Count(tbl, x, 0, AbortFunc)
            If AbortFunc Then
                MousePointer = 0
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
            End If

            If Count >= 16 Then
                x = using1I(LG(1126), Count) & vbCrLf
                x = x & LG(1127)
                Call MsgBox1(x, vbInformation, "")
                MousePointer = 0
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
            End If
            '
            For i = 1 To 16
                x = " where LineNr=" & CStr(i)
                Count = Get_Count(tbl, x, 0, AbortFunc)
                If AbortFunc Then
                    MousePointer = 0
                    Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                    Exit Sub
                End If
                '
                If Count = 0 Then
                    LineNr = i
                    Exit For
                End If
                '
            Next
            '
            If i > 16 Then
                ' If every number from 1 to 16 is taken, the loop ends with i at 17 and the form
                ' aborts.
                x = LG(1127)
                MsgBox1(x, vbInformation, "")
                MousePointer = 0
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                Exit Sub
            End If
            '
            txtEdit(0).Text = CStr(LineNr)
            ReDim ar(MAX_TABLE_FIELDS)
            ' Defaults follow the insert column order: this PC as PC name, port 1, no second port,
            ' no directory or IP, and 0 in the last column.
            ar(1) = CStr(LineNr)
            ar(2) = ""
            ar(3) = ELS_5.PC_NAME
            ar(4) = "1"
            ar(5) = ""
            ar(6) = "null"
            ar(7) = "null"
            ar(8) = "null"
            ar(9) = "null"
            ar(10) = ""
            ar(11) = ""
            ar(12) = ""
            ar(13) = ""
            ar(14) = "0"
            '
            lblAction.Text = LG(1125)
            lblLastChanged.Text = StringS(".", 25) & vbCrLf & StringS(".", 25)
            '
        End If

        On Error Resume Next
        ' A stored port digit n selects index n-1, so '3' selects the third item. On Error Resume
        ' Next ignores any index the combo rejects.
        cbCOM(0).SelectedIndex = ELS5_FCT.valI(ar(4), False) - 1
        cbCOM(1).SelectedIndex = ELS5_FCT.valI(ar(5), True) - 1
        On Error GoTo 0

        txtEdit(1).Text = ar(2)
        txtEdit(2).Text = ar(3)
        txtEdit(3).Text = ar(10)

        '
        Call CheckIfRemoteLine()
        '
        If Not IsRemoteLine Then
            ' For a local line without admin rights, Start/Stop is disabled when els5line.ini in
            ' the reader directory has a Settings/ServiceName entry.
            If Not ELS_5.ExecutedAsAdmin Then
                If cmdStartStop.Enabled Then
                    x = ELS_5.Add_BS(ar(10))
                    x = x & "els5line.ini"
                    If ELS_5.SearchIniString(x, "Settings", "ServiceName", "") <> "" Then
                        cmdStartStop.Enabled = False
                    End If
                End If
            End If
        End If
        '
        If ar(11) <> "" Then
            ' Laden aus DB
            LineIP = ar(11)
            ' The IP comes from the row when stored; otherwise Get_RemoteIP is asked for the row's
            ' PC name, and LG(351) is shown when that returns nothing.
            lblIPAddress.Text = using1S(LG(185), LineIP)
        Else
            ' Laden aus Register
            With New IP_FCT
                '
                LineIP = .Get_RemoteIP(ar(3), 0)
                '
            End With
            If LineIP = "" Then
                lblIPAddress.Text = using1S(LG(185), LG(351))
            Else
                lblIPAddress.Text = using1S(LG(185), LineIP)
            End If
        End If
        If CStr(Me.Tag) = "insert" Then
            ' On insert the PC name box stays editable only when the default name is empty, and
            ' network selection stays off until the line exists.
            txtEdit(2).Enabled = ar(3) = ""
            cmdNet.Enabled = False
            lblIPAddress.Enabled = False
        End If
        '
        If Not GetAndSetLineStatus() Then
            '
            MousePointer = 0
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort

        Else
            '
            Call LINE1.Get_LineDevices_lvX( _
                        LineNr, _
                        lvDevices, _
                        PtgLine, _
                        AcmLine _
                        )

            ' A line reported as both PTG and ACM counts as neither, so cmdUM stays hidden. cmdUM
            ' also needs PassControlOk.
            IsPtgLine = PtgLine And Not AcmLine '4.3.2010
            IsAcmLine = AcmLine And Not PtgLine
            cmdUM.Visible = PassControlOk And (IsPtgLine Or IsAcmLine)

            If PtgLine Then
                MultiReader = LINE1.Check_PtgMultiReader(AbortFunc)
            End If
            ' Device reassignment is hidden for PTG lines where Check_PtgMultiReader returns True;
            ' MultiReader stays False for other lines.
            tsmLine_Assign.Visible = Not (MultiReader)

            lblEdit(6).Text = Format2(LG(195) & " :", CStr(lvDevices.Count))
            '
            MousePointer = 0

            ' Focus starts on the description box, and UnloadMode returns to ulUser now that
            ' loading is done.
            xSetFocus(txtEdit(1), False)
            UnloadMode = CONSTS.UnloadModeEnum.ulUser

        End If

    End Sub

    ''' <summary>
    ''' Builds the static parts once per instance: the caption, labels, eight COM items per combo,
    ''' the device list columns, menu texts, the single-line and pass-control layouts, and saved
    ''' settings. Data-dependent state is left to Shown.
    ''' </summary>
    Private Sub lineF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If FormLoaded Then Exit Sub
        FormLoaded = True
        '
        '
        UnloadMode = CONSTS.UnloadModeEnum.ulLoading
        '
        Call CenterToParent()
        '
        Dim x As String
        Dim i As Integer
        Dim tmp As Integer


        '
        x = ELS_5.ELS5_INFO & LG(1115)
        If PC_NAME <> "" Then
            x = x & " [" & PC_NAME & "]"
        End If
        Me.Text = x

        '
        Frame1.Text = ""
        Frame2.Text = ""
        lblAction.Text = ""
        lblChanged.Text = LG(117) & " :" & vbCrLf & LG(118) & " :"
        lblLastChanged.Text = ""
        '
        With cbCOM(0)
            ' Each combo lists ports 1 to 8 with ItemData equal to the port number. Item index is
            ' therefore port - 1, which Shown and the Right(..., 1) digit reads rely on.
            For i = 0 To 7 ' Max.Com 8
                tmp = .Items.Add(LG(1121) & CStr(i + 1))
                Call Microsoft.VisualBasic.Compatibility.VB6.Support.SetItemData(cbCOM(0), tmp, i + 1)
                tmp = cbCOM(1).Items.Add(LG(1121) & CStr(i + 1))
                Call Microsoft.VisualBasic.Compatibility.VB6.Support.SetItemData(cbCOM(1), tmp, i + 1)
            Next
        End With
        '

        ' Labels setzen
        '
        lblEdit(0).Text = LG(1117) & " :"
        lblEdit(1).Text = LG(120) & " :"
        lblEdit(2).Text = LG(1119) & " :"
        lblEdit(3).Text = LG(1120) & " :"
        lblEdit(3).Tag = lblEdit(3).Text
        lblEdit(4).Text = LG(681) & " :"
        lblEdit(5).Text = "(" & RemoveShortCut(LG(812)) & ")" ' Com2
        ' The second-port label and combo are shown only when AUSSENSTELLEN is set.
        lblEdit(5).Visible = AUSSENSTELLEN
        cbCOM(1).Visible = AUSSENSTELLEN
        lblEdit(6).Text = LG(195) & " :"
        '
        For i = 0 To MAX_EDIT
            txtEdit(i).Text = ""
        Next
        txtEdit(0).BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
        '
        lblIPAddress.Text = ""
        '
        ToolTip1.SetToolTip(cmdNet, " " & LG(1131) & " ")
        ToolTip1.SetToolTip(cmdLine, " " & LG(1128) & " ")
        ' 5.6.2
        ToolTip1.SetToolTip(cmdRecvRtf, " " & using1I("Review: ELS5 LINE #", LineNr) & " ")

        ' 
        ' Listview aufsetzen
        With lvDevices

            .SmallIcons = els5F.imgSmallIcons
            '
            With .ColumnHeaders
                ' Column order matters. Subitem 1 holds the device number that every device
                ' handler reads, and the status column index moves from 3 to 4 when the area
                ' column is added.
                .Add(LG(120), CPixelsX(1800))
                .Add(LG(169), CPixelsX(765), Windows.Forms.HorizontalAlignment.Center)
                .Add(leser, _
                     CPixelsX(MaxI(1200, DEVICE1.LeserNrLen * 105) _
                     ), Windows.Forms.HorizontalAlignment.Center)

                If ELS_5.USE_AREA_ZUO Then
                    .Add(LG(1040), CPixelsX(1350))
                    SubItemStatus = 4
                Else
                    SubItemStatus = 3
                End If
                .Add(LG(292), CPixelsX(1305))
                .Add(LG(209), 96)
            End With
            '
            tsmLine_Activate.Text = LG(273)
            tsmLine_Inactivate.Text = LG(274)
            tsmLine_Delete.Text = LG(1142)
            tsmLine_Assign.Text = LG(1143)
            ' Reassigning devices needs at least one other line to move them to.
            tsmLine_Assign.Enabled = LINE1.xLineCount > 1
            '
            With lvDevices
                .FitColumnWidth1(1, 1800)
                .MultiSelect = True
                .ContextMenuStrip = cmsLine
            End With

        End With
        '
        cmdOk.Text = LG(97)   ' Ok
        cmdEsc.Text = ".........."
        cmdStartStop.Text = ".........."
        cmdOk.Tag = "ok" ' wird auch fuer imgList verwendet
        '
        ' Version 4
        '
        If LINE1.SingleLine Then
            picLine.Visible = False
            lblChanged.Visible = False
            lblLastChanged.Visible = False
            For i = 0 To 3
                txtEdit(i).Visible = False
            Next
            For i = 0 To 5
                lblEdit(i).Visible = False
            Next
            '
            cmdNet.Visible = False
            cmdLine.Visible = False
            lblIPAddress.Top = CPixelsY(690)
            '
            cbCOM(0).Visible = False
            cbCOM(1).Visible = False
            lblEdit(6).Top = CPixelsY(690)
            lvDevices.Top = CPixelsY(900)
            lvDevices.Height = CPixelsY(4245)
            cmdOk.Visible = False
        End If
        '
        '
        If PassControlOk Then
            cmdStartStop.Left = CPixelsX(570)
            cmdUM.Left = CPixelsX(2220)
            cmdOk.Left = CPixelsX(3870)
            cmdEsc.Left = CPixelsX(5520)
            '
            cmdUM.Text = "&" & LG(1285)
        End If
        '
        cmdUM.Visible = False
        ' 5.6.2
        cmdRecvRtf.Visible = False
        '
        HelpContextID = 8300
        '
        Call ELS5_FCT.LoadFormSettings(Me)
        ' Saved window and list layouts are applied last, after all columns exist.
        Call ELS5_FCT.LoadListViewSettings(Me, lvDevices)
        '

    End Sub

    Private Sub lineF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused while Esc is disabled, as it is during start/stop and file reception;
        ' otherwise the window and list layouts are saved.
        If Not Me.cmdEsc.Enabled Then
            e.Cancel = True
            Exit Sub
        End If
        '
        Call SaveFormSettings(Me)
        Call SaveListViewSettings(Me, lvDevices)
    End Sub


    Private Sub lineF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Lets Load run again if this instance is reused after disposal; Unload also tests this
        ' flag.
        FormLoaded = False
    End Sub
    Private Sub lvDevices_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) _
                                Handles lvDevices.xStartFind
        ' Searches lvDevices through the shared find routine with f, then reports the find form as
        ' loaded.
        Call TVLV_FCT.Find_lv(Me, f, lvDevices, FindNext)
        findlvF_loaded = True
    End Sub


    ''' <summary>
    ''' Activates the selected devices after asking for confirmation.
    ''' </summary>
    Private Sub tsmLine_Activate_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmLine_Activate.Click
        '
        Call StatusAendern(True, True)

    End Sub
    ''' <summary>
    ''' Deactivates the selected devices after asking for confirmation.
    ''' </summary>
    Public Sub tsmLine_Inactivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmLine_Inactivate.Click
        '
        Call StatusAendern(False, True)


    End Sub
    ''' <summary>
    ''' Moves the selected devices to another line. The dialog lists each other line that accepts
    ''' every selected device type. A line is left out when a device of the listed types makes
    ''' Check_LineDeviceDouble56IpAddr return the current line. After confirmation, each device's
    ''' LineNr is updated and its online status and IO assignment are deleted in one transaction.
    ''' After commit, both lines get RD, each device gets R3 with the old line, and the rows leave
    ''' the list.
    ''' </summary>
    Public Sub tsmLine_Assign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmLine_Assign.Click
        '
        Dim AbortFunc As Boolean
        Dim SqlAbort As Boolean
        Dim x As String
        Dim tbl As String
        '
        Dim i As Integer
        '
        Dim where As String
        Dim columns As String
        Dim z As String
        '
        Dim m As String
        Dim n As String
        Dim o As String
        Dim p As Integer
        Dim AsgnLine As Integer
        Dim IsOk As Boolean
        Dim DeviceNr As Integer
        Dim DeviceTyp As String
        Dim Mand As Integer

        MousePointer = 11

        '
        If Not LINE1.Read_Lines() Then
            GoTo GetOut
        End If
        '
        With selectF
            '
            .Text = LG(1143)
            '
            .lblSelect.Text = LG(1145) & " ..."
            '
            .lvSelect.Clear(True)
            '
            .lvSelect.ColumnHeaders.Add(LG(1118), CPixelsX(2100))
            .lvSelect.ColumnHeaders.Add(LG(1119), CPixelsX(2100))
            '
            .lvSelect.MultiSelect = False
        End With
        '
        '
        tbl = "quadalin.Lines"

        ' Lines come from LINE1.LineArray, refreshed by Read_Lines above; the current line is
        ' skipped.
        For i = 1 To LINE1.xLineCount
            ' alle Linien bis auf sich selbst
            If LINE1.LineArray(i) <> LineNr Then

                where = "where LineNr=" & LINE1.LineArray(i)
                x = "Beschreibung"
                '            
                m = Get_Field(tbl, x, where, AbortFunc, False)
                If AbortFunc Then GoTo GetOut
                ' 4.8.2013
                x = "PC_Name"
                '
                n = Get_Field(tbl, x, where, AbortFunc, False)
                If AbortFunc Then GoTo GetOut
                '
                z = using1S("line-#", CStr(LINE1.LineArray(i)))
                ' The item key is 'line-<n>', and the text is the number padded to width 3
                ' followed by the description; the PC name goes into the second column.
                o = Format2(strSpaceS(CStr(LINE1.LineArray(i)), 3), m)
                '
                IsOk = True
                '
                For p = 0 To lvDevices.SelectCount - 1
                    '
                    '
                    DeviceNr = valI(lvDevices.SelectedItems.Item(p).SubItems(1).Text, False)
                    DeviceTyp = DEVICE1.Get_DeviceTyp(DeviceNr, AbortFunc)
                    If AbortFunc Then GoTo GetOut
                    '
                    IsOk = LINE1.Check_LineDeviceTypOk(LINE1.LineArray(i), DeviceTyp, AbortFunc)
                    If AbortFunc Then GoTo GetOut
                    If Not IsOk Then Exit For
                    '
                    Select Case DeviceTyp
                        Case "48", "50", "53", "58", "5C", "71", "28", "29"
                            ' Gibt es schon ??
                            AsgnLine = LINE1.Check_LineDeviceDouble56IpAddr( _
                                    DeviceNr, AbortFunc)

                            If AbortFunc Then GoTo GetOut

                            If AsgnLine = LineNr Then
                                IsOk = False
                                Exit For

                            End If

                    End Select
                    '

                Next
                '
                '
                If IsOk Then

                    selectF.lvSelect.ListItems.Add(z, o, SEL_ICON_LINE).SubItems.Add(n)
                    '
                End If
            End If
            '
        Next
        '
        selectF.HelpContextID = 0
        Dim s As DialogResult = selectF.ShowDialog()
        '
        Call ELS5_FCT.DoEvents(False)
        If s = System.Windows.Forms.DialogResult.OK Then
            '
            m = lvDevices.SelectedItemsString(3, ",")
            o = Format2(LG(1113), LTrim(selectF.lvSelect.SelectedItem.Text))
            '
            If lvDevices.SelectCount = 1 Then
                n = using2S(LG(1000), Format2(LG(720), m), o)
            Else
                n = using2S(LG(1000), Format2(LG(67), m), o)
            End If

            If MsgBox1(n, vbQuestion Or vbYesNo, "") <> vbNo Then
                '
                o = Replace(CStr(selectF.Tag), "line-", "", 1, 1, CompareMethod.Text)

                ' o now holds the target line number: the 'line-' prefix is removed once from
                ' selectF.Tag, so 'line-7' becomes '7', which is spliced unquoted into the update.
                For i = 0 To lvDevices.SelectCount - 1

                    '
                    DeviceNr = valI(lvDevices.SelectedItems.Item(i).SubItems(1).Text, False)
                    DeviceTyp = DEVICE1.Get_DeviceTyp(DeviceNr, AbortFunc)

                    If AbortFunc Then GoTo GetOutRollback

                    '
                    where = using2S("LineNr=# where DeviceNr=#", o, CStr(DeviceNr))
                    columns = using2S("update # set #", _
                                              "quadalin.Devices", _
                                               where)

                    where = DEVICE1.Get_LeserName50(DeviceNr)

                    ' The log text is the device name, the line label and 'old -> new', for
                    ' example '3 -> 7'.
                    x = where & " : " & LG(1117) & ": "
                    x = x & using2S("# -> #", CStr(LineNr), o)

                    Mand = MANDANT1.Get_Device_Mandant(DeviceNr, AbortFunc)   ' Mandant des Device
                    If AbortFunc Then GoTo GetOutRollback

                    ' Each device is logged under its own client number, and any failure here
                    ' rolls back the whole move.
                    If Not DATABASE.SQL_ExecUpdateStatement( _
                                        TBL_LESER, DeviceTyp, x, columns, 0, _
                                        SqlAbort, bediener, Mand, False) Then GoTo GetOutRollback
                    '
                    If Not ONLINE.Delete_OnlineStat_Device(DeviceNr, False) Then GoTo GetOutRollback
                    '
                    If Not ONLINE.Delete_IO_Device_Zuordnung(DeviceNr, False) Then GoTo GetOutRollback

                Next
                '
                '


                If Not DATABASE.Commit Then
                    Call DATABASE.Rollback()

                Else
                    '
                    ' Das alte Device 
                    Call ONLINE.Send_OnlineCmd("RD", 0 - LineNr, 0, "null", True, 0, False)

                    ' Neuen ONLINE-Prozess aufrufen
                    i = ELS5_FCT.valI(o, False)
                    ' i is reused, first as the new line number for its RD and then as the loop
                    ' index.
                    Call ONLINE.Send_OnlineCmd("RD", 0 - i, 0, "null", True, 0, False)
                    '
                    For i = 0 To lvDevices.SelectCount - 1

                        '3.3.2010
                        DeviceNr = valI(lvDevices.SelectedItems.Item(i).SubItems(1).Text, False)
                        Call ONLINE.Send_OnlineCmd("R3", DeviceNr, 0, "null", True, LineNr, False)
                        '3.3.2010

                    Next
                    '
                    Call lvDevices.RemoveSelectedItems()
                    '
                End If
            End If
        End If
        '
GetOut:

        MousePointer = 0
        Exit Sub
GetOutRollback:

        ' Any failed step undoes every device change made so far.
        Call DATABASE.Rollback()

        GoTo GetOut


    End Sub
    ''' <summary>
    ''' Detaches the selected devices from the line. For each device it sets LineNr and Status to 0,
    ''' deletes pending commands, online status, IO assignment and other master data, and sends R2
    ''' '0', all before one commit. A failure at any step rolls back. After commit the rows are
    ''' removed and the line gets R2.
    ''' </summary>
    Public Sub tsmLine_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmLine_Delete.Click
        '
        Dim AbortFunc As Boolean
        Dim SqlAbort As Boolean
        Dim i As Integer
        '
        Dim where As String
        Dim columns As String
        Dim z As String
        '
        Dim Mand As Integer   '
        '
        '
        If ELS5_FCT.MsgBox1(lvDevices.SelectedItemsString(3, ",") & vbCrLf & _
            LG(1142) & ".?", vbQuestion Or vbYesNo, "") _
            <> vbYes Then Exit Sub


        MousePointer = 11
        '
        For i = 0 To lvDevices.SelectCount - 1

            '
            Dim DeviceNr As Integer = _
                valI(lvDevices.SelectedItems.Item(i).SubItems(1).Text, False)
            '19.2011
            Dim DeviceTyp As String = DEVICE1.Get_DeviceTyp(DeviceNr, AbortFunc)
            If AbortFunc Then GoTo GetOutRollback


            '25.8.2009
            where = using1I("LineNr=0, Status=0 where DeviceNr=#", DeviceNr)
            columns = using2S("update # set #", _
                                      "quadalin.Devices", _
                                                   where)


            where = DEVICE1.Get_LeserName50(DeviceNr)

            z = where & " : " & LG(1117) & ": "
            z = z & using1I("# -> 0", LineNr)

            Mand = MANDANT1.Get_Device_Mandant(DeviceNr, AbortFunc)   ' Mandant des Device
            If AbortFunc Then GoTo GetOutRollback

            If Not DATABASE.SQL_ExecUpdateStatement( _
                                TBL_LESER, DeviceTyp, z, columns, 0, _
                                SqlAbort, bediener, Mand, False) Then GoTo GetOutRollback
            '
            '
            If Not ONLINE.Delete_OnlineCmd_Device(DeviceNr, False) Then GoTo GetOutRollback
            '
            If Not ONLINE.Delete_OnlineStat_Device(DeviceNr, False) Then GoTo GetOutRollback
            '
            If Not ONLINE.Delete_IO_Device_Zuordnung(DeviceNr, False) Then GoTo GetOutRollback

            ' Other per-device data goes in the same transaction, so a failure here also restores
            ' the line assignment.
            If Not LINE1.DeleteDeviceStammOtherData(DeviceNr, False) Then GoTo GetOutRollback


            '10.3.2010 
            ' Neu
            Call ONLINE.Send_OnlineCmd("R2", DeviceNr, 0, "0", False, LineNr, False)


        Next
        '

        If Not DATABASE.Commit Then
            Call DATABASE.Rollback()

        Else
            '
            Call lvDevices.RemoveSelectedItems()


            '10.3.2010
            Call ONLINE.Send_OnlineCmd("R2", _
                                       0 - LineNr, _
                                       0, _
                                       "null", _
                                       True, _
                                       0, _
                                       False)


            '
            '
        End If
        '
GetOut:

        MousePointer = 0
        Exit Sub

GetOutRollback:
        Call DATABASE.Rollback()

        GoTo GetOut

    End Sub

    Private Sub txtEdit_Leave(ByVal sender As Object, ByVal e As System.EventArgs) _
                    Handles txtEdit.Leave
        '
        Dim Index As Short = txtEdit.GetIndex(DirectCast(sender, System.Windows.Forms.TextBox))

        ' Leaving the PC name box recomputes the remote flag, so later handlers see the current
        ' value; skipped unless UnloadMode is 0.
        If UnloadMode = 0 Then
            '
            If Index = 2 Then Call CheckIfRemoteLine()
        End If
        '
    End Sub
End Class
