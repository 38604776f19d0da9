' Moves device events from a shared circular record file into this line's device list, status and
' history tables, writes encrypted per-device parameter records, and manages named entries in the
' system-wide global atom table. HandleTcpEvents asks GetDiffTcpEventDat how many records are
' pending, then for up to eight records calls GetFromTcpEventDat, dispatches the record in
' TcpEvent to WriteTcpEvent (or WriteMifareEvent when byte 31 is 77) and calls
' CommitGetFromTcpEventDat to advance the reader pointer, all inside Lock_EventTables with Commit
' or Rollback. The file's last two 32-byte records hold the writer's in-pointer and the reader's
' done-pointer, and MAX_ER, MAX_ER1 and MAX_ER2 locate them once the file length has been checked.
' WriteEls5PSrvFile keeps its AES and IP helper objects in statics across calls until a call with
' "EOF" or "CLS" resets them.
Option Strict On
Option Explicit On

Module PSRVTCP

    Private Const ModuleName As String = "PSRVTCP"

    ''' <summary>
    ''' One event record of the ring file; Len(TcpEvent) is the record length for every Random-mode
    ''' open of the event file and the unit of the file length check in GetDiffTcpEventDat.
    ''' </summary>
    Public Structure TcpEventType
        <VBFixedArray(31)> _
        Public xEvent() As Byte '32 bytes

        Public Sub Initialize()
            ' The array field stays Nothing until this runs, so PSRVTCP_Initialize must call it
            ' before any record is read into the structure; ReDim xEvent(31) gives indices 0 to
            ' 31.
            ReDim xEvent(31)
        End Sub
    End Structure

    ''' <summary>
    ''' Layout of the last record of the ring file (record number MAX_ER2), which holds the reader's
    ''' done-pointer; the padding gives it the length of one event record so it fills exactly one
    ''' Random-mode slot.
    ''' </summary>
    Public Structure TcpEvent2PtrType
        ''' <summary>
        ''' Record number of the last event consumed; CommitGetFromTcpEventDat advances it by one
        ''' and wraps from MAX_ER back to 1.
        ''' </summary>
        Public ptrDONE As Integer
        '4
        <VBFixedArray(27)> _
        Public dummy() As Byte '32-4
        '32

        Public Sub Initialize()
            ReDim dummy(27)
        End Sub
    End Structure

    ''' <summary>
    ''' Layout of the second-to-last record (record number MAX_ER1), holding the writer's
    ''' in-pointer; only ptrIN is read by this module, the other fields fill out the record.
    ''' </summary>
    Public Structure TcpEvent1PtrType
        ''' <summary>
        ''' Record number of the last event written by the producer; pending work exists whenever it
        ''' differs from ptrDONE.
        ''' </summary>
        Public ptrIN As Integer           '4
        Public Count As Double            '8
        Public dummy As Integer           '4
        Public dummy4 As Long             '8
        Public dummy5 As Long             '8
        '32
    End Structure

    ''' <summary>
    ''' Path of the ring file; GetDiffTcpEventDat returns 0 while this file does not exist.
    ''' </summary>
    Public PServEventFile As String
    Public PServIP As String
    Public PServStartSek As Integer

    ''' <summary>
    ''' Buffer shared between the read step and the dispatch step: GetFromTcpEventDat fills it and
    ''' WriteTcpEvent and WriteMifareEvent parse its bytes directly, so nothing may overwrite it
    ''' between those calls.
    ''' </summary>
    Dim TcpEvent As TcpEventType
    Dim TcpEvent1Ptr As TcpEvent1PtrType

    Dim TcpEvent2Ptr As TcpEvent2PtrType
    ''' <summary>
    ''' Atom name built by InitTcpEventAtom from the line number, ending in vbNullChar;
    ''' InitTcpEventAtom must run before the add, find and delete routines, which all use it.
    ''' </summary>
    Dim TcpEventAtomX As String
    ''' <summary>
    ''' Handle from the most recent find, add or delete of the event atom; 0 means the atom was not
    ''' present or has been removed.
    ''' </summary>
    Public TcpEventAtomI As Short
    ''' <summary>
    ''' Set True by HandleTcpEventsX whenever pending records are found; nothing in this module
    ''' clears it.
    ''' </summary>
    Public PServEventsDone As Boolean

    ''' <summary>
    ''' Clears the three record buffers and allocates their fixed arrays; call it before the first
    ''' ring file read, since the reads fill these buffers.
    ''' </summary>
    Public Sub PSRVTCP_Initialize()
        TcpEvent = Nothing
        TcpEvent.Initialize()
        TcpEvent1Ptr = Nothing
        TcpEvent2Ptr = Nothing
        TcpEvent2Ptr.Initialize()
    End Sub

    ''' <summary>
    ''' Builds one parameter record for device dIdx from 16-byte blocks, each block filled and then
    ''' passed to Encrypt4 with the key taken from ELS2Key, and writes it at record number dIdx of
    ''' the line's psrv-dx file. THK_AESKey32 also acts as a control word: "EOF" encrypts the first
    ''' block of a freshly initialized record, writes that record at dIdx and drops the helpers,
    ''' while "CLS" only drops them, so the next call starts with new helper objects and reads the
    ''' key again.
    ''' </summary>
    Public Sub WriteEls5PSrvFile(ByVal dIdx As Integer, ByVal THK_AESKey32 As String, ByVal DEVSharedKey64 As String, ByVal ACM_RFNM_SNr As String)
        Dim PSrvFile As CONFIG.PSrvFileType
        PSrvFile = Nothing
        PSrvFile.Initialize()
        ' Fixed-length strings pad with spaces or truncate, so each assembled text becomes exactly
        ' 32 or 16 characters and the byte loops below always find enough characters.
        Dim TempString32 As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(32)
        Dim TempString16 As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(16)

        On Error GoTo errExit
        ' Statics keep the helpers and the key across calls so that every record of one file uses
        ' the same key; they are created on the first call and again after an "EOF" or "CLS"
        ' reset.
        Static IpFct As IP_FCT
        Static AES128X As AES128
        Static AESKey As String

        If AES128X Is Nothing Then
            IpFct = New IP_FCT
            AES128X = New AES128
            AESKey = AES128X.ELS2Key
        End If

        ' "EOF" jumps straight to the file write, so none of the device fields below are filled
        ' for this call.
        If THK_AESKey32 = "EOF" Then
            'reset for the next file
            AES128X.Encrypt4(PSrvFile.tf1_TypSNrAk, AESKey, 10)
            AESKey = ""
            'set new scenario
            AES128X = Nothing
            IpFct = Nothing
            GoTo writeFile
        End If
        ' "CLS" resets the statics and returns without touching the file.
        If THK_AESKey32 = "CLS" Then
            'set new scenario
            AESKey = ""
            AES128X = Nothing
            IpFct = Nothing
            Exit Sub
        End If

        Dim ACM_UMMELD_TYP, IPAddr As String
        Dim j, i As Integer

        ' The registration type code is two hex digits chosen by device class: UDP2 gives "01",
        ' UDP56 "05", UDP78 "07" and any other device "00".
        If DEVICE1.xDevice(dIdx).IsUdp2Device Then
            'UDP2Device (AES functions)
            ACM_UMMELD_TYP = ONLINE1.hex0(1, 2)
        ElseIf DEVICE1.xDevice(dIdx).IsUdp56Device Then
            'UDP56Device (AES functions)
            ACM_UMMELD_TYP = ONLINE1.hex0(5, 2)
        ElseIf DEVICE1.xDevice(dIdx).IsUdp78Device Then
            'UDP78Device (AES functions)
            ACM_UMMELD_TYP = ONLINE1.hex0(7, 2)
        Else
            'UDP1BasicDevice
            ACM_UMMELD_TYP = ONLINE1.hex0(0, 2)
        End If
        ' A serial of any length other than 8 is replaced by eight "0" characters so the hex
        ' layout of the first block keeps its positions.
        If ACM_RFNM_SNr.Length <> 8 Then ACM_RFNM_SNr = FUNCTIONS.StringS("0", 8)
        ' The absolute value of AkStatus as two hex digits, for example -3 becomes "03" and 26
        ' becomes "1A".
        Dim PLenStr As String = ONLINE1.hex0(Math.Abs(CInt(DEVICE1.xDevice(dIdx).AkStatus)), 2)
        ' The installation number as an eight-character string, filling the last eight hex digits
        ' of the first block.
        Dim LineNr As String = ONLINE1.str0(ONLINE1.ANLAGEN_NR, 8)

        ' With a two-character type and an eight-character serial the parts add up to
        ' 2+2+8+2+2+8+8 = 32 hex digits, which the loop below turns into 16 bytes.
        TempString32.Value = "01" & DEVICE1.xDevice(dIdx).DeviceTyp2.Value & DEVICE1.xDevice(dIdx).DeviceSNr.Value & PLenStr & ACM_UMMELD_TYP & ACM_RFNM_SNr & LineNr

        '-- create binary record
        j = 0
        ' Each pair of hex digits becomes one byte: i runs 1, 3, …, 31 while j runs 0 to 15, so
        ' "01" at position 1 becomes byte 0 with value 1.
        For i = 1 To 32 Step 2
            PSrvFile.tf1_TypSNrAk(j) = ONLINE1.valHexStrB(Mid(TempString32.Value, i, 2))
            j = j + 1
        Next

        '-- encrypt record
        AES128X.Encrypt4(PSrvFile.tf1_TypSNrAk, AESKey, 10)

        ' Resolves the address to store: a non-empty remote result that differs from the
        ' configured address is written to the line INI file and to the device; an empty remote
        ' result falls back to the INI lookup; a device without an address gets an empty one.
        If DEVICE1.xDevice(dIdx).IP_Adresse <> "" Then
            IPAddr = IpFct.Get_RemoteIP(DEVICE1.xDevice(dIdx).IP_Adresse, 0)
            If IPAddr <> "" Then
                'wenn auf remote seite IP Adresse neu angelegt wurde
                If DEVICE1.xDevice(dIdx).IP_Adresse <> IPAddr Then
                    ONLINE1.WriteIniString(ONLINE1.LINE_Inifile, "IPAddress", DEVICE1.xDevice(dIdx).IP_Adresse, IPAddr)
                    DEVICE1.xDevice(dIdx).IP_Adresse = IPAddr
                End If
            Else
                IPAddr = ONLINE1.SearchIniString(ONLINE1.LINE_Inifile, "IPAddress", DEVICE1.xDevice(dIdx).IP_Adresse, "")
            End If
        Else
            IPAddr = ""
        End If
        TempString16.Value = Chr(2) & IPAddr & Chr(0)

        j = 0
        For i = 1 To 16
            ' Each character of the padded text becomes one byte of the block by its character
            ' code.
            PSrvFile.tf2_IPAddr(j) = CByte(Asc(Mid(TempString16.Value, i, 1)))
            j = j + 1
        Next

        'encrypt (functions)
        AES128X.Encrypt4(PSrvFile.tf2_IPAddr, AESKey, 10)


        ' The description is split into 15-character slices starting at 1, 16, 31 and 46, each
        ' behind its own marker byte 3 to 6, so only the first 60 characters reach the record;
        ' slices past the end of a short description are empty and leave just marker, 0 and
        ' spaces.
        TempString16.Value = Chr(3) & Mid(DEVICE1.xDevice(dIdx).DeviceDesc, 1, 15) & Chr(0)
        j = 0
        For i = 1 To 16
            PSrvFile.tf3_xdesc(j) = CByte(Asc(Mid(TempString16.Value, i, 1)))
            j = j + 1
        Next

        'encrypt (functions)
        AES128X.Encrypt4(PSrvFile.tf3_xdesc, AESKey, 10)


        TempString16.Value = Chr(4) & Mid(DEVICE1.xDevice(dIdx).DeviceDesc, 16, 15) & Chr(0)
        j = 0
        For i = 1 To 16
            PSrvFile.tf4_xdesc(j) = CByte(Asc(Mid(TempString16.Value, i, 1)))
            j = j + 1
        Next

        'encrypt (functions)
        AES128X.Encrypt4(PSrvFile.tf4_xdesc, AESKey, 10)

        TempString16.Value = Chr(5) & Mid(DEVICE1.xDevice(dIdx).DeviceDesc, 31, 15) & Chr(0)
        j = 0
        For i = 1 To 16
            PSrvFile.tf5_xdesc(j) = CByte(Asc(Mid(TempString16.Value, i, 1)))
            j = j + 1
        Next

        'encrypt (functions)
        AES128X.Encrypt4(PSrvFile.tf5_xdesc, AESKey, 10)

        TempString16.Value = Chr(6) & Mid(DEVICE1.xDevice(dIdx).DeviceDesc, 46, 15) & Chr(0)
        j = 0
        For i = 1 To 16
            PSrvFile.tf6_xdesc(j) = CByte(Asc(Mid(TempString16.Value, i, 1)))
            j = j + 1
        Next

        'encrypt (functions)
        AES128X.Encrypt4(PSrvFile.tf6_xdesc, AESKey, 10)


        ' Key blocks: a UDP2 device with a 32-digit key fills tf7 only; a UDP56 or UDP78 device
        ' with a 64-digit key fills tf7 from the first half and tf8 from the second; any other
        ' combination leaves both blocks as initialized. In all three branches both blocks still
        ' pass through Encrypt4, so every block of a normal record is encrypted.
        If DEVICE1.xDevice(dIdx).IsUdp2Device AndAlso THK_AESKey32.Length = 32 Then
            j = 0
            For i = 1 To 32 Step 2
                PSrvFile.tf7_AESKey(j) = ONLINE1.valHexStrB(Mid(THK_AESKey32, i, 2))
                j = j + 1
            Next
            'encrypt (functions)
            AES128X.Encrypt4(PSrvFile.tf7_AESKey, AESKey, 10)
            AES128X.Encrypt4(PSrvFile.tf8_AESKey, AESKey, 10)
        ElseIf (DEVICE1.xDevice(dIdx).IsUdp56Device OrElse DEVICE1.xDevice(dIdx).IsUdp78Device) AndAlso THK_AESKey32.Length = 64 Then
            ' Digits 1 to 32 of the 64-digit key go into tf7 here, and digits 33 to 64 go into tf8
            ' below.
            j = 0
            For i = 1 To 32 Step 2
                PSrvFile.tf7_AESKey(j) = ONLINE1.valHexStrB(Mid(THK_AESKey32, i, 2))
                j = j + 1
            Next
            'encrypt (functions)
            AES128X.Encrypt4(PSrvFile.tf7_AESKey, AESKey, 10)
            j = 0
            For i = 33 To 64 Step 2
                PSrvFile.tf8_AESKey(j) = ONLINE1.valHexStrB(Mid(THK_AESKey32, i, 2))
                j = j + 1
            Next
            'encrypt (functions)
            AES128X.Encrypt4(PSrvFile.tf8_AESKey, AESKey, 10)
        Else
            'encrypt (functions)
            AES128X.Encrypt4(PSrvFile.tf7_AESKey, AESKey, 10)
            AES128X.Encrypt4(PSrvFile.tf8_AESKey, AESKey, 10)
        End If
        ' The shared-key blocks tf9 and tfA are filled only for UDP56 or UDP78 devices given
        ' exactly 64 hex digits, first half into tf9 and second half into tfA; otherwise they are
        ' encrypted as initialized.
        If DEVICE1.xDevice(dIdx).IsUdp56Device OrElse DEVICE1.xDevice(dIdx).IsUdp78Device Then
            If DEVSharedKey64.Length = 64 Then
                j = 0
                For i = 1 To 32 Step 2
                    PSrvFile.tf9_AESKey(j) = ONLINE1.valHexStrB(Mid(DEVSharedKey64, i, 2))
                    j = j + 1
                Next
                'encrypt (functions)
                AES128X.Encrypt4(PSrvFile.tf9_AESKey, AESKey, 10)
                j = 0
                For i = 33 To 64 Step 2
                    PSrvFile.tfA_AESKey(j) = ONLINE1.valHexStrB(Mid(DEVSharedKey64, i, 2))
                    j = j + 1
                Next
                'encrypt (functions)
                AES128X.Encrypt4(PSrvFile.tfA_AESKey, AESKey, 10)
            Else
                AES128X.Encrypt4(PSrvFile.tf9_AESKey, AESKey, 10)
                AES128X.Encrypt4(PSrvFile.tfA_AESKey, AESKey, 10)
            End If
        Else
            AES128X.Encrypt4(PSrvFile.tf9_AESKey, AESKey, 10)
            AES128X.Encrypt4(PSrvFile.tfA_AESKey, AESKey, 10)
        End If

writeFile:
        ' The '#' in the file name is replaced by the line number, so each line has its own file.
        Dim AppPath As String = ONLINE1.AppDir & USINGX.using1I("psrv-dx#.dat", ONLINE1.xLineNr)
        Dim FF As Integer = FreeFile()
        ' Random mode with record length Len(PSrvFile) gives every device a fixed slot, and
        ' FilePut at record dIdx overwrites only that device's record; FilePut record numbers
        ' start at 1.
        FileOpen(FF, AppPath, OpenMode.Random, OpenAccess.Write, OpenShare.Shared, Len(PSrvFile))
        FilePut(FF, PSrvFile, dIdx)
        FileClose(FF)
exitF:
        Exit Sub

' Shows the path if it was already built, plus error number and text, and leaves through exitF
' without rethrowing.
errExit:
        Dim ErrText As String
        If AppPath <> "" Then ErrText = AppPath & vbCrLf & vbCrLf
        ErrText = ErrText & ONLINE1.lg(145) & ": " & CStr(Err.Number) & vbCrLf & Err.Description
        MsgBoxDbg(ErrText, MsgBoxStyle.Exclamation)
        Resume exitF

    End Sub

    '---------------------------------------------------------------------------
    Public Sub AddAlarmAtom()
        '-------------------
        '- add ALARM-Atom -
        '-------------------
        Dim INI_Alarm5EventAtom As String = "CHECK_ALARM5_EVENT" & vbNullChar
        ' GlobalFindAtom returns 0 when the name is absent, so the atom is added only once even
        ' when this runs repeatedly; the trailing vbNullChar terminates the name for the API.
        If GlobalFindAtom(INI_Alarm5EventAtom) = 0 Then GlobalAddAtom(INI_Alarm5EventAtom)
    End Sub

    ''' <summary>
    ''' Adds the per-line parameter-file atom and, in intelligent transfer mode, a second per-line
    ''' atom, each only when it is not already present.
    ''' </summary>
    Public Sub AddPSrvFileAtom()
        '---------------------------
        '- add CHECK_PSRV5_FILE_# -
        '---------------------------
        Dim INI_PSrv5EventAtom As String = USINGX.using1I("CHECK_PSRV5_FILE_#", ONLINE1.xLineNr) & vbNullChar
        If GlobalFindAtom(INI_PSrv5EventAtom) = 0 Then GlobalAddAtom(INI_PSrv5EventAtom)

        If ONLINE1.PRO_TRSMODE_INTELLIGENT Then
            INI_PSrv5EventAtom = USINGX.using1I("CHECK_ISRV5_FILE_#", ONLINE1.xLineNr) & vbNullChar
            If GlobalFindAtom(INI_PSrv5EventAtom) = 0 Then GlobalAddAtom(INI_PSrv5EventAtom)
        End If
    End Sub

    ''' <summary>
    ''' Polls the per-line parameter-file atom until it disappears, for at most 2000 ms, and pumps
    ''' messages between polls through ONLINE1.DoEvents so the program stays responsive; it returns
    ''' on timeout without reporting which case ended the wait.
    ''' </summary>
    Public Sub Wait2PSrvFileAtom()
        '----------------------------------
        '- wait for CHECK_PSRV5_FILE_# -
        '----------------------------------
        Dim INI_PSrv5EventAtom As String = USINGX.using1I("CHECK_PSRV5_FILE_#", ONLINE1.xLineNr) & vbNullChar
        Dim WaitMSec As Integer = 2000

        Dim ATickCount, tcount, MillisecTimeOut As Integer
        MillisecTimeOut = WaitMSec
        ATickCount = ONLINE1.Get_TickCount()
        Do
            tcount = ONLINE1.Get_TickCount()
            ' The check ATickCount <= tcount ends the wait if the tick counter wraps below its
            ' start value, instead of waiting through a negative difference.
            If ATickCount <= tcount AndAlso tcount - ATickCount < MillisecTimeOut Then
                If GlobalFindAtom(INI_PSrv5EventAtom) = 0 Then
                    Exit Do
                End If
            Else
                Exit Do
            End If
            ONLINE1.DoEvents(True)
        Loop
    End Sub

    ''' <summary>
    ''' Builds the per-line event atom name once; the add, find and delete routines depend on it.
    ''' </summary>
    Public Sub InitTcpEventAtom()
        TcpEventAtomX = USINGX.using1I("CHECK_TCP_EVENT5_#", ONLINE1.xLineNr) & vbNullChar
    End Sub
    ''' <summary>
    ''' Adds the event atom only if it is missing and keeps its handle in TcpEventAtomI either way.
    ''' </summary>
    Public Sub AddTcpEventAtom()
        '--------------------------
        '- add CHECK_TCP_EVENT5_# -
        '--------------------------
        TcpEventAtomI = GlobalFindAtom(TcpEventAtomX)
        If TcpEventAtomI = 0 Then TcpEventAtomI = GlobalAddAtom(TcpEventAtomX)
    End Sub

    Public Sub FindTcpEventAtom()
        '---------------------------
        '- find CHECK_TCP_EVENT5_# -
        '---------------------------
        TcpEventAtomI = GlobalFindAtom(TcpEventAtomX)
    End Sub

    ''' <summary>
    ''' GlobalDeleteAtom returns 0 on success, so TcpEventAtomI ends as 0 after a successful delete.
    ''' </summary>
    Private Sub DeleteTcpEventAtom()
        TcpEventAtomI = GlobalFindAtom(TcpEventAtomX)
        If TcpEventAtomI <> 0 Then TcpEventAtomI = GlobalDeleteAtom(TcpEventAtomI)
    End Sub

    ''' <summary>
    ''' Record numbers inside the ring file: MAX_ER2 is the last record (done-pointer), MAX_ER1 the
    ''' one before it (in-pointer) and MAX_ER the last event slot; a 3264-byte file has 102 records,
    ''' so events use 1 to 100, the in-pointer 101 and the done-pointer 102.
    ''' </summary>
    Dim MAX_ER As Integer
    Dim MAX_ER1 As Integer
    Dim MAX_ER2 As Integer
    ' Set by GetFromTcpEventDat and CommitGetFromTcpEventDat when their file access completed.
    Dim TcpEventFileOk As Boolean
    ''' <summary>
    ''' Returns how many event records lie between the done-pointer and the in-pointer, or 0 when
    ''' the file is missing, has a bad length or nothing is pending.
    ''' </summary>
    Public Function GetDiffTcpEventDat() As Integer
        On Error GoTo errExit
        ' The length is checked only until it passes once; after that the computed record numbers
        ' are reused for the rest of the run.
        Static FileLenChecked As Boolean
        Dim Msg0 As String
        Dim ErrString As String
        Dim F_len As Integer

        If Not FileLenChecked Then
            ' A missing file returns 0 without setting FileLenChecked, so the next call checks the
            ' file again.
            If FileExists(PServEventFile, False) = False Then
                Exit Function
            End If
            Dim F As Integer = FreeFile()
            FileOpen(F, PServEventFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared, -1)
            F_len = CInt(LOF(F))
            FileClose(F)
            ' A length that is not a whole number of event records is logged between two framing
            ' lines and returns 0; the check is repeated on every later call.
            If (F_len Mod Len(TcpEvent)) <> 0 Then
                Msg0 = USINGX.using2S("FileLen-Error (# Bytes) in file #.", CStr(F_len), PServEventFile)
                WriteDebugFile(Msg0)
                ErrString = onlineF.BuildLineString(Msg0)
                onlineF.AddToText(ErrString, 12, False, False)
                onlineF.AddToText(Msg0, 12, False, False)
                onlineF.AddToText(ErrString, 12, False, False)
                Exit Function
            End If
            MAX_ER2 = F_len \ Len(TcpEvent)
            MAX_ER1 = MAX_ER2 - 1
            MAX_ER = MAX_ER2 - 2
            FileLenChecked = True
        End If

        Dim F1 As Integer = FreeFile()

        FileOpen(F1, PServEventFile, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(TcpEvent))
        'read pointer_first
        FileGet_TE1Ptr(F1, TcpEvent1Ptr, MAX_ER1)
        FileGet_TE2Ptr(F1, TcpEvent2Ptr, MAX_ER2)
        FileClose(F1)

        ' Equal pointers mean the reader has caught up with the writer.
        If TcpEvent2Ptr.ptrDONE = TcpEvent1Ptr.ptrIN Then
            '- in-ptr = done-ptr
            '--> quit
            GetDiffTcpEventDat = 0
            Exit Function
        End If

        ' Without wrap the count is the plain difference; after a wrap the event slots from done+1
        ' to MAX_ER and 1 to in are counted: MAX_ER 100, done 98, in 3 gives 3+100-98 = 5 (records
        ' 99, 100, 1, 2, 3).
        If TcpEvent2Ptr.ptrDONE < TcpEvent1Ptr.ptrIN Then
            GetDiffTcpEventDat = TcpEvent1Ptr.ptrIN - TcpEvent2Ptr.ptrDONE
        Else
            GetDiffTcpEventDat = TcpEvent1Ptr.ptrIN + MAX_ER - TcpEvent2Ptr.ptrDONE
        End If
        Exit Function
