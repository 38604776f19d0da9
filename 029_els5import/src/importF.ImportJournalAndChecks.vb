' Database helpers for the import dialog: clearing table rows (optionally for one MandantNr only),
' writing a journal row and an import event after an import, encoding strings as literals for the
' active SQL dialect, replacing one entry in a comma-separated value list, and checking whether a
' reader, group or card number already exists. All database work goes through SendWsqlExec,
' Get_Count, Get_Field, Get_Result and Commit. The writing helpers end with Commit, and on MSSQL
' they wrap inserts of explicit key values in SET IDENTITY_INSERT ON/OFF. Each Boolean function
' reports success through its result, which stays False on every early exit.
Imports skctrl
Imports hli2odbc

''' <summary>
''' Hauptdialog für Import
''' </summary>
Partial Friend Class importF
	Inherits System.Windows.Forms.Form

  '########################################################################
	Public WithEvents _txtElsDb_0 As System.Windows.Forms.TextBox
	Public WithEvents _txtElsDb_1 As System.Windows.Forms.TextBox
	Public WithEvents _cmdElsDb_0 As System.Windows.Forms.Button
	Public WithEvents _cmdElsDb_1 As System.Windows.Forms.Button
	Public WithEvents _Picture1_0 As System.Windows.Forms.PictureBox
	Public WithEvents _txtName_0 As System.Windows.Forms.TextBox
	Public WithEvents _txtName_1 As System.Windows.Forms.TextBox
	Public WithEvents _txtCode_0 As System.Windows.Forms.TextBox
	Public WithEvents _txtCode_1 As System.Windows.Forms.TextBox
	Public WithEvents _Picture1_1 As System.Windows.Forms.PictureBox
	Public WithEvents _lblElsDb_6 As System.Windows.Forms.Label
	Public WithEvents _lblElsDb_0 As System.Windows.Forms.Label
	Public WithEvents _lblElsDb_1 As System.Windows.Forms.Label
	Public WithEvents _lblElsDb_2 As System.Windows.Forms.Label
	Public WithEvents _lblElsDb_3 As System.Windows.Forms.Label
	Public WithEvents _lblElsDb_7 As System.Windows.Forms.Label
	Public WithEvents _lblElsDb_8 As System.Windows.Forms.Label
	Public WithEvents _lblElsDb_9 As System.Windows.Forms.Label
	Public WithEvents _lblElsDb_4 As System.Windows.Forms.Label
	Public WithEvents _lblElsDb_5 As System.Windows.Forms.Label
	Public WithEvents Picture1 As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
  '########################################################################

	Public Property MousePointer() As Integer
		Get
			MousePointer = FormMousePtr
		End Get
		Set(ByVal Value As Integer)
			FormMousePtr = Value
			' Only the codes 0, 11 and 13 map to a cursor; any other value is still stored in
			' FormMousePtr before Err.Raise(5) raises a run-time error.
			Select Case FormMousePtr
				Case 0
					Cursor = Cursors.Default
				Case 11
					Cursor = Cursors.WaitCursor
				Case 13
					Cursor = Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
		End Set
	End Property

	'neu 5.6.2.3 	'OK
	'alt 	'OK
	Private Function DeleteFromTable(ByVal xxtable As String, ByVal IsMandantImport As Boolean, ByVal MandantNr As Integer, ByRef recfound As Integer) As Boolean
		Dim xsql As String
		Dim ret As Integer
		Dim ok As Boolean
		Dim test As Boolean
    ' The same string serves as both the count target and the delete target, so the MandantNr
    ' filter limits both the count and the delete.
    If IsMandantImport Then
			xsql = xxtable & " where MandantNr=" & MandantNr
		Else
			xsql = xxtable
		End If
		recfound = Get_Count(xsql, 0, test, "")
		' A failed count returns False before anything is deleted.
		If test Then
			DeleteFromTable = False 'error !
			Exit Function
		End If
		' An empty selection skips both delete and Commit and still returns True, with recfound
		' set to 0.
		If recfound Then
			ok = SendWsqlExec("EXECUTE IMMEDIATE delete from " & xsql, ret, 100, test)
			If Not ok Then
				DeleteFromTable = False
				Exit Function
			End If
			ok = Commit()
			If Not ok Then
				DeleteFromTable = False
				Exit Function
			End If
		End If
		DeleteFromTable = True
	End Function

	'neu 5.6.2.3
	Private Function WriteImportJournal(ByVal MaxLfdNrJr As Integer, ByVal MaxMndtSourceDb As Integer) As Boolean
		Dim xsql, r1, f2, v1, cc As String
		Dim ret, jrMandant As Integer
		Dim ok, test As Boolean

    ' The new journal LfdNr is one past the maximum passed in; for example, 41 gives 42.
    MaxLfdNrJr = MaxLfdNrJr + 1

    ' A source with more than one mandant is journaled under MandantNr 0, otherwise under 1.
    If MaxMndtSourceDb > 1 Then
      jrMandant = 0 'System-Journal
    Else
      jrMandant = 1 'Mandant-Journal
    End If

    ' On MSSQL an explicit LfdNr can only be inserted while IDENTITY_INSERT is on; it is switched
    ' off only after a successful insert.
    If USE_MSSQL Then
      xsql = "SET IDENTITY_INSERT quadalin.Journal ON"
      ok = SendWsqlExec(xsql, ret, 0, test)
      If Not ok Then
        Exit Function
      End If
    End If

    r1 = "quadalin.Journal"
    ' The Vorgang column receives the form's caption, passed through CheckSql and AddHk.
    cc = AddHk(CheckSql(Me.Text))
    f2 = "LfdNr,Datum,SQL_Aktion,Vorgang,Bediener,MandantNr"

    v1 = MaxLfdNrJr & ",now(*),'O'," & cc & ",'DOM'," & jrMandant

    xsql = "EXECUTE IMMEDIATE insert into " & r1
    xsql = xsql & " (" & f2 & ") values (" & v1 & ")"
    ok = SendWsqlExec(xsql, ret, 0, test)

    ' A failed insert returns False without Commit.
    If ok Then
      If USE_MSSQL Then
        xsql = "SET IDENTITY_INSERT quadalin.Journal OFF"
        ok = SendWsqlExec(xsql, ret, 0, test)
        If Not ok Then
          Exit Function
        End If
      End If
      If Not (Commit()) Then Exit Function
      WriteImportJournal = True
    End If
  End Function

  '5.6.2.3
  Private Function WriteImportEvent(ByVal MaxLfdNrEr As Integer, ByVal MaxMndtSourceDb As Integer) As Boolean
		Dim xsql, xrt, r1, f2, v1 As String
    Dim ok, test, testEx As Boolean
    Dim cs(8) As String 'names of datatypeX
    Dim i, ret, recfound, jrMandant As Integer
    Dim EintragOk As Integer

    MaxLfdNrEr = MaxLfdNrEr + 1

    If MaxMndtSourceDb > 1 Then
      jrMandant = 0 'System-Journal
    Else
      jrMandant = 1 'Mandant-Journal
    End If

    ' Slots 1 to 8 fill the eight description columns of the event number; the last two are left
    ' null.
    cs(1) = "'" & "ELS Datenbank-Import" & "'"
    cs(2) = "'" & "ELS database import" & "'"
    cs(3) = "'" & "ELS database import" & "'"
    cs(4) = "'" & "Importation base de données ELS" & "'"
    cs(5) = "'" & "Importación base de datos ELS" & "'"
    cs(6) = "'" & "Importa ELS-database" & "'"
    cs(7) = "null"
    cs(8) = "null"

    r1 = "quadalin.Ereignis_Nummern"
    v1 = "9"
    For i = 1 To 8
      v1 = v1 & "," & cs(i)
    Next i
    v1 = v1 & ",4,3,now(*),'quadalin'"

    ' No column list is given, so the value order 9, eight descriptions, 4, 3, now(*), 'quadalin'
    ' must match the table's column order.
    xsql = "EXECUTE IMMEDIATE insert into " & r1
    xsql = xsql & " values (" & v1 & ")"
    ok = SendWsqlExec(xsql, ret, -193, testEx)
    ' Every failure jumps to the label at the end, leaving the result False.
    If Not ok Then GoTo WriteEreignisJournalError

    ' Eintrag in Ereignis_Infos
    r1 = "quadalin.Ereignis_Infos"
    f2 = "EreignisInfoNr"

    'Eintrag NUR einmal anlegen

    xrt = using1I("where (StammNr=0) and (KartenNr='') and (EreignisInfo='<import>') and (MandantNr=#)", jrMandant)
    ' Only one '<import>' info row is kept per MandantNr: if it exists, its number is reused and
    ' only its date is updated.
    v1 = Get_Field(r1, f2, xrt, test)
    If Not test Then ' Aufruf erfolgreich
      If v1 <> "" Then 'Eintrag ex.
        EintragOk = valI(v1) 'geholte InfoNummer
        'Update vornehmen
        xrt = "EreignisDatum=now(*) where EreignisInfoNr=" & EintragOk
        xsql = "EXECUTE IMMEDIATE update " & r1 & " set " & xrt
        If Not (SendWsqlExec(xsql, ret, 0, testEx)) Then GoTo WriteEreignisJournalError
      Else 'Eintrag ex. nicht
        f2 = "Max(EreignisInfoNr)"
        recfound = Get_Result(r1, f2, "", test)
        If test Then 'Error
          GoTo WriteEreignisJournalError
        End If
        ' A new info row takes the next number after the current maximum; for example, a maximum
        ' of 17 gives 18.
        EintragOk = recfound + 1
        If USE_MSSQL Then
          xsql = "SET IDENTITY_INSERT quadalin.Ereignis_Infos ON"
          ok = SendWsqlExec(xsql, ret, 0, testEx)
          If Not ok Then
            GoTo WriteEreignisJournalError
          End If
        End If
        f2 = "EreignisInfoNr,EreignisDatum,StammNr,KartenNr,EreignisInfo,MandantNr"
        v1 = EintragOk & ",now(*),0,'','<import>'," & jrMandant

        xsql = "EXECUTE IMMEDIATE insert into " & r1
        xsql = xsql & " (" & f2 & ") values (" & v1 & ")"
        If SendWsqlExec(xsql, ret, 0, testEx) Then
          If USE_MSSQL Then
            xsql = "SET IDENTITY_INSERT quadalin.Ereignis_Infos OFF"
            ok = SendWsqlExec(xsql, ret, 0, testEx)
            If Not ok Then
              GoTo WriteEreignisJournalError
            End If
          End If
        Else
          GoTo WriteEreignisJournalError
        End If
      End If 'Eintrag ex.

      'Eintrag in Ereignisse
      If USE_MSSQL Then
        xsql = "SET IDENTITY_INSERT quadalin.Ereignisse ON"
        ok = SendWsqlExec(xsql, ret, 0, testEx)
        If Not ok Then
          GoTo WriteEreignisJournalError
        End If
      End If
      r1 = "quadalin.Ereignisse"
      f2 = "LfdNr,SystemDatum,EreignisDatum,EreignisNr,EreignisLogNr,DeviceNr,DeviceTyp,DeviceSerienNr,DeviceDesc,StammNr,EreignisInfoNr,ZE_Buchung,MandantNr"
      ' The event row uses the already incremented MaxLfdNrEr, event number 9, placeholder device
      ' values, and links to the info row through EintragOk.
      v1 = MaxLfdNrEr & ",now(*),now(*),9,4,0,'FF','FFFFFFFF','<import>',0," & EintragOk & ",0," & jrMandant

      xsql = "EXECUTE IMMEDIATE insert into " & r1
      xsql = xsql & " (" & f2 & ") values (" & v1 & ")"
      ok = SendWsqlExec(xsql, ret, 0, testEx)
      If ok Then
        If USE_MSSQL Then
          xsql = "SET IDENTITY_INSERT quadalin.Ereignisse OFF"
          ok = SendWsqlExec(xsql, ret, 0, testEx)
          If Not ok Then
            GoTo WriteEreignisJournalError
          End If
        End If
        ' The result is the Commit outcome; a failed event insert leaves it False without
        ' committing.
        ok = Commit()
        WriteImportEvent = ok
      End If
    End If 'Aufruf erfolgreich
WriteEreignisJournalError:
    Exit Function

  End Function

  Private Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
    Dim s As String
    ' Zeros are padded on the left and the last stellen characters are kept: 10 with 2 places
    ' gives "00A" and then "0A", while 511 with 2 places gives "FF" because the leading digit is
    ' cut off.
    s = StringS("0", stellen)
    hex0 = Microsoft.VisualBasic.Strings.Right(s & Hex(x), stellen)
  End Function

  'main sends
  Private Function StringToDbHex(ByVal s As String) As String
    Dim sh As String
    Dim ic As Integer
    Dim j As Integer
    Dim ca As Integer
    Dim ss As String
    ' Firebird receives a plain quoted literal with embedded quotes doubled, not hex.
    If USE_FBSQL Then
      sh = "'" & Replace(s, "'", "''", 1, -1, CompareMethod.Text) & "'" 'handel quoted strings
      StringToDbHex = sh
      Exit Function
    End If
    sh = ""
    j = Len(s)
    ' Each character becomes its Asc code as two hex digits: on MSSQL "AB" becomes 0x4142 with a
    ' single prefix, and elsewhere it becomes \x41\x42, which AddHk then wraps.
    For ic = 1 To j
      ca = Asc(Mid(s, ic, 1))
      If USE_MSSQL Then
        If ic = 1 Then
          ss = "0x" & hex0(ca, 2)
        Else
          ss = hex0(ca, 2)
        End If
      Else
        ss = "\x" & hex0(ca, 2)
      End If
      sh = sh & ss
    Next ic
    If USE_MSSQL Then
      ' An empty string gives no hex digits at all, so MSSQL receives '' instead.
      If sh = "" Then
        StringToDbHex = "''" 'empty name
      Else
        StringToDbHex = sh
      End If
      Exit Function
    End If
    StringToDbHex = AddHk(sh)
  End Function

  Private Sub RebuildValues(ByRef xxx As String, ByVal idx As Integer, ByVal xval As String, ByVal NullOk As Boolean)
    Dim xv() As String
    Dim header As String
    Dim i As Integer
    If idx < 1 Then Exit Sub
    ' MSSQL and Firebird leave the list unchanged.
    If USE_MSSQL Or USE_FBSQL Then Exit Sub
    ' The dummy first element makes idx 1 address the first value; for example, "a,b,c" with idx 2
    ' and "x" becomes "a,'x',c".
    header = "---," & xxx
    xv = Split(header, ",", -1, CompareMethod.Text)
    ' An idx past the last value leaves xxx unchanged.
    If UBound(xv) < idx Then Exit Sub
    ' An empty value becomes null only when NullOk is set; otherwise it becomes the quoted empty
    ' string.
    If xval = "" And NullOk Then
      xv(idx) = "null"
    Else
      xv(idx) = "'" & Replace(xval, "'", "''", 1, -1, CompareMethod.Text) & "'"
    End If
    xxx = xv(1)
    For i = 2 To UBound(xv)
      xxx = xxx & "," & xv(i)
    Next i
  End Sub

  'EntryExists = true: primary key exist !
  '15.8.2006
  Private Function Check_LeserNr(ByVal xLeserNr As String, ByRef EntryExists As Boolean) As Boolean
    Dim xsql As String
    Dim f2, f3, ff2 As String
    Dim test As Boolean
    f2 = "quadalin.Devices"
    xsql = "list(DeviceNr)"
    ' Embedded quotes are doubled before the value is placed into the where clause.
    f3 = using1S("where LeserNr='#'", Replace(xLeserNr, "'", "''", 1, -1, CompareMethod.Text)) 'search for key=value
    ' list() joins the DeviceNr values of all matching rows, so a non-empty result means at least
    ' one device has this LeserNr.
    ff2 = Get_Field(f2, xsql, f3, test)
    ' On a query error the result is False and EntryExists is left untouched.
    If test Then ' Aufruf
      Exit Function
    End If
    EntryExists = (ff2 <> "")
    Check_LeserNr = True
  End Function

  '15.8.2006
  Private Function Check_GruppenNr(ByVal xGruppenNr As String, ByRef EntryExists As Boolean) As Boolean
    Dim xsql As String
    Dim f2, f3, ff2 As String
    Dim test As Boolean
    f2 = "quadalin.Gruppen"
    xsql = "list(GruppenNr)"
    ' The group number is matched against the GP_C4 column, not against GruppenNr.
    f3 = using1S("where GP_C4='#'", Replace(xGruppenNr, "'", "''", 1, -1, CompareMethod.Text)) 'search for key=value
    ' A non-empty list means at least one group matches; a query error returns False and leaves
    ' EntryExists untouched.
    ff2 = Get_Field(f2, xsql, f3, test)
    If test Then ' Aufruf
      Exit Function
    End If
    EntryExists = (ff2 <> "")
    Check_GruppenNr = True
  End Function

  '15.8.2006
  'EntryExists = true: primary key exist !
  Private Function Check_KartenNr(ByVal xKartenNr As String, ByRef EntryExists As Boolean) As Boolean
    Dim xsql As String
    Dim f2, f3, ff2 As String
    Dim test As Boolean
    f2 = "quadalin.Stamms"
    xsql = "list(StammNr)"
    f3 = using1S("where KartenNr='#'", Replace(xKartenNr, "'", "''", 1, -1, CompareMethod.Text)) 'search for key=value
    ' A non-empty list of StammNr means the card number is already assigned; a query error returns
    ' False and leaves EntryExists untouched.
    ff2 = Get_Field(f2, xsql, f3, test)
    If test Then ' Aufruf
      Exit Function
    End If
    EntryExists = (ff2 <> "")
    Check_KartenNr = True
  End Function

End Class
