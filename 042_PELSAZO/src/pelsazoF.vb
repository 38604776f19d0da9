' Declares a Windows Forms window that is set up to talk over two UDP ports and a TCP port through
' winsock objects, driven by form timers and worker threads. The socket and timer fields are
' declared WithEvents, so any method on this class marked Handles can receive their events. Dozens
' of flags, counters and temporary strings hold state that the timers, threads and socket events
' read and change. Dispose releases the designer's component container before the base form
' releases its window.
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Threading
Imports System.Data.OleDb
Imports System.IO.Ports
Imports skwcomm4.dataprotocol1
Imports skwcomm4.dataprotocol1.stdProtocol
Imports skwcomm4.dataprotocol1._dataProtocol.com
Imports sylevio.winsock
Imports galrarel
Imports dalvobex.rundef0
Imports dalvobex.jlib0
Imports dalvobex.Win32
Imports skwcomm4.cryptmodul1.aes_encryption
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class pelsazoF
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

#Region "declarations"

    ''' <summary>
    ''' The two UDP ports and the TCP port are plain integers, so each must stay within 0 to 65535
    ''' to be usable as a socket port.
    ''' </summary>
    Const udpConnectPort1 As Integer = 19021
    Const udpConnectPort2 As Integer = 10002
    Const tcpConnectPort As Integer = 19000

    Const ALIVE_INTERVAL_30 As Integer = 30000 '30 seconds
    Const ALIVE_INTERVAL_120 As Integer = 120000 '2 minutes

    ''' <summary>
    ''' These are declared WithEvents without New, so each stays Nothing and raises no events until
    ''' an instance is assigned to it.
    ''' </summary>
    Dim WithEvents udpSock2 As sylevio.winsock
    Dim WithEvents tcpListenerSocket As sylevio.winsock
    Dim WithEvents tcpSocket As sylevio.winsock

    '=================================================================
    ' Create udpTimer
    '=================================================================
    Dim WithEvents udpTimer1 As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()
    ''' <summary>
    ''' Timers are created as fields are initialized, before the constructor body runs; Windows
    ''' Forms timers raise Tick on the UI thread, not on a worker thread.
    ''' </summary>
    Dim WithEvents udpTimer2 As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()

    Dim WithEvents comTimer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()

    Dim WithEvents tcpListenerTimer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()
    Dim WithEvents tcpListenerCloseTimer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()

    Private SendThread As Thread
    Private SendThread2 As Thread
    Private RecvThread As Thread
    Private RecvThread2 As Thread
    ''' <summary>
    ''' A private instance gives SyncLock a target that no outside code can lock.
    ''' </summary>
    Private DisplayDebugMsgLock As New Object

    Dim tmpAESKey16 As String = ""
    Dim tmpAESKey32 As String = ""
    Dim tmpPSrvIPData As String = ""
    Dim tmpIP_Address As String = ""
    Dim tmpIP_SubnetMask As String = ""
    Dim tmpIP_Gateway As String = ""
    Dim tmpDialogTyp2 As String = ""
    Dim tmpRS232Para2 As String = ""
    Dim udp2Data As String = ""
    Dim LastSendFailedData As String = ""
    Dim LastSendFailedTime As String = ""
    Dim TempEventDataHex As String = ""
    Dim tmpDeviceSNr As Integer
    Dim tmpPSrvPort As Integer
    Dim LastSendFlag As Integer
    Dim CheckForMsg As Integer
    Dim LastStat1 As Integer
    Dim LastStat2 As Integer
    Dim PSrvAliveInterval As Integer
    Dim LastLogoutTickCount As Integer
    Dim InactiveDeviceCount As Integer
    Dim FullEventBlockReceivedTick As Integer
    Dim Set_PicDbSrv_Visible As Integer
    Dim GCcnt As Integer
    Dim Show_udp19021F As Boolean
    Dim Timer1Busy As Boolean
    Dim Timer2Busy As Boolean
    Dim udp19021_Error As Boolean
    Dim udp10002_Error As Boolean
    Dim tcp19000_Error As Boolean
    Dim LoggedIn As Boolean
    Dim CloseTcpListenerRequired As Boolean
    Dim InitProgramOk As Boolean
    Dim DoEventCmdAnyway As Boolean
    Dim RestartComStatusThread As Boolean
    Dim RestartComStatusThread2 As Boolean
    Dim TempEventDataExists As Boolean
    Dim UpdateTrsProgDates As Boolean
    Dim SendNoConnectionDone As Boolean
    Dim SendConnectedDone As Boolean
    Dim RestartErrorMsgDone As Boolean
    Dim FormShownDone As Boolean
    Dim comTimerActive As Boolean
    Dim HandleEventDataActive As Boolean
    Dim ComSendReceiveActive As Boolean
    Dim HandleTcpDataActive As Boolean
    Dim ComStatusPolling2Active As Boolean
    Dim CheckElsIttConfig As Boolean
    Dim GetDeviceEventsFirstTime As Boolean
    Dim tmpDeviceTyp As Byte
#End Region

    ''' <summary>
    ''' InitializeComponent runs first so the designer's controls exist before any form property is
    ''' set.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Mono builds the window anew when ShowInTaskbar changes on a shown form, which inside Load
        ' runs Load twice and never raises Shown; set before the window exists, Load's own
        ' assignment changes nothing.
        If Not DO_DEBUGMODE Then Me.ShowInTaskbar = False
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' disposing is False on a finalizer call, when managed members must not be touched,
            ' and components can be Nothing when no designer component needed a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Finally makes the base form release its window even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
