''' <summary>
''' Holds the program's shared state and the start-up routine, plus helpers for messages, INI files,
''' log and data files, block encryption and the database writes of zone, holiday and vacation data.
''' MainInit must run first: it loads the language texts into lg, reads pelsazo.ini, mirrors
''' selected keys into a second INI file, creates the shared AES, IP, communication and database
''' objects, and derives the key and address strings. Encode_1_15 and Decode_1_15 read AESKey32 and
''' AESKey16 and call AES, so they depend on that start-up. The Insert and Update routines unpack
''' received byte buffers into SQL rows through the clsOdbc4 connection they are given. Most helpers
''' report failures as message boxes or False rather than by raising errors.
''' </summary>
Module PELSAZO1
''' <summary>
''' Upper index of the lg text table; MainInit also passes it to LoadTextFile as the text count.
''' </summary>
Public Const MAX_SZ     As Integer = 96

''' <summary>
''' Language texts loaded by LoadTextFile in MainInit, with indexes 0 to MAX_SZ; messages and karte,
''' leser and gruppe read entries 62 to 68, so these are only valid after loading.
''' </summary>
Public lg(MAX_SZ)                                                                                           As String
''' <summary>
''' Five 8-character validity strings, slots 0 to 4, filled by MainInit from the SetValidTo_n INI
''' keys.
''' </summary>
Public SetValidTo(4)                                                                                        As String

''' <summary>
''' Flags for zones 0 to 31, set by UpdateOrInsertZeitzone once a zone has been stored; a zone
''' number outside 0 to 31 fails at that assignment.
''' </summary>
Public ZzoneDa(31)                                                                                          As Boolean

Public AES                      As AES128
Public IPF                      As IP_FCT
Public xcom1, xcom2             As skwcomm4.xcomm
Public domcom                   As dalvobex.domcom
Public els4db1                  As clsEls4DB
Public itt4db1                  As clsItt4DB1
Public itt4db2                  As clsItt4DB2
Public itt4db3                  As clsItt4DB3

''' <summary>
''' Starts True; nothing in this module changes it.
''' </summary>
Public ElsCheckAll                                                                                          As Boolean = True

Public ITT_GROUP_ID             As Integer = 0
''' <summary>
''' -1 until some other code assigns a device number.
''' </summary>
Public ITT_DEVICE_NR            As Integer = -1

Public KUNDEN_SERIENNR, KUNDEN_NAME, KUNDE_BEZ                                                              As String
Public MAX_PERSON, MAX_USER, MAX_MANDANT, MAX_LESER, OPTIONEN                                               As Integer
Public ANLAGEN_NR, ELS_LANGUAGE, FTagKalenderNr, Wochentag                                                  As Integer

Public AppTitle, AppDir, AppDir0, ITT_Inifile, ITT_Inifile2, PC_NAME                                        As String
Public karte, leser, gruppe, RestartErrorMsg, ITT_DEVICE_DESC                                               As String
Public PELSAZO_Typ2, PELSAZO_SNr8, PELSAZO_TypSNr5, DeviceTyp2, DeviceSNr8, DeviceTypSNr5                   As String
Public DialogTyp2, RS232Para2, IP_Address, IP_Address4, IP_SubnetMask, IP_SubnetMask4                       As String
Public IP_Gateway, IP_Gateway4, AESKey32, AESKey16, PSrvIPData, PSrvIPData4, PSrvPort2, PushParameter      As String
Public LocalHostIP, XXX_ITT                                                                                 As String
       
Public PSrvConOkCnt, PSrvConFailedCnt                                                                       As Long

Public xLG_PG, PSrvPort, DeviceSNr, PELSAZO_SNr, DEVICE_COM_A, DEVICE_COM_B, OBJECT_PWD                    As Integer
Public ForceStammNrUpdateCnt, ReplaceNameInfoOnAccess                                                       As Integer

Public DO_DEBUGMODE, DO_WINDOWMODE, DO_WRITEALLBLOCKS, NetworkAvailable, NetworkStateChanged, DENY_FONTAINE  As Boolean
Public ShowLanguageFlag, ShowEls4DbConIcon, EventMode                                                       As Boolean
Public DeviceConOk, DeviceConDone, PSrvConOk, PSrvConDone, CancelProgram, CancelProgramRequest              As Boolean
Public ElsConOk, ElsConDone, RestartRequired, itt4ConfigDone, touchscreenF_loaded, StammNrUpdateDone         As Boolean
Public StammNrDeleteDone, CheckStammNrActive, HandleTrsDataActive                                           As Boolean

Public PELSAZO_Typ, DeviceTyp, PRO_TRSCONFIG                                                                As Byte

Private DisableTrsCheckTimerLock As New Object

''' <summary>
''' Shows a message box, using AppTitle as the caption when none is given, and pumps pending events
''' before and after so the UI repaints around the modal box.
''' </summary>
Public Function MsgBox1(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult

    FUNCTIONS1.DoEvents()

    If xCaption = "" Then
        MsgBox1 = MsgBox(xText, xType, AppTitle)

    Else
        MsgBox1 = MsgBox(xText, xType, xCaption)

    End If
    FUNCTIONS1.DoEvents()

End Function

''' <summary>
''' Builds a message text from an error object, the caller's info text and the lg(62) line template,
''' for callers such as StartProgram.
''' </summary>
Public Function BuildErrMsg(ByVal xError As ErrObject, ByVal info As String) As String

    Dim errorcode       As Integer
    Dim srcErrMsg       As String
    Dim errorsource     As String
    Dim ResultHex       As String
    Dim ResultString    As String
    
    ' Keeps only the low 16 bits, so a number such as &H800A0035 is shown as 0x35 and 53.
    errorcode = (xError.Number And &HFFFF)
    srcErrMsg = xError.Description
    errorsource = xError.Source

    ResultHex = "0x" & Hex$(errorcode)

    If errorsource <> "" Then
        ' A non-numeric source name is merged into info through Format2; a numeric or empty source
        ' leaves info as it is.
        If Not IsNumeric(errorsource) Then
            BuildErrMsg = Format2(info, errorsource)

        Else
            BuildErrMsg = info

        End If

    Else
        BuildErrMsg = info

    End If
    
    BuildErrMsg = BuildErrMsg & vbNewLine & _
        UsingX.Using1S(lg(62), Format2(ResultHex, CStr(errorcode)))
        
    ' The error description is merged last, into the whole text including the code line.
    BuildErrMsg = Format2(BuildErrMsg, srcErrMsg)
    
End Function

''' <summary>
''' Reads one INI value with GetPrivateProfileString; a missing key gives DefaultString, and only
''' the retVal characters the API reports are kept.
''' </summary>
Public Function SearchIniString(ByVal Inifile As String, _
                                ByVal section As String, _
                                ByVal SearchString As String, _
                                ByVal DefaultString As String) As String
    Dim retVal As Integer
    Dim StrBuffer As String
    Dim BufLength As Integer
    
    Dim xsection As String
    Dim xSearchString As String
    Dim xDefaultString As String
    Dim xInifile As String
    Dim xStrBuffer As String
    
    xsection = section & ChrW(0)
    xSearchString = SearchString & ChrW(0)
    xDefaultString = DefaultString & ChrW(0)
    
    ' The buffer is fixed at 256 characters, so longer values come back truncated by the API.
    BufLength = 256
    StrBuffer = New String(ChrW(0), BufLength)
    
    xInifile = Inifile & ChrW(0)
    retVal = GetPrivateProfileString(xsection, xSearchString, _
    xDefaultString, StrBuffer, BufLength, xInifile)
    
    SearchIniString = Mid$(StrBuffer, 1, retVal)

End Function

''' <summary>
''' Writes or creates one key in the given section; the API result is stored but not checked, so
''' failures pass silently.
''' </summary>
Public Sub WriteIniString(ByVal Inifile As String, _
                          ByVal section As String, _
                          ByVal KeyString As String, _
                          ByVal WriteString As String)
    Dim retVal As Integer
    
    Dim xsection As String
    Dim xKeyString As String
    Dim xWriteString As String
    Dim xInifile As String
    
    xsection = section & ChrW(0)
    xKeyString = KeyString & ChrW(0)
    xWriteString = WriteString & ChrW(0)
    xInifile = Inifile & ChrW(0)
    
    retVal = WritePrivateProfileString(xsection, xKeyString, _
    xWriteString, xInifile)

End Sub

''' <summary>
''' Skips the write when the stored value already matches, so unchanged settings leave the file
''' untouched.
''' </summary>
Public Sub WriteIniStringIfUnequal(ByVal Inifile As String, _
                                   ByVal section As String, _
                                   ByVal KeyString As String, _
                                   ByVal WriteString As String)
                                   
    Dim [cstr] As String
    
    ' A missing key reads as an empty string, so writing "" to a missing key is skipped too; a
    ' value cut off by the 256-character read never matches and is rewritten each time.
    [cstr] = SearchIniString(Inifile, section, KeyString, "")

    If [cstr] = WriteString Then
        Exit Sub
    End If

    WriteIniString(Inifile, section, KeyString, WriteString)

End Sub

''' <summary>
''' Removes one key from a section; as with WriteIniString, the result is ignored.
''' </summary>
Public Sub DeleteIniString(ByVal Inifile As String, _
                           ByVal section As String, _
                           ByVal KeyString As String)
    Dim retVal As Integer
    
    Dim xsection As String
    Dim xKeyString As String
    Dim xInifile As String
    
    xsection = section & ChrW(0)
    xKeyString = KeyString & ChrW(0)
    xInifile = Inifile & ChrW(0)
    
    retVal = DeletePrivateProfileString(xsection, xKeyString, 0&, xInifile)

