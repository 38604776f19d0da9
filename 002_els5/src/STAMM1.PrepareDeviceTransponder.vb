' Loads the active individual keys that one device may accept from the database and writes them
' into per-device key buffers at ArrayIndex, then returns in found how many send blocks those keys
' fill. The device type picks the row limit, the SQL filters (blocked flag, transponder types,
' validity window), the field set and the target buffers. Mifare devices outside IsPdaProg go to
' this module's Set_DevKeyCntBuf, Set_KeyBuf_EXT and Set_KeyBuf; every other case goes to the
' same-named dalvobex routines. Any failed database step jumps to nextprevious, which returns
' False with found left at 0.
Option Strict Off
Option Explicit On

Imports System.ServiceProcess
Imports Microsoft.Win32

Partial Module STAMM1
    'Sendet aktive Geraete-Indiv.schlüssel zum DOM-Com. ins Sdata-Array
    '   ArrayIndex -> zugehöriger Indexpos. i. StammNr-Array
    '   StammNr oder 0
    '   gefundene Anz.
    Public Function Prepare_DeviceTransponder(ByVal IsPdaProg As Boolean, ByVal ArrayIndex As Integer, ByVal DeviceNr As Integer, ByVal StammNr As Integer, ByRef found As Integer) As Boolean
        Dim lError As Boolean, lError2 As Boolean

        Dim k As Integer, i As Integer, j As Integer, sktyp As Integer, fldcount As Integer, trsTyp As Integer
        Dim skTypByte As Byte

        Dim Buffer(,) As String
        Dim SWhere As String, SFields As String, Sorder As String

        Dim LgWert As String
        Dim iGeraetetyp As String, iGeraetetyp2 As String, rowcount2 As Boolean
        Dim mifare_device As Boolean, Item1ok As Boolean
        Dim DeviceDesc As String = ""
        ' These defaults make every early jump to nextprevious report failure with no keys found.
        Prepare_DeviceTransponder = False
        found = 0

        SFields = "count(*)"
        SWhere = DATABASE.WhereDeviceNr(DeviceNr)

        ' With StammNr 0, all rights of the device are counted to size the buffer. With a StammNr,
        ' only one row is expected and the StammNr filter stays in SWhere for every later query.
        If StammNr = 0 Then 'complete part to find schlafmodustype und iGeraetetyp and maxdatensaetze
            k = Get_Result("quadalin.Device_Rechte as A", SFields, SWhere, lError)
            If lError Then GoTo nextprevious
            ' Raised to at least 1 so the buffer below always gets a row dimension.
            k = MaxI(k, 1)
        Else
            k = 1
            SWhere = SWhere & " and A.StammNr=" & CStr(StammNr)
        End If
        ' iGeraetetyp drives the row limit and the SQL filters. iGeraetetyp2 drives the mifare
        ' check, the field set, the key serial format and sktyp.
        iGeraetetyp = Get_DeviceTyp(DeviceNr, lError)
        If lError Then GoTo nextprevious

        Dim DeviceDescMifare As String
        ' For type "42" the effective type is read from the device's other data. If that read
        ' fails, the function aborts.
        If iGeraetetyp = "42" Then
            '-----------Get Mifare-DeviceType-----------
            iGeraetetyp2 = ""

            If DATABASE.Get_DeviceOtherData(DeviceNr, 300, "DeviceTyp", iGeraetetyp2, "") Then
                GoTo no_sondercode
            Else : GoTo nextprevious
            End If
        End If
        ' For all other types the effective type is the stored type itself.
        iGeraetetyp2 = iGeraetetyp
