' Loads and checks the per-line configuration of the ELS5 PSRV process and holds the module-wide
' state the rest of the program reads. MainInit runs first: it reads the command-line flags, ini
' files and language file, checks the line and port numbers, refuses a second instance for the
' same line, and sets AppDir, AppTitle and the file paths. CheckPSrvFileDat depends on AppDir and
' xLineNr from MainInit; it decrypts the line's device file into xDevice() and writes a device
' listing into pservtcpF. Two one-shot tick timers, window lookup by caption, free receive-slot
' search and form position persistence keyed by AppTitle complete the module.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports els5psrv.DECLARES
Imports els5psrv.PSRV_FCT
Imports els5psrv.CONSTS
Imports els5psrv.SERVICE1
Imports els5psrv.LOAD_LG
Imports els5psrv.USINGX
Imports els5psrv.PSRV_TASK
Imports els5psrv.CHECKSUM

Module PSRVTCP1
''' <summary>
''' CtrlSocks is sized 0..MAX_RCVSOCKS, but GetNextFreeRcvSock only searches 1..MAX_RCVSOCKS, so
''' slot 0 is never handed out and 0 can mean "no free slot".
''' </summary>
Public Const MAX_RCVSOCKS As Integer = 32
Private Const MAX_SZ As Integer = 45
Private Const MODULE_NAME As String = "PSRVTCP1"

''' <summary>
''' Language text table with indexes 0..MAX_SZ; MainInit passes MAX_SZ to LoadTextFile, and this
''' module uses entries 17, 18, 20, 21 and 22 as message templates.
''' </summary>
Public lg(0 To MAX_SZ) As String

''' <summary>
''' Rebuilt on each CheckPSrvFileDat call; index 0 is kept as an initialized zero entry so that file
''' record n lands in xDevice(n).
''' </summary>
Public xDevice() As DeviceType
Public EventsToday As Integer
Public StatusEventsToday As Integer
Public PServEventFile As String
Public PServEvCntFile As String
Public xLineNr As Integer
Public xPortNr As Integer
Public xConnectCnt As Integer
Public PServIP As String
Public AppDir As String
Public AppTitle As String
Public CaptPSrvExeFile As String
Public PSrvRtfFile As String
Public PServTcpLogFile As String
Public PServUdpLogFile As String
Public ELS5_Inifile As String
Public LINE_IniFile As String
Public PSRV_IniFile As String
Public LineDeviceCount As Integer
Public LineDeviceMFCount As Integer
Public xLG_PG As Integer
Public AcceptCancelTimer As Integer
Public CtrlSocks(0 To MAX_RCVSOCKS) As CtrlSockType
Public DO_DEBUGMODE As Boolean
Public CheckTcpLogFile As Boolean
Public CheckUdpLogFile As Boolean
Public DisableLogFile As Boolean
Public IsMultiLine As Boolean
Public StartMinimized As Boolean
Public NetworkAvailable As Boolean
Public NetworkStateChanged As Boolean
Public StartUnloadTimer As Boolean
Public InitProgramDone As Boolean
Public udpListenerF_loaded As Boolean
Public StopListenerRequest As Boolean
Public UdpMessages As Queue = New Queue
Public UnloadErrMsg As String = ""       'wird in PSrv_TASK::Check_Task_SRVP benutzt !
Public ANLAGEN_NR As Integer
Public WINDOWS_8 As Boolean
Public IDE_ACTIVE As Boolean

''' <summary>
''' Input and result passed between FindWindowByEnum and the EnumWindowsProc callback, so only one
''' window search may run at a time.
''' </summary>
Private WindowCaption As String
Private WindowHWnd As Integer

