' Lets the user map the columns in ELS_CLI_1.lvColumns onto seven target fields, each chosen in
' its own combo box. On load, every combo gets the same column list, and each selection is
' restored from the saved settings, capped at the last column index. OK checks that Name has a
' column at index 1 or higher and that no two fields share a positive index, and only then sets
' DialogResult to OK. When the form closes with OK, the seven indices are written back under the
' keys read at load. MousePointer doubles as a busy flag.
Option Strict Off
Option Explicit On

Friend Class fieldzuoF

    ''' <summary>
    ''' Backing value for MousePointer; 0 means no click is being handled.
    ''' </summary>
    Private FormMousePtr As Integer
    ''' <summary>
    ''' Maps numeric codes to cursors: 0 is the default cursor, 11 the wait cursor, 13 the
    ''' app-starting cursor. Any other code is stored first and then raises run-time error 5.
    ''' </summary>
    Private Property MousePointer As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(value As Integer)
            FormMousePtr = value
            Select Case FormMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' A nonzero pointer means a click is already being handled, so a second click does
        ' nothing.
        If Me.MousePointer <> 0 Then Exit Sub
        Me.MousePointer = 11

        Dim idxName, idxVorname, idxKartenNr, idxPersNum, idxAbteilung, idxFunktion, idxTrsSNr As Integer

        idxName = cbName.ListIndex
        ' Both -1 (nothing selected) and 0 are rejected, so the first column can never be the name
        ' column.
        If idxName < 1 Then
            cbName.Focus()
            Beep()
            ' lblEXIT restores the pointer to 0, so the next click is accepted. DialogResult stays
            ' unset, so the dialog stays open.
            GoTo lblEXIT
        End If

        idxVorname = cbVorname.ListIndex
        idxKartenNr = cbKartenNr.ListIndex
        idxPersNum = cbPersNum.ListIndex
        idxFunktion = cbFunktion.ListIndex
        idxAbteilung = cbAbteilung.ListIndex

        idxTrsSNr = cbTrsSNr.ListIndex

        ' Because idxName is at least 1 here, any match is a real duplicate. The first conflicting
        ' combo in this order gets focus.
        If idxVorname = idxName Then
            cbVorname.Focus()
            Beep()
            GoTo lblEXIT
        ElseIf idxKartenNr = idxName Then
            cbKartenNr.Focus()
            Beep()
            GoTo lblEXIT
        ElseIf idxPersNum = idxName Then
            cbPersNum.Focus()
            Beep()
            GoTo lblEXIT
        ElseIf idxFunktion = idxName Then
            cbFunktion.Focus()
            Beep()
            GoTo lblEXIT
        ElseIf idxAbteilung = idxName Then
            cbAbteilung.Focus()
            Beep()
            GoTo lblEXIT
        ElseIf idxTrsSNr = idxName Then
            cbTrsSNr.Focus()
            Beep()
            GoTo lblEXIT
        End If
        ' Each field is compared only with the fields after it. The > 0 guard lets several fields
        ' share index 0 or -1 without complaint. For example, Vorname=0 and KartenNr=0 pass, but
        ' Vorname=2 and TrsSNr=2 focus cbTrsSNr.
        If idxVorname > 0 Then
            If idxKartenNr = idxVorname Then
                cbKartenNr.Focus()
                Beep()
                GoTo lblEXIT
            ElseIf idxPersNum = idxVorname Then
                cbPersNum.Focus()
                Beep()
                GoTo lblEXIT
            ElseIf idxFunktion = idxVorname Then
                cbFunktion.Focus()
                Beep()
                GoTo lblEXIT
            ElseIf idxAbteilung = idxVorname Then
                cbAbteilung.Focus()
                Beep()
                GoTo lblEXIT
            ElseIf idxTrsSNr = idxVorname Then
                cbTrsSNr.Focus()
                Beep()
                GoTo lblEXIT
            End If
        End If
        If idxKartenNr > 0 Then
            If idxPersNum = idxKartenNr Then
                cbPersNum.Focus()
                Beep()
                GoTo lblEXIT
            ElseIf idxFunktion = idxKartenNr Then
                cbFunktion.Focus()
                Beep()
                GoTo lblEXIT
            ElseIf idxAbteilung = idxKartenNr Then
                cbAbteilung.Focus()
                Beep()
                GoTo lblEXIT
            ElseIf idxTrsSNr = idxKartenNr Then
                cbTrsSNr.Focus()
                Beep()
                GoTo lblEXIT
            End If
        End If
        If idxPersNum > 0 Then
            If idxFunktion = idxPersNum Then
                cbFunktion.Focus()
                Beep()
                GoTo lblEXIT
            ElseIf idxAbteilung = idxPersNum Then
                cbAbteilung.Focus()
                Beep()
                GoTo lblEXIT
            ElseIf idxTrsSNr = idxPersNum Then
                cbTrsSNr.Focus()
                Beep()
                GoTo lblEXIT
            End If
        End If
        If idxFunktion > 0 Then
            If idxAbteilung = idxFunktion Then
                cbAbteilung.Focus()
                Beep()
                GoTo lblEXIT
            ElseIf idxTrsSNr = idxFunktion Then
                cbTrsSNr.Focus()
                Beep()
                GoTo lblEXIT
            End If
        End If
        If idxAbteilung > 0 Then
            If idxTrsSNr = idxAbteilung Then
                cbTrsSNr.Focus()
                Beep()
                GoTo lblEXIT
            End If
        End If
        ' Setting DialogResult to OK closes the modal form, and the FormClosing handler then saves
        ' the selections.
        Me.DialogResult = DialogResult.OK

lblEXIT:
        ' Reached on both the success and the rejection paths.
        Me.MousePointer = 0
    End Sub

    Private Sub fieldzuoF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' All captions come from numbered entries in LOAD_LG.lg.
        Me.Text = LOAD_LG.lg(19)
        Me.GroupBox1.Text = ""

        lblDBFields.Text = LOAD_LG.lg(20)
        lblCSVFields.Text = LOAD_LG.lg(21)

        lblName.Text = LOAD_LG.lg(23) & " :"
        lblVorname.Text = LOAD_LG.lg(24) & " :"
        lblKartenNr.Text = LOAD_LG.lg(50) & " :"
        lblPersNum.Text = LOAD_LG.lg(25) & " :"
        lblFunktion.Text = LOAD_LG.lg(26) & " :"
        lblAbteilung.Text = LOAD_LG.lg(27) & " :"
        lblTrsSNr.Text = LOAD_LG.lg(51) & " :"


        Dim i As Integer
        ' All seven combos get identical lists, in lvColumns order from 0 to UBound. A ListIndex
        ' therefore names the same column in every combo and equals its lvColumns index.
        For i = 0 To UBound(ELS_CLI_1.lvColumns)
            cbName.Items.Add(ELS_CLI_1.lvColumns(i).colName)
            cbVorname.Items.Add(ELS_CLI_1.lvColumns(i).colName)
            cbKartenNr.Items.Add(ELS_CLI_1.lvColumns(i).colName)
            cbPersNum.Items.Add(ELS_CLI_1.lvColumns(i).colName)
            cbFunktion.Items.Add(ELS_CLI_1.lvColumns(i).colName)
            cbAbteilung.Items.Add(ELS_CLI_1.lvColumns(i).colName)

            cbTrsSNr.Items.Add(ELS_CLI_1.lvColumns(i).colName)
        Next i

        Dim idxName, idxVorname, idxKartenNr, idxPersNum, idxAbteilung, idxFunktion, idxTrsSNr As Integer
        Dim last_idxName, last_idxVorname, last_idxKartenNr, last_idxPersNum, last_idxAbteilung, last_idxFunktion, last_idxTrsSNr As Integer

        ' Falls back to defaults of 1, 2, 0, 3, 0, 4, 0 when no setting is stored. Each string is
        ' converted with INC_CLIENT.valI.
        last_idxName = INC_CLIENT.valI(GetSetting(ELS_CLI_1.AppTitle, "xSettings", "naIndex", "1"))
        last_idxVorname = INC_CLIENT.valI(GetSetting(ELS_CLI_1.AppTitle, "xSettings", "vnIndex", "2"))
        last_idxKartenNr = INC_CLIENT.valI(GetSetting(ELS_CLI_1.AppTitle, "xSettings", "kaIndex", "0"))
        last_idxPersNum = INC_CLIENT.valI(GetSetting(ELS_CLI_1.AppTitle, "xSettings", "pnIndex", "3"))
        last_idxFunktion = INC_CLIENT.valI(GetSetting(ELS_CLI_1.AppTitle, "xSettings", "fnIndex", "0"))
        last_idxAbteilung = INC_CLIENT.valI(GetSetting(ELS_CLI_1.AppTitle, "xSettings", "abIndex", "4"))
        last_idxTrsSNr = INC_CLIENT.valI(GetSetting(ELS_CLI_1.AppTitle, "xSettings", "nrIndex", "0"))

        ' minI caps a saved index at the current last column. For example, a saved 4 with three
        ' columns (UBound 2) becomes 2.
        idxName = INC_CLIENT.minI(last_idxName, UBound(ELS_CLI_1.lvColumns))
        idxVorname = INC_CLIENT.minI(last_idxVorname, UBound(ELS_CLI_1.lvColumns))
        idxKartenNr = INC_CLIENT.minI(last_idxKartenNr, UBound(ELS_CLI_1.lvColumns))
        idxPersNum = INC_CLIENT.minI(last_idxPersNum, UBound(ELS_CLI_1.lvColumns))
        idxFunktion = INC_CLIENT.minI(last_idxFunktion, UBound(ELS_CLI_1.lvColumns))
        idxAbteilung = INC_CLIENT.minI(last_idxAbteilung, UBound(ELS_CLI_1.lvColumns))

        idxTrsSNr = INC_CLIENT.minI(last_idxTrsSNr, UBound(ELS_CLI_1.lvColumns))

        ' Setting ListIndex selects that entry, so the dialog opens showing the previous mapping.
        cbName.ListIndex = idxName
        cbVorname.ListIndex = idxVorname
        cbKartenNr.ListIndex = idxKartenNr
        cbPersNum.ListIndex = idxPersNum
        cbFunktion.ListIndex = idxFunktion
        cbAbteilung.ListIndex = idxAbteilung

        cbTrsSNr.ListIndex = idxTrsSNr

        cmdOk.Text = LOAD_LG.lg(28)
        cmdEsc.Text = LOAD_LG.lg(29)
    End Sub

    Private Sub fieldzuoF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim idxName, idxVorname, idxKartenNr, idxPersNum, idxAbteilung, idxFunktion, idxTrsSNr As Integer

        ' Only an OK close saves. Cancelling or closing the window leaves the stored mapping as it
        ' was.
        If Me.DialogResult <> DialogResult.OK Then Exit Sub

        idxName = cbName.ListIndex
        idxVorname = cbVorname.ListIndex
        idxKartenNr = cbKartenNr.ListIndex
        idxPersNum = cbPersNum.ListIndex
        idxFunktion = cbFunktion.ListIndex
        idxAbteilung = cbAbteilung.ListIndex
        idxTrsSNr = cbTrsSNr.ListIndex

        ' These key names must match the ones Load reads, or a saved selection will not be
        ' restored next time.
        SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "naIndex", CStr(idxName))
        SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "vnIndex", CStr(idxVorname))
        SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "kaIndex", CStr(idxKartenNr))
        SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "pnIndex", CStr(idxPersNum))
        SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "fnIndex", CStr(idxFunktion))
        SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "abIndex", CStr(idxAbteilung))

        SaveSetting(ELS_CLI_1.AppTitle, "xSettings", "nrIndex", CStr(idxTrsSNr))
    End Sub
End Class
