' Builds an identification badge for one record and prints it. Load reads card and photo sizes
' from the ini file, writing defaults back when missing, and fills the placeholder tables. Shown
' then runs ShowBadge, which scales the background, fills an RTF template through ConvertRTF,
' captures the rendered text from the screen and lays it over the background. If the template has
' a photo marker, the photo that Get_PicData saves to a temporary file goes at the marker's
' position. PrintBadge shows a print dialog and pd_PrintPage draws the layers, and the chosen
' printer is saved when the form closes.
Imports System.Drawing.Printing

Friend Class printbadgeF
    Private gImage2 As System.Drawing.Graphics
    Private gImage3 As System.Drawing.Graphics
    Private gImage4 As System.Drawing.Graphics
    Private ximage1 As System.Drawing.Image
    Private ximage2 As System.Drawing.Image
    Private ximage3 As System.Drawing.Image
    Private ximage4 As System.Drawing.Image
    ''' <summary>
    ''' Both arrays are used from index 1 to 14. dbField(i) is the placeholder name for column i of
    ''' the SELECT in ConvertRTF, so the two lists must stay in the same order; txField(i) is the
    ''' label text that replaces $(name).
    ''' </summary>
    Private dbField(14) As String
    Private txField(14) As String
    Private NameVorname As String
    Private LastUsedPrinterName As String
    Private StammNr As Integer
    Private StammTypNr As Integer
    Private picW As Integer
    Private picH As Integer
    Private pic2W As Integer
    Private pic2H As Integer
    ''' <summary>
    ''' Photo position in card pixels, set by ShowBadge and read by pd_PrintPage.
    ''' </summary>
    Private xpos As Integer
    Private ypos As Integer
    Private PicPosFound As Boolean

    ''' <summary>
    ''' Returns False when the read fails or no row exists for StammNr, leaving rtb1 with the
    ''' template unfilled. Otherwise it replaces $(name) with the label and #(name) with the
    ''' record's value throughout rtb1's RTF.
    ''' </summary>
    Private Function ConvertRTF(ByVal f As String) As Boolean
        Dim Tarray(,) As String

        Dim db_SELECT, db_WHERE, db_ORDER As String
        db_SELECT = "StammNr,ST_Beschreibung,TT_Beschreibung,KartenNr,Name,Vorname,Feld1,Feld2,Feld3,Gueltig_von,Gueltig_bis,Bemerkung,now(*),date(now(*))"
        db_WHERE = "where StammNr=" & StammNr
        db_ORDER = ""
        Dim nrec_read As Integer
        Dim reccnt, ncols As Integer
        Dim recflg As Boolean
        ' One row of 14 columns; Tarray(1, i) holds column i in db_SELECT order.
        reccnt = 1 : ncols = 14
        ReDim Tarray(reccnt, ncols)
        If ReadXRowsXFields("quadalin.VStamms", db_SELECT, db_WHERE, db_ORDER, ncols _
                   , reccnt, Tarray, 100, nrec_read, recflg) = False Then GoTo L99
        If nrec_read = 0 Then
            MsgBoxDbg("quadalin.VStamms." & using1I(LG(518), StammNr), MsgBoxStyle.Exclamation, "")
            GoTo L99
        End If
        ' With Name "X" and an empty Vorname this gives "X"; with Vorname "Y" it gives "X, Y". The
        ' result becomes the print job's document name.
        If Tarray(1, 6) = "" Then : NameVorname = Tarray(1, 5) : Else : NameVorname = Tarray(1, 5) & ", " & Tarray(1, 6) : End If

        ' Only the first 10 characters (the date part) of the validity columns are converted;
        ' column 13 keeps date and time.
        Tarray(1, 10) = DateDbToGr(Mid(Tarray(1, 10), 1, 10))
        Tarray(1, 11) = DateDbToGr(Mid(Tarray(1, 11), 1, 10))
        Tarray(1, 13) = DateTimeDbToGr(Tarray(1, 13))
        Tarray(1, 14) = DateDbToGr(Tarray(1, 14))

        ' These four labels depend on the record's type, so they are set here rather than once in
        ' Load.
        txField(2) = StringToRTF(xFeld(StammTypNr, 4)) 'TxtStammTyp
        txField(7) = StringToRTF(xFeld(StammTypNr, 1))
        txField(8) = StringToRTF(xFeld(StammTypNr, 2))
        txField(9) = StringToRTF(xFeld(StammTypNr, 3))
        Dim rtf, z1, z2 As String
        rtf = rtb1.Rtf
        ' Count -1 replaces every occurrence and CompareMethod.Text ignores case, so $(name) and
        ' $(NAME) both match. Values go through StringToRTF so that backslashes and braces cannot
        ' break the RTF.
        For i As Integer = 1 To 14
            z1 = "$(" & dbField(i) & ")"
            rtf = Replace(rtf, z1, txField(i), 1, -1, CompareMethod.Text)
            z1 = "#(" & dbField(i) & ")" : z2 = StringToRTF(Tarray(1, i))
            rtf = Replace(rtf, z1, z2, 1, -1, CompareMethod.Text)
        Next
        '#(BILD)
        z1 = "#(BILD)" : z2 = "\'a0"
        ' Only the first #(BILD) is replaced, case-sensitively, by character 160 (written as its RTF
        ' escape, as Mono's RTF reader takes a raw one for "?"), which ShowBadge
        ' searches for as the photo position. Any character 160 earlier in the text would be taken
        ' as the marker instead.
        rtf = Replace(rtf, z1, z2, 1, 1, CompareMethod.Binary)
        rtb1.Rtf = rtf
        ConvertRTF = True
        GoTo fin
fin:
        Exit Function
L99:    ConvertRTF = False
    End Function

    ''' <summary>
    ''' Escapes each character whose Asc code is below 32, above 122, or a backslash (92) as \'hh
    ''' with lowercase hex, and keeps the rest. Example: "a\b" becomes "a\'5cb". Because { (123) and
    ''' } (125) are above 122, they are escaped too and cannot open or close RTF groups.
    ''' </summary>
    Private Function StringToRTF(ByVal s As String) As String
        StringToRTF = ""
        Dim i, j As Integer
        For i = 1 To Len(s)
            j = Asc(Mid(s, i, 1))
            If j < 32 Or j > 122 Or j = 92 Then
                StringToRTF = StringToRTF & "\'" & LCase(hex0(j, 2))
            Else
                StringToRTF = StringToRTF & Chr(j)
            End If
        Next
    End Function

    ''' <summary>
    ''' Draws the badge at the page origin in three layers: the background scaled from its native
    ''' size to picW by picH, the captured text at the same size, and the photo at xpos, ypos when
    ''' one was found.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal ev As PrintPageEventArgs)

        Dim rect1 As New Rectangle()
        'Rectangle form the take portion of the page to print
        rect1.Location = New Point(0, 0)
        rect1.Size = ximage1.Size
        Dim rect1_1 As New Rectangle()
        'Rectangle corresponding to the size where the area to print has to be zommed or shrinked
        rect1_1.Location = New Point(0, 0)
        rect1_1.Size = New Size(picW, picH)
        ev.Graphics.DrawImage(ximage1, rect1_1, rect1, System.Drawing.GraphicsUnit.Pixel)

        rect1_1.Size = rect1.Size
        ev.Graphics.DrawImage(ximage3, rect1_1, rect1, System.Drawing.GraphicsUnit.Pixel)

        If PicPosFound = True AndAlso Not ximage2 Is Nothing Then
            rect1.Size = ximage2.Size
            ' Cuts the photo off at the card's bottom edge. With picH 203, ypos 150 and a photo
            ' 117 high, only 53 rows are drawn.
            If ypos + rect1.Height > picH Then rect1.Height = picH - ypos
            rect1_1.Size = rect1.Size

            rect1_1.Location = New Point(xpos, ypos)
            ev.Graphics.DrawImage(ximage2, rect1_1, rect1, System.Drawing.GraphicsUnit.Pixel)
        End If

        rect1 = New Rectangle
        rect1_1 = New Rectangle

        ' The badge is always one page.
        ev.HasMorePages = False

    End Sub

    ''' <summary>
    ''' Without a composed badge in pic1 it only beeps. Landscape and zero margins let pd_PrintPage
    ''' draw from the page corner.
    ''' </summary>
    Private Sub PrintBadge()

        Dim pd As PrintDocument = Nothing
        If pic1.Image Is Nothing Then : BeepZ() : Exit Sub

        End If
        Try
            pd = New PrintDocument()
            pd.DocumentName = NameVorname
            ' An empty name leaves the printer that PrintDocument chooses by default.
            If LastUsedPrinterName <> "" Then pd.PrinterSettings.PrinterName = LastUsedPrinterName
            pd.DefaultPageSettings.Landscape = True
            pd.PrinterSettings.FromPage = 1
            pd.PrinterSettings.ToPage = 1
            'setting PageSettings Margins to Zero
            pd.DefaultPageSettings.Margins.Left = 0
            pd.DefaultPageSettings.Margins.Top = 0
            pd.DefaultPageSettings.Margins.Right = 0
            pd.DefaultPageSettings.Margins.Bottom = 0
            Dim PDiag As New PrintDialog()
            PDiag.Document = pd
            Dim w As DialogResult = PDiag.ShowDialog()
            DoEvents(False)
            If w = System.Windows.Forms.DialogResult.OK Then
                ' The handler is attached only when the dialog returns OK; pd.Print raises
                ' PrintPage, which calls pd_PrintPage.
                AddHandler pd.PrintPage, AddressOf pd_PrintPage

                'printing pd document
                Application.DoEvents() ' otherwise the dialog may be partly closed
                pd.Print()
            End If
        Catch ex As Exception
            MsgBox1("An error occurred while printing.!" & vbNewLine & ex.ToString(), MsgBoxStyle.Exclamation)
        End Try
        ' Runs after a cancel or an error too, so the printer picked in the dialog is remembered
        ' for the next print and for FormClosing.
        If Not pd Is Nothing Then
            Try
                LastUsedPrinterName = pd.PrinterSettings.PrinterName
                RemoveHandler pd.PrintPage, AddressOf pd_PrintPage
                pd = Nothing
            Catch ex As Exception
                MsgBox1("An error occurred while disposing the PrintDocument.!" & vbNewLine & ex.ToString(), MsgBoxStyle.Exclamation)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Reads the photo length from quadalin.Stamm_PicData, then reads the photo in blocks of hex
    ''' text (two characters per byte). Each block is decoded and appended to a per-session
    ''' temporary file that ShowBadge loads. It returns False if no row exists or any read fails.
    ''' </summary>
    Private Function Get_PicData() As Boolean
        Dim nrec_read As Integer
        Dim recflg As Boolean
        Dim Tarray(,) As String

        Dim PicTbl As String
        Dim db_Data, SingleData As String
        Dim db_SELECT, db_WHERE, db_ORDER As String
        Dim PicFileName As String = ""
        Dim i, j, BlockLen As Integer
        Dim maxPICROW As Integer
        If USE_MSSQL Or USE_FBSQL Then ' MS SQLServer
            maxPICROW = 3000
        Else
            maxPICROW = 4096
        End If
        Dim nColumns As Integer = 2
        Dim recCnt As Integer = 1
        ReDim Tarray(recCnt, nColumns)
        PicTbl = "quadalin.Stamm_PicData"
        db_SELECT = "picfile_len,letzteaenderung_am"
        db_WHERE = "where StammNr=" & StammNr
        db_ORDER = ""
        If ReadXRowsXFields(PicTbl, db_SELECT, db_WHERE, db_ORDER, nColumns _
                      , recCnt, Tarray, 100, nrec_read, recflg) = False Then GoTo a99
        If nrec_read = 0 Then GoTo a99
        Dim picfile_len As Integer = valI(Tarray(1, 1))
        ' With picfile_len 10000 and blocks of 4096 this gives 3 blocks of 4096, 4096 and 1808
        ' bytes. With 8192 it also gives 3, but the last block is empty and the loop stops at it.
        Dim nBlocks As Integer = (picfile_len \ maxPICROW) + 1

        'save PicData to File
        PicFileName = AppDir & TS_SESSION_ID & "photo.$$$"
        KillX(PicFileName)
        Dim FreeF As Integer = FreeFile()
        FileOpen(FreeF, PicFileName, OpenMode.Binary)

        ' SQL Server and Firebird store one row per block, chosen by BlockNr. Other databases keep
        ' one row with a column per block, named PicData_ followed by str0(nblock, 2), under the
        ' WHERE clause from the first query.
        If USE_MSSQL Or USE_FBSQL Then ' MS SQLServer
            PicTbl = "quadalin.Stamm_PicDataX"
        Else
            PicTbl = "quadalin.Stamm_PicData"
        End If
        For nblock As Integer = 1 To nBlocks
            If USE_MSSQL Or USE_FBSQL Then ' MS SQLServer
                db_SELECT = "PicData"
                db_WHERE = using2I("where StammNr=# and BlockNr=#", StammNr, nblock)
            Else
                db_SELECT = using1S("PicData_#", str0(nblock, 2))
            End If
            If nblock = nBlocks Then
                ' BlockLen counts hex characters, twice the byte count; at most 8192, so the Short
                ' cast below holds it.
                BlockLen = (picfile_len Mod maxPICROW) * 2
                If BlockLen = 0 Then : nBlocks -= 1 : Exit For
                Else : db_Data = New String(ChrW(0), BlockLen)
                End If
            Else
                BlockLen = maxPICROW * 2
                db_Data = New String(ChrW(0), BlockLen)
            End If
            If Not Read_BinData(PicTbl, db_SELECT, db_WHERE, db_Data, CType(BlockLen, Short)) Then
                FileClose(FreeF) : GoTo a99
            End If
            ' Each pair of hex characters becomes one character, so SingleData is half as long as
            ' db_Data. FilePut in binary mode appends it at the current position, keeping the
            ' blocks in order.
            SingleData = StringC(ChrW(0), BlockLen \ 2)
            j = 1 : Dim I4 As Integer
            For i = 1 To BlockLen Step 2
                I4 = valHexStrB(Mid(db_Data, i, 2))
                Mid(SingleData, j, 1) = Chr(I4) : j += 1
            Next
            FilePut(FreeF, SingleData)
        Next
        FileClose(FreeF)
        Get_PicData = True
        GoTo fin
a99:    Get_PicData = False : Exit Function
fin:
        Exit Function

    End Function

    ''' <summary>
    ''' Returns the pixel width of s in xfont. Spaces are measured as dots because MeasureString
    ''' leaves out trailing spaces by default. Example: 57.86 becomes 5786 \ 100 = 57, minus 1 gives
    ''' 56. On error the fallback is 7 pixels per character, so "ab" gives 14.
    ''' </summary>
    Private Function TextWidth(ByVal g As System.Drawing.Graphics, ByVal xfont As System.Drawing.Font, ByVal s As String) As Integer
        On Error GoTo L1

        Dim sSize As New System.Drawing.SizeF
        Dim s1 As String = Replace(s, " ", ".")
        sSize = g.MeasureString(s1, xfont)
        Return ((sSize.Width * 100) \ 100) - 1