''' <summary>
''' EnumWindows callback: it reads each window's caption and compares it with WindowCaption. ProcID
''' 1111 needs an exact, case-insensitive caption match; any other ProcID accepts the caption
''' anywhere in the title. Returning 1 continues the enumeration.
''' </summary>
Public Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
    Dim fOK As Integer
    Dim Buffer As String
    Dim Txt As String
    Dim Ln As Integer
    Dim Strt As Integer
    fOK = GetWindowTextLength(hwnd)
    If fOK > 0 Then
        ' One extra character leaves room for the terminating NUL that GetWindowText writes.
        fOK = fOK + 1
        Buffer = StringC(ControlChars.NullChar, fOK)      '# mit ascii NUL füllen
        fOK = GetWindowText(hwnd, Buffer, fOK)
        If fOK > 0 Then
            Txt = Mid$(Buffer, 1, fOK)
            Strt = InStr(1, Txt, WindowCaption, CompareMethod.Text)
            If Strt > 0 Then
                Ln = Len(WindowCaption)
                If ProcID = 1111 Then
                    If Strt = 1 And fOK = Ln Then      'kein UPDATE !
                        WindowHWnd = hwnd
                        ' Returning 0 stops EnumWindows, which then also returns 0;
                        ' FindWindowByEnum relies on that.
                        Return 0                        'gefunden, enum beenden
                    End If
                Else
                    WindowHWnd = hwnd
                    Return 0                            'gefunden, enum beenden
                End If
            End If
        End If
    End If
    Return 1                        'nicht gefunden
End Function

''' <summary>
''' Returns True and sets hwnd only when the callback stored a handle. FindOnly selects exact
''' matching (ProcID 1111); otherwise a substring match is enough. On no match, hwnd is left
''' unchanged and the result is False.
''' </summary>
Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, Optional ByVal FindOnly As Boolean = False) As Boolean
    WindowCaption = wCaption
    WindowHWnd = 0                  'wird in Enum-Funktion bei Success gesetzt.
    Dim procid As Integer
    If FindOnly Then
        procid = 1111
    Else
        procid = 1234
    End If

    ' EnumWindows also returns 0 on failure, so the WindowHWnd check below is what confirms a real
    ' match.
    If EnumWindows(AddressOf EnumWindowsProc, procid) = 0 Then
        If WindowHWnd <> 0 Then    'Fenster wurde gefunden.
            hwnd = WindowHWnd: FindWindowByEnum = True
        End If
    End If
End Function

''' <summary>
''' Returns the first slot in 1..MAX_RCVSOCKS whose Connected flag is False, or 0 when all 32 slots
''' are in use.
''' </summary>
Public Function GetNextFreeRcvSock() As Integer
    Dim ix As Integer
    For ix = 1 To MAX_RCVSOCKS
        If Not CtrlSocks(ix).Connected Then
            GetNextFreeRcvSock = ix: Exit Function
        End If
    Next
    GetNextFreeRcvSock = 0
End Function

''' <summary>
''' Reads the line's device file psrv-dx&lt;LineNr&gt;.dat record by record, decrypts each field
''' with the ELS2 key, and fills xDevice() and the device counters. Returns True for an empty file
''' or a fully read file that ends in an all-zero record. A length mismatch, a wrong field marker or
''' a missing end record shows a message and returns False.
''' </summary>
Public Function CheckPSrvFileDat() As Boolean
On Error GoTo ErrHandler       'Error-Handling

Dim Aes As AES128
Dim PSrvFile As PSrvFileType
Dim ix As Integer, jx As Integer, lenx As Integer
Dim fn As String, DeviceSNr As String, X1 As String
Dim MaxDevice As Integer
Dim LineDevices As Integer, LineDevicesAkStatus As Integer
Dim ff As Integer, fLen As Long
Dim DevStat1 As String
Dim akst1 As Integer, akst2 As Integer
Dim msg As String
Dim xkey As String

PSrvFile.Initialize()

pservtcpF.AddToText(lg(17), 9) 'Kontrolle:

' The arrays and counters are reset first, so an empty or faulty file never leaves devices from an
' earlier call behind.
ReDim xDevice(0 To 1)
xDevice(0).Initialize()  'zero entry
xDevice(1).Initialize()
LineDeviceCount = 0
LineDeviceMFCount = 0

fn = AppDir & Using1I("psrv-dx#.dat", xLineNr)
ff = FreeFile()
' The record length is Len(PSrvFile), so FileGet with record number lenx reads the lenx-th record
' (1-based).
FileOpen(ff, fn, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(PSrvFile))
fLen = LOF(ff)

If fLen = 0 Then        'datei ist ohne inhalt
    X1 = Using2I(lg(18), LineDevices, LineDevicesAkStatus)
    pservtcpF.stb2.Items(4).Text = X1
    pservtcpF.AddToText(ControlChars.Tab & X1, 2)
    Return True
End If
' A file length that is not a whole multiple of the record length means a partial record, and
' nothing is read.
If (fLen Mod Len(PSrvFile)) <> 0 Then	    'error
    msg = Using2S("FileLen-Error (# Bytes) in file #.", CStr(fLen), fn)
    MsgBoxDbg(msg, vbExclamation, "")
    Exit Function
End If

Aes = New AES128()
xkey = Aes.ELS2Key
' Worked example: a file three records long gives MaxDevice = 3 and xDevice(0 To 3).
MaxDevice = CInt(fLen \ CLng(Len(PSrvFile)))

ReDim xDevice(0 To MaxDevice)
xDevice(0).Initialize()  'zero entry

