' Keeps a file-backed ring buffer of fixed-length event records that survives restarts. Records 1
' to MAX_ER are event slots. Record MAX_ER1 holds the write pointer and a running count, and
' record MAX_ER2 holds the done pointer. CheckTcpEventDat must run first: it validates the file's
' size or rebuilds it with reset pointers. PutIntoTcpEventDat then appends events under a lock,
' and GetDiffTcpEventDat reports how many slots lie between the two pointers, using the
' module-level pointer copies that every read refreshes.
Option Strict Off
Option Explicit On

Module PSTCP_ER
    '================================================================================
    ' module : PSTCP_ER.bas
    ' date   : 02/03/2007
    ' subj   : Events
    '---------------------------
    ' mod    : 09/30/2008
    '================================================================================


    'TCP_EVENT1 --->  TCP_EVENT5
    '-> fixed length string / 20 bytes

    '************************************************************************************
    '*                         E R R O R N U M B E R -  R A N G E                       *
    '*    1000-8999 reserved for event-logging in pserv !!!                             *
    '*                   64000 - 64999 reserved for els-system !!!                      *
    '************************************************************************************
    Public Const MAX_ER = 64000
    Public Const MIN_ER = 1000
    ''' <summary>
    ''' Record numbers of the two pointer records, which sit directly after the MAX_ER event slots.
    ''' </summary>
    Public Const MAX_ER1 = 64001
    Public Const MAX_ER2 = 64002


    Private Const ModuleName As String = "PSTCP_ER"


    '------------------------------------------------
    Public Structure TcpEvent1PtrType
        ''' <summary>
        ''' ptrIN is the slot written most recently, not the next free one; after a reset it is 1,
        ''' so the first event goes to slot 2.
        ''' </summary>
        Dim ptrIN As Integer
        ''' <summary>
        ''' Running total of events written, kept across wraparounds and reset only when the file is
        ''' rebuilt.
        ''' </summary>
        Dim count As Double
        Dim dummy As Integer
        Dim dummy4 As Long
        Dim dummy5 As Long
    End Structure

    ''' <summary>
    ''' In-memory copy of record MAX_ER1, overwritten by every FileGet in this module.
    ''' </summary>
    Public TcpEvent1Ptr As TcpEvent1PtrType
    '------------------------------------------------
    Public Structure TcpEvent2PtrType
        ''' <summary>
        ''' ptrDONE is the other end of the ring; only the reset and reads of it are done here.
        ''' </summary>
        Dim ptrDONE As Integer
        Dim dummy1 As Integer
        Dim dummy2 As Integer
        Dim dummy3 As Integer
        Dim dummy4 As Long
        Dim dummy5 As Long
    End Structure
    Public TcpEvent2Ptr As TcpEvent2PtrType

    '------------------------------------------------
    Public Structure TcpEventType
        '-l 32 ELS$RPC:ELS_EVENT_DAT -w -d
        <VBFixedArray(31)> Dim xevent() As Byte 'fixed length string
    End Structure

    ''' <summary>
    ''' Used only for its length, which is the record length when opening the file in Random mode.
    ''' </summary>
    Private TcpEvent0 As TcpEventType '0

    ' I/O blocking of tcp_ev.dat with others
    Private TcpEventDatLock As Object = New Object


    '****************************************************
    Public Function CheckTcpEventDat() As Boolean
        On Error GoTo Err_

        ' The fixed array must exist before Len(TcpEvent0) is taken as the record length.
        If TcpEvent0.xevent Is Nothing Then
            ReDim TcpEvent0.xevent(31)
        End If

        Dim TcpEventDatLen As Long
        Dim TcpEventDatLoF As Long
        Dim freex As Integer, ER As Integer
        Dim buf As String
        freex = FreeFile()
        FileOpen(freex, PServEventFile, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(TcpEvent0))

        TcpEventDatLoF = LOF(freex)
        ' A valid file holds exactly MAX_ER2 records, so any other size is treated as damaged.
        TcpEventDatLen = MAX_ER2 * Len(TcpEvent0)
        If TcpEventDatLoF = TcpEventDatLen Then
            FileGet(freex, TcpEvent1Ptr, MAX_ER1)
            FileGet(freex, TcpEvent2Ptr, MAX_ER2)
            FileClose((freex))
            CheckTcpEventDat = True
            Exit Function
        Else
            FileClose((freex))
            ' An empty file is rebuilt without asking; a wrongly sized one only after the user
            ' answers Yes, otherwise the function returns False.
            If TcpEventDatLoF <> 0 Then
                If MsgBox1(Using2S(lg(24), CStr(TcpEventDatLoF), PServEventFile) & vbCrLf & vbCrLf & Space(40) & "C R E A T E   N E W    F I L E  ?", MsgBoxStyle.Exclamation Or vbYesNo, "") <> vbYes Then
                    Exit Function
                End If
            End If

            '=========================================================
            'create new file
            buf = StringC(Chr(0), Len(TcpEvent0) * 100)

            KillX(PServEventFile)
            freex = FreeFile()
            FileOpen(freex, PServEventFile, OpenMode.Binary, OpenAccess.Write, OpenShare.Shared)
            ' 640 blocks of 100 records each write 64000 = MAX_ER zeroed slots; the pointer
            ' records written next extend the file to MAX_ER2 records.
            For ER = 1 To 640
                FilePut(freex, buf)
            Next

            FileClose((freex))
            TcpEvent1Ptr.ptrIN = 1
            TcpEvent2Ptr.ptrDONE = 1
            TcpEvent1Ptr.count = 0
            freex = FreeFile()
            FileOpen(freex, PServEventFile, OpenMode.Random, OpenAccess.Write, OpenShare.Shared, Len(TcpEvent1Ptr))

            FilePut(freex, TcpEvent1Ptr, MAX_ER1)
            FilePut(freex, TcpEvent2Ptr, MAX_ER2)
            FileClose((freex))
            ' The count file is deleted along with the rebuilt event file.
            KillX(PServEvCntFile)
            pservtcpF.AddToText(Using1S(lg(16), """" & PServEventFile & """"), 9)
            CheckTcpEventDat = True
            Exit Function
        End If
Exit_:
        Exit Function
Err_:
        If freex <> 0 Then FileClose(freex)
        Display_ErrMsg(Err.Number, Err.Description, ModuleName, "CheckTcpEventDat", "")
        Resume Exit_
    End Function

    'Wrapper function for PutIntoTcpEventDatX
    '[IN] status_event 
    Public Function PutIntoTcpEventDat(ByRef TcpEvent As TcpEventType, ByVal IsStatusEvent As Boolean) As Integer
        ' Serializes writers within this process; only this wrapper takes the lock in this module.
        SyncLock TcpEventDatLock
            PutIntoTcpEventDat = PutIntoTcpEventDatX(TcpEvent, IsStatusEvent)
        End SyncLock
    End Function

    '****************************************************
    'Bezeichnung:   "PutIntoTcpEventDat"
    'Function    :
    '   Schreiben in Keller
    '
    'In: 
    '   [ByRef] TcpEvent
    '   
    'Out:
    '              0  ... OK
    '              2  ... buffer overflow
    '              3  ... Exception
    '****************************************************
    Private CHECK_TCP_EVENT5_xLine As String
    Private IsFirstCheckTcpEvent5_ As Boolean
    Public Function PutIntoTcpEventDatX(ByRef TcpEvent As TcpEventType, ByVal IsStatusEvent As Boolean) As Integer
        Dim tcp_event_ptr As Integer, freex As Integer

        PutIntoTcpEventDatX = 0

        ' The atom name is built once on the first call, so later changes to xLineNr do not change
        ' it.
        If IsFirstCheckTcpEvent5_ = False Then
            IsFirstCheckTcpEvent5_ = True
            CHECK_TCP_EVENT5_xLine = Using1I("CHECK_TCP_EVENT5_#", xLineNr) & vbNullChar
        End If

        On Error GoTo Err_

        freex = FreeFile()
        FileOpen(freex, PServEventFile, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.Shared, Len(TcpEvent))

        '+++++++++++++++++++++++++++
        FileGet(freex, TcpEvent1Ptr, MAX_ER1)  'get the 32-byte structure
        FileGet(freex, TcpEvent2Ptr, MAX_ER2)  'get the 32-byte structure


        '============================
        'increment ptrIN
        tcp_event_ptr = TcpEvent1Ptr.ptrIN
        tcp_event_ptr = tcp_event_ptr + 1
        ' Wraparound: from ptrIN = 64000 the next slot is 64001, which exceeds MAX_ER and becomes
        ' 1.
        If tcp_event_ptr > MAX_ER Then
            tcp_event_ptr = 1
        End If
        '============================
        If tcp_event_ptr = TcpEvent2Ptr.ptrDONE Then     'buffer overflow
            FileClose((freex))
            PutIntoTcpEventDatX = 2
            Exit Function
        End If

        TcpEvent1Ptr.ptrIN = tcp_event_ptr
        TcpEvent1Ptr.count = TcpEvent1Ptr.count + 1 'zaehler

        ' The slot is written before the pointer record that advertises it.
        FilePut(freex, TcpEvent, tcp_event_ptr)
        FilePut(freex, TcpEvent1Ptr, MAX_ER1)

        FileClose((freex))

        ' The daily counters grow only after a successful write, not on overflow or error.
        EventsToday += 1
        If IsStatusEvent Then
            StatusEventsToday += 1
        End If

        ' Adds the name to the Windows global atom table, which other processes can query, unless
        ' it is already there.
        If GlobalFindAtom(CHECK_TCP_EVENT5_xLine) = 0 Then
            GlobalAddAtom(CHECK_TCP_EVENT5_xLine)
        End If

Exit_:
        Exit Function
Err_:
        ' freex is nonzero only once FreeFile has run, so the handler closes only a handle this
        ' call obtained.
        If freex <> 0 Then FileClose(freex)
        Display_ErrMsg(Err.Number, Err.Description, ModuleName, "PutIntoTcpEventDat", "")
        PutIntoTcpEventDatX = 3
        Resume Exit_

    End Function

    '****************************************************
    'Bezeichnung:   "GetDiffTcpEventDat"
    'Function    :
    '   returns the difference
    '
    'In: 
    '   [LoadFromFile]
    'Out:
    '****************************************************
    Public Function GetDiffTcpEventDat(ByVal LoadFromFile As Boolean) As Integer
        On Error GoTo Err_

        Dim freex As Integer
        ' With False, the pointers cached by the last read or write are used without touching the
        ' file.
        If LoadFromFile Then
            freex = FreeFile()
            FileOpen(freex, PServEventFile, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(TcpEvent0))

            '+++++++++++++++++++++++++++
            FileGet(freex, TcpEvent1Ptr, MAX_ER1)  'get the 32-byte structure
            FileGet(freex, TcpEvent2Ptr, MAX_ER2)  'get the 32-byte structure

            FileClose((freex))
        End If
        ' Equal pointers mean no slots lie between them, so the result is 0.
        If TcpEvent2Ptr.ptrDONE = TcpEvent1Ptr.ptrIN Then
            GetDiffTcpEventDat = 0
        ElseIf TcpEvent2Ptr.ptrDONE < TcpEvent1Ptr.ptrIN Then
            GetDiffTcpEventDat = TcpEvent1Ptr.ptrIN - TcpEvent2Ptr.ptrDONE
        Else
            ' Wrapped case: with ptrIN = 5 and ptrDONE = 63998, the result is 5 + 64000 - 63998 =
            ' 7, counting slots 63999, 64000 and 1 through 5.
            GetDiffTcpEventDat = TcpEvent1Ptr.ptrIN + MAX_ER - TcpEvent2Ptr.ptrDONE
        End If
Exit_:
        Exit Function
Err_:
        ' On an error the result stays at its default of 0.
        Display_ErrMsg(Err.Number, Err.Description, ModuleName, "GetDiffTcpEventDat", "")
        Resume Exit_
    End Function

End Module
