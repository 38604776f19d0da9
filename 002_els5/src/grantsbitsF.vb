' Lets the user view and change up to 24 output bits ("sBits") of the first device for every card
' selected in the card list of cardshowF. Load creates one label and checkbox pair per output.
' Shown then fills in the output descriptions and merges the stored "sBytes" of all selected cards
' into one tri-state view. OK compares each checkbox with that view and writes only the changed
' bits back, inside one database transaction. A nonzero MousePointer serves as a busy flag that
' blocks both buttons and user closing. The saved record count is left in cmdOk.Tag, and the
' outcome in Me.Tag.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class grantsbitsF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Set only while Get_SBits_Array or Set_SBits_Update runs, and reset to Nothing at the end of
	''' each.
	''' </summary>
	Private lv1 As cyvilor.ctrl_lv
	''' <summary>
	''' Merged state per bit, slots 1..24 (slot 0 unused): -1 no card read yet, 0 clear on all
	''' cards, 1 set on all cards, 2 mixed.
	''' </summary>
	Dim sBitArray(24) As Integer
	''' <summary>
	''' Pending change per bit: -1 leave as is, 0 clear, otherwise set.
	''' </summary>
	Dim sBitUpdate(24) As Integer
	
	Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
	
    ''' <summary>
    ''' Dynamic controls are unloaded in reverse order with errors ignored. Setting ulUnload first
    ''' keeps FormClosing from overwriting Me.Tag.
    ''' </summary>
    Public Sub Unload()
        If Not FormLoaded Then Return
        On Error Resume Next
        Dim index As Short
        For index = UsedSBits To 1 Step -1
            chkSBits.Unload(index)
            lblSBits.Unload(index)
        Next
        On Error GoTo 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUnload
        Me.Close()
    End Sub

    'UPGRADE_NOTE: MousePointer wurde aktualisiert. Klicken Sie hier für weitere Informationen: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
	Private FormMousePtr As Integer
    ''' <summary>
    ''' Besides the cursor, the value acts as the busy flag: any nonzero value makes the buttons and
    ''' FormClosing refuse to act. Only 0, 11 and 13 are accepted; any other value raises error 5.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FormMousePtr
        End Get
        Set(value As Integer)
            FormMousePtr = value
            Select Case FormMousePtr
                Case 0 '  Standard
                    Me.Cursor = Cursors.Default
                Case 11 ' Arbeitsstunde
                    Me.Cursor = Cursors.WaitCursor
                Case 13 ' Handzeiger
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
                    Exit Property
            End Select
        End Set
    End Property

    Private Sub cmdEsc_Click(sender As Object, e As EventArgs) Handles cmdEsc.Click
        ' Setting DialogResult to None keeps the form open while work is running.
        If MousePointer <> 0 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If
        Me.Tag = "cancel"
        UnloadMode = CONSTS.UnloadModeEnum.ulCancel
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        If MousePointer <> 0 Then Exit Sub

        MousePointer = 11
        cmdOk.Enabled = False
        cmdEsc.Enabled = False

        Dim z As Short
        ' Only checkboxes whose state differs from the merged value are queued. CheckState
        ' Unchecked = 0 and Checked = 1 match the stored values, and Indeterminate = 2 matches
        ' "mixed", so an untouched mixed bit stays -1.
        For z = 1 To UsedSBits
            If chkSBits(z).CheckState <> sBitArray(z) Then
                sBitUpdate(z) = chkSBits(z).CheckState
            End If
        Next z

        Dim updatet As Integer = Set_SBits_Update()
        ' The count of rewritten records is handed to the caller as a string; 0 also covers a
        ' rolled-back save.
        cmdOk.Tag = CStr(updatet)

        Me.Tag = "ok"
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulOk
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    Private Sub grantsbitsF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Shift Or e.Control Or e.Alt Then Exit Sub
        Select Case e.KeyCode
            Case Keys.F1
                els5F.ShowHelpContextID(0)
        End Select
    End Sub

    ''' <summary>
    ''' The data is read only here, after the form is painted under a wait cursor. The buttons stay
    ''' disabled until then, and ulUser lets FormClosing treat later closes as user closes.
    ''' </summary>
    Private Sub grantsbitsF_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        MousePointer = 11
        Me.Refresh()
        Get_OutputDescAll()
        Get_SBits_Array()
        cmdOk.Enabled = True
        cmdEsc.Enabled = True
        MousePointer = 0
        UnloadMode = CONSTS.UnloadModeEnum.ulUser
    End Sub

    Private Sub grantsbitsF_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Guards against a second Load creating the dynamic controls twice; Disposed resets the
        ' flag.
        If FormLoaded Then Exit Sub
        FormLoaded = True

        UnloadMode = CONSTS.UnloadModeEnum.ulLoading

        Dim suchen As String = ""
        UsedSBits = SB_ZM_RD.Get_AddOutputCnt(DEVICE1.xdevice(1).DeviceNr, suchen, False)

        If UsedSBits > 24 Then
            UsedSBits = 24
        End If

        ' The template row 0 already takes one row, so each extra output adds 18 px. For 5 outputs
        ' the form grows by (5-1)*18 = 72 px.
        Dim corrPixel As Integer = ((UsedSBits - 1) * 18)
        Me.Height = Me.Height + corrPixel
        frmSBits.Height = frmSBits.Height + corrPixel
        cmdOk.Top = cmdOk.Top + corrPixel
        cmdEsc.Top = cmdEsc.Top + corrPixel
        CenterToParent()

        Me.Text = Format2(LG(380), LG(1172) & " - " & LG(1276))
        frmSBits.Text = " " & Format2(LG(1172) & "/" & LG(120), DEVICE1.xdevice(1).DeviceDesc) & " "

        Dim Top1 As Integer
        Dim i As Short
        Top1 = chkSBits(0).Top

        ' Slots above UsedSBits keep sBitUpdate 0, which Set_SBits_Update treats as "clear this
        ' bit".
        For i = 1 To 24
            sBitArray(i) = -1
            sBitUpdate(i) = 0
        Next i

        For i = 1 To UsedSBits
            sBitUpdate(i) = -1

            lblSBits.Load(i)
            lblSBits(i).Top = Top1
            lblSBits(i).Text = "[" & CStr(i) & "]"
            lblSBits(i).Visible = True

            chkSBits.Load(i)
            chkSBits(i).Top = Top1
            chkSBits(i).Text = ".........."
            chkSBits(i).Visible = True
            Top1 = Top1 + 18
        Next i

        cmdOk.Text = LG(9)
        cmdEsc.Text = LG(10)
        cmdOk.Enabled = False
        cmdEsc.Enabled = False

    End Sub

    Private Sub grantsbitsF_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only closes not started by OK, Cancel or Unload get here, since those change UnloadMode
        ' before closing.
        If UnloadMode = CONSTS.UnloadModeEnum.ulUser Then
            If MousePointer <> 0 Then
                e.Cancel = True
                Exit Sub
            End If
            Me.Tag = "cancel"
        End If
    End Sub

    Private Sub Get_OutputDescAll()
        Dim SuchFelder As String
        SuchFelder = "Beschreibung"

        Dim SuchString As String
        SuchString = "where DeviceNr=" & CStr(DEVICE1.xdevice(1).DeviceNr) & _
        " and Ausgang="

        Dim AtVar As String
        Dim i As Short
        Dim errflag As Boolean

        ' The first failed lookup stops the loop, so later checkboxes keep the ".........."
        ' placeholder.
        For i = 1 To UsedSBits
            AtVar = SuchString & CStr(i)
            Dim tmp As String = Get_Field("quadalin.IO_Device_OutputDesc", SuchFelder, AtVar, errflag, False)
            If errflag Then
                Exit For
            Else
                chkSBits(i).Text = tmp
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Walks the 24 low bits from least significant upwards, merging each into sBitArray. For
    ''' example, cards with 101 and 001 give bit1 = 1, bit2 = 0 and bit3 = 2. A slot at 2 stays 2.
    ''' </summary>
    Private Sub Set_SBytesDevice(ByVal sBytesDevice As Integer)
        Dim cnt As Integer = 1
        Dim i As Integer = sBytesDevice
        Do
            If (i And 1) = 1 Then
                If sBitArray(cnt) = -1 Then
                    sBitArray(cnt) = 1
                Else
                    If sBitArray(cnt) <> 1 Then
                        sBitArray(cnt) = 2
                    End If
                End If
            Else
                If sBitArray(cnt) = -1 Then
                    sBitArray(cnt) = 0
                Else
                    If sBitArray(cnt) <> 0 Then
                        sBitArray(cnt) = 2
                    End If
                End If
            End If
            i = i \ 2
            cnt = cnt + 1
        Loop While cnt <= 24
    End Sub

    Private Sub Get_SBits_Array()
        lv1 = cardshowF.lvCardShow
        Dim lvItem1 As ListViewItem
        Dim SuchFelder As String
        Dim SuchString As String
        Dim Bediener As Integer

        Dim i As Integer

        SuchFelder = "sBytes"
        Bediener = DEVICE1.xdevice(1).DeviceNr

        Dim index As Integer = 0
        Do
            lvItem1 = lv1.Get_NextSelected(index)
            If lvItem1 Is Nothing Then Exit Do
            ' Item names of transponders accepted by IsMifareTransponder carry the number 6
            ' characters later (position 21 instead of 15).
            If (IsMifareTransponder(Mid(lvItem1.Name, 3, 2))) Then
                i = 6
            Else
                i = 0
            End If
            Dim stammnr As Integer = ELS5_FCT.valI(Mid(lvItem1.Name, 15 + i), False)

            SuchString = "where StammNr=" & CStr(stammnr) & _
                         " and DeviceNr=" & CStr(Bediener)

            Dim errflag As Boolean
            Dim tmp As String = Get_Field("quadalin.Device_Rechte", SuchFelder, SuchString, errflag, False)
            ' A failed read stops the merge, so cards after it do not affect the checkboxes.
            If errflag Then Exit Do

            Dim sBytes As Integer = ELS5_FCT.valHexStrI(tmp)
            Set_SBytesDevice(sBytes)
        Loop

        For i = 1 To UsedSBits
            chkSBits(i).CheckState = ELS5_FCT.CCheckBoxState(sBitArray(i))
        Next i

        lv1 = Nothing
    End Sub

    Private Function Set_SBits_Update() As Integer
        lv1 = cardshowF.lvCardShow
        Dim lvItem1 As ListViewItem
        Dim SuchFelder As String
        Dim SuchString As String
        Dim i As Integer

        SuchFelder = "sBytes"
        Dim recout As Integer = 0

        Dim recbuff As Integer = DEVICE1.xdevice(1).DeviceNr
        Dim mandant As Integer = DEVICE1.xdevice(1).DeviceMndt

        Dim bediener As Integer
        bediener = recbuff
        Dim rechts As Integer

        Dim errflag As Boolean

        Dim index2 As Integer = 0
        Do
            lvItem1 = lv1.Get_NextSelected(index2)
            If lvItem1 Is Nothing Then Exit Do
            If (IsMifareTransponder(Mid(lvItem1.Name, 3, 2))) Then
                i = 6
            Else
                i = 0
            End If
            Dim stammnr As Integer = valI(Mid(lvItem1.Name, 15 + i), False)
            ' Cards for which Get_Device_Rechte returns False are skipped without being counted.
            If Not STAMM1.Get_Device_Rechte(stammnr, bediener, rechts) Then Continue Do


            SuchString = "where StammNr=" & CStr(stammnr) & _
            " and DeviceNr=" & CStr(bediener)


            Dim tmp As String = Get_Field("quadalin.Device_Rechte", SuchFelder, SuchString, errflag, False)
            If errflag Then Exit Do

            Dim sBytes As Integer = ELS5_FCT.valHexStrI(tmp)
            Dim sBytesO As Integer = sBytes

            Dim sBytesX As Integer = 1
            Dim iFrom1 As Integer = 1
            Do
                ' Or followed by Xor always clears the bit, whatever its old value. For example,
                ' with 0110, bit1 = set and bit2 = clear, the result is 0101.
                If sBitUpdate(iFrom1) <> -1 Then
                    sBytes = sBytes Or sBytesX
                    If sBitUpdate(iFrom1) = 0 Then
                        sBytes = sBytes Xor sBytesX
                    End If
                End If
                sBytesX = (sBytesX * 2)
                iFrom1 = iFrom1 + 1
            Loop While iFrom1 <= 24

            ' Unchanged records are not written and not counted.
            If sBytes <> sBytesO Then
                If Not STAMM1.Update_Device_Rechte_OEM(stammnr, bediener _
                                                   , 0, 0#, 0#, 0 _
                                                   , 0, 0#, 0#, sBytes _
                                                   , 0, ELS_5.bediener, mandant, False, True, False) Then
                    errflag = True
                    Exit Do
                End If
                recout = recout + 1
            End If

        Loop

        ' Commit or rollback happens only if something was written. Any error, including a failed
        ' read after earlier writes, rolls back the whole batch and reports 0.
        If recout > 0 Then
            If errflag Then
                DATABASE.Rollback()
                recout = 0
            Else
                If Not DATABASE.Commit Then
                    DATABASE.Rollback()
                    recout = 0
                End If
            End If
        End If

        lv1 = Nothing
        Set_SBits_Update = recout
    End Function

    Dim UsedSBits As Short
    Dim FormLoaded As Boolean

    Private Sub grantsbitsF_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
		FormLoaded = False
	End Sub

End Class