'lesen der Dat-Datei und setzen von xDevice()
For lenx = 1 To MaxDevice
    xDevice(lenx).Initialize()
    FileGet(ff, PSrvFile, lenx)
    Aes.Decrypt4(PSrvFile.tf1_TypSNrAk, xkey, 10)
    DevStat1 = ""
    ' The 16 decrypted bytes become a 32-character hex string that the Mid$ calls below slice by
    ' position.
    For ix = 0 To 16 - 1
        DevStat1 &= hex0(PSrvFile.tf1_TypSNrAk(ix), 2)
    Next
    ' An all-zero record marks the end of the device list. Records after it are never read.
    If DevStat1 = StringS("0", 32) Then
        Exit For
    End If
    ' Positions 1-2 must be "01", which acts as a plausibility check on the decryption.
    If Mid$(DevStat1, 1, 2) <> "01" Then
        msg = Using1S("AES-Decrypt-Error-1 in file: #.!", fn)
        MsgBoxDbg(msg, vbExclamation, "")
        GoTo GOTO1
    End If

    ' Layout by position: 3-4 device type, 5-12 serial number, 13-14 "01" when AkStatus is set,
    ' 15-16 module kind ("01" HT, "05" MF5, "07" MF7), 17-24 ACM_RFNM serial for MF5, 25-32
    ' ANLAGEN_NR.
    xDevice(lenx).DeviceTyp = Mid(DevStat1, 3, 2)       '"10102222AAMMMMMMMM00000000000000000000"
    xDevice(lenx).DeviceSNr = Mid(DevStat1, 5, 8)
    xDevice(lenx).AkStatus = (Mid$(DevStat1, 13, 2) = "01")
    xDevice(lenx).IsHTDevice = (Mid$(DevStat1, 15, 2) = "01")        'HT-modul
    xDevice(lenx).IsMF5Device = (Mid$(DevStat1, 15, 2) = "05")
    xDevice(lenx).IsMF7Device = (Mid$(DevStat1, 15, 2) = "07")
    ' els5line writes a record for each device of the line at its device index, so the loops over
    ' xDevice run over all records read and pick the UDP devices themselves.
    LineDeviceCount += 1
    If xDevice(lenx).IsHTDevice OrElse xDevice(lenx).IsMF5Device OrElse xDevice(lenx).IsMF7Device Then
        LineDevices += 1
        If xDevice(lenx).AkStatus Then LineDevicesAkStatus += 1     'nur für ausgabe
        If xDevice(lenx).IsMF5Device OrElse xDevice(lenx).IsMF7Device Then
            If xDevice(lenx).IsMF5Device Then
                xDevice(lenx).ACM_RFNM_SNr = Mid$(DevStat1, 17, 8)
            End If
            LineDeviceMFCount += 1
        End If
    End If
    ' Overwritten on every record, so the last record read decides ANLAGEN_NR.
    ANLAGEN_NR = valI(Mid$(DevStat1, 25, 8))            'MFHT Enable... !!!!!!!!!!!!!!!!

    Aes.Decrypt4(PSrvFile.tf2_IPAddr, xkey, 10)
    ' The IP field must carry marker byte 2. Its text runs from byte 1 up to the first NUL, at
    ' most 15 characters.
    If PSrvFile.tf2_IPAddr(0) <> 2 Then
        msg = Using1S("AES-Decrypt-Error-2 in file: #.!", fn)
        MsgBoxDbg(msg, vbExclamation, "")
        GoTo GOTO1
    End If
    X1 = ""              'IPAddress
    For ix = 1 To 16 - 1
        If PSrvFile.tf2_IPAddr(ix) = 0 Then Exit For         'Ende
        X1 &= Chr(PSrvFile.tf2_IPAddr(ix))
    Next
    ' This placeholder is compared again in the listing loop to flag devices without an IP entry.
    If X1 = "" Then X1 = "- - -. - - -. - - -. - - -"       'kein security-eintrag !
    xDevice(lenx).IPAddr = X1

    Aes.Decrypt4(PSrvFile.tf3_xdesc, xkey, 10)
    Aes.Decrypt4(PSrvFile.tf4_xdesc, xkey, 10)
    Aes.Decrypt4(PSrvFile.tf5_xdesc, xkey, 10)
    Aes.Decrypt4(PSrvFile.tf6_xdesc, xkey, 10)
    ' The four description blocks must carry markers 3 to 6 in order. Their texts are joined below
    ' into one description of up to 60 characters.
    If PSrvFile.tf3_xdesc(0) <> 3 Then
        msg = Using1S("AES-Decrypt-Error-3 in file: #.!", fn)
        MsgBoxDbg(msg, vbExclamation, "")
        GoTo GOTO1
    End If
    If PSrvFile.tf4_xdesc(0) <> 4 Then
        msg = Using1S("AES-Decrypt-Error-4 in file: #.!", fn)
        MsgBoxDbg(msg, vbExclamation, "")
        GoTo GOTO1
    End If
    If PSrvFile.tf5_xdesc(0) <> 5 Then
        msg = Using1S("AES-Decrypt-Error-5 in file: #.!", fn)
        MsgBoxDbg(msg, vbExclamation, "")
        GoTo GOTO1
    End If
    If PSrvFile.tf6_xdesc(0) <> 6 Then
        msg = Using1S("AES-Decrypt-Error-6 in file: #.!", fn)
        MsgBoxDbg(msg, vbExclamation, "")
        GoTo GOTO1
    End If

    X1 = ""
    For ix = 1 To 16 - 1
        If PSrvFile.tf3_xdesc(ix) = 0 Then Exit For
        X1 &= Chr(PSrvFile.tf3_xdesc(ix))
    Next
    For ix = 1 To 16 - 1
        If PSrvFile.tf4_xdesc(ix) = 0 Then Exit For
        X1 &= Chr(PSrvFile.tf4_xdesc(ix))
    Next
    For ix = 1 To 16 - 1
        If PSrvFile.tf5_xdesc(ix) = 0 Then Exit For
        X1 &= Chr(PSrvFile.tf5_xdesc(ix))
    Next
    For ix = 1 To 16 - 1
        If PSrvFile.tf6_xdesc(ix) = 0 Then Exit For
        X1 &= Chr(PSrvFile.tf6_xdesc(ix))
    Next
    xDevice(lenx).DeviceDesc = X1           'zuweisung devicedesc

    Aes.Decrypt4(PSrvFile.tf7_AESKey, xkey, 10)
    X1 = ""
    For ix = 0 To 16 - 1
        X1 &= Chr(PSrvFile.tf7_AESKey(ix))
    Next
    ' An all-NUL key block means "no key" and leaves the device's key fields as they were
    ' initialized.
    If X1 <> StringC(ControlChars.NullChar, 16) Then
        If xDevice(lenx).IsMF5Device OrElse xDevice(lenx).IsMF7Device Then
            xDevice(lenx).ACM_RFNM_SharedKey64 = StringToHexAscii(X1)        'Zuweisung der Geräte-KEY-Codes
        Else     'IsMF5Device OrElse xDevice.IsMF7Device
            xDevice(lenx).AESKey32 = X1
            If DO_DEBUGMODE Then
                X1 = StringToHexAscii(X1)
            End If
        End If     'IsMF5Device OrElse xDevice.IsMF7Device
    End If

    Aes.Decrypt4(PSrvFile.tf8_AESKey, xkey, 10)
    X1 = ""
    For ix = 0 To 16 - 1
        X1 &= Chr(PSrvFile.tf8_AESKey(ix))
    Next
    If X1 <> StringC(ControlChars.NullChar, 16) Then
        ' Part 2 is appended only when part 1 produced exactly 32 characters; otherwise the key is
        ' cleared, so a half key is never kept.
        If (xDevice(lenx).IsMF5Device OrElse xDevice(lenx).IsMF7Device) AndAlso xDevice(lenx).ACM_RFNM_SharedKey64.Length = 32 Then      'zuweisung key64-teil 2
            xDevice(lenx).ACM_RFNM_SharedKey64 &= StringToHexAscii(X1)
        Else
            xDevice(lenx).ACM_RFNM_SharedKey64 = ""
        End If
    End If

    Aes.Decrypt4(PSrvFile.tf9_AESKey, xkey, 10)
    X1 = ""
    For ix = 0 To 16 - 1
        X1 &= Chr(PSrvFile.tf9_AESKey(ix))
    Next
    If X1 <> StringC(ControlChars.NullChar, 16) Then
        If xDevice(lenx).IsMF5Device OrElse xDevice(lenx).IsMF7Device Then
            xDevice(lenx).DEV_SharedKey64 = StringToHexAscii(X1)        'Zuweisung des Geräte-SenderKEY-Codes
        Else     'IsMF5Device OrElse xDevice.IsMF7Device
            xDevice(lenx).DEV_SharedKey64 = ""
        End If     'IsMF5Device OrElse xDevice.IsMF7Device
    End If

    Aes.Decrypt4(PSrvFile.tfA_AESKey, xkey, 10)
    X1 = ""
    For ix = 0 To 16 - 1
        X1 &= Chr(PSrvFile.tfA_AESKey(ix))
    Next
    If X1 <> StringC(ControlChars.NullChar, 16) Then
        ' Same two-part rule for the sender key: both blocks are needed, or DEV_SharedKey64 ends
        ' up empty.
        If (xDevice(lenx).IsMF5Device OrElse xDevice(lenx).IsMF7Device) AndAlso xDevice(lenx).DEV_SharedKey64.Length = 32 Then      'zuweisung sender-key64-teil 2
            xDevice(lenx).DEV_SharedKey64 &= StringToHexAscii(X1)
        Else
            xDevice(lenx).DEV_SharedKey64 = ""
        End If
    End If
