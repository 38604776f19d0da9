''' <summary>
''' Pops up one record's details and its picture. On the first Shown event the form's Tag string is
''' split into fixed-width fields that fill the labels. Get_PicData then rebuilds the stored picture
''' from database blocks into a temporary file, and Load_Picture shows it from there. The OK button
''' logs a summary line through onlineF and closes the form. The shared stammF_Count goes up on that
''' first Shown and down on FormClosed.
''' </summary>
Friend Class stammF
    Dim xareaDesc, StammDesc, erDatum As String
    Dim Minuten As Integer

    ''' <summary>
    ''' Makes the setup in Shown run only once, even if the event fires again.
    ''' </summary>
    Private ActivateDone As Boolean
    ''' <summary>
    ''' The bitmap is copied and the original disposed, so the file is released and KillX can delete
    ''' it on the next call; a load error is logged and the function returns False.
    ''' </summary>
    Private Function Load_Picture(FileName As String) As Boolean
        On Error GoTo L1
        Dim Pic As Bitmap
        Pic = Drawing.Bitmap.FromFile(FileName)
        picUser.Image = New Bitmap(Pic)
        Pic.Dispose()
        Load_Picture = True
        Exit Function
L0:     Exit Function
L1:
        Dim s As String = lg(145) & ": " & FileName & " - <" & Err.Description & ">"
        onlineF.AddToText(s, 12, False, False)
        Resume L0
    End Function
    ''' <summary>
    ''' Any error from Kill, such as a missing file, is swallowed and the function returns False.
    ''' </summary>
    Private Function KillX(f As String) As Boolean
        On Error GoTo L1
        Kill(f)
        KillX = True
        Exit Function
L0:     Exit Function
L1:     Dim ErrNum, ErrDesc
        ErrNum = Err.Number : ErrDesc = Err.Description
        Resume L0
    End Function

    ''' <summary>
    ''' Reads the picture's byte length first, then fetches it block by block. Each block arrives as
    ''' hex text with two characters per byte, is decoded and is appended to a binary temp file.
    ''' </summary>
    Private Function Get_PicData(StammNr As Integer) As Boolean
        Dim X, Slen, BlockNr, BlockLen, Flen As Integer
        Dim PicData(,) As String, cFelder, cRecords As Integer
        Dim Tablename, Felder, Where1, Suffix As String
        If USE_MSSQL Or USE_FBSQL Then
            BlockLen = 3000 ' Data is hex not binary
        Else
            BlockLen = 4096
        End If
        cFelder = 1 : cRecords = 1
        ReDim PicData(cRecords, cFelder)
        Tablename = "quadalin.Stamm_PicData"
        Felder = "picfile_len"
        Where1 = "where StammNr=" & StammNr
        Suffix = ""
        If Not ReadXRowsXFields(Tablename, Felder, Where1, Suffix, cFelder, cRecords, PicData, IGNORE_ROWNOTFOUND, False, X, False, 0) Then
            Erase PicData : Exit Function
        End If
        If X = 0 Then Erase PicData : Exit Function ' Not Found
        Slen = valI(PicData(1, 1))
        ' Example: Slen=7000 and BlockLen=3000 give BlockNr=3, and the last block reads (7000 Mod
        ' 3000)*2=2000 hex characters. With Slen=6000, BlockNr is also 3, but the third pass finds
        ' Flen=0 and leaves the loop after two full blocks.
        BlockNr = Slen \ BlockLen + 1

        Dim BD As String
        BD = AppDir & "PicData1.$$$"
        ' The old file is deleted first because Binary mode does not truncate, so bytes from a
        ' longer earlier picture would otherwise remain.
        Call KillX(BD)
        On Error GoTo L1
        Dim BDauf, Src, i, j, Value As Integer
        BDauf = FreeFile()
        FileOpen(BDauf, BD, OpenMode.Binary)
        If USE_MSSQL Or USE_FBSQL Then
            Tablename = "quadalin.Stamm_PicDataX"
        Else
            Tablename = "quadalin.Stamm_PicData"
        End If
        For j = 1 To BlockNr
            If USE_MSSQL Or USE_FBSQL Then
                Felder = "PicData"
                Where1 = using2I("where StammNr=# and BlockNr=#", StammNr, j)
            Else
                ' Here each block sits in its own column built from j, and Where1 keeps the
                ' StammNr filter from the length query.
                Felder = using1S("PicData_#", str0(j, 2))
            End If
            If j = BlockNr Then
                Flen = (Slen Mod BlockLen) * 2
                If Flen = 0 Then BlockNr = BlockNr - 1 : Exit For
            Else
                Flen = BlockLen * 2
            End If
            Dim Data1 As String = StrDup(Flen, Chr(0))
            If Not Read_BinData(Tablename, Felder, Where1, Data1, Flen, 0, False) Then FileClose(BDauf) : Exit Function
            Dim Data2 As String = StrDup(Flen \ 2, Chr(0))
            i = 1
            For Src = 1 To Flen Step 2
                Value = valB("&H" & Mid(Data1, Src, 2))
                Mid(Data2, i, 1) = Chr(Value) : i = i + 1
                ' After every 500 decoded bytes the UI is allowed to process events. If the form
                ' has been hidden in the meantime, the file is closed and True is returned without
                ' the picture being loaded.
                If i Mod 500 = 0 Then
                    If Me.Visible() Then
                        Application.DoEvents()
                    Else
                        FileClose(BDauf) : Get_PicData = True : Exit Function
                    End If
                End If
            Next Src
            FilePut(BDauf, Data2)
        Next j
        FileClose(BDauf)
        If Not Load_Picture(BD) Then Exit Function
        Get_PicData = True
        Exit Function
L0:     Exit Function
L1:
        Dim s As String = lg(145) & ": " & BD & " - <" & Err.Description & ">"
        onlineF.AddToText(s, 12, False, False)
        If BDauf <> 0 Then FileClose(BDauf)
        Resume L0
    End Function
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Dim s As String = ">>> " & lg(194) & "  >>> " & xareaDesc & " - "
        ' Minuten values -9, -8 and -7 select fixed texts; any other value is shown through hm60.
        If Minuten = -9 Then
            s = s & lg(226)
        ElseIf Minuten = -8 Then
            s = s & lg(224)
        ElseIf Minuten = -7 Then
            s = s & lg(212)
        Else
            s = s & lg(18) & " >>> " & hm60(Minuten)
        End If
        s = s & " - " & StammDesc
        onlineF.AddToText(s, 4, False, True)
        Me.Close()
    End Sub
    Private Sub stammF_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Draws a one-pixel red frame, inset by one pixel, around the client area.
        Dim p As New Pen(Color.Red, 1)
        Dim r As Rectangle
        r.X = 1 : r.Y = 1
        r.Height = Me.ClientRectangle.Height - 2
        r.Width = Me.ClientRectangle.Width - 2
        e.Graphics.DrawRectangle(p, r)
        p.Dispose()
    End Sub
    Private Sub stammF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Shown
        If Not ActivateDone Then
            ActivateDone = True
            Dim daten As String = Me.Tag
            Dim StammNr, xarea As Integer
            Dim xenddate As String
            ' Tag layout: characters 1–6 are the number, 7–8 the area, 9–12 the minutes, 13–31 a
            ' 19-character date, and the rest is the description.
            StammNr = valI(Mid(daten, 1, 6))
            xarea = valI(Mid(daten, 7, 2))
            Minuten = valI(Mid(daten, 9, 4))
            erDatum = Mid$(daten, 13, 19)
            StammDesc = Mid$(daten, 32)

            xareaDesc = AreaCtrl_AreaDesc(xarea)
            lblName.Text = StammDesc
            xenddate = ""
            ' The end date is shown only when SelectMinutesToNow returns a nonzero value for that
            ' date.
            If SelectMinutesToNow(erDatum) <> 0 Then xenddate = DateTimeDbToGr(erDatum, False)
            If Minuten = -9 Then
                lblZeit.Text = lg(226) & ".!"
            ElseIf Minuten = -8 Then
                lblZeit.Text = lg(224) & ".!"
            ElseIf Minuten = -7 Then
                lblZeit.Text = lg(228) & ".!"
            Else
                lblZeit.Text = lg(18) & " >>> " & hm60(Minuten)
            End If

            frmInfo.Text = " " & Format2(xareaDesc, xenddate) & " "
            Call Get_PicData(StammNr)
            picUser.Visible = True
            lblDateTime.Text = TagDatumZeit(False)
            Me.TopMost = True
            incrI(stammF_Count, 1)
        End If
    End Sub
    Private Sub stammF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim color12 As System.Drawing.Color = System.Drawing.ColorTranslator.FromOle(&HE0FFFF) ' lightyellow
        frmInfo.Text = ""
        frmInfo.BackColor = color12
        lblName.Text = ""
        lblName.BackColor = color12
        lblZeit.Text = ""
        lblZeit.BackColor = color12
        lblDateTime.Text = ""
        lblDateTime.BackColor = color12
        cmdOk.Text = lg(194)

    End Sub
    Private Sub stammF_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Balances the increment made in Shown, but only Shown's first pass increments.
        incrI(stammF_Count, -1)
    End Sub
End Class