End Sub

''' <summary>
''' Start tick and duration shared by every xTimer1 caller, so only one such timer can run at a
''' time.
''' </summary>
Private xTimer1Time, xTimer1Msec                                                                            As Integer
''' <summary>
''' Mode 1 records the start tick and duration and returns False; mode 2 returns True once msec
''' ticks have passed, any other case returns False.
''' </summary>
Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
    Dim k As Integer

    Select Case mode
        Case 1
            xTimer1Time = Get_TickCount()
            xTimer1Msec = msec
        Case 2
            k = Get_TickCount()

            ' A current tick lower than the start tick counts as expired. Clearing xTimer1Msec
            ' makes later mode 2 calls return True at once until mode 1 runs again; for example, a
            ' start at 1000 with msec 500 gives False at 1400 and True at 1500.
            If (xTimer1Time > k) OrElse (k - xTimer1Time >= xTimer1Msec) Then
                xTimer1Msec = 0
                Return True

            End If
    End Select

End Function

''' <summary>
''' Checks existence by opening the file for shared read, so a file that exists but cannot be
''' opened, for example one that is locked or denied, also gives False.
''' </summary>
Public Function FileExists(ByVal FileName As String, ByVal DisplayErrMsg As Boolean) As Boolean
    On Error GoTo ErrHandler

    Dim intFileNo As Integer
    Dim s As String

    intFileNo = FreeFile()

    FileOpen(intFileNo, FileName, OpenMode.Input, _
             OpenAccess.Read, OpenShare.Shared)

    FileClose(intFileNo)

    FileExists = True

ExitSub:
    Exit Function

ErrHandler:

    ' The message shows the error number and description merged through Format2 into the lg(63)
    ' template together with the file name.
    If DisplayErrMsg Then
        s = Format2(Err.Number, Err.Description)

        MsgBox1(UsingX.Using2S(lg(63), s, _
                 FileName), MsgBoxStyle.Exclamation)

    End If

    Resume ExitSub

End Function

''' <summary>
''' Launches a command line with Shell and returns True on success; on failure ErrorMsg receives a
''' BuildErrMsg text and the result stays False.
''' </summary>
Public Function StartProgram(ByVal xFile As String, ByRef ErrorMsg As String, Optional ByVal WithFocus As Boolean = False) As Boolean
    Dim inst2 As Integer

    ' A nonzero pointer marks an action already in progress, so a second call beeps and returns
    ' False without launching anything.
    If ScreenMousePointer <> 0 Then
        Beep()
        Exit Function

    End If

    ScreenMousePointer = 11

    On Error GoTo ErrHandler

    ' With focus, Shell waits up to 2000 ms for the started program before returning; without
    ' focus it returns at once.
    If WithFocus Then     
             inst2 = Shell(xFile, AppWinStyle.NormalFocus, True, 2000)
    Else
        inst2 = Shell(xFile, AppWinStyle.NormalNoFocus, False)
    End If

    StartProgram = True

ExitSub:
    ' Reached on both the success and the error path, so the busy pointer is always reset.
    ScreenMousePointer = 0

    Exit Function

ErrHandler:
    ErrorMsg = BuildErrMsg(Err, Format2("StartProgram", xFile))

    Resume ExitSub

End Function

Private WriteLogFileLock As New Object
''' <summary>
''' Serializes log writes from several threads on one lock; WriteLogFileX has no lock of its own, so
''' direct calls to it are not serialized.
''' </summary>
Public Sub WriteLogFile(ByVal f As String, ByVal s As String)
   
   SyncLock WriteLogFileLock
      WriteLogFileX(f, s)

   End SyncLock

End Sub