Next
FileClose(ff)

' When no all-zero record was met, the For loop leaves lenx at MaxDevice + 1, so a file without
' the end record is rejected.
If lenx > MaxDevice Then                'system-error
    X1 = Using1S("EOF-Sequence not found in file: #.!", fn)
    MsgBoxDbg(X1, vbExclamation, "")
    GoTo GOTO1
End If  'system-error

X1 = Using2I(lg(18), LineDevices, LineDevicesAkStatus)
pservtcpF.stb2.Items(4).Text = X1
pservtcpF.AddToText(ControlChars.Tab & X1, 2)

' A tab's pixel width in txt1: IP texts narrower than one tab get a second tab so the descriptions
' line up.
akst2 = TextWidth(pservtcpF.txt1, ControlChars.Tab)       'breite des Tab
'IPADDRESS-PART
For jx = 1 To LineDeviceCount
    If xDevice(jx).IsHTDevice OrElse xDevice(jx).IsMF5Device OrElse xDevice(jx).IsMF7Device Then
        DeviceSNr = xDevice(jx).IPAddr
        If TextWidth(pservtcpF.txt1, DeviceSNr) < akst2 Then DeviceSNr &= ControlChars.Tab
        DeviceSNr &= ControlChars.Tab
        DeviceSNr &= Chr(60) & xDevice(jx).DeviceDesc & Chr(62)   'chr$(60) = "<" & chr$(62) = ">"
        ' Devices that are not active, or have no IP entry, are marked " - <!>" and written with
        ' style code 12 instead of 0.
        If xDevice(jx).AkStatus Then
            If xDevice(jx).IPAddr = "- - -. - - -. - - -. - - -" Then       'kein security-Eintrag !
                akst1 = 12
                DeviceSNr &= " - <!>"
            Else
                akst1 = 0
            End If
        Else
            akst1 = 12
            DeviceSNr &= " - <!>"
        End If
        pservtcpF.AddToText(ControlChars.Tab & DeviceSNr, akst1)
    End If
