Option Strict Off


'since VS 2012 RC
'Decimal-type "A" := CDec(20100926.0275604D)
'Single  -type "B" := CSng(20100926.0275604)
'Double  -type "C" := CDbl(20100926.0275604)

'Variant  Store As String Length
'Boolean     n/a        2 bytes
'Byte        n/a        1 byte
'Integer     n/a        2 bytes
'Long        n/a        4 bytes	 2 x Short
'Single      n/a        4 bytes	 2 x Short
'Double      n/a        4 bytes	 2 x Short
'Decimal     n/a        4 bytes	 2 x Short



'ITT-Ak-Prog.:  only MF5

Imports Microsoft
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Security

Module zzVSUTL

    Public SQL_ELSTA_ConStr As String

    ''' <summary>
    ''' Returns FBit. sObj and sSrc are used only in the error report, and after an error the result
    ''' is False.
    ''' </summary>
    Public Function CHECK_OK_FBit(ByVal sObj As String, ByVal sSrc As String) As Boolean

        On Error GoTo L_ERR

        Dim res As Boolean

        res = True
        If Not FBit Then
            res = False
        End If
        CHECK_OK_FBit = res

Exit Function

'---------------------------------------
'   Fehlerabsprung

L_ERR:
    Call Display_ErrMsg(ERR.Number, ERR.Description, sObj, sSrc)

End Function

    ''' <summary>
    ''' Keeps an already open connection. Otherwise it drops the old objects and opens a new
    ''' connection with SQL_ELSTA_ConStr.
    ''' </summary>
    Public Sub CONNECT_SQLD_ELSTA(ByVal sObj As String, ByVal sSrc As String)

        On Error GoTo ERR_CONNECT_SQLD_ELSTA

        If Not My.Forms.belbezaF.SQLConnectionELSTA Is Nothing Then
            If My.Forms.belbezaF.SQLConnectionELSTA.State = ConnectionState.Open Then
                Exit Sub
            End If
            My.Forms.belbezaF.SQLConnectionELSTA = Nothing
            My.Forms.belbezaF.SQLCommandELSTA = Nothing
        End If

        My.Forms.belbezaF.SQLConnectionELSTA = New SqlConnection
        My.Forms.belbezaF.SQLCommandELSTA = New SqlCommand
        If Not My.Forms.belbezaF.SQLCommandELSTA Is Nothing Then
            If My.Forms.belbezaF.SQLConnectionELSTA.State = ConnectionState.Open Then
                My.Forms.belbezaF.SQLConnectionELSTA.Close()
            End If
            My.Forms.belbezaF.SQLConnectionELSTA.ConnectionString = SQL_ELSTA_ConStr
            My.Forms.belbezaF.SQLConnectionELSTA.Open()
            ' The command is bound only after Open succeeds. If Open fails, the error is shown and
            ' the new connection stays unopened.
            My.Forms.belbezaF.SQLCommandELSTA.Connection = My.Forms.belbezaF.SQLConnectionELSTA
        End If

Exit Sub

'---------------------------------------
'   Fehlerabsprung

ERR_CONNECT_SQLD_ELSTA:

    Call Display_ErrMsg(Err.Number, Err.Description, "zzVSUTL", sObj & "-" & sSrc, "-")


End Sub

End Module
