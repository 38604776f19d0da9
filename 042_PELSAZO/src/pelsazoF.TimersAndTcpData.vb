Imports System.Threading

''' <summary>
''' The form's delegates for calls from the worker threads, and its timers: Timer1 shows the push
''' server counters and ends the program when a restart is requested, comTimer polls the device
''' on COM A (ComStatusThread), Timer2 on COM B (ComStatusPolling2), udpTimer2 tests the push
''' server (SendPSrvAlive). TCP 19000 takes the frames of UDP 19021 and answers the version.
''' </summary>
Partial Public Class pelsazoF

    Delegate Sub AddRtbCallback0(ByVal txt As String, ByVal SelCol As Color, ByVal WriteLogFileAnyway As Boolean)
    Delegate Sub AddRtbCallback1(ByVal txt As String, ByVal SelCol As Color, ByVal WriteLogFileAnyway As Boolean)
    Delegate Sub AddRtbCallback2(ByVal txt As String, ByVal SelCol As Color, ByVal WriteLogFileAnyway As Boolean)
    Delegate Sub AddRtbCallback3(ByVal txt As String, ByVal SelCol As Color, ByVal WriteLogFileAnyway As Boolean)
    Delegate Sub AddTxt2Callback(ByVal txt As String, ByVal xduration As Integer, ByVal FontHeight As Integer)
    Delegate Sub AddTxt3Callback(ByVal txt As String, ByVal xduration As Integer, ByVal DisplayProgressBar As Boolean, ByVal xColor As Color)

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        stb1.Items(1).Text = CStr(PSrvConOkCnt)
        stb1.Items(2).Text = CStr(PSrvConFailedCnt)
        stb1.Items(3).Text = TimeString
        If CancelProgramRequest Then
            Timer1.Enabled = False
            Me.Close()
        End If
    End Sub

    Private Sub comTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles comTimer.Tick
        If comTimerActive OrElse Not StatusTimer(0, 2) Then Exit Sub
        comTimerActive = True
        If SendThread IsNot Nothing AndAlso SendThread.IsAlive Then
            RestartComStatusThread = True
            Exit Sub
        End If
        SendThread = New Thread(AddressOf ComStatusThread)
        SendThread.IsBackground = True
        SendThread.Start()
    End Sub

    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer2.Tick
        ComStatusPolling2()
    End Sub

    Private Sub udpTimer2_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles udpTimer2.Tick
        If PSrvIPData = "" OrElse Not PSrvAliveTimer(0, 2) Then Exit Sub
        SendPSrvAlive()
        PSrvAliveTimer(PSrvAliveInterval, 1)
    End Sub

    ''' <summary>
    ''' A frame as on UDP 19021 (STX, length, 16-byte AES blocks, CRC16, ETX); a version request
    ''' "V" is answered as there, anything else with "e" and the error. Frames that don't fit are
    ''' dropped.
    ''' </summary>
    Private Sub HandleTcpData(ByVal xdata As String)
        Dim blocks, i As Integer
        Dim crc As Short
        Dim b(15) As Byte
        blocks = (Len(xdata) - 5) \ 16
        If blocks < 1 OrElse Len(xdata) <> blocks * 16 + 5 OrElse Mid(xdata, 1, 1) <> Chr(2) OrElse Mid(xdata, Len(xdata), 1) <> Chr(3) Then Exit Sub
        For i = 3 To Len(xdata) - 1
            crc = M16C_crc16(CByte(Asc(Mid(xdata, i, 1))), crc)
        Next
        If crc <> 0 Then Exit Sub
        For i = 0 To 15
            b(i) = CByte(Asc(Mid(xdata, 3 + i, 1)))
        Next
        AES.Decrypt4(b, AES(False), 10)
        If Chr(b(1)) = "V" Then
            TcpSendReturnData(tcpSocket, "v" & PELSAZO_TypSNr5 & Chr(My.Application.Info.Version.Major And 255) & Chr(My.Application.Info.Version.Minor And 255) & StringS("0", 11))
        Else
            TcpSendReturnData(tcpSocket, "e" & PELSAZO_TypSNr5 & "CMD")
        End If
    End Sub

End Class