no_sondercode:
        mifare_device = IsMifareDevice(iGeraetetyp2, True)

        Dim MaxTRANSPONDER_A As Integer = -1

        ' In indexed or intelligent mode these types are recounted without rows whose ST_S2 is
        ' set, and get a fixed limit. Types "40" and "42" match no action here, so their limit is
        ' still read from Get_MaxTransponder_Device below.
        If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then
            Select Case iGeraetetyp
                Case "40", "42"

                Case "21", "22", "26", "28", "29", "36", "3F", "41", TTYP_MIFARE_D, "48", "49", "4B", "4D", "4F"
                    SWhere = SWhere & " and (A.ST_S2 is null)"
                    k = Get_Result("quadalin.VDevice_Rechte as A", SFields, SWhere, lError)
                    If lError Then GoTo nextprevious
                    k = MaxI(k, 1)
                    If iGeraetetyp = "3F" Then
                        MaxTRANSPONDER_A = MAX_CARDREAD_ITEMS
                    Else
                        MaxTRANSPONDER_A = 300
                    End If
                Case Else
            End Select
        End If
        If MaxTRANSPONDER_A = -1 Then '- sicherer
            '-----------Get max. Anz d. Indiv.-Schlüssel-----------
            MaxTRANSPONDER_A = Get_MaxTransponder_Device(DeviceNr, trsTyp, lError)
            If lError Then GoTo nextprevious
        End If
        ' When there are more rows than the device holds, the user is warned and k is capped.
        ' Because k is also passed as the row limit to ReadXRowsXFields, surplus rows are not
        ' loaded.
        If k > MaxTRANSPONDER_A Then
            DeviceDesc = Get_DeviceDesc(DeviceNr, lError)
            If lError Then GoTo nextprevious
            DeviceDescMifare = Format2(CStr(DeviceNr), DeviceDesc)
            MsgBoxDbg(using1S(LG(577), DeviceDescMifare) & vbNewLine & vbNewLine & using1I(LG(392), MaxTRANSPONDER_A) _
                                 & vbNewLine & using1I(LG(393), k) & vbNewLine & vbNewLine & LG(389) & vbNewLine & LG(390) _
                                 & vbNewLine & vbNewLine & using1I(LG(1016), MaxTRANSPONDER_A), vbExclamation, "")
            k = MaxI(MaxTRANSPONDER_A, 1)
        End If
        ' Only a warning: unlike the device limit above, exceeding MAX_PERSON does not reduce k.
        If k > MAX_PERSON Then
            LgWert = LG(14) & vbNewLine
            LgWert = LgWert & using2S(LG(578), CStr(k), Get_LeserName50(DeviceNr)) & vbNewLine
            LgWert = LgWert & using1I(LG(16), MAX_PERSON)
            MsgBoxDbg(LgWert, vbExclamation, "")
        End If
        '--------------------------------------------------------
        If iGeraetetyp = "2E" OrElse iGeraetetyp = "2F" Then
            ' For "2E" and "2F" in indexed or intelligent mode, rows of transponder type "0C" are
            ' kept only when the person's ExtensionParticipation is 1. All other types only drop
            ' blocked rows.
            If PRO_TRSMODE_INDIZIERT Or PRO_TRSMODE_INTELLIGENT Then SWhere = SWhere & " and A.gesperrt=0 and (A.TransponderTyp <> '0C' or 1 = (select b.ExtensionParticipation from quadalin.stamms as B where b.stammnr = a.stammnr))" Else SWhere = SWhere & " and A.gesperrt=0"
        Else
            SWhere = SWhere & " and A.gesperrt=0"
        End If

        ' Each device type accepts a list of transponder types, built with AddHk and AddByComma1
        ' and substituted for "#" by using1S.
        Select Case iGeraetetyp
            Case "15"
                LgWert = AddHk("00") 'Users
                LgWert = AddByComma1(LgWert, AddHk("01")) 'Techn.
                SWhere = SWhere & using1S(" and A.TransponderTyp in (#)", LgWert)
            Case "21", "22"
                LgWert = AddHk("00") 'Users
                LgWert = AddByComma1(LgWert, AddHk("01")) 'Techn.
                LgWert = AddByComma1(LgWert, AddHk(TTYP_HITAG_S))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_EM_1))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_EM_2))
                SWhere = SWhere & using1S(" and A.TransponderTyp in (#)", LgWert)
            Case "32"
                LgWert = AddHk("00") 'Users
                LgWert = AddByComma1(LgWert, AddHk("01")) 'Techn.
                LgWert = AddByComma1(LgWert, AddHk(TTYP_HITAG_S))
                SWhere = SWhere & using1S(" and A.TransponderTyp in (#)", LgWert)
            Case "34"
                LgWert = AddHk("00") 'Users
                LgWert = AddByComma1(LgWert, AddHk("01")) 'Techn.
                LgWert = AddByComma1(LgWert, AddHk("02")) 'Backups
                LgWert = AddByComma1(LgWert, AddHk("03"))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_HITAG_S))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_EM_1))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_EM_2))
                SWhere = SWhere & using1S(" and A.TransponderTyp in (#)", LgWert)
            Case "26", "2E", "2F", "36", "3E", "3F"
                LgWert = AddHk("00") 'Users
                LgWert = AddByComma1(LgWert, AddHk("01")) 'Techn.
                LgWert = AddByComma1(LgWert, AddHk(TTYP_HITAG_S))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_EM_1))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_EM_2))
                SWhere = SWhere & using1S(" and A.TransponderTyp in (#)", LgWert)
            Case "42", TTYP_MIFARE_D, "48", "28", "29"
                LgWert = AddHk("00") 'Users
                LgWert = AddByComma1(LgWert, AddHk("01")) 'Techn.
                LgWert = AddByComma1(LgWert, AddHk(TTYP_HITAG_S))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_EM_1))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_EM_2))
                SWhere = SWhere & using1S(" and A.TransponderTyp in (#)", LgWert)
            Case "40", "41", "49", "4B", "4D", "4F"
                LgWert = AddHk("00") 'Users
                LgWert = AddByComma1(LgWert, AddHk("01")) 'Techn.
                ' Types "02" and "03" are added for this group only when XXX_PRO_SELTAVAN is set.
                If XXX_PRO_SELTAVAN Then
                    LgWert = AddByComma1(LgWert, AddHk("02")) 'Backups
                    LgWert = AddByComma1(LgWert, AddHk("03"))
                End If
                LgWert = AddByComma1(LgWert, AddHk(TTYP_HITAG_S))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_EM_1))
                LgWert = AddByComma1(LgWert, AddHk(TTYP_EM_2))
                SWhere = SWhere & using1S(" and A.TransponderTyp in (#)", LgWert)
            Case Else
                If mifare_device Then
                    SWhere = SWhere & using2S(" and A.TransponderTyp in ('#','#')", TTYP_MIFARE_C, TTYP_MIFARE_D)
                ElseIf iGeraetetyp = "16" Then
                    SWhere = SWhere & using1S(" and A.TransponderTyp in ('#')", TTYP_BUTLER)
                ElseIf iGeraetetyp = "18" Or iGeraetetyp = "3C" Then                                  'zmatic in 18
                    SWhere = SWhere & using2S(" and A.TransponderTyp in ('#','#')", "02", "03") 'Backups
                    SWhere = SWhere & using1S(" and left(A.TransponderSNr,4) = '#'", PTG_CUSTOM_DATA)                   'zmatic in 18
                ElseIf iGeraetetyp = "14" Then
                    LgWert = AddHk("00") 'Users
                    LgWert = AddByComma1(LgWert, AddHk("01")) 'Techn.
                    SWhere = SWhere & using1S(" and A.TransponderTyp in (#)", LgWert)
                Else
                    LgWert = AddHk("00") 'Users
                    LgWert = AddByComma1(LgWert, AddHk("01")) 'Techn.
                    LgWert = AddByComma1(LgWert, AddHk("02")) 'Backups
                    LgWert = AddByComma1(LgWert, AddHk("03"))
                    SWhere = SWhere & using1S(" and A.TransponderTyp in (#)", LgWert)
                End If

                '###################################################
                '#### ab 3.20 bis.. auch die, die nicht mt mehr gültig sind.
                If Not mifare_device Then
                    ' The validity window is filtered in SQL only for non-mifare types that reach
                    ' Case Else. Types with their own Case get no date filter here and carry
                    ' Gueltig_von and Gueltig_bis in the extended fields instead.
                    SWhere = SWhere & " and A.Gueltig_von < now(*)"
                    SWhere = SWhere & " and A.Gueltig_bis > now(*)"
                End If
        End Select

        ' rowcount2 chooses the eight-field read that carries validity dates, ST_S1, sBytes and
        ' ST_I1. All other non-mifare devices outside IsPdaProg get only type, serial and time
        ' zone.
        Select Case iGeraetetyp2
            Case "15", "16", "21", "22", "32", "34", "36", "3E", "3F", "40", "41", TTYP_MIFARE_D, "49", "4B", "4D", "4F"
                rowcount2 = True ' brauche andere Wertigkeit, vorgabe auch true
            Case Else
                rowcount2 = mifare_device
        End Select

        If IsPdaProg Or rowcount2 Then
            SFields = "A.Transpondertyp,A.TransponderSNr,A.ZeitzonenNr,A.ST_S1,A.Gueltig_von,A.Gueltig_bis,A.sBytes,A.ST_I1"
            fldcount = 8
        Else
            SFields = "A.Transpondertyp,A.TransponderSNr,A.ZeitzonenNr"
            fldcount = 3
        End If

        Sorder = "order by A.TransponderTyp, A.TransponderSNr"

        ' Rows and columns are used from index 1, matching the loop below; index 0 stays empty.
        ReDim Buffer(k, fldcount)
        If Not ReadXRowsXFields("quadalin.VDevice_Rechte as A", SFields, SWhere, Sorder, fldcount, k, Buffer, 100, i, lError2, 0, 0) Then
            Buffer = Nothing
            GoTo nextprevious
        End If

        ' i holds the number of rows actually read and becomes the key count. With no rows, no
        ' buffer is touched and found ends up 0.
        If i > 0 Then
            If mifare_device AndAlso Not IsPdaProg Then
                ' The key count is set before any key entry. Mifare devices outside PdaProg use
                ' this module's buffers; all others use dalvobex.
                Set_DevKeyCntBuf(ArrayIndex, i)
            Else
                dalvobex.Set_DevKeyCntBuf(ArrayIndex, i)
            End If
            For j = 1 To i

                ' Column 3 is the time zone number, sent as the key's third byte. For type "14",
                ' 32 is remapped to 128.
                skTypByte = valB(Buffer(j, 3))

                If iGeraetetyp = "14" Then 'Schalterkontakte
                    If skTypByte = 32 Then skTypByte = 128
                ElseIf IsPdaProg Or rowcount2 Then
                    Dim f1, f2 As Double
                    f1 = ShortDateTimeDbToDouble(Buffer(j, 5))
                    f2 = ShortDateTimeDbToDouble(Buffer(j, 6))

                    ' For type "15", a user row ("00") keeps ST_S1 only when it is "0" or
                    ' N_TTYP_UNDEFINIERT. A technician row ("01") is always set to
                    ' N_TTYP_UNDEFINIERT. Through the mapping below, user keys end with tType 0 or
                    ' undefined and technician keys with undefined.
                    If iGeraetetyp = "15" Then '3D->nur Tech-Transp. zulassen
                        Select Case Buffer(j, 1)
                            Case "00"
                                Select Case Buffer(j, 4)
                                    Case "0", CStr(N_TTYP_UNDEFINIERT)
                                    Case Else
                                        Buffer(j, 4) = CStr(N_TTYP_UNDEFINIERT) 'ungültig
                                End Select
                            Case "01"
                                If Not Buffer(j, 4) = CStr(N_TTYP_UNDEFINIERT) Then
                                    Buffer(j, 4) = CStr(N_TTYP_UNDEFINIERT) 'ungültig
                                End If
                        End Select
                    End If

                    ' For these types sBytes is forced to "0", so i0 below becomes 0 for every
                    ' key.
                    If iGeraetetyp2 = "32" OrElse iGeraetetyp2 = "34" OrElse iGeraetetyp2 = "36" OrElse iGeraetetyp2 = "3E" OrElse iGeraetetyp2 = "3F" Then 'bei 32er immer aktiv
                        Buffer(j, 7) = "0"
                    End If
                    If DATABASE.USE_FBSQL Then
                        Dim FbTrsNr As String
                        ' ST_I1 is rendered as eight hex digits. When it starts with "81", its
                        ' second digit is cleared before it is stored back, e.g. "81000005"
                        ' becomes "80000005".
                        FbTrsNr = hex0(valI(Buffer(j, 8), False), 8)
                        If Left(FbTrsNr, 2) = "81" Then
                            Mid(FbTrsNr, 2, 1) = "0"
                            Buffer(j, 8) = CStr(valHexStrI(FbTrsNr))
                        End If
                    End If

                    Dim tType As Byte
                    ' Mifare devices pass ST_S1 through as a byte. Other devices accept only "0"
                    ' or "1" and map anything else to N_TTYP_UNDEFINIERT.
                    If mifare_device Then
                        tType = valB(Buffer(j, 4)) '  is einzig interessante -> bei mifa in byte eintragen
                    Else
                        Select Case Buffer(j, 4)
                            Case "0"
                                tType = 0
                            Case "1"
                                tType = 1
                            Case Else
                                tType = N_TTYP_UNDEFINIERT 'ungültig
                        End Select

                    End If
                    Dim i0, txzone As Integer
                    ' i0 is parsed as hex from sBytes; txzone is the possibly adjusted ST_I1
                    ' value.
                    i0 = valHexStrI(Buffer(j, 7))
                    txzone = valI(Buffer(j, 8), False)

                    If mifare_device AndAlso Not IsPdaProg Then
                        Set_KeyBuf_EXT(ArrayIndex, j, tType, f1, f2, i0, txzone)
                    Else
                        dalvobex.Set_KeyBuf_OEM(ArrayIndex, j, tType, f1, f2, i0, txzone)
                    End If
                End If

                Dim i1, i2 As Byte
                i1 = valHexStrB(Buffer(j, 1))
                i2 = valB(CStr(skTypByte))

                If mifare_device AndAlso Not IsPdaProg Then
                    ' Item1ok is set for these types, and nothing in this function resets it to
                    ' False.
                    If iGeraetetyp2 = "26" _
                                OrElse iGeraetetyp2 = "2E" _
                                OrElse iGeraetetyp2 = "2F" _
                                OrElse iGeraetetyp2 = "48" _
                                OrElse iGeraetetyp2 = "28" _
                                OrElse iGeraetetyp2 = "29" Then
                        Item1ok = True
                    End If

                    Dim SNRVAlForSetKeybufm As String
                    If Item1ok Then
                        ' Six zeros appended to the hex serial shift it left by six hex digits,
                        ' e.g. "1A2B" becomes 0x1A2B000000, which is why a Long is needed here.
                        SNRVAlForSetKeybufm = Buffer(j, 2) & StringS("0", 6) 'xxxxxxxxxxxxxxx00
                    Else
                        SNRVAlForSetKeybufm = Buffer(j, 2)
                    End If
                    Dim XLongLong As Long = valHexStrL(SNRVAlForSetKeybufm)
                    Set_KeyBuf(ArrayIndex, j, i1, XLongLong, i2)
                Else
                    ' The non-mifare path parses the serial into an Integer instead of a Long.
                    Dim SNRVAlForSetKeyBufd As Integer = valHexStrI(Buffer(j, 2))
                    dalvobex.Set_KeyBuf(ArrayIndex, j, i1, SNRVAlForSetKeyBufd, i2)
                End If
            Next j
        End If
        Buffer = Nothing

        'SORRY: Hier steht praktisch "Welche gerät werden auf TresnpondeSend Triggern" 20xxx steht für nie daten senden.
        If IsPdaProg Then
            ' sktyp is the number of keys per send block and is used as the divisor for found.
            sktyp = 20 '-> PdaProg kein TransponderDatensenden ausfahren
        Else
            Select Case iGeraetetyp2
                Case "15" 'ACCESS Transponder Send
                    sktyp = 5
                Case "16" 'BUTLER Send
                    sktyp = N_TTYP_BUTLER '< 16 = NO SEND
                Case "18" 'ZMM_Kinderschloss Send
                    sktyp = N_TTYP_BUTLER '= 18 = NO SEND
                Case "21", "22" 'ZEMcontrol Transponder Send
                    sktyp = 5
                Case "32", "34", "36", "3E", "3F" 'blueControl Transponder Send
                    sktyp = 5
                Case "3C"
                    sktyp = 20
                Case "40", "41", TTYP_MIFARE_D, "49", "4B", "4D", "4F" 'AOC99 Transponder Send
                    sktyp = 5
                Case Else
                    If mifare_device Then
                        sktyp = N_TTYP_BUTLER
                    Else
                        sktyp = N_TTYP_BUTLER
                    End If
            End Select
        End If

        ' Ceiling division: i 12 with sktyp 5 gives 12 \ 5 = 2, and since 12 Mod 5 is 2, the
        ' comparison is True. CInt(True) is -1, so Math.Abs turns it into 1, giving found 3.
        found = ((i \ sktyp) + Math.Abs(CInt((i Mod sktyp) <> 0)))

        ' Reached only when every query succeeded. All error jumps skip this line and keep the
        ' False set at the start.
        Prepare_DeviceTransponder = True
nextprevious:
        Exit Function


    End Function 'Prepare_DeviceTransponder


End Module