L0:     Exit Function
L1:     If DO_DEBUGMODE Then Dim err As String = Information.Err().Description : MsgBox1(using1S("Error in function TextWidth(#)", s) & vbCrLf & err, MsgBoxStyle.Exclamation, "DEBUGMODE")
        TextWidth = Len(s) * 7
        Resume L0
    End Function

    ''' <summary>
    ''' Returns False only when ConvertRTF fails. The rtb1 control must be visible on the screen
    ''' while its area is copied, because the text layer is taken with CopyFromScreen.
    ''' </summary>
    Private Function ShowBadge() As Boolean

        Dim bm_load As System.Drawing.Bitmap
        bm_load = CType(System.Drawing.Image.FromFile(AppDir & "badge.png"), Bitmap) ' Card1.cdr/Card1.svg 1050 x 680 pixel
        'Clone the loaded bitmap so the file we loaded it from can be overwritten
        Me.ximage1 = bm_load.Clone
        'Release the resources of the original bitmap.
        bm_load.Dispose()

        ' Stretching the background into pic1 and capturing pic1 with DrawToBitmap gives a picW by
        ' picH copy of the background, since Load sized pic1 to exactly that.
        pic1.SizeMode = PictureBoxSizeMode.StretchImage
        pic1.Image = New System.Drawing.Bitmap(ximage1)

        Dim rect1 As New Rectangle
        rect1.Size = pic1.Size
        Dim bm1 As New System.Drawing.Bitmap(picW, picH)
        pic1.DrawToBitmap(bm1, rect1)
        pic1.Image = New System.Drawing.Bitmap(bm1)
        bm1.Dispose()

        Dim BadgeFileRTF As String = AppDir & "badge.rtf"
        rtb1.LoadFile(BadgeFileRTF)
        If Not ConvertRTF(BadgeFileRTF) Then Return False
        Application.DoEvents()

        Dim g1 As Graphics = lbl1.CreateGraphics
        Dim s1 As String
        Dim w As Integer

        Dim picY As Integer 'Y-Position des Picture
        Dim xj, xi As Integer
        Dim ch As Integer
        ' Walks the plain text line by line. Each newline adds the height of its font to picY, and
        ' xi becomes the 0-based start of the next line. At the marker (160), the text from the
        ' line start up to the marker is selected and measured to give the photo's x position.
        ' Example: a newline at xj 5 and the marker at xj 12 select 6 characters starting at index
        ' 5.
        For xj = 1 To rtb1.Text.Length
            ch = Asc(Mid$(rtb1.Text, xj, 1))
            Select Case ch
                Case 10 ' newline
                    rtb1.SelectionStart = xj - 1
                    rtb1.SelectionLength = 1
                    picY += rtb1.SelectionFont.Height
                    xi = xj
                Case 160
                    rtb1.SelectionStart = xi
                    rtb1.SelectionLength = xj - (xi + 1)

                    lbl1.Font = rtb1.SelectionFont
                    lbl1.Text = rtb1.SelectedText
                    w = TextWidth(g1, lbl1.Font, lbl1.Text)

                    s1 = rtb1.Rtf
                    ' Removes the marker from the RTF so it is not rendered in the capture.
                    s1 = Replace(s1, "\'a0", "", 1, 1, CompareMethod.Text)
                    rtb1.Rtf = s1

                    PicPosFound = True
                    Exit For
            End Select
        Next
        g1.Dispose() : g1 = Nothing
        rtb1.SelectionStart = 0
        rtb1.SelectionLength = 0
        rtb1.Visible = True
        rtb1.Refresh()
        pause(150) ' sonst wird das Bild nicht erstellt
        Me.ximage3 = New System.Drawing.Bitmap(picW, picH)  ' Card1.cdr/Card1.svg 1050 x 680 pixel
        gImage3 = System.Drawing.Graphics.FromImage(ximage3)
        Dim cardSize As New Size(picW, picH)
        ' The form's position plus rtb1's offset is taken as rtb1's screen position, and a window
        ' covering it would be captured as well.
        gImage3.CopyFromScreen(Me.Left + rtb1.Left, Me.Top + rtb1.Top, 0, 0, cardSize)
        Dim bm As Bitmap = CType(ximage3, Bitmap)
        bm.MakeTransparent(Color.White)

        Me.ximage4 = New System.Drawing.Bitmap(pic1.Image) ' Card1.cdr/Card1.svg 1050 x 680 pixel
        gImage4 = System.Drawing.Graphics.FromImage(ximage4)
        ' The captured text goes onto the badge image, its white areas leaving the image unchanged:
        ' the text layer above (white made transparent) is drawn, since Mono's CopyFromScreen
        ' under X11 copies only (no SourceAnd).
        gImage4.DrawImage(ximage3, 0, 0)
        pic1.Image = New System.Drawing.Bitmap(ximage4)

        If PicPosFound = True AndAlso Get_PicData() Then
            Me.ximage2 = New System.Drawing.Bitmap(ximage4)
            gImage2 = System.Drawing.Graphics.FromImage(ximage2)
            Dim pic3 As Bitmap = CType(Image.FromFile(AppDir & TS_SESSION_ID & "photo.$$$"), Bitmap)
            ' Zoom fits the photo into pic2W by pic2H, keeping its aspect ratio. The unfilled
            ' border, in the control colour, is then made transparent so the badge shows through
            ' it.
            pic2.SizeMode = PictureBoxSizeMode.Zoom
            pic2.Image = New Bitmap(pic3)
            pic3.Dispose() : pic3 = Nothing
            rect1.Size = pic2.Size
            Dim pic4 As New Bitmap(pic2W, pic2H)
            pic2.DrawToBitmap(pic4, rect1)
            pic4.MakeTransparent(SystemColors.Control)
            pic2.Image = New Bitmap(pic4)
            pic4.Dispose() : pic4 = Nothing

            gImage2.DrawImage(pic2.Image, w, picY) ' ... (pic2.Image, X-Position des Picture, Y-Position des Picture  )
            pic1.Image = New Bitmap(ximage2)
            ximage2 = pic2.Image
            xpos = w
            ypos = picY
        End If
        rtb1.Visible = False
        pic1.Visible = True
        pic1.Refresh()
        DoEvents(False)
        Return True

    End Function

    ''' <summary>
    ''' The form's Tag must hold a numeric record number; any error goes to L0. Setting DialogResult
    ''' closes the form, with Cancel when ShowBadge fails.
    ''' </summary>
    Private Sub printbadgeF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Refresh()
        Application.DoEvents()
        On Error GoTo L0
        Dim LastProgStep As String = "Shown"
        StammNr = CInt(Me.Tag)
        StammTypNr = valI(stamm.StammTyp.Value)
        LastProgStep = "ShowBadge"
        If ShowBadge() = False Then Me.DialogResult = System.Windows.Forms.DialogResult.Cancel : Exit Sub
        LastProgStep = "PrintBadge"
        PrintBadge()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub
