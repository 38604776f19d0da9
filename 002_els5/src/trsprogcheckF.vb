' A dialog that runs a check on each record of quadalin.Stamms matching a fixed filter, collects
' the results into a text report, saves the report to a file and opens it in Notepad. Start runs
' HitagSTrsProgCheckAll, which counts the rows, reads their numbers and calls HitagSTrsProgCheck
' on each one while updating the progress bar. MousePointer doubles as a busy flag. While it is
' nonzero, Esc or closing the form only sets CancelRequest, and the loop polls that flag.
Imports System.Text
Friend Class trsprogcheckF

    Private FormMousePtr As Integer
    Private CancelRequest As Boolean

    ''' <summary>
    ''' Only 0, 11 and 13 are accepted; any other value raises error 5. cmdEsc_Click and FormClosing
    ''' read the stored value to tell whether a run is in progress.
    ''' </summary>
    Private Property MousePointer() As Integer
        'Get & Set form mouse pointer
        Get
            MousePointer = FormMousePtr
        End Get

        Set(ByVal PointerValue As Integer)
            FormMousePtr = PointerValue

            Select Case FormMousePtr
                Case 0
                    Cursor = Cursors.Default
                Case 11 'Hourglass
                    Cursor = Cursors.WaitCursor
                Case 13 'Arrow Hourglass
                    Cursor = Cursors.AppStarting
                Case Else   'Invalid property value
                    Err.Raise(5)
            End Select
        End Set
    End Property

    Private Function HitagSTrsProgCheckAll() As Boolean

        Dim b2out As Boolean = chkListAll.Checked

        Const WhereC1 As String = "where TransponderTyp='#' and gesperrt=0 and ST_S1=1"
        Dim sWh1 As String = using1S(WhereC1, "0C")
        Dim ColNrS As String = "StammNr"
        Dim OrderByC As String = "order by StammNr"

        Dim NoResult As Boolean
        Dim AnzI As Integer = Get_Count("quadalin.Stamms", sWh1, 0, NoResult)
        ' NoResult marks a failed count, so the function returns False and cmdStart_Click
        ' re-enables the controls.
        If NoResult Then Exit Function

        Select Case AnzI
            Case 0
                Dim msg0 As String = LG(643) ' Keine Records gefunden
                MsgBox1(msg0, MsgBoxStyle.Information, "")
                Exit Function
        End Select

        Dim Sz2 As String = StringS("-", 60)
        Dim txsb As New StringBuilder
        txsb.AppendLine(Sz2)
        txsb.AppendLine(Me.Text)

        Dim Msg2 As String = LG(208) & ": " & Now.ToString
        txsb.AppendLine(Msg2)

        Msg2 = using1S(LG(188), AddHk(xTransponderDesc(6))) & " - " & using1I(LG(76), AnzI)
        txsb.AppendLine(Msg2)
        txsb.AppendLine(Sz2)
        txsb.AppendLine("")

        Const ColCntC As Integer = 1

        ' Rows are used from index 1 up, so row 0 stays empty.
        Dim ValEx2(AnzI, ColCntC) As String

        ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Dim A1I As Integer

        Dim J1I As Integer
        Dim Step1I As Integer
        Dim Step2I As Integer
        Dim NoPinUseCntI As Integer

        Dim EOFb As Boolean
        ' A1I receives the number of rows actually read, and the loop is bounded by it rather than
        ' by AnzI.
        If Not ReadXRowsXFields("quadalin.Stamms", ColNrS, sWh1, OrderByC, ColCntC, AnzI, ValEx2, 100, A1I, EOFb, 0, 0) Then Exit Function

        ' -------------------------------------------------
        For J1I = 1 To A1I
            Dim sNr As Integer = valI(ValEx2(J1I, 1), False)

            Dim msg As String = ""
            Dim NoPinUseI As Integer = 0

            ' The second argument is True only for the first record. A failed check aborts without
            ' writing any report.
            If Not HitagSTrsProgCheck(sNr, J1I = 1, msg, NoPinUseI) Then Exit Function
            ' Records with a nonzero NoPinUseI are always written and counted. Other records are
            ' written only when chkListAll is checked.
            If NoPinUseI <> 0 Then
                txsb.AppendLine(Sz2)
                txsb.AppendLine(msg)
                NoPinUseCntI += 1
            ElseIf b2out Then
                txsb.AppendLine(Sz2)
                txsb.AppendLine(msg)
            End If

            ' Integer percentage: with A1I = 250 and J1I = 3, 300 \ 250 gives 1. The bar is
            ' redrawn only when this value changes.
            Step2I = (J1I * 100) \ A1I
            If Step2I <> Step1I Then
                Step1I = Step2I
                pb1.Value = Step1I
                lblPercent.Text = using1I("# %", Step1I)
                DoEvents(False)
            End If

            ' Pumping messages on every record lets an Esc click run and set CancelRequest
            ' mid-loop.
            DoEvents(False)
            If CancelRequest Then
                lblPercent.Text = LG(1532) & " ..." 'Abbruch
                ' The flag is reset so the next Start is not cancelled at once. Returning False
                ' restores the controls.
                CancelRequest = False
                Exit Function
            End If
        Next J1I
        ' -------------------------------------------------

        txsb.AppendLine(Sz2)
        Msg2 = LG(1533) & "." 'OK
        txsb.AppendLine(Msg2)
        Msg2 = using1I(LG(1534), NoPinUseCntI)
        txsb.AppendLine(Msg2)

        ' saving ...
        Dim sFName2 As String = TS_SESSION_ID & "HitagSTrsProgCheck.txt"
        Try
            Dim A3 As Integer = FreeFile()
            FileOpen(A3, sFName2, OpenMode.Output)
            Print(A3, txsb.ToString())
            FileClose(A3)
        Catch e As Exception
            Msg2 = sFName2 & vbNewLine & "(" & e.Message & ")"
            MsgBox1(Msg2, MsgBoxStyle.Exclamation, "")
            Exit Function
        End Try

        Call StartProgramm(Me, "Notepad.exe", " " & sFName2, True)
        pause(1000)

        Return True

    End Function

    Private Sub cmdStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStart.Click
        lblPercent.Text = "0 %"
        cmdStart.Enabled = False
        chkListAll.Enabled = False

        cmdEsc.Text = LG(10)

        ' A nonzero pointer marks the run as busy for cmdEsc_Click and FormClosing.
        MousePointer = 13
        DoEvents(False)

        If HitagSTrsProgCheckAll() Then
            MousePointer = 0
            Me.DialogResult = DialogResult.OK
        Else
            MousePointer = 0
            cmdEsc.Text = LG(379)
            chkListAll.Enabled = True
            cmdStart.Enabled = True
        End If
    End Sub

    Private Sub cmdEsc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEsc.Click
        If MousePointer <> 0 Then
            ' DialogResult None keeps the dialog open until the loop notices the cancel request.
            Me.DialogResult = DialogResult.None
            CancelRequest = True
        Else
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub trsprogcheckF_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Text = ELS5_INFO & LG(1531)

        lblPercent.Text = ".........."
        chkListAll.Text = LG(1535)

        cmdStart.Text = LG(53)
        cmdEsc.Text = LG(379)
    End Sub

    Private Sub trsprogcheckF_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If MousePointer <> 0 Then
            Me.DialogResult = DialogResult.None
            CancelRequest = True
            ' Closing is refused while a run is active. The loop then exits on the flag and
            ' restores the pointer to 0, so a later close succeeds.
            e.Cancel = True
        End If
    End Sub
End Class
