' Reads and updates device records in the Devices, Device_Zuordnung and OnlineStat tables. The
' read functions fill a 1-based string grid through ReadXRowsXFields, take the cells they need,
' then release the grid. The write functions build SQL text by hand and run it through
' SQL_ExecUpdateStatement or SQL_ExecInsertStatement, passing DoCommit on. The status and version
' writers try an update first and insert an OnlineStat row when none exists. Get_Handhelds_hDevice
' sets the shared HandheldCount and hDevice together, and the flags USE_AREA_ZUO, USE_ODBC and
' xLineNr change which path runs.
Partial Module DEVICE1
    Public Function Get_LeserName50(ByVal DeviceNr As Integer) As String
        Dim retWERT As String
        Dim ptrWERT(,) As String
        Dim whrStr, sortStr, retStr As String
        Dim NB, RecRetX, NF As Integer
        Dim eof, forUpdate As Boolean


        NF = 3 : NB = 1
        ReDim ptrWERT(NB, NF)

        retStr = "DeviceTyp,LeserNr,Beschreibung"
        whrStr = "where DeviceNr=" & DeviceNr
        sortStr = ""

        ' If the read fails or returns no row, the caller gets the device number as text, so it
        ' always receives a non-empty label.
        If (Not ReadXRowsXFields("quadalin.Devices", retStr, whrStr, sortStr, NF, _
        NB, ptrWERT, 100, forUpdate, RecRetX, eof, 0) Or RecRetX = 0) Then
            ptrWERT = Nothing
            Get_LeserName50 = CStr(DeviceNr)
            Exit Function
        End If

        ' Row 1 holds DeviceTyp, LeserNr and Beschreibung in the order given in retStr, and
        ' LeserName50 builds the name from them.
        retWERT = LeserName50(DeviceNr, ptrWERT(1, 1), ptrWERT(1, 2), ptrWERT(1, 3))
        ptrWERT = Nothing
        Get_LeserName50 = retWERT

    End Function


    Public Function Get_Handhelds_hDevice() As Boolean
        Dim ii, n, p2, retint As Integer
        Dim eof, forUpdate As Boolean
        Dim ptrWERT(,) As String
        Dim whrStr, sortStr, retStr As String

        ' The count is reset first, so on a failed read the function returns False with
        ' HandheldCount at 0.
        HandheldCount = 0
        ' When area assignment is on, the function reports success with no handhelds and never
        ' queries.
        If USE_AREA_ZUO Then
            Get_Handhelds_hDevice = True
            Exit Function
        End If
        n = 1 : p2 = MAX_LESER
        ' The grid has room for at most MAX_LESER rows, one column each.
        ReDim ptrWERT(p2, n)

        retStr = "DeviceNr"
        whrStr = using1S("where DeviceTyp in (#)", "'04','05'")
        sortStr = "order by DeviceNr asc"

        If Not ReadXRowsXFields("quadalin.Devices", retStr, whrStr, sortStr, n, p2, _
        ptrWERT, 100, forUpdate, retint, eof, 0) Then
            ptrWERT = Nothing
            Exit Function
        End If
        If retint = 0 Then
            ptrWERT = Nothing
            Get_Handhelds_hDevice = True
            Exit Function
        End If
        ' hDevice is used from index 1, so its length matches retint, for example 3 rows fill
        ' hDevice(1) to hDevice(3).
        ReDim hDevice(retint)

        For ii = 1 To retint
            hDevice(ii) = valI(ptrWERT(ii, 1))
        Next
        ptrWERT = Nothing
        ' HandheldCount is set only after hDevice is filled, so the two stay consistent.
        HandheldCount = retint
        Get_Handhelds_hDevice = True

    End Function

    Public Function IsHandheldDevice(ByVal DeviceNr As Integer, ByRef HandheldNr As Integer) As Boolean
        Dim n, p2, retint As Integer
        Dim eof, forUpdate As Boolean
        Dim ptrWERT(,) As String
        Dim whrStr, sortStr, retStr As String

        n = 1 : p2 = 1
        ReDim ptrWERT(p2, n)

        retStr = "HandheldNr"
        whrStr = using1I("where DeviceNr=#", DeviceNr)

        sortStr = ""

        If Not ReadXRowsXFields("quadalin.Device_Zuordnung", retStr, whrStr, sortStr, n, p2, _
        ptrWERT, 100, forUpdate, retint, eof, 0) Then
            ptrWERT = Nothing
            Exit Function
        End If
        HandheldNr = valI(ptrWERT(1, 1))
        ptrWERT = Nothing

        ' The result is True only when exactly one assignment row exists; HandheldNr is assigned
        ' before this check.
        IsHandheldDevice = (retint = 1)

    End Function
    Public Function Set_TuerStat(ByVal DeviceNr As Integer, ByVal stat As String, ByVal DoCommit As Boolean) As Boolean
        Dim toANY, fldLst, valLst, whrStr, updStat As String
        Dim IsEmpty As Boolean
        Dim retint, RecRet As Boolean

        toANY = "quadalin.OnlineStat"

        fldLst = using1S("Datum=now(*),Status=#", AddHk(stat))
        updStat = using2S("update # set #", toANY, fldLst)
        ' DeviceNr 0 updates every device on the current line xLineNr through a subselect.
        If DeviceNr = 0 Then
            Dim subslct As String
            subslct = using2S("select DeviceNr from # where LineNr=#", "quadalin.Devices", CStr(xLineNr))
            updStat = updStat & using1S(" where DeviceNr in (#)", subslct)
        Else
            whrStr = "where DeviceNr=" & DeviceNr
            updStat = updStat & " " & whrStr
            ' Only under ODBC does a pre-read decide whether the row exists. Otherwise IsEmpty
            ' stays False and the update result alone decides.
            If USE_ODBC Then
                fldLst = "DeviceNr"
                valLst = Get_Field(toANY, fldLst, whrStr, retint)
                If retint Then GoTo errXit
                IsEmpty = (valLst = "")
            End If
        End If

        ' When the pre-read found no row, the update is skipped and the code goes straight to the
        ' insert.
        If Not IsEmpty Then
            If Not SQL_ExecUpdateStatement(TBL_ONLINESTAT, "", updStat, _
                100100, RecRet, "", -1, DoCommit) Then GoTo errXit
        End If

        ' For the line-wide or non-positive case there is no single row to insert, so the update
        ' alone counts as success.
        If DeviceNr < 1 Then
            Set_TuerStat = True
            GoTo errXit
        End If
        If RecRet Or IsEmpty Then
            'There is NO Row found for Update, so Insert one
            valLst = CStr(DeviceNr) & ",now(*),"
            If stat = "" Then
                valLst &= "null,null"
            Else
                valLst = valLst & AddHk(stat) & ",null"
            End If
            updStat = using2S("insert into # values(#)", _
            toANY, valLst)
            'Here Exit with False if Insert failed 
            If Not SQL_ExecInsertStatement(TBL_ONLINESTAT, "", updStat, _
                0, RecRet, "", -1, DoCommit) Then GoTo errXit
        End If

        Set_TuerStat = True