exitF:
        Exit Function

errExit:
        Msg0 = PServEventFile & vbCrLf & vbCrLf
        Msg0 = Msg0 & ONLINE1.lg(145) & ": " & CStr(Err.Number) & vbCrLf & Err.Description
        MsgBoxDbg(Msg0, MsgBoxStyle.Exclamation)
        ' The file number is closed only if one had been obtained before the error.
        If F1 <> 0 Then FileClose(F1)
        Resume exitF
    End Function

    ''' <summary>
    ''' Reads both pointers fresh and loads the record after the done-pointer into TcpEvent without
    ''' advancing anything; TcpEventFileOk turns True only when the whole read succeeded, and
    ''' HandleTcpEventsX stops its batch otherwise.
    ''' </summary>
    Private Sub GetFromTcpEventDat()
        On Error GoTo errExit
        TcpEventFileOk = False

        Dim F1 As Integer = FreeFile()

        FileOpen(F1, PServEventFile, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(TcpEvent))

        'read pointer_first
        FileGet_TE1Ptr(F1, TcpEvent1Ptr, MAX_ER1)
        FileGet_TE2Ptr(F1, TcpEvent2Ptr, MAX_ER2)

        Dim TempPtr As Integer = TcpEvent2Ptr.ptrDONE
        TempPtr += 1
        ' Record numbers start at 1, so when the done-pointer stands at MAX_ER the next record to
        ' read is 1, not MAX_ER+1, which would be the in-pointer record.
        If TempPtr > MAX_ER Then TempPtr = 1

        FileGet_TE(F1, TcpEvent, TempPtr)
        FileClose(F1)
        TcpEventFileOk = True
exitF:
        Exit Sub

errExit:
        Dim ErrText As String = PServEventFile & vbCrLf & vbCrLf
        ErrText = ErrText & ONLINE1.lg(145) & ": " & CStr(Err.Number) & vbCrLf & Err.Description
        MsgBoxDbg(ErrText, MsgBoxStyle.Exclamation)
        FileClose(F1)
        Resume exitF
    End Sub

    ''' <summary>
    ''' Advances the done-pointer by one with the same wrap rule as GetFromTcpEventDat and writes
    ''' back only the done-pointer record; the pointers are read again here so the in-pointer the
    ''' producer keeps writing is never written back.
    ''' </summary>
    Private Sub CommitGetFromTcpEventDat()
        On Error GoTo errExit
        TcpEventFileOk = False

        'inc ptr_rcved
        Dim F1 As Integer = FreeFile()
        ' Opened for read and write in shared mode because the producer may hold the same file
        ' open.
        FileOpen(F1, PServEventFile, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.Shared, Len(TcpEvent))
        'read pointer_first
        FileGet_TE1Ptr(F1, TcpEvent1Ptr, MAX_ER1)
        FileGet_TE2Ptr(F1, TcpEvent2Ptr, MAX_ER2)

        Dim TempPtr As Integer = TcpEvent2Ptr.ptrDONE
        TempPtr += 1
        If TempPtr > MAX_ER Then TempPtr = 1
        TcpEvent2Ptr.ptrDONE = TempPtr
        FilePut(F1, TcpEvent2Ptr, MAX_ER2)
        FileClose(F1)
        TcpEventFileOk = True
