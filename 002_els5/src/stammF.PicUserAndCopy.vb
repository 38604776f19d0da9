' Shows and stores the picture of the record being edited, and copies data from one record so it
' can be pasted into another. Handle_PicUser takes an image from the clipboard or from a file
' chosen in a dialog and shows it in picUser through Load_Picture. Insert_PicUser writes that
' picture to the database as hex text split into fixed-size parts and commits once at the end.
' cmdCopy_Click fills the shared arrays arX, grX and zuX and writes a temp picture file;
' cmdPaste_Click reads them back into the fields, group lists, rights list and picture. The other
' handlers keep tab pages, lock state and button enablement in step and open modal helper forms.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class stammF
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Lets the user choose a picture for the record and shows it in picUser. Without an access
    ''' right above 1 for the selected master type it only beeps. An image on the clipboard is
    ''' offered first. Afterwards picUser.Tag holds the file path, "clipboard", or an empty string
    ''' if loading failed.
    ''' </summary>
    Private Sub Handle_PicUser()

        Dim NewPicExists As Boolean
        Dim PicFromClipboard As Boolean
        Dim PicDownLoad As String
        Dim LfdNr As String
        Dim RetVal As Integer
        LfdNr = ""
        PicDownLoad = ""

        ' Cleared on every call, including the early exit when the access right is missing.
        Valid_Picture = False
        If USER1.ZUGRIFFSRECHT(ZGR_STAMMTYP_0 + SelStammTypNr) <= 1 Then
            BeepZ()
            Exit Sub
        End If

        ' From here on any runtime error jumps to l1, which records the error and resumes at the
        ' next statement. RetVal is checked only after reading the clipboard image, so an error
        ' there aborts the method and an error anywhere else is passed over.
        On Error GoTo l1

        MousePointer = CONSTS.vbHourglass
        NewPicExists = STAMM1.PictureOnClipboard

        If NewPicExists Then
            ' Only Yes takes the clipboard image. No and Cancel both clear the clipboard and go on
            ' to the file dialog.
            If MsgBox1(LG(499), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then

                ' Reset so that a nonzero value after the next line can only come from the l1
                ' handler, meaning GetImage failed.
                RetVal = 0
                picTemp.Image = My.Computer.Clipboard.GetImage
                If RetVal Then
                    MsgBox1(LG(500) & vbCrLf & LfdNr, MsgBoxStyle.Exclamation, "")
                    My.Computer.Clipboard.Clear()
                    MousePointer = CONSTS.vbDefault
                    Exit Sub
                Else
                    My.Computer.Clipboard.Clear()
                    PicFromClipboard = True

                    ' This marker name tells Load_Picture and later Insert_PicUser that the image
                    ' has no file behind it. Insert_PicUser then renders picUser instead of
                    ' reading a file.
                    cDlg1Open.FileName = "clipboard"
                    ' Skips the file dialog and the folder bookkeeping.
                    GoTo NextTry
                End If
            Else
                My.Computer.Clipboard.Clear()
            End If
        End If
        ' Removes a clipboard marker left by an earlier call so the dialog does not start with it
        ' as the file name.
        If cDlg1Open.FileName = "clipboard" Then cDlg1Open.FileName = ""

        cDlg1Open.Title = LG(501)
        Dim sString As String : sString = "# (*.bmp;*.jpg;*.ico;*.png)|*.bmp;*.jpg;*.ico;*.png|# (*.*)|*.*"
        ' using2S puts the localized captions in place of each #, giving one image-type filter and
        ' one all-files filter.
        cDlg1Open.Filter = using2S(sString, LG(502), LG(345))
        cDlg1Open.FilterIndex = 1
        cDlg1Open.ShowReadOnly = True
        cDlg1Open.RestoreDirectory = False
        cDlg1Open.CheckFileExists = True
        cDlg1Open.FileName = ""

        ' The last picture folder is kept in the registry settings, one entry per form name, and
        ' defaults to AppDir0.
        PicDownLoad = GetSetting(AppTitle, "Settings", Name & "_PIC_Directory", AppDir0)
        cDlg1Open.InitialDirectory = PicDownLoad
        Dim DialogRes As DialogResult = cDlg1Open.ShowDialog
        DoEvents(False)
        Dim N_Canceled As Boolean = (DialogRes = System.Windows.Forms.DialogResult.Cancel)
        If Not N_Canceled Then
            Dim f As String = Extract_Pathname(cDlg1Open.FileName)
            ' Only a confirmed choice updates the stored folder, and only when a path part could
            ' be taken from the file name.
            If f <> "" Then SaveSetting(AppTitle, "Settings", Name & "_PIC_Directory", f)
        End If

        ' RestoreDirectory is False, so the dialog may change the working directory. It is set
        ' back to AppDir0 whether the user confirmed or cancelled.
        ChDrive(AppDir0)
        ChDir(AppDir0)

        If N_Canceled Then
            MousePointer = CONSTS.vbDefault
            Exit Sub
        End If

NextTry:

        picUser.Image = Nothing
        cmdPicUser.Visible = False

        ' Starts xTimer1, then loops with DoEvents until xTimer1(0, 2) returns True, so the form
        ' keeps processing messages while it waits with the picture box cleared.
        xTimer1(100, 1)
        While Not xTimer1(0, 2)
            DoEvents(True)
        End While
        ' On success the badge button is disabled. On failure the picture stays empty and
        ' cmdPicUser is shown again so the user can retry.
        If Load_Picture(picTemp, picUser, cDlg1Open.FileName, PicFromClipboard) Then
            picUser.Visible = True
            picUser.Tag = cDlg1Open.FileName
            cmdBadge.Enabled = False
        Else
            picUser.Tag = ""
            cmdPicUser.Visible = True
        End If
        MousePointer = CONSTS.vbDefault
        Exit Sub

l1:
        ' The error number and description are kept so the clipboard branch can show them.
        RetVal = Err.Number
        LfdNr = "<" & Err.Description & ">"
        Resume Next


    End Sub

    ''' <summary>
    ''' Stores the picture for StammNr and returns True only after Commit succeeds. A filename of
    ''' "-" only deletes the existing picture record. For "clipboard", an unreadable file or a file
    ''' over 32768 bytes, the shown picUser image is saved to a session temp file and stored
    ''' instead. The data is written as uppercase hex text, two characters per byte, in parts of
    ''' BLOCKLEN characters.
    ''' </summary>
    Private Function Insert_PicUser(ByVal StammNr As Integer, ByVal filename As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean

        Dim PicPath As String : PicPath = ""
        Dim PicLen As Integer
        Dim FT As Integer
        Dim PicData() As Byte
        Dim PicRect As Rectangle

        Dim BLOCKLEN As Integer
        Dim PartsPerChunk As Integer
        Dim BytesPerLine As Integer

        Dim LineBuffer() As String
        Dim l As Integer
        Dim li As Integer

        Dim LastLineSize As Integer
        Dim LfdNr As Integer
        Dim bLastLineValid As Boolean

        Dim RetVal As Integer
        Dim ErrText As String

        Dim Fields As String
        Dim Selektion As String
        Dim Statement As String
        Dim Debug_DBName_PhotoData As String
        Dim Debug_DBName_Photo As String
        Dim SaveMandantNr As Integer

        ' selecting and writing picture data

        Dim TblName As String
        Dim FieldNames As String
        Dim tbl_dim1 As Integer
        Dim tbl_dim2 As Integer
        Dim tarr(,) As String
        Dim rowCnt As Integer
        Dim ReachedEnd, UpdateRecOK As Boolean

        ' On the delete path PicLen stays 0, and only the lookup and the delete below run.
        If filename = "-" Then
            'Delete Picture
            ReDim PicData(0)
        Else

            ' BLOCKLEN is the number of hex characters per stored part. BytesPerLine is used as
            ' the upper bound of LineBuffer, so it sets how many parts fit.
            If USE_MSSQL Or USE_FBSQL Then
                BLOCKLEN = 6000
                BytesPerLine = 11
            Else
                BLOCKLEN = 8192
                BytesPerLine = 8
            End If

            ' Each byte takes two hex characters, so a part holds BLOCKLEN \ 2 bytes: 3000 or
            ' 4096.
            PartsPerChunk = BLOCKLEN \ 2
            If filename <> "clipboard" Then
                FT = FreeFile()
                ' The file is opened only to measure its length. If opening fails, PicPath stays
                ' empty and the rendered picture is used instead.
                On Error Resume Next
                FileOpen(FT, filename, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
                RetVal = Err.Number
                ErrText = "<" & Err.Description & ">"
                On Error GoTo 0
                If RetVal = 0 Then
                    PicLen = CInt(LOF(FT))
                    FileClose(FT)
                    ' A file within the limit is stored byte for byte as chosen. Larger files fall
                    ' back to the image shown in picUser.
                    If PicLen <= 32768 Then
                        PicPath = filename
                    End If
                End If
            End If

            If PicPath = "" Then
                ' picUser is drawn into a bitmap of its own size, and pixels in the control
                ' background colour are made transparent. The result replaces picUser.Image and is
                ' saved under a session-specific temp name.
                PicRect.Size = picUser.Size
                Dim bmp1 As New Bitmap(picUser.Width, picUser.Height)
                picUser.DrawToBitmap(bmp1, PicRect)
                'Making pic transparent
                bmp1.MakeTransparent(SystemColors.Control)
                picUser.Image = New Bitmap(CType(bmp1, Image))
                bmp1.Dispose()
                PicPath = AppDir & TS_SESSION_ID & "PicData1.$$$"
                picUser.Image.Save(PicPath)
            End If

            FT = FreeFile()
            FileOpen(FT, PicPath, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
            PicLen = CInt(LOF(FT))
            ' Even the re-rendered image can exceed the limit. The function then returns False
            ' before any database statement runs.
            If PicLen > 32768 Then FileClose(FT) : MsgBox1(LG(503) & vbCrLf & LG(504), MsgBoxStyle.Exclamation, "") : Exit Function

            ReDim PicData(PicLen - 1)
            ' PicData holds exactly PicLen bytes, at indexes 0 to PicLen - 1.
            FileGet_bArray(FT, PicData)

            FileClose(FT)
        End If

        TblName = "quadalin.Stamm_PicData"
        FieldNames = "StammNr"
        Selektion = "where StammNr=" & StammNr
        Statement = "" 'can stay empty, if fieldnames and selection is set
        tbl_dim1 = 1
        tbl_dim2 = 1
        ReDim tarr(tbl_dim1, tbl_dim2)
        ' Looks up StammNr in the header table. rowCnt tells whether a picture record already
        ' exists, which decides whether the old record is deleted and which statement receives
        ' MandantNr.
        If Not ReadXRowsXFields(TblName, FieldNames, Selektion, Statement, _
                    tbl_dim2, tbl_dim1, tarr, 100, rowCnt, ReachedEnd, 0, 0) Then
            tarr = Nothing
            PicData = Nothing
            Exit Function
        End If

        'Delete old picture data if a record exists
        If rowCnt > 0 Then
            ' MandantNr goes with at most one statement per call. On a pure delete it goes with
            ' the delete, on a replacement with the first part, and for a new record with the
            ' header insert. Every other statement gets -1.
            If filename = "-" Then
                Debug_DBName_Photo = Get_KartenName50(StammNr)
                SaveMandantNr = MandantNr
            Else
                Debug_DBName_Photo = ""
                SaveMandantNr = -1
            End If
            Statement = "delete from " & TblName & _
                            " where StammNr=" & StammNr
            ' If the delete fails, the function returns False.
            If Not SQL_ExecDeleteStatement(TBL_BILDDATEN, "", Debug_DBName_Photo, Statement, 100, UpdateRecOK, bediener, SaveMandantNr, False) Then
                tarr = Nothing
                PicData = Nothing
                Exit Function
            End If
        End If

        tarr = Nothing

        If filename = "-" Then
            'picture deleted, nothing to insert
        Else

            ReDim LineBuffer(BytesPerLine)

            li = 1
            LastLineSize = 1

            'line buffer allocation
            LineBuffer(li) = StringS("0", BLOCKLEN)

            ' Each byte fills the two characters at LastLineSize and LastLineSize+1. A zero byte
            ' leaves "00". Values 1 to 15 write one digit at the second position, so 0x0A gives
            ' "0A". Larger values write both digits, so 0xFF gives "FF".
            For l = 1 To PicLen
                Select Case PicData(l - 1)
                    Case 0
                    Case 1 To 15
                        Mid$(LineBuffer(li), LastLineSize + 1, 1) = Hex(PicData(l - 1))
                    Case Else
                        Mid$(LineBuffer(li), LastLineSize, 2) = Hex(PicData(l - 1))
                End Select

                ' A line holds PartsPerChunk bytes, so after that many, unless it was the last
                ' byte, a fresh zero-filled line starts. With BLOCKLEN 6000 that is 3000 bytes per
                ' line, so the 32768-byte limit needs 11 lines. With 8192 it is 4096 bytes per line
                ' and 8 lines.
                If l Mod PartsPerChunk = 0 And l < PicLen Then
                    li = li + 1 'new line
                    LineBuffer(li) = StringS("0", BLOCKLEN)
                    LastLineSize = 1
                Else
                    LastLineSize = LastLineSize + 2 '2 hex digits per byte
                End If
            Next l

            'last line fill
            LfdNr = LastLineSize - 1
            PicData = Nothing

            ' The header row holds the file name (or NULL through EncloseOrNull), the byte count,
            ' a timestamp and the user. In the non-MSSQL branch it is also the row that receives
            ' the picture columns.
            FieldNames = " (StammNr,PicFile_Name,PicFile_Len,LetzteAenderung_am,LetzteAenderung_von) "

            Fields = StammNr & "," & _
                       EncloseOrNull(filename) & "," & _
                       PicLen & "," & _
                       "now(*)," & _
                       AddHk(bediener)

            Debug_DBName_PhotoData = Get_KartenName50(StammNr)
            Statement = "insert into " & TblName & FieldNames & "values(" & Fields & ")"

            If rowCnt > 0 Then
                SaveMandantNr = -1
            Else
                SaveMandantNr = MandantNr
            End If

            ' Any failed statement calls Rollback and leaves through End2 with the result still
            ' False, so Commit is never reached after the earlier delete.
            If Not SQL_ExecInsertStatement(TBL_BILDDATEN, "", Debug_DBName_PhotoData, Statement, 0, UpdateRecOK, bediener, SaveMandantNr, False) Then
                Rollback()
                GoTo End2
            End If

            ' bLastLineValid is True when the last part is only partly filled. Only then is that
            ' part cut to LfdNr characters, the used length, because LastLineSize ends one past
            ' the last written character. Example: PicLen 7000 with 3000 bytes per part gives
            ' parts of 3000, 3000 and 1000 bytes, so LfdNr is 2000 and the third part is stored as
            ' 2000 characters. At PicLen 6000 the last part is full and is stored whole.
            bLastLineValid = ((PicLen Mod PartsPerChunk) <> 0)

            If USE_MSSQL Or USE_FBSQL Then

                'write line buffer
                TblName = "quadalin.Stamm_PicDataX"

                ' Each part becomes its own row, keyed by StammNr and the 1-based part number.
                For l = 1 To li 'parts

                    Fields = StammNr & "," & _
                           l & ","
                    If l = li And bLastLineValid Then
                        Fields = Fields & AddHk(Mid$(LineBuffer(l), 1, LfdNr))
                    Else
                        Fields = Fields & AddHk(LineBuffer(l))
                    End If

                    'insert picture parts
                    Statement = using2S("insert into # values (#)", TblName, Fields)
                    If l = 1 Then
                        If rowCnt > 0 Then
                            SaveMandantNr = MandantNr
                        Else
                            SaveMandantNr = -1
                        End If
                    Else
                        SaveMandantNr = -1
                    End If

                    If Not SQL_ExecInsertStatement(TBL_BILDDATEN, "", Debug_DBName_PhotoData, Statement, 0, UpdateRecOK, bediener, SaveMandantNr, False) Then
                        Rollback()
                        GoTo End2
                    End If

                Next l
            Else

                ' Here the parts go into columns of the header row, with column names built from
                ' the part number through str0(l, 2). There is one update per part.
                For l = 1 To li 'parts

                    If l = li And bLastLineValid Then
                        Fields = using2S("picdata_#='#'", str0(l, 2), Mid$(LineBuffer(l), 1, LfdNr))
                    Else
                        Fields = using2S("picdata_#='#'", str0(l, 2), LineBuffer(l))
                    End If

                    'update picture parts
                    Statement = using2S("update # set # ", TblName, Fields)
                    Statement = Statement & _
                        "where StammNr=" & StammNr

                    If l = 1 Then
                        If rowCnt > 0 Then
                            SaveMandantNr = MandantNr
                        Else
                            SaveMandantNr = -1
                        End If
                    Else
                        SaveMandantNr = -1
                    End If

                    If Not SQL_ExecUpdateStatement(TBL_BILDDATEN, "", Debug_DBName_PhotoData, Statement, 0, UpdateRecOK, bediener, SaveMandantNr, False) Then
                        Rollback()
                        GoTo End2
                    End If

                Next l

            End If 'SQL or ODBCtext

        End If

        ' Reached on the delete path and after all parts were written. A failed commit is rolled
        ' back and returns False.
        If Not Commit() Then
            Rollback()
            Exit Function
        End If

        Insert_PicUser = True

End2:

        ' Frees the hex lines both on success and after a rollback.
        LineBuffer = Nothing

    End Function

    ''' <summary>
    ''' When cbMandant raises ClickX, reloads device rights and group rights for StammNr, but not
    ''' while the form is being activated or deactivated.
    ''' </summary>
    Private Sub cbMandant_ClickX() Handles cbMandant.ClickX
        If Not (Activating Or Deactivating) Then
            Get_Device_Rechte_All(StammNr)
            Get_Gruppen_Rechte_All(StammNr)
        End If
    End Sub
    ''' <summary>
    ''' picGesperrt always mirrors the check box. During activation only the loaded state is kept in
    ''' Tag. Later changes run CheckGesperrtAndGueltig and disable the two print and check buttons.
    ''' </summary>
    Private Sub chkGesperrt_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkGesperrt.CheckStateChanged
        Dim Gesperrt As Boolean

        Gesperrt = chkGesperrt.CheckState = CheckState.Checked
        picGesperrt.Visible = Gesperrt
        If Activating Then
            chkGesperrt.Tag = CStr(chkGesperrt.CheckState)
        Else
            CheckGesperrtAndGueltig()
            cmdForm01.Enabled = False
            cmdHTSPrgChk.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Unchecked shows tab pages 1 to 3 and checked removes them; page 3 is shown only when
    ''' V10_VERSION is False. TabStammTabVisible records which pages are present, so no page is
    ''' inserted or removed twice.
    ''' </summary>
    Private Sub chkSetToFF_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSetToFF.CheckStateChanged

        If Deactivating = True Then Exit Sub

        Dim visible As Boolean = chkSetToFF.CheckState = CheckState.Unchecked

        If visible = True Then
            ' Pages are inserted in ascending order, so lower indexes already exist when pages 2
            ' and 3 go back to their fixed positions.
            If Not TabStammTabVisible(1) Then TabStamm.TabPages.Insert(1, Me._TabStamm_TabPage1) : TabStammTabVisible(1) = True
            If Not TabStammTabVisible(2) Then TabStamm.TabPages.Insert(2, Me._TabStamm_TabPage2) : TabStammTabVisible(2) = True
            If Not TabStammTabVisible(3) Then If Not V10_VERSION Then TabStamm.TabPages.Insert(3, Me._TabStamm_TabPage3) : TabStammTabVisible(3) = True
        Else
            If TabStammTabVisible(3) Then TabStamm.TabPages.Remove(Me._TabStamm_TabPage3) : TabStammTabVisible(3) = False
            If TabStammTabVisible(2) Then TabStamm.TabPages.Remove(Me._TabStamm_TabPage2) : TabStammTabVisible(2) = False
            If TabStammTabVisible(1) Then TabStamm.TabPages.Remove(Me._TabStamm_TabPage1) : TabStammTabVisible(1) = False
        End If

        ' chkGesperrt follows this box and is locked while it is checked. Changing its state here
        ' also runs chkGesperrt's own handler.
        chkGesperrt.CheckState = chkSetToFF.CheckState
        chkGesperrt.Enabled = visible

    End Sub

    ''' <summary>
    ''' The current txtEdit(5) text goes to abteilungF through Tag. On OK, the entry selected in its
    ''' list replaces the text.
    ''' </summary>
    Private Sub cmdAbt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAbt.Click

        Dim RetVal As DialogResult

        MousePointer = CONSTS.vbHourglass
        xSetFocus(cmdEsc, False)
        cmdAbt.Enabled = False
        abteilungF.Tag = txtEdit(5).Text
        DoEvents(False)
        RetVal = abteilungF.ShowDialog()
        DoEvents(False)
        If RetVal = System.Windows.Forms.DialogResult.OK Then
            With abteilungF
                txtEdit(5).Text = .lstFound.List(.lstFound.ListIndex)
            End With
        End If
        xSetFocus(txtEdit(5), False)
        cmdAbt.Enabled = True
        MousePointer = CONSTS.vbDefault

    End Sub
    ''' <summary>
    ''' Copies the chosen parts of the current record into the shared arrays arX, grX and zuX for
    ''' cmdPaste_Click. The flags as they stand after ChooseCopy decide what is copied; the picture
    ''' flag starts True only when a picture is shown. A zero result from ChooseCopy cancels.
    ''' </summary>
    Private Sub cmdCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCopy.Click

        Dim stmp As String
        Dim i As Integer
        Dim chk1 As Boolean
        Dim chk2 As Boolean
        Dim chk3 As Boolean
        Dim chk4 As Boolean
        Dim RetVal As Integer
        Dim LfdNr As String

        If picUser.Visible Then chk4 = True

        stmp = NameVorname(txtEdit(1).Text, txtEdit(2).Text)

        i = ChooseCopy(stmp, chk1, chk2, chk3, chk4)
        If i = False Then Exit Sub

        cmdPaste.Enabled = False
        cmdCopy.Enabled = False

        My.Computer.Clipboard.Clear()

        ' arX layout: 0 is the master-data flag, 1 to 6 and 8 to 11 are text fields (7 unused), 12
        ' is the remark, 13 and 14 are check states, 15 is the picture flag, 16 is the cbDADZ
        ' index and 17 is the extension check state.
        ReDim arX(17)
        If chk1 Then

            arX(0) = "1"

            arX(1) = txtEdit(1).Text
            arX(2) = txtEdit(2).Text
            arX(3) = txtEdit(3).Text
            arX(4) = txtEdit(4).Text
            arX(5) = txtEdit(5).Text
            arX(6) = txtEdit(6).Text
            arX(8) = txtEdit(8).Text
            arX(9) = txtEdit(9).Text
            arX(10) = txtEdit(10).Text
            arX(11) = txtEdit(11).Text
            arX(12) = txtBemerk.Text
            arX(13) = chkZEBuc.CheckState
            arX(14) = chkGesperrt.CheckState
            arX(16) = cbDADZ.ListIndex
            arX(17) = chkExtensionParticipation.CheckState

            ' A tab-separated text version of the same fields is also put on the clipboard as
            ' plain text.
            stmp = NameVorname(arX(1), arX(2)) & vbTab
            stmp = stmp & arX(3) & vbTab
            stmp = stmp & arX(4) & vbTab
            stmp = stmp & arX(5) & vbTab
            stmp = stmp & arX(6) & vbTab
            stmp = stmp & arX(8) & " " & arX(9) & vbTab
            stmp = stmp & arX(10) & " " & arX(11) & vbTab
            stmp = stmp & arX(12)

            My.Computer.Clipboard.SetText(stmp)
        Else
            arX(0) = "0"
        End If

        If chk2 Then
            With _lvGroup_1
                ' grX is 1-based and element 0 is unused. ReDim grX(0) means no groups were
                ' copied, which cmdPaste_Click detects through UBound.
                ReDim grX(.Count)

                For i = 1 To .Count
                    grX(i) = valI(.ListItems(i - 1).SubItems(1).Text, False)
                Next i

            End With
        Else
            ReDim grX(0)
        End If
        If chk3 Then

            With lvRechte
                ' zuX(i, 1) and zuX(i, 2) hold columns 1 and 3 of lvRechte row i. zuX(0, 0) means
                ' nothing was copied.
                ReDim zuX(.Count, 2)

                For i = 1 To .Count
                    zuX(i, 1) = valI(.ListItems(i - 1).SubItems(1).Text, False)
                    zuX(i, 2) = valI(.ListItems(i - 1).SubItems(3).Text, False)
                Next i
            End With
        Else
            ReDim zuX(0, 0)
        End If

        ' Becomes "1" only when the temp file was written and the image placed on the clipboard. A
        ' failed KillX or any error leaves "0".
        arX(15) = "0"
        If chk4 Then
            stmp = AppDir & TS_SESSION_ID & "PicData2.$$$"
            If Not KillX(stmp) Then Exit Sub
            On Error GoTo l1
            picTemp.Image.Save(stmp)
            My.Computer.Clipboard.SetImage(picTemp.Image)
            arX(15) = "1"
l0:
            Exit Sub
l1:         RetVal = Err.Number
            LfdNr = Err.Description
            Resume l0
        End If

        Exit Sub


    End Sub
    ''' <summary>
    ''' Applies the data stored by cmdCopy_Click to the current record. ExecutingPaste is True for
    ''' the whole run, including the exit through l0 after an assignment error.
    ''' </summary>
    Private Sub cmdPaste_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPaste.Click

        Dim stmp As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim GrpNr As Integer
        Dim eindeutigOK As Boolean

        MousePointer = CONSTS.vbHourglass

        cmdCopy.Enabled = False
        cmdPaste.Enabled = False

        ExecutingPaste = True

        Valid_Picture = False
        If arX(0) = "1" Then
            txtEdit(1).Text = arX(1)
            txtEdit(2).Text = arX(2)
            txtEdit(3).Text = arX(3)
            txtEdit(4).Text = arX(4)
            txtEdit(5).Text = arX(5)

            ' txtEdit(6) rule: an empty current value takes the copied one, and an empty copied
            ' value keeps the current one. Two different values are replaced only if the user
            ' answers Yes; the default button is No. Equal values leave eindeutigOK False, which
            ' changes nothing.
            txtEdit(6).Text = Trim$(txtEdit(6).Text)
            If txtEdit(6).Text = "" Then
                eindeutigOK = True
            Else

                If arX(6) = "" Then
                    eindeutigOK = False
                ElseIf txtEdit(6).Text <> arX(6) Then

                    TabStamm.SelectedTab = _TabStamm_TabPage0
                    Dim OldKarte As String, NewKarte As String
                    OldKarte = "( " & LG(1004) & "... )" & vbCrLf
                    NewKarte = karte & " : " & AddHk(txtEdit(6).Text)
                    eindeutigOK = (MsgBox1(OldKarte & using2S(LG(1001), NewKarte, AddHk(arX(6))), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes)
                End If
            End If

            If eindeutigOK Then txtEdit(6).Text = arX(6)

            ' chkZEBuc takes the copied state only when KOMGEH is True; otherwise it is cleared.
            If KOMGEH = True And arX(13) = "1" Then
                chkZEBuc.CheckState = CheckState.Checked
            Else
                chkZEBuc.CheckState = CheckState.Unchecked
            End If

            If arX(17) = "1" Then
                chkExtensionParticipation.CheckState = CheckState.Checked
            Else
                chkExtensionParticipation.CheckState = CheckState.Unchecked
            End If

            ' A disabled chkGesperrt, locked by chkSetToFF, keeps its current state.
            If chkGesperrt.Enabled Then
                If arX(14) = "1" Then
                    chkGesperrt.CheckState = CheckState.Checked
                Else
                    chkGesperrt.CheckState = CheckState.Unchecked
                End If
            End If

            ' Called directly because assigning an unchanged CheckState raises no event. This way
            ' picGesperrt and the dependent buttons are updated in every case.
            chkGesperrt_CheckStateChanged(chkGesperrt, New System.EventArgs())
            txtEdit(8).Text = arX(8)
            txtEdit(9).Text = arX(9)
            txtEdit(10).Text = arX(10)
            txtEdit(11).Text = arX(11)

            Check_Gueltig(False)

            txtBemerk.Text = arX(12)

        End If

        ' Group sync runs only when the groups tab is shown and groups were copied; an upper bound
        ' of 0 means none.
        i = UBound(grX)
        If TabStammTabVisible(1) And i > 0 Then

            'unselect all available groups
            _lvGroup_1.UnSelectAll()

            Dim ZuordList(i) As Integer
            ' ZuordList is a working copy, so matched entries can be zeroed without changing grX.
            Array.Copy(grX, ZuordList, grX.Length) ' copy group array into array with one field more

            Dim found As Boolean
            With _lvGroup_1
                'add missing groups to the person
                j = 1
                ' Pass over _lvGroup_1: a group found in ZuordList is kept and its entry zeroed.
                ' Any other group is focused and cmdGrpZuo(1) is clicked. j advances only for kept
                ' items, so the loop relies on the click taking the focused item out of this list.
                Do While j <= .Count

                    GrpNr = valI(.ListItems.Item(j - 1).SubItems(1).Text, False)
                    xSetFocused(.ListItems.Item(j - 1), True)

                    ' check whether the group is in ZuordList()
                    found = False
                    For k = 1 To i
                        If ZuordList(k) = GrpNr Then
                            ZuordList(k) = 0
                            found = True
                            Exit For
                        End If
                    Next k

                    If Not found Then
                        cmdGrpZuo_Click(cmdGrpZuo.Item(1), New System.EventArgs())
                        If ZuoErr Then GoTo l0
                    Else
                        ' cancel selection
                        .ListItems(j - 1).Selected = False
                        j = j + 1
                    End If

                Loop

            End With
            ' unselect all assigned groups
            _lvGroup_0.UnSelectAll()

            With _lvGroup_0
                'remove assigned groups that are in ZuordList
                j = 1
                ' Pass over _lvGroup_0: groups still nonzero in ZuordList, that is, copied but not
                ' already kept above, get cmdGrpZuo(0), again without advancing j. Example: copied
                ' groups 3 and 7 with 3 and 5 in _lvGroup_1 means 5 is clicked away, 3 is zeroed,
                ' and then 7 is clicked here.
                Do While j <= .Count

                    GrpNr = valI(.ListItems.Item(j - 1).SubItems(1).Text, False)
                    xSetFocused(.ListItems.Item(j - 1), True)

                    ' search if item is in selected Gruppennr
                    found = False
                    For k = 1 To i
                        If ZuordList(k) = GrpNr Then
                            found = True
                            Exit For
                        End If
                    Next k

                    'remove not desired group
                    If found Then
                        cmdGrpZuo_Click(cmdGrpZuo.Item(0), New System.EventArgs())
                        If ZuoErr Then GoTo l0
                    Else
                        .ListItems(j - 1).Selected = False
                        j = j + 1
                    End If

                Loop

            End With
        End If

        Dim szi1 As Integer
        Dim szi2 As Integer
        Dim gi As Integer

        i = UBound(zuX)
        ' Rights sync: an lvRechte row whose column-1 value matches a copied entry but whose
        ' column-3 value differs gets the copied value. This is done by focusing the matching
        ' lvZzone row and clicking cmdZzoneZuo. Rows with no copied match, and copied entries
        ' missing from lvRechte, are left alone.
        If TabStammTabVisible(2) And i > 0 Then


            lvRechte.UnSelectAll()
            lvZzone.UnSelectAll()

            With lvRechte
                For j = 1 To .Count

                    szi1 = valI(.ListItems(j - 1).SubItems(1).Text, False)
                    gi = valI(.ListItems(j - 1).SubItems(3).Text, False)
                    xSetFocused(.ListItems(j - 1), True)

                    For k = 1 To i

                        If zuX(k, 1) = szi1 Then
                            'item already existing on both sides
                            If zuX(k, 2) = gi Then Exit For

                            With lvZzone
                                For l = 1 To .Count
                                    szi2 = valI(.ListItems(l - 1).SubItems(1).Text, False)
                                    If szi2 = zuX(k, 2) Then
                                        xSetFocused(.ListItems(l - 1), True)
                                        cmdZzoneZuo_Click(cmdZzoneZuo, New System.EventArgs())
                                        .ListItems(l - 1).Selected = False
                                        If ZuoErr Then GoTo l0
                                        Exit For
                                    End If
                                Next l
                            End With
                            Exit For
                        End If

                    Next k

                    .ListItems(j - 1).Selected = False

                Next j

            End With
        End If

        ' The picture is loaded from the PicData2 temp file written by cmdCopy_Click, and that
        ' path becomes picUser.Tag.
        If arX(15) = "1" Then
            stmp = AppDir & TS_SESSION_ID & "PicData2.$$$"
            If FileExists(stmp, False) Then
                picUser.Image = Nothing
                cmdPicUser.Visible = False
                pause(100)
                If Load_Picture(picTemp, picUser, stmp, False) Then
                    picUser.Visible = True
                    picUser.Tag = stmp
                Else
                    picUser.Tag = ""
                    cmdPicUser.Visible = True
                End If
            End If
        End If
l0:
        ' Common exit, also reached when a group or zone assignment sets ZuoErr. chkSetToFF can be
        ' enabled only while _lvGroup_1 is empty and ZutrittsRechteCount is 0.
        If chkSetToFF.Visible Then chkSetToFF.Enabled = (_lvGroup_1.Count = 0 And ZutrittsRechteCount = 0)
        ExecutingPaste = False
        MousePointer = CONSTS.vbDefault

    End Sub
    ''' <summary>
    ''' Saves the selected tab index, marks Tag and UnloadMode as cancelled, and setting
    ''' DialogResult closes the modal form.
    ''' </summary>
    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        LastTabIndex = Me.TabStamm.SelectedIndex
        Me.Tag = "cancel"
        UnloadMode = UnloadModeEnum.ulCancel
        Me.DialogResult = DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Passes StammMandant to gueltigxF through Tag. ActualizeGueltig runs both before and after
    ''' the dialog, so its data is refreshed on both sides.
    ''' </summary>
    Private Sub cmdGUX_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGUX.Click

        If MousePointer <> CONSTS.vbDefault Then Exit Sub 'do not call gueltigxF during DB access in parent form
        MousePointer = CONSTS.vbHourglass

        ActualizeGueltig()

        Dim frm As New gueltigxF
        frm.Tag = CStr(StammMandant)
        frm.ShowDialog()
        DoEvents(False)
        frm.Unload()
        ActualizeGueltig()

        MousePointer = CONSTS.vbDefault

    End Sub

    ''' <summary>
    ''' Opens printbadgeF modally for StammNr and keeps the button disabled until it closes. Errors
    ''' while disposing the dialog are ignored.
    ''' </summary>
    Private Sub cmdBadge_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBadge.Click

        Dim frm As printbadgeF
        MousePointer = CONSTS.vbHourglass
        xSetFocus(cmdEsc, False)
        cmdBadge.Enabled = False
        frm = New printbadgeF
        frm.Tag = StammNr
        DoEvents(False)
        frm.ShowDialog()
        DoEvents(False)
        cmdBadge.Enabled = True
        xSetFocus(cmdBadge, False)
        MousePointer = CONSTS.vbDefault
        On Error Resume Next
        frm.Dispose()
        frm = Nothing

    End Sub
    ''' <summary>
    ''' Same pattern as cmdBadge_Click, but for printform01F, which is also unloaded before it is
    ''' disposed.
    ''' </summary>
    Private Sub cmdForm01_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdForm01.Click
        Dim frm As printform01F
        MousePointer = CONSTS.vbHourglass
        xSetFocus(cmdEsc, False)
        cmdForm01.Enabled = False
        frm = New printform01F
        frm.Tag = StammNr
        DoEvents(False)
        frm.ShowDialog()
        DoEvents(False)
        cmdForm01.Enabled = True
        xSetFocus(cmdForm01, False)
        MousePointer = CONSTS.vbDefault
        On Error Resume Next
        frm.Unload()
        frm.Dispose()
        frm = Nothing

    End Sub

End Class