Next jx

' The ACM check runs only when at least one MF5 or MF7 device was loaded.
If LineDeviceMFCount > 0 Then
    udpListenerF.CheckIfAcmITTExists()
End If

' The global atom CHECK_PSRV5_FILE_<LineNr> is deleted only after a successful check, so it
' survives any failed run.
msg = Using1I16("CHECK_PSRV5_FILE_#", CShort(xLineNr)) & vbNullChar
Dim w3 As Short = GlobalFindAtom(msg)
If w3 <> 0 Then      'gefunden
    GlobalDeleteAtom(w3)
End If
CheckPSrvFileDat = True

GOTO1:
Aes = Nothing
Exit Function

' Runtime errors are reported with the file name and then jump to GOTO1; the function result stays
' at its default, False.
ErrHandler:
'PROGRAMMCHECK-ROUTINE
Dim er_nr As Integer = Err.Number()
Dim er_msg As String = Err.Description()
Display_ErrMsg(er_nr, er_msg, MODULE_NAME, "CheckPSrvFileDat", fn)
Resume GOTO1
End Function

Public Function Get_TickCount() As Integer
    ' Masking to 30 bits keeps the value non-negative and wraps it about every 12.4 days (2^30
    ' ms), so differences of two values cannot overflow Integer.
    Return My.Computer.Clock.TickCount And &H3FFFFFFF
End Function
'-----------------------------------------------------------------
'ROUTINE ZUM ABPRÜFEN DES ZEITABLAUFS EINES MEHRFACHAUFRUFTIMERS
'-----------------------------------------------------------------
Private xTimerSec1Start As Integer
Private xTimerSec1Delay As Integer
''' <summary>
''' One-shot timer: mode 1 stores the start tick and the delay; mode 2 returns True once the delay
''' has passed. Any other mode returns False. State is module-wide, so all callers share one timer.
''' </summary>
Public Function xTimer1(ByVal msec As Integer, ByVal mode As Integer) As Boolean
Dim TickNow As Integer
    Select Case mode
    Case 1            'timer setzen
        xTimerSec1Start = Get_TickCount()
        xTimerSec1Delay = msec
    Case 2            'abfrage ob timer abgelaufen ist.
        TickNow = Get_TickCount()
        ' A start tick above the current tick only happens after the 30-bit wrap; it is treated as
        ' expired rather than waiting up to a full cycle.
        If ((xTimerSec1Start > TickNow) OrElse ((TickNow - xTimerSec1Start) >= xTimerSec1Delay)) Then
            xTimerSec1Delay = 0
            Return True             'abgelaufen
        End If
    End Select
