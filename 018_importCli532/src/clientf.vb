' Lets the user pick a delimited text file, checks its header row against nine expected column
' titles, fills lv1 with the rows, and then hands each row to InsertDevice. cmdOpenCSV_Click calls
' ReadCsvFile, which wraps ReadCsvFileX in an error handler. ReadCsvFileX uses CheckAscii,
' CheckSeparator, FormatXX and StrEqual to validate and clean each line. cmdImp_Click then calls
' ImportCsvData, which reads the rows back from lv1 by column position, checks the serial, type
' and lengths, and reports a summary. The field UseCustomDesc is set while the header is read and
' later decides the list text that is sent, while the MousePointer property acts as a busy flag
' that blocks the buttons and closing while it is not 0.
Partial Friend Class clientF

    ''' <summary>
    ''' Backing value for MousePointer. A nonzero value means an open or an import is running, and
    ''' both click handlers and FormClosing check for that.
    ''' </summary>
    Dim FormMousePtr As Integer
    ''' <summary>
    ''' Set only in ReadCsvFileX from the header's seventh column and read in ImportCsvData, so it
    ''' keeps its value until the next file is read.
    ''' </summary>
    Dim UseCustomDesc As Boolean  'Wenn True, wird das Descriptor-Feld aus CSV übernommen
    ''' <summary>
    ''' Only 0, 11 and 13 map to a cursor. The backing field is stored before the value is checked.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            Select Case FormMousePtr
                Case 0
                    Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Lets pending window messages run first, then activates the form and ignores any error that
    ''' Activate raises.
    ''' </summary>
    Sub xSetFocus()
        Application.DoEvents()
        On Error Resume Next
        Activate()
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Counts tabs, commas and semicolons in the trimmed header. Tab wins only when there are more
    ''' tabs than semicolons, then semicolon if any occur, then comma, and semicolon is the fallback
    ''' when none occur. For example, "a,b;c" has no tabs and one semicolon, so it returns ";".
    ''' </summary>
    Private Function CheckSeparator(sx As String) As String
        Dim ax As Integer
        Dim x0, x1 As Integer
        Dim sViewCode As String, i1 As Integer
        Dim ix1, ix2, ix3 As Integer
        sViewCode = Trim(sx)
        x1 = Len(sViewCode) : ix1 = 0 : ix2 = 0 : ix3 = 0

        For i1 = 1 To Len(sViewCode)
            ax = Asc(Mid(sViewCode, i1, 1))
            Select Case ax
                Case 9  'Tab
                    ix1 = ix1 + 1
                Case 44 'Komma
                    ix2 = ix2 + 1
                Case 59 'Strichpunkt
                    ix3 = ix3 + 1
            End Select
        Next i1
        ' Commas play no part in this test, so a header with two tabs and five commas still gives
        ' a tab, because 2 > 0.
        If ix1 > ix3 Then 'Tabulator
            CheckSeparator = vbTab
            Exit Function
        End If
        If ix3 > 0 Then 'Semikolon
            CheckSeparator = ";"
            Exit Function
        End If
        If ix2 > 0 Then 'Komma
            CheckSeparator = ","
            Exit Function
        End If
        CheckSeparator = ";"
    End Function

    ''' <summary>
    ''' Returns the trimmed line unchanged if it holds no character below code 32 other than tab.
    ''' Otherwise it returns "", and an empty or all-space line also gives "", so callers treat ""
    ''' as a rejected line.
    ''' </summary>
    Private Function CheckAscii(sx As String) As String
        Dim ax As Integer
        Dim x0, x1 As Integer
        Dim sViewCode As String, i1 As Integer
        sViewCode = Trim(sx)
        x1 = Len(sViewCode)
        If x1 = 0 Then
            CheckAscii = ""
            Exit Function
        End If
        For i1 = 1 To Len(sViewCode)
            ax = Asc(Mid(sViewCode, i1, 1))
            Select Case ax
                Case Is < 32
                    If ax <> 9 Then 'Tabulator
                        CheckAscii = ""
                        Exit Function
                    End If
            End Select
        Next i1
        CheckAscii = sViewCode
    End Function

    ''' <summary>
    ''' Builds a printable copy of a rejected line for the error messages. Every character below
    ''' code 32, tabs included, becomes a dot and the length stays the same.
    ''' </summary>
    Private Function ConvertAscii(sx As String) As String
        Dim ax As Integer
        Dim x0, x1 As Integer
        Dim sViewCode As String, i1 As Integer
        sViewCode = Trim(sx)
        x1 = Len(sViewCode)
        If x1 = 0 Then
            ConvertAscii = ""
            Exit Function
        End If
        For i1 = 1 To Len(sViewCode)
            ax = Asc(Mid(sViewCode, i1, 1))
            Select Case ax
                Case Is < 32
                    Mid(sViewCode, i1, 1) = "."
            End Select
        Next i1
        ConvertAscii = sViewCode
    End Function


    ''' <summary>
    ''' Trims, removes all double quotes and turns single quotes into an acute accent, so the field
    ''' "it's" (with its quotes) becomes it´s.
    ''' </summary>
    Private Function FormatXX(sx As String) As String
        Dim s As String
        'Einfache und doppelte Apostrophe entfernen
        s = Trim(sx)
        s = Replace(s, """", "")
        s = Replace(s, "'", "´")
        FormatXX = s
    End Function

    ''' <summary>
    ''' Compares the two strings after trimming and lowercasing both, so " Raumbezeichnung" matches
    ''' "raumbezeichnung".
    ''' </summary>
    Private Function StrEqual(s1 As String, s2 As String) As Boolean
        StrEqual = (LCase(Trim(s1)) = LCase(Trim(s2)))
    End Function

    ''' <summary>
    ''' Reads all lines with the system default code page, checks the header and turns it into
    ''' localized column titles, then adds one list item per valid data line. It returns False for
    ''' an empty file, a bad header, or when the user cancels at a bad data line. Lines the user
    ''' skips with OK leave the result True.
    ''' </summary>
    Private Function ReadCsvFileX(f As String) As Boolean
        lv1.Clear(True)
        Const ncol As Integer = 9
        Dim i0 As Integer 'Spaltenweite
        Dim i1, i2, i3 As Integer 'Zählindex
        Dim DescIsValid As Boolean
        Dim ui1 As Integer 'ubound von ax
        Dim s1, s2 As String
        Dim ax() As String
        Dim li As ListViewItem
        Dim ix1 As Integer
        Dim sx1() As String, sx2 As String
        sx1 = IO.File.ReadAllLines(f, System.Text.Encoding.Default)
        ' UBound is -1 only when the file has no lines at all.
        If UBound(sx1) = -1 Then
            ReadCsvFileX = False
            Exit Function
        End If
        sx2 = CheckAscii(sx1(0)) 'Kopfzeile
        If sx2 = "" Then
            s1 = f & vbNewLine & vbNewLine
            s1 = s1 & using1I(lg(7), 1) & vbNewLine 'Ungültige Zeichen in Zeile %1:
            s1 = s1 & "(" & ConvertAscii(sx1(0)) & ")"
            MsgBox(s1, vbExclamation, AppTitle)
            ReadCsvFileX = False
            Exit Function
        End If
        Dim s0 As String
        s0 = CheckSeparator(sx2) ' Ermittelt das Zeichen, das als Separator verwendet wird
        ' Sind die Begriffe in der Kopf-Zeile in der korrekten Reihenfolge?
        ax = Split(sx2, s0)
        UseCustomDesc = False
        ' Exactly nine fields are required. Any other count falls through to the error message
        ' below, including a header whose delimiter was not the one detected.
        If ax.Length = ncol Then
            ' The seventh title decides the description mode. The standard title is compared
            ' exactly and replaced by localized text with UseCustomDesc left False. Otherwise the
            ' alternative title is compared without regard to case, and UseCustomDesc is set True
            ' on that branch whatever the result.
            DescIsValid = (ax(6) = "Einsatzort/Kommission")        'Standard-Bezeichnung
            If DescIsValid Then
                ax(6) = lg(14)
            Else
                DescIsValid = StrEqual(ax(6), "Raumbezeichnung")  'Kunden-Bezeichnung
                UseCustomDesc = True  'Bezeichnung aus CSV übernehmen
            End If
            If DescIsValid Then
                ' The other eight titles must match exactly, case included. On a full match each
                ' title is replaced by its localized text before the jump to the column setup.
                If ax(0) = "G.-Serien-Nr." Then
                    If ax(1) = "G.-Typ" Then
                        If ax(2) = "Körper-Nr." Then
                            If ax(3) = "A-Länge" Then
                                If ax(4) = "I-Länge" Then
                                    If ax(5) = "Bauart" Then
                                        If ax(7) = "Händler" Then
                                            If ax(8) = "Version" Then
                                                ReadCsvFileX = True
                                                ax(0) = lg(8)  'Serial
                                                ax(1) = lg(9)  'Type
                                                ax(2) = lg(10) 'Number
                                                ax(3) = lg(11) 'Aussenlänge
                                                ax(4) = lg(12) 'Innenlänge
                                                ax(5) = lg(13) 'Version
                                                ax(7) = lg(15) 'Dealer
                                                ax(8) = lg(16) 'Ausstattung
                                                GoTo L4010
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Reached for any header mismatch. The message reuses the invalid-characters text with
        ' line number 1.
        s1 = f & vbNewLine & vbNewLine
        s1 = s1 & using1I(lg(7), 1) & vbNewLine 'Ungültige Zeichen in Zeile %1:
        s1 = s1 & "(" & ConvertAscii(sx1(0)) & ")"
        MsgBox(s1, vbExclamation, AppTitle)
        ReadCsvFileX = False
        Exit Function
L4010:
        ' ui1 is 8 here because the header had nine fields, and every data line must split into
        ' the same count.
        ui1 = UBound(ax)
        For i1 = 0 To ui1
            sx2 = FormatXX(ax(i1))
            ' Each column width comes from a saved setting for its index, defaulting to 120, and
            ' is clamped to 50..200. For example, a saved 30 becomes 50 and a saved 350 becomes
            ' 200.
            i0 = valI(GetSetting(AppTitle, _
                                 "xSettings", _
                                 "lvColWidth" & CStr(i1), _
                                 "120"))
            If i0 < 50 Then i0 = 50
            If i0 > 200 Then i0 = 200
            lv1.ColumnHeaders.Add(sx2, i0)
        Next i1
        ' Data lines start at index 1. The message shows i1 + 1 so the number matches the line in
        ' the file counted from 1.
        For i1 = 1 To UBound(sx1)
            sx2 = CheckAscii(sx1(i1)) 'Datenzeile
            ' Blank lines and lines with control characters land here. OK skips the line, while
            ' Cancel returns False and keeps the rows already added.
            If sx2 = "" Then
                s1 = f & vbNewLine & vbNewLine
                s1 = s1 & using1I(lg(7), i1 + 1) & vbNewLine 'Ungültige Zeichen in Zeile %1:
                s1 = s1 & "(" & ConvertAscii(sx1(i1)) & ")"
                If MsgBox(s1, vbOKCancel + vbExclamation, AppTitle) = vbCancel Then
                    ReadCsvFileX = False
                    Exit Function
                End If
            Else
                ax = Split(sx2, s0)
                ' Split ignores quotes, so a quoted field that contains the separator also gives a
                ' wrong count and is rejected here.
                If UBound(ax) <> ui1 Then
                    s1 = f & vbNewLine & vbNewLine
                    s1 = s1 & using1I(lg(7), i1 + 1) & vbNewLine 'Ungültige Zeichen in Zeile %1:
                    s1 = s1 & "(" & ConvertAscii(sx1(i1)) & ")"
                    If MsgBox(s1, vbOKCancel + vbExclamation, AppTitle) = vbCancel Then
                        ReadCsvFileX = False
                        Exit Function
                    End If
                Else
                    sx2 = FormatXX(ax(0))
                    ' The first field becomes the item text and the rest go into sub-items at the
                    ' same column index, so ImportCsvData can read them back by position.
                    li = lv1.ListItems.Add(sx2, 2)
                    ix1 = li.Index
                    For i2 = 1 To ui1
                        sx2 = FormatXX(ax(i2))
                        ' The Knaufzylinder value is swapped for localized text only in the sixth
                        ' column and only when the raw type field is exactly "11". Because the
                        ' type is compared before FormatXX runs, a quoted "11" does not match.
                        If i2 = 5 Then  'Bauart
                            If ax(1) = "11" Then  'G-Typ "ELS"
                                If sx2 = "Knaufzylinder" Then
                                    lv1.xSubItems(ix1, i2) = lg(18)
                                Else
                                    lv1.xSubItems(ix1, i2) = sx2
                                End If
                            Else
                                lv1.xSubItems(ix1, i2) = sx2
                            End If
                        Else
                            lv1.xSubItems(ix1, i2) = sx2
                        End If
                    Next i2
                End If
            End If
        Next i1
        ReadCsvFileX = True
    End Function

    ''' <summary>
    ''' Any runtime error in ReadCsvFileX, such as an unreadable file, shows the error number in hex
    ''' and in decimal and leaves the result at its default of False.
    ''' </summary>
    Private Function ReadCsvFile(f As String) As Boolean
        On Error GoTo L1
        ReadCsvFile = ReadCsvFileX(f)
L0:
        Exit Function
L1:
        Dim i1 As Integer
        Dim s1 As String
        Dim sx As String
        i1 = Err.Number
        s1 = Err.Description
        sx = using2S(lg(39), Hex(i1), CStr(i1)) & vbNewLine & s1
        MsgBox(sx, vbExclamation, AppTitle)
        Resume L0
    End Function

    Private Sub cmdEsc_Click(sender As Object, e As EventArgs) Handles cmdEsc.Click
        Me.Close()
    End Sub

    Private Sub cmdOpenCSV_Click(sender As Object, e As EventArgs) Handles cmdOpenCSV.Click
        ' Static, so the last folder is kept for the life of the form. On the first call it is
        ' loaded from the settings, with AppDir as the fallback when that folder no longer exists.
        Static sdir As String = ""
        ' Ignores the click while another open or import is running.
        If MousePointer <> 0 Then Return
        MousePointer = 11
        If sdir = "" Then
            sdir = GetSetting(AppTitle, "xSettings", "LastOpenDir", AppDir0)
            If Not IO.Directory.Exists(sdir) Then
                sdir = AppDir
            End If
        End If
        Dim t1 As OpenFileDialog = dlgOpenCSV
        Dim dlgrslt As DialogResult
        Dim bRead As Boolean = False
        With t1
            .Title = lg(4) ' "Open Client List"
            .RestoreDirectory = False
            .ShowReadOnly = False
            .InitialDirectory = sdir
            .Multiselect = False
            dlgrslt = .ShowDialog
        End With
        If dlgrslt = System.Windows.Forms.DialogResult.OK Then
            ' Removes the first occurrence of the file name from the full path, ignoring case,
            ' which leaves the folder with its trailing separator; for example, C:\Data\list.csv
            ' gives C:\Data\.
            sdir = Replace(t1.FileName(), t1.SafeFileName, "", 1, 1, CompareMethod.Text)
            SaveSetting(AppTitle, "xSettings", "LastOpenDir", sdir)
            ChDrive(AppDir0)
            ChDir(AppDir0)
            lblCount.Text = "" 'vbNullString
            lv1.Clear(False)
            Application.DoEvents()
            bRead = ReadCsvFile(t1.FileName)
        End If
        ' The count label is refreshed even when the dialog is cancelled. The import button
        ' changes only after a file was chosen and is enabled only if reading succeeded and at
        ' least one row was added.
        lblCount.Text = using1I(lg(17), lv1.Count)
        If dlgrslt = System.Windows.Forms.DialogResult.OK Then
            cmdImp.Enabled = bRead AndAlso lv1.Count > 0
        End If
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Uses the same busy guard. On an error both buttons are enabled again here, because
    ''' ImportCsvData disables them at its start and does not reach its own re-enable when an error
    ''' leaves it early.
    ''' </summary>
    Private Sub cmdImp_Click(sender As Object, e As EventArgs) Handles cmdImp.Click
        If MousePointer <> 0 Then Return
        MousePointer = 11
        On Error GoTo L1
        ImportCsvData()
L0:
        MousePointer = 0
        Return
L1:
        Dim i1 As Integer
        Dim s1 As String
        Dim sx As String
        i1 = Err.Number
        s1 = Err.Description
        sx = using2S(lg(39), Hex(i1), CStr(i1)) & vbNewLine & s1
        MsgBox(sx, vbExclamation, AppTitle)
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True
        Resume L0
    End Sub

    ''' <summary>
    ''' Accepts "27" and the multiples of 5 from 30 to 170, compared as exact text. Inside lengths
    ''' also accept 10, 12, 15, 17, 20, 22 and 25. For example, "35" passes either way, "12" passes
    ''' only as an inside length, and "030" never passes.
    ''' </summary>
    Private Function IsValidLength(xx As String, IsInsideLength As Boolean) As Boolean
        Dim i1 As Integer
        If IsInsideLength Then
            Select Case xx
                Case "10", "12", "15", "17", "20", "22", "25"
                    IsValidLength = True
                    Exit Function
            End Select
        End If
        If xx = "27" Then
            IsValidLength = True
            Exit Function
        End If
        For i1 = 30 To 170 Step 5
            If CStr(i1) = xx Then
                IsValidLength = True
                Exit Function
            End If
        Next i1
        IsValidLength = False
    End Function

    ''' <summary>
    ''' Makes two passes over lv1: the first resets every row's image and cell colors, and the
    ''' second checks and imports each row. It stops at the first row InsertDevice rejects and jumps
    ''' to L3, which shows at most the count of refreshed rows.
    ''' </summary>
    Private Sub ImportCsvData()
        Dim ctr As Integer
        Dim KeineMeldung As Boolean
        Dim sUserId As String
        Dim infoline As String
        Dim IsError As Boolean
        Dim LastCtr As Integer

        Dim li As ListViewItem 'Zeile in lv1
        Dim sx1 As String
        Dim Qim As Boolean
        Dim Qit As Boolean
        Dim Qfi As Boolean
        Dim ix As Integer
        Dim iImpRslt As Integer 'Bildindex
        Dim sDevData As String 'Außenlänge;Innenlänge;Version
        Dim sLength As String 'Länge außen
        Dim sLengthInside As String 'Länge innen
        Dim sVersion As String 'Laufende Nummer
        Dim sSerial As String
        Dim sDesc As String 'Ausstattung
        Dim sListview As String ' Zu listview hinzufügen
        Dim lvImgIndex As Integer
        Dim iMaxCode As Integer
        Dim mHRV As Boolean 'HRV ändert sich mit der Version
        Dim iListviewsCounter(2) As Boolean
        Dim iImpreslTotal As Boolean
        Dim ImpCountInserted As Integer, ImpCountRefreshed As Integer, ImpCountDuplicateSN As Integer
        Dim ImpCountErrors As Integer, ImpCountNotExist As Integer
        ' These indexes follow the column order set in ReadCsvFileX. ColX_Ok reads the ninth
        ' column.
        Dim ColX_SN, ColX_Type, ColX_Number, ColX_Desc, ColX_Ok, ColX_Version, ColX_Length, ColX_InnerLength As Integer

        cmdOpenCSV.Enabled = False
        cmdImp.Enabled = False
        Application.DoEvents()
        ColX_SN = 0
        ColX_Type = 1
        ColX_Number = 2
        ColX_Length = 3
        ColX_InnerLength = 4
        ColX_Desc = 6
        ColX_Ok = 8
        ' If GetLoggedUser returns False, no row is processed and L3 only re-enables the buttons.
        If Not GetLoggedUser() Then GoTo L3
        sListview = ""
        sVersion = ""
        sLength = "0"
        sLengthInside = "0"
        sDesc = ""
        lv1.UnSelectAll()
        lv1.SortKey = -1
        Qfi = False 'Symbol zurückgesetzt
        For ctr = 0 To lv1.Count - 1
            li = lv1.ListItems(ctr)
            If li.ImageIndex <> 2 Then
                li.ImageIndex = 2
                Qfi = True
            End If
            ' Cell colors only show while UseItemStyleForSubItems is False, so it is turned off
            ' for the reset and back on afterwards.
            li.UseItemStyleForSubItems = False
            For ix = 0 To li.SubItems.Count - 1
                If li.SubItems(ix).BackColor <> lv1.BackColor Then
                    li.SubItems(ix).BackColor = lv1.BackColor
                End If
            Next ix
            li.UseItemStyleForSubItems = True
        Next ctr
        ' Waits only when at least one row image was actually reset.
        If Qfi Then pause(400)
        For ctr = 0 To lv1.Count - 1
            li = lv1.ListItems(ctr)
            ' Flag 1 tracks a valid serial and flag 2 a known type. Both start True for each row.
            iListviewsCounter(1) = True
            iListviewsCounter(2) = True
            IsError = False

            sSerial = Trim(li.SubItems(ColX_SN).Text)
            ' The serial must be exactly 8 characters and parse as hexadecimal through the &H
            ' prefix. For example, "00A1B2C3" passes, while "00A1B2CG" fails on the G.
            If Len(sSerial) <> 8 Then iListviewsCounter(1) = False
            If iListviewsCounter(1) Then
                If Not IsNumeric("&H" & sSerial) Then iListviewsCounter(1) = False
            End If
            Qim = False
            sDesc = li.SubItems(ColX_Ok).Text
            ' A ninth column ending in XL raises iMaxCode for several types; type "04", for
            ' example, goes from 500 to 2000.
            Qim = Strings.Right(sDesc, 2) = "XL"
            sx1 = Trim(li.SubItems(ColX_Number).Text)
            ' Only the first "GTE-" is removed, matching case exactly, to form sVersion.
            sVersion = Replace(sx1, "GTE-", "", 1, 1, CompareMethod.Binary)
            Qit = False
            sUserId = Trim(li.SubItems(ColX_Type).Text)
            ' Type codes are matched as exact text. An unknown code clears flag 2, which sends the
            ' row down the error path with its type cell colored red. Qit marks the two types
            ' whose device data is the version alone.
            Select Case sUserId
                Case "04" : iMaxCode = If(Qim, 2000, 500) : sListview = Format2("PG1", sVersion) : iImpRslt = 5 'ELS der Generation 1
                Case "08" : iMaxCode = 3000 : sListview = "PDA" : iImpRslt = 6
                Case "11" : iMaxCode = If(Qim, 3000, 500) : sListview = Format2(lg(18), sVersion) : iImpRslt = 7  'Knauf-ELS
                Case "12" : iMaxCode = If(Qim, 3000, 1000) : sListview = Format2(Trim(li.SubItems(5).Text), sVersion) : iImpRslt = 8  'HRV
                Case "13" : iMaxCode = If(Qim, 3000, 500) : sListview = Format2(Trim(li.SubItems(5).Text), sVersion) : iImpRslt = 9  'LSE
                Case "15" : iMaxCode = 1000 : sListview = Format2("ELS-P", sVersion) : iImpRslt = 10 'Smart
                Case "16" : iMaxCode = 32000 : sListview = Format2("DOM butler", sVersion) : iImpRslt = 11  'DOM butler
                Case "21" : Qit = True : iMaxCode = 3000 : sListview = Format2("Guardian", sVersion) : iImpRslt = 15 '------> Guardian
                Case "22" : Qit = True : iMaxCode = 3000 : sListview = Format2("Guardian Online", sVersion) : iImpRslt = 15
                Case "32", "34" : iMaxCode = 1000 : sListview = Format2(Trim(li.SubItems(5).Text), sVersion) : iImpRslt = 12  'Akademiemodell ACM
                Case "36", "3E", "3F" : iMaxCode = 3000 : sListview = Format2(Trim(li.SubItems(5).Text), sVersion) : iImpRslt = 12  'Akademiemodell ACM
                Case "3C" : iMaxCode = 32000 : sListview = Format2(Trim(li.SubItems(5).Text), sVersion) : iImpRslt = 12  'Akademiemodell ACM zyl.(braun)
                Case "40" : iMaxCode = 1000 : sListview = Format2("Protector Basic", sVersion) : iImpRslt = 13 'Protector Basic
                Case "41" : iMaxCode = 3000 : sListview = Format2("Protector Basic-plus", sVersion) : iImpRslt = 13  'Protector Basic-plus
                Case "47" : iMaxCode = 3000 : sListview = Format2("ELS Pro", sVersion) : iImpRslt = 16  '------Smart PLUS-------
                Case "49" : iMaxCode = 3000 : sListview = Format2("Protector", sVersion) : iImpRslt = 13
                Case "4B" : iMaxCode = 3000 : sListview = Format2("Protector Online", sVersion) : iImpRslt = 13
                Case "4D" : iMaxCode = 3000 : sListview = Format2("Protector BS", sVersion) : iImpRslt = 13
                Case "4F" : iMaxCode = 3000 : sListview = Format2("Protector BS Online", sVersion) : iImpRslt = 13
                Case Else : iListviewsCounter(2) = False : iImpRslt = 2  'Ungültiges ET
            End Select
            ' Removes one ".0" and one ".5" before the check. "27.5" becomes 27 and is accepted,
            ' while "32.5" becomes 32, is rejected and is sent as "0". A bad length never marks
            ' the row as an error.
            sLength = "0"
            sx1 = Trim(li.SubItems(ColX_Length).Text) 'Aussenlänge
            sx1 = Replace(sx1, ".0", "", 1, 1, CompareMethod.Binary)
            sx1 = Replace(sx1, ".5", "", 1, 1, CompareMethod.Binary)
            If IsNumeric(sx1) Then
                If IsValidLength(sx1, False) Then
                    sLength = sx1
                End If
            End If
            sLengthInside = "0"
            sx1 = Trim(li.SubItems(ColX_InnerLength).Text) 'Innenlänge
            sx1 = Replace(sx1, ".0", "", 1, 1, CompareMethod.Binary)
            sx1 = Replace(sx1, ".5", "", 1, 1, CompareMethod.Binary)
            If IsNumeric(sx1) Then
                If IsValidLength(sx1, True) Then
                    sLengthInside = sx1
                End If
            End If
            If iListviewsCounter(1) And iListviewsCounter(2) Then
                ' With the alternative header, the sheet's description column replaces the
                ' generated list text.
                If UseCustomDesc Then sListview = Trim(li.SubItems(ColX_Desc).Text)
                If Qit Then
                    sDevData = sVersion
                Else
                    ' For example, lengths 35 and 30 with version 7 give "35;30;7".
                    sDevData = sLength & ";" & sLengthInside & ";" & sVersion
                End If
                ' After a True result, KeineMeldung decides whether the row counts as inserted or
                ' as refreshed with its type's image. LastCtr is read only in the summary.
                If InsertDevice(sUserId, _
                                sSerial, _
                                sListview, _
                                sDevData, _
                                iMaxCode, KeineMeldung, LastCtr, UseCustomDesc) Then
                    If KeineMeldung Then
                        li.ImageIndex = 14
                        ImpCountInserted = ImpCountInserted + 1
                    Else
                        li.ImageIndex = iImpRslt
                        ImpCountRefreshed = ImpCountRefreshed + 1
                    End If
                Else
                    ' A False result highlights the failing row and stops the loop, so the rows
                    ' after it are not imported.
                    li.EnsureVisible()
                    li.Selected = True
                    li.Focused = True
                    GoTo L3
                End If
            Else
                ' Only the failing cells turn red. The row is counted as an error and the loop
                ' continues.
                li.UseItemStyleForSubItems = False
                If Not iListviewsCounter(1) Then
                    IsError = True
                    li.SubItems(ColX_SN).BackColor = Color.Red
                End If
                If Not iListviewsCounter(2) Then
                    IsError = True
                    li.SubItems(ColX_Type).BackColor = Color.Red
                End If
                li.ImageIndex = 4
                ImpCountErrors = ImpCountErrors + 1
            End If
            If Not IsError Then
                Application.DoEvents()
            End If
        Next ctr
        ' Without refreshed rows, the summary opens with either "no entries affected" or the skip
        ' count from LastCtr, then adds the inserted and error counts. Otherwise it opens with the
        ' refreshed count.
        If ImpCountRefreshed = 0 Then
            If LastCtr = 0 Then 'nix doing
                infoline = lg(20) & ": " & lg(21) 'Importresultat: Keine Einträge betroffen
            Else
                infoline = lg(20) & ": " & using1I(lg(40), LastCtr) '"Importresultat: Anzahl Einträge übersprungen (%1)
            End If
            If ImpCountInserted > 0 Then
                infoline = infoline & vbNewLine & using1I(lg(22), ImpCountInserted) 'Anzahl neu importierter Einträge: %1
            End If
            If ImpCountErrors > 0 Then
                infoline = infoline & vbNewLine & using1I(lg(23), ImpCountErrors) 'Anzahl fehlerhafter Einträge: %1
            End If
            If LastCtr > 0 Then
                infoline = infoline & vbNewLine & lg(25)
            End If
        Else
            infoline = lg(20) & ": " & vbNewLine
            infoline = infoline & using1I(lg(24), ImpCountRefreshed) & vbNewLine 'Anzahl bestehender Einträge aktualisiert: %1
            If LastCtr > 0 Then
                infoline = infoline & "(" & using1I(lg(40), LastCtr) & ")" & vbNewLine 'Anzahl übersprungener Einträge: %1
            End If
            If ImpCountInserted > 0 Then
                infoline = infoline & using1I(lg(22), ImpCountInserted) & vbNewLine 'Anzahl neu importierter Einträge: %1
            End If
            If ImpCountErrors > 0 Then
                infoline = infoline & using1I(lg(23), ImpCountErrors) & vbNewLine 'Anzahl fehlerhafter Einträge: %1
            End If
            infoline = infoline & lg(25)  'Import abgeschlossen.
        End If
        MsgBox(infoline, vbInformation, AppTitle)
        ' Marks the summary as shown so that L3, which the early jumps also reach, does not show a
        ' second message.
        iImpreslTotal = True
L3:
        ' Reached this way only through GoTo L3. The refreshed count so far is shown only when it
        ' is above zero.
        If iImpreslTotal = False Then
            If ImpCountRefreshed > 0 Then
                infoline = lg(20) & ": " & vbNewLine 'Importresultat:
                infoline = infoline & using1I(lg(24), ImpCountRefreshed) & vbNewLine 'Anzahl bestehender Einträge aktualisiert: %1
                infoline = infoline & lg(25) 'Import abgeschlossen.
                MsgBox(infoline, vbInformation, AppTitle)
            End If
        End If
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True
    End Sub

    Private Sub clientF_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim x0 As Integer
        Dim sTitle As String, sFilter As String
        ' The saved size is used only when it is larger than the design size, so the form never
        ' shrinks below it. For example, a saved width of 600 with a design width of 800 keeps
        ' 800.
        x0 = CInt(Val(GetSetting(AppTitle, "xSettings", "ClientWidthP", CStr(Width))))
        If x0 > Width Then Width = x0
        x0 = CInt(Val(GetSetting(AppTitle, "xSettings", "ClientHeightP", CStr(Height))))
        If x0 > Height Then Height = x0
        CenterToScreen()
        Text = AppTitle
        lblCount.Text = "" 'vbNullString
        lv1.SmallIcons = imgSmallIcons
        lv1.MultiSelect = False
        ' A single placeholder column and item fill the list until a file is read.
        lv1.ColumnHeaders.Add(lg(2)) 'Dateiname
        lv1.ListItems.Add(lg(3), 4) 'No files found
        lv1.FitColumnWidth0(0, 500)
        lv1.Sorting = SortOrder.Descending
        lv1.SortKey = 0
        dlgOpenCSV.DefaultExt = "csv"
        sTitle = lg(5) 'CSV Dateien
        sFilter = lg(6) 'Alle Dateien
        dlgOpenCSV.Filter = using2S("#|*.csv|#|*.*", sTitle, sFilter)
        cmdOpenCSV.Text = lg(26)
        cmdImp.Text = lg(27)
        cmdEsc.Text = lg(28)
        ' Stays disabled until a file has been read with at least one row.
        cmdImp.Enabled = False
    End Sub

    Private Sub clientF_FormClosing(sender As Object, _
                           e As System.Windows.Forms.FormClosingEventArgs) _
                           Handles MyBase.FormClosing
        ' Closing is refused with a beep while an open or import is running.
        If MousePointer <> 0 Then
            Beep()
            e.Cancel = True
            Return
        End If
        Dim y As Integer
        SaveSetting(AppTitle, "xSettings", "ClientWidthP", CStr(Width))
        SaveSetting(AppTitle, "xSettings", "ClientHeightP", CStr(Height))
        ' Widths are saved only when there is more than one column, so the placeholder column does
        ' not overwrite the saved width of column 0.
        If lv1.ColumnHeaders.Count > 1 Then
            For y = 0 To lv1.ColumnHeaders.Count - 1
                SaveSetting(AppTitle, _
                            "xSettings", _
                            "lvColWidth" & CStr(y), _
                            CStr(lv1.Columns(y).Width))
            Next y
        End If
    End Sub

    Private Sub clientF_FormClosed(sender As Object, _
                               e As FormClosedEventArgs) Handles MyBase.FormClosed
        DisposeClient()
    End Sub
End Class
