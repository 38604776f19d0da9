' Loads the device list from an encrypted random-access file into the global xDevice array and
' reports the outcome in the main form's status bar and log box. Each fixed-length record holds
' encrypted byte fields, and each field is decrypted in place with the key from AES128. Every
' field except the four key fields must start with its expected marker byte before it is parsed
' into a DeviceType. Only devices whose type is "2F" are stored, from index 1 on, and
' ITTDeviceCount counts them. A record whose first field decrypts to all zeros ends the scan; a
' file with no such record counts as an error. Any failed check shows a message and leaves through
' L_myexit with the result False.
Option Strict Off
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports Microsoft.Win32

Module STRICT_OFF

    '==============================================================
    Public Function CheckPSrvFileDat() As Boolean
        '\bin
        Dim tbuffer As String
        Dim tMsgText As String
        Dim xAESKey As String
        Dim zSNr As String
        Dim ergtb As String
        Dim ergtfarbe As Color
        Dim vAktAkt As String
        Dim hkAchtung As String
        Dim AkCount As Integer
        '- - - - -
        Dim j1 As Integer
        Dim k1 As Integer
        Dim nAkAk As Integer
        Dim zahl As Integer
        Dim xDev As DeviceType
        '- - - - -
        Dim hp19 As Integer
        Dim mfp19 As String
        Dim rec19 As PSrvFileType
        Dim ak18 As AES128
        Dim nSrec19 As Long
        Dim re19 As Integer

        '\stb,rtb
        Dim AtomStr As String
        Dim atom As Short
        '----------------------------------------------------------------

        On Error GoTo ERR_CheckPSrvFileDat

        ' rec19 is initialized before Len(rec19) is used as the record length for FileOpen and for
        ' the size checks.
        rec19 = New PSrvFileType
        rec19.Initialize()

        belbezaF.AddToRtb2(lg(43) & " ...", Color.Blue, False)

        ' The list is reset to index 0 and 1 with a count of 0, so an empty file reports no
        ' devices rather than the ones from an earlier call.
        ReDim xDevice(1)
        xDevice(0).Initialize()
        xDevice(1).Initialize()
        ITTDeviceCount = 0

        hkAchtung = "<!>"
        CheckPSrvFileDat = False

        mfp19 = AppDir & using1I("psrv-dx#.dat", xLineNr)

        hp19 = FreeFile()
        ' FreeFile supplies an unused file number. The file is opened read-only and shared, with
        ' Len(rec19) as the record length.
        FileOpen(hp19, mfp19, OpenMode.Random, OpenAccess.Read, OpenShare.Shared, Len(rec19))
        nSrec19 = LOF(hp19)
        ' For an empty file, AkCount and nAkAk are still 0, so the status line reports zero
        ' devices. The file is closed here because Return skips the cleanup at L_myexit.
        If nSrec19 = 0 Then
            '-------------------->
            tMsgText = using2I(lg(44), AkCount, nAkAk)
            belbezaF.stb1.Items.Item(0).Text = tMsgText
            belbezaF.AddToRtb2("  " & tMsgText, Color.DarkGreen, False)
            FileClose(hp19)
            Return True
        End If
        ' The length must be an exact multiple of the record size. For example, with a 160-byte
        ' record a 330-byte file leaves 10 over and is rejected.
        If (nSrec19 Mod Len(rec19)) <> 0 Then
            tMsgText = using2S("FileLen-Error (# Bytes) in file #.", CStr(nSrec19), mfp19)
            MsgBoxDbg(tMsgText, MsgBoxStyle.Exclamation)
            GoTo L_myexit
        End If

        ak18 = New AES128
        xAESKey = ak18.ELS2Key
        ' After the check above, this division is exact. ReDim gives slots 0 to zahl, which is
        ' room for one device per record with slot 0 unused.
        zahl = nSrec19 \ Len(rec19)
        ReDim xDevice(zahl)
        xDevice(0).Initialize()
        '---------------------------------------
        xDev = New DeviceType
        If ITTDeviceCount > 0 Then
            For j1 = 1 To ITTDeviceCount
                xDevice(j1).Initialize()
            Next j1
        End If
        ' From here the counter advances only for stored "2F" devices.
        ITTDeviceCount = 0
        '---------------------------------------
        For re19 = 1 To zahl 'satzprozess
            ' xDev is reused and cleared at the start of each record, so no field carries over
            ' from the previous record.
            xDev.Initialize()
            FileGet(hp19, rec19, re19)
            ' Decrypt4 works on the array in place, and the bytes are read straight back from it.
            ' Each of the 16 bytes becomes two characters, so the Mid$ positions below are
            ' character offsets: byte 0 is at 1-2, byte 1 at 3-4, and bytes 2 to 5 at 5-12.
            ak18.Decrypt4(rec19.tf1_TypSNrAk, xAESKey, 10)
            zSNr = ""
            For j1 = 0 To 15
                zSNr = zSNr & hex0(rec19.tf1_TypSNrAk(j1), 2)
            Next j1
            ' Exit For leaves re19 at or below zahl; the end-of-file check after the loop depends
            ' on that.
            If zSNr = StringS("0", 32) Then Exit For '16 x "00"
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If Mid$(zSNr, 1, 2) <> "01" Then
                tMsgText = using1S("AES-Decrypt-Error-1 in file: #.!", mfp19)
                MsgBoxDbg(tMsgText, MsgBoxStyle.Exclamation)
                GoTo L_myexit
            End If
            xDev.DeviceTyp = Mid$(zSNr, 3, 2)
            xDev.DeviceSNr = Mid$(zSNr, 5, 8)
            xDev.AkStatus = (Mid$(zSNr, 13, 2) = "01")
            xDev.IsHTDevice = (Mid$(zSNr, 15, 2) = "01")
            xDev.IsMF5Device = (Mid$(zSNr, 15, 2) = "05")
            xDev.IsMF7Device = (Mid$(zSNr, 15, 2) = "07")
            ' AkCount counts records of all three kinds whatever their type, not only stored ones,
            ' and nAkAk counts those that are also active. For example, three type-05 records of
            ' which two are active give AkCount 3 and nAkAk 2.
            If xDev.IsHTDevice OrElse xDev.IsMF5Device OrElse xDev.IsMF7Device Then
                AkCount += 1
                If xDev.AkStatus Then nAkAk += 1
                If xDev.IsMF5Device OrElse xDev.IsMF7Device Then
                    If xDev.IsMF5Device Then
                        xDev.ACM_RFNM_SNr = Mid$(zSNr, 17, 8)
                    End If
                End If
            End If
            ' This global is overwritten for each record, so after the loop it holds the value
            ' from the last record processed.
            ANLAGEN_NR = valI(Mid$(zSNr, 25, 8))
            '.......................................................
            ak18.Decrypt4(rec19.tf2_IPAddr, xAESKey, 10)
            ' Byte 0 of the address field must be 2. The text runs from byte 1 up to the first
            ' zero byte, for at most 15 characters.
            If rec19.tf2_IPAddr(0) <> 2 Then
                tMsgText = using1S("AES-Decrypt-Error-2 in file: #.!", mfp19)
                MsgBoxDbg(tMsgText, MsgBoxStyle.Exclamation)
                GoTo L_myexit
            End If
            'IP-Adresse
            tbuffer = ""
            For k1 = 1 To 15
                If rec19.tf2_IPAddr(k1) = 0 Then Exit For
                tbuffer = tbuffer & Chr(rec19.tf2_IPAddr(k1))
            Next k1
            ' This placeholder is later compared by value to flag devices that are active but have
            ' no address.
            If tbuffer = "" Then tbuffer = "- - -. - - -. - - -. - - -"
            xDev.IPAddr = tbuffer
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ak18.Decrypt4(rec19.tf3_xdesc, xAESKey, 10)
            ak18.Decrypt4(rec19.tf4_xdesc, xAESKey, 10)
            ak18.Decrypt4(rec19.tf5_xdesc, xAESKey, 10)
            ak18.Decrypt4(rec19.tf6_xdesc, xAESKey, 10)
            ' All four description parts are decrypted before any marker is checked. Their texts
            ' are joined in order, up to 15 characters each and 60 in total.
            If rec19.tf3_xdesc(0) <> 3 Then
                tMsgText = using1S("AES-Decrypt-Error-3 in file: #.!", mfp19)
                MsgBoxDbg(tMsgText, MsgBoxStyle.Exclamation)
                GoTo L_myexit
            End If
            If rec19.tf4_xdesc(0) <> 4 Then
                tMsgText = using1S("AES-Decrypt-Error-4 in file: #.!", mfp19)
                MsgBoxDbg(tMsgText, MsgBoxStyle.Exclamation)
                GoTo L_myexit
            End If
            If rec19.tf5_xdesc(0) <> 5 Then
                tMsgText = using1S("AES-Decrypt-Error-5 in file: #.!", mfp19)
                MsgBoxDbg(tMsgText, MsgBoxStyle.Exclamation)
                GoTo L_myexit
            End If
            If rec19.tf6_xdesc(0) <> 6 Then
                tMsgText = using1S("AES-Decrypt-Error-6 in file: #.!", mfp19)
                MsgBoxDbg(tMsgText, MsgBoxStyle.Exclamation)
                GoTo L_myexit
            End If
            '......................
            tbuffer = ""
            For k1 = 1 To 15
                If rec19.tf3_xdesc(k1) = 0 Then Exit For
                tbuffer = tbuffer & Chr(rec19.tf3_xdesc(k1))
            Next k1
            For k1 = 1 To 15
                If rec19.tf4_xdesc(k1) = 0 Then Exit For
                tbuffer = tbuffer & Chr(rec19.tf4_xdesc(k1))
            Next k1
            For k1 = 1 To 15
                If rec19.tf5_xdesc(k1) = 0 Then Exit For
                tbuffer = tbuffer & Chr(rec19.tf5_xdesc(k1))
            Next k1
            For k1 = 1 To 15
                If rec19.tf6_xdesc(k1) = 0 Then Exit For
                tbuffer = tbuffer & Chr(rec19.tf6_xdesc(k1))
            Next k1
            xDev.DeviceDesc = tbuffer
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ak18.Decrypt4(rec19.tf7_AESKey, xAESKey, 10)
            tbuffer = ""
            For k1 = 0 To 15
                tbuffer = tbuffer & Chr(rec19.tf7_AESKey(k1))
            Next k1
            If tbuffer <> StringC(vbNullChar, 16) Then '16 x "00"
                If xDev.IsMF5Device OrElse xDev.IsMF7Device Then
                    xDev.ACM_RFNM_SharedKey64 = StringToHexAscii(tbuffer)
                Else
                    xDev.AESKey32 = tbuffer
                    If DO_DEBUGMODE Then
                        tbuffer = StringToHexAscii(tbuffer)
                    End If
                End If
            End If
            ak18.Decrypt4(rec19.tf8_AESKey, xAESKey, 10)
            tbuffer = ""
            For k1 = 0 To 15
                tbuffer = tbuffer & Chr(rec19.tf8_AESKey(k1))
            Next k1
            If tbuffer <> StringC(vbNullChar, 16) Then '16 x "00"
                If xDev.IsMF5Device OrElse xDev.IsMF7Device Then
                    ' The second half is appended only when the first half gave exactly 32
                    ' characters, which makes 64. Otherwise, or for devices that are not MF5 or
                    ' MF7, the shared key is cleared. A zero second field leaves a 32-character
                    ' first half as it is.
                    If xDev.ACM_RFNM_SharedKey64.Length = 32 Then
                        xDev.ACM_RFNM_SharedKey64 &= StringToHexAscii(tbuffer)
                    Else
                        xDev.ACM_RFNM_SharedKey64 = ""
                    End If
                Else
                    xDev.ACM_RFNM_SharedKey64 = ""
                End If
            End If
            ak18.Decrypt4(rec19.tf9_AESKey, xAESKey, 10)
            tbuffer = ""
            For k1 = 0 To 15
                tbuffer = tbuffer & Chr(rec19.tf9_AESKey(k1))
            Next k1
            If tbuffer <> StringC(vbNullChar, 16) Then '16 x "00"
                If xDev.IsMF5Device OrElse xDev.IsMF7Device Then
                    xDev.DEV_SharedKey64 = StringToHexAscii(tbuffer)
                Else
                    xDev.DEV_SharedKey64 = ""
                End If
            End If
            ak18.Decrypt4(rec19.tfA_AESKey, xAESKey, 10)
            tbuffer = ""
            For k1 = 0 To 15
                tbuffer = tbuffer & Chr(rec19.tfA_AESKey(k1))
            Next k1
            If tbuffer <> StringC(vbNullChar, 16) Then '16 x "00"
                If xDev.IsMF5Device OrElse xDev.IsMF7Device Then
                    ' The DEV key follows the same two-half rule, using fields 9 and A.
                    If xDev.DEV_SharedKey64.Length = 32 Then
                        xDev.DEV_SharedKey64 &= StringToHexAscii(tbuffer)
                    Else
                        xDev.DEV_SharedKey64 = ""
                    End If
                Else
                    xDev.DEV_SharedKey64 = ""
                End If
            End If
            ' Records of other types still add to the counts above but are not stored.
            If xDev.DeviceTyp = "2F" Then
                ITTDeviceCount += 1
                xDevice(ITTDeviceCount) = xDev
            End If
        Next re19 'satzprozess
        FileClose(hp19)
        hp19 = 0
        ' A loop that finishes without Exit For leaves re19 at zahl + 1. For example, 4 records
        ' with no all-zero one give re19 = 5. That is treated as an error even though xDevice is
        ' already filled.
        If re19 > zahl Then
            tMsgText = using1S("EOF-Sequence not found in file: #.!", mfp19)
            MsgBoxDbg(tMsgText, MsgBoxStyle.Exclamation)
            GoTo L_myexit
        End If
        '---------------------------------------
        ergtb = "ACM-ITT"
        tMsgText = using2I(lg(44), AkCount, nAkAk) & " - " & ergtb & ": " & CStr(ITTDeviceCount)
        belbezaF.stb1.Items.Item(0).Text = tMsgText
        belbezaF.AddToRtb2("  " & tMsgText, Color.DarkGreen, False)
        '\rtb
        '============================================================= Select item in listview
        For j1 = 1 To ITTDeviceCount
            If xDevice(j1).DeviceTyp = "2F" Then
                vAktAkt = xDevice(j1).IPAddr
                vAktAkt = vAktAkt & vbTab
                vAktAkt = vAktAkt & "<" & xDevice(j1).DeviceDesc & ">"
                If xDevice(j1).AkStatus Then
                    If xDevice(j1).IPAddr = "- - -. - - -. - - -. - - -" Then
                        ergtfarbe = Color.Red
                        vAktAkt = vAktAkt & " - " & hkAchtung
                    Else
                        ergtfarbe = Color.Black
                    End If
                Else
                    ergtfarbe = Color.Red
                    vAktAkt = vAktAkt & " - " & hkAchtung
                End If
                belbezaF.AddToRtb2("  " & vAktAkt, ergtfarbe, False)
            End If
        Next j1

        '\stb
        AtomStr = using1I16("CHECK_ISRV5_FILE_#", CShort(xLineNr)) & vbNullChar 'Global !!!
        atom = GlobalFindAtom(AtomStr)
        If atom <> 0 Then
            GlobalDeleteAtom(atom)
        End If


        ' This line is reached only after the terminator record was found and the list was shown.
        CheckPSrvFileDat = True

        '\myexit
L_myexit:

        ak18 = Nothing
        ' hp19 was set to 0 after the normal close, so this close runs only when a failure jumped
        ' here with the file still open.
        If hp19 <> 0 Then FileClose(hp19)

        Exit Function

        '---------------------------------------
        '	Fehlerabsprung

ERR_CheckPSrvFileDat:

        ' Runtime errors are reported with the file path. Resume then goes through the shared
        ' cleanup, so the file gets closed and the result stays False.
        Call Display_ErrMsg(Err.Number, Err.Description, "STRICT_OFF", "CheckPSrvFileDat", mfp19)

        Resume L_myexit

    End Function

End Module