End Function

'-----------------------------------------------------------------
'ROUTINE ZUM ABPRÜFEN DES ZEITABLAUFS EINES MEHRFACHAUFRUFTIMERS
'-----------------------------------------------------------------
Private xTimerSec2Start As Integer
Private xTimerSec2Delay As Integer
''' <summary>
''' Same logic as xTimer1, with its own start and delay fields, so the two timers run independently.
''' </summary>
Public Function xTimer2(ByVal msec As Integer, ByVal mode As Integer) As Boolean
Dim TickNow As Integer
    Select Case mode
    Case 1            'timer setzen
        xTimerSec2Start = Get_TickCount()
        xTimerSec2Delay = msec
    Case 2            'abfrage ob timer abgelaufen ist.
        TickNow = Get_TickCount()
        If ((xTimerSec2Start > TickNow) OrElse ((TickNow - xTimerSec2Start) >= xTimerSec2Delay)) Then
            xTimerSec2Delay = 0
            Return True             'abgelaufen
        End If
    End Select
End Function

''' <summary>
''' Appends a NUL to each argument before passing it to WritePrivateProfileString.
''' </summary>
Public Sub WriteIniString(ByVal Inifile As String, ByVal Section As String, ByVal KeyString As String, ByVal WriteString As String)
    Dim Sect As String
    Dim Key As String
    Dim Write As String
    Dim Ini As String

    Sect = Section & vbNullChar
    Key = KeyString & vbNullChar
    Write = WriteString & vbNullChar
    Ini = Inifile & vbNullChar
    WritePrivateProfileString(Sect, Key, Write, Ini)
End Sub

