''' <summary>
''' A dialog for picking a validity period (start and end, to the minute) for the current stamm
''' record, which it checks against the periods already stored in quadalin.Stamm_GueltigX. The two
''' pickers' ValueChanged handlers keep the end at least one minute after the start. They use paired
''' flags so that each handler's own writes don't trigger the other. On OK, cmdOk_Click builds
''' database timestamp strings from the pickers and rejects start or end times for which
''' SelectMinutesToNow returns a positive value. It then calls Check_GueltigOk and closes with
''' DialogResult.OK only if no overlapping period is found.
''' </summary>
Friend Class gueltigx2F

    Public Sub Unload()
        Close()
    End Sub

    ''' <summary>
    ''' Holds the last code set through MousePointer; cmdOk_Click reads it as a busy flag.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Ensures the Load setup runs once per form instance; Disposed clears it.
    ''' </summary>
    Private FormLoaded As Boolean

    Private Property MousePointer As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal mp As Integer)
            FormMousePtr = mp
            ' Only codes 0, 11 and 13 map to a cursor; any other value raises error 5 after the
            ' field has already been stored.
            Select Case FormMousePtr
                Case 0 '0 = Standard (vbDefault)
                    Me.Cursor = Cursors.Default
                Case 11 '11 = Warten  (vbHourglass)
                    Me.Cursor = Cursors.WaitCursor
                Case 13 '13 = vbArrow oder ToolTip  vbAppStarting
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns True when no stored period for the record touches the new range. On overlap it
    ''' returns False and fills GuVonBis with the clashing periods, separated by commas. DbError is
    ''' set when the row read fails.
    ''' </summary>
    Private Function Check_GueltigOk(ByVal StammNr As Integer, _
                                           ByVal GuVonDB As String, _
                                           ByVal GuBisDB As String, _
                                           ByRef GuVonBis As String, _
                                           ByRef DbError As Boolean) As Boolean
        'erg: 1=Ok -  0=Gültigkeit checken/editieren (UeberschneidendeGueltigkeitenVorhanden) - ganz oben => Dbfehler=true 
        Dim rsTmp(,) As String
        Dim TabName As String = "quadalin.Stamm_GueltigX"
        Dim FieldNames As String = "Gueltig_von,Gueltig_bis"
        Dim WhereClause As String
        Dim AnzCols As Integer
        Dim AnzRowsDB As Integer
        Dim AnzRowsGot As Integer
        Dim TEMPV As String
        Dim StammNull As Boolean

        Dim ergGueltiggsscreen As String

        Dim NumOfRows As Integer = 0
        Dim bis As String


        WhereClause = WhereStammNr(stamm.StammNr)
        ' The first pass finds stored periods whose start or end falls inside the new range. For
        ' example, stored 10:00–12:00 against new 11:00–13:00 matches because 12:00 lies within
        ' it.
        WhereClause = WhereClause & using2S(" and ((Gueltig_von between # and #)", _
                                            Convert_DateTime(GuVonDB), _
                                            Convert_DateTime(GuBisDB))

        WhereClause = WhereClause & using2S(" or (Gueltig_bis between # and #))", _
                                            Convert_DateTime(GuVonDB), _
                                            Convert_DateTime(GuBisDB))

        'liest aus Stamm_Gueltig
        Dim SortFieldNames As String = ""


        ' DbError from this count is not checked here; a count of 0 leads into the containment
        ' test.
        NumOfRows = Get_Count(TabName, WhereClause, 0, DbError)
        '                                 schaut nach, ob Einträge schon vorhanden sind.
        If NumOfRows = 0 Then '     Keine Einträge vorhanden , ansonsten Abblkeich
            ' The second pass catches a stored period that fully encloses the new one, which the
            ' first pass misses. For example, stored 08:00–18:00 against new 10:00–11:00. If this
            ' count is nonzero, the rows are read with this containment clause.
            WhereClause = WhereStammNr(stamm.StammNr)
            WhereClause = WhereClause & using1S(" and ((Gueltig_von <= #)", Convert_DateTime(GuVonDB))
            WhereClause = WhereClause & using1S(" and (Gueltig_bis >= #))", Convert_DateTime(GuBisDB))
            'liest aus Stamm_Gueltig
            NumOfRows = Get_Count(TabName, WhereClause, 0, DbError)
            If NumOfRows = 0 Then
                Check_GueltigOk = True 'Wird gerade Neu angelegt (immer Ok)
                Exit Function
            End If
        End If

        AnzCols = 2
        ' Rows are read from index 1, so the array is sized NumOfRows+1 by 3, leaving index 0
        ' unused in both dimensions.
        ReDim rsTmp(NumOfRows, AnzCols)
        'liest aus Stamm_Gueltig
        If Not ReadXRowsXFields(TabName, FieldNames, WhereClause, SortFieldNames, _
                                AnzCols, NumOfRows, rsTmp, 0, AnzRowsDB, StammNull, 0, 0) Then
            rsTmp = Nothing
            DbError = True
            Exit Function
        End If

        ergGueltiggsscreen = ""
        ' AnzRowsDB, the number of rows actually read, drives the loop rather than the earlier
        ' count.
        For AnzRowsGot = 1 To AnzRowsDB
            If AnzRowsGot = 1 Then
                bis = ""
            Else
                bis = ", "
            End If
            TEMPV = DateTimeDbToGr(rsTmp(AnzRowsGot, 1)) & " ... " & DateTimeDbToGr(rsTmp(AnzRowsGot, 2))
            ergGueltiggsscreen = ergGueltiggsscreen & bis & TEMPV
        Next
        rsTmp = Nothing
        GuVonBis = ergGueltiggsscreen
        Check_GueltigOk = False '    Ja =>  Überschneidende Gültigkeit vorhanden (Warnung anzeigen)
    End Function

    Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim VonNew As String
        Dim BisNew As String
        Dim Yr As Integer
        Dim Mth As Integer
        Dim Dy As Integer
        Dim Hr As Integer
        Dim Mn As Integer
        Dim TEMPV As String
        Dim Akt As Integer
        Dim DbError As Boolean

        Dim ErgGueltigOk As Boolean
        Dim GuVonBis As String
        Dim VonBisGr As String

        ' A nonzero pointer means a previous click is still being handled, so a repeated click is
        ' ignored.
        If MousePointer <> 0 Then     '0 = Standard (vbDefault)    'vbHourglass  11
            Exit Sub
        End If
        MousePointer = 11
        '-----------------------------------------------------------
        'Stamm Gültigkeit X  Assign Daten
        '-----------------------------------------------------------
        If dtBis.Value < dtVon.Value Then
            xSetFocus(dtBis)
            MsgBox1(using2S(LG(1356), dtBis.Text, dtVon.Text), MsgBoxStyle.Exclamation) ' von > bis geht nicht
        Else
            'Termin Vom
            Yr = dtVon.Value.Year
            Mth = dtVon.Value.Month
            Dy = dtVon.Value.Day
            Hr = dtVon.Value.Hour
            Mn = dtVon.Value.Minute
            ' The start is stored at second 00. For example, a pick of 9:05 gives "…09:05:00".
            VonNew = Yr & "-" & str0(Mth, 2) & "-" & str0(Dy, 2) & " " & _
                         str0(Hr, 2) & ":" & str0(Mn, 2) & ":" & "00"
            ' A positive result rejects the start time; when DbError is set, nothing is shown and
            ' the dialog stays open.
            Akt = SelectMinutesToNow(VonNew, DbError)
            If Not DbError Then
                If Akt > 0 Then
                    xSetFocus(dtVon)
                    MsgBox1(using1S(LG(1357), dtVon.Text), MsgBoxStyle.Exclamation)
                    'Die Gültigkeit kann nur ab next. Minute ausgewählt werden: %1%
                Else
                    'Termin Bis
                    Yr = dtBis.Value.Year
                    Mth = dtBis.Value.Month
                    Dy = dtBis.Value.Day
                    Hr = dtBis.Value.Hour
                    Mn = dtBis.Value.Minute
                    ' The end is stored at second 59, so the range covers the whole of its last
                    ' minute, for example "…09:06:59".
                    BisNew = Yr & "-" & str0(Mth, 2) & "-" & str0(Dy, 2) & " " & _
                             str0(Hr, 2) & ":" & str0(Mn, 2) & ":" & "59"

                    Akt = SelectMinutesToNow(BisNew, DbError)
                    If Not DbError Then
                        If Akt > 0 Then
                            xSetFocus(dtBis)
                            MsgBox1(using1S(LG(1357), dtBis.Text), MsgBoxStyle.Exclamation)
                            'Die Gültigkeit kann nur ab next. Minute ausgewählt werden: %1%
                        Else
                            GuVonBis = ""

                            ' Only reached when both times pass the SelectMinutesToNow check; the
                            ' overlap list returned here is embedded in the warning.
                            ErgGueltigOk = Check_GueltigOk(stamm.StammNr, VonNew, BisNew, _
                                                           GuVonBis, DbError)
                            If Not DbError Then
                                If Not ErgGueltigOk Then
                                    VonBisGr = DateTimeDbToGr(VonNew) & " ... " & DateTimeDbToGr(BisNew)
                                    TEMPV = Get_KartenName50(stamm.StammNr) & vbCrLf & vbCrLf & _
                                            using2S(LG(1358), VonBisGr, GuVonBis) & vbCrLf & _
                                            "(" & LG(1262) & ")"
                                    xSetFocus(dtVon)
                                    MsgBox1(TEMPV, MsgBoxStyle.Exclamation)
                                Else
                                    'Speichern
                                    Me.DialogResult = Windows.Forms.DialogResult.OK
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Reset on every path so that the next click is accepted again.
        MousePointer = 0
    End Sub

    Private Sub gueltigx2F_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not FormLoaded Then
            '    '--------------------
            FormLoaded = True
            ' Runs only on the first Load, so the captions are set once per instance.
            CenterToParent()
            Me.Text = LG(525) & " - " & LG(526)  'Gültigkeit - kann gelesen werden
            frm1.Text = ""
            lblVon.Text = LG(525) & " :"
            lblBis.Text = LG(526)
            cmdOk.Text = LG(9)
            cmdEsc.Text = LG(10)

        End If
    End Sub

    Private Sub gueltigx2F_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub

    Private DisableVon As Boolean
    Private DisableBis As Boolean

    Private Sub dtVon_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtVon.ValueChanged
        ' Set while dtBis_ValueChanged writes dtVon, so that handler's change isn't bounced back.
        If DisableVon Then Exit Sub
        On Error Resume Next
        ' If the start reaches or passes the end, the end is moved to one minute after the start.
        ' For example, start 10:00 with end 09:30 gives end 10:01.
        If dtVon.Value >= dtBis.Value Then
            DisableBis = True
            dtBis.Value = dtVon.Value
            ' Both writes to dtBis raise its ValueChanged; DisableBis keeps them from adjusting
            ' dtVon. Errors such as exceeding the picker's range are ignored because of On Error
            ' Resume Next.
            dtBis.Value = DateAdd(DateInterval.Minute, 1, dtBis.Value)
            DisableBis = False
        End If
    End Sub

    Private Sub dtBis_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtBis.ValueChanged
        If DisableBis Then Exit Sub
        On Error Resume Next
        ' This mirrors the start handler: an end at or before the start pulls the start to one
        ' minute earlier. For example, end 10:00 gives start 09:59.
        If dtBis.Value <= dtVon.Value Then
            DisableVon = True
            dtVon.Value = dtBis.Value
            dtVon.Value = DateAdd(DateInterval.Minute, -1, dtVon.Value)
            DisableVon = False
        End If
    End Sub
End Class
