' Lets the user assign columns from lvColumns to seven record fields (name, first name, card
' number, personnel number, function, department, and the TrsSNr field) through seven combo boxes.
' Load localises the captions, fills every combo with the same column names and preselects indices
' read from the xSettings section. The OK handler rejects any assignment that gives two fields the
' same column or leaves the name unassigned. Closing the dialog with OK writes the chosen indices
' back under the same keys, so the next Load restores them.
Option Explicit On
Option Strict On
Imports System.Windows.Forms

Friend Class fieldzuoF

    ''' <summary>
    ''' Backs MousePointer; 0 means idle, and the OK handler relies on that to detect a click
    ''' already in progress.
    ''' </summary>
    Private FormMousePtr As Integer
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(ByVal nValue As Integer)
            FormMousePtr = nValue
            ' Only 0, 11 and 13 map to cursors; any other value raises VB error 5 and the stored
            ' value stays changed.
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click
        ' Ignores the click while a previous one is still running.
        If MousePointer <> 0 Then Exit Sub
        MousePointer = 11
        Dim NoEntry As Integer, ixName As Integer, ixVorname As Integer
        Dim ixAbteilung As Integer, ixFunktion As Integer
        Dim ixPersNum As Integer, ixKartenNr As Integer
        Dim ixTrsSNr As Integer

        ixName = cbName.ListIndex
        ' The name field must have a column at index 1 or above; index 0 or no selection (-1) is
        ' refused.
        If ixName < 1 Then cbName.Focus() : Beep() : GoTo Ende
        ixVorname = cbVorname.ListIndex
        ixKartenNr = cbKartenNr.ListIndex
        ixPersNum = cbPersNum.ListIndex
        ixFunktion = cbFunktion.ListIndex
        ixAbteilung = cbAbteilung.ListIndex
        ixTrsSNr = cbTrsSNr.ListIndex
        ' ixName is at least 1 here, so comparing with NoEntry stops every other field from
        ' reusing the name's column.
        NoEntry = ixName
        If ixVorname = NoEntry Then cbVorname.Focus() : Beep() : GoTo Ende
        If ixKartenNr = NoEntry Then cbKartenNr.Focus() : Beep() : GoTo Ende
        If ixPersNum = NoEntry Then cbPersNum.Focus() : Beep() : GoTo Ende
        If ixFunktion = NoEntry Then cbFunktion.Focus() : Beep() : GoTo Ende
        If ixAbteilung = NoEntry Then cbAbteilung.Focus() : Beep() : GoTo Ende
        If ixTrsSNr = NoEntry Then cbTrsSNr.Focus() : Beep() : GoTo Ende
        ' Pairwise duplicate check: each field with an index above 0 is compared with all later
        ' fields. Example: Vorname 2 and PersNum 2 focus cbPersNum and beep. Index 0 and -1 are
        ' never the left side, so KartenNr 0 and Funktion 0 together pass.
        If ixVorname > 0 Then
            If ixKartenNr = ixVorname Then cbKartenNr.Focus() : Beep() : GoTo Ende
            If ixPersNum = ixVorname Then cbPersNum.Focus() : Beep() : GoTo Ende
            If ixFunktion = ixVorname Then cbFunktion.Focus() : Beep() : GoTo Ende
            If ixAbteilung = ixVorname Then cbAbteilung.Focus() : Beep() : GoTo Ende
            If ixTrsSNr = ixVorname Then cbTrsSNr.Focus() : Beep() : GoTo Ende
        End If
        If ixKartenNr > 0 Then
            If ixPersNum = ixKartenNr Then cbPersNum.Focus() : Beep() : GoTo Ende
            If ixFunktion = ixKartenNr Then cbFunktion.Focus() : Beep() : GoTo Ende
            If ixAbteilung = ixKartenNr Then cbAbteilung.Focus() : Beep() : GoTo Ende
            If ixTrsSNr = ixKartenNr Then cbTrsSNr.Focus() : Beep() : GoTo Ende
        End If
        If ixPersNum > 0 Then
            If ixFunktion = ixPersNum Then cbFunktion.Focus() : Beep() : GoTo Ende
            If ixAbteilung = ixPersNum Then cbAbteilung.Focus() : Beep() : GoTo Ende
            If ixTrsSNr = ixPersNum Then cbTrsSNr.Focus() : Beep() : GoTo Ende
        End If
        If ixFunktion > 0 Then
            If ixAbteilung = ixFunktion Then cbAbteilung.Focus() : Beep() : GoTo Ende
            If ixTrsSNr = ixFunktion Then cbTrsSNr.Focus() : Beep() : GoTo Ende
        End If
        If ixAbteilung > 0 Then
            If ixTrsSNr = ixAbteilung Then cbTrsSNr.Focus() : Beep() : GoTo Ende
        End If
        ' Setting DialogResult closes the dialog, and FormClosing then saves the indices.
        Me.DialogResult = Windows.Forms.DialogResult.OK