exitF:
        Exit Sub

errExit:
        Dim ErrText As String
        ErrText = PServEventFile & vbCrLf & vbCrLf
        ErrText = ErrText & ONLINE1.lg(145) & ": " & CStr(Err.Number) & vbCrLf & Err.Description
        MsgBoxDbg(ErrText, MsgBoxStyle.Exclamation)
        FileClose(F1)
        Resume exitF
    End Sub

    ''' <summary>
    ''' Joins four bytes starting at idx into eight hex digits, most significant first, and converts
    ''' them: bytes 00 12 AB 34 give "0012AB34".
    ''' </summary>
    Private Function Extract_DeviceSNr(ByVal idx As Integer, ByRef Buffer() As Byte) As Integer
        Dim hexAscii As String
        Dim DevSN As String = ""
        Dim XI As Integer
        For XI = idx To idx + 3
            hexAscii = ONLINE1.hex0(Buffer(XI), 2)
            DevSN = DevSN & hexAscii
        Next
        Extract_DeviceSNr = ONLINE1.valHexStrI(DevSN)
    End Function

    ''' <summary>
    ''' Builds a device record for a network manager from its Devices table entry, found by type and
    ''' host address; it returns False when the lookup reports an error or finds nothing, and True
    ''' with RFNMxdev filled otherwise.
    ''' </summary>
    Private Function Build_RFNMDevice(ByVal DeviceTyp2 As String, ByVal DeviceSNr As String, ByVal IPAddr As String, ByRef RFNMxdev As CONFIG.DeviceType) As Boolean
        Dim xdev As CONFIG.DeviceType
        xdev = Nothing
        xdev.Initialize()
        Dim DeviceTyp As String
        Dim xdesc, SN, LID, WHR As String
        ' The type is "2D" when IsElsTWDevice accepts the reported type and "6D" otherwise, each
        ' with its own fixed description.
        If MIFARE1.IsElsTWDevice(DeviceTyp2) Then
            DeviceTyp = "2D"
            xdesc = "ELS ACM RF-NetManager V7"
        Else
            DeviceTyp = "6D"
            xdesc = "ENiQ ACM RF-NetManager"
        End If

        SN = "DeviceNr"
        ' using2S fills the two '#' placeholders in order, with the type first and the address
        ' second.
        WHR = USINGX.using2S("where DeviceTyp='#' and TCP_HostAdresse='#'", DeviceTyp, IPAddr)

        Dim IsReqField As Boolean

        LID = ONLINE1.Get_Field("quadalin.Devices", SN, WHR, IsReqField)
        If IsReqField Then Exit Function
        If LID = "" Then Exit Function
        xdev.DeviceNr = ONLINE1.valI(LID)
        xdev.DeviceTyp1.Value = DeviceTyp
        xdev.DeviceTyp2.Value = DeviceTyp
        xdev.DeviceSNr.Value = DeviceSNr
        xdev.DeviceDesc = xdesc
        'wichtig
        xdev.IsUdp78Device = True
        xdev.UdpMFIndex = 7
        xdev.UTC_LocalInitDate = "2018-01-01 00:00:00.000"
        ' The two event buffers are preset to 16 and 256 bytes, each of value 1.
        xdev.SP_EreigLogs = MIFARE1.StringToByteArray(FUNCTIONS.StringS("" & Chr(1), 16)) '16
        xdev.SP_Ereignis = MIFARE1.StringToByteArray(FUNCTIONS.StringS("" & Chr(1), 256)) '256

        RFNMxdev = xdev
        Build_RFNMDevice = True
        Exit Function
    End Function

    ''' <summary>
    ''' Handles records whose byte 31 is 77; byte 30 selects the form: "A" is a login and status
    ''' report, "R" is an event of a network manager written to history for a built device record,
    ''' and anything else is a device event for a device on this line. It returns True when the
    ''' record is finished, including unknown devices, and False when a database step fails, after
    ''' which the caller still commits the record.
    ''' </summary>
    Private Function WriteMifareEvent() As Boolean
        Dim c As CONFIG.DeviceType
        Dim D, DeviceSNr, DeviceLeser, EventString, TStr, Msg0 As String
        Dim LastLoginTime As String
        Dim Calc_UTC_DB_Time As String
        Dim HexStr, HexStr2 As String
        Dim IPAddr As String = ""
        Dim ll_str As String
        Dim Tag, Monat, Jahr, x, xdx, StartIdx As Integer
        Dim StateIdx As Integer = -1
        Dim LevelIdx As Integer = -1
        Dim INPidx As Integer = -1
        Dim OUTidx As Integer = -1
        Dim SFidx As Integer = -1
        Dim EventCnt As Long
        Dim EventCounter As Long
        Dim DevNr, DevLineNr As Integer
        Dim ddw, SqlOk As Boolean
        Dim StatusBits, FirstMatchingDx, StatusLo As Integer
        Dim ErrNbr As Integer
        Dim ErrDesc As String
        Dim AlarmEvent As String

        MIFARE1.ByteArrayToHexAscii(TcpEvent.xEvent, True)
        c = Nothing
        On Error GoTo errExit

        '- Message-Formatierung & Konvertierung
        TStr = DateString

        Tag = ONLINE1.valI(Mid(TStr, 4, 2))
        Monat = ONLINE1.valI(Mid(TStr, 1, 2))
        Jahr = ONLINE1.valI(Mid(TStr, 7, 4))

        ' Byte 0 as two hex digits and bytes 1 to 4 as eight hex digits give the type and serial
        ' used to match DeviceTyp2 and DeviceSNr in the device list.
        D = ONLINE1.hex0(TcpEvent.xEvent(0), 2)
        DeviceSNr = ONLINE1.hex0(Extract_DeviceSNr(1, TcpEvent.xEvent), 8)

        Dim CheckRek1 As Boolean = (TcpEvent.xEvent(30) = AscW("R"c))
        Dim CheckActLogin As Boolean = (TcpEvent.xEvent(30) = AscW("A"c))
        Dim CheckInpOutSf As Boolean
        Dim EvTime As Date
        Dim tempStatus As String
        Dim StartDxN As Integer

        ' Login layout: byte 5 flag, byte 6, bytes 7-10 time, 11-14 address, 15-18 a value read
        ' but not kept, 19-20 inputs, 21-22 outputs, 23 state, 24 level, 25 SF, 26-29 event
        ' counter; every byte read is also appended to EventString.
        If CheckActLogin Then
            StartIdx = 5
            EventString = ""
            ' Byte 5 equal to 1 marks an input/output status report for devices behind this
            ' manager, handled completely in the CheckInpOutSf block below.
            CheckInpOutSf = (TcpEvent.xEvent(StartIdx) = 1)
            EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
            StartIdx = StartIdx + 1
            EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
            StartIdx = StartIdx + 1
            HexStr = ""
            For x = 1 To 4
                HexStr = HexStr & ONLINE1.hex0(TcpEvent.xEvent(StartIdx), 2)
                EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
                StartIdx = StartIdx + 1
            Next
            ' The four time bytes go through valH8DLoHi_UInt and Get_DbDateTimeS_1970, and the
            ' result is converted to local time for Calc_UTC_DB_Time.
            LastLoginTime = MIFARE1.Get_DbDateTimeS_1970(MIFARE1.valH8DLoHi_UInt(HexStr))

            EvTime = ONLINE1.DateTimeDBToDate(LastLoginTime)
            Calc_UTC_DB_Time = ONLINE1.DateToDateTimeDB(EvTime.ToLocalTime())

            IPAddr = ""
            For x = 1 To 4
                IPAddr = IPAddr & CStr(TcpEvent.xEvent(StartIdx))
                EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
                StartIdx = StartIdx + 1
                If x < 4 Then IPAddr = IPAddr & "."
            Next

            HexStr = ""
            For x = 1 To 4
                HexStr = HexStr & ONLINE1.hex0(TcpEvent.xEvent(StartIdx), 2)
                EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
                StartIdx = StartIdx + 1
            Next
            MIFARE1.valHexStrL(HexStr)

            HexStr2 = ""
            For x = 1 To 2
                HexStr2 = HexStr2 & ONLINE1.hex0(TcpEvent.xEvent(StartIdx), 2)
                EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
                StartIdx = StartIdx + 1
            Next
            ' Inputs and outputs are each two bytes read as a four-digit hex value.
            INPidx = ONLINE1.valHexStrI(HexStr2)
            HexStr2 = ""
            For x = 1 To 2
                HexStr2 = HexStr2 & ONLINE1.hex0(TcpEvent.xEvent(StartIdx), 2)
                EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
                StartIdx = StartIdx + 1
            Next
            OUTidx = ONLINE1.valHexStrI(HexStr2)
            StateIdx = TcpEvent.xEvent(StartIdx)
            EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
            StartIdx = StartIdx + 1
            LevelIdx = TcpEvent.xEvent(StartIdx)
            EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
            StartIdx = StartIdx + 1
            SFidx = TcpEvent.xEvent(StartIdx)
            EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
            StartIdx = StartIdx + 1
            HexStr = ""
            For x = 1 To 4
                HexStr = HexStr & ONLINE1.hex0(TcpEvent.xEvent(StartIdx), 2)
                EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
                StartIdx = StartIdx + 1
            Next
            EventCounter = MIFARE1.valHexStrL(HexStr)

            ' Low status byte: input bit 0 sets 16, input bit 1 sets 32, output bit 0 sets 1;
            ' inputs 3 and outputs 1 give 49, written as "31" into characters 3 and 4.
            If CheckInpOutSf Then
                tempStatus = "FFFF"
                If (INPidx And 1) <> 0 Then StatusBits = StatusBits Or 16
                If (INPidx And 2) <> 0 Then StatusBits = StatusBits Or 32
                If (OUTidx And 1) <> 0 Then StatusBits = StatusBits Or 1
                Mid(tempStatus, 3, 2) = ONLINE1.hex0(StatusBits, 2)
                If ONLINE1.DebugOn Then
                    TStr = WSQLLINE.DateTimeDbToGrSS(Calc_UTC_DB_Time) & " - "
                    TStr = TStr & D & "." & DeviceSNr & " - "
                    TStr = TStr & "INP=" & ONLINE1.hex0(INPidx, 4) & " - "
                    TStr = TStr & "OUT=" & ONLINE1.hex0(OUTidx, 4) & " - "
                    TStr = TStr & "SF=" & ONLINE1.hex0(SFidx, 2) & " - "
                    TStr = TStr & "EVCnt=" & CStr(EventCounter) & " - "
                    TStr = TStr & "Status=" & tempStatus
                    TStr = TStr & " - <RFNM>"
                    Call onlineF.AddToText(TStr, 5, True, False)
                End If
                ' Every UDP56 device behind this RFNM address with matching Dallevex type and serial
                ' gets the new low status byte. The record then ends here and touches no event
                ' counter.
                StartDxN = DEVICE1.ActiveDevices
                For xdx = 1 To StartDxN
                    c = DEVICE1.xDevice(xdx)
                    If c.IsUdp56Device _
                    AndAlso c.IP_Adresse = IPAddr _
                    AndAlso c.DallevexTyp.Value = D _
                    AndAlso c.DallevexSNr.Value = DeviceSNr Then
                        tempStatus = c.TuerStatus
                        ' An unset ("----") or malformed status is replaced by "FFFF" before only
                        ' the low byte is patched, so the high byte of a real status is kept.
                        If tempStatus = "----" OrElse tempStatus.Length <> 4 Then tempStatus = "FFFF"
                        Mid(tempStatus, 3, 2) = ONLINE1.hex0(StatusBits, 2)
                        If c.TuerStatus <> tempStatus Then
                            DEVICE1.xDevice(xdx).TuerStatus = tempStatus
                            Call DEVICE1.Set_TuerStat(DEVICE1.xDevice(xdx).DeviceNr, FUNCTIONS.AddHk(tempStatus), False)
                        End If
                        If FirstMatchingDx = 0 Then FirstMatchingDx = xdx
                    End If
                Next
                ' Only the first matching device is checked for a delayed login: when its level
                ' setup value is 15, the event is more than 90 seconds away from now and its
                ' online status is -1, an "SZ" command is queued and the command atom raised.
                If FirstMatchingDx > 0 Then
                    c = DEVICE1.xDevice(FirstMatchingDx)
                    If c.IsUdp56Device AndAlso (c.LowHighLevelDone = 15) AndAlso Math.Abs(SelectSecondsToNow(Calc_UTC_DB_Time)) > 90 AndAlso c.OnlineStatus = -1 Then
                        If Not DOMCOM1.Insert_OnlineCmd_X("SZ", ONLINE1.xLineNr, c.DeviceNr, 0, "--", True) Then Exit Function
                        AddOnlineCmdAtom()
                    End If
                End If
                WriteMifareEvent = True
                Exit Function
            End If
        Else
            ' Device event layout: bytes 5-18 become the event text, 19-22 the event counter,
            ' 23-24 are skipped, 25-28 the address.
            LastLoginTime = ""
            Calc_UTC_DB_Time = ""
            StartIdx = 5
            EventString = ""
            For x = 1 To 14
                EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
                StartIdx = StartIdx + 1
            Next
            HexStr = ""
            For x = 1 To 4
                HexStr = HexStr & ONLINE1.hex0(TcpEvent.xEvent(StartIdx), 2)
                EventString = EventString & Chr(TcpEvent.xEvent(StartIdx))
                StartIdx = StartIdx + 1
            Next
            EventCnt = MIFARE1.valHexStrL(HexStr)
            HexStr2 = ""
            For x = 1 To 2
                HexStr2 = HexStr2 & ONLINE1.hex0(TcpEvent.xEvent(StartIdx), 2)
                StartIdx = StartIdx + 1
            Next
            ONLINE1.valHexStrI(HexStr2)
            IPAddr = ""
            For x = 1 To 4
                IPAddr = IPAddr & CStr(TcpEvent.xEvent(StartIdx))
                StartIdx = StartIdx + 1
                If x < 4 Then IPAddr = IPAddr & "."
            Next
        End If

        ' A manager event is always reported as handled, even when the device record could not be
        ' built and nothing was written to history.
        If CheckRek1 Then
            If ONLINE1.DebugOn Then
                ' The event number shown is the character code of the first byte of the event
                ' text.
                Dim EvNrStr As String = CStr(Asc(Mid(EventString, 1, 1)))
                TStr = String.Format("Eventnumber: {0} received from ACM-RFNM: {1}.{2}", EvNrStr, D, DeviceSNr)
                Call onlineF.AddToText(TStr, 5, True, False)
            End If
            Dim RFNMxdev As CONFIG.DeviceType
            RFNMxdev = Nothing
            RFNMxdev.Initialize()
            If Build_RFNMDevice(D, DeviceSNr, IPAddr, RFNMxdev) Then
                Write_History(RFNMxdev, EventString, Tag, Monat, Jahr, ddw, False)
            End If
            WriteMifareEvent = True
            Exit Function
        End If

        ' When no device matches, the loop ends with xdx equal to ActiveDevices+1, which the next
        ' check uses.
        For xdx = 1 To DEVICE1.ActiveDevices
            c = DEVICE1.xDevice(xdx)
            If c.DeviceTyp2.Value = D AndAlso c.DeviceSNr.Value = DeviceSNr Then Exit For
        Next

        ' A device not on this line is looked up in the database to log which line owns it; the
        ' record is still reported as handled so it is consumed.
        If xdx > DEVICE1.ActiveDevices Then
            If Not DEVICE1.Get_DeviceLineNr(D, DeviceSNr, DevNr, DevLineNr) Then
                Msg0 = USINGX.using2S("Device: #.# not found in database.!", D, DeviceSNr) & " - "
                Msg0 = Msg0 & USINGX.using1S("Received (PSRV) data: #", ONLINE1.StringToHex2x(EventString))
                onlineF.AddToText(Msg0, 12, False, False)
                WriteMifareEvent = True
                Exit Function
            End If
            DeviceLeser = DEVICE1.Get_LeserName(DevNr)
            Msg0 = DeviceLeser & " - " & USINGX.using1S("(PSRV) Data: # received.!", ONLINE1.StringToHex2x(EventString))
            onlineF.AddToText(Msg0, 12, False, False)
            Msg0 = vbTab & USINGX.using2I("Device is assigned to Line: # and unknown for Line: #", DevLineNr, ONLINE1.xLineNr)
            onlineF.AddToText(Msg0, 12, False, False)
            WriteMifareEvent = True
            Exit Function
        End If

        ' High status byte: StateIdx*64 provides bits 6-7 and the level percentage is scaled to
        ' 0-63; state 1 and level 50 give 64 and (50*63)\100 = 31, so 95, written as "5F".
        If CheckActLogin Then
            Dim DevStatus As String = c.TuerStatus
            If DevStatus = "----" OrElse DevStatus.Length <> 4 Then DevStatus = "FFFF"
            Dim StateHi As Integer = StateIdx * 64
            Dim LevelHi As Integer = (LevelIdx * 63) \ 100
            Dim StatusHi As Integer = (StateHi And 192) Or (LevelHi And 63)
            Mid(DevStatus, 1, 2) = ONLINE1.hex0(StatusHi, 2)
            Select Case c.DeviceTyp2.Value
                ' These types keep the low status byte they already had, since only the high byte
                ' is rewritten for them.
                Case "28", "48", "50", "53", "58", "5C", "71"
                    'no input/output status
                Case Else
                    If (INPidx And 1) <> 0 Then StatusLo = StatusLo Or 16
                    If (INPidx And 2) <> 0 Then StatusLo = StatusLo Or 32
                    If (OUTidx And 1) <> 0 Then StatusLo = StatusLo Or 1
                    Mid(DevStatus, 3, 2) = ONLINE1.hex0(StatusLo, 2)
            End Select
            If c.TuerStatus <> DevStatus Then
                DEVICE1.xDevice(xdx).TuerStatus = DevStatus
                Call DEVICE1.Set_TuerStat(DEVICE1.xDevice(xdx).DeviceNr, FUNCTIONS.AddHk(DevStatus), False)
            End If
            If ONLINE1.DebugOn Then
                DEVICE1.xDevice(xdx).TuerStatDbg.Value = DevStatus
                DevNr = c.DeviceNr
                DeviceLeser = DEVICE1.Get_LeserName(DevNr)
                TStr = WSQLLINE.DateTimeDbToGrSS(Calc_UTC_DB_Time) & " - "
                TStr = TStr & D & "." & DeviceSNr & " - "
                TStr = TStr & "INP=" & ONLINE1.hex0(INPidx, 4) & " - "
                TStr = TStr & "OUT=" & ONLINE1.hex0(OUTidx, 4) & " - "
                TStr = TStr & "SF=" & ONLINE1.hex0(SFidx, 2) & " - "
                TStr = TStr & "EVCnt=" & CStr(EventCounter) & " - "
                TStr = TStr & "Status=" & DevStatus & " - "
                TStr = TStr & DeviceLeser
                Call onlineF.AddToText(TStr, 5, True, False)
            End If

            ' A jump in the event counter requests the missed range with "ME" as two eight-digit
            ' hex numbers: stored 10 and reported 14 give "0000000B0000000E"; the command is
            ' queued when online status is -1 and otherwise recorded as a failed command.
            If c.EventCounterMF_DB > 0 AndAlso c.EventCounterMF_DB <> EventCounter Then
                If (EventCounter - c.EventCounterMF_DB) > 0 Then

                    AlarmEvent = FUNCTIONS1.hex0L(c.EventCounterMF_DB + 1, 8) & FUNCTIONS1.hex0L(EventCounter, 8)
                    If c.OnlineStatus = -1 Then         'INSERT + Online-cmnd
                        If Not DOMCOM1.Insert_OnlineCmd_X("ME", ONLINE1.xLineNr, c.DeviceNr, 0, AlarmEvent, True) Then Exit Function
                        AddOnlineCmdAtom()
                    Else
                        If Not DOMCOM1.Insert_OnlineCmdFailed(xdx, "ME", c.DeviceNr, 0, AlarmEvent) Then Exit Function
                    End If

                End If

            End If
            ' The counter is saved to DX_BI1 only when it changed; on an SQL failure the function
            ' returns before the cached counter is updated.
            If DEVICE1.xDevice(xdx).EventCounterMF_DB <> EventCounter Then
                ll_str = "update quadalin.Devices set DX_BI1=" & CStr(EventCounter) & " where DeviceNr=" & CStr(c.DeviceNr)
                If Not WSQLLINE.SQL_ExecUpdateStatement(ONLINE1.TBL_LESER, "", ll_str, 0, SqlOk, "", -1, False) Then Exit Function
            End If
            DEVICE1.xDevice(xdx).EventCounterMF_DB = EventCounter

            ' UDP78 devices get the same delayed "SZ" command rule as the status report, with an
            ' empty argument.
            If c.IsUdp78Device Then
                If (c.LowHighLevelDone = 15) AndAlso Math.Abs(SelectSecondsToNow(Calc_UTC_DB_Time)) > 90 AndAlso c.OnlineStatus = -1 Then
                    If Not DOMCOM1.Insert_OnlineCmd_X("SZ", ONLINE1.xLineNr, c.DeviceNr, 0, "", True) Then Exit Function
                    AddOnlineCmdAtom()
                End If
            End If
        Else
            ' History is written first; if that fails the counter is left alone and the function
            ' returns False.
            If Not Write_History(DEVICE1.xDevice(xdx), EventString, Tag, Monat, Jahr, ddw, False) Then Exit Function
            ' The expected counter is the stored one plus one; a higher reported counter means
            ' records were skipped, so stored 10 and reported 14 request "0000000B" to "0000000D",
            ' the range before the current event.
            If c.EventCounterMF_DB > 0 Then
                c.EventCounterMF_DB += 1
                If c.EventCounterMF_DB <> EventCnt AndAlso (EventCnt - c.EventCounterMF_DB) > 0 Then
                    AlarmEvent = FUNCTIONS1.hex0L(c.EventCounterMF_DB, 8) & FUNCTIONS1.hex0L(EventCnt - 1, 8)
                    If c.OnlineStatus = -1 Then
                        If Not DOMCOM1.Insert_OnlineCmd_X("ME", ONLINE1.xLineNr, c.DeviceNr, 0, AlarmEvent, True) Then Exit Function
                        AddOnlineCmdAtom()
                    Else
                        If Not DOMCOM1.Insert_OnlineCmdFailed(xdx, "ME", c.DeviceNr, 0, AlarmEvent) Then Exit Function
                    End If
                End If
            End If
            If DEVICE1.xDevice(xdx).EventCounterMF_DB <> EventCnt Then
                ll_str = "update quadalin.Devices set DX_BI1=" & CStr(EventCnt) & " where DeviceNr=" & CStr(c.DeviceNr)
                If Not WSQLLINE.SQL_ExecUpdateStatement(ONLINE1.TBL_LESER, "", ll_str, 0, SqlOk, "", -1, False) Then Exit Function
            End If
            DEVICE1.xDevice(xdx).EventCounterMF_DB = EventCnt
        End If

        ' For a device with online status above 2, an event whose time lies within 20 seconds of
        ' now sets the status to 3; a login report is skipped when the previous one came less than
        ' 120 seconds ago.
        If c.OnlineStatus > 2 Then
            Dim CheckOnline As Boolean = True
            If CheckActLogin AndAlso TagesSekDiff(c.TagesSek(4)) < 120 Then CheckOnline = False
            If CheckOnline Then
                Dim EvTimeStr As String
                If CheckActLogin Then
                    EvTimeStr = LastLoginTime
                Else
                    ' For device events the time is taken from bytes 7-10, read the same way as
                    ' the login time.
                    HexStr = ONLINE1.hex0(TcpEvent.xEvent(7), 2) & ONLINE1.hex0(TcpEvent.xEvent(8), 2) & ONLINE1.hex0(TcpEvent.xEvent(9), 2) & ONLINE1.hex0(TcpEvent.xEvent(10), 2)
                    EvTimeStr = MIFARE1.Get_DbDateTimeS_1970(MIFARE1.valH8DLoHi_UInt(HexStr))
                End If
                EvTimeStr = ONLINE1.DateToDateTimeDB(ONLINE1.DateTimeDBToDate(EvTimeStr).ToLocalTime())
                If Math.Abs(SelectSecondsToNow(EvTimeStr)) < 20 Then DEVICE1.xDevice(xdx).OnlineStatus = 3
            End If
        End If

        ' TagesSek(1) marks the last handled event of any kind and TagesSek(4) the last login
        ' report, which the 120-second check above reads.
        DEVICE1.xDevice(xdx).TagesSek(1) = TagesSekNow()
        If CheckActLogin Then DEVICE1.xDevice(xdx).TagesSek(4) = TagesSekNow()

        WriteMifareEvent = True
        Exit Function
