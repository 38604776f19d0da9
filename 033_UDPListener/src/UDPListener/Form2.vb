' A Windows Forms UDP client that keeps sending a fixed ten-byte payload of the ASCII digits 0 to
' 9 to one address and port, then waits up to two seconds for a reply. The send loop runs on the
' UI thread and calls DoEvents while it polls, so a second Button1 click or a FormClosing event
' can run in the middle of it and set ExitDo. The loop checks ExitDo after each send. A
' 16-character reply counts as an acknowledgement and shows the round-trip time in Label2. Any
' other reply is logged, and a missing reply increments the timeout counter.
Option Strict On
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports galrarel

Namespace UDPListener
Public Class Form2

    ' https://msdn.microsoft.com/en-us/library/bew39x2a.aspx
    ' Using Control.Invoke to make threadsafe calls to Windows Forms Controls
    Delegate Sub AddRtbCallback(ByVal txt As String, ByVal SelCol As System.Drawing.Color)

    Private udpSock As UdpClient

    ''' <summary>
    ''' Number of sends without a reply since the last start; Button1_Click resets it to zero.
    ''' </summary>
    Private timeouts As Integer
    ''' <summary>
    ''' Stop request shared by the close click, the error handler and the send loop.
    ''' </summary>
    Private ExitDo As Boolean

    ''' <summary>
    ''' Timer is seconds since midnight, so times 1000 it gives milliseconds, and the last three
    ''' digits are the millisecond part: 45296.789 gives 45296789, which gives "789".
    ''' </summary>
    Private Function TimerXXX() As String
        Return Microsoft.VisualBasic.Right(CStr(CInt(DateAndTime.Timer * 1000)), 3)
    End Function

    Private Sub AddToRtb(ByVal txt As String, ByVal SelCol As System.Drawing.Color)
        If rtb1.InvokeRequired Then
            Dim d As New AddRtbCallback(AddressOf AddToRtb)
            Me.Invoke(d, New Object() {txt, SelCol})
        Else
            ' Each part is inserted at the caret after moving it to the end, so a colour applies
            ' only to that part: a black timestamp first, then the text in SelCol.
            rtb1.SelectionStart = rtb1.Text.Length
            rtb1.SelectionColor = Color.Black
            rtb1.SelectedText = DateAndTime.TimeString & "::" & TimerXXX() & ": "

            rtb1.SelectionStart = rtb1.Text.Length
            rtb1.SelectionColor = SelCol
            rtb1.SelectedText = txt & vbLf
        End If
    End Sub

    Private Function SendDialog(ByVal ipaddr As String, ByVal port As Integer, ByVal senddata() As Byte) As Boolean
        On Error GoTo erro

        ' Binds the fixed local port 10001, so the binding throws if that port is in use and the
        ' code jumps to erro.
        Dim udpSock As New UdpClient(10001)
        Dim remEP As New Net.IPEndPoint(Net.IPAddress.Parse(ipaddr), port)
        Dim recvtxt As String = ""
        udpSock.Connect(remEP)
        udpSock.Send(senddata, senddata.Length)

        Dim wait4answer As Boolean = True
        Dim t2 As Integer = GetTickCount()

        Do
            Dim t1 As Integer = GetTickCount()
            ' Ends the wait after 2000 ms or when the tick count wraps. For example, t2=1000 and
            ' t1=3000 ends it.
            If t2 > t1 Or (t1 - t2) >= 2000 Then Exit Do
            If udpSock.Available > 0 Then
                Dim datareceive() As Byte = udpSock.Receive(remEP)
                recvtxt = Encoding.Default.GetString(datareceive)
                If Len(recvtxt) = 16 Then
                    Label2.Text = DateAndTime.TimeString & ": Ok (" & CStr(t1 - t2) & "ms)"
                Else
                    AddToRtb(recvtxt, Color.DarkBlue)
                End If
                ' Only the first datagram is read. A successful send returns True, and a timeout
                ' returns False.
                wait4answer = False
                Exit Do
            End If
            Thread.Sleep(1)
            ' Keeps the form responsive during the wait. This is how a second click reaches
            ' Button1_Click while this loop runs.
            DoEvents()
        Loop

        udpSock.Close()
        udpSock = Nothing

        If wait4answer Then
            timeouts += 1
            AddToRtb("Timeout", Color.DarkViolet)
            Label1.Text = "Timeouts: " & CStr(timeouts)
            Label2.Text = ""
        Else
            Return True
        End If
L0:
        Exit Function
erro:
        DisplayErrMsg(Err, "SendDialog")
        If udpSock IsNot Nothing Then
            udpSock.Close()
            udpSock = Nothing
        End If
        ' Setting ExitDo makes the outer send loop stop after an error instead of retrying.
        ExitDo = True
        Resume L0
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Can be re-entered through DoEvents, and this branch only requests the stop. The button
        ' stays disabled until the running loop ends and re-enables it.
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

            Do
                Dim data1() As Byte = New Byte() {CByte(AscW("0")), CByte(AscW("1")), CByte(AscW("2")), _
                                                  CByte(AscW("3")), CByte(AscW("4")), CByte(AscW("5")), _
                                                  CByte(AscW("6")), CByte(AscW("7")), CByte(AscW("8")), CByte(AscW("9"))}
                ' pause(3050) is called only after a reply; after a timeout the next send follows
                ' immediately.
                If SendDialog(ipAdr, 10002, data1) Then pause(3050)
                If ExitDo Then Exit Do
            Loop
            Label2.Text = ""
            Button1.Text = "Send Data"
            Button1.Enabled = True
        End If
    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "UDP Client"
        Label1.Text = "Timeouts: 0"
        Label2.Text = ""
        Button1.Text = "Send Data"
    End Sub

    Private Sub Form2_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Button1.Text = "UDP Close" Then
            ' While the loop runs, closing the form only requests the stop and cancels the close,
            ' so the user must close the form again.
            Button1_Click(New Button(), New EventArgs) ' close the dialog
            e.Cancel = True
        Else
            ' close
        End If
    End Sub

End Class
End Namespace
