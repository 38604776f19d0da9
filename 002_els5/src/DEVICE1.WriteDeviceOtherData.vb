' Writes one named column of a device reader's Device_OtherData row. The row is inserted when its
' MandantNr lookup comes back empty, and otherwise updated only if the stored value differs. Each
' write also stamps the change time and operator, and the result is True only on a successful
' write or when nothing changed.
Option Strict Off
Option Explicit On

Partial Module DEVICE1
    Public Function Write_DeviceOtherData(ByVal DeviceNr As Integer, ByVal LeserIdx As Integer, ByVal xfield As String, ByVal xdata As String) As Boolean

        Dim xtable As String = "quadalin.Device_OtherData"
        Dim sql As String
        Dim ok_INSERT As Boolean
        Dim xerror As Boolean
        ' The lookups and the update share this where clause, so the row that is read is the row
        ' that is changed; LeserIdx 3 appends " and LeserIdx=3".
        Dim xwhere As String = WhereDeviceNr(DeviceNr) & " and LeserIdx=" & CStr(LeserIdx)
        Dim xMandantNr As String = ELS_5.Get_Field(xtable, "MandantNr", xwhere, xerror, False)
        ' On a lookup error, the function returns its default False.
        If xerror Then Exit Function

        If xMandantNr = "" Then
            ' New rows always get MandantNr 0.
            xMandantNr = "0"
            Dim ok_INSERT1 As Boolean
            Dim sqlFields As String = " (" & "DeviceNr"
            Dim sqlValues As String = CStr(DeviceNr)

            sqlFields = sqlFields & "," & "LeserIdx"
            sqlValues = sqlValues & "," & CStr(LeserIdx)

            ' xfield goes in unquoted as a column name; only xdata passes through AddHk.
            sqlFields = sqlFields & "," & xfield
            sqlValues = sqlValues & "," & AddHk(xdata)

            sqlFields = sqlFields & "," & "LetzteAenderung_am"
            sqlValues = sqlValues & "," & "now(*)"

            sqlFields = sqlFields & "," & "LetzteAenderung_von"
            ' Only the first 20 characters of the operator name are stored.
            sqlValues = sqlValues & "," & AddHk(Mid(ELS_5.bediener, 1, 20))

            sqlFields = sqlFields & "," & "MandantNr" & ")"
            sqlValues = sqlValues & "," & xMandantNr

            sql = using2S("insert into # values(#)", xtable & sqlFields, sqlValues)
            ok_INSERT1 = SQL_ExecInsertStatement(xtable, "", "", sql, 0, ok_INSERT, "", -1, True)
            If ok_INSERT1 Then Write_DeviceOtherData = True
        Else

            Dim oldText As String = ELS_5.Get_Field(xtable, xfield, xwhere, xerror, False)
            If xerror Then Exit Function
            ' An equal value skips the update, so the change stamp stays as it was.
            If oldText = xdata Then
                Write_DeviceOtherData = True
                Exit Function
            End If

            sql = "update " & xtable
            sql = sql & using2S(" set #=#", xfield, AddHk(xdata))
            sql = sql & "," & "LetzteAenderung_am=now(*)"
            sql = sql & "," & "LetzteAenderung_von=" & AddHk(Mid(ELS_5.bediener, 1, 20))
            sql = sql & " " & xwhere
            If SQL_ExecUpdateStatement(xtable, "", "", sql, 0, ok_INSERT, "", -1, True) Then Write_DeviceOtherData = True

        End If

    End Function

End Module
