' Manages Firebird users through the service manager of fbclient.dll: ISC_HandleUser runs a user
' action passed in by the caller, such as add, modify or delete, and ISC_HandleUserInfo returns
' the names of all users as a tab-separated string. Each call builds a parameter buffer with the
' administrator's name and password, attaches to "service_mgr" on ServerName (or locally when it
' is empty), starts the action, optionally queries the result, and detaches again. svcHandle and
' resvHandle are fields shared by these calls, and any failure is stored in ErrMsg, SqlCode and
' FbErrorCode by SetErrorMessage or SetParseError. Callers set ISC_ServerName before a call and
' read a failure back with ISC_ErrorMessage.
Option Explicit On

Friend Class FbSvcMGrCls

    ''' <summary>
    ''' Byte codes of the Firebird client interface used in the parameter, request and response
    ''' buffers; their values must match what fbclient.dll expects.
    ''' </summary>
    Private Const isc_info_end As Byte = 1
    Private Const isc_info_truncated As Byte = 2
    Private Const isc_info_error As Byte = 3
    Private Const isc_info_data_not_ready As Byte = 4
    Private Const isc_info_flag_end As Byte = 127
    Private Const isc_dpb_sys_user_name As Byte = 19
    Private Const isc_dpb_user_name As Byte = 28
    Private Const isc_dpb_password As Byte = 29
    Private Const isc_dpb_password_enc As Byte = 30
    Private Const isc_dpb_sys_user_name_enc As Byte = 31
    Private Const isc_dpb_connect_timeout As Byte = 57
    Private Const isc_dpb_dummy_packet_interval As Byte = 58
    Private Const isc_dpb_sql_role_name As Byte = 60
    Private Const isc_spb_version1 As Byte = 1
    Private Const isc_spb_current_version As Byte = 2
    Private Const isc_spb_version As Byte = 2 'isc_spb_version
    Private Const isc_spb_user_name As Byte = 28 'isc_spb_user_name isc_dpb_user_name
    Private Const isc_spb_sys_user_name As Byte = 19 ' isc_dpb_sys_user_name
    Private Const isc_spb_sys_user_name_enc As Byte = 31 'isc_dpb_sys_user_name_enc
    Private Const isc_spb_password As Byte = 29 'isc_spb_password  isc_dpb_password
    Private Const isc_spb_password_enc As Byte = 30 ' isc_dpb_password_enc
    Private Const isc_spb_command_line As Byte = 105
    Private Const isc_spb_dbname As Byte = 106
    Private Const isc_spb_verbose As Byte = 107
    Private Const isc_spb_options As Byte = 108
    Private Const isc_spb_connect_timeout As Byte = 57
    Private Const isc_spb_dummy_packet_interval As Byte = 58 'isc_dpb_dummy_packet_interval
    Private Const isc_spb_sql_role_name As Byte = 60  'isc_dpb_sql_role_name
    Private Const isc_action_svc_add_user As Byte = 4
    Private Const isc_action_svc_delete_user As Byte = 5
    Private Const isc_action_svc_modify_user As Byte = 6
    Private Const isc_action_svc_display_user As Byte = 7
    Private Const isc_spb_sec_userid As Byte = 5
    Private Const isc_spb_sec_groupid As Byte = 6
    Private Const isc_spb_sec_username As Byte = 7
    Private Const isc_spb_sec_password As Byte = 8
    Private Const isc_spb_sec_groupname As Byte = 9
    Private Const isc_spb_sec_firstname As Byte = 10
    Private Const isc_spb_sec_middlename As Byte = 11
    Private Const isc_spb_sec_lastname As Byte = 12
    Private Const isc_info_svc_get_users As Byte = 68

    ''' <summary>
    ''' State shared by all calls: the service handle from attach is reused by start, query and
    ''' detach, and the error fields hold the first failure until ISC_ErrorMessage reads it.
    ''' </summary>
    Private ServerName As String
    Private ErrMsg As String

    Private svcHandle As Integer
    Private resvHandle As Integer
    Private SqlCode As Integer
    Private FbErrorCode As Integer

    ''' <summary>
    ''' Twenty-element status vector that each client call fills with its result, and
    ''' SetErrorMessage turns it into text.
    ''' </summary>
    Private Structure status20Type
        <VBFixedArray(19)> Public statArray() As Integer
        Public Sub Initialize()
            ReDim statArray(19)
        End Sub
    End Structure
    ''' <summary>
    ''' 512-byte buffers for the attach parameters (spb) and the start request (thd), so longer
    ''' contents would run past the array bounds.
    ''' </summary>
    Private Structure spbType
        <VBFixedArray(511)> Public spbArray() As Byte
        Public Sub Initialize()
            ReDim spbArray(511)
        End Sub
    End Structure
    Private Structure thdType
        <VBFixedArray(511)> Public thdArray() As Byte
        Public Sub Initialize()
            ReDim thdArray(511)
        End Sub
    End Structure
    Private Structure buf4096Type
        '4096 Max isc_info_svc_line
        ' limit of service manager -no limit-
        <VBFixedArray(4095)> Public bufArray() As Byte
        Public Sub Initialize()
            ReDim bufArray(4095)
        End Sub
    End Structure
    ''' <summary>
    ''' A single byte passed by reference where the query needs a one-byte buffer.
    ''' </summary>
    Private Structure buf1Type
        Public buf As Byte
    End Structure
    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" _
        (ByRef hpvDest As Integer, _
         ByRef hpvSource As Integer, _
         ByVal cbCopy As Integer)
    Private Declare Function isc_interprete Lib "fbclient.dll" _
        (ByRef StatusText0 As Byte, _
         ByRef iscStatus20ptr As Integer) As Integer
    Private Declare Function isc_sqlcode Lib "fbclient.dll" _
      (ByRef iscStatus0 As Integer) As Integer
    Private Declare Function isc_service_attach Lib "fbclient.dll" _
    (ByRef iscStatus0 As Integer, _
    ByVal svcLen As Short, _
    ByVal svcName As String, _
    ByRef svcHandle As Integer, _
    ByVal spbLength As Short, _
    ByRef spbBuffer0 As Byte) As Integer
    Private Declare Function isc_service_start Lib "fbclient.dll" _
    (ByRef iscStatus0 As Integer, _
    ByRef svcHandle As Integer, _
    ByRef resvHandle As Integer, _
    ByVal thdLength As Short, _
    ByRef thdBuffer0 As Byte) As Integer
    Private Declare Function isc_service_query Lib "fbclient.dll" _
    (ByRef iscStatus0 As Integer, _
    ByRef svcHandle As Integer, _
    ByRef resvHandle As Integer, _
    ByVal sendLength As Short, _
    ByRef sendBuffer0 As Byte, _
    ByVal recvLength As Short, _
    ByRef recvBuffer0 As Byte, _
    ByVal respLength As Short, _
    ByRef respBuffer0 As Byte) As Integer
    Private Declare Function isc_service_detach Lib "fbclient.dll" _
    (ByRef iscStatus0 As Integer, _
    ByRef svcHandle As Integer) As Integer
    Public WriteOnly Property ISC_ServerName() As String
        Set(ByVal Value As String)
            ServerName = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns True only when the action starts without error; detach runs afterwards in either
    ''' case, and any failure is left for ISC_ErrorMessage.
    ''' </summary>
    Public Function ISC_HandleUser(ByVal iscAction As Byte, _
                        ByVal dbaUid As String, _
                        ByVal dbaPwd As String, _
                        ByVal userUid As String, _
                        ByVal userPwd As String) As Boolean
        Dim status20 As status20Type
        status20.Initialize()
        Dim spb As spbType
        spb.Initialize()
        Dim thd As thdType
        thd.Initialize()

        Dim X As String
        Dim P As Integer
        Dim L As Integer
        Dim i As Integer
        Dim WB As Byte

        ' The attach buffer is two version bytes followed by tag, one length byte and the
        ' characters, first for the name and then for the password. For name "ab" and password
        ' "xyz" it holds 2, 2, 28, 2, a, b, 29, 3, x, y, z, so P ends at 11 and is passed as the
        ' length.
        P = 0
        spb.spbArray(P) = isc_spb_version
        P += 1
        spb.spbArray(P) = isc_spb_current_version
        P += 1
        spb.spbArray(P) = isc_dpb_user_name
        P += 1
        ' The length goes into one byte, so a name longer than 255 characters overflows the
        ' conversion and throws.
        spb.spbArray(P) = Len(dbaUid)
        P += 1
        For i = 1 To Len(dbaUid)
            WB = Asc(Mid$(dbaUid, i, 1))
            spb.spbArray(P) = WB
            P += 1
        Next 'i
        spb.spbArray(P) = isc_dpb_password
        P += 1
        spb.spbArray(P) = Len(dbaPwd)
        P += 1
        For i = 1 To Len(dbaPwd)
            WB = Asc(Mid$(dbaPwd, i, 1))
            spb.spbArray(P) = WB
            P += 1
        Next 'i

        ' Without a server name the local service manager is used; otherwise "host:service_mgr"
        ' addresses the remote one.
        If ServerName = "" Then
            X = "service_mgr"
        Else
            X = ServerName & ":service_mgr"
        End If
        L = Len(X)
        ' A nonzero result means failure, and the method then returns False without detaching.
        If isc_service_attach(status20.statArray(0), _
                              CShort(L), _
                              X, _
                              svcHandle, _
                              CShort(P), _
                              spb.spbArray(0)) Then
            SetErrorMessage(status20)
            Exit Function
        End If

        ' The start request is the action byte, then the user name and, except for delete, the
        ' password, each with a two-byte length, low byte first. For user "ab" it continues 7, 2,
        ' 0, a, b after the action byte, so P is 6 before the password.
        P = 0
        thd.thdArray(P) = iscAction
        P += 1
        thd.thdArray(P) = isc_spb_sec_username
        P += 1
        thd.thdArray(P) = Len(userUid)
        P += 1
        thd.thdArray(P) = 0
        P += 1
        For i = 1 To Len(userUid)
            WB = Asc(Mid$(userUid, i, 1))
            thd.thdArray(P) = WB
            P += 1
        Next 'i
        If iscAction <> isc_action_svc_delete_user Then
            thd.thdArray(P) = isc_spb_sec_password
            P += 1
            thd.thdArray(P) = Len(userPwd)
            P += 1
            thd.thdArray(P) = 0
            P += 1
            For i = 1 To Len(userPwd)
                WB = Asc(Mid$(userPwd, i, 1))
                thd.thdArray(P) = WB
                P += 1
            Next 'i
        End If
        If isc_service_start(status20.statArray(0), _
              svcHandle, _
              resvHandle, _
              CShort(P), _
              thd.thdArray(0)) Then
            SetErrorMessage(status20)
        Else
            ISC_HandleUser = True
        End If
        ' Detach always follows a successful attach, so the handle is released even when start
        ' failed.
        If isc_service_detach(status20.statArray(0), _
                              svcHandle) Then
            SetErrorMessage(status20)
        End If


    End Function
    ''' <summary>
    ''' Lists user names: starts the display action, queries isc_info_svc_get_users into a single
    ''' response buffer, and walks its items. iscRespData is cleared first and holds the names only
    ''' when True is returned.
    ''' </summary>
    Public Function ISC_HandleUserInfo(ByVal dbaUid As String, _
                        ByVal dbaPwd As String, _
                        ByRef iscRespData As String) As Boolean
        Dim status20 As status20Type
        status20.Initialize()
        Dim spb As spbType
        spb.Initialize()
        Dim thd As thdType
        thd.Initialize()
        Dim resvData As buf4096Type
        resvData.Initialize()
        ' sendData is passed with length 0, and resvLen holds the one requested item code as a
        ' one-byte request buffer.
        Dim sendData As buf1Type
        Dim resvLen As buf1Type

        Dim X As String
        Dim dbi As String = ""
        Dim P As Integer
        Dim L As Integer
        Dim i As Integer
        Dim m As Integer
        Dim total As Integer
        Dim RespTruncated As Boolean
        Dim WB As Byte

        iscRespData = ""

        P = 0
        spb.spbArray(P) = isc_spb_version
        P += 1
        spb.spbArray(P) = isc_spb_current_version
        P += 1
        spb.spbArray(P) = isc_dpb_user_name
        P += 1
        spb.spbArray(P) = Len(dbaUid)
        P += 1
        For i = 1 To Len(dbaUid)
            WB = Asc(Mid$(dbaUid, i, 1))
            spb.spbArray(P) = WB
            P += 1
        Next 'i
        spb.spbArray(P) = isc_dpb_password
        P += 1
        spb.spbArray(P) = Len(dbaPwd)
        P += 1
        For i = 1 To Len(dbaPwd)
            WB = Asc(Mid$(dbaPwd, i, 1))
            spb.spbArray(P) = WB
            P += 1
        Next 'i

        If ServerName = "" Then
            X = "service_mgr"
        Else
            X = ServerName & ":service_mgr"
        End If
        L = Len(X)
        If isc_service_attach(status20.statArray(0), _
                              CShort(L), _
                              X, _
                              svcHandle, _
                              CShort(P), _
                              spb.spbArray(0)) Then
            SetErrorMessage(status20)
            Exit Function
        End If

        P = 0
        thd.thdArray(P) = isc_action_svc_display_user
        P += 1
        If isc_service_start(status20.statArray(0), _
              svcHandle, _
              resvHandle, _
              CShort(P), _
              thd.thdArray(0)) Then

            SetErrorMessage(status20)
            ' Errors after attach jump to Close_Service so the service is still detached.
            GoTo Close_Service
        End If
        resvLen.buf = isc_info_svc_get_users

        If isc_service_query(status20.statArray(0), _
                                  svcHandle, _
                                  resvHandle, _
                                  0, _
                                  sendData.buf, _
                                  CShort(1), _
                                  resvLen.buf, _
                                  CShort(Len(resvData)), _
                                  resvData.bufArray(0)) Then
            SetErrorMessage(status20)
            GoTo Close_Service
        End If
        ' From here, errors come from parsing and not from the status vector, so SetParseError
        ' sets both codes to -1.
        ' The response starts with the item byte, then a two-byte length with the low byte first.
        ' Example: 68, 44, 1 gives 1*256+44 = 300.
        If resvData.bufArray(0) <> isc_info_svc_get_users Then
            SetParseError("Data error (isc_info_svc_get_users) in response buffer")
            GoTo Close_Service
        End If
        total = resvData.bufArray(2) * 256 + resvData.bufArray(1)
        ' A zero or oversized length means no list was returned, and the byte after the header
        ' then tells why: isc_info_end for no users, isc_info_data_not_ready when the server has
        ' none yet.
        If total = 0 Or total > Len(resvData) Then
            Select Case resvData.bufArray(3)
                Case isc_info_end
                    SetParseError("No user data found")
                Case isc_info_data_not_ready
                    SetParseError("No user data available at this moment")
                Case Else
                    SetParseError("Format error in response buffer(3)")
            End Select
            GoTo Close_Service
        End If
        ' The header, the list and a closing end byte must all fit into the buffer, or the data is
        ' incomplete.
        If total > Len(resvData) - 4 Then
            SetParseError("User data truncated in response buffer(3)")
            GoTo Close_Service
        End If
        'res  uo-rs-fn-mn-ln-ui-\n ..result uo-rs-fn-mn-ln-ui-\n ... isc_info_end
        P = 3
        total = P + total
        While P < total
            m = P
            ' Any tag other than the six known user items stops parsing as a format error.
            Select Case resvData.bufArray(m)
                Case isc_spb_sec_userid, _
                     isc_spb_sec_groupid, _
                     isc_spb_sec_username, _
                     isc_spb_sec_firstname, _
                     isc_spb_sec_middlename, _
                     isc_spb_sec_lastname
                    'nothing
                Case Else
                    SetParseError("Format error in response buffer(" & CStr(P) & ")")
                    GoTo Close_Service
            End Select
            Select Case resvData.bufArray(m)
                Case isc_spb_sec_userid, _
                     isc_spb_sec_groupid
                    ' User and group ids are a tag plus a four-byte value and are skipped.
                    P += 5
                    If P > total Then
                        P = total
                        RespTruncated = True
                        Exit While
                    End If
                Case Else
                    ' String items are a tag plus a two-byte length, low byte first, then the
                    ' characters, so bytes 7, 5, 0 announce a user name of five characters.
                    P += 3
                    If P > total Then
                        P = total
                        RespTruncated = True
                        Exit While
                    End If
                    L = resvData.bufArray(P - 1) * 256 + resvData.bufArray(P - 2)
                    If L > 0 Then
                        dbi = ""
                        For i = 1 To L
                            ' A string running past the end of the list is marked truncated and
                            ' parsing stops.
                            If P < total Then
                                dbi &= Chr(resvData.bufArray(P))
                                P += 1
                            Else
                                RespTruncated = True
                                GoTo Buffer_Error
                            End If
                        Next
                    End If
                    ' Only user names are kept, joined by tabs, so "A" then "B" gives A, a tab and
                    ' B; other strings are read and dropped.
                    Select Case resvData.bufArray(m)
                        Case isc_spb_sec_username
                            If iscRespData = "" Then
                                iscRespData = dbi
                            Else
                                iscRespData &= vbTab & dbi
                            End If
                    End Select
            End Select
        End While ' P < total
Buffer_Error:
        ' P now points just past the parsed items, where an isc_info_end byte must close the list.
        If resvData.bufArray(P) <> isc_info_end Then
            SetParseError("Format error in response buffer(" & P & ")")
            GoTo Close_Service
        End If
        If RespTruncated Then
            SetParseError("User data truncated in response buffer(" & P & ")")
            GoTo Close_Service
        End If
        ISC_HandleUserInfo = True

Close_Service:

        If isc_service_detach(status20.statArray(0), _
                              svcHandle) Then
            SetErrorMessage(status20)
        End If
    End Function
    ''' <summary>
    ''' Hands out the last recorded error and clears the message so the next failure can be
    ''' recorded; the two codes are kept until overwritten.
    ''' </summary>
    Public Sub ISC_ErrorMessage(ByRef iscSqlCode As Integer, _
                                ByRef iscFbErrorCode As Integer, _
                                ByRef iscErrMsg As String)
        iscSqlCode = SqlCode
        iscFbErrorCode = FbErrorCode
        iscErrMsg = ErrMsg
        ErrMsg = ""
    End Sub
    ''' <summary>
    ''' Turns the status vector into text and records it with the Firebird error code from its
    ''' second element and the SQL code from isc_sqlcode.
    ''' </summary>
    Private Sub SetErrorMessage(ByRef status As status20Type)
        Dim errText As buf4096Type
        errText.Initialize()
        Dim msgText As String = ""
        Dim textLen As Integer
        Dim L As Integer
        Dim i As Integer
        ' get the readable message
        L = VarPtr(status.statArray(0))
        Do
            textLen = isc_interprete( _
             errText.bufArray(0), _
             L)

            If textLen = 0 Then
                GoTo GetErrMsg
            End If
            If textLen > 0 And textLen <= Len(errText) Then
                For i = 0 To textLen - 1
                    ' Messages are appended directly, without a separator.
                    msgText &= Chr(errText.bufArray(i))
                Next
            Else
                Exit Do
            End If
        Loop

        ' A length outside the buffer ends the loop, and the text gathered so far is replaced by a
        ' fixed failure message.
        msgText = "Failed to get error message (isc_interprete)"
GetErrMsg:
        ' Only the first error since the last ISC_ErrorMessage call is kept, so a later detach
        ' error does not hide the start error.
        If ErrMsg = "" Then
            FbErrorCode = status.statArray(1)
            SqlCode = isc_sqlcode(status.statArray(0))
            ErrMsg = msgText
        End If

    End Sub
    ''' <summary>
    ''' Records a parsing failure with both codes set to -1, unless an earlier error is still
    ''' pending.
    ''' </summary>
    Private Sub SetParseError(ByVal msg As String)
        If ErrMsg = "" Then
            SqlCode = -1
            FbErrorCode = -1
            ErrMsg = msg
        End If
    End Sub
End Class