exitF:
        Exit Function

errExit:
        ErrNbr = Err.Number
        ErrDesc = Err.Description
        TStr = "Function WriteMifareEvent()" & vbCrLf & vbCrLf
        TStr = TStr & ONLINE1.lg(145) & ": " & CStr(ErrNbr) & vbCrLf & ErrDesc
        MsgBoxDbg(TStr, MsgBoxStyle.Exclamation)
        Resume exitF
    End Function

    ''' <summary>
    ''' Handles one record from TcpEvent: byte 31 equal to 77 goes to WriteMifareEvent; otherwise
    ''' byte 0 is the type, bytes 1-4 the serial, and byte 15 chooses between a system event (1 to
    ''' 12) and a device event (0) that goes to history. It returns True for handled or knowingly
    ''' dropped records and False when an error or failed history write stops it.
    ''' </summary>
    Private Function WriteTcpEvent() As Boolean
        Dim xdx As Integer
        Dim i As Integer
        Dim DevLineNr As Integer
        Dim m_IsRFNM1, ddw, IsErr As Boolean
        Dim TW_TEvent As Boolean

        If TcpEvent.xEvent(31) = 77 Then
            Return WriteMifareEvent()
        End If

        On Error GoTo errExit

        Dim Tcount, D, DeviceSNr, DeviceLeser, HistorySr As String
        Dim TempString As String
        Dim TStr, Msg0 As String
        Dim ActiveTimeString, InfoStr As String
        Dim NewStatus As String
        Dim ErrDesc As String
        Dim Tag, Monat, Jahr, ErrNbr, ActiveSek As Integer
        Dim StartIdx As Integer
        Dim AsciiCharLen As Integer
        Dim DevNr As Integer
        Dim StatHi, StatLo As Byte

        '- Message-Formatierung & Konvertierung
        TStr = DateString

        Tag = ONLINE1.valI(Mid(TStr, 4, 2))
        Monat = ONLINE1.valI(Mid(TStr, 1, 2))
        Jahr = ONLINE1.valI(Mid(TStr, 7, 4))

        D = ONLINE1.hex0(TcpEvent.xEvent(0), 2)
        DeviceSNr = ONLINE1.hex0(Extract_DeviceSNr(1, TcpEvent.xEvent), 8)

        ' The type sets how many bytes of the record form the history text (8 or 10) and which
        ' bracketed source label is added to system messages.
        If D = "15" Then
            AsciiCharLen = 10
        ElseIf D = "16" Then
            AsciiCharLen = 8
        ElseIf D = "18" Then
            AsciiCharLen = 10
        ElseIf D = "22" Then
            TW_TEvent = True
            AsciiCharLen = 10
        ElseIf D = "32" Then
            AsciiCharLen = 10
        ElseIf D = "34" Then
            AsciiCharLen = 10
        ElseIf D = "36" Then
            AsciiCharLen = 10
        ElseIf D = "3C" Then
            AsciiCharLen = 10
        ElseIf D = "3E" Then
            AsciiCharLen = 10
        ElseIf D = "3F" Then
            m_IsRFNM1 = True
            AsciiCharLen = 10
        ElseIf D = "47" Then
            TW_TEvent = True
            AsciiCharLen = 10
        ElseIf D = "4B" Then
            TW_TEvent = True
            AsciiCharLen = 10
        ElseIf D = "4F" Then
            TW_TEvent = True
            AsciiCharLen = 10
        Else
            AsciiCharLen = 8
        End If
        If TW_TEvent Then
            HistorySr = "[ELS RF NetManager]"
        ElseIf m_IsRFNM1 Then
            HistorySr = "[DOM ITT NetManager]"
        Else
            HistorySr = "[ELS NetManager]"
        End If


        StartIdx = 5
        TempString = ""
        ' The history text is bytes 5 onward, AsciiCharLen of them, each turned into one
        ' character.
        For i = 1 To AsciiCharLen
            TempString = TempString & Chr(TcpEvent.xEvent(StartIdx))
            StartIdx = StartIdx + 1
        Next
        Dim Byte15 As Byte = TcpEvent.xEvent(15)

        ' A record with byte 15 equal to 255, type "FF" and serial "FFFFFFFF" is dropped as
        ' handled.
        If Byte15 = 255 Then
            If D = FUNCTIONS.StringS(UCase("f"), 2) AndAlso DeviceSNr = FUNCTIONS.StringS(UCase("f"), 8) Then
                WriteTcpEvent = True
                Exit Function
            End If
        End If

        For xdx = 1 To DEVICE1.ActiveDevices
            If DEVICE1.xDevice(xdx).DeviceTyp2.Value = D AndAlso DEVICE1.xDevice(xdx).DeviceSNr.Value = DeviceSNr Then Exit For
        Next

        ' For a device not on this line, Device_OtherData may give another type under LeserIdx
        ' 300, which is then used to find the owning line for the log message; the record is
        ' reported as handled.
        If xdx > DEVICE1.ActiveDevices Then
            Dim NewTyp As String = D
            '---------------------------------------------------------------------------
            'Find the device type on other lines
            '---------------------------------------------------------------------------
            Dim FieldName As String = "DeviceNr"
            Dim WhereStr As String = "where DeviceTyp=" & FUNCTIONS.AddHk(D) & " and DeviceSerienNr=" & FUNCTIONS.AddHk(DeviceSNr)
            WhereStr = WhereStr & " and LeserIdx=300"
            DevNr = ONLINE1.Get_Result("quadalin.Device_OtherData", FieldName, WhereStr, IsErr)
            If IsErr Then Exit Function
            If DevNr > 0 Then
                NewTyp = DEVICE1.Get_DeviceTyp(DevNr, IsErr)
                If IsErr Then Exit Function
            End If
            If Not DEVICE1.Get_DeviceLineNr(NewTyp, DeviceSNr, DevNr, DevLineNr) Then
                Msg0 = USINGX.using2S("Device: #.# not found in database.!", D, DeviceSNr) & " - "
                Msg0 = Msg0 & USINGX.using1S("Received (PSRV) data: #", ONLINE1.StringToHex2x(TempString))
                onlineF.AddToText(Msg0, 12, False, False)
                WriteTcpEvent = True
                Exit Function
            End If
            DeviceLeser = DEVICE1.Get_LeserName(DevNr)
            Msg0 = DeviceLeser & " - " & USINGX.using1S("(PSRV) Data: # received.!", ONLINE1.StringToHex2x(TempString))
            onlineF.AddToText(Msg0, 12, False, False)
            Msg0 = vbTab & USINGX.using2I("Device is assigned to Line: # and unknown for Line: #", DevLineNr, ONLINE1.xLineNr)
            onlineF.AddToText(Msg0, 12, False, False)
            WriteTcpEvent = True
            Exit Function
        End If

        ' In a system event byte 5 must repeat byte 15; a mismatch is logged as unknown data and
        ' the record is dropped.
        If Byte15 > 0 Then
            DeviceLeser = DEVICE1.LeserNameX(DEVICE1.xDevice(xdx))
            If TcpEvent.xEvent(5) <> Byte15 Then
                Msg0 = USINGX.using1S("Unknown (PSRV) data: # received.!", ONLINE1.StringToHex2x(TempString))
                onlineF.AddToText(DeviceLeser & " - " & Msg0, 13, True, False)
                WriteTcpEvent = True
                Exit Function
            End If
            Select Case Byte15
                ' Codes 7 to 10 are valid only for type "11" and codes 11 and 12 only for the
                ' types flagged TW_TEvent; both jump to the shared time parsing at EVENT_TIME.
                Case 7, 8, 9, 10
                    'continue only for ELS-TW
                    If D = "11" Then GoTo EVENT_TIME

                    Msg0 = USINGX.using1S("Unknown (PSRV) data: # received.!", ONLINE1.StringToHex2x(TempString))
                    onlineF.AddToText(DeviceLeser & " - " & Msg0, 13, True, False)
                    WriteTcpEvent = True
                    Exit Function
                Case 11, 12
                    If TW_TEvent Then GoTo EVENT_TIME

                    Msg0 = USINGX.using1S("Unknown (PSRV) data: # received.!", ONLINE1.StringToHex2x(TempString))
                    onlineF.AddToText(DeviceLeser & " - " & Msg0, 13, True, False)
                    WriteTcpEvent = True
                    Exit Function
                Case 1 To 6