errXit:
    End Function
    Public Function Set_DeviceVersion(ByVal DeviceNr As Integer, _
    ByVal version As String, ByVal DoCommit As Boolean) As Boolean
        Dim toANY, fldLst, valLst, whrStr, updStat As String
        Dim IsEmpty As Boolean
        Dim retint, RecRet As Boolean
        Dim xMajor As Integer

        toANY = "quadalin.OnlineStat"

        If version = "" Then
            fldLst = "Version=null"
        Else
            fldLst = "Version=" & AddHk(version)
        End If

        updStat = using2S("update # set # ", toANY, fldLst)
        whrStr = "where DeviceNr=" & DeviceNr
        updStat = updStat & whrStr

        If USE_ODBC Then
            fldLst = "DeviceNr"
            valLst = Get_Field(toANY, fldLst, whrStr, retint)
            If retint Then GoTo errXit
            IsEmpty = (valLst = "")
        End If

        ' OrElse means that on an empty pre-read the update is never run, and only the insert
        ' happens.
        If IsEmpty OrElse _
            SQL_ExecUpdateStatement(TBL_ONLINESTAT, "", updStat, CHECK_ROWNOTFOUND, RecRet, "", -1, DoCommit) _
        Then
            If RecRet Or IsEmpty Then
                'There is NO Row found for Update, so Insert one
                valLst = CStr(DeviceNr) & ",now(*),null,"
                If version = "" Then
                    valLst &= "null"
                Else
                    valLst &= AddHk(version)
                End If
                updStat = using2S("insert into # values(#)", toANY, valLst)
                'Here Exit with False if Insert failed 
                If Not SQL_ExecInsertStatement(TBL_ONLINESTAT, "", updStat, _
                0, RecRet, "", -1, DoCommit) Then GoTo errXit
            End If


            toANY = "quadalin.Devices"
            fldLst = "DX_S3"
            valLst = Get_Field(toANY, fldLst, whrStr, retint)
            If retint Then GoTo errXit

            ' The major number comes from characters 2 and 4 of the version. For example, "V1.2.0"
            ' gives "1" & "2", which is 12.
            xMajor = valI(Mid(version, 2, 1) & Mid(version, 4, 1))
            If xMajor > 0 Then
                ' DX_S3 is compared as text, so the Devices row is written only when the stored
                ' value differs, for example "11" against 12.
                If valLst <> CStr(xMajor) Then
                    valLst = "DX_S3=" & xMajor
                    updStat = using2S("update # set # ", toANY, valLst)
                    updStat = updStat & whrStr
                    If Not SQL_ExecUpdateStatement(TBL_LESER, "", updStat, 0, _
                    RecRet, "", -1, DoCommit) Then GoTo errXit
                End If
            End If

            ' Success requires the OnlineStat write and any DX_S3 sync to succeed. A failed step
            ' leaves the result False.
            Set_DeviceVersion = True
        End If

errXit:
    End Function

    Private Function Set_DeviceAddOnInfo(ByVal DeviceNr As Integer, _
    ByVal xAddOnInfo As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim toANY, whrStr, updStat As String
        Dim RecRet As Boolean

        toANY = "quadalin.Devices"
        whrStr = "DX_I4=" & xAddOnInfo
        ' A single-column update on Devices; the result is True only if SQL_ExecUpdateStatement
        ' succeeds.
        updStat = "update " & toANY & " set " & whrStr & _
            " where DeviceNr=" & DeviceNr
        If SQL_ExecUpdateStatement(TBL_LESER, "", updStat, _
            100, RecRet, "", -1, DoCommit) Then Set_DeviceAddOnInfo = True

    End Function

    Private Function Set_DeviceTransponder(ByVal DeviceNr As Integer, _
    ByVal MaxTransponder As Integer, ByVal DoCommit As Boolean) As Boolean
        Dim toANY, whrStr, updStat As String
        Dim RecRet As Boolean

        toANY = "quadalin.Devices"
        whrStr = "Max_Transponder=" & MaxTransponder
        ' Same pattern as Set_DeviceAddOnInfo, but it writes Max_Transponder instead of DX_I4.
        updStat = "update " & toANY & " set " & whrStr & _
            " where DeviceNr=" & DeviceNr
        If SQL_ExecUpdateStatement(TBL_LESER, "", updStat, _
            100, RecRet, "", -1, DoCommit) Then Set_DeviceTransponder = True

    End Function
End Module