L0:     Display_ErrMsg(Err, Me.Name, LastProgStep, CStr(StammNr))
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Sizes come from the BadgeDefines section of the ini file, with defaults 85, 54, 23 and 31
    ''' written back when missing. Card sizes are clamped to 10 to 200 and photo sizes to 10 up to
    ''' the card size. Example: 85 and 54 give picW 321 and picH 203; 23 and 31 give pic2W 86 and
    ''' pic2H 117.
    ''' </summary>
    Private Sub printbadgeF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        pic1.Left = 1 : pic1.Top = 1
        Dim s1, s2, s3 As String
        s2 = "BadgeDefines" : s3 = "CardWidth"
        s1 = SearchIniString(ELS5_Inifile, s2, s3, "")
        If s1 = "" Then s1 = "85" : WriteIniString(ELS5_Inifile, s2, s3, s1)
        Dim CardWidth As Integer = valI(s1)
        If CardWidth < 10 Then CardWidth = 10
        If CardWidth > 200 Then CardWidth = 200
        s3 = "CardHeight" : s1 = SearchIniString(ELS5_Inifile, s2, s3, "")
        If s1 = "" Then s1 = "54" : WriteIniString(ELS5_Inifile, s2, s3, s1)
        Dim CardHeight As Integer = valI(s1)
        If CardHeight < 10 Then CardHeight = 10
        If CardHeight > 200 Then CardHeight = 200
        picW = (CardWidth * 3777) \ 1000
        picH = (CardHeight * 3777) \ 1000

        s3 = "PictureWidth" : s1 = SearchIniString(ELS5_Inifile, s2, s3, "")
        If s1 = "" Then s1 = "23" : WriteIniString(ELS5_Inifile, s2, s3, s1)
        Dim PictureWidth As Integer = valI(s1)
        If PictureWidth < 10 Then PictureWidth = 10
        If PictureWidth > CardWidth Then PictureWidth = CardWidth
        s3 = "PictureHeight" : s1 = SearchIniString(ELS5_Inifile, s2, s3, "")
        If s1 = "" Then s1 = "31" : WriteIniString(ELS5_Inifile, s2, s3, s1)
        Dim PictureHeight As Integer = valI(s1)
        If PictureHeight < 10 Then PictureHeight = 10
        If PictureHeight > CardHeight Then PictureHeight = CardHeight
        pic2W = (PictureWidth * 3777) \ 1000
        pic2H = (PictureHeight * 3777) \ 1000

        pic1.Width = picW : pic1.Height = picH
        pic2.Width = pic2W : pic2.Height = pic2H
        ' The form is 2 pixels larger than pic1, which sits at (1, 1), leaving room for the frame
        ' drawn in Paint. The rtb1 control overlays pic1 exactly, so the screen capture lines up
        ' with the background.
        Me.Size = New Size(picW + 2, picH + 2)
        rtb1.Size = pic1.Size
        rtb1.Location = pic1.Location
        CenterToParent()

        LastUsedPrinterName = ""
        Dim LastUsedPrinterDeviceName As String = GetSetting(AppTitle, "Settings", "printbadgeF_PrnDeviceName", "")
        ' The saved printer is used only if it is still installed; otherwise the name stays empty.
        For i As Integer = 0 To PrinterSettings.InstalledPrinters.Count - 1
            If PrinterSettings.InstalledPrinters(i) = LastUsedPrinterDeviceName Then
                LastUsedPrinterName = LastUsedPrinterDeviceName
            End If
        Next

        dbField(1) = "StammNr"
        dbField(2) = "ST_Beschreibung"
        dbField(3) = "TT_Beschreibung"
        dbField(4) = "KartenNr"
        dbField(5) = "Name"
        dbField(6) = "Vorname"
        dbField(7) = "Feld1"
        dbField(8) = "Feld2"
        dbField(9) = "Feld3"
        dbField(10) = "Gueltig_von"
        dbField(11) = "Gueltig_bis"
        dbField(12) = "Bemerkung"
        dbField(13) = "now(*)"
        dbField(14) = "date(now(*))"

        ' Labels 2, 7, 8 and 9 depend on the record's type and are filled in ConvertRTF.
        txField(1) = StringToRTF(LG(522)) 'Nr.
        txField(2) = "" 'Type
        txField(3) = StringToRTF(LG(523)) 'Typ
        txField(4) = StringToRTF(karte) 'Card
        txField(5) = StringToRTF(LG(3)) 'Name
        txField(6) = StringToRTF(LG(509)) 'First Name
        txField(7) = ""
        txField(8) = ""
        txField(9) = ""
        txField(10) = StringToRTF(LG(525)) 'Valid from
        txField(11) = StringToRTF(LG(526)) 'Valid until
        txField(12) = StringToRTF(LG(527)) 'Remarks
        txField(13) = StringToRTF(LG(208)) 'Last change on
        txField(14) = StringToRTF(LG(452)) 'Created
    End Sub


    ''' <summary>
    ''' Draws a 1-pixel frame inside the form's edge.
    ''' </summary>
    Private Sub printbadgeF_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.DrawRectangle(Pens.Brown, 0, 0, Me.Width - 1, Me.Height - 1)
    End Sub

    ''' <summary>
    ''' Saves the last printer, even an empty name, and releases the Graphics objects made in
    ''' ShowBadge.
    ''' </summary>
    Private Sub printbadgeF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveSetting(AppTitle, "Settings", "printbadgeF_PrnDeviceName", LastUsedPrinterName)
        If gImage2 IsNot Nothing Then gImage2.Dispose()
        If gImage3 IsNot Nothing Then gImage3.Dispose()
        If gImage4 IsNot Nothing Then gImage4.Dispose()
        gImage2 = Nothing : gImage3 = Nothing : gImage4 = Nothing
        ximage1 = Nothing : ximage2 = Nothing : ximage3 = Nothing : ximage4 = Nothing
    End Sub

    ''' <summary>
    ''' Prints again from the images already composed, without reloading the record or the template.
    ''' </summary>
    Private Sub pic1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic1.DoubleClick

        PrintBadge()

    End Sub

End Class
