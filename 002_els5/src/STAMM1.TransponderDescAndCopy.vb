' Loads the transponder-type descriptions from the table quadalin.Transponder_Typen into the
' shared xTransponderDesc array, and shows a checklist dialog where the user picks which parts of
' a record to copy. Read_TransponderDesc counts the rows with Get_Count, reads both columns with
' ReadXRowsXFields, then moves each description into a fixed slot chosen by its type number.
' ChooseCopy passes the user's choices back through its ByRef flags and returns how many parts
' were ticked.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module STAMM1

    ''' <summary>
    ''' Returns False when the count fails, the table is empty or the read fails, and True once
    ''' every row has been placed.
    ''' </summary>
    Public Function Read_TransponderDesc() As Boolean
        Dim mCnt, i, NrTTyp As Integer
        Dim vSql, vSerial, vSort As String
        Dim Fehler As Boolean
        'liest alle Transpondertypen-Beschreibungs in Array
        Dim tN As String
        tN = "quadalin.Transponder_Typen"

        vSerial = ""
        mCnt = Get_Count(tN, vSerial, 0, Fehler)
        If Fehler Then Exit Function

        If mCnt = 0 Then
            MsgBoxDbg(LG(794), MsgBoxStyle.Critical, "")
            Exit Function
        End If

        Dim vField As String
        vField = "TransponderTyp,Beschreibung"
        vSort = "order by TransponderTyp"
        Dim vFCount As Integer
        vFCount = 2
        ' The array is sized mCnt by 2 but filled from index 1, so row 0 and column 0 stay unused.
        Dim zArr(mCnt, vFCount) As String
        Dim zArrPos As Integer
        Dim Fall_Gruppen As Boolean
        If Not ReadXRowsXFields(tN, vField, vSerial, vSort, vFCount, mCnt, zArr, 100, zArrPos, Fall_Gruppen, 0, 0) Then
            Erase zArr
            Exit Function
        End If
        ' Clearing first means any slot whose type is missing from the table ends up as Nothing
        ' instead of keeping an old text.
        System.Array.Clear(xTransponderDesc, 0, xTransponderDesc.Length)
        For i = 1 To zArrPos
            ' The converted type value is shifted up by one before the match. A row whose value
            ' converts to 10 gives NrTTyp 11 and lands in slot 5, while a value of 2 gives 3 and
            ' keeps slot 3.
            NrTTyp = valHexStrI(zArr(i, 1)) + 1
            Select Case NrTTyp
                Case 1 To 4
                    xTransponderDesc(NrTTyp) = zArr(i, 2)
                Case N_TTYP_BUTLER
                    xTransponderDesc(N_TTYP_BUTLER) = zArr(i, 2)
                Case 11
                    xTransponderDesc(5) = zArr(i, 2)
                Case 13
                    xTransponderDesc(6) = zArr(i, 2)
                Case N_TTYP_EM_2
                    xTransponderDesc(7) = zArr(i, 2)
                Case 44
                    xTransponderDesc(8) = zArr(i, 2)
                Case 72
                    xTransponderDesc(11) = zArr(i, 2)
                Case 243
                    xTransponderDesc(0) = zArr(i, 2)
                Case 256
                    xTransponderDesc(9) = zArr(i, 2)
                Case Else
                    ' Unknown types do not stop the loop; they only raise a warning that shows the
                    ' raw type and its description.
                    MsgBoxDbg(using2S(LG(795), zArr(i, 1), zArr(i, 2)), MsgBoxStyle.Exclamation, "")
            End Select
        Next
        Erase zArr
        Read_TransponderDesc = True
    End Function


    ''' <summary>
    ''' Returns 0 with the flags unchanged when the dialog is cancelled. The flags are only ever set
    ''' to True, so unticked parts keep the value the caller passed in. CopyPicUser is the
    ''' exception: it also decides whether that item is offered, and is set to False when it is left
    ''' unticked.
    ''' </summary>
    Public Function ChooseCopy(ByVal xName As String, ByRef CopyData As Boolean, ByRef CopyGrZuo As Boolean, ByRef CopyZRechte As Boolean, ByRef CopyPicUser As Boolean) As Integer
        Dim mSelCount, iGrZuo, iZRechte, iPicUser As Integer

        Dim myD As New listselF
        Dim Titel As String
        Const FormUmbau As Integer = 100

        Titel = RemoveShortCut(els5F.mEdit_EditMode_Copy.Text) & " ..."
        With myD
            .Icon = stammF.Icon
            .Text = Titel
            .lblCount.Visible = False
            .frmSelect.Text = xName
            .cmdUnSetAll.Visible = False
            .cmdSetAll.Visible = False
            ' The frame, the OK and Esc buttons and the form all move up by the same 100, which
            ' keeps them aligned. The list itself shrinks by only 80.
            .frmSelect.Height = .frmSelect.Height - FormUmbau
            .lstSelect.Height = .lstSelect.Height - FormUmbau + 20
            .cmdOk.Top = .cmdOk.Top - FormUmbau
            .cmdEsc.Top = .cmdEsc.Top - FormUmbau
            .Height = .Height - FormUmbau
            .BackColor = System.Drawing.ColorTranslator.FromOle(&HC0FFFF)

        End With
        With myD.lstSelect
            .Items.Add(LG(85)) 'Daten 
            .SetItemChecked(0, True)
            ' The item indexes depend on this switch. With groups the order is data, groups,
            ' access rights and picture user (0 to 3); without groups it is 0 to 2.
            If XXX_GRUPPEN Then
                iGrZuo = 1
                iZRechte = 2
                iPicUser = 3
                .Items.Add(LG(528)) 'Gruppen/Rechte
                .SetItemChecked(iGrZuo, True)
            Else
                iZRechte = 1
                iPicUser = 2
            End If
            .Items.Add(LG(380)) 'Zugangsrechte
            .SetItemChecked(iZRechte, True)

            If CopyPicUser = True Then
                .Items.Add(LG(723)) 'Picasso-User 
                .SetItemChecked(iPicUser, True)
            End If

            .SelectedIndex = -1
        End With

        myD.HelpContextID = stammF.HelpContextID
        Dim Antwort As DialogResult = myD.ShowDialog()

        DoEvents(False)
        If Antwort <> DialogResult.OK Then
            myD.Unload()
            myD = Nothing
            Exit Function
        End If
        With myD.lstSelect
            If .GetItemChecked(0) Then
                CopyData = True
                mSelCount = mSelCount + 1
            End If
            If XXX_GRUPPEN Then
                If .GetItemCheckState(iGrZuo) = CheckState.Checked Then
                    CopyGrZuo = True : mSelCount = mSelCount + 1
                End If
            End If
            If .GetItemChecked(iZRechte) Then
                CopyZRechte = True : mSelCount = mSelCount + 1
            End If
            If CopyPicUser = True Then
                If .GetItemChecked(iPicUser) Then
                    CopyPicUser = True : mSelCount = mSelCount + 1
                Else
                    CopyPicUser = False
                End If
            End If

        End With

        myD.Unload()
        myD = Nothing
        ChooseCopy = mSelCount
    End Function
End Module