EVENT_TIME:
                    ' The time is built from bytes 6 to 12 as two-digit decimal parts in the form
                    ' yyyy-MM-dd HH:mm:ss, bytes 6 and 7 forming the year.
                    Tcount = ONLINE1.str0(TcpEvent.xEvent(6), 2) & ONLINE1.str0(TcpEvent.xEvent(7), 2)
                    Tcount = Tcount & "-" & ONLINE1.str0(TcpEvent.xEvent(8), 2)
                    Tcount = Tcount & "-" & ONLINE1.str0(TcpEvent.xEvent(9), 2)
                    Tcount = Tcount & " " & ONLINE1.str0(TcpEvent.xEvent(10), 2)
                    Tcount = Tcount & ":" & ONLINE1.str0(TcpEvent.xEvent(11), 2)
                    Tcount = Tcount & ":" & ONLINE1.str0(TcpEvent.xEvent(12), 2)

                    ' A time that IsDate rejects marks the record as unknown data, and it is
                    ' dropped.
                    If Not IsDate(Tcount) Then
                        Msg0 = USINGX.using1S("Unknown (PSRV) data: # received.!", ONLINE1.StringToHex2x(TempString))
                        onlineF.AddToText(DeviceLeser & " - " & Msg0, 13, True, False)
                        WriteTcpEvent = True
                        Exit Function
                    End If

                    Select Case Byte15
                        ' Code 1 writes history entry 257; when the event is less than 4 minutes
                        ' old the device version is cleared and ReadVersionRequired is set.
                        Case 1
                            TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                            TStr = TStr & USINGX.using1S(ONLINE1.lg(96), DeviceLeser) & " - " & HistorySr
                            Call onlineF.AddToText(TStr, 4, False, False)

                            Call Write_HistoryX(DEVICE1.xDevice(xdx), 257, FUNCTIONS.AddHk(HistorySr), 0, False, True, Tcount)
                            If Math.Abs(SelectMinutesToNow(Tcount)) < 4 Then
                                DEVICE1.xDevice(xdx).DeviceVersion = ""
                                DEVICE1.ReadVersionRequired = True
                            End If
                        ' Code 2 is code 1 with the " - <!>" marker; with debugging on, bytes 13
                        ' and 14 give the interruption length as high*256+low, so 1 and 44 give
                        ' 300 seconds.
                        Case 2
                            TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                            TStr = TStr & USINGX.using1S(ONLINE1.lg(96), DeviceLeser) & " - " & HistorySr & " - <!>"
                            Call onlineF.AddToText(TStr, 4, False, False)

                            Call Write_HistoryX(DEVICE1.xDevice(xdx), 257, FUNCTIONS.AddHk(HistorySr & " - <!>"), 0, False, True, Tcount)

                            If ONLINE1.DebugOn Then
                                ActiveSek = TcpEvent.xEvent(13) * 256 + TcpEvent.xEvent(14)
                                ActiveTimeString = ONLINE1.mmss60(ActiveSek)
                                InfoStr = FUNCTIONS.Format2(CStr(ActiveSek) & " " & ONLINE1.lg(107), ActiveTimeString)
                                Msg0 = vbTab & USINGX.using2S("INFO: Verbindung mit # war zuvor für # unterbrochen.", "ELS5 PSRV", InfoStr)
                                onlineF.AddToText(Msg0, 5, True, False)
                            End If
                        ' Code 3 sets DallevexReOnline, writes history entry 258 and sets online
                        ' status 3 for a device above 2 when the event is less than 4 minutes old.
                        Case 3
                            DEVICE1.xDevice(xdx).DallevexReOnline = True

                            TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                            TStr = TStr & USINGX.using1S(ONLINE1.lg(160), DeviceLeser) & " - " & HistorySr
                            Call onlineF.AddToText(TStr, 4, False, False)

                            'Insert History Online
                            Call Write_HistoryX(DEVICE1.xDevice(xdx), 258, FUNCTIONS.AddHk(HistorySr), 0, False, True, Tcount)

                            If DEVICE1.xDevice(xdx).OnlineStatus > 2 Then
                                If Math.Abs(SelectMinutesToNow(Tcount)) < 4 Then DEVICE1.xDevice(xdx).OnlineStatus = 3
                            End If

                        Case 4
                            DEVICE1.xDevice(xdx).DallevexReOnline = True
                            TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                            TStr = TStr & USINGX.using1S(ONLINE1.lg(160), DeviceLeser) & " - " & HistorySr & " - <!>"
                            Call onlineF.AddToText(TStr, 4, False, False)

                            'Insert History Online
                            Call Write_HistoryX(DEVICE1.xDevice(xdx), 258, FUNCTIONS.AddHk(HistorySr & " - <!>"), 0, False, True, Tcount)

                            If ONLINE1.DebugOn Then
                                ActiveSek = TcpEvent.xEvent(13) * 256 + TcpEvent.xEvent(14)
                                ActiveTimeString = ONLINE1.mmss60(ActiveSek)
                                InfoStr = FUNCTIONS.Format2(CStr(ActiveSek) & " " & ONLINE1.lg(107), ActiveTimeString)
                                Msg0 = vbTab & USINGX.using2S("INFO: Verbindung mit # war zuvor für # unterbrochen.", "ELS5 PSRV", InfoStr)
                                onlineF.AddToText(Msg0, 5, True, False)
                            End If
                        Case 5
                            ' The new status is bytes 13 and 14 as four hex digits, high byte
                            ' first.
                            StatHi = TcpEvent.xEvent(13)
                            StatLo = TcpEvent.xEvent(14)
                            NewStatus = ONLINE1.hex0(StatHi, 2) & ONLINE1.hex0(StatLo, 2)
                            If ONLINE1.DebugOn Then
                                TStr = DEVICE1.xDevice(xdx).DeviceTyp2.Value & "." & DEVICE1.xDevice(xdx).DeviceSNr.Value & " - Status=" & NewStatus
                                Call onlineF.AddToText(TStr, 5, True, False)
                                DEVICE1.xDevice(xdx).TuerStatDbg.Value = NewStatus
                            End If

                            ' With an unchanged status only a type-1 "16" device with bit 7 of the
                            ' low byte set gets message flag 8.
                            If DEVICE1.xDevice(xdx).TuerStatus = NewStatus Then
                                If DEVICE1.xDevice(xdx).DeviceTyp1.Value = "16" AndAlso (StatLo And 128) > 0 Then
                                    DEVICE1.xDevice(xdx).CheckForMsg = DEVICE1.xDevice(xdx).CheckForMsg Or 8
                                End If
                            Else
                                ' These types keep only door bits, (StatHi And 3)*16 + (StatLo And
                                ' 1): high 2 and low 1 give 33, "21", placed in characters 3-4 of
                                ' the old status or behind "FF" when none is known.
                                Select Case DEVICE1.xDevice(xdx).DeviceTyp2.Value
                                    Case "22", "47", "4B", "4F"
                                        Dim DoorBits As String = ONLINE1.hex0(((StatHi And 3) * 16) + (StatLo And 1), 2)
                                        Dim OldStatus As String = DEVICE1.xDevice(xdx).TuerStatus
                                        If OldStatus = "" OrElse OldStatus = "----" Then
                                            NewStatus = "FF" & DoorBits
                                        Else
                                            NewStatus = DEVICE1.xDevice(xdx).TuerStatus
                                            Mid(NewStatus, 3, 2) = DoorBits
                                        End If
                                End Select

                                DEVICE1.xDevice(xdx).TuerStatus = NewStatus
                                Call DEVICE1.Set_TuerStat(DEVICE1.xDevice(xdx).DeviceNr, FUNCTIONS.AddHk(NewStatus), False)

                                ' Bit 7 of the low byte sets flag 8 for the listed types; other
                                ' types read bits 5 and 6: both or neither set flags 4 and 8, only
                                ' 32 sets 4, only 64 sets 8.
                                If (StatLo And 128) > 0 Then
                                    Select Case DEVICE1.xDevice(xdx).DeviceTyp2.Value
                                        Case "15", "16", "18", "22", "32", "34"
                                            DEVICE1.xDevice(xdx).CheckForMsg = DEVICE1.xDevice(xdx).CheckForMsg Or 8
                                        Case "36", "3C", "3E", "3F", "47", "4B", "4F"
                                            DEVICE1.xDevice(xdx).CheckForMsg = DEVICE1.xDevice(xdx).CheckForMsg Or 8
                                        Case Else
                                            If (StatLo And 96) = 0 Or (StatLo And 96) = 96 Then
                                                DEVICE1.xDevice(xdx).CheckForMsg = DEVICE1.xDevice(xdx).CheckForMsg Or 4
                                                DEVICE1.xDevice(xdx).CheckForMsg = DEVICE1.xDevice(xdx).CheckForMsg Or 8
                                            ElseIf (StatLo And 32) > 0 Then
                                                DEVICE1.xDevice(xdx).CheckForMsg = DEVICE1.xDevice(xdx).CheckForMsg Or 4
                                            ElseIf (StatLo And 64) > 0 Then
                                                DEVICE1.xDevice(xdx).CheckForMsg = DEVICE1.xDevice(xdx).CheckForMsg Or 8
                                            End If
                                    End Select
                                End If
                            End If

                            ' Unlike codes 3 and 9, a status event restores online status 3 only
                            ' when it is less than 20 seconds old.
                            If DEVICE1.xDevice(xdx).OnlineStatus > 2 Then
                                If Math.Abs(SelectSecondsToNow(Tcount)) < 20 Then DEVICE1.xDevice(xdx).OnlineStatus = 3
                            End If

                        ' Code 6 only logs the reconnection; it writes no history entry.
                        Case 6
                            DEVICE1.xDevice(xdx).DallevexReOnline = True
                            TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                            TStr = TStr & DeviceLeser & " - " & USINGX.using1S(ONLINE1.lg(160), "ELS5 PSRV") & " - " & HistorySr
                            Call onlineF.AddToText(TStr, 4, False, False)

                            If ONLINE1.DebugOn Then
                                ActiveSek = TcpEvent.xEvent(13) * 256 + TcpEvent.xEvent(14)
                                ActiveTimeString = ONLINE1.mmss60(ActiveSek)
                                InfoStr = FUNCTIONS.Format2(CStr(ActiveSek) & " " & ONLINE1.lg(107), ActiveTimeString)
                                Msg0 = vbTab & USINGX.using2S("INFO: Verbindung mit # war zuvor für # unterbrochen.", "ELS5 PSRV", InfoStr)
                                onlineF.AddToText(Msg0, 5, True, False)
                            End If

                        ' Codes 7 to 10 repeat the history codes of 1 to 4 with other message
                        ' texts.
                        Case 7
                            TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                            TStr = TStr & DeviceLeser & " - " & ONLINE1.lg(157) & " - " & HistorySr
                            Call onlineF.AddToText(TStr, 4, False, False)

                            Call Write_HistoryX(DEVICE1.xDevice(xdx), 257, FUNCTIONS.AddHk(HistorySr), 0, False, True, Tcount)
                        Case 8
                            TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                            TStr = TStr & DeviceLeser & " - " & ONLINE1.lg(157) & " - " & HistorySr & " - <!>"
                            Call onlineF.AddToText(TStr, 4, False, False)

                            Call Write_HistoryX(DEVICE1.xDevice(xdx), 257, FUNCTIONS.AddHk(HistorySr & " - <!>"), 0, False, True, Tcount)

                            If ONLINE1.DebugOn Then
                                ActiveSek = TcpEvent.xEvent(13) * 256 + TcpEvent.xEvent(14)
                                ActiveTimeString = ONLINE1.mmss60(ActiveSek)
                                InfoStr = FUNCTIONS.Format2(CStr(ActiveSek) & " " & ONLINE1.lg(107), ActiveTimeString)
                                Msg0 = vbTab & USINGX.using2S("INFO: Verbindung mit # war zuvor für # unterbrochen.", "ELS5 PSRV", InfoStr)
                                onlineF.AddToText(Msg0, 5, True, False)
                            End If
                        Case 9
                            DEVICE1.xDevice(xdx).DallevexReOnline = True

                            TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                            TStr = TStr & DeviceLeser & " - " & ONLINE1.lg(266) & " - " & HistorySr
                            Call onlineF.AddToText(TStr, 4, False, False)

                            'Insert History Online
                            Call Write_HistoryX(DEVICE1.xDevice(xdx), 258, FUNCTIONS.AddHk(HistorySr), 0, False, True, Tcount)

                            If DEVICE1.xDevice(xdx).OnlineStatus > 2 Then
                                If Math.Abs(SelectMinutesToNow(Tcount)) < 4 Then DEVICE1.xDevice(xdx).OnlineStatus = 3
                            End If
                        Case 10
                            DEVICE1.xDevice(xdx).DallevexReOnline = True
                            TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                            TStr = TStr & DeviceLeser & " - " & ONLINE1.lg(266) & " - " & HistorySr & " - <!>"
                            Call onlineF.AddToText(TStr, 4, False, False)

                            'Insert History Online
                            Call Write_HistoryX(DEVICE1.xDevice(xdx), 258, FUNCTIONS.AddHk(HistorySr & " - <!>"), 0, False, True, Tcount)

                            If ONLINE1.DebugOn Then
                                ActiveSek = TcpEvent.xEvent(13) * 256 + TcpEvent.xEvent(14)
                                ActiveTimeString = ONLINE1.mmss60(ActiveSek)
                                InfoStr = FUNCTIONS.Format2(CStr(ActiveSek) & " " & ONLINE1.lg(107), ActiveTimeString)
                                Msg0 = vbTab & USINGX.using2S("INFO: Verbindung mit # war zuvor für # unterbrochen.", "ELS5 PSRV", InfoStr)
                                onlineF.AddToText(Msg0, 5, True, False)
                            End If
                        ' Codes 11 and 12 only produce debug output.
                        Case 11
                            If ONLINE1.DebugOn Then
                                TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                                TStr = TStr & DeviceLeser & " - Protector mittels RF Online Card gelöscht. - " & HistorySr
                                Call onlineF.AddToText(TStr, 5, True, False)
                            End If
                        Case 12
                            If ONLINE1.DebugOn Then
                                TStr = WSQLLINE.DateTimeDbToGr(Tcount, ONLINE1.DebugOn) & " - "
                                TStr = TStr & DeviceLeser & " - AES-Key Protector hat sich geändert. - " & HistorySr
                                Call onlineF.AddToText(TStr, 5, True, False)
                            End If
                        Case Else

                    End Select
                Case Else
                    Msg0 = USINGX.using1S("Unknown (PSRV) data: # received.!", ONLINE1.StringToHex2x(TempString))
                    onlineF.AddToText(DeviceLeser & " - " & Msg0, 13, True, False)
                    WriteTcpEvent = True
                    Exit Function
            End Select
        Else
            '- final handling if triggered by device
            If Not Write_History(DEVICE1.xDevice(xdx), TempString, Tag, Monat, Jahr, ddw, False) Then Exit Function

            'AT_ACCESS_CARD_SCANNED
            If PTG_ACM_RDR.PassControlActive AndAlso ONLINE1.TYP_UM_RDR1 = "32" Then
                ' During pass control for reader type "32", 20 or more denials stop it; otherwise
                ' a pending card index triggers MakeAcmUMMELD and is cleared. Any denial then
                ' triggers Check_DallevexDevices once, and setting the count to -1000 keeps it
                ' from firing again soon.
                If PTG_ACM_RDR.PassDeniedCntX >= 20 Then
                    PTG_ACM_RDR.Stop_PassControl(False)

                ElseIf PTG_ACM_RDR.AcmUmCard.DeviceIndex > 0 Then
                    PTG_ACM_RDR.MakeAcmUMMELD()
                    PTG_ACM_RDR.AcmUmCard.DeviceIndex = 0
                End If
                If PTG_ACM_RDR.PassControlActive Then
                    If PTG_ACM_RDR.PassDeniedCntAll >= 1 Then
                        PTG_ACM_RDR.Check_DallevexDevices(xdx)
                        PTG_ACM_RDR.PassDeniedCntAll = -1000
                    End If
                End If
            End If
        End If

        ' Only device events stamp TagesSek(1); system events leave it as it was.
        If Byte15 = 0 Then DEVICE1.xDevice(xdx).TagesSek(1) = TagesSekNow()

        WriteTcpEvent = True
        Exit Function
