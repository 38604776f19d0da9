' Builds the payload for device commands. Build_BI_Command turns a one-character command code into
' a command byte, returned through BI_Cmd, and fills the shared buffer sendbufX from index 1 with
' sendbufXLen bytes. Most payloads are 4-byte records: a 16-bit address as low byte then high
' byte, one data byte, and a zero. IncrLoHi steps the address from one record to the next. The
' data comes from shared state filled elsewhere, such as Eprom_dBuf and Eprom_dLen, xKeyBuf,
' xFTagBuf and xZzoneBuf, so these must be set before the call and sendbufX read after it. Because
' of Option Compare Text, command letters match regardless of case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports skwcomm4.CommUnit
Imports sylevio.SockUnit
Imports dalvobex.dalbevioDef
Imports Microsoft.VisualBasic.Compatibility
Imports System.Diagnostics
Imports System.Math
Imports System.Net.Sockets
Imports System.Threading.Thread

Partial Public Class domcom


    Dim u As Stopwatch

  ''' <summary>
  ''' Treats lo and hi as one little-endian 16-bit counter and adds x to it one step at a time. It
  ''' carries into hi at 256 and wraps the pair to 0 after 65535; an x of zero or less leaves both
  ''' unchanged. Example: lo=250, hi=1, x=8 is 506+8=514, giving lo=2, hi=2.
  ''' </summary>
  Sub IncrLoHi(ByRef lo As Byte, ByRef hi As Byte, ByVal x As Integer)

    Dim num_lo As Integer
    Dim num_hi As Integer

    num_lo = lo
    num_hi = hi
    For i As Integer = 1 To x
      num_lo += 1
      If num_lo = 256 Then
        num_lo = 0
        num_hi += 1
        If num_hi = 256 Then
          num_hi = 0
        End If
      End If
    Next
    lo = num_lo
    hi = num_hi
  End Sub

  ''' <summary>
  ''' cmd selects the frame, and block and DeviceSNr mean different things per case. sendbufXLen is
  ''' a byte count, and zero means there is nothing to send.
  ''' </summary>
  Private Sub Build_BI_Command(ByVal cmd As String, ByVal DeviceSNr As Integer, ByVal block As Integer, ByRef BI_Cmd As Byte)
    Dim date1 As String
    Dim zeit As String
    Dim i As Integer
    Dim x As Integer
    Dim drv As Integer
    Dim y As Byte
    Dim z As Byte
    Dim jj As Byte
    Dim zz As Integer
    Dim da As Integer


    Dim j As Integer
    Dim lo As Byte
    Dim hi As Byte
    Dim vhh As Byte
    Dim vmm As Byte
    Dim bhh As Byte
    Dim bmm As Byte
    Dim zznr As Integer
    Dim key As Integer
    Dim kTyp As Integer

    ' &HFF remains the result for any path that assigns no command byte, such as "Q" or an unknown
    ' code.
    BI_Cmd = &HFF

    ' Clearing the whole buffer first lets cases write only their non-zero bytes; records whose
    ' data or padding bytes are never assigned, as in "N", "R" and "U", rely on these zeros.
    sendbufXLen = 0
    Array.Clear(sendbufX, 0, sendbufX.Length)

    Select Case cmd

      Case "0"
        BI_Cmd = &H15
        sendbufXLen = &H4

      Case "1"
        sendbufXLen = &H4
        ' block picks which test-mode-off command byte is returned; the payload is four zero
        ' bytes.
        If block = BI_CMD_TESTMODE_STG_OFF Then
          BI_Cmd = BI_CMD_TESTMODE_STG_OFF
        Else
          BI_Cmd = BI_CMD_TESTMODE_RDR_OFF
        End If

      Case "2"
        sendbufXLen = &H4
        ' block &H40 selects the fixed four-byte initialisation pattern; any other block sends the
        ' reader-on code twice, followed by two fixed bytes.
        If block = &H40 Then                                    ' STG- Initialisierung
          BI_Cmd = &H40
          sendbufX(1) = &HBA
          sendbufX(2) = &H24
          sendbufX(3) = &H4D
          sendbufX(4) = &H58
        Else
          BI_Cmd = BI_CMD_TESTMODE_RDR_ON
          sendbufX(1) = BI_CMD_TESTMODE_RDR_ON
          sendbufX(2) = BI_CMD_TESTMODE_RDR_ON
          sendbufX(3) = &HAB
          sendbufX(4) = &HCD
        End If

      Case "3"
        ' Two 4-byte groups whose first bytes are the block numbers 1 and 2, with all other bytes
        ' zero.
        BI_Cmd = BI_CMD_READ_IDG_PRODDATA
        sendbufXLen = &H8
        sendbufX(1) = &H1
        sendbufX(5) = &H2                                       ' idg prod data block 2

      Case "4"
        BI_Cmd = BI_CMD_WRITE_OBJECT_ID
        sendbufXLen = &H8
        ' Once Insert_BufArray has filled sendbuf from the EEPROM data, the lines below take
        ' elements 5, 4, 3 for the first group and 2, 1 for the second, reversing their order,
        ' with block leading each group.
        Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
        sendbufX(1) = block
        sendbufX(2) = sendbuf(6 - 1)
        sendbufX(3) = sendbuf(5 - 1)
        sendbufX(4) = sendbuf(4 - 1)
        Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
        sendbufX(5) = block
        sendbufX(6) = sendbuf(3 - 1)
        sendbufX(7) = sendbuf(2 - 1)

      Case "5"
        BI_Cmd = BI_CMD_WRITE_IDG_TYP
        sendbufXLen = &H4
        ' Byte 1 is the reader-on code, and bytes 2 and 3 both repeat sendbuf(1).
        Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
        sendbufX(1) = BI_CMD_TESTMODE_RDR_ON
        sendbufX(2) = sendbuf(1)
        sendbufX(3) = sendbuf(1)

      Case "6"
        BI_Cmd = BI_CMD_WRITE_IDG_PRODDATA
        sendbufXLen = &H8
        Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
        ' Group 1 (marker 1) carries sendbuf(1..3), and group 2 (marker 2 at index 5) carries
        ' sendbuf(4..5).
        sendbufX(1) = &H1
        sendbufX(2) = sendbuf(1)                                'Seriennummer (3 Byte)
        sendbufX(3) = sendbuf(2)
        sendbufX(4) = sendbuf(3)
        sendbufX(5) = &H2                                       ' idg prod data block 2
        sendbufX(6) = sendbuf(4)
        sendbufX(7) = sendbuf(5)

      Case "9"                                                  ' cmd=9, block=BI_aktualisieren*)
        ' Here block itself is returned as the command byte, and the EEPROM data goes straight
        ' into sendbufX with the length fixed at 4.
        BI_Cmd = block
        sendbufXLen = &H4

        Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbufX)

      Case "B"
        ' Builds one record per EEPROM data byte at consecutive addresses, starting from the
        ' address placed by Insert_EpromAdr2. Example: a start of lo=&HFE, hi=0 with three bytes
        ' gives records at &H00FE, &H00FF and &H0100, and sendbufXLen 12.
        BI_Cmd = &H9
        Insert_EpromAdr2(1, sendbuf)
        lo = sendbuf(1)
        hi = sendbuf(2)
        Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
        ' CByte limits the result to 255, so an Eprom_dLen above 63 raises an overflow exception
        ' instead of wrapping.
        sendbufXLen = CByte(Eprom_dLen * 4)
        i = 1
        For j = 1 To sendbufXLen Step 4
          sendbufX(j + 0) = lo
          sendbufX(j + 1) = hi
          sendbufX(j + 2) = sendbuf(i)
          sendbufX(j + 3) = 0
          i = i + 1
          IncrLoHi(lo, hi, 1)
        Next j

      Case "C"
        ' Uses the same address sequence as "B" with command &H8 and zero data; only Eprom_dLen is
        ' used, to set the record count.
        BI_Cmd = &H8
        Insert_EpromAdr2(1, sendbuf)
        lo = sendbuf(1)
        hi = sendbuf(2)
        sendbufXLen = Eprom_dLen * 4
        For j = 1 To sendbufXLen Step 4
          sendbufX(j + 0) = lo
          sendbufX(j + 1) = hi
          sendbufX(j + 2) = 0
          sendbufX(j + 3) = 0
          IncrLoHi(lo, hi, 1)
        Next j

      Case "D"
        ' Sends the current clock as seven records whose addresses count up from
        ' TYP_ACM3_READER_3D. Because the loop runs backwards from byte 28, the first address
        ' carries seconds and the last (base+6) carries the year. The data bytes are BCD because
        ' decimal digit pairs are parsed as hex.
        BI_Cmd = &H9
        zz = TYP_ACM3_READER_3D
        sendbufXLen = &H1C
        date1 = DateString
        zeit = TimeString
        For j = sendbufXLen To 1 Step -4
          sendbufX(j - 3) = zz
          sendbufX(j - 2) = &H0
          Select Case j
            Case sendbufXLen - 0
              ' TimeString is "HH:mm:ss", so 45 seconds becomes Val("&H45") = &H45, its BCD form.
              sendbufX(j - 1) = Val("&H" + Mid(zeit, 7, 2))    '     sec
            Case sendbufXLen - 4
              sendbufX(j - 1) = Val("&H" + Mid(zeit, 4, 2))    '     min
            Case sendbufXLen - &H8
              sendbufX(j - 1) = Val("&H" + Mid(zeit, 1, 2))    '     hour
            Case sendbufXLen - &HC
              ' Weekday with Sunday as the first day returns 1..7, so after subtracting 1, Sunday
              ' is sent as 0 and Saturday as 6.
              sendbufX(j - 1) = Weekday(Now, FirstDayOfWeek.Sunday) - 1   '     dow
            Case sendbufXLen - &H10
              ' DateString is "MM-dd-yyyy", so characters 4-5 hold the day, 1-2 the month, and
              ' 9-10 the last two digits of the year.
              sendbufX(j - 1) = Val("&H" + Mid(date1, 4, 2))   '     day
            Case sendbufXLen - &H14
              sendbufX(j - 1) = Val("&H" + Mid(date1, 1, 2))   '     month
            Case sendbufXLen - &H18
              sendbufX(j - 1) = Val("&H" + Mid(date1, 9, 2))   '     year
          End Select
          sendbufX(j - 0) = 0
          zz = zz + 1
        Next j


      Case "E"
        BI_Cmd = &H8
        ' Zeroes the same seven clock addresses as "D", in ascending order, using command &H8.
        zz = TYP_ACM3_READER_3D
        sendbufXLen = &H1C
        For j = 1 To sendbufXLen Step 4
          sendbufX(j + 0) = zz
          sendbufX(j + 1) = 0
          sendbufX(j + 2) = 0
          sendbufX(j + 3) = 0
          zz = zz + 1
        Next j

      Case "F", "G"
        BI_Cmd = &H9                                            '; IG-Block aktualisieren
        ' block is a 1-based page of up to drv=10 keys. The length is the number of keys left from
        ' that page, capped at 10, times 4. Example: with 23 keys, block 3 covers keys 21..23,
        ' giving 12 bytes, and the loop leaves at j=24.
        drv = 10
        sendbufXLen = (xDevKeyCntBuf(xdev) - (block - 1) * drv)
        If sendbufXLen > drv Then
          sendbufXLen = drv
        End If
        sendbufXLen = sendbufXLen * 4
        zz = 1
        For j = (block - 1) * drv + 1 To (block - 1) * drv + drv
          If j > xDevKeyCntBuf(xdev) Then GoTo GetOut_F
          ' Each key's address is its transponder number plus 768; values above 32767 are reported
          ' through RaiseError.
          key = xKeyBuf(xdev, j).tNum + 256 * 3               ' transponder #
          If key > 32767 Then
            RaiseError(100, "DALBEVIO.Build_BI_Command() - Overflow (0x" & Hex(key) & ") in command: '" & cmd & "'")
          End If
          lo = CByte(key Mod 256)
          hi = CByte(key \ 256)

          ' "G" sends the same addresses with a zero data byte. "F" puts the zone number times 8
          ' (kept to one byte) in the upper bits and a flag code 1..4 from sByte1 in the low bits,
          ' where &H80 takes priority over &H40 and then &H20. Example: zzone 5 with sByte1 &H40
          ' gives &H28 Or 3 = &H2B; zone 0 stays 0.
          If cmd = "G" Then
            zznr = 0
          Else
            zznr = xKeyBuf(xdev, j).zzone
            If zznr > 0 Then
              zznr = zznr * &H8 Mod 256
              If (xKeyBuf(xdev, j).sByte1 And &H80) = &H80 Then
                zznr = zznr Or &H2
              ElseIf (xKeyBuf(xdev, j).sByte1 And &H40) = &H40 Then
                zznr = zznr Or &H3
              ElseIf (xKeyBuf(xdev, j).sByte1 And &H20) = &H20 Then
                zznr = zznr Or &H4
              Else
                zznr = zznr Or &H1
              End If
            End If
          End If
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = zznr
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1

        Next j
GetOut_F:

      Case "H"
        ' A fixed four-byte payload sent with command &H18.
        BI_Cmd = &H18
        sendbufXLen = &H4
        sendbufX(1) = &H2A
        sendbufX(2) = &HDB
        sendbufX(3) = &HF7
        sendbufX(4) = &H58

      Case "I"
        BI_Cmd = &HA
        ' The first two data bytes form the current counter, and the next two form the preset,
        ' both little-endian.
        Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
        lo = sendbuf(1)
        hi = sendbuf(2)
        kTyp = 256 * hi + lo                                    ' rept-ctr
        z = sendbuf(3)
        y = sendbuf(4)
        key = 256 * y + z                                       ' rept-preset
        ' The shortcut applies only when block is positive; with block 0, records are built even
        ' when the counter equals the preset.
        If block > 0 Then
          If kTyp = key Then ' If No new data have been recorded...
            sendbufXLen = 0                                     ' ... DON'T READ THIS BO
            GoTo GetOut_I
          End If
        End If

        ' Builds up to ten records (40 bytes), each addressing the counter with &H80 added to its
        ' high byte. The counter steps by 8 and wraps to 0 on reaching 28000, and building stops
        ' after the record whose successor equals the preset. Example: counter 100 and preset 116
        ' give records at 100 and 108, with sendbufXLen 8.
        sendbufXLen = &H28
        i = 28000
        'Poolsize
        For j = 1 To sendbufXLen Step 4
          sendbufX(j + 0) = lo
          sendbufX(j + 1) = 128 + hi
          sendbufX(j + 2) = 0
          sendbufX(j + 3) = 0
          IncrLoHi(lo, hi, &H8)
          kTyp = 256 * hi + lo                                          ' rept-ctr
          If kTyp >= i Then
            kTyp = 0
            lo = 0
            hi = 0
          End If
          If kTyp = key Then                                            ' check rept-Pointer
            sendbufXLen = j + 3                                         ' nur bis zum letzten lesen
            GoTo GetOut_I
          End If
        Next j
GetOut_I:
      Case "K"
        BI_Cmd = &H9
        ' Sends 21 dates, each as three records (day, month, year) at consecutive addresses from
        ' &H260, for 252 bytes. Positions past xFTagCnt are filled with &HFF, and the text fields
        ' are parsed as hex, so "25" is sent as &H25.
        da = 21
        sendbufXLen = da * 3 * 4
        zz = 1
        key = &H260
        lo = CByte(key Mod 256)
        hi = CByte(key \ 256)
        For j = 1 To da
          If j <= xFTagCnt Then
            z = CByte(Val("&H" & xFTagBuf(j).xtag))
            y = CByte(Val("&H" & xFTagBuf(j).monat))
            jj = CByte(Val("&H" & xFTagBuf(j).jahr))
          Else
            z = &HFF
            y = &HFF
            jj = &HFF
          End If
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = z                                              ' txx
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1
          IncrLoHi(lo, hi, 1)
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = y                                              ' mxx
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1
          IncrLoHi(lo, hi, 1)
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = jj                                             ' jxxx
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1
          IncrLoHi(lo, hi, 1)
        Next j

      Case "L"
        BI_Cmd = &H9
        ' block is a 1-based index into xZzoneBuf, and that zone's zznr sets the base address
        ' (zznr-1)*84+60768. Example: zznr 1 gives 60768 (lo &H60, hi &HED), while zznr 31 gives
        ' 63288, the highest accepted.
        da = 84                                                         ' 7 Time Zones * 3 Periods * 4 Byte
        sendbufXLen = da * 4
        i = xZzoneBuf(block - 1).zznr
        key = (i - 1) * 84 + 60768
        If key > 63288 Then                                             ' increase of the datapool size
          RaiseError(100, "DALBEVIO.Build_BI_Command() - Overflow (0x" & Hex(key) & ") in command: '" & cmd & "'")
        End If
        lo = CByte(key Mod 256)
        hi = CByte(key \ 256)
        zz = 1
        ' Day 7 is written first and then days 1 to 6, so the day-7 intervals occupy the lowest 12
        ' addresses.
        z = 7
        For x = 1 To 3
          vhh = xZzoneBuf(block - 1).xtag(z).Intv(x).vonZeitHH
          vmm = xZzoneBuf(block - 1).xtag(z).Intv(x).vonZeitMM
          bhh = xZzoneBuf(block - 1).xtag(z).Intv(x).bisZeitHH
          bmm = xZzoneBuf(block - 1).xtag(z).Intv(x).bisZeitMM
          ' An interval that is all zero, or has an hour over 23 or a minute over 59, is sent as
          ' four &HFF bytes. Otherwise each value is rewritten as BCD, so 17 becomes &H17.
          If vhh = 0 And vmm = 0 And bhh = 0 And bmm = 0 Then
            vhh = &HFF
            vmm = &HFF
            bhh = &HFF
            bmm = &HFF
          Else
            If vhh > 23 Or vmm > 59 Or bhh > 23 Or bmm > 59 Then
              vhh = &HFF
              vmm = &HFF
              bhh = &HFF
              bmm = &HFF
            Else
              vhh = CByte(Val("&H" & vhh))
              vmm = CByte(Val("&H" & vmm))
              bhh = CByte(Val("&H" & bhh))
              bmm = CByte(Val("&H" & bmm))
            End If
          End If
          ' Each interval takes four consecutive records, in the order from-minute, from-hour,
          ' to-minute, to-hour.
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = vmm
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1
          IncrLoHi(lo, hi, 1)
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = vhh
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1
          IncrLoHi(lo, hi, 1)
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = bmm
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1
          IncrLoHi(lo, hi, 1)
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = bhh
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1
          IncrLoHi(lo, hi, 1)
        Next x
        ' Days 1 to 6 follow with the same validation, encoding and record order, continuing the
        ' address sequence.
        For z = 1 To 6
          For x = 1 To 3
            vhh = xZzoneBuf(block - 1).xtag(z).Intv(x).vonZeitHH
            vmm = xZzoneBuf(block - 1).xtag(z).Intv(x).vonZeitMM
            bhh = xZzoneBuf(block - 1).xtag(z).Intv(x).bisZeitHH
            bmm = xZzoneBuf(block - 1).xtag(z).Intv(x).bisZeitMM
            If vhh = 0 And vmm = 0 And bhh = 0 And bmm = 0 Then
              vhh = &HFF
              vmm = &HFF
              bhh = &HFF
              bmm = &HFF
            Else
              If vhh > 23 Or vmm > 59 Or bhh > 23 Or bmm > 59 Then
                vhh = &HFF
                vmm = &HFF
                bhh = &HFF
                bmm = &HFF
              Else
                vhh = CByte(Val("&H" & vhh))
                vmm = CByte(Val("&H" & vmm))
                bhh = CByte(Val("&H" & bhh))
                bmm = CByte(Val("&H" & bmm))
              End If
            End If
            sendbufX(zz) = lo
            zz = zz + 1
            sendbufX(zz) = hi
            zz = zz + 1
            sendbufX(zz) = vmm
            zz = zz + 1
            sendbufX(zz) = &H0
            zz = zz + 1
            IncrLoHi(lo, hi, 1)
            sendbufX(zz) = lo
            zz = zz + 1
            sendbufX(zz) = hi
            zz = zz + 1
            sendbufX(zz) = vhh
            zz = zz + 1
            sendbufX(zz) = &H0
            zz = zz + 1
            IncrLoHi(lo, hi, 1)
            sendbufX(zz) = lo
            zz = zz + 1
            sendbufX(zz) = hi
            zz = zz + 1
            sendbufX(zz) = bmm
            zz = zz + 1
            sendbufX(zz) = &H0
            zz = zz + 1
            IncrLoHi(lo, hi, 1)
            sendbufX(zz) = lo
            zz = zz + 1
            sendbufX(zz) = hi
            zz = zz + 1
            sendbufX(zz) = bhh
            zz = zz + 1
            sendbufX(zz) = &H0
            zz = zz + 1
            IncrLoHi(lo, hi, 1)
          Next x
        Next z

      Case "M"                                                          ' Enter User-ID (Serial-Number from Device)
        BI_Cmd = &H14
        sendbufXLen = &H10
        ' The encoded device serial fills the start of the buffer; bytes 5 to 9 are then set to
        ' fixed values, and the remainder of the 16 bytes stays zero.
        Insert_DeviceSNr(BI_EncodeSerialNr(DeviceSNr), 1, sendbufX)
        sendbufX(5) = BI_CMD_TESTMODE_RDR_ON
        sendbufX(6) = BI_CMD_TESTMODE_RDR_ON
        sendbufX(7) = &HAB
        sendbufX(8) = &HCD
        sendbufX(9) = &H0

      Case "N"                                                          ' Set Access Control Staging
        BI_Cmd = &H8
        ' Four records at consecutive addresses starting at BI_CMD_SET_DOORSTATE_AC, with their
        ' data bytes left zero by the earlier clear.
        lo = BI_CMD_SET_DOORSTATE_AC
        hi = 0
        sendbufXLen = &H10
        For j = 1 To sendbufXLen Step 4
          sendbufX(j + 0) = lo
          sendbufX(j + 1) = hi
          IncrLoHi(lo, hi, 1)
        Next j

      Case "Q"
        ' No command byte is assigned here, so BI_Cmd stays &HFF; the 12-byte payload sets only
        ' bytes 1 and 5.
        sendbufXLen = &HC
        sendbufX(1) = &HF
        sendbufX(5) = TYP_BUTLER_READER

      Case "R"
        BI_Cmd = &H17
        sendbufXLen = &H8

      Case "T"
        BI_Cmd = &HA
        ' block selects an 80-address window above 768, and a start of 32768 or more gives length
        ' 0. Otherwise up to ten records step by 8, stopping after the record whose successor
        ' reaches 32768. Example: block 400 gives 32768 and no payload, while block 0 gives
        ' records 768 through 840.
        key = 768 + block * 80                                  ' reader version
        lo = CByte(key Mod 256)
        hi = CByte(key \ 256)
        i = 32768
        If key >= i Then
          sendbufXLen = 0
        Else
          sendbufXLen = &H28
          '                                                     ' Poolsize
          For j = 1 To sendbufXLen Step 4
            sendbufX(j + 0) = lo
            sendbufX(j + 1) = hi
            sendbufX(j + 2) = 0
            sendbufX(j + 3) = 0
            IncrLoHi(lo, hi, &H8)
            kTyp = 256 * hi + lo                                ' rept-ctr
            If kTyp >= i Then
              sendbufXLen = j + 3
              GoTo GetOut_T
            End If
          Next j
        End If
GetOut_T:

      Case "U"                                                  ' cmd=U, block=Not Used*) Flush Delete Files from Productivity Datapool
        BI_Cmd = BI_CMD_READ_IDG_TYP
        ' Sends 84 zero bytes with command BI_CMD_READ_IDG_TYP; block is not read.
        sendbufXLen = &H54


      Case "V"                                                  ' Clear Maintenance Zones (76-128) two units + Starter Kit (32)
        BI_Cmd = &H8
        da = &H4C                                               ' "&H4C" only maintenance time zones (76-128)
        ' The constant TYP_BSL_PRO_20 is used as the byte count here. The addresses run &H4C,
        ' &H4D, then jump to &H28 after the second record and count up from there.
        sendbufXLen = TYP_BSL_PRO_20                            ' 2 maintenance zones + Starter kit zone !
        For j = 1 To sendbufXLen Step 4
          sendbufX(j + 0) = da
          sendbufX(j + 1) = &H0
          sendbufX(j + 2) = &H0
          sendbufX(j + 3) = &H0                                 ' Dummy
          da = da + 1
          If j = 5 Then da = &H28
        Next j

      Case "W"                                                  ' cmd=W, block=BI_aktualisieren*)
        BI_Cmd = &HA
        ' Uses the same counter and preset logic as "I", except that an equal counter and preset
        ' always gives length 0, whatever block is.
        Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
        lo = sendbuf(1)
        hi = sendbuf(2)
        kTyp = 256 * hi + lo                                    ' rept-ctr
        z = sendbuf(3)
        y = sendbuf(4)
        key = 256 * y + z                                       ' rept-preset
        If kTyp = key Then                                      ' If No new data have been recorded...
          sendbufXLen = 0                                       ' ... DON'T READ THIS BO
          GoTo GetOut_W
        End If

        sendbufXLen = &H28
        i = 28000
        ' Poolsize
        For j = 1 To sendbufXLen Step 4
          sendbufX(j + 0) = lo
          sendbufX(j + 1) = 128 + hi
          sendbufX(j + 2) = 0
          sendbufX(j + 3) = 0
          IncrLoHi(lo, hi, &H8)
          kTyp = 256 * hi + lo                                  ' rept-ctr
          If kTyp >= i Then
            kTyp = 0
            lo = 0
            hi = 0
          End If
          If kTyp = key Then
            sendbufXLen = j + 3
            GoTo GetOut_W
          End If
        Next j
GetOut_W:
      Case Chr(&HD0)
        BI_Cmd = &H9
        ' Works like "K" but sends TYP_BSL_PRO_20 dates, three records each, starting at address
        ' &H2A0.
        sendbufXLen = TYP_BSL_PRO_20 * 3 * 4
        zz = 1
        key = &H2A0

        lo = CByte(key Mod 256)
        hi = CByte(key \ 256)
        For j = 1 To TYP_BSL_PRO_20
          If j <= xFTagCnt Then
            z = CByte(Val("&H" & xFTagBuf(j).xtag))             ' make decimal from hexstring
            y = CByte(Val("&H" & xFTagBuf(j).monat))            ' make decimal from hexstring
            jj = CByte(Val("&H" & xFTagBuf(j).jahr))            ' make decimal from hexstring
          Else
            z = &HFF
            y = &HFF
            jj = &HFF
          End If
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = z                                      ' txx
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1
          IncrLoHi(lo, hi, 1)
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = y                                      ' mxx
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1
          IncrLoHi(lo, hi, 1)
          sendbufX(zz) = lo
          zz = zz + 1
          sendbufX(zz) = hi
          zz = zz + 1
          sendbufX(zz) = jj                                     ' jxxx
          zz = zz + 1
          sendbufX(zz) = &H0
          zz = zz + 1
          IncrLoHi(lo, hi, 1)
        Next j


      Case Chr(&HD1)
        ' With no EEPROM data, 16 records from address BI_CMD_WRITE_IDG_PRODDATA are zeroed with
        ' command &H8; otherwise up to 16 data bytes are written at those addresses with &H9.
        If Eprom_dLen = 0 Then                                  ' Clear Idg-Productivity data
          BI_Cmd = &H8
          lo = BI_CMD_WRITE_IDG_PRODDATA
          hi = 0
          sendbufXLen = &H40
          For j = 1 To sendbufXLen Step 4
            sendbufX(j + 0) = lo
            sendbufX(j + 1) = hi
            sendbufX(j + 2) = 0
            sendbufX(j + 3) = 0
            IncrLoHi(lo, hi, 1)
          Next j
        Else                                                    ' Write Idg_productivity data
          BI_Cmd = &H9
          lo = BI_CMD_WRITE_IDG_PRODDATA
          hi = 0
          ' The cap changes the shared Eprom_dLen itself, so any later reader of it sees at most
          ' 16.
          If Eprom_dLen > &H10 Then
            Eprom_dLen = &H10
          End If
          Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
          sendbufXLen = Eprom_dLen * 4
          i = 1
          For j = 1 To sendbufXLen Step 4
            sendbufX(j + 0) = lo
            sendbufX(j + 1) = hi
            sendbufX(j + 2) = sendbuf(i)
            sendbufX(j + 3) = 0
            i = i + 1
            IncrLoHi(lo, hi, 1)
          Next j
        End If                                                  ' clear and write units

      Case Else
        ' An unrecognised code is reported through RaiseError, with BI_Cmd and sendbufXLen still
        ' holding the &HFF and 0 set on entry.
        RaiseError(100, "DALBEVIO.Build_BI_Command() - Command: '" & cmd & "' not found")

    End Select

  End Sub


End Class
