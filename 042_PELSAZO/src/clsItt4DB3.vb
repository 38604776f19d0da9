' Manages a single ODBC connection opened with the Get_DOMITTDBA_Login credentials against
' ITT_DB_DSN, and guards it with itt4Connected so that extra connects or disconnects do nothing
' and return True. Disconnecting closes first, then blocks for 100 ms through xWait. During that
' time DoEvents keeps the message loop running until xWaitTimer's second mode returns True.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class clsItt4DB3

    Public OdbcConITT As clsOdbc4

    Private itt4Connected As Boolean

    Public Sub New()
        OdbcConITT = New clsOdbc4
    End Sub

    Public Function itt4_ConnectAsDOMITTDBA(ByRef DebugMsg As String) As Boolean    'Connect ...
        Dim Msg As String
        Dim User As String
        Dim Pass As String

        If itt4Connected Then Return True
        User = ""
        Pass = ""
        Get_DOMITTDBA_Login(User, Pass)
        OdbcConITT.ODBC_Init(ITT_USE_MSSQL, ITT_USE_FBSQL)
        If Not OdbcConITT.ODBC_OpenDatabase(User, Pass, ITT_DB_DSN, DebugMsg) Then Return False
        Msg = using1S("Connection to database: '#' opened...", ITT_DB_START)
        DebugMsg = AddByCrLfTS(DebugMsg, Msg)
        ' The flag changes only after the open succeeds, so a failed open leaves the object ready
        ' for another attempt.
        itt4Connected = True
        Return True
    End Function

    Public Function itt4_DisconnectDOMITTDBA(ByRef DebugMsg As String) As Boolean   'Disconnect ...
        Dim resultX As Boolean

        If Not itt4Connected Then Return True
        resultX = OdbcConITT.ODBC_CloseDatabase(ITT_DB_DSN, DebugMsg)
        xWait = 100
        ' The flag is cleared and the 100 ms wait runs even if closing failed, but that close
        ' result is what gets returned.
        itt4Connected = False
        Return resultX
    End Function

    Private WriteOnly Property xWait() As Integer
        Set(ByVal value As Integer)
            xWaitTimer(value, 1)
            Do While Not xWaitTimer(0, 2)
                DoEvents()
            Loop
        End Set
    End Property

    Private Function xWaitTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Static WaitMsec As Integer
        Static StartTick As Integer
        Dim NowTick As Integer

        ' Mode 1 records the start and duration, and mode 2 tests them. Any other mode returns
        ' False.
        Select Case mode
            Case 1
                StartTick = Get_TickCount()
                WaitMsec = msec
            Case 2
                NowTick = Get_TickCount()
                If StartTick > NowTick Or NowTick - StartTick >= WaitMsec Then
                    WaitMsec = 0
                    Return True
                End If
        End Select
    End Function
End Class
