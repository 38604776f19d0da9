' Loads one device configuration row and the time zone table over ODBC into program-wide
' variables, and opens and closes that connection. itt4_ConnectAsDOMITTDBA opens OdbcConITT, which
' Get_ITT_Config then reads through. Because of itt4Connected, a repeated connect or disconnect
' returns True without touching the database. After closing, xWait pauses for 100 ms and keeps
' pumping events through DoEvents while xWaitTimer measures the ticks.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class clsItt4DB1

    Public OdbcConITT As clsOdbc4

    Private itt4Connected As Boolean

    Public Sub New()
        OdbcConITT = New clsOdbc4
    End Sub

    ''' <summary>
    ''' Returns True only when both reads succeed. A failed read returns the default False and keeps
    ''' whatever was already assigned. An empty configuration table is not an error: defaults are
    ''' used, with device number -1.
    ''' </summary>
    Public Function Get_ITT_Config(ByRef DebugMsg As String) As Boolean
        Const Table As String = "quadalin.ITT_VarConfig"
        Dim Fields As String = "S1,S2,S3,S4,S5,I4,C4"
        Dim Where As String = ""
        Dim Order As String = ""
        Const RowsCount As Integer = 1
        Const FieldsCount As Integer = 7
        ' The code reads rows and fields starting at index 1.
        Dim Data(RowsCount, FieldsCount) As String
        Dim RowsRead As Integer
        Dim Done As Boolean
        Dim k As Integer
        Dim ZzNr As Integer
        Dim DefaultZZ As String
        Dim DefaultSGuard As String

        If Not OdbcConITT.ODBC_ReadXRowsXFields(
            Table, Fields, Where, Order, FieldsCount, RowsCount, Data, 0, RowsRead, Done, DebugMsg, 0, 0) Then
            Erase Data
            Exit Function
        Else
            If RowsRead = 0 Then
                ITT_DEVICE_NR = -1
                ITT_GROUP_ID = 0
                PRO_TRSCONFIG = 255
                ELS_LANGUAGE = 1
                FTagKalenderNr = 0
                OBJECT_PWD = 0
                ITT_DEVICE_DESC = ""
            Else
                ITT_DEVICE_NR = valI(Data(1, 1))
                ITT_GROUP_ID = valI(Data(1, 2))
                ' Only the low byte is kept; for example, a stored 300 becomes 300 And 255 = 44.
                PRO_TRSCONFIG = valI(Data(1, 3)) And &HFF
                ELS_LANGUAGE = valI(Data(1, 4))
                FTagKalenderNr = valI(Data(1, 5))
                OBJECT_PWD = valI(Data(1, 6))
                ITT_DEVICE_DESC = Data(1, 7)
            End If
            'Now get and prepare the Default ZeitZonen
            Array.Clear(ZzoneDa, 0, ZzoneDa.Length)
            'Default ZeitZonen...
            'Zeitzonen are always a must
            '-----------------------------------------------------------
            Const table2 As String = "quadalin.Zeitzonen"
            Dim Fields2 As String = "ZeitzonenNr,ZeitenString,ZeitenString2"
            ' Up to 32 zones numbered below 32 are read in order. Each zone read is marked in
            ' ZzoneDa, which was cleared first so that no flag survives from an earlier call.
            Dim Where2 As String = "where ZeitzonenNr < 32"
            Dim Order2 As String = "order by ZeitzonenNr"
            Const RowsCount2 As Integer = 32
            Const FieldsCount2 As Integer = 3
            Dim Data2(RowsCount2, FieldsCount2) As String

            If Not OdbcConITT.ODBC_ReadXRowsXFields(
            table2, Fields2, Where2, Order2, FieldsCount2, RowsCount2, Data2, 100, RowsRead, Done, DebugMsg, 0, 0
            ) Then
                Erase Data2
                Exit Function
            Else
                For k = 1 To RowsRead
                    ZzNr = valI(Data2(k, 1))
                    ZzoneDa(ZzNr) = True
                    Fill_ZZoneMinuten(ZzNr, Data2(k, 2), Data2(k, 3))
                Next k
                'Fill the DEFAULT ZZ...
                DefaultZZ = StringS("0", 7 * 24)            'per hour per week
                DefaultSGuard = StringS("0", 3 * 32)
                'SGLevel is 3 Bit pro Tag
                For k = 1 To 31
                    If Not ZzoneDa(k) Then
                        Call Fill_ZZoneMinuten(k, DefaultZZ, DefaultSGuard)
                    End If
                Next k
                Erase Data2
                Return True
            End If
        End If
    End Function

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
        ' The flag is set only after a successful open, so the next call retries a failed attempt
        ' in full.
        itt4Connected = True
        Return True
    End Function

    Public Function itt4_DisconnectDOMITTDBA(ByRef DebugMsg As String) As Boolean   'Disconnect ...
        Dim resultX As Boolean

        If Not itt4Connected Then Return True
        resultX = OdbcConITT.ODBC_CloseDatabase(ITT_DB_DSN, DebugMsg)
        xWait = 100
        ' The flag is cleared even when closing failed, and the close result is still returned.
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

        Select Case mode
            Case 1
                StartTick = Get_TickCount()
                WaitMsec = msec
            Case 2
                NowTick = Get_TickCount()
                ' The wait ends when the elapsed ticks reach WaitMsec, or when the current tick
                ' looks lower than the start, so a wrapped counter cannot hang the loop. For
                ' example, a start of 5000, now 5100 and a wait of 100 returns True.
                If StartTick > NowTick Or NowTick - StartTick >= WaitMsec Then
                    WaitMsec = 0
                    Return True
                End If
        End Select
    End Function

End Class