''' <summary>
''' Appends one line to file f, prefixed with the current time and ": "; a missing file is created
''' by Append mode.
''' </summary>
Public Sub WriteLogFileX(ByVal f As String, ByVal s As String)
    Dim inst As Integer
    Dim fno As Integer

    On Error GoTo ErrHandler

    fno = FreeFile()
    FileOpen(fno, f, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
    Print(fno, TimeString & ": ")
    PrintLine(fno, s)
    FileClose(fno)
    ' Zeroing fno tells the cleanup below that the file is already closed.
    fno = 0

ExitSub:

    If fno > 0 Then
        On Error Resume Next
        FileClose(fno)

    End If
    Exit Sub

' Errors are shown in a modal message box that names the file and the text, then cleanup closes
' any file left open.
ErrHandler:
    Dim errnr As Integer
    Dim errstr As String
    Dim info As String

    errnr = Err.Number
    errstr = Err.Description

    info = UsingX.Using2S("WriteLogFile (#) - #", f, s) & vbNewLine
    info = info & UsingX.Using2S("Error: # - #", CStr(errnr), errstr)

    MsgBox1(info, MsgBoxStyle.Exclamation)

    Resume ExitSub

End Sub

Private WriteDatFileLock As New Object
''' <summary>
''' Same locking pattern as WriteLogFile, for raw data written without a time stamp or line break.
''' </summary>
Public Sub WriteDatFile(ByVal f As String, ByVal s As String)

   SyncLock WriteDatFileLock
      WriteDatFileX(f, s)

   End SyncLock

End Sub

Public Sub WriteDatFileX(ByVal f As String, ByVal s As String)
    Dim inst As Integer
    Dim fno As Integer

    On Error GoTo ErrHandler

    fno = FreeFile()
    FileOpen(fno, f, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
    ' Print writes s exactly as given, with no line ending added, so callers control the record
    ' format.
    Print(fno, s)
    FileClose(fno)
    fno = 0

ExitSub:

    If fno > 0 Then
        On Error Resume Next
        FileClose(fno)

    End If

    Exit Sub

ErrHandler:

    Dim errnr As Integer
    Dim errstr As String
    Dim info As String

    errnr = Err.Number
    errstr = Err.Description

    info = UsingX.Using2S("WriteDatFile (#) - #", f, s) & vbNewLine
    info = info & UsingX.Using2S("Error: # - #", CStr(errnr), errstr)

    MsgBox1(info, MsgBoxStyle.Exclamation)

    Resume ExitSub

End Sub

''' <summary>
''' Truncates file f to zero length; opening in Binary mode also creates a missing file, so
''' afterwards the file exists and is empty.
''' </summary>
Public Sub DeleteFileData(ByVal f As String)

    Dim fno As Integer
    Dim fLen As Integer

    On Error GoTo ErrHandler

    fno = FreeFile()
    FileOpen(fno, f, OpenMode.Binary)
    fLen = valI(LOF(fno))
    FileClose(fno)

    fno = 0

    ' An empty file is left as it is; Output mode truncates and the following Binary open and
    ' close leaves it at zero length.
    If fLen > 0 Then
        fno = FreeFile()
        FileOpen(fno, f, OpenMode.Output)
        FileClose(fno)
        fno = 0

        fno = FreeFile()
        FileOpen(fno, f, OpenMode.Binary)
        FileClose(fno)
        fno = 0

    End If

ExitSub:

    If fno > 0 Then
        On Error Resume Next
        FileClose(fno)

    End If

    Exit Sub

ErrHandler:

    Dim errnr As Integer
    Dim errstr As String
    Dim info As String

    errnr = Err.Number
    errstr = Err.Description

    info = UsingX.Using1S("DeleteFileData (#)", f) & vbNewLine
    info = info & UsingX.Using2S("Error: # - #", CStr(errnr), errstr)

    MsgBox1(info, MsgBoxStyle.Exclamation)

    Resume ExitSub

End Sub

''' <summary>
''' Returns the whole content of file f as a string, or "" when the file cannot be opened; in that
''' case DeleteFileData runs first, so the file is left empty.
''' </summary>
Public Function ReadDatFile(ByVal f As String) As String
    Dim keySze As Integer
    Dim inst As Integer
    Dim info As String
    Dim s As String

    On Error GoTo ErrHandler

    If Not FileExists(f, False) Then
        DeleteFileData(f)
        ReadDatFile = ""
        Exit Function

    End If

    inst = FreeFile()
    ' LockReadWrite keeps other openers out while the content is read.
    FileOpen(inst, f, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
    keySze = valI(LOF(inst))
    info = ""
    If keySze > 0 Then
        ' FileGet fills a string of the preset length, so a buffer as long as the file reads the
        ' whole content in one call.
        info = StringS(".", keySze)
        FileGet(inst, info)
    End If
    FileClose(inst)
    inst = 0

    ReadDatFile = info

ExitSub:

    If inst > 0 Then
        On Error Resume Next
        FileClose(inst)

    End If

    Exit Function

ErrHandler:

    Dim errnr As Integer
    Dim errstr As String

    errnr = Err.Number
    errstr = Err.Description

    info = UsingX.Using1S("ReadDatFile (#)", f) & vbNewLine
    info = info & UsingX.Using2S("Error: # - #", CStr(errnr), errstr)

    MsgBox1(info, MsgBoxStyle.Exclamation)

    Resume ExitSub

End Function

''' <summary>
''' Encrypts text in 16-byte AES blocks, each holding one header byte and 15 data bytes, so
''' Decode_1_15 can restore the exact length.
''' </summary>
Public Function Encode_1_15(ByVal sData1 As String) As String
    Dim keyChar As String


    Dim dataChar(15) As Byte
    Dim sData As String
    Dim aesKey, encrStr As String
    Dim pos, i, dataLen, rest, count, offset, RestBytes As Integer

    sData = sData1
    dataLen = Len(sData)
    RestBytes = dataLen

    ' Pads with NUL characters to a multiple of 15; an empty input stays empty, runs no block loop
    ' and returns "".
    While dataLen Mod 15 <> 0
        sData = sData & ChrW(0)
        dataLen = Len(sData)
    End While

    ' Encode and decode pick the key the same way. Without a PELSAZO_Key AES(False) is used,
    ' otherwise the 16-character key built in MainInit.
    If AESKey32 = "" Then
        aesKey = AES(False)
    Else
        aesKey = AESKey16
    End If

    encrStr = ""
    ' rest is the block count; RestBytes starts at the real text length and loses 15 for each
    ' non-final block, leaving the number of real bytes in the last block.
    rest = dataLen \ 15

    count = 0

    For pos = 1 To dataLen Step 15

        count = count + 1

        ' Non-final blocks carry header 15; the last carries 16 plus its real byte count. For a
        ' 20-character input, block 1 gets 15 and block 2 gets 16+5=21 (&H15), and a 15-character
        ' input gives one block with header 31 (&H1F).
        If count = rest Then
            dataChar(0) = 16 + RestBytes
        Else
            dataChar(0) = 15
            RestBytes = RestBytes - 15

        End If

        i = 1

        For offset = 0 To 14

            dataChar(i) = Asc(Mid(sData, pos + offset, 1))
            i = i + 1

        Next

        ' Encrypt4 works on dataChar in place, with the header byte encrypted together with the
        ' data.
        AES.Encrypt4(dataChar, aesKey, 10)

        For offset = 0 To 15
            encrStr = encrStr & Chr(dataChar(offset))
        Next

    Next



    Encode_1_15 = encrStr

End Function

''' <summary>
''' Reverses Encode_1_15 and returns "" on an empty input, a length not divisible by 16 or a block
''' header that does not fit the layout.
''' </summary>
Public Function Decode_1_15(ByVal rData1 As String, ByRef LastAESBlockDone As Boolean) As String

    Dim aesKey As String
    Dim cData(15) As Byte
    Dim dataLen, blockIndex, blockCount, Xpos, lastLen, xoffset, restBytes As Integer
    Dim Xkey As Boolean
    Dim DecrStr1, DecrStr As String
    Dim rData As String

    rData = rData1
    ' Stays True unless the last block carries the plain header 15, which means the data ends on a
    ' block that is not marked final.
    LastAESBlockDone = True

    If AESKey32 = "" Then
        aesKey = AES(False)
    Else
        aesKey = AESKey16
    End If


    dataLen = Len(rData)

    If ((dataLen Mod 16) <> 0) Or (dataLen = 0) Then
        Return ""
    End If

    DecrStr1 = ""
    blockCount = dataLen \ 16

    For Xpos = 1 To dataLen Step 16

        For xoffset = 0 To 15
            cData(xoffset) = Asc(Mid(rData, Xpos + xoffset, 1))
        Next

        AES.Decrypt4(cData, aesKey, 10)

        blockIndex = blockIndex + 1

        ' After decryption, byte 0 is the header written by Encode_1_15.
        restBytes = cData(0)

        If blockIndex = blockCount Then

            ' A final block normally has high nibble &H10 and its real byte count in the low
            ' nibble: header &H15 keeps 5 bytes, so the NUL padding is dropped.
            If ((restBytes And &HF0) <> &H10) Then

                ' A last block with header 15 is accepted and all 15 bytes are kept, but
                ' LastAESBlockDone is cleared so the caller can tell the data was not marked
                ' final.
                If restBytes <> 15 Then
                    Return ""
                Else
                    LastAESBlockDone = False
                End If

            End If

            lastLen = restBytes And &HF

        Else

            ' Every block before the last must carry header 15, otherwise the whole result is
            ' discarded.
            If restBytes <> 15 Then
                Return ""
            Else
                lastLen = 15
            End If
        End If


        For xoffset = 1 To lastLen
            DecrStr1 = DecrStr1 & Chr(cData(xoffset))
        Next

    Next

    Decode_1_15 = DecrStr1

End Function

''' <summary>
''' Unpacks a zone's time table from buf, stores it in domtronic.Zeitzonen by update or insert, then
''' marks the zone in ZzoneDa and passes the strings to Fill_ZZoneMinuten.
''' </summary>
Public Function UpdateOrInsertZeitzone(ByVal buf As Byte(), _
                                       ByVal zzone As Integer, _
                                       ByVal OdbcCon As clsOdbc4, _
                                       ByRef DebugMsg As String) As Boolean

    Dim cd(3) As Byte
    Dim D1, h1, m1, m2, w, d, cnt, add_data  As Integer
    Dim ex As Boolean
    Dim s1, s2, s3 As String

    With OdbcCon

        ' Commits any pending work first, so the statements below start from a clean transaction
        ' state.
        If Not .ODBC_Commit(DebugMsg) Then
            Return False

        End If

        s1 = ""
        s2 = ""
        ' Entries start at buf offset 10; 7 groups of 3 entries of 3 bytes use offsets 10 to 72,
        ' and the second loop's 4 groups of 3 use 73 to 108, so buf needs at least 109 bytes.
        cnt = 10

        For w = 1 To 7

            For d = 1 To 3

                cd(0) = buf(cnt)
                cnt += 1
                cd(1) = buf(cnt)
                cnt += 1
                cd(2) = buf(cnt)
                cnt += 1

                ' FF FF FF marks an unused entry and is stored as all zeros.
                If (cd(0) = 255) AndAlso (cd(1) = 255) AndAlso (cd(2) = 255) Then
                    D1 = 0
                    h1 = 0
                    m1 = 0
                    m2 = 0

                Else
                    ' Each 3-byte entry packs four values. For example, bytes &H29 &H3A &H85 give
                    ' D1 = 1*16+3 = 19, h1 = &H28\4 = 10, m1 = 10*2+1 = 21 and m2 = 5.
                    D1 = (cd(0) And 3) * 16 + (cd(1) And &HF0) \ 16
                    h1 = (cd(0) And &HFC) \ 4
                    m1 = (cd(1) And 15) * 2 + (cd(2) And 128) \ 128
                    m2 = (cd(2) And 63)
                End If

                ' Each entry adds four str0 fields of width 2 to s1; s2 below is built the same
                ' way.
                s1 &= str0(D1, 2) & str0(h1, 2) & str0(m1, 2) & str0(m2, 2)

            Next

        Next

        For w = 1 To 4

            For d = 1 To 3

                cd(0) = buf(cnt)
                cnt += 1
                cd(1) = buf(cnt)
                cnt += 1
                cd(2) = buf(cnt)
                cnt += 1

                If (cd(0) = 255) AndAlso (cd(1) = 255) AndAlso (cd(2) = 255) Then
                    D1 = 0
                    h1 = 0
                    m1 = 0
                    m2 = 0

                Else
                    D1 = (cd(0) And 3) * 16 + (cd(1) And &HF0) \ 16
                    h1 = (cd(0) And &HFC) \ 4
                    m1 = (cd(1) And 15) * 2 + (cd(2) And 128) \ 128
                    m2 = (cd(2) And 63)

                End If

                s2 &= str0(D1, 2) & str0(h1, 2) & str0(m1, 2) & str0(m2, 2)

            Next

        Next

        Dim stmt, lTab, lCol As String
        Dim listCol() As String

        stmt = "update domtronic.Zeitzonen set "

        stmt &= "ZeitenString=" & AddHk(s1) & ","
        stmt &= "ZeitenString2=" & AddHk(s2)

        ' The zone number is put into the SQL text directly, and both strings are quoted with
        ' AddHk.
        stmt &= " where ZeitzonenNr=" & zzone


        If Not .ODBC_ExecUpdateStatement("domtronic.Zeitzonen", stmt, 100100, ex, True, DebugMsg) Then
            Return False

        End If

        ' When the update call sets ex, the row is inserted instead with the same number and
        ' strings.
        If ex Then
            stmt = "insert into domtronic.Zeitzonen values (" & zzone & "," & AddHk(s1) & "," & AddHk(s2) & ")"

            If Not .ODBC_ExecInsertStatement("domtronic.Zeitzonen", stmt, 0, ex, True, DebugMsg) Then
                Return False

            End If

        End If

    End With

    ' Reached only after the database write succeeded, so ZzoneDa and the minute tables follow the
    ' stored data.
    ZzoneDa(zzone) = True
    Fill_ZZoneMinuten(zzone, s1, s2)
    Return True

End Function

''' <summary>
''' Replaces all rows of domtronic.Feiertage with FTagCnt dates unpacked from buf; the delete always
''' runs, so a count of 0 leaves the table empty and returns True.
''' </summary>
Public Function InsertFeiertage(ByVal buf As Byte(), _
                                ByVal FTagCnt As Integer, _
                                ByVal OdbcCon As clsOdbc4, _
                                ByRef DebugMsg As String) As Boolean

    Dim cnt, ii, i1, i2, i3, i4, jj, aa As Integer
    Dim s1, stmt As String
    Dim ex As Boolean

    With OdbcCon

        If Not .ODBC_Commit(DebugMsg) Then
            Return False

        End If

        stmt = "delete from domtronic.Feiertage"

        If Not .ODBC_ExecDeleteStatement("domtronic.Feiertage", stmt, 100100, ex, True, DebugMsg) Then
            Return False

        End If

        If FTagCnt = 0 Then
            Return True

        End If

        ' Records start at offset 9 and take 4 bytes each (day, month, two-digit year, one extra
        ' value), so buf needs 9 + 4*FTagCnt bytes.
        cnt = 9

        For ii = 1 To FTagCnt

            i1 = buf(cnt)
            cnt += 1
            i2 = buf(cnt)
            cnt += 1

            ' The year byte is added to 2000; bytes 24, 12, 25, 1 become '2025-12-24' with value
            ' 1.
            i3 = 20
            i3 = i3 * 100 + buf(cnt)
            cnt += 1

            i4 = buf(cnt)
            cnt += 1

            s1 = str0(i3, 4) & "-" & str0(i2, 2) & "-" & str0(i1, 2)

            ' Rows are numbered 1 to FTagCnt in buffer order.
            stmt = "insert into domtronic.Feiertage values (" & ii & "," & AddHk(s1) & "," & i4 & ")"

            ' The inserts are run with the flag that the delete passed as True set to False, and
            ' one commit follows the loop; any failed insert is rolled back and the function
            ' returns False.
            If Not .ODBC_ExecInsertStatement("domtronic.Feiertage", stmt, 0, ex, False, DebugMsg) Then
                .ODBC_Rollback(DebugMsg)
                Return False

            End If

        Next

        If Not .ODBC_Commit(DebugMsg) Then
            .ODBC_Rollback(DebugMsg)
            Return False

        End If

    End With

    Return True

End Function

''' <summary>
''' Replaces all rows of domtronic.Ferientage with FTagCnt date ranges from buf, in the same delete,
''' insert and commit order as InsertFeiertage.
''' </summary>
Public Function InsertFerientage(ByVal buf As Byte(), _
                                ByVal FTagCnt As Integer, _
                                ByVal OdbcCon As clsOdbc4, _
                                ByRef DebugMsg As String) As Boolean

    Dim cnt, ii, i1, i2, i3, i4, jj, aa As Integer
    Dim s1, s2, stmt As String
    Dim ex As Boolean

    With OdbcCon

        If Not .ODBC_Commit(DebugMsg) Then
            Return False

        End If

        stmt = "delete from domtronic.Ferientage"

        If Not .ODBC_ExecDeleteStatement("domtronic.Ferientage", stmt, 100100, ex, True, DebugMsg) Then
            Return False

        End If

        If FTagCnt = 0 Then
            Return True

        End If

        ' Each record is 6 bytes from offset 9, day, month and year for the start and again for
        ' the end, so buf needs 9 + 6*FTagCnt bytes.
        cnt = 9

        For ii = 1 To FTagCnt

            'von
            i1 = buf(cnt)
            cnt += 1
            i2 = buf(cnt)
            cnt += 1

            i3 = 20
            i3 = i3 * 100 + buf(cnt)
            cnt += 1

            s1 = str0(i3, 4) & "-" & str0(i2, 2) & "-" & str0(i1, 2)

            'bis
            i1 = buf(cnt)
            cnt += 1
            i2 = buf(cnt)
            cnt += 1

            i3 = 20
            i3 = i3 * 100 + buf(cnt)
            cnt += 1

            s2 = str0(i3, 4) & "-" & str0(i2, 2) & "-" & str0(i1, 2)

            ' Both dates are stored in yyyy-mm-dd form with a row number from 1 upward.
            stmt = "insert into domtronic.Ferientage values (" & ii & "," & AddHk(s1) & "," & AddHk(s2) & ")"

            If Not .ODBC_ExecInsertStatement("domtronic.Ferientage", stmt, 0, ex, False, DebugMsg) Then
                .ODBC_Rollback(DebugMsg)
                Return False

            End If

        Next

        If Not .ODBC_Commit(DebugMsg) Then
            .ODBC_Rollback(DebugMsg)
            Return False

        End If

    End With

    Return True

End Function

''' <summary>
''' Resolves how the ELS database is reached from pelsazo.ini and sets the ELS_ flags and start
''' string; returns False only when ELS_SQLservername is missing.
''' </summary>
Public Function Get_ELS_DbStart() As Boolean

    ELS_SQLSERVER = False
    ELS_SQLCLIENT = False
    ELS_USE_MSSQL = False
    ELS_USE_FBSQL = False
    ELS_FB_DBNAME = ""

    Dim ts, s1, xstr, s2 As String
    Dim pos, idx As Integer
    Dim NewArr() As String


    'PELSAZO_Db.START
    s2 = "ELS_SQLservername"
    ELS_DB_SERV = SearchIniString(ITT_Inifile, "Settings", s2, "")
    If ELS_DB_SERV = "" Then
        xstr = UsingX.Using1S(lg(64), ITT_Inifile) & vbNewLine
        xstr = xstr & UsingX.Using2S(lg(65), s2, "Settings")
        MsgBox1(xstr, MsgBoxStyle.Exclamation)
        Return False

    End If

    ' Start string and DSN are both derived from the server name, for example 'MSSQL1' gives
    ' 'MSSQL1:els4' and 'MSSQL1-els4'.
    ELS_DB_START = ELS_DB_SERV & ":els4"
    ELS_DB_DSN = ELS_DB_SERV & "-els4"

    s2 = "SQLstart"
    ' SQLstart lives in a section named after the server; a missing value gets the default
    ' "$(ODBC)$(CLIENT)", which is written back.
    ts = Trim$(SearchIniString(ITT_Inifile, ELS_DB_SERV, s2, ""))
    If ts = "" Then
        ts = "$(ODBC)$(CLIENT)"
        WriteIniString(ITT_Inifile, ELS_DB_SERV, s2, ts)
    End If

    ELS_USE_MSSQL = False
    ELS_USE_FBSQL = False

    ' A leading $(ODBC) is removed once so that the following prefix tests see $(SERVER) or
    ' $(CLIENT) at position 1.
    If StrEqual(Mid$(ts, 1, 7), "$(ODBC)") Then
        xstr = Replace(ts, "$(ODBC)", "", 1, 1, CompareMethod.Text)
        ts = Trim$(xstr)

    End If

    ' The database kind is taken from the first five characters of the server name, not from
    ' SQLstart.
    ELS_USE_MSSQL = StrEqual(Mid(ELS_DB_START, 1, 5), "MSSQL")
    ELS_USE_FBSQL = StrEqual(Mid(ELS_DB_START, 1, 5), "FBSQL")

    If ELS_USE_MSSQL = True Or ELS_USE_FBSQL = True Then

        ' Server mode only when SQLstart starts with $(SERVER); anything else means client mode.
        ELS_SQLSERVER = InStr(1, ts, "$(SERVER)", CompareMethod.Text) = 1

        If ELS_SQLSERVER Then
            ELS_SQLSERVER = True

        Else
            ELS_SQLCLIENT = True

        End If

        If ELS_USE_FBSQL = True Then

            ' The text after $(DBNAME) is the Firebird database name; $(DBNAME) is 9 characters,
            ' hence pos + 9.
            pos = InStr(1, ts, "$(DBNAME)", CompareMethod.Text)

            If pos > 0 Then
                xstr = Trim$(Mid$(ts, pos + 9))
                ELS_FB_DBNAME = xstr

                If ELS_SQLSERVER = True Then
                    xstr = SelectFbServerName(ELS_FB_DBNAME)

                    If xstr <> "" Then

                        ' When SelectFbServerName returns a host other than LocalHost, the
                        ' database is remote, so server mode changes to client mode.
                        If StrUnEqual(xstr, "LocalHost") Then
                            ELS_SQLSERVER = False
                            ELS_SQLCLIENT = True

                        End If

                    End If

                End If

            End If

            If ELS_SQLSERVER = True Then
                s1 = "Firebird Server"

                ' Starts the Firebird server only when no window of that name is found. The
                ' argument is the text between the 9-character $(SERVER) and $(DBNAME); for
                ' '$(SERVER) X $(DBNAME) Y', pos is 13 and Mid(ts, 10, 3) trims to 'X'.
                If Not FindWindowByEnum(s1, idx, True) Then
                    If pos = 0 Then
                        s1 = Trim$(Mid$(ts, 10))

                    Else
                        s1 = Trim$(Mid$(ts, 10, pos - 10))

                    End If

                    ' Errors from StartFbServer are ignored here and do not change the result.
                    On Error Resume Next
                    StartFbServer(s1)
                    On Error GoTo 0

                End If

            End If

        End If

    Else
        ' For other server names, client mode needs $(CLIENT) at position 1, and server mode is
        ' its opposite.
        ELS_SQLCLIENT = InStr(1, ts, "$(CLIENT)", CompareMethod.Text) = 1
        ELS_SQLSERVER = Not ELS_SQLCLIENT

    End If

    If ELS_USE_FBSQL = True Then
        If ELS_FB_DBNAME <> "" Then
            ' The Firebird database name is added to the start string, for example
            ' 'FBSQL1:els4;DBNAME=Y'.
            ELS_DB_START = ELS_DB_START & ";DBNAME=" & ELS_FB_DBNAME
        End If

    End If

    Return True

End Function
''' <summary>
''' Same resolution for the ITT database with ITT_ variables, with these differences: the server
''' name is optional, SQLstart is required, and a failed Firebird start returns False.
''' </summary>
Private Function Get_ITT_DbStart() As Boolean

    ITT_SQLSERVER = False
    ITT_SQLCLIENT = False
    ITT_USE_MSSQL = False
    ITT_USE_FBSQL = False
    ITT_FB_DBNAME = ""

    Dim ts, s1, xstr, s2 As String
    Dim pos, idx As Integer

    'PELSAZO_Db.START
    xstr = "ITT_SQLservername"
    xstr = SearchIniString(ITT_Inifile, "Settings", xstr, "")
    ' Without ITT_SQLservername, the values set in MainInit ('itt4db') stay in use.
    If xstr <> "" Then
        ITT_DB_SERV = xstr
        ITT_DB_START = ITT_DB_SERV & ":itt4"
        ITT_DB_DSN = ITT_DB_SERV & "-itt4"
    End If

    s2 = "SQLstart"
    ts = Trim$(SearchIniString(ITT_Inifile, ITT_DB_SERV, s2, ""))
    ' No default is written here; an empty SQLstart shows the lg(64) and lg(65) message and
    ' returns False.
    If ts = "" Then
        xstr = UsingX.Using1S(lg(64), ITT_Inifile) & vbNewLine
        xstr = xstr & UsingX.Using2S(lg(65), s2, ITT_DB_SERV)
        MsgBox1(xstr, MsgBoxStyle.Exclamation)
        Return False
    End If

    ' $(ODBC) is removed wherever it first appears, not only at the start.
    If InStr(1, ts, "$(ODBC)", CompareMethod.Text) > 0 Then
        xstr = Replace(ts, "$(ODBC)", "", 1, 1, CompareMethod.Text)
        ts = Trim$(xstr)
    End If

    ITT_USE_MSSQL = StrEqual(Mid(ITT_DB_START, 1, 5), "MSSQL")
    ITT_USE_FBSQL = StrEqual(Mid(ITT_DB_START, 1, 5), "FBSQL")

    If ITT_USE_MSSQL = True Or ITT_USE_FBSQL = True Then

        ITT_SQLSERVER = InStr(1, ts, "$(SERVER)", CompareMethod.Text) = 1

        If ITT_SQLSERVER Then
            ITT_SQLSERVER = True

        Else
            ITT_SQLCLIENT = True

        End If

        If ITT_USE_FBSQL = True Then

            pos = InStr(1, ts, "$(DBNAME)", CompareMethod.Text)

            If pos > 0 Then
                xstr = Trim$(Mid$(ts, pos + 9))
                ITT_FB_DBNAME = xstr

                If ITT_SQLSERVER = True Then
                    xstr = SelectFbServerName(ITT_FB_DBNAME)

                    If xstr <> "" Then

                        If StrUnEqual(xstr, "LocalHost") Then
                            ITT_SQLSERVER = False
                            ITT_SQLCLIENT = True

                        End If

                    End If

                End If

            End If

            If ITT_SQLSERVER = True Then
                s1 = "Firebird Server"

                If Not FindWindowByEnum(s1, idx, True) Then
                    If pos = 0 Then
                        s1 = Trim$(Mid$(ts, 10))
                    Else
                        s1 = Trim$(Mid$(ts, 10, pos - 10))
                    End If

                    On Error Resume Next
                    StartFbServer(s1)
                    Dim errnr As Integer
                    Dim errstr As String
                    errnr = Err.Number
                    errstr = Err.Description
                    On Error GoTo 0

                    ' Unlike the ELS path, a failed server start is reported and ends the setup
                    ' with False.
                    If errnr Then
                        Dim info As String
                        info = UsingX.Using1S("StartFbServer(#)", s1) & vbNewLine
                        info = info & UsingX.Using2S("Error: # - #", CStr(errnr), errstr)

                        MsgBox1(info, MsgBoxStyle.Exclamation)
                        Return False
                    End If

                End If

            End If

        End If
    Else
        ' For other server names, $(CLIENT) anywhere in the text selects client mode, and
        ' ITT_SQLSERVER stays False.
        ITT_SQLCLIENT = InStr(1, ts, "$(CLIENT)", CompareMethod.Text) > 0
    End If

    Return True

End Function
''' <summary>
''' Initializes the program in a fixed order: command line, directories, language texts, shared
''' objects, INI settings, then both database setups. Returns False at the first missing file or
''' failed setup.
''' </summary>
Public Function MainInit() As Boolean

    ' ****************************************************************************************************************************************
    ' ****************************************************************************************************************************************
    ' ****************************************************************************************************************************************
    ' ****************************************************************************************************************************************
    '  MainInit:
    ' ****************************************************************************************************************************************
    ' ****************************************************************************************************************************************
    ' ****************************************************************************************************************************************
    ' ****************************************************************************************************************************************


    Dim Msg1, s, ts, cmd, k       As String
    Dim pos, idx                               As Integer

    AppTitle = My.Application.Info.Title
    ' The assembly title read above is always replaced by this fixed title.
    AppTitle = "ELS4 DOM ITT"


    ' Spaces around the upper-cased command line let each search match whole switches only, so "
    ' /DEBUGMODE " does not match inside a longer word.
    ts = " " & UCase(Command()) & " "

    pos = InStr(ts, " /DEBUGMODE ", CompareMethod.Binary)
    DO_DEBUGMODE = pos > 0

    ' /WINDOWMODE is read only when debug mode is off, so with both switches DO_WINDOWMODE stays
    ' False.
    If Not DO_DEBUGMODE Then

        pos = InStr(ts, " /WINDOWMODE ", CompareMethod.Binary)
        DO_WINDOWMODE = pos > 0

    End If

    pos = InStr(ts, " /WRITEALLBLOCKS ", CompareMethod.Binary)
    DO_WRITEALLBLOCKS = pos > 0

    AppDir0 = My.Application.Info.DirectoryPath

    ' Changes the drive first for paths such as 'C:\...', since ChDir alone does not change the
    ' current drive.
    If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0) ' a path with a drive letter
    ChDir(AppDir0)

    AppDir = AppDir0

    AddBS(AppDir)

    ITT_Inifile = AppDir & "pelsazo.ini"
    ITT_Inifile2 = AppDir & "#pelsazo.ini"

    ' set language
    cmd = SearchIniString(ITT_Inifile, "Settings", "Language", "@@")

    ' "@@" marks a missing Language key, which is then created as GR.
    If cmd = "@@" Then
        cmd = "GR"
        WriteIniString(ITT_Inifile, "Settings", "Language", cmd)

    End If


    Select Case UCase(cmd)
        Case "GR"
            xLG_PG = LG_GR

        Case "UK"
            xLG_PG = LG_UK

        Case "NL"
            xLG_PG = LG_NL

        Case "FR"
            xLG_PG = LG_FR

        Case "SP"
            xLG_PG = LG_SP

        Case "IT"
            xLG_PG = LG_IT


        ' An unknown code is rewritten as GR and sets page 1 directly.
        Case Else
            cmd = "GR"
            WriteIniString(ITT_Inifile, "Settings", "Language", cmd)
            xLG_PG = 1

    End Select

    s = AppDir & "pelsazo.lg"

    If Not FileExists(s, False) Then ' kein FEHLER
        If StrEqual(cmd, "GR") Then
            Msg1 = UsingX.Using1S("Textfile: # nicht gefunden !", s)

        Else
            Msg1 = UsingX.Using1S("Language file: # not found !", s)

        End If

        MsgBox1(Msg1, MsgBoxStyle.Critical, AppTitle)

        Return False

    End If


    ' Texts must be loaded before the lg(66) to lg(68) reads below and before any message that
    ' uses lg.
    If Not LoadTextFile(s, cmd, MAX_SZ) Then
        Return False

    End If


    ' PELSAZO_Db.START

    ITT_DB_SERV = "itt4db"
    ITT_DB_START = ITT_DB_SERV & ":itt4"
    ITT_DB_DSN = ITT_DB_SERV & "-itt4"


    PC_NAME = Get_ComputerName()

    karte = lg(66)
    leser = lg(67)
    gruppe = lg(68)

    ' With DisplayErrMsg True, FileExists shows why the DLL is missing before start-up stops.
    If Not FileExists(AppDir & "vbntsvc.dll", True) Then
        Return False

    End If


    AES = New AES128

    IPF = New IP_FCT

    xcom1 = New skwcomm4.xcomm
    xcom2 = New skwcomm4.xcomm
    domcom = New dalvobex.domcom
    ' domcom shares xcom1 as its communication object, while xcom2 stays separate.
    domcom.CommObject = xcom1

    els4db1 = New clsEls4DB
    els4db1.els4_RunAsThread = True
    els4db1.itt4_RunAsThread = True

    itt4db1 = New clsItt4DB1
    itt4db2 = New clsItt4DB2
    itt4db3 = New clsItt4DB3

    Dim DomHexFmtStrPvar As String = "#=#"


    PRO_TRSCONFIG = 255


    s = "ELS_SQLservername"
    ELS_DB_SERV = SearchIniString(ITT_Inifile, "Settings", s, "")


    s = "ELS_DatabaseHost"
    ELS_DB_HOST = SearchIniString(ITT_Inifile, "Settings", s, "")


    s = "Deny_ITT"
    cmd = SearchIniString(ITT_Inifile, "Settings", s, "")

    If cmd = "" Then
        cmd = "0"
        WriteIniString(ITT_Inifile, "Settings", s, cmd)

    End If

    ' Deny_ITT "1" switches the mirror INI file and the titles; the value is then mirrored into
    ' whichever mirror file is in use.
    DENY_FONTAINE = cmd = "1"

    If DENY_FONTAINE Then
        ITT_Inifile2 = AppDir & "#deny_itt.ini"

        XXX_ITT = "Dény ITT"
        AppTitle = "ELS4 Dény ITT"

    Else
        XXX_ITT = "DOM ITT"

    End If

    WriteIniStringIfUnequal(ITT_Inifile2, "Settings", s, cmd)

    PELSAZO_Typ2 = "CF"
    PELSAZO_Typ = valHexStrB(PELSAZO_Typ2)

    s = "PELSAZO_SNr"
    PELSAZO_SNr8 = SearchIniString(ITT_Inifile, "Settings", s, "")

    ' A serial number that is not exactly 8 characters is replaced with eight F characters and
    ' written back.
    If Len(PELSAZO_SNr8) <> 8 Then
        PELSAZO_SNr8 = StringS("F", 8)
        WriteIniString(ITT_Inifile, "Settings", s, PELSAZO_SNr8)

    End If

    PELSAZO_SNr = valHexStrI(PELSAZO_SNr8)

    ' Builds 5 characters: the type byte, then one character for each hex pair of the serial, for
    ' example '0012AB34' adds &H00, &H12, &HAB and &H34.
    PELSAZO_TypSNr5 = Chr(PELSAZO_Typ)

    For pos = 1 To 8 Step 2
        PELSAZO_TypSNr5 = PELSAZO_TypSNr5 & Chr(valHexStrB(Mid$(PELSAZO_SNr8, pos, 2)))

    Next

    DeviceTyp2 = "3F"
    DeviceTyp = valHexStrB(DeviceTyp2)

    s = "DeviceSNr"
    DeviceSNr8 = SearchIniString(ITT_Inifile, "Settings", s, "")

    If Len(DeviceSNr8) <> 8 Then
        DeviceSNr8 = StringS("F", 8)
        WriteIniString(ITT_Inifile, "Settings", s, DeviceSNr8)

    End If

    DeviceSNr = valHexStrI(DeviceSNr8)

    DeviceTypSNr5 = Chr(DeviceTyp)

    For pos = 1 To 8 Step 2
        DeviceTypSNr5 = DeviceTypSNr5 & Chr(valHexStrB(Mid$(DeviceSNr8, pos, 2)))

    Next

    DialogTyp2 = "01"

    RS232Para2 = "42"


    s = "DeviceComA"
    pos = valI(SearchIniString(ITT_Inifile, "Settings", s, "1"))

    ' Port numbers outside 1 to 8 fall back to 1, for DeviceComB as well, even though its default
    ' is 2.
    If pos < 1 OrElse pos > 8 Then
        pos = 1

    End If

    DEVICE_COM_A = pos

    s = "DeviceComB"
    pos = valI(SearchIniString(ITT_Inifile, "Settings", s, "2"))

    If pos < 1 OrElse pos > 8 Then
        pos = 1

    End If

    DEVICE_COM_B = pos


    s = "SetValidTo_0"
    cmd = SearchIniString(ITT_Inifile, "Settings", s, "")

    ' A missing or malformed SetValidTo_0 triggers migration: an old 6-character SetValidTo value
    ' gets '01' appended and its key is deleted, then the result goes to all five SetValidTo_n
    ' keys of the main INI file.
    If (cmd = "") OrElse (Len(cmd) <> 8) Then
        s = "SetValidTo"
        cmd = SearchIniString(ITT_Inifile, "Settings", s, "")

        If cmd <> "" Then
            DeleteIniString(ITT_Inifile, "Settings", s)

        End If

        If (cmd = "") OrElse (Len(cmd) <> 6) Then
            cmd = "00173201"

        Else
            cmd = cmd & "01"

        End If

        s = "SetValidTo_"

        For idx = 0 To 4
            WriteIniString(ITT_Inifile, "Settings", s & idx, cmd)
            SetValidTo(idx) = cmd

        Next

    Else
        ' Otherwise each of the slots 1 to 4 falls back to '00173201' when it is missing or not 8
        ' characters long, and all five values are mirrored into ITT_Inifile2.
        SetValidTo(0) = cmd
        WriteIniStringIfUnequal(ITT_Inifile2, "Settings", s, cmd)

        s = "SetValidTo_"

        For idx = 1 To 4
            cmd = SearchIniString(ITT_Inifile, "Settings", s & idx, "")

            If (cmd = "") OrElse (Len(cmd) <> 8) Then
                cmd = "00173201"

            End If

            SetValidTo(idx) = cmd
            WriteIniStringIfUnequal(ITT_Inifile2, "Settings", s & idx, cmd)

        Next


    End If

    s = "IP_Address"
    IP_Address = SearchIniString(ITT_Inifile, "Settings", s, "")
    ' Each address that is set is also kept as a 4-character string built from IpToString4Hex;
    ' empty settings leave the 4-character forms unset.
    If IP_Address <> "" Then
        IP_Address4 = Hex2StringToString(IPF.IpToString4Hex(IP_Address))

    End If

    s = "IP_SubnetMask"
    IP_SubnetMask = SearchIniString(ITT_Inifile, "Settings", s, "")

    If IP_SubnetMask <> "" Then
        IP_SubnetMask4 = Hex2StringToString(IPF.IpToString4Hex(IP_SubnetMask))

    End If

    s = "IP_Gateway"
    IP_Gateway = SearchIniString(ITT_Inifile, "Settings", s, "")

    If IP_Gateway <> "" Then
        IP_Gateway4 = Hex2StringToString(IPF.IpToString4Hex(IP_Gateway))

    End If

    s = "PELSAZO_Key"
    cmd = SearchIniString(ITT_Inifile, "Settings", s, "")

    ' Only a 32-character PELSAZO_Key is used; it is decrypted with ELS2Key, and its 16 hex pairs
    ' become the 16 characters of AESKey16.
    If Len(cmd) = 32 Then
        AESKey32 = AES.Decrypt4_32(cmd, AES.ELS2Key)
        AESKey16 = Chr(valHexStrB(Mid(AESKey32, 1, 2)))

        For idx = 3 To 32 Step 2
            AESKey16 = AESKey16 + Chr(valHexStrB(Mid(AESKey32, idx, 2)))

        Next

    End If

    PSrvIPData = SearchIniString(ITT_Inifile, "Settings", "PSrv_IP_Address", "")
    PSrvPort = valI(SearchIniString(ITT_Inifile, "Settings", "PSrv_Port", ""))

    If PSrvIPData = "0.0.0.0" Then
        PSrvIPData = ""

    End If

    PSrvIPData4 = StringC(Chr(0), 4)
    If IPF.IsIpAddr(PSrvIPData) Then
        cmd = IPF.IpToString4Hex(PSrvIPData)
        PSrvIPData4 = Hex2StringToString(cmd)

    End If

    ' Port as two bytes, high byte first: 8080 gives '1F90' and the characters &H1F and &H90.
    cmd = hex0(PSrvPort, 4)
    PSrvPort2 = Chr(valHexStrB(Mid(cmd, 1, 2))) & Chr(valHexStrB(Mid(cmd, 3, 2)))

    ' EventMode is on unless the INI value is something other than "1".
    cmd = SearchIniString(ITT_Inifile, "Settings", "EventMode", "1")
    EventMode = cmd = "1"

    PushParameter = SearchIniString(ITT_Inifile, "Settings", "PushParameter", "FFFFFFFFFFFFFFFFFF")

    s = "LanguageFlag"
    cmd = SearchIniString(ITT_Inifile, "Settings", s, "")

    If cmd = "" Then
        cmd = "0"
        WriteIniString(ITT_Inifile, "Settings", s, cmd)

    End If

    ShowLanguageFlag = cmd = "1"
    WriteIniStringIfUnequal(ITT_Inifile2, "Settings", s, cmd)

    s = "ELS_DbConIcon"
    cmd = SearchIniString(ITT_Inifile, "Settings", s, "")

    If cmd = "" Then
        cmd = "0"
        WriteIniString(ITT_Inifile, "Settings", s, cmd)

    End If

    ShowEls4DbConIcon = cmd = "1"
    WriteIniStringIfUnequal(ITT_Inifile2, "Settings", s, cmd)


    s = "ReplaceNameInfoOnAccess"
    cmd = SearchIniString(ITT_Inifile, "Settings", s, "")

    If cmd = "" Then
        cmd = "0"
        WriteIniString(ITT_Inifile, "Settings", s, cmd)

    End If

    ' Only "0" to "3" are accepted as numbers; any other text gives -1, while the raw value is
    ' still mirrored into ITT_Inifile2.
    Select Case cmd

        Case "0"

        Case "1"

        Case "2"

        Case "3"

        Case Else
            GoTo N1

    End Select

    ReplaceNameInfoOnAccess = valI(cmd)

    GoTo N2

N1:
    ReplaceNameInfoOnAccess = -1

N2:
    WriteIniStringIfUnequal(ITT_Inifile2, "Settings", s, cmd)


    LocalHostIP = IPF.Get_RemoteIP("", 0)

    ' Both database setups run last because they read ITT_Inifile and use the message texts loaded
    ' above; a failure in either ends start-up.
    If Not Get_ELS_DbStart() Then
        Return False

    End If

    If Not Get_ITT_DbStart() Then
        Return False

    End If

    ElsConOk = True

    Return True

End Function

End Module
