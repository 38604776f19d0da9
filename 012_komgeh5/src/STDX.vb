Option Strict Off
Option Explicit On
' What the modules linked in from other parts (034 DATABASE, 040 load_lg and db_service) call and
' the presence viewers 012_komgeh5 and 023_aufenthalt5 don't hold themselves; both link this file.
Module STDX

    ' Table names and device type texts that DATABASE.Write_Journal compares; the viewers write no journal.
    Public TBL_LESER As String
    Public TBL_ZUTRITTSRECHT As String
    Public xDeviceTypen(255) As String

    Public Function AddHk(ByVal s As String) As String
        If s = "" Then Return "''"
        If Left(s, 1) <> "'" Then s = "'" & s
        If Right(s, 1) <> "'" Then s = s & "'"
        Return s
    End Function

    Public Function StringMaxChars(ByVal s As String, ByVal MaxChars As Integer) As String
        If Len(s) <= MaxChars Then Return s
        If MaxChars < 3 Then Return ".."
        Return Mid(s, 1, MaxChars - 2) & ".."
    End Function

    Public Function ValI16(ByVal s As String) As Short
        On Error GoTo Err1
        ValI16 = CShort(s)
        Exit Function
Err1:
        If s <> "" And DO_DEBUGMODE Then MsgBox(using1S("Overflow in function valI16(#)", s), MsgBoxStyle.Exclamation)
    End Function

    Public Function MsgBoxDbg(ByVal xText As String, ByVal xType As MsgBoxStyle, Optional ByVal xCaption As String = "") As MsgBoxResult
        Return MsgBox1(xText, xType, xCaption)
    End Function

End Module
