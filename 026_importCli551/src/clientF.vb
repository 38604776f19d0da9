' Loads a semicolon-, tab- or comma-separated text file into the list view lv1 and then imports
' its rows through InsertTransponder, marking each row with an icon and a colour. The open button
' reads the file with ReadCsvFile, which wraps ReadCsvFileX. That function checks the header,
' builds the columns and fills one list item per data line, prompting on bad lines. The import
' button runs ImportCsvData, which validates each row and counts new, existing and invalid
' entries. The MousePointer value doubles as a busy flag: the button handlers and FormClosing do
' nothing while it is non-zero, and each handler sets it back to 0 when done.
Imports System.Collections.Generic
Imports System.Text
Imports System.IO
Imports System.Linq
Imports System.Xml.Linq

Friend Class clientF

#Region " private menu data "


    ''' <summary>
    ''' Backing value for MousePointer. It is non-zero while an open or import is running.
    ''' </summary>
    Private FormMousePtr As Integer
    Private Property MousePointer() As Integer
        Get
            Return FormMousePtr
        End Get
        Set(ByVal Value As Integer)
            FormMousePtr = Value
            ' Only 0, 11 and 13 are accepted, mapped to the default, wait and app-starting
            ' cursors. Any other value raises run-time error 5 after the field has already been
            ' stored.
            Select Case FormMousePtr
                Case 0 : Me.Cursor = Cursors.Default
                Case 11 : Me.Cursor = Cursors.WaitCursor
                Case 13 : Me.Cursor = Cursors.AppStarting
                Case Else : Err.Raise(5)
            End Select
        End Set
    End Property

#End Region

 
    Public Sub xSetFocus()

        ' Pending messages are processed before activation, and any error from Activate is ignored
        ' so a caller never fails here.
        Application.DoEvents()
        On Error Resume Next
        Me.Activate()
        On Error GoTo 0

    End Sub

    ' try to determine source's format separator character
    Private Function CheckSeparator(ByVal sx As String) As String


        ' j counts semicolons, n2 tabs and n3 commas.
        Dim i As Integer, j As Integer, x As Integer
        Dim s As String, n1 As Integer, n2 As Integer, n3 As Integer

        s = Trim(sx)
        n1 = Len(s)
        For x = 1 To n1
            i = Asc(Mid$(s, x, 1))
            Select Case i
                Case 9 : n2 = n2 + 1    ' tab
                Case 44 : n3 = n3 + 1    ' ,
                Case 59 : j = j + 1    ' ;
            End Select
        Next
        ' Tab wins only when tabs strictly outnumber semicolons; any semicolon otherwise wins;
        ' comma is used only when neither applies. For "a,b<tab>c" there is one tab and no
        ' semicolon, so tab is chosen. With no separators at all the result falls back to ";".
        If n2 > j Then
            CheckSeparator = vbTab
        ElseIf j > 0 Then
            CheckSeparator = ";"
        ElseIf n3 > 0 Then
            CheckSeparator = ","
        Else
            CheckSeparator = ";"
        End If


    End Function

    ' check for any ascii < 32, except tab (chr(9))
    Private Function CheckAscii(ByVal sx As String) As String


        Dim s As String
        Dim i As Integer, j As Integer

        ' VB Trim removes spaces only, so leading or trailing tabs are kept and tested like any
        ' other character.
        s = Trim(sx)
        ' The empty string is the failure signal, so a blank or all-space line is rejected the
        ' same way as a line holding control characters.
        If Len(s) = 0 Then
            CheckAscii = ""
            Exit Function
        End If
        For i = 1 To Len(s)
            j = Asc(Mid$(s, i, 1))
            If j < 32 AndAlso j <> 9 Then
                CheckAscii = ""
                Exit Function
            End If
        Next
        CheckAscii = s


    End Function

    ' replace any ascii < 32 with "."
    Private Function ConvertAscii(ByVal sx As String) As String


        Dim s As String
        Dim i As Integer

        ' Unlike CheckAscii, tab is replaced here too, so the text shown in messages has no
        ' control characters at all.
        s = Trim(sx)
        If Len(s) = 0 Then
            ConvertAscii = ""
            Exit Function
        End If
        For i = 1 To Len(s)
            If Asc(Mid$(s, i, 1)) < 32 Then Mid$(s, i, 1) = "."
        Next
        ConvertAscii = s


    End Function


    Private Function FormatXX(ByVal sx As String) As String
        ' Trims the field, removes double quotes and turns single quotes into an acute accent, so
        ' no list cell holds either quote character.
        FormatXX = Replace(Replace(Trim(sx), Chr(34), ""), Chr(39), "´")
    End Function

    Private Function ReadCsvFileX(ByVal f As String) As Boolean

        Dim i As Integer, a() As String, s As String, b() As String, o As String
        Dim s1 As String
        Dim n1 As Integer, n2 As Integer, n3 As Integer, fo As Integer
        Dim m1 As MsgBoxResult

        ' Resets the list before reading, so an early exit leaves it empty rather than holding an
        ' earlier file's data.
        lv1.Clear(True) ' deletes the listview columns and all listitems.
        ReadCsvFileX = False


        ' The file is ANSI (Windows-1252), so the header check for "Händler" matches.
        a = System.IO.File.ReadAllLines(f, Encoding.GetEncoding(1252))

        ' An empty file gives an array with upper bound -1, and the function returns False without
        ' a message.
        If UBound(a) = -1 Then
            Exit Function
        End If

        ' check if first line has proper ascii characters
        s1 = CheckAscii(a(0))
        If s1 = "" Then
            m1 = MsgBox1(f & vbCrLf & vbCrLf & _
                         Using1I(lg(7), 1) & vbCrLf & _
                         "(" & ConvertAscii(a(0)) & ")", _
                         MsgBoxStyle.Exclamation, "")
            Exit Function
        End If

        ' check for separator character.
        o = CheckSeparator(s1)

        ' split the string(s) into array(s)
        b = Split(s1, o)

        ' bx turns True only when the header has exactly seven fields matching the expected texts
        ' in order. The fields are then swapped for the localised titles lg(8) to lg(14).
        Dim bx As Boolean = False

        If b.Length = 7 Then
            If b(0) = "T.-Serien-Nr." Then
                If b(1) = "T.-Typ" Then
                    If b(2) = "Nummer" Then
                        If b(3) = "Crypto-Modus" Then
                            If b(4) = "Typbeschreibung" Then
                                If b(5) = "Einsatzort/Kommission" Then
                                    If b(6) = "Händler" Then
                                        bx = True
                                        b(0) = lg(8)
                                        b(1) = lg(9)
                                        b(2) = lg(10)
                                        b(3) = lg(11)
                                        b(4) = lg(12)
                                        b(5) = lg(13)
                                        b(6) = lg(14)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If Not bx Then
            m1 = MsgBox1(f & vbCrLf & vbCrLf & _
                          Using1I(lg(7), 1) & vbCrLf & _
                          "(" & ConvertAscii(a(0)) & ")", _
                          MsgBoxStyle.Exclamation, "")
            Exit Function
        End If


        Dim vx As Integer
        ' n3 is the header's upper bound (6), and every data line must split into the same number
        ' of fields.
        n3 = UBound(b)
        For n1 = 0 To n3
            s1 = FormatXX(b(n1))
            ' Each column width comes from the lvColWidthN setting that FormClosing saves,
            ' defaulting to 120 and clamped to 50..200. A stored 30 becomes 50, and 250 becomes
            ' 200.
            vx = valI(GetSetting(AppTitle, "xSettings", "lvColWidth" & n1, "120"))
            If vx < 50 Then vx = 50
            If vx > 200 Then vx = 200
            lv1.ColumnHeaders.Add(s1, vx)
        Next


        ' Data starts at index 1. The message reports n1 + 1 so the user sees a 1-based line
        ' number.
        For n1 = 1 To UBound(a)
            s1 = CheckAscii(a(n1))
            If s1 = "" Then
                m1 = MsgBox1(f & vbCrLf & vbCrLf & _
                            Using1I(lg(7), n1 + 1) & vbCrLf & _
                            "(" & ConvertAscii(a(n1)) & ")", _
                             MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "")
                ' OK skips only this line; Cancel returns False, but rows added so far stay in the
                ' list.
                If m1 = MsgBoxResult.Cancel Then
                    Exit Function
                Else
                    Continue For
                End If
            End If

            b = Split(s1, o)

            If UBound(b) <> n3 Then
                m1 = MsgBox1(f & vbCrLf & vbCrLf & _
                            Using1I(lg(7), n1 + 1) & vbCrLf & _
                            "(" & ConvertAscii(a(n1)) & ")", _
                             MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "")
                If m1 = MsgBoxResult.Cancel Then
                    Exit Function
                Else
                    Continue For
                End If
            End If

            s1 = FormatXX(b(0))
            ' Every row starts with icon 2, the neutral icon that ImportCsvData later replaces.
            ' The returned index is used to address the sub-items.
            fo = lv1.ListItems.Add(s1, 2).Index

            For n2 = 1 To n3
                s1 = FormatXX(b(n2))
                lv1.xSubItems(fo, n2) = s1
            Next
        Next


        ReadCsvFileX = True


    End Function

    Private Function ReadCsvFile(ByVal f As String) As Boolean
        ' Any run-time error in ReadCsvFileX is reported with its number in hex and decimal. The
        ' function then returns its default False.
        On Error GoTo ERROR1

        ReadCsvFile = ReadCsvFileX(f)

EXIT_SUB1:
        Exit Function

ERROR1:
        Dim lX As Integer = Err.Number
        Dim s1 As String = Err.Description

        MsgBox1(Using2S(lg(37), Hex(lX), lX) & _
                vbCrLf & s1, MsgBoxStyle.Exclamation, "")

        Resume EXIT_SUB1

    End Function

    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.Close()
    End Sub

    Private Sub cmdOpenCSV_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOpenCSV.Click

        ' Static, so the folder chosen last is kept between clicks. The stored setting is read
        ' only on the first click and falls back to AppDir if that folder no longer exists.
        Static sPath As String = ""

        ' Busy guard: a second click while loading is ignored.
        If MousePointer <> 0 Then Exit Sub
        Dim m As System.Windows.Forms.DialogResult
        Dim bRead As Boolean

        MousePointer = 11

        If sPath = "" Then
            sPath = GetSetting(AppTitle, "xSettings", "LastOpenDir", AppDir0)
            If Not System.IO.Directory.Exists(sPath) Then
                sPath = AppDir
            End If
        End If


        With Me.dlgOpenCSV
            .Title = lg(4)
            .RestoreDirectory = False
            .ShowReadOnly = False
            .InitialDirectory = sPath
            .Multiselect = False
            m = .ShowDialog()


            If m = System.Windows.Forms.DialogResult.OK Then
                ' Removes the first case-insensitive occurrence of the bare file name from the
                ' full path, leaving the folder with its trailing separator. For example,
                ' C:\data\in.csv gives C:\data\.
                sPath = Replace(.FileName, .SafeFileName, "", 1, 1, vbTextCompare)
                SaveSetting(AppTitle, "xSettings", "LastOpenDir", sPath)
                ' With RestoreDirectory False the dialog can change the current directory, so
                ' drive and directory are set back to AppDir0 before reading.
                If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0) ' a path with a drive letter
                ChDir(AppDir0)
                lblCount.Text = ""
                lv1.Clear(False)
                Application.DoEvents()
                If ReadCsvFile(.FileName) Then
                    bRead = True
                End If
            End If

            ' The count label is refreshed even after Cancel, showing the current number of list
            ' items.
            lblCount.Text = Using1I(lg(15), lv1.Count)


            If m = System.Windows.Forms.DialogResult.OK Then
                ' Import is enabled only after a confirmed file whose reading was not stopped and
                ' that produced rows. On Cancel the button keeps its previous state.
                Me.cmdImp.Enabled = bRead AndAlso (lv1.Count > 0)
            End If

            MousePointer = 0
        End With


    End Sub

    Private Sub cmdImp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImp.Click

        ' The same busy guard as the open button; the wait cursor stays until EXIT_SUB1 resets it,
        ' on both normal and error paths.
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11
        On Error GoTo ERROR1

        ImportCsvData()

EXIT_SUB1:
        MousePointer = 0
        Exit Sub

ERROR1:
        Dim lX As Integer = Err.Number
        Dim s1 As String = Err.Description

        MsgBox1(Using2S(lg(37), Hex(lX), lX) & _
                vbCrLf & s1, MsgBoxStyle.Exclamation, "")


        ' ImportCsvData disables both buttons first, so an error in it would otherwise leave them
        ' disabled.
        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True
        Resume EXIT_SUB1
    End Sub

    ' ensure length at trans-(pass)word is correct
    ' also keep backward compat with ProM-lib
    Private Function IsValidLength(ByRef xx As String) As Boolean

        ' The ByRef argument is rewritten: "27" is accepted and changed to "30" for the caller.
        If xx = "27" Then
            xx = "30"
            Return True
        End If

        ' Otherwise only "30", "35", ... "170" are accepted, compared as exact text. "45" passes,
        ' while "47", "175" and "045" fail.
        Dim iX As Integer = 30
        While iX <= 170
            If CStr(iX) = xx Then Return True
            iX = iX + 5
        End While
        Return False

    End Function

    Private Sub ImportCsvData()

        Dim k As Integer
        Dim lvi As ListViewItem
        Dim sProd As String
        Dim sSn As String
        Dim bExists As Boolean
        Dim sNr As String
        Dim sCrypto As String
        Dim sLen As String
        Dim ix As Integer
        Dim f2 As Integer
        Dim f3 As Integer
        Dim f8 As Integer
        Dim inx As Integer
        Dim s1 As String
        Dim bValid As Boolean
        Dim bOK As Boolean ' icons were reset
        Dim trDef(2) As Boolean
        Dim lvCount As Integer
        Dim nExist As Integer
        Dim nInvalid As Integer
        Dim n1 As Integer
        Dim fx As Integer
        Dim pFilled As Boolean
        Dim iTitle As Integer
        Dim typ As Byte
        Dim sn1 As Boolean


        cmdOpenCSV.Enabled = False
        cmdImp.Enabled = False

        Application.DoEvents()

        ' column indexes in lv1
        f2 = 0 ' Chip-SerialNumber
        f3 = 1 ' Chip-Type
        f8 = 2 ' TAG-No (Trans-Pwd)

        n1 = 3 ' Crypto-Mode

        ' Rows are processed only when a user is logged in, sn1 comes back False and typ is at
        ' most 4. Otherwise control falls to IMPORT_DONE with nothing counted and no message.
        If GetLoggedUser() Then

            typ = Select_StammTypNr(Me.Text, iTitle, sn1)
            If Not sn1 Then


                If typ <= 4 Then

                    sProd = ""
                    sLen = ""

                    lv1.UnSelectAll()
                    ' Sorting is turned off before rows are visited by index.
                    lv1.SortKey = -1

                    ' bereinige Icons
                    bOK = False
                    ' Every row gets back icon 2 and the list's background colour, so marks from
                    ' an earlier import do not remain. A short pause follows only when at least
                    ' one icon actually changed.
                    For ix = 0 To lv1.Count - 1
                        lvi = lv1.ListItems(ix)
                        If lvi.ImageIndex <> 2 Then
                            lvi.ImageIndex = 2
                            bOK = True
                        End If
                        lvi.UseItemStyleForSubItems = False
                        For k = 0 To lvi.SubItems.Count - 1
                            If lvi.SubItems(k).BackColor <> Me.lv1.BackColor Then lvi.SubItems(k).BackColor = Me.lv1.BackColor
                        Next
                        lvi.UseItemStyleForSubItems = True
                    Next

                    If bOK Then pause(400)

                    For ix = 0 To lv1.Count - 1

                        lvi = lv1.ListItems(ix)

                        trDef(1) = True ' assume valid serial number
                        trDef(2) = True ' assume valid trans-typ
                        pFilled = False

                        sSn = Trim(lvi.SubItems(f2).Text)
                        ' A serial must be exactly 8 characters and readable as hex through the
                        ' "&H" prefix. "0A1B2C3D" passes, "0A1B2C3G" fails the hex test, and
                        ' "1234567" fails the length test.
                        If Len(sSn) <> 8 Then
                            trDef(1) = False
                        End If

                        If trDef(1) Then
                            If Not IsNumeric("&H" & sSn) Then
                                trDef(1) = False
                            End If
                        End If

                        sLen = Trim(lvi.SubItems(f8).Text) ' number


                        s1 = Trim(lvi.SubItems(f3).Text)

                        ' Each known type code picks a label built by Format2 from a fixed name
                        ' and the number field, plus the icon fx shown after a new insert. Any
                        ' other code marks the type invalid.
                        Select Case s1
                            Case "00"
                                sProd = Format2("Hitag-2", sLen)
                                fx = 5

                            Case "01"
                                sProd = Format2("Hitag-1", sLen)
                                fx = 6

                            Case "0C"
                                sProd = Format2("Hitag-S", sLen)
                                fx = 7

                            Case "2A"
                                sProd = Format2("EM4100/4102", sLen)
                                fx = 8

                            Case "2B"
                                sProd = Format2("EM4450/4550", sLen)
                                fx = 9

                            Case Else
                                trDef(2) = False
                                fx = 2

                        End Select


                        sCrypto = Trim(lvi.SubItems(n1).Text) ' crypto modus
                        ' "0" is kept only for codes "00" and "01" and becomes empty otherwise;
                        ' "1" is always kept. For code "01", values 2, 3 and 6 make the row
                        ' invalid, 4 and 5 are kept, and anything else becomes empty. Every other
                        ' code gets "0". So code "2A" with "7" becomes "0", and "0C" with "0"
                        ' becomes "".
                        Select Case sCrypto
                            Case "0"
                                If s1 = "00" OrElse s1 = "01" Then
                                Else
                                    sCrypto = ""
                                End If
                            Case "1"

                            Case Else
                                If s1 = "01" Then
                                    Select Case sCrypto
                                        Case "2" : trDef(2) = False
                                        Case "3" : trDef(2) = False
                                        Case "4", "5"
                                        Case "6" : trDef(2) = False
                                        Case Else : sCrypto = ""
                                    End Select
                                Else
                                    sCrypto = "0"
                                End If
                        End Select

                        ' skip invalid items
                        If Not (trDef(1) And trDef(2)) Then
                            lvi.UseItemStyleForSubItems = False
                            ' A crypto error colours the type cell.
                            If Not trDef(1) Then pFilled = True : lvi.SubItems(f2).BackColor = System.Drawing.Color.Red
                            If Not trDef(2) Then pFilled = True : lvi.SubItems(f3).BackColor = System.Drawing.Color.Red
                            lvi.ImageIndex = 4
                            nInvalid = nInvalid + 1
                            GoTo SKIP_ITEM
                        End If

                        ' When the insert fails, the row is selected and scrolled into view, and
                        ' the loop stops. bValid stays False, so only the short summary at
                        ' IMPORT_DONE can appear.
                        If Not InsertTransponder(typ, iTitle, s1, sSn, sProd, sLen, sCrypto, bExists, inx) Then
                            lvi.EnsureVisible()
                            lvi.Selected = True
                            lvi.Focused = True
                            GoTo IMPORT_DONE
                        End If


                        ' add item to listview with proper type annotation
                        If bExists Then
                            lvi.ImageIndex = 10 ' type exists
                            nExist = nExist + 1
                        Else
                            lvi.ImageIndex = fx
                            lvCount = lvCount + 1
                        End If

SKIP_ITEM:
                        ' Only rows that were not marked red let the UI refresh here.
                        If Not pFilled Then Application.DoEvents()

                    Next ' add til end of list

                    ' inx holds the value left by the last InsertTransponder call. The message has
                    ' one layout when nothing new was imported and another when at least one row
                    ' was.
                    If lvCount = 0 Then
                        If inx = 0 Then
                            s1 = lg(18) & ": " & lg(19)
                        Else
                            s1 = lg(18) & ": " & Using1I(lg(38), inx)
                        End If
                        If nExist > 0 Then
                            s1 = s1 & vbCrLf & Using1I(lg(20), nExist)
                        End If
                        If nInvalid > 0 Then
                            s1 = s1 & vbCrLf & Using1I(lg(21), nInvalid)
                        End If
                        If inx > 0 Then
                            s1 = s1 & vbCrLf & lg(23)
                        End If
                    Else
                        s1 = lg(18) & ": " & vbCrLf
                        s1 = s1 & Using1I(lg(22), lvCount) & vbCrLf
                        If inx > 0 Then
                            s1 = s1 & "(" & Using1I(lg(38), inx) & ")" & vbCrLf
                        End If
                        If nExist > 0 Then
                            s1 = s1 & Using1I(lg(20), nExist) & vbCrLf
                        End If
                        If nInvalid > 0 Then
                            s1 = s1 & Using1I(lg(21), nInvalid) & vbCrLf
                        End If
                        s1 = s1 & lg(23)
                    End If
                    MsgBox1(s1, MsgBoxStyle.Information, "")
                    bValid = True
                End If
            End If
        End If

IMPORT_DONE:
        ' update done
        If Not bValid Then
            If lvCount > 0 Then
                s1 = lg(18) & ": " & vbCrLf
                s1 = s1 & Using1I(lg(22), lvCount) & vbCrLf
                s1 = s1 & lg(23)
                MsgBox1(s1, MsgBoxStyle.Information, "")
            End If
        End If

        cmdOpenCSV.Enabled = True
        cmdImp.Enabled = True


    End Sub

    Private Sub clientF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim i As Integer
        Dim s As String, s1 As String

        ' A saved width or height is applied only when it is larger than the form's current size,
        ' so the form never shrinks below it.
        i = Val(GetSetting(AppTitle, "xSettings", _
                           "ClientWidthP", Me.Width))
        If i > Me.Width Then Me.Width = i


        i = Val(GetSetting(AppTitle, "xSettings", _
                           "ClientHeightP", Me.Height))
        If i > Me.Height Then Me.Height = i

        Me.CenterToScreen()

        Me.Text = AppTitle


        Me.lblCount.Text = ""


        ' init listview
        Me.lv1.SmallIcons = Me.imgSmallIcons
        Me.lv1.MultiSelect = False
        Me.lv1.ColumnHeaders.Add(lg(2))
        Me.lv1.ListItems.Add(lg(3), 4)
        Me.lv1.FitColumnWidth0(0, 500)
        Me.lv1.Sorting = System.Windows.Forms.SortOrder.Descending
        Me.lv1.SortKey = 0

        With Me.dlgOpenCSV
            .DefaultExt = "csv"
            s = lg(5) ' csv-Dateien
            s1 = lg(6) 'Alle Dateien
            ' The filter is built by Using2S from a pattern with two # marks and the two localised
            ' labels.
            .Filter = Using2S("# (*.csv)|*.csv|# (*.*)|*.*", s, s1)
        End With

        cmdOpenCSV.Text = lg(24)
        cmdImp.Text = lg(25)
        cmdEsc.Text = lg(26)

        ' Import stays disabled until cmdOpenCSV reads a file that yields rows.
        Me.cmdImp.Enabled = False

    End Sub

    Private Sub clientF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Closing is refused with a beep while an open or import is busy.
        If MousePointer <> 0 Then
            Beep()
            e.Cancel = True
            Exit Sub
        End If

        SaveSetting(AppTitle, "xSettings", _
                "ClientWidthP", Me.Width)
        SaveSetting(AppTitle, "xSettings", _
                "ClientHeightP", Me.Height)

        ' Column widths are saved only when more than one column exists, so the single placeholder
        ' column never overwrites the lvColWidthN values that ReadCsvFileX reads.
        If Me.lv1.ColumnHeaders.Count > 1 Then

            Dim ix As Integer
            For ix = 0 To Me.lv1.ColumnHeaders.Count - 1
                SaveSetting(AppTitle, "xSettings", "lvColWidth" & ix, _
                    CStr(Me.lv1.Columns.Item(ix).Width))

            Next

        End If

    End Sub

    Private Sub clientF_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' DisposeClient runs once the form has actually closed, after FormClosing has let the
        ' close go ahead.
        DisposeClient()
    End Sub


End Class ' clientF
