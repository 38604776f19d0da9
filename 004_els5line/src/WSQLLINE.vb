Imports els5line.API.DECLARES
Imports els5line.Strings
Imports els5line.USINGX
Imports els5line.FUNCTIONS
Imports els5line.ONLINE1
Imports els5line.HISTORY
Imports vb = Microsoft.VisualBasic
Imports els5line.SOCKET1
Imports els5line.PSRVTCP
Imports els5line.SERVICE1
Imports els5line.DOMCOM1
Imports els5line.DEVICE1
Imports Microsoft.VisualBasic.Compatibility.VB6

Module WSQLLINE
  Public Const DB_NULL As String = "null"
  Public Const DB_NOW As String = "now(*)"
  Public Const DB_DATENOW As String = "date(now(*))"
  Public Const DB_CONNECTION As String = "LineCon"
  Public Const vbTime As Short = -1   '01.12.04
  '
  Public Const WSQL_C1 As Short = 1
  Public Const WSQL_C1_DECL As String = "DECLARE C1 CURSOR FOR S1"
  Public Const WSQL_C1_OPEN As String = "OPEN C1"
  Public Const WSQL_C1_CLOSE As String = "CLOSE C1"
  Public Const WSQL_C1_DROP As String = "DROP STATEMENT S1"
  Public Const WSQL_C2 As Short = 2
  Public Const WSQL_C2_DECL As String = "DECLARE C2 CURSOR FOR S2"
  Public Const WSQL_C2_OPEN As String = "OPEN C2"
  Public Const WSQL_C2_CLOSE As String = "CLOSE C2"
  Public Const WSQL_C2_DROP As String = "DROP STATEMENT S2"
  Public Const WSQL_C3 As Short = 3
  Public Const WSQL_C3_DECL As String = "DECLARE C3 CURSOR FOR S3"
  Public Const WSQL_C3_OPEN As String = "OPEN C3"
  Public Const WSQL_C3_CLOSE As String = "CLOSE C3"
  Public Const WSQL_C3_DROP As String = "DROP STATEMENT S3"
  Public Const MAX_CURSORS As Short = 3
  Public Const SQL_servername As String = "SQLservername"
  Public Const SQL_start As String = "SQLstart"
  Public Const SQL_SUCCESS_WITH_INFO As Integer = 1
  Public Const IGNORE_NOTHING As Integer = 0
  Public Const CHECK_ROWNOTFOUND As Integer = 100100   '22.01.07
  Public Const CHECK_INFOSUCCESS As Integer = 100101   '11.11.09
  Public Const IGNORE_ROWNOTFOUND As Integer = 100
  Public Const IGNORE_INVALID_LOGIN As Integer = -103
  Public Const IGNORE_HASGRANT_PERMISSION As Integer = -120
  Public Const IGNORE_NO_PERMISSION As Integer = -121
  Public Const IGNORE_COLUMN_NOT_FOUND As Integer = -143
  Public Const IGNORE_PRIMARYKEY_ERROR As Integer = -193
  Public Const IGNORE_FOREIGNKEY_ERROR As Integer = -194
  Public Const IGNORE_UNIQUE_ERROR As Integer = -196
  Public Const IGNORE_REFERENZ_ERROR As Integer = -198
  Public Const COMMUNICATION_LINK_FAILURE As Integer = -85
  Public Const NOT_CONNECTED As Integer = -101
  Public Const INVALID_LOGIN As Integer = -103
  Public Const NO_PERMISSION As Integer = -121
  Public Const UNKNOWN_FUNCTION As Integer = -148

  Public HLI As hli2odbc4.HLIFCT4
  Public DB_ConName As String
  Public LastPrepare(MAX_CURSORS) As String
  Public SybaseWin32Dir As String
  Public UserConnName As String

  Public FB_DBNAME As String

  Public LastSqlError As Integer
  Public RowNotFound As Boolean
  Public ELSlineConnected As Boolean
  Public MultiServerOk As Boolean
  Public ValidCheckDisabled As Boolean
  Public USE_ODBC As Boolean
  Public IsFirstDbConnect As Boolean
  Public USE_MSSQL As Boolean
  Public MSSQL_2005 As Boolean
  Public USE_FBSQL As Boolean
  '
  Private IsFetchCommand As Boolean
  Private IsActionCommand As Boolean
  Private NoPermission As Boolean
  Private StartDatabase As Boolean
  Private UserConnected As Boolean
  Private cx(MAX_CURSORS) As String
  '=======================================================================================
  Function Get_FieldList(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef DbError As Boolean, Optional ByVal IgnoreValueTruncated As Boolean = False) As String
    Dim rec(,) As String
    Dim xorder As String, flist As String
    Dim j1, j2, i As Integer
    Dim more, eof As Boolean

    j1 = Get_Result(xtable, using1S("count(#)", xfield), xwhere, DbError)
    If DbError Then
      Return ""
    End If
    If j1 = 0 Then
      Return ""
    End If
    i = InStr(1, LTrim(xfield), "distinct", CompareMethod.Text)
    If i = 1 Then
      xorder = ""
    Else
      xorder = "order by " & xfield
    End If
    j2 = 1
    ReDim rec(j1, j2)
    If Not ReadXRowsXFields(xtable, xfield, xwhere, xorder, j2, j1, rec, 0, eof, j1, more, 0) Then
      DbError = True
      Return ""
    End If
    flist = ""
    For i = 1 To j1
      If i = 1 Then
        flist = rec(i, 1)
      Else
        flist = flist & "," & rec(i, 1)
        If Len(flist) > 500 Then
          If IgnoreValueTruncated Then
            Exit For
          End If
        End If
      End If
    Next
    rec = Nothing
    Return flist
  End Function
  '=======================================================================================
  Function Get_Fields(ByVal xtable As String, ByVal xfield1 As String, ByVal xfield2 As String, ByVal xfield3 As String, ByVal xwhere As String, ByRef DbError As Boolean) As String
    Dim rec(,) As String
    Dim xflist As String, xorder As String, flist As String
    Dim j1, j2, i As Integer
    Dim more, eof As Boolean

    xflist = xfield1 & "," & xfield2
    If xfield3 = "" Then
      j2 = 2
    Else
      xflist = xflist & "," & xfield3
      j2 = 3
    End If
    j1 = 1
    ReDim rec(j1, j2)
    xorder = ""
    If Not ReadXRowsXFields(xtable, xflist, xwhere, xorder, j2, j1, rec, IGNORE_ROWNOTFOUND, eof, j1, more, 0) Then
      DbError = True
      Return ""
    End If
    flist = ""
    For i = 1 To j1
      flist = flist & rec(i, 1) & rec(i, 2)
      If j2 = 3 Then
        flist = flist & rec(i, 3)
      End If
    Next
    rec = Nothing
    Return flist
  End Function
  '=======================================================================================
  Function Get_DatabaseName(ByRef DbError As Boolean) As String
    MSSQL_2005 = True
    If USE_MSSQL Then
      Dim v As String
      Dim pos As Integer
      v = Get_Field("", "@@VERSION", "", DbError)
      If DbError Then Return ""
      pos = InStr(1, v, " 2000 ", CompareMethod.Text)
      If pos > 0 Then
        If pos < 30 Then
          MSSQL_2005 = False
        End If
      End If
    End If
    Return Get_Field("", "DB_NAME()", "", DbError)
  End Function
  '=======================================================================================
  Function Convert_DateTime(ByVal xdt As String) As String
    If USE_MSSQL Then
      Return using1S("convert(datetime,'#',120)", Mid$(xdt, 1, 23))
    ElseIf USE_FBSQL Then
      Return using1S("cast('#' as timestamp)", Mid$(xdt, 1, 24))
    Else
      Return AddHk(xdt)
    End If
  End Function
  '=======================================================================================
  Function Check_SQLSyntax(ByVal xsql As String) As String
    If Not (USE_MSSQL Or USE_FBSQL) Then
      Return xsql
    End If
    Dim dsql As String
    Dim pos As Integer
    dsql = xsql
    pos = InStr(1, dsql, DB_DATENOW, CompareMethod.Text)
    If pos > 0 Then
      If USE_FBSQL Then
        dsql = Replace(dsql, DB_DATENOW, "current_date", , , CompareMethod.Text)
      Else
        dsql = Replace(dsql, DB_DATENOW, "convert(varchar(10),current_timestamp,120)", , , CompareMethod.Text)
      End If
    End If
    pos = InStr(1, dsql, DB_NOW, CompareMethod.Text)
    If pos > 0 Then
      dsql = Replace(dsql, DB_NOW, "current_timestamp", , , CompareMethod.Text)
    End If
    If USE_FBSQL Then
      Dim v As String
      v = "quadalin."
      pos = InStr(1, dsql, v, CompareMethod.Text)
      If pos > 0 Then
        dsql = Replace(dsql, v, "", , , CompareMethod.Text)
      End If
    End If
    Return dsql
  End Function
  '=======================================================================================
  Function Get_User_DBAauth(ByVal Username As String) As Boolean
    Dim db_name As String
    Dim dbaOK, more, eof As Boolean
    Dim usertable, authfield, where As String, order As String
    Dim rec(,) As String
    Dim j1, j2 As Integer
    Dim author As String
    db_name = Get_DatabaseName(dbaOK)
    If dbaOK Then return False
    j2 = 1
    j1 = 1
    ReDim rec(j1, j2)
    where = "where user_name=" & AddHk(Username)
    order = ""
    If USE_MSSQL Then
      If MSSQL_2005 Then '23.08.11
        usertable = ""
        authfield = using1S("IS_ROLEMEMBER('db_owner', '#')", Replace(Username, "'", "''"))
        where = ""
      Else
        usertable = "sysusers"
        authfield = "roles"
        where = "where name='" & Replace(Username, "'", "''") & "'"
      End If
    Else
      If USE_FBSQL Then
        usertable = "Users"
        authfield = "Zugriffsrechte"
      Else
        usertable = "sys.sysuserperms"
        authfield = "dbaauth"
      End If
    End If
    If Not ReadXRowsXFields(usertable, authfield, where, order, j2, j1, rec, IGNORE_ROWNOTFOUND, eof, j1, more, 0) Then
      rec = Nothing
      Return False
    End If
    If j1 <> 0 Then
      If USE_MSSQL Then
        If MSSQL_2005 Then '23.08.11
          author = rec(1, 1)
          dbaOK = (author = "1")
        Else
          author = Mid(rec(1, 1), 1, 2)
          dbaOK = ((valHexStrB(author) And 1) = 1)
        End If
      Else
        If USE_FBSQL Then
          author = rec(1, 1)
          dbaOK = (author = StringS(UCase("o"), 60))
        Else
          author = rec(1, 1)
          dbaOK = (author = "Y")
        End If
      End If
    End If
    rec = Nothing
    Return dbaOK
  End Function
  '=======================================================================================
  Function ConnectAsUser(ByVal pn As String, ByVal pw As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
    Dim dberror As Boolean
    Dim startdb As String
    Dim wsqlcmd As String
    Dim ret As Integer
    '
    bediener = UCase(pn)
    If Not (Not (HLI Is Nothing) OrElse InitSQL()) Then
      Exit Function
    End If
    StartDatabase = True
    startdb = DB_START
    If USE_FBSQL Then
      If Not (FB_DBNAME = "") Then
        startdb = DB_START & ";DBNAME=" & FB_DBNAME
      End If
    End If
    If USE_MSSQL Or USE_FBSQL Then
      wsqlcmd = "START USING DATABASE " & startdb & " as " & UserConnName & " user " & pn & " identified by " & pw
    Else
      wsqlcmd = "START USING DATABASE " & startdb & " as " & UserConnName & " user """ & pn & """ identified by """ & pw & """"
    End If
    dberror = SendWsqlExec(wsqlcmd, ret, IgnoreRet, IgnoreRetDone)
    If Not dberror Then
      Exit Function
    End If
    If IgnoreRetDone Then
      Exit Function
    End If
    '
    wsqlcmd = "SET CONNECTION " & UserConnName
    dberror = SendWsqlExec(wsqlcmd, ret, IGNORE_NOTHING, IgnoreRetDone)
    If Not dberror Then
      Exit Function
    End If
    UserConnected = True
    Return True
  End Function
  '=======================================================================================
  Sub DisconnectUser()
    Dim wsqlcmd As String
    Dim ret As Integer
    Dim IgnoreRetDone As Boolean
    '
    If Not UserConnected Then
      bediener = ""
      HLI = Nothing
      Exit Sub
    End If
    wsqlcmd = "STOP USING DATABASE " & UserConnName
    Call SendWsqlExec(wsqlcmd, ret, IGNORE_NOTHING, IgnoreRetDone)
    bediener = ""
    HLI = Nothing
    UserConnected = False
  End Sub
  '=======================================================================================
  Private Function Create_HLI2ODBC() As Boolean
    On Error GoTo ERR1
    HLI = New hli2odbc4.HLIFCT4
    Return True
BYE:
    Exit Function
ERR1:
    Dim classname As String
    Dim filename As String
    classname = "HLIFCT4"
    filename = "hli2odbc4.dll"
    MsgBoxDbg(using2S(lg(164), classname, filename) & vbCrLf & "(" & Err.Description & ")", vbExclamation)
    Resume BYE
  End Function
  '=======================================================================================
  Private Function Get_ComputerName() As String
    Dim bufstr As String, buflen As Integer
    bufstr = New String(ControlChars.NullChar, 256)
    buflen = 256
    GetComputerName(bufstr, buflen)
    Return LCase(Remove0(bufstr))
  End Function
  '=======================================================================================
  Sub Read_Lines(ByVal CheckValid As Boolean, ByRef DbError As Boolean)
    Dim flist, xorder, xdatafile, where As String
    Dim rec2(,) As String
    Dim j1, j2, i As Integer
    Dim more, eof As Boolean

    where = "where LineNr >0"
    xLineCount = Get_Count("quadalin.Lines", where, 1, DbError)
    If DbError Then Exit Sub
    j1 = MaxI(xLineCount, 1)
    ReDim LineArray(j1)
    xdatafile = "quadalin.Lines"
    flist = "LineNr"
    xorder = "order by LineNr"
    j2 = 1
    ReDim rec2(j1, j2)
    If Not ReadXRowsXFields(xdatafile, flist, where, xorder, j2, j1, rec2, IGNORE_ROWNOTFOUND, eof, j1, more, 0) Then
      rec2 = Nothing
      DbError = True
      Exit Sub
    End If
    For i = 1 To j1   '11.05.11
      LineArray(i) = valI(rec2(i, 1))
      If (i = 1) Then
        If CheckValid Then
          ValidCheckDisabled = (xLineNr <> LineArray(i))
        End If
      End If
    Next
    rec2 = Nothing
  End Sub
  '=======================================================================================
  Function Get_LineNr(ByVal DeviceNr As Integer, ByRef DbError As Boolean) As Integer
    Dim result, where As String
    where = "where DeviceNr=" & DeviceNr
    result = Get_Field("quadalin.Devices", "LineNr", where, DbError)
    Return StringToInt(result, 0, 0, 0)
  End Function
  '=======================================================================================
  Function Check_PSrvPortDb() As Boolean
    Dim datafile, where, flist, inwert As String
    Dim SqlError As Boolean
    Dim IgnoreRetDone As Boolean
    datafile = "quadalin.Lines"
    flist = "LX_I2"
    where = "where LineNr=" & xLineNr
    inwert = Get_Field(datafile, flist, where, SqlError)
    If SqlError Then Exit Function
    If inwert <> "" Then
      If CStr(PSrvPort) = inwert Then
        Return True
      End If
    End If
    inwert = using2S("LX_I2=# #", CStr(PSrvPort), where)
    Return SQL_ExecUpdateStatement("", "", using2S("update # set #", datafile, inwert), 0, IgnoreRetDone, "", -1, True)
  End Function
  '=======================================================================================
  Function Check_IPAddr2() As Boolean
    Dim datafile, flist, where As String
    Dim i As Integer
    Dim SqlError As Boolean
    Dim Computername As String   '25.08.10
    Dim ipFct As IP_FCT   '25.08.10
    ipFct = New IP_FCT   '25.08.10
    Dim remoteip As String   '19.08.11
    Dim localip2 As String 
    remoteip = ""   '19.08.11
    '
    datafile = "quadalin.Lines"
    flist = "LX_C2"
    where = "where LineNr=" & xLineNr
    localip2 = Get_Field(datafile, flist, where, SqlError)   '25.08.10
    If SqlError Then Exit Function
    '
    If localip2 = "" Then   '25.08.10
      localip2 = SearchIniString(ELS5_Inifile, "Settings", "LocalHostIP2", "")   '25.08.10
    End If   '25.08.10
    Computername = Get_ComputerName()   '25.08.10
    If localip2 = "" Then   '25.08.10
      remoteip = ipFct.Get_RemoteIP(Computername, 0)   '25.08.10
    Else   '25.08.10
      For i = 0 To 3   '25.08.10
        remoteip = ipFct.Get_RemoteIP(Computername, i)   '25.08.10
        If remoteip = "" Then Exit For   '25.08.10
        If remoteip = localip2 Then Exit For   '25.08.10
        remoteip = ""   '25.08.10
      Next   '25.08.10
      If remoteip = "" Then   '25.08.10
        remoteip = ipFct.Get_RemoteIP(Computername, 0)   '25.08.10
        If Not RUN_SERVICE Then   '25.08.10
          Dim s As String   '25.08.10
          If xLG_PG = 1 Then   '25.08.10
            s = using1S("Netzwerk-Karte mit IP-Adresse: # wurde nicht gefunden.!", localip2) & vbCrLf   '25.08.10
            s = s & using1S("Statt dessen IP-Adresse: # benutzen.?", remoteip)   '25.08.10
          Else   '25.08.10
            s = using1S("Ethernet card with IP-Address: # was not found.!", localip2) & vbCrLf   '25.08.10
            s = s & using1S("Continue with default IP-Address: #.?", remoteip)   '25.08.10
          End If   '25.08.10
          If MsgBox1(s, vbYesNo Or vbQuestion Or vbDefaultButton2, "") = vbYes Then   '25.08.10
            GoTo S1   '25.08.10
          Else   '25.08.10
            Exit Function   '25.08.10
          End If   '25.08.10
        End If      '25.08.10
      ElseIf i > 0 Then   '25.08.10
        SOCKET1.xsock4_TCP(0).LocalHostIP2 = remoteip   '25.08.10
        SOCKET1.xsock4_UDP.LocalHostIP2 = remoteip   '25.08.10
        DOMCOM1.xsock5.LocalHostIP2 = remoteip   '25.08.10
      End If   '25.08.10
    End If   '25.08.10
S1:   '25.08.10
    If remoteip = "127.0.0.1" Then remoteip = ""   '25.08.10
    If remoteip <> "" Then   '25.08.10
      WriteIniString(LINE_Inifile, "Settings", "IPAddress", remoteip)   '25.08.10
    End If   '25.08.10
    PServIP = remoteip   '25.08.10
    Return True
  End Function
  '=======================================================================================
  Function Get_ThisLineNr() As Boolean
    Dim datafile, where, result, inwert As String
    Dim SqlError As Boolean
    Dim IgnoreRetDone As Boolean

    MultiServerOk = (SQLCLIENT Or SQLSERVER Or (xLineNr > 1) Or (xLineCount > 1))
    If Not MultiServerOk Then Return True

    Dim ComputerName As String
    Dim search_it As Boolean   '04.12.10
    Dim RetVal As Integer   '29.11.05
    '
    ComputerName = Get_ComputerName()
    datafile = "quadalin.Lines"
    where = "where PC_Name=" & AddHk(ComputerName) & " and LineNr=" & xLineNr   '04.12.10
    RetVal = ONLINE1.Get_Count(datafile, where, 0, SqlError)   '31.10.03   '04.12.10
    If SqlError Then Exit Function
    search_it = (RetVal = 1)   '04.12.10
    If search_it Then  '01.12.04
      result = ComputerName
    Else
      where = "where LineNr=" & xLineNr   '04.12.10
      result = Get_Field(datafile, "PC_Name", where, SqlError)
      If SqlError Then Exit Function
      If result <> "" Then
        Dim s1, s3 As String
        s3 = Format2(AppTitle, CStr(xLineNr))   '18.03.09
        s1 = using2S(lg(168), result, s3) & vbCrLf & vbCrLf    '18.03.09 '04.12.10
        s1 = s1 & using2S(lg(169), s3, ComputerName) & ", "   '18.03.09 '04.12.10
        s1 = s1 & using2S(lg(170), "Contoso ELS5", CStr(xLineNr))   '04.12.10
        MsgBoxDbg(s1, MsgBoxStyle.Critical)
        Exit Function
      End If
    End If
    If result <> ComputerName Then
      inwert = "update " & datafile & " set PC_Name=" & AddHk(ComputerName)
      where = "where LineNr=" & xLineNr         '04.12.10
      inwert = inwert & " " & where
      If Not SQL_ExecUpdateStatement(datafile, "", inwert, IGNORE_NOTHING, IgnoreRetDone, "", -1, True) Then Exit Function
    End If
    PC_NAME = ComputerName     '15.01.07
    '
    where = "where LineNr=" & xLineNr   '04.12.10
    result = Get_Field(datafile, "LX_S1", where, SqlError)   '04.12.10
    If SqlError Then Exit Function   '04.12.10
    If result <> CStr(xxCOM(2)) Then   '04.12.10
      Dim i As Integer   '04.12.10
      i = StringToInt(result, 0, 0, 9)   '04.12.10
      If (i = 0) Or (i = 9) Then   '04.12.10
        i = 0   '04.12.10
      End If   '04.12.10
      If ComParameterFound Or (i = 0) Then   '04.12.10
        inwert = "update " & datafile & " set LX_S1=" & xxCOM(2)   '04.12.10
        where = "where LineNr=" & xLineNr   '04.12.10
        inwert = inwert & " " & where   '04.12.10
        If Not SQL_ExecUpdateStatement(datafile, "", inwert, IGNORE_NOTHING, IgnoreRetDone, "", -1, True) Then Exit Function   '04.12.10
      Else   '04.12.10
        xxCOM(2) = valI(result)   '04.12.10
        WriteIniString(ELS5_Inifile, "Settings", "DeviceXX_ComPort", "" & i)   '08.01.07 '08.06.09   '04.12.10
      End If   '04.12.10
    End If   '04.12.10
    '
    where = "where LineNr=" & xLineNr   '04.12.10
    result = Get_Field(datafile, "LX_S2", where, SqlError)   '04.12.10
    If SqlError Then Exit Function   '04.12.10
    If result <> "" Then   '04.12.10
      If result <> CStr(xxCOM(3)) Then   '04.12.10
        Dim i As Integer   '04.12.10
        i = StringToInt(result, 0, 0, 9)   '04.12.10
        If (i = 0) Or (i = 9) Then   '04.12.10
          i = 0   '04.12.10
        End If   '04.12.10
        If i = 0 Then   '04.12.10
          inwert = "update " & datafile & " set LX_S2=" & xxCOM(3)   '04.12.10
          where = "where LineNr=" & xLineNr   '04.12.10
          inwert = inwert & " " & where   '04.12.10
          If Not SQL_ExecUpdateStatement(datafile, "", inwert, IGNORE_NOTHING, IgnoreRetDone, "", -1, True) Then Exit Function   '04.12.10
        Else   '04.12.10
          xxCOM(3) = valI(result)   '04.12.10
          WriteIniString(ELS5_Inifile, "Settings", "Mod_ISDN_ComPort", "" & i)   '08.06.09   '04.12.10
        End If   '04.12.10
      End If   '04.12.10
    End If   '04.12.10
    '
    where = "where LineNr=" & xLineNr     '04.12.10
    result = Get_Field(datafile, "LX_C1", where, SqlError)   '05.01.07 '04.12.10
    If SqlError Then Exit Function   '05.01.07
    '
    If StrUnEqual(result, AppDir0) Then   '05.01.07
      inwert = "update " & datafile & " set LX_C1=" & AddHk(LCase(AppDir0))   '12.12.06 '05.01.07
      where = "where LineNr=" & xLineNr 
      inwert = inwert & " " & where   '04.12.10
      If Not SQL_ExecUpdateStatement(datafile, "", inwert, IGNORE_NOTHING, IgnoreRetDone, "", -1, True) Then Exit Function   '05.01.07 
    End If     '05.01.07
    '
    where = "where LineNr >0"     '04.12.10
    result = Get_Field(datafile, "min(LineNr)", where, SqlError)   '25.06.03
    If SqlError Then Exit Function   '25.06.03
    ValidCheckDisabled = (result <> CStr(xLineNr))   '25.06.03
    '----------------------------------------   '15.06.03
    Return True
  End Function
  '=======================================================================================
  Function Get_DB_I8_VERSION(ByRef DbError As Boolean) As Boolean
    Dim vers As String
    Dim i8 As Integer, maxvers As Integer
    i8 = valI(Read_VarConfig("I8", DbError))
    If DbError Then Exit Function
    vers = CStr(i8)
    maxvers = Len(vers)
    DB_VERSION = Left(vers, maxvers - 4) & "." & CStr(vb.Val(Mid(vers, maxvers - 3, 2))) & "." & CStr(vb.Val(Mid(vers, maxvers - 1, 2)))
    maxvers = 50000 '28.07.14
    If i8 < maxvers Then '22.01.07
      vers = using1S(lg(161), DB_VERSION) & vbCrLf   '06.01.05
      vers = vers & using2S(lg(162), ">= " & My.Application.Info.Version.Major, "0") & vbCrLf & vbCrLf   '29.08.13
      vers = vers & lg(163)
      MsgBoxDbg(vers, MsgBoxStyle.Critical)
      Exit Function
    End If
    Return True
  End Function
  '=======================================================================================
  Function Write_Journal(ByVal SqlWhat As String, ByVal tbl As String, ByVal journal As String, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean   '25.06.03
    Dim datafile, result As String
    Dim SqlError As Boolean
    datafile = "quadalin.Journal"
    If MandantNr < 0 Then   '26.06.03
      Return True   '26.06.03
    End If   '26.06.03
    '
    Dim t1 As String, t2 As String
    Select Case SqlWhat
      Case "D"
        t1 = CheckSql(lg(120))
      Case "I"
        t1 = CheckSql(lg(121))
      Case "O"
        t1 = CheckSql(lg(151))
      Case "U"
        t1 = CheckSql(lg(122))
      Case Else
        Exit Function
    End Select
    t2 = t1 & " (" & CheckSql(tbl) & ") : " & CheckSql(journal)
    If USE_MSSQL Then
      t1 = "current_timestamp,'"
    Else
      t1 = "null, now(*),'"
    End If
    t1 = t1 & SqlWhat & "','"
    t1 = t1 & t2 & "','"
    t1 = t1 & Replace(uid, "'", "''") & "',"
    t1 = t1 & MandantNr
    '
    result = using2S("insert into # values(#)", datafile, t1)
    If SQL_ExecSqlStatement(result, IGNORE_NOTHING, SqlError, DoCommit) Then
      Return True
    End If
  End Function
  '==============================================================================
  Function CheckAlphaNum(ByVal s As String) As String
    Dim i As Integer
    Dim ch As String
    Dim achar As Integer
    Dim accu As String = ""
    For i = 1 To Len(s)
      ch = Mid$(s, i, 1)
      achar = Asc(ch)
      If (achar >= 48) And (achar <= 57) Then
        accu = accu & ch
      ElseIf (achar >= 65) And (achar <= 90) Then  ' A .. Z
        accu = accu & ch
      ElseIf (achar >= 97) And (achar <= 122) Then  ' a .. z
        accu = accu & ch
      End If
    Next
    Return accu
  End Function
  '==============================================================================
  Function CheckSql(ByVal s1 As String) As String
    Dim ch As String
    Dim i As Integer
    ' --- 30.05.99
    CheckSql = Trim$(s1)
    For i = 1 To Len(CheckSql)
      ch = Mid$(CheckSql, i, 1)
      If ch = "'" Then Mid$(CheckSql, i, 1) = "´"
    Next
  End Function
  '=======================================================================================
  Sub checkNUM(ByRef z As Integer, ByVal vbType As Integer)
    Dim [char] As Integer = z
    Select Case vbType
      Case vbInteger
        If [char] <> 8 Then
          If ([char] < Asc("0")) Or ([char] > Asc("9")) Then Beep() : z = 0
        End If
      Case vbDate
        If [char] <> 8 And [char] <> 46 Then
          If ([char] < Asc("0")) Or ([char] > Asc("9")) Then Beep() : z = 0
        End If
      Case vbTime
        If [char] <> 8 And [char] <> Asc(":") Then
          If ([char] < Asc("0")) Or ([char] > Asc("9")) Then Beep() : z = 0
        End If
      Case vbArray
        If [char] <> 8 And [char] <> Asc(",") And [char] <> Asc("-") Then
          If ([char] < Asc("0")) Or ([char] > Asc("9")) Then Beep() : z = 0
        End If
    End Select
  End Sub
  '=======================================================================================
  Function XDateGR(ByVal db As String) As String   '20.11.06
    ' --- formatiert DB-Datum in deutsches Datumsformat: TT.MM.JJJJ
    XDateGR = db
    While Len(XDateGR) < 10   ' 2003-5-5 werden 2003-05-05
      XDateGR = "0" & XDateGR
    End While
    XDateGR = Mid$(XDateGR, 9, 2) & "." & Mid$(XDateGR, 6, 2) & "." & Mid$(XDateGR, 1, 4)
  End Function
  '=======================================================================================
  Function XDateDB(ByVal gr As String) As String   '22.01.07
    ' --- formatiert deutsches Datum in DB-Datumsformat: JJJJ-MM-TT
    XDateDB = gr
    While Len(XDateDB) < 10   ' 5.5.2003 werden 05.05.2003
      XDateDB = "0" & XDateDB
    End While
    XDateDB = Mid$(XDateDB, 7, 4) & "-" & Mid$(XDateDB, 4, 2) & "-" & Mid$(XDateDB, 1, 2)
  End Function
  '=======================================================================================
  Function XDtDb(ByVal enclose As Boolean) As String   '18.08.10
    Dim dt, tm, ds As String
    dt = DateString
    dt = Mid$(dt, 7, 4) & "-" & Mid$(dt, 1, 2) & "-" & Mid$(dt, 4, 2)
    tm = TimeString
    tm = Mid$(tm, 1, 2) & ":" & Mid$(tm, 4, 2) & ":" & Mid$(tm, 7, 2) & ".000"
    If enclose Then
      ds = "'" & dt & " " & tm & "'"
    Else
      ds = dt & " " & tm
    End If
    Return ds
  End Function
  '=======================================================================================
  Function Commit() As Boolean
    Dim dberror As Boolean
    Dim ret As Integer
    Dim wsqlcmd As String
    Dim IgnoreRetDone As Boolean
    '
    CommitRequired = False   '13.11.08
    EventTablesLocked = False
    wsqlcmd = "COMMIT"
    dberror = SendWsqlExec(wsqlcmd, ret, IGNORE_NOTHING, IgnoreRetDone)
    If Not dberror Then
      Exit Function
    End If
    Return True
  End Function
  '=======================================================================================
  Private Function BA2S(ByVal b() As Byte) As String
    On Error Resume Next
    Dim z As Integer
    Dim i As Integer
    Dim v() As Byte
    Dim x As String
    Dim ascii As Integer
    ReDim v(15)
    i = -1
    For z = 17 To 24
      i = i + 1 : v(i) = b(z) \ 16
      i = i + 1 : v(i) = b(z) And 15
    Next
    i = b(16) - IGNORE_ROWNOTFOUND : BA2S = ""
    For z = 0 To 15
      ascii = b(v(z))
      BA2S = BA2S & hex0(ascii, 2)
    Next
    x = ""
    For z = 1 To i * 2 Step 2
      ascii = valHexStrB(Mid$(BA2S, z, 2))
      Select Case z Mod 8
        Case 0 : ascii = ascii - 21
        Case 1 : ascii = ascii - 32
        Case 2 : ascii = ascii - 16
        Case 3 : ascii = ascii - 43
        Case 4 : ascii = ascii - 27
        Case 5 : ascii = ascii - 17
        Case 6 : ascii = ascii - 33
        Case 7 : ascii = ascii - 23
      End Select
      x = x & Chr(ascii)
    Next
    Return x
  End Function
  '=======================================================================================
  Private Sub GDNP(ByRef pn As String, ByRef pw As String)
    Dim v() As Byte 
    If USE_FBSQL Then
      pn = "CONTOSOELSDBA"
      v = New Byte(24) {}
      pw = BA2S(v)
      Exit Sub
    End If
    pn = "elsline"
    v = New Byte(24) {}
    pw = BA2S(v)
  End Sub
  '=======================================================================================
  Function ConnectAsELSline(ByVal LineCon As String) As Boolean
    onlineF.AddToText(lg(123), 9, False, False)
    '
    Dim pn As String, pw As String, wsqlcmd As String, startdb As String
    Dim IgnoreRetDone As Boolean, ret As Integer

    pn = ""
    pw = ""
    GDNP(pn, pw)
    bediener = UCase(pn)
    If Not (Not (HLI Is Nothing) OrElse InitSQL()) Then
      Exit Function
    End If
    StartDatabase = True
    startdb = DB_START
    If USE_FBSQL Then
      If Not (FB_DBNAME = "") Then
        startdb = DB_START & ";DBNAME=" & FB_DBNAME
      End If
      bediener = UCase("elsline")
    End If
    If USE_MSSQL Or USE_FBSQL Then
      wsqlcmd = "START USING DATABASE " & startdb & " as " & LineCon & " user " & pn & " identified by " & pw
    Else
      wsqlcmd = "START USING DATABASE " & startdb & " as " & LineCon & " user """ & pn & """ identified by """ & pw & """"
    End If
    If Not SendWsqlExec(wsqlcmd, ret, INVALID_LOGIN, IgnoreRetDone) Then
      Exit Function
    End If
    If IgnoreRetDone Then
      wsqlcmd = lg(124) & vbCrLf
      wsqlcmd = wsqlcmd & lg(125)
      MsgBox1(wsqlcmd, vbExclamation, "")
      Exit Function
    End If
    '
    wsqlcmd = "SET CONNECTION " & LineCon
    Call SendWsqlExec(wsqlcmd, ret, IGNORE_NOTHING, IgnoreRetDone)
    ELSlineConnected = True
    Return True
    '
  End Function
  '=======================================================================================
  Function DateTimeToDB() As String
    Dim datuxl, timeb, ds As String
    datuxl = DateString
    timeb = TimeString
    ds = Mid$(datuxl, 7, 4) & "-" & Mid$(datuxl, 1, 2) & "-" & Mid$(datuxl, 4, 2) & " "
    ds = ds & timeb
    Return ds
  End Function
  '=======================================================================================
  Function DateDbToGr(ByVal d As String) As String
    If Len(d) <> 10 Then
      Return d
    End If
    DateDbToGr = Mid$(d, 9, 2) & "." & Mid$(d, 6, 2) & "." & Mid$(d, 1, 4)
  End Function
  '=======================================================================================
  Function DateTimeDbToGr(ByVal d As String, Optional ByVal IncludeSeconds As Boolean = False) As String
    Dim t As String
    If Len(d) < 19 Then
      Return d
    End If
    If IncludeSeconds Then
      t = Mid$(d, 12, 8)
    Else
      t = Mid$(d, 12, 5)
    End If
    DateTimeDbToGr = Mid$(d, 9, 2) & "." & Mid$(d, 6, 2) & "." & Mid$(d, 1, 4) & " " & t
  End Function
  '=======================================================================================
  Function DateTimeDbToGrSS(ByVal d As String) As String
    If Len(d) < 19 Then
      Return d
    End If
    Return Mid$(d, 9, 2) & "." & Mid$(d, 6, 2) & "." & Mid$(d, 1, 4) & " " & Mid$(d, 12, 8)
  End Function
  Function DateTimeDbToSort(ByVal d As String) As String
    If Len(d) < 19 Then
      Return d
    End If
    Return Mid$(d, 1, 16)
  End Function
  '=======================================================================================
  Sub DisconnectELSline(ByVal LineCon As String)
    Static di_used As Boolean
    Dim wsqlcmd As String, ret As Integer
    Dim IgnoreRetDone As Boolean
    If di_used Then Exit Sub
    di_used = True
    If ELSlineConnected Then
      onlineF.AddToText(lg(126), 9, False, False)
      Call Set_TuerStat(IGNORE_NOTHING, DB_NULL, True)   '25.06.03
      wsqlcmd = "STOP USING DATABASE " & LineCon
      Call SendWsqlExec(wsqlcmd, ret, IGNORE_NOTHING, IgnoreRetDone)   '25.06.03
    End If
    HLI = Nothing
    ELSlineConnected = False
    di_used = False
  End Sub
  '=======================================================================================
  Function EncloseOrNull(ByVal s1 As String) As String
    If Trim$(s1) = "" Then
      Return DB_NULL
    End If
    Return AddHk(Trim$(s1))
  End Function
  Function Read_BinData(ByVal xtable As String, ByVal xfield As String, ByVal xwhere As String, ByRef dest As String, ByVal datalen As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
    If USE_FBSQL Then
      xtable = Remove_QuadaLin(xtable)
    End If
    Dim dberror As Boolean
    Dim ret As Integer
    Dim wsqlcmd As String
    wsqlcmd = using2S("PREPARE S3 FROM SELECT # FROM #", xfield, xtable)
    If xwhere <> "" Then
      wsqlcmd = wsqlcmd & " " & xwhere
    End If
    dberror = SendWsqlExec(wsqlcmd, ret, WSQL_C3, IgnoreRetDone)
    If Not dberror Then Exit Function
    dberror = SendWsqlExec(WSQL_C3_DECL, ret, IGNORE_NOTHING, IgnoreRetDone)
    If Not dberror Then Exit Function
    dberror = SendWsqlExec(WSQL_C3_OPEN, ret, IGNORE_NOTHING, IgnoreRetDone, wsqlcmd)
    If Not dberror Then Call SendWsqlExec(WSQL_C3_DROP, ret, -180, dberror) : Exit Function
    If BinFetchSqlDb(dest, WSQL_C3, datalen, IgnoreRet, IgnoreRetDone) Then
      Read_BinData = True
    Else
      dest = ""
      Read_BinData = IgnoreRetDone
    End If
    Call SendWsqlExec(WSQL_C3_CLOSE, ret, IGNORE_NOTHING, dberror)
    Call SendWsqlExec(WSQL_C3_DROP, ret, IGNORE_NOTHING, dberror)
  End Function
  ' --- binary field from database
  '=======================================================================================
  Function BinFetchSqlDb(ByRef dest As String, ByVal c As Integer, ByVal datalen As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
    Static record As New FixedLengthString(8194)
    Static x As New FixedLengthString(1026)
    Dim wsqlcmd As String, ret As Integer, ObjectSize As Short
    Dim dbok As Boolean
    RowNotFound = False
    wsqlcmd = using1S("FETCH ABSOLUTE 1 #", cx(c))
    IsFetchCommand = True
    dbok = SendWsqlExec(wsqlcmd, ret, IgnoreRet, IgnoreRetDone)
    IsFetchCommand = False
    If Not dbok Then Exit Function
    '
    If ret <> IGNORE_NOTHING Then
      If ret = IGNORE_ROWNOTFOUND Then   '08.10.06
        RowNotFound = True
        x.Value = " "
        ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
        If IgnoreRet <> IGNORE_ROWNOTFOUND Then
          MsgBox1(LastPrepare(c) & vbCrLf & wsqlcmd & vbCrLf & vbCrLf & using2S("SQL Error # : #", CStr(ret), Remove0(x.Value)), vbExclamation, "SQL-FETCH")
        End If
      Else
        x.Value = " "
        ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
        MsgBox1(wsqlcmd & vbCrLf & vbCrLf & using2S("SQL Error # : #", CStr(ret), Remove0(x.Value)), vbExclamation, "SQL-FETCH")
      End If
    Else
      ret = HLI.wsqlgetfield(cx(c), 0, ObjectSize, record.Value, datalen + 2)
      If ret <> 0 Then
        x.Value = " "
        ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
        MsgBox1("WSqlGetField()" & vbCrLf & vbCrLf & using2S("SQL Error # : #", CStr(ret), Remove0(x.Value)), vbExclamation, "SQL-GETFIELD")
      Else
        dest = Mid$(record.Value, 1, datalen)
        Return True
      End If
    End If
  End Function
  '=======================================================================================
  Function FetchSqlDb(ByVal LfdNr As Integer, ByVal anz As Integer, ByRef record() As String, ByVal c As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean) As Boolean
    Static x As New FixedLengthString(1026)
    Static record2 As New FixedLengthString(512 + 2)
    Dim wsqlcmd As String, ret As Integer, i As Integer, ObjectSize As Short
    Dim dbok As Boolean
    RowNotFound = False
    wsqlcmd = "FETCH " & cx(c)
    IsFetchCommand = True
    dbok = SendWsqlExec(wsqlcmd, ret, IgnoreRet, IgnoreRetDone)
    IsFetchCommand = False
    If Not dbok Then Exit Function
    '
    If ret <> IGNORE_NOTHING Then
      If ret = IGNORE_ROWNOTFOUND Then   '08.10.06
        RowNotFound = True
        x.Value = " "
        ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
        If IgnoreRet <> IGNORE_ROWNOTFOUND Then
          MsgBox1(LastPrepare(c) & vbCrLf & wsqlcmd & vbCrLf & using2S("SQL Error # : #", CStr(ret), Remove0(x.Value)), vbExclamation, "SQL-FETCH")
        End If
        Exit Function
      End If
      x.Value = " "
      ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
      MsgBox1(wsqlcmd & vbCrLf & using2S("SQL Error # : #", CStr(ret), Remove0(x.Value)), vbExclamation, "SQL-FETCH")
      Exit Function
    End If
    '
    For i = 1 To anz
      record2.Value = " "
      ret = HLI.wsqlgetfield(cx(c), i - 1, ObjectSize, record2.Value, Len(record2.Value) - 2)
      If ret <> 0 Then
        x.Value = " "
        ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
        MsgBox1("WSqlGetField()" & vbCrLf & using2S("SQL Error # : #", CStr(ret), Remove0(x.Value)), vbExclamation, "SQL-GETFIELD")
        Exit Function
      End If
      record(i) = Remove0(record2.Value)
    Next
    Return True
  End Function
  '=======================================================================================
  Function Remove_QuadaLin(ByVal s As String) As String
    Dim lx As String
    Dim pos As Integer
    lx = "quadalin."
    pos = InStr(1, s, lx, CompareMethod.Text)
    If pos = 0 Then Return s
    If pos = 1 Then
      Return Mid$(s, 10)
    Else
      Return Mid$(s, 1, pos - 1) & Mid$(s, pos + 9)
    End If
  End Function
  '=======================================================================================
  Function Remove0(ByVal cstring As String) As String
    Dim position As Integer
    position = InStr(1, cstring, vbNullChar, CompareMethod.Text)
    If position > 0 Then
      If position > 1 Then
        Remove0 = Mid$(cstring, 1, position - 1)
      Else
        Remove0 = ""
      End If
    Else
      Remove0 = RTrim(cstring)
    End If
  End Function
  ' convert string containing NULL for C/C++ to
  ' proper Basic-string
  '=======================================================================================
  Sub Rollback()
    Dim ret As Integer
    Dim wsqlcmd As String
    Dim IgnoreRetDone As Boolean
    '
    CommitRequired = False
    EventTablesLocked = False
    wsqlcmd = "ROLLBACK"
    Call SendWsqlExec(wsqlcmd, ret, IGNORE_NOTHING, IgnoreRetDone)
  End Sub
  '=======================================================================================
  Function SendWsqlExec(ByVal cmd As String, ByRef ret As Integer, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, Optional ByVal xsql As String = "") As Boolean
    Dim x As New FixedLengthString(1026)
    Dim s2, s3 As String
    Dim dbstart As Boolean
    '
    If (HLI Is Nothing) Then Exit Function
    If StartDatabase Then   '14.06.12
      dbstart = True : StartDatabase = False   '14.06.12
    End If   '14.06.12
    IgnoreRetDone = False
    NoPermission = False
    If IgnoreRet >= WSQL_C1 Then   '28.02.04
      If IgnoreRet <= WSQL_C3 Then   '28.02.04
        LastPrepare(IgnoreRet) = cmd   '28.02.04
        IgnoreRet = IGNORE_NOTHING   '28.02.04
      End If   '28.06.12
    End If   '28.06.12
    ret = HLI.wsqlexec(cmd)
    LastSqlError = ret      ' save the HLI SQL error
    If ret <> IGNORE_NOTHING Then
      If USE_MSSQL Or USE_FBSQL Then
        If Not (ret = IgnoreRet) Then
          If ret = IGNORE_PRIMARYKEY_ERROR Then
            Select Case IgnoreRet
              Case IGNORE_UNIQUE_ERROR, IGNORE_REFERENZ_ERROR, IGNORE_FOREIGNKEY_ERROR   '07.09.17 
                IgnoreRet = IGNORE_PRIMARYKEY_ERROR
            End Select
          End If
        End If
      End If
      If ret = IgnoreRet Then
        If Not IsFetchCommand Then
          x.Value = " "
          ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
        End If
        IgnoreRetDone = True
        Return True
      ElseIf (ret = IGNORE_PRIMARYKEY_ERROR) And (IgnoreRet = IGNORE_FOREIGNKEY_ERROR) Then  '10.04.07
        x.Value = " "
        ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
        IgnoreRetDone = True
        Return True
      ElseIf (ret = IGNORE_ROWNOTFOUND) And (IsFetchCommand) Then   '22.01.07
        Return True   '22.01.07
      End If      '22.01.07
      x.Value = " "
      ret = HLI.wsqllasterror(x.Value, Len(x.Value) - 2, IGNORE_NOTHING)
      s2 = using2S("SQL Error # : #", CStr(ret), Remove0(x.Value))
      If USE_ODBC Then
        s2 = Replace(s2, vbCrLf, " - ",,, CompareMethod.Text)   '18.06.12
        s2 = Replace(s2, vbLf, " - ",,, CompareMethod.Text)
        s2 = Replace(s2, " -  - ", " - ",,, CompareMethod.Text)
      End If
      Select Case ret
        Case NO_PERMISSION   '12.06.12
          ' Remark: NO_PERMISSION by open cursor triggers
          ' againstr table 'Lines' if kdnr is not zero.
          ' That was only possible in the past for dom150.is1
          ' and dom600.d4u  '08.10.13
          GoTo BY2
        Case INVALID_LOGIN
          GoTo BY1
        Case NOT_CONNECTED, COMMUNICATION_LINK_FAILURE
          If DoAreaConfig Then
            s3 = "SQL-EXEC : " & cmd & vbCrLf & s2 & vbCrLf & vbCrLf
            s3 = s3 & using1S(lg(127), DB_START)
            MsgBox(s3, vbCritical)
            HLI = Nothing
            End
          End If
          Beep()
          onlineF.AddToText("SQL-EXEC : " & cmd, 4, False, False)
          onlineF.AddToText(vbTab & s2, 12, False, False)
          s3 = using1S(lg(127), DB_START)
          onlineF.AddToText(vbTab & s3, 12, False, False)
          ELSlineConnected = False    '02.02.16
          CommitRequired = False   '13.11.08
          EventTablesLocked = False
          HLI = Nothing
          GoTo BY4
        Case Else
      End Select
      If dbstart Then   '15.06.12
        If (USE_MSSQL) And LastSqlError = SQL_SUCCESS_WITH_INFO Then   '11.11.09
          Return True   '11.11.09
        End If   '11.11.09
        If DoAreaConfig Then
          s3 = s2 & vbCrLf
          s3 = s3 & using2S(lg(131), DB_START, LCase(bediener))   '09.07.09
          MsgBox(s3, vbExclamation)
        Else
          s3 = using2S(lg(131), DB_START, LCase(bediener))   '09.07.09
          onlineF.AddToText("SQL-EXEC : " & s2, 4, False, False)
          onlineF.AddToText(vbTab & s3, 12, False, False)
          s3 = "SQL-EXEC : " & s2 & vbCrLf & s3
          If IsFirstDbConnect Then
            MsgBoxDbg(s3, vbCritical)
          Else
            Beep()   '11.08.08
            WriteDebugFile(s3)
          End If
        End If
      ElseIf (USE_MSSQL) And LastSqlError = SQL_SUCCESS_WITH_INFO And IgnoreRet = CHECK_INFOSUCCESS Then   '11.11.09
        If DebugOn Then   '06.06.17
          onlineF.AddToText("SQL-EXEC : " & cmd, 5, False, False)   '11.11.09
          onlineF.AddToText(vbTab & s2, 5, False, False)   '11.11.09
        End If   '11.11.09
        Return True   '11.11.09
      ElseIf (USE_FBSQL) And LastSqlError = SQL_SUCCESS_WITH_INFO And IgnoreRet = IGNORE_ROWNOTFOUND And ret = IGNORE_ROWNOTFOUND Then   ' 11.11.11
        Return True   ' 11.11.11
      Else   '15.06.12
        If DoAreaConfig Then   '15.06.12
          s3 = "SQL-EXEC : " & cmd & vbCrLf & s2   '25.08.10
          MsgBox(s3, vbExclamation)   '25.08.10
        Else   '25.08.10
          onlineF.AddToText("SQL-EXEC : " & Format2(cmd, xsql), 4, False, False)   '31.08.10
          onlineF.AddToText(vbTab & s2, 12, False, False)   ' 13.12.11
          Beep()   '13.12.11
          DisconnectELSline(DB_ConName)   '13.12.11
        End If   '25.08.10
      End If       '15.06.12
    Else
      Return True
    End If
BY4:
    Exit Function
BY1:
    Beep()   '13.12.11
    If DoAreaConfig Then   '13.12.11
      s3 = lg(129) & vbCrLf
      s3 = s3 & lg(130)
      MsgBox(s3, vbExclamation)
      GoTo BY4
    End If
    s3 = lg(129) & " "
    s3 = s3 & lg(130)
    onlineF.AddToText("SQL-EXEC : " & s3, 12, False, False)
    CancelProgram = True
    GoTo BY4
BY2:
    If IsActionCommand Then
      NoPermission = True
      CancelProgram = True
      GoTo BY4
    End If
    Beep()   '15.06.12
    If DoAreaConfig Then   '15.06.12
      s3 = "SQL-EXEC : " & cmd & vbCrLf & s2   '10.08.10
      MsgBox(s3, vbExclamation)   ' --- valid for this database session
    Else
      onlineF.AddToText("SQL-EXEC : " & cmd, 4, False, False)   '31.08.10
      onlineF.AddToText(vbTab & s2, 12, False, False)   ' 13.12.11
      DisconnectELSline(DB_ConName)   '25.08.10
    End If
    GoTo BY4
  End Function
  '=======================================================================================
  Function SQL_ExecDeleteStatement(ByVal tbl As String, ByVal journal As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
    ' --- 24.01.07
    Dim dberror As Boolean
    Dim ret As Integer
    If USE_MSSQL Or USE_FBSQL Then
      xsql = Check_SQLSyntax(xsql)
    End If
    If IgnoreRet = CHECK_ROWNOTFOUND Then
      Dim datafile As String, where As String
      Dim s1 As String
      Dim i As Integer
      Dim RowCount As Integer
      Dim SqlError As Boolean
      '
      datafile = ""
      where = ""
      For i = 13 To Len(xsql)
        s1 = Mid$(xsql, i, 1)
        If s1 = " " Then
          where = Mid$(xsql, i + 1)
          Exit For
        End If
        datafile = datafile & s1
      Next
      RowCount = Get_Count(datafile, where, 0, SqlError)
      If SqlError Then Exit Function
      If RowCount = 0 Then   ' Oct.10.17
        IgnoreRetDone = True
        Return True
      End If
      IgnoreRet = IGNORE_ROWNOTFOUND
    End If
    If USE_FBSQL Then '02.10.17
      If InStr(1, xsql, "Parameter", CompareMethod.Text) > 0 Then
        If InStr(1, xsql, """Parameter""", CompareMethod.Text) = 0 Then
          xsql = Replace(xsql, "Parameter", """Parameter""", , , CompareMethod.Text)
        End If
      End If
    End If '02.10.17
    IsActionCommand = True   '12.06.12
    dberror = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
    IsActionCommand = False   '12.06.12
    If Not dberror Then
      If NoPermission Then   '13.08.07
        MsgBox1(using1S(lg(132), tbl), vbExclamation, "")   ' --- not allowed to delete                                                                    '13.08.07
      End If      '13.08.07
      Exit Function   '13.08.07
    End If     '13.08.07
    If Not IgnoreRetDone Then   '27.02.04
      Call Write_Journal("D", tbl, journal, uid, MandantNr, DoCommit)   '25.06.03
      If DoCommit Then   '20.03.02
        If Not Commit() Then Rollback() : Exit Function   '20.03.02
      Else   '20.03.02
        CommitRequired = True   '13.11.08
      End If   '20.03.02
    End If   '27.02.04
    Return True
  End Function
  '=======================================================================================
  Function SQL_ExecInsertStatement(ByVal tbl As String, ByVal journal As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
    ' --- 22.01.07
    Dim dberror As Boolean
    Dim ret As Integer
    If USE_MSSQL Or USE_FBSQL Then
      xsql = Check_SQLSyntax(xsql)
    End If
    IsActionCommand = True   '12.06.12
    dberror = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
    IsActionCommand = False   '12.06.12
    If Not dberror Then
      If NoPermission Then   '13.08.07
        MsgBox1(using1S(lg(133), tbl), vbExclamation, "")   ' --- not allowed to add                                                                        '13.08.07
      End If      '13.08.07
      Exit Function   '13.08.07
    End If     '13.08.07
    If Not IgnoreRetDone Then    '20.03.02
      Call Write_Journal("I", tbl, journal, uid, MandantNr, DoCommit)   '25.06.03
      If DoCommit Then   '20.03.02
        If Not Commit() Then Rollback() : Exit Function   '20.03.02
      Else   '20.03.02
        CommitRequired = True   '13.11.08
      End If   '20.03.02
    End If   '20.03.02
    Return True
  End Function
  '=======================================================================================
  Function SQL_ExecUpdateStatement(ByVal tbl As String, ByVal journal As String, ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal uid As String, ByVal MandantNr As Integer, ByVal DoCommit As Boolean) As Boolean
    ' --- 22.01.07
    Dim dberror As Boolean
    Dim ret As Integer
    If USE_MSSQL Or USE_FBSQL Then
      xsql = Check_SQLSyntax(xsql)
    End If
    If IgnoreRet = CHECK_ROWNOTFOUND Then
      Const wh As String = " where "
      Dim datafile As String, where As String
      Dim s1 As String
      Dim i, j As Integer
      Dim RowCount As Integer
      Dim SqlError As Boolean
      '
      datafile = ""
      where = ""
      For i = 8 To Len(xsql)
        s1 = Mid$(xsql, i, 1)
        If s1 = " " Then
          s1 = LCase(xsql)
          j = InStr(i, s1, wh, CompareMethod.Text)
          If j <= i Then Exit For
          where = Mid$(xsql, j + 1)
          Exit For
        End If
        datafile = datafile & s1
      Next
      RowCount = Get_Count(datafile, where, 0, SqlError)
      If SqlError Then Exit Function
      If RowCount = 0 Then    '14.09.04
        IgnoreRetDone = True
        Return True
      End If
      IgnoreRet = IGNORE_ROWNOTFOUND
    End If
    IsActionCommand = True   '12.06.12
    dberror = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
    IsActionCommand = False   '12.06.12
    If Not dberror Then
      If NoPermission Then   '13.08.07
        MsgBox1(using1S(lg(134), tbl), vbExclamation, "")   ' --- not allowed to update                                                                   '13.08.07
      End If   '13.08.07
      Exit Function   '13.08.07
    End If   '13.08.07
    If Not IgnoreRetDone Then   '27.02.04
      Call Write_Journal("U", tbl, journal, uid, MandantNr, DoCommit)   '25.06.03
      If DoCommit Then   '20.03.02
        If Not Commit() Then Rollback() : Exit Function   '20.03.02
      Else   '20.03.02
        CommitRequired = True   '13.11.08
      End If   '20.03.02
    End If   '27.02.04
    Return True
  End Function
  '=======================================================================================
  Function SQL_ExecSqlStatement(ByVal xsql As String, ByVal IgnoreRet As Integer, ByRef IgnoreRetDone As Boolean, ByVal DoCommit As Boolean) As Boolean
    ' --- 30.01.07
    Dim dberror As Boolean
    Dim ret As Integer
    If USE_MSSQL Or USE_FBSQL Then
      xsql = Check_SQLSyntax(xsql)
    End If
    IsActionCommand = True   '12.06.12
    dberror = SendWsqlExec("EXECUTE IMMEDIATE " & xsql, ret, IgnoreRet, IgnoreRetDone)
    IsActionCommand = False   '12.06.12
    If Not dberror Then
      If NoPermission Then   '13.08.07
        MsgBox1(using1S(lg(135), xsql), vbExclamation, "")                                                                                                      '13.08.07
      End If      '13.08.07
      Exit Function   '13.08.07
    End If   '13.08.07
    If Not IgnoreRetDone Then   '27.02.04
      If DoCommit Then
        If Not Commit() Then Rollback() : Exit Function
      Else
        CommitRequired = True   '13.11.08
      End If
    End If   '27.02.04
    Return True
  End Function
  '=======================================================================================
  Function InitSQL() As Boolean
    Dim i As Integer
    For i = 1 To MAX_CURSORS
      cx(i) = using1I("C#", i)
    Next
    If Create_HLI2ODBC() Then
      HLI.Set_ODBC_Mode(USE_ODBC, USE_MSSQL, USE_FBSQL)   '11.04.08
      Return True
    End If
  End Function
  '=======================================================================================
  Function SelectFbServerName(ByVal FbDbName As String) As String
    If USE_FBSQL Then
      Dim i1, i2 As Integer
      i1 = InStr(1, FbDbName, ":", CompareMethod.Text)   'IPV4:D:\dir\DB_NAME.FDB
      i2 = InStr(1, FbDbName, ":\", CompareMethod.Text)   '22.11.16
      If i1 < i2 Then   '22.11.16
        If i1 > 1 Then   '22.11.16
          Return Mid$(FbDbName, 1, i1 - 1)   '22.11.16
        End If   '22.11.16
      End If   '22.11.16
    End If
    Return ""
  End Function
  '=======================================================================================
  Function Get_BlacklistEntry(ByVal transponderTyp As String, ByRef transponderSerialNo As String) As Integer   '03.01.17
    ' --- returns :-1=any  0=active  else=deactivated
    ' --- reads the blacklist if this TransponderTyp, gets DeInitialisiert
    ' --- if no entry, returns -1
    ' --- otherwise returns DeInitialisiert, zero or positive   '13.01.17

    Dim datafile, where, columnfld As String
    Dim returnval As String
    Dim SqlError As Boolean

    where = "where TransponderTypSNr='" & Replace(transponderTyp & transponderSerialNo, "'", "''") & "'"   '13.01.17
    datafile = "quadalin.Stamm_Blacklist"
    columnfld = "DeInitialisiert"

    returnval = Get_Field(datafile, columnfld, where, SqlError)
    If returnval = "" Then
      Get_BlacklistEntry = -1
    Else
      Get_BlacklistEntry = StringToInt(returnval, 0, 0, 0)   '12.02.17
    End If
  End Function

End Module