''' <summary>
''' True only for OS version 6.2 as reported by Environment.OSVersion.
''' </summary>
Private Function IsWin8() As Boolean
    Dim OSVersionInfo As System.Version = Environment.OSVersion.Version
    If OSVersionInfo.Major = 6 AndAlso OSVersionInfo.Minor = 2 Then
        Return True
    Else
        OSVersionInfo = Nothing
        Return False
    End If
End Function

''' <summary>
''' Startup checks in a fixed order. Each failure shows a message where one exists and returns
''' False. Later steps use AppDir, xLineNr and the language table set by earlier ones. The
''' already-running check needs xLineNr, and AppTitle gets its final per-line value only after that
''' check passes.
''' </summary>
Public Function MainInit() As Boolean
Dim fn As String
Dim CommandLine As String
Dim X1 As String, X2 As String
Dim nx As Integer
Dim K As Integer

WINDOWS_8 = IsWin8()

AppTitle = "ELS5 PSRV"

' Surrounding spaces let a flag match only as a whole token; the text is upper-cased, so "/min"
' also counts.
CommandLine = " " & UCase(Command()) & " "            '" <COMMAND1> <COMMAND2> ..."

nx = InStr(1, CommandLine, " /DEBUGMODE ", CompareMethod.Text)       'mit debuggen ?
DO_DEBUGMODE = (nx > 0)       'true/false

StartMinimized = (InStr(1, CommandLine, " " & "/MIN" & " ") > 0) 'true/false

nx = InStr(1, CommandLine, " /NET2ELS5 ", CompareMethod.Text)
If nx > 0 Then          'sonderfall im development-bereich
    ' Development case: AppDir becomes the folder three levels above the executable.
    ChDir(My.Application.Info.DirectoryPath)
    ChDir("..\..\..")
    AppDir = CurDir()
    IDE_ACTIVE = True
Else        'normal
    AppDir = My.Application.Info.DirectoryPath
End If

' Only for drive-letter paths: ChDrive is needed because ChDir alone does not switch the current
' drive.
If Mid(AppDir, 2, 1) = ":" Then ChDrive(AppDir)        'change logik. laufwerk
ChDir(AppDir)           'change dir

AppDir = Add_BS(AppDir)         'basis-pfad mit backslash

PSRV_IniFile = AppDir & "els5psrv.ini"
LINE_IniFile = AppDir & "els5line.ini"
ELS5_Inifile = AppDir & "els5.ini"

X1 = SearchIniString(ELS5_Inifile, "Settings", "Language", "")            'LANGUAGE auslesen
If X1 = "" Then X1 = SearchIniString(LINE_IniFile, "Settings", "Language", "")            'LANGUAGE auslesen
' The ELS5 ini wins over the line ini; an empty or unknown value falls back to German (GR).
Select Case UCase$(X1)
Case "UK"         '1
    xLG_PG = LG_UK
Case "NL"         '2
    xLG_PG = LG_NL
Case "FR"         '3
    xLG_PG = LG_FR
Case "SP"         '4
    xLG_PG = LG_SP
Case "IT"         '5
    xLG_PG = LG_IT
Case Else       'gr
    X1 = "GR"
    xLG_PG = LG_GR
End Select

'LANGUAGE-FILE laden:
fn = AppDir & "els5psrv.lg"
' German is the only language that gets a German message here, because lg() is not loaded yet.
If Not FileExists(fn, False) Then        'datei checken
    If StrEqual(X1, "GR") Then
        X2 = Using1S("Textfile: # nicht gefunden !", fn)
    Else
        X2 = Using1S("Language file: # not found !", fn)
    End If
    MsgBox(X2, MsgBoxStyle.Critical, AppTitle)
    Return False        'ENDE
End If  'LANGUAGE-FILE laden
If Not LoadTextFile(fn, X1, MAX_SZ) Then
    Return False        'ENDE
End If
If Not FileExists(LINE_IniFile, False) Then        'datei checken
    Return False        'ENDE
End If
'PSRV-EVENT-FILE AND COUNT-FILE:
'xLineNr = LinienNr des LINE_INI-FILE holen
Dim exid As String = "LineNr"
X2 = SearchIniString(LINE_IniFile, "Settings", exid, "")
If X2 = "" Then
    X1 = Using1S(lg(20), LINE_IniFile) & vbCrLf
    X1 &= Using2S(lg(21), exid, "Settings")
    MsgBoxDbg(X1, vbExclamation, "")
    Return False
End If
xLineNr = valI(X2)
' Line numbers outside 1..16 are rejected; the number selects the device, event and rtf file names
' below.
If xLineNr < 1 Or xLineNr > 16 Then		    'ANL-NR PRÜFEN (1-16, in file:#)
    X1 = Using1S(lg(20), LINE_IniFile) & vbCrLf
    X1 &= Using2S(lg(22), exid, X2)
    MsgBoxDbg(X1, vbExclamation, "")
    Return False
End If
X2 = AppTitle & CStr(xLineNr)
AppTitle = "ELS5PSRV-MAIN"
' If a window titled with this line's AppTitle exists, it is restored or shown and brought forward
' (unless /MIN was given), and this instance stops.
If FindWindowByEnum(X2, K, False) Then		'bereits gestartet
    If Not StartMinimized Then			'anstarten
        If CBool(IsIconic(K)) Then		'minimiert !
            nx = CInt(ShowWindow(K, SW_RESTORE))          'SW_RESTORE, aus minimizer holen
        Else		'NICHT minimiert
            nx = CInt(ShowWindow(K, SW_SHOW))          'SW_SHOW
        End If
        If nx <> 0 Then		'erfolgreich angestartet/aktiviert
            SetForegroundWindow(K)
        End If
    End If
    Return False
End If
AppTitle = X2
'TCP-LISTENER-PORTANSCHLÜSSE:
exid = "PortNr"
X2 = SearchIniString(LINE_IniFile, "Settings", exid, "")
If X2 = "" Then
    X1 = Using1S(lg(20), LINE_IniFile) & vbCrLf
    X1 &= Using2S(lg(21), exid, "Settings")
    MsgBoxDbg(X1, vbExclamation, "")
    Return False
End If
xPortNr = valI(X2)
' Ports below 1024 or above 32000 are rejected.
If (xPortNr < 1024) Or (xPortNr > 32000) Then
    X1 = Using1S(lg(20), LINE_IniFile) & vbCrLf
    X1 &= Using2S(lg(22), exid, X2)
    MsgBoxDbg(X1, vbExclamation, "")
    Return False
End If
exid = "IPAddress"
PServIP = SearchIniString(LINE_IniFile, "Settings", exid, "")

PServEventFile = AppDir & Using1I("psrv-ev#.dat", xLineNr)
PServEvCntFile = AppDir & Using1I("psrv-ev#.cnt", xLineNr)
PSrvRtfFile = AppDir & Using1I("els5psrv#.rtf", xLineNr)
CaptPSrvExeFile = "capt5psrv.exe"
PServTcpLogFile = ""
PServUdpLogFile = ""
X2 = SearchIniString(PSRV_IniFile, "Settings", "AcceptCancelTimer", "120")
nx = valI(X2)
' Clamped to 30..300 with default 120. Worked example: a stored value of 10 becomes 30, and 500
' becomes 300.
If nx < 30 Then
    nx = 30
ElseIf nx > 300 Then
    nx = 300
End If
AcceptCancelTimer = nx

X2 = SearchIniString(LINE_IniFile, "Settings", "WriteLogFile", "0")              'logfile einschalten
' Logging is off only when WriteLogFile is exactly "0"; the default "0" therefore disables it.
DisableLogFile = (X2 = "0")

IsMultiLine = (xLineNr > 1)
If Not IsMultiLine Then         'ANLAGE == 1, prüfen anlage#1 im multilinemodus 1/2/etc.
    X2 = SearchIniString(LINE_IniFile, "Settings", "MultiLine", "0")
    IsMultiLine = (X2 = "1")
End If       'ANLAGE == 1

' Only DisableService = "1" skips CheckMyService; any other value requires it to succeed.
X2 = SearchIniString(ELS5_Inifile, "Settings", "DisableService", "0")      'deaktivieren des services möglich
If X2 <> "1" Then
    If Not CheckMyService(CommandLine) Then
        Return False
    End If
End If

If StartMinimized Then                        'mit ausgabe, nur im anstartfall
    ' The stored window state 1 (minimized) is later read under this AppTitle.
    SaveSetting(AppTitle, "Settings", "pservtcpF_WindowState", CStr(1))
End If      'plus startminimized

Return True
End Function

'================
'FORM-SETTINGS SAVEN & LOADEN
'================
Public Sub SaveFormSettings(ByVal f As Form)
    Dim winstate As Integer
    Dim Key As String

    ' Only a normal-state form (0) saves its bounds, so a minimized or maximized form never
    ' overwrites the stored size.
    winstate = CInt(f.WindowState)
    If (winstate = 0) Then          'normalstate, wenn minimized (1), withstate und höhe, breite nicht speichern
        Key = f.Name & "_LeftP"
        SaveSetting(AppTitle, "Settings", Key, CStr(f.Left))
        Key = f.Name & "_TopP"
        SaveSetting(AppTitle, "Settings", Key, CStr(f.Top))
        Key = f.Name & "_WidthP"
        SaveSetting(AppTitle, "Settings", Key, CStr(f.Width))
        Key = f.Name & "_HeightP"
        SaveSetting(AppTitle, "Settings", Key, CStr(f.Height))
    End If
End Sub

''' <summary>
''' Restores saved bounds, using the form's current values when none are stored. Each value is
''' limited to at least 50 and kept 50 pixels inside the screen working area.
''' </summary>
Public Sub LoadFormSettings(ByVal f As Form)
Dim fItem As String
Dim L As Integer, T As Integer, W As Integer, H As Integer
Dim ScreenArea As Drawing.Rectangle

ScreenArea = My.Computer.Screen.WorkingArea


fItem = f.Name & "_HeightP"
H = valI(GetSetting(AppTitle, "Settings", fItem, CStr(f.Height)))        'load curr size on a first time
H = MaxI(H, 50)             'min 50 pixels accepted
' Worked example: working area height 1040 and stored height 2000 give H = 990; a stored top of 10
' becomes 50 and then MinI(50, 1040 - 990 - 50) = 0.
H = MinI(H, ScreenArea.Height - 50)

fItem = f.Name & "_WidthP"
W = valI(GetSetting(AppTitle, "Settings", fItem, CStr(f.Width)))        'load curr size on a first time
W = MaxI(W, 50)             'min 50 pixels accepted
W = MinI(W, ScreenArea.Width - 50)

fItem = f.Name & "_LeftP"
L = valI(GetSetting(AppTitle, "Settings", fItem, CStr(f.Left)))        'load curr l/t on a first time
L = MaxI(L, 50)             'min 50 pixels accepted
L = MinI(L, ScreenArea.Width - W - 50)

fItem = f.Name & "_TopP"
T = valI(GetSetting(AppTitle, "Settings", fItem, CStr(f.Top)))        'load curr l/t on a first time
T = MaxI(T, 50)             'min 50 pixels accepted
T = MinI(T, ScreenArea.Height - H - 50)

' Only sizable forms take the stored width and height; other forms get only the position.
If f.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable Then
    f.SetBounds(L, T, W, H)
Else        'nur position
    f.SetBounds(L, T, 0, 0, System.Windows.Forms.BoundsSpecified.Location)      'l/t settinng. w/h not accepted
End If
End Sub
End Module
