' Shows and edits one user's password rules: whether a password is enforced, its minimum length,
' whether it expires and after how many days, and whether it must change at next login, plus a
' flag for applying them to all users. Loading fills the controls from the database, and when the
' user has no record yet, it writes the values it loaded straight back. The Shown handler stores
' each control's starting value in its Tag, and FormChanged compares against those values so Save
' is enabled only while something differs. Saving always writes the user's own record, and a DBA
' also gets a packed default written under "S7".
Imports System.Windows.Forms

Friend Class EnforcePwdF
    Inherits System.Windows.Forms.Form

    Private BattDepassivParams4x As String

    Private FrmMousePtr As Integer

    ' Stockage des valeurs lues du param
    Private iPwdLen As Integer
    Private iExpireDays As Integer

    Private FormLoaded As Boolean
    Private FormShown As Boolean

    ''' <summary>
    ''' Accepts only 0 (default), 11 (wait) and 13 (app starting), and any other value raises error
    ''' 5. The cursor is copied to direct child controls only, and errors while doing so are
    ''' swallowed. A nonzero value also blocks closing in EnforcePwdF_FormClosing.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            FrmMousePtr = Value
            Select Case FrmMousePtr
                Case 0
                    Me.Cursor = Cursors.Default
                Case 11
                    Me.Cursor = Cursors.WaitCursor
                Case 13
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select

            Try
                Dim child As Control
                For Each child In Me.Controls
                    child.Cursor = Me.Cursor
                Next
            Catch
            End Try
            pause(20)
        End Set
    End Property


    Private Sub btnBack_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' The wait cursor is reset before the result is checked. A failed save beeps and leaves the
    ''' dialog open; only success sets OK, which closes it when shown modally.
    ''' </summary>
    Private Sub btnSave_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click

        ' Sauver les données
        MousePointer = 11
        Dim bSaved As Boolean = SaveEnforcePwd()
        MousePointer = 0
        If Not bSaved Then
            BeepX()
            Return
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Either reload flag aborts the load and leaves the controls at their designer values.
    ''' </summary>
    Private Sub LoadEnforcePwd()

        Dim UserName As String
        Dim bEnforcePwd, bEnforcePwdExp, bChangePwdNextLogin As Boolean
        Dim DateLastPwdChanged As Date = Nothing
        Dim bDefault As Boolean
        Dim bReload As Boolean
        Dim bExists As Boolean

        UserName = userF.txtEdit(1).Text
        GetDefaultEnforcePwd(bDefault, bReload)
        If bReload Then
            Return
        End If

        ' read params from DB
        bExists = SelectOrInsertUserOtherData_xx3_xx4(UserName, bEnforcePwd, bEnforcePwdExp, bChangePwdNextLogin,
                                        iExpireDays, iPwdLen, DateLastPwdChanged, bReload)
        If bReload Then
            Return
        End If

        ' With no stored record, the loaded values only seed the controls. Expiration days are
        ' applied only when positive, and the check boxes only when a default exists. The result
        ' is then persisted without touching "S7".
        If Not bExists Then
            Try
                ' Assigning a value outside the NumericUpDown Minimum/Maximum throws, so an
                ' out-of-range stored value just beeps and keeps the previous value.
                nudMinPwdSize.Value = iPwdLen
            Catch ex As Exception
                BeepX()
            End Try
            Try
                If iExpireDays > 0 Then
                    nudExpirationDays.Value = iExpireDays
                End If
            Catch ex As Exception
                BeepX()
            End Try
            If bDefault Then
                chkEnforcePwdAll.Checked = False
                chkEnforcePwd.Checked = bEnforcePwd
                chkEnforcePwdExp.Checked = bEnforcePwdExp
                chkChangeNextLogin.Checked = bChangePwdNextLogin
            End If
            SaveEnforcePwd(False)
            Return
        End If

        Try
            nudMinPwdSize.Value = iPwdLen
        Catch ex As Exception
            BeepX()
        End Try
        Try
            nudExpirationDays.Value = iExpireDays
        Catch ex As Exception
            BeepX()
        End Try
        chkEnforcePwd.Checked = bEnforcePwd
        chkEnforcePwdExp.Checked = bEnforcePwdExp
        chkChangeNextLogin.Checked = bChangePwdNextLogin
        chkEnforcePwdAll.Checked = False
    End Sub

    ''' <summary>
    ''' SaveVarConfig is False only when called from LoadEnforcePwd, which stores the user record
    ''' without rewriting the shared default.
    ''' </summary>
    Private Function SaveEnforcePwd(Optional ByVal SaveVarConfig As Boolean = True) As Boolean

        Dim ExpireDays As Integer
        Dim sUsr As String
        Dim bDefault As Boolean
        Dim VarConfig As Integer
        Dim bEnforcePwdDflt, bEnforcePwdExpDflt, bChangePwdNextLoginDflt As Boolean
        Dim iPwdSizeDflt, iExpireDaysDflt As Integer
        Dim sStk As String
        Dim bOK As Boolean
        Dim bReload As Boolean

        sUsr = userF.txtEdit(1).Text
        ExpireDays = Convert.ToInt32(Me.nudExpirationDays.Value)

        ' The date record is written only if the flags record succeeded, so a failure leaves it
        ' unchanged.
        bOK = UpdateOrInsertUserOtherData_xx3(sUsr, chkEnforcePwd.Checked, chkEnforcePwdExp.Checked,
                                    chkChangeNextLogin.Checked, ExpireDays)
        If bOK Then
            bOK = UpdateOrInsertUserOtherData_xx4(sUsr, Date.Now)
        End If

        ' Pas autorisé à mettre à jour d'autres utilisateurs
        If Not UserIsDBA Then
            SaveEnforcePwd = bOK
            Exit Function
        End If

        ' update ou serveur
        If Not bOK Then
            SaveEnforcePwd = bOK
            Exit Function
        End If

        ' ok
        If SaveVarConfig Then
            If chkEnforcePwdAll.Checked Then
                If chkChangeNextLogin.Checked Then
                    VarConfig = VarConfig Or &H1I
                End If
                If chkEnforcePwdExp.Checked Then
                    VarConfig = VarConfig Or &H2I
                End If
                If chkEnforcePwd.Checked Then
                    VarConfig = VarConfig Or &H4I
                End If
                VarConfig = VarConfig Or &H8I
            Else

                ' The two GetDefaultEnforcePwd calls use different argument lists; the first
                ' yields only whether a default exists.
                GetDefaultEnforcePwd(bDefault, bReload)
                If bReload Then
                    SaveEnforcePwd = False
                    Exit Function
                End If

                GetDefaultEnforcePwd(bEnforcePwdDflt, bEnforcePwdExpDflt, bChangePwdNextLoginDflt, iPwdSizeDflt, iExpireDaysDflt, bReload)
                If bReload Then
                    SaveEnforcePwd = False
                    Exit Function
                End If

                If bChangePwdNextLoginDflt Then
                    VarConfig = VarConfig Or &H1I
                End If
                If bEnforcePwdExpDflt Then
                    VarConfig = VarConfig Or &H2I
                End If
                If bEnforcePwdDflt Then
                    VarConfig = VarConfig Or &H4I
                End If
                If bDefault Then
                    VarConfig = VarConfig Or &H8I
                End If
            End If

            ' A default flag with no rule bits set is stored as 0.
            If VarConfig = &H8I Then
                VarConfig = 0
            End If
            ' Only the low four bits of the size are kept, so a size of 20 is stored as 4. This
            ' also overwrites the iPwdLen field. Example: all four flags set and size 8 give 15 Or
            ' (8 << 4) = 143 (&H8F).
            iPwdLen = Convert.ToInt32(nudMinPwdSize.Value) And &HFI
            VarConfig = VarConfig Or (iPwdLen << 4I)

            ' VarConfig gives the first two-digit part and ExpireDays the second.
            sStk = hex0(VarConfig, 2) + hex0(ExpireDays, 2)

            bOK = Write_VarConfig("S7", CStr(valHexStrI16(sStk)), True)
        End If

        SaveEnforcePwd = bOK

    End Function
    ''' <summary>
    ''' Before Shown the Tags hold no snapshot, so this returns False during loading, which keeps
    ''' Save disabled.
    ''' </summary>
    Private Function FormChanged() As Boolean

        ' Each flag is True when that control still matches its snapshot, so any single mismatch
        ' returns True.
        Dim bEnforcePwd, bEnforcePwdSizeOK As Boolean, bEnforcePwdExp, bExpirationDays, bChgPwdNextLogin, bAll As Boolean

        If Not FormShown Then
            Return False
        End If

        bEnforcePwd = (CBool(chkEnforcePwd.Tag) = chkEnforcePwd.Checked)

        bEnforcePwdSizeOK = (CDec(nudMinPwdSize.Tag) = nudMinPwdSize.Value)

        bEnforcePwdExp = (CBool(chkEnforcePwdExp.Tag) = chkEnforcePwdExp.Checked)

        bExpirationDays = ((CDec(nudExpirationDays.Tag)) = nudExpirationDays.Value)

        bChgPwdNextLogin = (CBool(chkChangeNextLogin.Tag) = chkChangeNextLogin.Checked)

        bAll = (CBool(chkEnforcePwdAll.Tag) = chkEnforcePwdAll.Checked)

        If bEnforcePwd AndAlso bEnforcePwdSizeOK AndAlso bEnforcePwdExp AndAlso bExpirationDays AndAlso bChgPwdNextLogin AndAlso bAll Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The Tags receive the values left by LoadForm; FormChanged compares against them.
    ''' </summary>
    Private Sub EnforcePwdF_Shown(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        chkEnforcePwd.Tag = chkEnforcePwd.Checked
        nudMinPwdSize.Tag = nudMinPwdSize.Value
        chkEnforcePwdExp.Tag = chkEnforcePwdExp.Checked
        nudExpirationDays.Tag = nudExpirationDays.Value
        chkChangeNextLogin.Tag = chkChangeNextLogin.Checked
        chkEnforcePwdAll.Tag = chkEnforcePwdAll.Checked

        ' Non-DBA users can view the settings in frm1 but cannot edit them.
        frm1.Enabled = UserIsDBA
        SetForegroundWindow(Me.Handle.ToInt32)
        btnBack.Focus()
        ' Set last so change events raised above do not enable Save.
        FormShown = True
    End Sub

    Private Sub EnforcePwdF_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadForm()
    End Sub
    ''' <summary>
    ''' Public and guarded by FormLoaded, so calling it before Show and again from the Load event
    ''' runs it once; Disposed clears the flag.
    ''' </summary>
    Public Sub LoadForm()

        If FormLoaded Then
            Return
        End If
        FormLoaded = True

        LoadFormSettings(Me)

        Me.Text = ELS5_INFO & LG(406)

        lblTitle.Text = LG(1563) & " ..."

        frm1.Text = ""

        chkEnforcePwd.Text = LG(1564)
        lblMinPwdSize.Text = LG(1565)
        chkEnforcePwdExp.Text = LG(1566)
        lblExpirationDays.Text = LG(1567) & " ..."
        chkChangeNextLogin.Text = LG(1568)
        chkEnforcePwdAll.Text = LG(1577)

        ToolTip1.SetToolTip(chkEnforcePwdAll, "( -> " & LG(438) & " )")
        LoadEnforcePwd()

        btnBack.Text = LG(103)
        btnSave.Text = LG(92)
        ' Disabled after LoadEnforcePwd because the form starts with nothing to save.
        btnSave.Enabled = False

    End Sub
    Private Sub EnforcePwdF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Not MousePointer = 0 Then
            e.Cancel = True
            Exit Sub
        End If

        SaveFormSettings(Me)

    End Sub

    Private Sub EnforcePwdF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
        FormShown = False
    End Sub

    ''' <summary>
    ''' Besides toggling the size controls, this clears expiration when its box is disabled and then
    ''' syncs the day controls to that box.
    ''' </summary>
    Private Sub chkEnforcePwd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnforcePwd.CheckedChanged
        lblMinPwdSize.Enabled = chkEnforcePwd.Checked
        nudMinPwdSize.Enabled = chkEnforcePwd.Checked
        If Not chkEnforcePwdExp.Enabled Then
            chkEnforcePwdExp.Checked = False
        End If
        ' Repeated here because clearing chkEnforcePwdExp only raises its own handler when its
        ' value actually changes.
        lblExpirationDays.Enabled = chkEnforcePwdExp.Checked
        nudExpirationDays.Enabled = chkEnforcePwdExp.Checked

        btnSave.Enabled = FormChanged()
    End Sub

    Private Sub chkEnforcePwdExp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnforcePwdExp.CheckedChanged
        nudExpirationDays.Enabled = chkEnforcePwdExp.Checked
        lblExpirationDays.Enabled = chkEnforcePwdExp.Checked
        btnSave.Enabled = FormChanged()

    End Sub

    Private Sub nudMinPwdSize_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudMinPwdSize.ValueChanged
        btnSave.Enabled = FormChanged()
    End Sub

    Private Sub nudExpirationDays_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudExpirationDays.ValueChanged
        btnSave.Enabled = FormChanged()
    End Sub

    Private Sub chkChangeNextLogin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkChangeNextLogin.CheckedChanged
        btnSave.Enabled = FormChanged()
    End Sub

    Private Sub chkchkEnforcePwdAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnforcePwdAll.CheckedChanged
        btnSave.Enabled = FormChanged()
    End Sub

End Class
