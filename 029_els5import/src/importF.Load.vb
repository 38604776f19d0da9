' Sets up the import dialog: on load it checks the running version, fills captions and both combo
' boxes, presets the connection fields and calls Stop_ELSDB for a fixed list of names. In ODBC
' mode it swaps the second database path box for a data source combo. The title's plain text is
' kept in lblTitle.Tag so later edits can strip the configuration marker. Closing is blocked while
' MousePointer is not 0, and entering a text box hands it to SetSelText.
Imports Microsoft.Win32
Partial Friend Class importF
    Inherits System.Windows.Forms.Form

    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cbDSN As System.Windows.Forms.ComboBox
    Public WithEvents lstSort As System.Windows.Forms.ListBox
    Public WithEvents cbEreignisse As System.Windows.Forms.ComboBox
    Public WithEvents cbJournal As System.Windows.Forms.ComboBox
    Public WithEvents pb1 As System.Windows.Forms.ProgressBar
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents lblElsDb As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents txtCode As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
    Public WithEvents txtName As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray

    Private Sub importF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        CenterToScreen()

        Dim f As String
        Dim ver As String

        ' The formatted major and minor numbers of the running assembly must equal AKT_VER
        ' exactly; any mismatch shows a message and raises an error, which stops the rest of Load.
        ver = using2I("v#.#", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
        If ver <> AKT_VER Then
            Beep()
            MsgBox(String.Format("Software Version {0} ist nicht die aktuelle Version {1}!", ver, AKT_VER), MsgBoxStyle.Exclamation)
            Err.Raise(9)
        End If

        If DO_ODBC2 Then
            ver = " (v5.6) - /ODBC"
        Else
            ver = " (v5.6)"
        End If

        Text = lg(1) & ver
        AppTitle = Text
        lblTitle.Text = using1S(lg(2), PRE_VER)
        ' Tag keeps the title without the Chr(176) marker added below, so txtElsDb_TextChanged can
        ' restore it.
        lblTitle.Tag = lblTitle.Text
        If DO_CONFIG Then
            ver = lblTitle.Text
            lblTitle.Text = ver & Chr(176)
        End If
        Frame1.Text = ""
        Frame1.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        Frame2.Text = ""
        Frame2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)

        lblElsDb(0).Text = lg(3)
        lblElsDb(1).Text = lg(4)
        lblElsDb(2).Text = lg(5)
        lblElsDb(3).Text = lg(5)
        lblElsDb(4).Text = ""
        lblElsDb(5).Text = ""
        lblElsDb(6).Text = ""
        ' Label 6 is moved onto label 4's position and starts hidden, so the two share one spot on
        ' the form.
        lblElsDb(6).Top = lblElsDb(4).Top
        lblElsDb(6).Visible = False
        lblElsDb(7).Text = ""
        lblElsDb(8).Text = lg(90) & " :"
        lblElsDb(9).Text = lg(91) & " :"
        cbEreignisse.Items.Add(lg(92))
        cbEreignisse.Items.Add(lg(93))
        cbEreignisse.Items.Add(lg(94))
        cbEreignisse.Items.Add(lg(95))
        cbEreignisse.Items.Add(lg(96))
        cbEreignisse.Items.Add(lg(97))

        cbJournal.Items.Add(lg(98))
        cbJournal.Items.Add(lg(99))
        cbJournal.Items.Add(lg(100))
        cbJournal.Items.Add(lg(101))
        cbJournal.Items.Add(lg(102))
        cbJournal.Items.Add(lg(103))

        ' Selecting index 0 requires the six items added above to be present first, otherwise
        ' setting SelectedIndex would fail.
        cbEreignisse.SelectedIndex = 0
        cbJournal.SelectedIndex = 0

        pb1.Visible = False

        txtElsDb(0).Text = ""
        txtElsDb(1).Text = ""
        cmdElsDb(0).Text = lg(6)
        cmdElsDb(1).Text = lg(6)

        txtName(0).Text = ""
        txtName(1).Text = "dbuser"
        txtCode(0).Text = ""
        txtCode(1).Text = "<password>"

        cmdOk.Text = lg(7)
        cmdEsc.Text = lg(9)

        ' The second database path is prefilled only when els5.db exists in AppDir; otherwise it
        ' stays empty.
        f = AppDir & "els5.db"
        If FileExists(f, False, False) Then
            txtElsDb(1).Text = f
        End If

        ' Both browse start folders begin at AppDir, whether or not the file was found.
        DbPath0 = AppDir
        DbPath1 = AppDir

        ' Stop_ELSDB is called once for each of these seven names, in this order, before the user
        ' can start an import.
        Stop_ELSDB("els5db")
        Stop_ELSDB("els4db")
        Stop_ELSDB("els3db")
        Stop_ELSDB("els2db")
        Stop_ELSDB("elsdb")
        Stop_ELSDB("source")
        Stop_ELSDB("dest")

        ' In ODBC mode cbDSN takes over the exact position and width of the second path box, and
        ' both that box and its browse button are hidden. GetDSNsAndDrivers then fills the combo,
        ' using lstSort as well.
        If DO_ODBC2 Then
            With txtElsDb(1)
                cbDSN.Left = .Left
                cbDSN.Top = .Top
                cbDSN.Width = .Width
                .Visible = False
            End With
            cmdElsDb(1).Visible = False
            cbDSN.Visible = True
            GetDSNsAndDrivers(lstSort, cbDSN)
        End If

    End Sub

    Private Sub importF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Closing goes ahead only when MousePointer is 0; any other value cancels the close with a
        ' beep.
        If MousePointer = 0 Then Exit Sub

        Beep()
        e.Cancel = True

    End Sub

    Private Sub importF_FormClosed(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub txtCode_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCode.Enter

        ' GetIndex maps the focused control back to its position in the control array, so one
        ' handler serves every box.
        Dim Index As Short = txtCode.GetIndex(CType(sender, System.Windows.Forms.TextBox))
        SetSelText(txtCode(Index))

    End Sub


    Private Sub txtElsDb_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtElsDb.TextChanged

        Dim Index As Short = txtElsDb.GetIndex(CType(sender, System.Windows.Forms.TextBox))
        ' Any edit to either path removes the Chr(176) marker by restoring the saved title, and
        ' assigns only when the text actually differs.
        If lblTitle.Text <> CType(lblTitle.Tag, String) Then lblTitle.Text = CType(lblTitle.Tag, String)

    End Sub

    Private Sub txtElsDb_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtElsDb.Enter

        Dim Index As Short = txtElsDb.GetIndex(CType(sender, System.Windows.Forms.TextBox))
        SetSelText(txtElsDb(Index))

    End Sub


    Private Sub txtName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.Enter

        Dim Index As Short = txtName.GetIndex(CType(sender, System.Windows.Forms.TextBox))
        SetSelText(txtName(Index))

    End Sub


End Class