Ende:
        MousePointer = 0
    End Sub

    Private Sub fieldzuoF_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Text = LOAD_LG.lg(19)
        GroupBox1.Text = ""
        lblDBFields.Text = LOAD_LG.lg(20)
        lblCSVFields.Text = LOAD_LG.lg(21)
        lblName.Text = LOAD_LG.lg(23) & " :"
        lblVorname.Text = LOAD_LG.lg(24) & " :"
        lblKartenNr.Text = LOAD_LG.lg(50) & " :"
        lblPersNum.Text = LOAD_LG.lg(25) & " :"
        lblFunktion.Text = LOAD_LG.lg(26) & " :"
        lblAbteilung.Text = LOAD_LG.lg(27) & " :"
        lblTrsSNr.Text = LOAD_LG.lg(51) & " :"
        Dim i As Integer, ub As Integer

        ' Every combo gets the same list in lvColumns order, so a ListIndex equals a position in
        ' lvColumns.
        ub = UBound(lvColumns)
        For i = 0 To ub
            cbName.Items.Add(lvColumns(i).colName)
            cbVorname.Items.Add(lvColumns(i).colName)
            cbKartenNr.Items.Add(lvColumns(i).colName)
            cbPersNum.Items.Add(lvColumns(i).colName)
            cbFunktion.Items.Add(lvColumns(i).colName)
            cbAbteilung.Items.Add(lvColumns(i).colName)
            cbTrsSNr.Items.Add(lvColumns(i).colName)
        Next i

        Dim na As Integer, va As Integer, ka As Integer, pa As Integer, fa As Integer, aa As Integer, nra As Integer
        ' Defaults when no setting exists: name 1, first name 2, personnel number 3, department 4,
        ' and 0 for the other three.
        na = valI(GetSetting(AppTitle, "xSettings", "naIndex", "1"))
        va = valI(GetSetting(AppTitle, "xSettings", "vnIndex", "2"))
        ka = valI(GetSetting(AppTitle, "xSettings", "kaIndex", "0"))
        pa = valI(GetSetting(AppTitle, "xSettings", "pnIndex", "3"))
        fa = valI(GetSetting(AppTitle, "xSettings", "fnIndex", "0"))
        aa = valI(GetSetting(AppTitle, "xSettings", "abIndex", "4"))
        nra = valI(GetSetting(AppTitle, "xSettings", "nrIndex", "0"))
        ' Each stored index is passed through minI together with ub before it is selected.
        cbName.ListIndex = minI(na, ub)
        cbVorname.ListIndex = minI(va, ub)
        cbKartenNr.ListIndex = minI(ka, ub)
        cbPersNum.ListIndex = minI(pa, ub)
        cbFunktion.ListIndex = minI(fa, ub)
        cbAbteilung.ListIndex = minI(aa, ub)
        cbTrsSNr.ListIndex = minI(nra, ub)
        cmdOk.Text = LOAD_LG.lg(28)
        cmdEsc.Text = LOAD_LG.lg(29)
    End Sub

    Private Sub fieldzuoF_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only an OK close saves; cancelling keeps the previously stored mapping. The keys must
        ' match those read in Load.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Dim na As Integer, va As Integer, ka As Integer, pa As Integer, fa As Integer, aa As Integer, nra As Integer
            na = cbName.ListIndex
            va = cbVorname.ListIndex
            ka = cbKartenNr.ListIndex
            pa = cbPersNum.ListIndex
            fa = cbFunktion.ListIndex
            aa = cbAbteilung.ListIndex
            nra = cbTrsSNr.ListIndex
            SaveSetting(AppTitle, "xSettings", "naIndex", CStr(na))
            SaveSetting(AppTitle, "xSettings", "vnIndex", CStr(va))
            SaveSetting(AppTitle, "xSettings", "kaIndex", CStr(ka))
            SaveSetting(AppTitle, "xSettings", "pnIndex", CStr(pa))
            SaveSetting(AppTitle, "xSettings", "fnIndex", CStr(fa))
            SaveSetting(AppTitle, "xSettings", "abIndex", CStr(aa))
            SaveSetting(AppTitle, "xSettings", "nrIndex", CStr(nra))
        End If
    End Sub

End Class