exitF:
        Exit Function

errExit:
        ErrNbr = Err.Number
        ErrDesc = Err.Description
        TStr = "Function WriteTcpEvent()" & vbCrLf & vbCrLf
        TStr = TStr & ONLINE1.lg(145) & ": " & CStr(ErrNbr) & vbCrLf & ErrDesc
        MsgBoxDbg(TStr, MsgBoxStyle.Exclamation)
        Resume exitF
    End Function


    ''' <summary>
    ''' Returns the current time of day as seconds from TimeToSeconds; the minutes output is
    ''' discarded.
    ''' </summary>
    Public Function TagesSekNow() As Integer
        Dim EvMin As Integer
        TagesSekNow = ONLINE1.TimeToSeconds(EvMin)
    End Function

    ''' <summary>
    ''' Adds a full day when the current seconds are below the stored ones, so a gap across midnight
    ''' stays positive: stored 86000 and now 100 give 100+86400-86000 = 500.
    ''' </summary>
    Public Function TagesSekDiff(ByVal TagesSek1 As Integer) As Integer
        Dim TagesSek2, EvMin As Integer
        TagesSek2 = ONLINE1.TimeToSeconds(EvMin)
        If (TagesSek2 < TagesSek1) Then TagesSek2 += 86400
        TagesSekDiff = TagesSek2 - TagesSek1
    End Function

    ''' <summary>
    ''' Set while a batch runs so a nested call of HandleTcpEvents returns False at once instead of
    ''' reading the ring file twice.
    ''' </summary>
    Public HandleTcpEventsBusy As Boolean
    Public IDE_ACTIVE As Boolean

    Public Function HandleTcpEvents() As Boolean
        If HandleTcpEventsBusy Then Exit Function
        HandleTcpEventsBusy = True
        HandleTcpEvents = HandleTcpEventsX()
        HandleTcpEventsBusy = False
    End Function

    ''' <summary>
    ''' Processes at most eight pending records per call inside locked event tables, then deletes
    ''' the event atom once the file is drained; it returns False only when the tables cannot be
    ''' locked.
    ''' </summary>
    Private Function HandleTcpEventsX() As Boolean
        Dim MaxRecNo, i As Integer
        Dim ok_SRVTCP As Boolean
        MaxRecNo = GetDiffTcpEventDat()
        If MaxRecNo <> 0 Then
            PServEventsDone = True
            If Not Lock_EventTables() Then Exit Function
            ' The batch is capped at eight: 20 pending records leave MaxRecNo at 12 after the
            ' loop, so the atom stays and a later call continues.
            For i = 1 To ONLINE1.MinI(8, MaxRecNo)
                GetFromTcpEventDat()
                If Not TcpEventFileOk Then Exit For
                ok_SRVTCP = WriteTcpEvent()
                ' The done-pointer advances even when WriteTcpEvent returned False, so such a
                ' record is not read again; the loop then ends after it.
                CommitGetFromTcpEventDat()
                If Not TcpEventFileOk Then Exit For
                MaxRecNo = MaxRecNo - 1
                If CancelProgram Or Not ok_SRVTCP Then Exit For
            Next i
            ' The database changes of the whole batch are committed together, and rolled back if
            ' the commit fails.
            If Not Commit() Then Call Rollback()
        End If
        ' The atom is removed only when the batch cleared everything it counted and a fresh count
        ' finds nothing new; a missing ring file also counts as 0.
        If MaxRecNo = 0 AndAlso GetDiffTcpEventDat() = 0 Then DeleteTcpEventAtom()
        HandleTcpEventsX = True


    End Function

    ''' <summary>
    ''' Sets the per-line registration atom when IsActive is True and XXX_ACM_DEVICES is set, and
    ''' deletes it when IsActive is False; it never adds a second copy.
    ''' </summary>
    Public Sub SetPSrvUmmeld(ByVal IsActive As Boolean)
        Dim INI_PSrvUmmeldAtom As String = USINGX.using1I("LINE5_#_UMMELD", ONLINE1.xLineNr) & vbNullChar

        Dim ixA As Short = GlobalFindAtom(INI_PSrvUmmeldAtom)
        If IsActive = True Then
            If ixA = 0 AndAlso ONLINE1.XXX_ACM_DEVICES = True Then ixA = GlobalAddAtom(INI_PSrvUmmeldAtom) ' set the atom only if it is missing
        Else
            If ixA <> 0 Then ixA = GlobalDeleteAtom(ixA)
        End If
    End Sub

End Module
