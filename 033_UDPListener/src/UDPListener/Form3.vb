' A Windows Forms UDP client that alternates between two steps. It sends the ten ASCII digits to
' port 10001 and waits up to two seconds for an answer. Then it listens for ten seconds and echoes
' every datagram it receives back to its sender. SendDialog and RecvDialog each bind local port
' 19001 in turn and close it before returning, so the next binding can succeed. Every step is
' logged to rtb1 through AddToRtb. DoEvents in the polling loops lets Button1 and FormClosing set
' the shared ExitDo flag, and both loops check that flag on every iteration. Errors are logged and
' also set ExitDo, which ends the alternation.
Option Strict On
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports galrarel

Namespace UDPListener
Public Class Form3
    ' https://msdn.microsoft.com/en-us/library/bew39x2a.aspx
    ' Using Control.Invoke to make threadsafe calls to Windows Forms Controls
    Delegate Sub AddRtbCallback(ByVal txt As String, ByVal SelCol As System.Drawing.Color)

    Private timeouts As Integer
    Private ExitDo As Boolean

    ''' <summary>
    ''' The last three digits of the milliseconds since midnight; 45296.789 seconds gives "789".
    ''' </summary>
    Private Function TimerXXX() As String
        Return Microsoft.VisualBasic.Right(CStr(CInt(DateAndTime.Timer * 1000)), 3)
    End Function
    Private Sub AddToRtb(ByVal txt As String, ByVal SelCol As System.Drawing.Color)
        If rtb1.InvokeRequired Then
            Dim d As New AddRtbCallback(AddressOf AddToRtb)
            Me.Invoke(d, New Object() {txt, SelCol})
        Else
            rtb1.SelectionStart = rtb1.Text.Length
            rtb1.SelectionColor = Color.Black
            rtb1.SelectedText = DateAndTime.TimeString & "::" & TimerXXX() & ": "

            rtb1.SelectionStart = rtb1.Text.Length
            rtb1.SelectionColor = SelCol
            rtb1.SelectedText = txt & vbLf
            ' Pumps messages so each line appears at once while the calling loop is still busy.
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Keeps listening for the whole xwait milliseconds instead of stopping at the first datagram.
    ''' It returns True if at least one datagram arrived, and otherwise counts a timeout.
    ''' </summary>
    Private Function RecvDialog(ByVal xwait As Integer) As Boolean
        On Error GoTo erro

        Dim udpSock As New UdpClient(19001)
        Dim recvtxt As String = ""
        Dim remEP As New IPEndPoint(IPAddress.Any, 0)

        Dim wait4answer As Boolean = True
        Dim t2 As Integer = GetTickCount()

        Do
            Dim t1 As Integer = GetTickCount()
            ' With xwait=10000, a start tick of 5000 ends the wait once the tick reaches 15000. A
            ' wrapped tick count ends it early.
            If t2 > t1 Or (t1 - t2) >= xwait Then Exit Do
            If udpSock.Available > 0 Then
                ' Receive fills remEP with the sender's address and port, which the reply below
                ' then uses.
                Dim datareceive() As Byte = udpSock.Receive(remEP)
                AddToRtb("RemoteHostIP / Port: " & remEP.Address.ToString & " / " & remEP.Port.ToString, Color.Black)
                recvtxt = "(2) " & Encoding.Default.GetString(datareceive)
                AddToRtb(recvtxt, Color.DarkBlue)
                wait4answer = False
                ' The socket is not connected, so the echo names the sender explicitly and returns
                ' its exact bytes.
                udpSock.Send(datareceive, datareceive.Length, remEP)
            End If
            Thread.Sleep(1)
            DoEvents()
            ' Checked on every poll, so a close click stops listening within about one iteration.
            If ExitDo Then Exit Do
        Loop

        If wait4answer Then
            timeouts += 1
            AddToRtb("Timeout", Color.DarkViolet)
            Label1.Text = "Timeouts: " & CStr(timeouts)
            Label2.Text = ""
        Else
            RecvDialog = True
        End If
L0:
        ' Errors while closing are ignored. If the UdpClient constructor failed, udpSock is still
        ' Nothing and the failed Close is skipped as well.
        On Error Resume Next
        udpSock.Close()
        udpSock = Nothing
        Exit Function
erro:
        ' Errors are logged to the box instead of shown in a dialog, so the loop is not held up by
        ' a message box.
        AddToRtb("RecvDialog - Error: " & CStr(Err.Number) & " - " & Err.Description, Color.DarkViolet)
        ExitDo = True
        Resume L0
    End Function

    ''' <summary>
    ''' With WaitForAnswer False, wait4answer stays False, so the function returns True without
    ''' waiting or counting a timeout.
    ''' </summary>
    Private Function SendDialog(ByVal ipaddr As String, ByVal port As Integer, ByVal senddata() As Byte, ByVal WaitForAnswer As Boolean) As Boolean
        On Error GoTo erro
        Dim udpSock As New UdpClient(19001)
        Dim recvtxt As String = ""
        Dim remEP As New IPEndPoint(System.Net.IPAddress.Parse(ipaddr), port)
        Dim wait4answer As Boolean
        ' Connecting restricts Receive to datagrams from remEP, so an answer from another host is
        ' not taken here.
        udpSock.Connect(remEP)
        udpSock.Send(senddata, senddata.Length)

        If WaitForAnswer Then
            wait4answer = True
            Dim t2 As Integer = GetTickCount()

            Do
                Dim t1 As Integer = GetTickCount()
                ' Same two-second limit and wrap check as in RecvDialog. Unlike RecvDialog, this
                ' loop exits at the first answer.
                If t2 > t1 Or (t1 - t2) >= 2000 Then Exit Do
                If udpSock.Available > 0 Then
                    Dim datareceive() As Byte = udpSock.Receive(remEP)
                    AddToRtb("RemoteHostIP / Port: " & remEP.Address.ToString & " / " & remEP.Port.ToString, Color.Black)
                    recvtxt = "(1) " & Encoding.Default.GetString(datareceive)
                    AddToRtb(recvtxt, Color.DarkBlue)
                    wait4answer = False
                    Exit Do
                End If
                Thread.Sleep(1)
                DoEvents()
                If ExitDo Then Exit Do
            Loop
        End If
        If wait4answer Then
            timeouts += 1
            AddToRtb("Timeout", Color.DarkViolet)
            Label1.Text = "Timeouts: " & CStr(timeouts)
            Label2.Text = ""
        Else
            SendDialog = True
        End If
L0:
        On Error Resume Next
        udpSock.Close()
        udpSock = Nothing
        Exit Function
erro:
        AddToRtb("SendDialog - Error: " & CStr(Err.Number) & " - " & Err.Description, Color.DarkViolet)
        ExitDo = True
        Resume L0
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Button1.Text = "UDP Close" Then
            ExitDo = True
            Label2.Text = ""
            Button1.Text = "Send Data"
            Button1.Enabled = False
        Else
            ExitDo = False
            timeouts = 0
            Dim ipAdr As String = "10.200.210.69"
            Me.Text = "UDP Client -> " & ipAdr
            Label1.Text = "Timeouts: 0"
            Button1.Text = "UDP Close"
            rtb1.Clear()

            Dim data1() As Byte = New Byte() {CByte(AscW("0")), CByte(AscW("1")), CByte(AscW("2")), _
                                              CByte(AscW("3")), CByte(AscW("4")), CByte(AscW("5")), _
                                              CByte(AscW("6")), CByte(AscW("7")), CByte(AscW("8")), CByte(AscW("9"))}
            Do
                ' The return values are ignored: the alternation ends only through ExitDo, set by
                ' a close click or by an error in either step.
                SendDialog(ipAdr, 10001, data1, True)
                If ExitDo Then Exit Do
                RecvDialog(10000)
                If ExitDo Then Exit Do
            Loop
            Label2.Text = ""
            Button1.Text = "Send Data"
            Button1.Enabled = True
        End If
    End Sub

    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "UDP Client"
        Label1.Text = "Timeouts: 0"
        Label2.Text = ""
        Button1.Text = "Send Data"
    End Sub

    Private Sub Form3_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Button1.Text = "UDP Close" Then
            ' While the alternation runs, closing only requests the stop and cancels the close, so
            ' the form must be closed again afterwards.
            Button1_Click(New Button(), New EventArgs) ' close the dialog
            e.Cancel = True
        Else
            ' close
        End If
    End Sub
End Class
End Namespace
