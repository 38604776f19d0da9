' Holds shared device state, such as the xdevice array, product data and the reader-number length,
' together with helpers for device records in the quadalin tables. The helpers build device-number
' lists, set and clear the DX_S2 flag, update single fields and the last-change stamp, classify a
' device by the type of its assigned handheld, format descriptions, and show a list-view dialog
' for choosing devices. Each write goes through SQL_ExecUpdateStatement with a DoCommit flag, so a
' caller can pass False to keep several updates in one transaction before committing.
' ChooseDevices_lv reads xdevice(1..TaggedDevices), so the array must be filled before it is
' called, and it writes "cancel" into DeviceTypDesc for every entry the user leaves unselected.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module DEVICE1
    Public HHELD_ACTION As String = ""
    ''' <summary>
    ''' Used from index 1 upward by ChooseDevices_lv, where the list-item Tag holds the index so a
    ''' chosen row can be traced back to its entry.
    ''' </summary>
    Public xdevice() As CONSTS.DeviceType
    Public DOMProddataSC As CONSTS.DOMProddataSCType
    Public DOMProddata As CONSTS.DOMProddataType
    ''' <summary>
    ''' Sets the width of the device-number column in ChooseDevices_lv as MaxI(80, LeserNrLen * 7);
    ''' a length of 15 gives 105, and any length up to 11 gives 80.
    ''' </summary>
    Public LeserNrLen As Integer
    Public IsRS232IPConfig As Boolean
    Public xDeviceTypen(113) As String
    ''' <summary>Liste alles Device Numer
    ''' <para> Get_MndtDeviceListNr("DeviceTyp in ('29','2A')",DbErro)</para> 
    ''' </summary>
    ''' <param name="xwhere">Condition for get Mandant Device List
    ''' <para>Where Condition</para> </param> 
    ''' <param name="DbError">Database Error
    ''' <para>Flag indicate that database error is occur</para> </param> 
    ''' <returns></returns>
    Public Function Get_MndtDeviceListNr(ByVal xwhere As String, ByRef DbError As Boolean) As String

        Const xtable As String = "quadalin.Device_Rechte"
        Dim xfields As String
        Dim xsort As String = ""
        Dim xval As String

        ' The count is read first so the result array can be sized. A database error and an empty
        ' result both return "", and only DbError tells the two apart.
        Dim rws As Integer = Get_Count(xtable, xwhere, 0, DbError)
        If DbError OrElse rws = 0 Then Return ""

        Dim imax As Integer = 1
        ' Rows are read into indexes 1..rws of column 1; row 0 and column 0 are never read by the
        ' loop below.
        Dim Werte(rws, imax) As String
        Dim rws_read As Integer
        Dim erreicht As Boolean

        xfields = "DeviceNr"
        ' rws is passed as the row limit and rws_read receives how many rows actually arrived. Any
        ' failure is reported to the caller as DbError with an empty list.
        If Not ReadXRowsXFields(xtable, xfields, xwhere, xsort, imax, rws, Werte, 100, rws_read, erreicht, 0, 0) Then
            DbError = True : Return ""
        End If

        Dim sb As New Text.StringBuilder
        Dim r As Integer
        ' Joins the numbers without a trailing comma, e.g. rows 12, 15, 20 give "12,15,20". That
        ' form fits the IN (...) clauses built by Write_ProgFlag and Clear_ProgFlag.
        For r = 1 To rws_read
            xval = Werte(r, 1)
            If r = 1 Then
                sb.Append(xval)
            Else
                sb.Append("," & xval)
            End If
        Next r

        Return sb.ToString

    End Function

    ''' <summary>Schreibt quadalin.Devices
    ''' </summary>
    ''' <param name="StammNr"></param>
    ''' <param name="DeviceList">Comma separated liste of DeviceNr</param>
    ''' <param name="DoCommit">Tab 3 Journal: 0=No commit, 1=Commit the transaction</param>
    ''' <returns></returns>
    Function Write_ProgFlag(ByVal StammNr As Integer, ByVal DeviceList As String, Optional ByVal DoCommit As Boolean = True) As Boolean

        Dim xfields As String = using1S("update # set DX_S2=1 ", "quadalin.Devices")
        Dim DbError As Boolean

        ' In intelligent mode with a known StammNr, the device list is narrowed by a subquery.
        ' Only devices from DeviceList that this StammNr holds rights for in VDevice_Rechte are
        ' kept, and of those only the ones whose ST_S2 is null or whose type is outside the quoted
        ' set.
        If PRO_TRSMODE_INTELLIGENT And StammNr > 0 Then
            Dim StmtDnr As String = using2S("select DeviceNr from # where StammNr=#", "quadalin.VDevice_Rechte", CStr(StammNr))
            StmtDnr = StmtDnr & using1S(" and DeviceNr in (#)", DeviceList)
            'Nur intelligente devices eintragen
            StmtDnr = StmtDnr & using1S(" and (ST_S2 is null or not DeviceTyp in (#))", "'21','22','26','36','3F','41','47','48','28','49','4B','4D','4F','2E','2F'")
            xfields = xfields & using1S("where DeviceNr in (#)", StmtDnr)
        Else
            ' Otherwise every device in DeviceList is flagged. The list goes into the statement
            ' verbatim, so it must be a comma-separated list of numbers.
            xfields = xfields & using1S("where DeviceNr in (#)", DeviceList)
        End If

        ' No journal text and mandant -1 are passed. True comes back only when the update
        ' succeeds; otherwise execution falls through and the function returns its default False.
        If SQL_ExecUpdateStatement(TBL_LESER, "", "", xfields, 100, DbError, "", -1, DoCommit) Then
            Return True
        End If

    End Function

    ''' <summary>Löscht DX_S2 von ausgewälten Device
    ''' </summary>
    ''' <param name="DeviceList">Comma separated list of DeviceNr</param>
    ''' <param name="DoCommit">Tab 3 Journal: 0=No commit, 1=Commit the transaction</param>
    ''' <returns>True or else False</returns>
    Function Clear_ProgFlag(ByVal DeviceList As String, ByVal DoCommit As Boolean) As Boolean

        ' Unlike Write_ProgFlag, the reset applies to every listed device with no rights or type
        ' filter.
        Dim xfields As String = using1S("update # set DX_S2=0 ", "quadalin.Devices")

        xfields = xfields & using1S("where DeviceNr in (#)", DeviceList)

        Dim DbError As Boolean

        If SQL_ExecUpdateStatement(TBL_LESER, "", "", xfields, 0, DbError, "", -1, DoCommit) Then
            Return True
        End If

    End Function


    ''' <summary>Check if the device is available by given MaxTransponder
    ''' </summary>
    ''' <param name="DeviceTyp">Typ Nummer ohne Angabe von "D-"</param>
    ''' <param name="dTypDesc">Der Desc eines Devices
    ''' <para>Das erste element von xDeviceTypen ist dTypDesc</para> </param>
    ''' <param name="MaxTransponder">Max anzahl Transponder</param>
    ''' <returns></returns>
    Function Check_XL(ByVal DeviceTyp As String, ByVal dTypDesc As String, ByVal MaxTransponder As String) As String

        ' The check matches only the exact strings "2000" or "3000". Example: type "0C" with
        ' "2000" returns dTypDesc & " " & LG(986), the same type with "1000" comes back unchanged,
        ' and so does type "08" with "3000".
        If MaxTransponder = "2000" Or MaxTransponder = "3000" Then
            Select Case DeviceTyp
                Case "08",
                    "09", "21", "22",
                    "36", "3E", "3F", "41", "42", "47", "49", "4B", "4D", "4F",
                    "26", "2D", "2E", "2F", "48", "28", "29",
                    "50", "53", "58", "5C", "62", "6D", "71"
                    dTypDesc = dTypDesc
                Case Else
                    dTypDesc = dTypDesc & " " & LG(986)
            End Select
        End If

        Return dTypDesc
    End Function

    ''' <summary>Check if the device is a programme device or modem device or area device
    ''' </summary>
    ''' <param name="DeviceNr"></param>
    ''' <param name="deviceX">Daraus das Attribut <c>IsProgramerDevice</c> and <c>IsModemDevice</c> oder <c>IsAreaDevice</c>
    ''' <para>IsProgramerDevice 04,05,06,07 Laptop Handheld DOM Programer Notebook </para>
    ''' <para>IsModemDevice 0A, 0B Handheldmodem</para>
    ''' <para>IsAreaDevice FF Areamaster</para></param>
    ''' <param name="DbError">Database Error
    ''' <para>Flag indicate that database error is occur</para></param>
    Sub Is_Xxx_Device(ByVal DeviceNr As Integer,
                      ByRef deviceX As CONSTS.DeviceXType,
                      ByRef DbError As Boolean)

        'Handheldtypen: 04 = HH Laptop, 05 = HH Handheld, 07 = HH DOM_Programmer, 08 = HH Notebook
        'Modemtypen: 0A und 0B

        Dim FieldError As Boolean
        ' All three flags are cleared first, so a failed lookup or an unlisted type leaves each of
        ' them False.
        deviceX.IsProgramerDevice = False
        deviceX.IsModemDevice = False
        deviceX.IsAreaDevice = False
        Dim xDeviceTyp As String

        ' The type checked is that of the handheld assigned to DeviceNr through Device_Zuordnung,
        ' not the type of DeviceNr itself.
        xDeviceTyp = Get_Field("quadalin.Devices", "DeviceTyp", "where DeviceNr in " &
                               "(select HandheldNr from " & "quadalin.Device_Zuordnung" &
                               " where DeviceNr=" & DeviceNr & ")", FieldError, False)
        If Not FieldError Then
            Select Case xDeviceTyp
                Case "04", "05", "06", "07", "08", "09"
                    deviceX.IsProgramerDevice = True

                Case "0A", "0B"
                    deviceX.IsModemDevice = True

                Case "FF"
                    deviceX.IsAreaDevice = True

            End Select
        End If

    End Sub


    ''' <summary>Aktualisiert das einzelne Feld in den Devices
    ''' </summary>
    ''' <param name="DeviceTyp"></param>
    ''' <param name="DeviceNr"></param>
    ''' <param name="xfield"></param>
    ''' <param name="xset"></param>
    ''' <param name="journal"></param>
    ''' <param name="uid"></param>
    ''' <param name="DoCommit">Tab 3 Journal: 0=No commit, 1=Commit the transaction</param>
    ''' <returns></returns>
    Function Update_DeviceFeldX(DeviceTyp As String, ByVal DeviceNr As Integer,
                               ByVal xfield As String, ByVal xset As String,
                               ByVal journal As String, ByVal uid As String, ByVal DoCommit As Boolean) As Boolean

        Const xtable As String = "quadalin.Devices"
        Dim xset1 As String
        Dim xstmt As String
        Dim xwhere As String = "where DeviceNr=" & DeviceNr
        Dim xbez As String

        Dim MANDT As Integer
        Dim DbError, DbError1 As Boolean

        ' The mandant is looked up before anything is written. It goes to the journal, and a
        ' lookup error aborts with False before any update runs.
        MANDT = Get_Device_Mandant(DeviceNr, DbError1)
        If DbError1 Then Return False

        ' The literal string "null" writes SQL NULL; any other value is passed through AddHk. For
        ' xfield "Bemerkung" and xset "abc" the clause is "Bemerkung=" & AddHk("abc").
        If xset = "null" Then
            xset1 = using1S("#=null", xfield)
        Else
            xset1 = using2S("#=#", xfield, AddHk(xset))
        End If

        xstmt = using2S("update # set # ", xtable, xset1)
        xstmt = xstmt & xwhere

        ' The journal entry is prefixed with the device name and " : ", so the log shows which
        ' device the change belongs to.
        xbez = Get_LeserName50(DeviceNr) & " : "

        If SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, xbez & journal, xstmt, 0, DbError, uid, MANDT, DoCommit) Then
            Return True
        End If


    End Function

    ''' <summary>Aktualisiert das einzelne Feld immer des DeviceNr
    ''' </summary>
    ''' <param name="DeviceNr"></param>
    ''' <param name="xfield"></param>
    ''' <param name="xset"></param>
    ''' <param name="DoCommit">Tab 3 Journal: 0=No commit, 1=Commit the transaction</param>
    ''' <returns></returns>
    Function UpdateX_DeviceFeldX(ByVal DeviceNr As Integer,
                               ByVal xfield As String, ByVal xset As String, ByVal DoCommit As Boolean) As Boolean

        Const xtable As String = "quadalin.Devices"
        Dim xset1 As String
        Dim xstmt As String
        ' This variant takes its where clause from DATABASE.WhereDeviceNr. It does no mandant or
        ' name lookup and passes no journal text, with mandant -1.
        Dim xwhere As String = DATABASE.WhereDeviceNr(DeviceNr)


        If xset = "null" Then
            xset1 = using1S("#=null", xfield)
        Else
            xset1 = using2S("#=#", xfield, AddHk(xset))
        End If

        xstmt = using2S("update # set # ", xtable, xset1)
        xstmt = xstmt & xwhere

        Dim DbError As Boolean

        If SQL_ExecUpdateStatement(TBL_LESER, "", "", xstmt, 0, DbError, "", -1, DoCommit) Then
            Return True
        End If

    End Function

    ''' <summary>Es werden LetzteAenderung_von und Letzte_Aenderung in DNr aktualisert
    ''' </summary>
    ''' <param name="DeviceTyp"></param>
    ''' <param name="DeviceNr"></param>
    ''' <param name="journal"></param>
    ''' <param name="uid"></param>
    ''' <param name="MandantNr">MandantNr: 0 = Normalbenutzer, 1 = Masterkey</param>
    ''' <param name="DoCommit">Tab 3 Journal: 0=No commit, 1=Commit the transaction</param>
    ''' <returns>True if success else False</returns>
    Function Update_DeviceAenderung(ByVal DeviceTyp As String, ByVal DeviceNr As String,
                               ByVal journal As String, ByVal uid As String,
                               Optional ByVal MandantNr As Integer = -1, Optional ByVal DoCommit As Boolean = True) As Boolean

        Const xtable As String = "quadalin.Devices"
        Dim xset As String
        Dim xstmt As String

        ' now(*) lets the database supply the timestamp.
        xset = "LetzteAenderung_am=now(*),"
        ' Only the first 20 characters of uid are stored; a 25-character uid keeps its first 20,
        ' and a shorter one is stored whole.
        xset = xset & "LetzteAenderung_von=" & AddHk(Mid$(uid, 1, 20))

        xstmt = using2S("update # set # ", xtable, xset)
        ' DeviceNr is a String here and is appended as given, so it must already be a plain
        ' number.
        xstmt = xstmt & "where DeviceNr=" & DeviceNr

        Dim DbError As Boolean

        If SQL_ExecUpdateStatement(TBL_LESER, DeviceTyp, journal, xstmt, 0, DbError, uid, MandantNr, DoCommit) Then
            Return True
        End If

    End Function

    ''' <summary>Im Scifelder werden Leerzeichen ersetzt, umd Data Aufzusplit
    ''' </summary>
    ''' <param name="s">Die zu konvertierende Sctringdaten
    ''' <para>Input cell</para></param>
    ''' <param name="dTyp">Device Typ Number</param>
    ''' <returns>the Desc of the device</returns>
    Function SplitField(ByVal s As String,
                        ByVal dTyp As String) As String

        If s = "" Then Return ""
        Dim ss() As String

        ' Splits on ";", e.g. "A;B;C" gives three parts with UBound 2.
        ss = Split(s, ";", , CompareMethod.Text)


        Dim x As String
        Dim i As Integer

        ' For type "11" with exactly three parts: "A;B;C" gives "(A-B) C", "A;B;" gives "(A-B)",
        ' ";;C" gives "C", and ";;" gives "".
        If dTyp = "11" And UBound(ss) = 2 Then
            If ss(0) = "" And ss(1) = "" Then
                If ss(2) = "" Then
                    Return ""
                Else
                    Return ss(2)
                End If
            Else
                x = "(" & ss(0) & "-" & ss(1) & ")"
                If ss(2) <> "" Then x = x & " " & ss(2)
                Return x
            End If

        Else
            ' Every other case joins the parts with spaces and trims only the ends. "x;y;z" gives
            ' "x y z", while "x;;z" gives "x  z" with two inner spaces.
            x = ""
            For i = LBound(ss) To UBound(ss)
                x = x & ss(i) & " "
            Next i
            Return Trim$(x)
        End If

    End Function

    ''' <summary>
    ''' Shows a modal list of xdevice(1..TaggedDevices) and returns how many entries stay selected.
    ''' It returns 0 on Cancel or on a database error. SelectMax 0 means nothing is preselected, -1
    ''' preselects all entries, and a positive value preselects up to that many. DisplayArea 1 shows
    ''' area columns, and 2 adds a zone column.
    ''' </summary>
    Function ChooseDevices_lv(ByVal TaggedDevices As Integer,
                              ByVal HelpID As Integer,
                              ByVal C1 As String, ByVal C2 As String,
                              ByVal SelectMax As Integer,
                              ByVal DisplayArea As Integer,
                              ByVal DisplayProg As Boolean) As Integer


        Dim xDeviceNr As String

        Dim Nxtag As Integer
        Dim xidx As Integer

        Dim ErsteSelItemKey As String = ""
        Dim xmultisel As Boolean
        Dim tLeserG As System.Windows.Forms.ListViewItem
        Dim lvsel As lvselF

        Dim tag As Integer

        Dim k As Integer
        Dim i As Integer
        Dim r As Integer

        Dim Zugelassen As Boolean

        If SelectMax <> 0 Then xmultisel = True


        lvsel = New lvselF

        lvsel.Text = C1
        lvsel.frmSelect.Text = C2

        With lvsel.lvSelect
            .SmallIcons = els5F.imgSmallIcons 'small image
            ' The column order built here must match the subitem indexes filled per row below.
            If DisplayArea = 1 Then
                .ColumnHeaders.Add(LG(1049), 140) 'area
                .ColumnHeaders.Add(LG(226), MaxI(80, LeserNrLen * 7), System.Windows.Forms.HorizontalAlignment.Center)
            Else
                .ColumnHeaders.Add(LG(255), 140) 'desc
                .ColumnHeaders.Add(leser, MaxI(80, LeserNrLen * 7), System.Windows.Forms.HorizontalAlignment.Center) 'Devicenr
                .ColumnHeaders.Add(LG(169), 50, System.Windows.Forms.HorizontalAlignment.Center) 'type
            End If
            If DisplayArea = 2 Then .ColumnHeaders.Add(LG(1040), 100) 'Zone
            If ShowMandant Then .ColumnHeaders.Add(LG(291), 47, System.Windows.Forms.HorizontalAlignment.Center) 'MandantNr
            If DisplayProg Then
                .ColumnHeaders.Add("<!>", 40, System.Windows.Forms.HorizontalAlignment.Center)
            End If
            .FitColumnWidth0(0, 140)

            For tag = 1 To TaggedDevices
                xDeviceNr = "D-" & xdevice(tag).DeviceTyp.Value & "-" & xdevice(tag).DeviceNr
                'Image in Leser
                xidx = IconIdx_Device(xdevice(tag).DeviceTyp.Value, xdevice(tag).DeviceNr)

                ' The key has the form "D-<type>-<nr>" and is what SelectKeyItem looks up after
                ' the loop.
                tLeserG = .ListItems.Add(xDeviceNr, xdevice(tag).DeviceDesc, xidx)
                Nxtag = tLeserG.Index

                ' Storing the array index as the Tag lets the result loop map each row back to its
                ' xdevice entry.
                tLeserG.Tag = CStr(tag)
                ' Devices of mandant 0 are drawn in a different fore color from the rest.
                If (xdevice(tag).DeviceMndt = 0) Then
                    tLeserG.ForeColor = System.Drawing.ColorTranslator.FromOle(QBColor(1))
                End If
                ' k starts at 1 and each optional column increments it. With DisplayArea=2,
                ' ShowMandant and DisplayProg set, the order is 1 LeserNr, 2 DeviceNr, 3 zone, 4
                ' mandant, 5 flag; with DisplayArea=1 and DisplayProg only, it is 1 LeserNr, 2
                ' flag.
                k = 1
                .xSubItems(Nxtag, k) = xdevice(tag).LeserNr
                If DisplayArea <> 1 Then
                    k = 2
                    .xSubItems(Nxtag, k) = CStr(xdevice(tag).DeviceNr)
                End If
                If DisplayArea = 2 Then
                    incrI(k, 1)
                    .xSubItems(Nxtag, k) = xdevice(tag).ZuoDeviceDesc
                End If
                If ShowMandant Then
                    incrI(k, 1)
                    .xSubItems(Nxtag, k) = CStr(xdevice(tag).DeviceMndt)
                End If
                If DisplayProg Then
                    incrI(k, 1)
                    If DisplayArea = 1 Then
                        Dim dbError As Boolean
                        ' For area devices the flag is read from the database row by row. A read
                        ' error discards the dialog and returns 0 before it is shown.
                        Zugelassen = Get_AreaProgFlag(xdevice(tag).DeviceNr, dbError)
                        If dbError Then lvsel.Unload() : lvsel = Nothing : Exit Function
                        If Zugelassen Then
                            .xSubItems(Nxtag, k) = "<!>"
                        Else
                            .xSubItems(Nxtag, k) = ""
                        End If
                    Else
                        ' Other devices use the ProgFlag already held in xdevice.
                        If xdevice(tag).ProgFlag = 1 Then
                            .xSubItems(Nxtag, k) = "<!>"
                        Else
                            .xSubItems(Nxtag, k) = ""
                        End If
                    End If
                End If

                ' With SelectMax=3, items 1 to 3 are selected and the key of item 3, where the
                ' count first reaches 3, is recorded. Items from 4 on stay unselected.
                If xmultisel Then
                    If SelectMax = -1 Then
                        tLeserG.Selected = True
                    Else
                        If .SelectCount < SelectMax Then
                            tLeserG.Selected = True
                        End If
                        'erstes selektiertes feld ermitteln...
                        If ErsteSelItemKey = "" Then
                            If .SelectCount = SelectMax Then
                                ErsteSelItemKey = xDeviceNr
                            End If
                        End If
                    End If
                End If
            Next
            ' The recorded item is brought into view. If nothing was recorded and the list has a
            ' single row, that row is selected so it can be confirmed directly.
            If ErsteSelItemKey <> "" Then
                .SelectKeyItem(ErsteSelItemKey, False, True, True)
            ElseIf .ListItems.Count = 1 Then
                .ListItems(0).Selected = True
            End If

        End With

        lvsel.HelpContextID = HelpID

        Dim dlgResult As System.Windows.Forms.DialogResult = lvsel.ShowDialog
        ELS5_FCT.DoEvents(False)
        ' On any result other than OK the function returns 0, and no xdevice entry is marked
        ' "cancel".
        If dlgResult <> System.Windows.Forms.DialogResult.OK Then
            lvsel.Unload() : lvsel = Nothing : Exit Function
        End If

        With lvsel.lvSelect
            'Anzahl selektiert ermitteln
            For i = 0 To .ListItems.Count - 1
                If .ListItems(i).Selected Then
                    incrI(r, 1)
                Else
                    tag = valI(CStr(.ListItems(i).Tag), False)
                    xdevice(tag).DeviceTypDesc = "cancel"

                End If
            Next i
        End With

        ' The dialog is released before the count is returned.
        lvsel.Unload() : lvsel = Nothing : ChooseDevices_lv = r

    End Function

End Module
