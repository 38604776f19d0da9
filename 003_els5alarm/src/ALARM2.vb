Option Strict Off
Option Explicit On
' The alarm's database module: its statements, connections and fetches go through DATABASE
' (034_tmprecht5, linked); the D-OUT states of eventzuoF and alarmviewF and the DX_C4 update of
' eventxdevF are its own.
Module ALARM2

    Public Enum OUT_STATE
        xNormal
        xON
        xOFF
    End Enum

    ' DATABASE.SQL_ExecUpdateStatement journals with its own texts (lg 101-106), which this
    ' program's 78 texts don't hold: the update runs here and is committed as one statement.
    Public Function SQL_ExecUpdateStatement(ByVal jTableX As String, ByVal jTypeCheck As String, _
    ByVal journal As String, ByVal xsql As String, _
    ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, _
    ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
        SQL_ExecUpdateStatement = DATABASE.SQL_ExecSqlStatement(xsql, IgnoreRet, IgnoreRetDone, DoCommit)
    End Function

End Module

' What the linked DATABASE module names in STDX (012_komgeh5's module, whose other members
' ALARM1 holds itself).
Module STDX
    Public TBL_LESER As String
    Public TBL_ZUTRITTSRECHT As String

    Public Function StringMaxChars(ByVal s As String, ByVal MaxChars As Integer) As String
        If Len(s) > MaxChars Then s = Left(s, MaxChars)
        Return s
    End Function
End Module
