' Reads and writes Windows registry entries through Microsoft.Win32.RegistryKey. One routine
' stores a string setting in a fixed per-application tree under the HKEY_USERS default profile.
' The others look for an ODBC data source name under HKEY_LOCAL_MACHINE and HKEY_CURRENT_USER and,
' when it is absent, register it for a SQL Anywhere driver chosen from the module-level SQLANY1X
' value. Each routine walks down its key path one level at a time, opening each key and creating
' it when missing, and keeps a text of the current step so that a failure can name the exact key
' and call. Unexpected exceptions go to ErrorExit, which may report through Display_ErrMsg, while
' a key that cannot be opened or created jumps to ErrorExit_Registry, which shows the path only
' when DO_DEBUGMODE is set and returns False.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32

Module REGISTRY1
    '******************************************************************
    'Public function writes the user-defined setting to the registry
    'e.g. registry section"VB and VBA Program Settings" corresponds to HKEY_USERS\.DEFAULT\Software\VB and VBA Program Settings
    'Accepts:   AppName (name of application in which context the setting is to be saved)
    '           Section (registry section)
    '           Key (under which the setting is saved in the registry)
    '           Setting (value which is to be saved in the registry)
    'Returns:   false = error
    '           true = success
    '******************************************************************
    Public Function SaveSystemSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal Setting As String) As Boolean

        ' Exceptions from any registry call land in ErrorExit; the function result stays False
        ' unless the final SetValue completes.
        On Error GoTo ErrorExit

        Dim Software1, Software2 As String

        Dim oRegistrySoftwareVBVBA As RegistryKey = Nothing
        Dim oRegistrySoftwareVBVBAappname As RegistryKey = Nothing
        Dim oRegistrySoftwareVBVBAappnameSection As RegistryKey = Nothing
        Dim oRegistrySoftwareVBVBAappnameSectionKey As RegistryKey = Nothing

        ' Worked example: AppName "MyApp", Section "Options", Key "Width", Setting "800" ends with
        ' the value Width = "800" under HKEY_USERS\.DEFAULT\Software\VB and VBA Program
        ' Settings\MyApp\Options.
        Dim CurrentUser As String = "HKEY_USERS\"
        Dim UserVB As String = "VB and VBA Program Settings"
        Software1 = ".DEFAULT\Software"
        ' Software2 always holds a readable description of the next registry call, so an error
        ' message or debug box can show where the walk stopped.
        Software2 = using1S("OpenSubKey(#)", CurrentUser & Software1)

        ' From here on, an exception resumes straight at ExitPoint without calling Display_ErrMsg;
        ' an error raised before this line, while the flag is still False, is reported.
        Dim DisplayedErrorMsg As Boolean = True
        ' Opened writable (True) because child keys may have to be created beneath it.
        oRegistrySoftwareVBVBA = Registry.Users.OpenSubKey(Software1, True)
        If oRegistrySoftwareVBVBA Is Nothing Then GoTo ErrorExit_Registry

        Software2 = using1S("OpenSubKey(#)", CurrentUser & Software1 & "\" & UserVB)
        oRegistrySoftwareVBVBAappname = oRegistrySoftwareVBVBA.OpenSubKey(UserVB, True)
        ' OpenSubKey returns Nothing for a missing key, so each level is created on demand and an
        ' existing one is reused.
        If oRegistrySoftwareVBVBAappname Is Nothing Then
            Software2 = CurrentUser & Software1 & " - " & using1S("CreateSubKey(#)", UserVB)
            oRegistrySoftwareVBVBAappname = oRegistrySoftwareVBVBA.CreateSubKey(UserVB)
            If oRegistrySoftwareVBVBAappname Is Nothing Then
                oRegistrySoftwareVBVBA.Close()
                GoTo ErrorExit_Registry
            End If
        End If

        ' Software1 grows by one level per step, for example ".DEFAULT\Software" becomes
        ' ".DEFAULT\Software\VB and VBA Program Settings", then gains "\MyApp" and "\Options", and
        ' is used only to build the messages.
        Software1 = Software1 & "\" & UserVB
        Software2 = using1S("OpenSubKey(#)", CurrentUser & Software1 & "\" & AppName)
        ' The AppName level is opened writable because the Section key may have to be created
        ' under it.
        oRegistrySoftwareVBVBAappnameSection = oRegistrySoftwareVBVBAappname.OpenSubKey(AppName, True)
        If oRegistrySoftwareVBVBAappnameSection Is Nothing Then
            Software2 = CurrentUser & Software1 & " - " & using1S("CreateSubKey(#)", AppName)
            oRegistrySoftwareVBVBAappnameSection = oRegistrySoftwareVBVBAappname.CreateSubKey(AppName)
            If oRegistrySoftwareVBVBAappnameSection Is Nothing Then
                oRegistrySoftwareVBVBA.Close()
                GoTo ErrorExit_Registry
            End If
        End If

        Software1 = Software1 & "\" & AppName
        Software2 = using1S("OpenSubKey(#)", CurrentUser & Software1 & "\" & Section)
        ' The Section key receives the value, so it is opened with write access or freshly
        ' created.
        oRegistrySoftwareVBVBAappnameSectionKey = oRegistrySoftwareVBVBAappnameSection.OpenSubKey(Section, True)
        If oRegistrySoftwareVBVBAappnameSectionKey Is Nothing Then
            Software2 = CurrentUser & Software1 & " - " & using1S("CreateSubKey(#)", Section)
            oRegistrySoftwareVBVBAappnameSectionKey = oRegistrySoftwareVBVBAappnameSection.CreateSubKey(Section)
            If oRegistrySoftwareVBVBAappnameSectionKey Is Nothing Then
                oRegistrySoftwareVBVBA.Close()
                GoTo ErrorExit_Registry
            End If
        End If
        Software1 = Software1 & "\" & Section
        Software2 = CurrentUser & Software1 & " - " & using2S("SetValue(#, #)", Key, Setting)

        ' Stored explicitly as REG_SZ; an existing value with the same name is overwritten.
        oRegistrySoftwareVBVBAappnameSectionKey.SetValue(Key, Setting, RegistryValueKind.String)

        SaveSystemSetting = True

ExitPoint:
        'Release the reference to the registry files.
        On Error Resume Next
        ' Keys are closed innermost first; On Error Resume Next keeps one failing Close from
        ' skipping the rest.
        If Not oRegistrySoftwareVBVBAappnameSectionKey Is Nothing Then oRegistrySoftwareVBVBAappnameSectionKey.Close()
        If Not oRegistrySoftwareVBVBAappnameSection Is Nothing Then oRegistrySoftwareVBVBAappnameSection.Close()
        If Not oRegistrySoftwareVBVBAappname Is Nothing Then oRegistrySoftwareVBVBAappname.Close()
        If Not oRegistrySoftwareVBVBA Is Nothing Then oRegistrySoftwareVBVBA.Close()

        Exit Function
ErrorExit:
        ' Resume is required to leave the error handler and clear the error state before cleanup
        ' runs.
        If DisplayedErrorMsg Then Resume ExitPoint
        Display_ErrMsg(Err, "REGISTRY1", "SaveSystemSetting", Software2, False)

        Resume ExitPoint

ErrorExit_Registry:
        If DO_DEBUGMODE Then
            Dim Msg As String = "RegistryError: " & Software2
            MsgBox1(Msg, MsgBoxStyle.Exclamation, "DEBUGMODE")
        End If
        ' This path skips ExitPoint, so only the keys closed before the jump are released.
        SaveSystemSetting = False
        Exit Function
    End Function

    '******************************************************************
    'check if ODBC DSN exists
    '******************************************************************

    Public Function CheckOrInsertSQLANY1xDSN(ByVal DSNName As String,
                                             ByVal EngineName As String,
                                             ByVal DatabaseName As String,
                                             ByRef RegAccessError As Boolean,
                                             Optional UseCurrentUser As Boolean = False) As Boolean

        'SOFTWARE\ODBC\ODBCINST.INI (driver is inserted via install utility)
        Dim SQLANY1X_DriverName As String
        ' Maps the configured version to the driver name registered under ODBCINST.INI; any
        ' version not listed returns False before the registry is touched.
        Select Case SQLANY1X
            Case 10 'SQL Anywhere 10 
                SQLANY1X_DriverName = "SQL Anywhere 10"
            Case 11 'SQL Anywhere 11
                SQLANY1X_DriverName = "SQL Anywhere 11"
            Case 12
                ' Version 12 has two driver names, selected by SQLANY1201_OEM.
                If SQLANY1201_OEM Then
                    SQLANY1X_DriverName = "SQL Anywhere 1201"
                Else
                    SQLANY1X_DriverName = "SQL Anywhere 12"
                End If
            Case 16
                SQLANY1X_DriverName = "SQL Anywhere 16"
            Case 17
                SQLANY1X_DriverName = "SQL Anywhere 17"
            Case 18
                SQLANY1X_DriverName = "SQL Anywhere 18"
            Case Else
                Return False
        End Select
        On Error GoTo ErrorExit

        Dim lManipulateSettings As Boolean

        Dim oRegistryKey As Microsoft.Win32.RegistryKey
        Dim oValue As Object
        Dim MyDriverPath, Path1, Path2 As String
        Dim strHIVE1, strHIVE2 As String

        ' strHIVE1 is the hive checked and written first and strHIVE2 the fallback; both strings
        ' only label messages, while the actual hive is chosen by the If blocks below.
        If UseCurrentUser Then
            strHIVE1 = "HKEY_CURRENT_USER\"
            strHIVE2 = "HKEY_LOCAL_MACHINE\"
        Else
            strHIVE1 = "HKEY_LOCAL_MACHINE\"
            strHIVE2 = "HKEY_CURRENT_USER\"
        End If

        ' Reset so the caller sees True only when the guarded open at the data sources key raises
        ' an exception.
        RegAccessError = False

        'Read Driver
        Path1 = using1S("SOFTWARE\ODBC\ODBCINST.INI\#", SQLANY1X_DriverName)
        Path2 = using1S("OpenSubKey(#)", strHIVE1 & Path1)
        ' The driver entry is always read from HKEY_LOCAL_MACHINE, read-only; a missing driver key
        ' or Driver value ends in ErrorExit_Registry with False.
        oRegistryKey = Registry.LocalMachine.OpenSubKey(Path1, False)
        If oRegistryKey Is Nothing Then
            GoTo ErrorExit_Registry
        End If
        Path2 = strHIVE1 & Path1 & " - GetValue(Driver)"
        oValue = Nothing
        oValue = oRegistryKey.GetValue("Driver")
        If oValue Is Nothing Then
            oRegistryKey.Close()
            GoTo ErrorExit_Registry
        End If
        ' The driver DLL path read here is copied into the new DSN's Driver value further down.
        MyDriverPath = CType(oValue, String)
        oRegistryKey.Close()
        oRegistryKey = Nothing

        'Write DSN
        Path1 = using1S("Software\ODBC\ODBC.INI\#", DSNName)
        Path2 = using1S("OpenSubKey(#)", strHIVE1 & Path1)
        'check DSN in first hive
        If UseCurrentUser Then
            oRegistryKey = Registry.CurrentUser.OpenSubKey(Path1, False)
        Else
            oRegistryKey = Registry.LocalMachine.OpenSubKey(Path1, False)
        End If
        ' An existing DSN key in the preferred hive counts as success; nothing is written.
        If Not oRegistryKey Is Nothing Then
            oRegistryKey.Close()
            Return True  'DSN eingetragen -> ok
        End If
        'check DSN in second hive
        Path2 = using1S("OpenSubKey(#)", strHIVE2 & Path1)
        ' The other hive is also accepted, so a DSN registered for either scope is never
        ' duplicated.
        If Not UseCurrentUser Then
            oRegistryKey = Registry.CurrentUser.OpenSubKey(Path1, False)
        Else
            oRegistryKey = Registry.LocalMachine.OpenSubKey(Path1, False)
        End If
        If Not oRegistryKey Is Nothing Then
            oRegistryKey.Close()
            Return True  'DSN eingetragen -> ok
        End If
        'need to insert DSN
        'corresponds to HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources\DSNNAME = DriverName
        Path1 = "SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources"
        Path2 = using1S("OpenSubKey(#)", strHIVE1 & Path1)
        ' While this flag is True, an exception from opening the system-wide key, for example a
        ' denied write to HKEY_LOCAL_MACHINE, sets RegAccessError and returns False without a
        ' message; it is cleared right after the open.
        lManipulateSettings = Not UseCurrentUser
        ' For the current user the key is created when missing; for the machine hive it must
        ' already exist.
        If UseCurrentUser Then
            oRegistryKey = Registry.CurrentUser.CreateSubKey(Path1)
        Else
            oRegistryKey = Registry.LocalMachine.OpenSubKey(Path1, True)
        End If
        lManipulateSettings = False
        If oRegistryKey Is Nothing Then
            GoTo ErrorExit_Registry
        End If
        Path2 = strHIVE1 & Path1 & " - " & using1S("GetValue(#)", DSNName)
        oValue = Nothing
        ' A name already listed under ODBC Data Sources is taken as a registered DSN and left
        ' untouched.
        oValue = oRegistryKey.GetValue(DSNName)
        If Not oValue Is Nothing Then
            oValue = Nothing
            oRegistryKey.Close()
            Return True  'DSN eingetragen -> ok
        End If
        Path2 = strHIVE1 & Path1 & " - " & using2S("SetValue(#, #)", DSNName, SQLANY1X_DriverName)
        oRegistryKey.SetValue(DSNName, SQLANY1X_DriverName, RegistryValueKind.String)
        Path2 = strHIVE1 & Path1 & " - " & using1S("GetValue(#)", DSNName)
        ' The value is read back after writing; getting Nothing is treated as a failed write.
        oValue = oRegistryKey.GetValue(DSNName)
        If oValue Is Nothing Then
            oRegistryKey.Close()
            GoTo ErrorExit_Registry
        End If
        oRegistryKey.Close()
        oRegistryKey = Nothing
        'corresponds to HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\DSNNAME
        Path1 = "SOFTWARE\ODBC\ODBC.INI"
        Path2 = using1S("OpenSubKey(#)", Path1)
        If UseCurrentUser Then
            oRegistryKey = Registry.CurrentUser.OpenSubKey(Path1, True)
        Else
            oRegistryKey = Registry.LocalMachine.OpenSubKey(Path1, True)
        End If
        If oRegistryKey Is Nothing Then
            GoTo ErrorExit_Registry
        End If
        Path2 = strHIVE1 & Path1 & " - " & using1S("CreateSubKey(#)", DSNName)
        ' CreateSubKey opens the DSN key if it exists or creates it, and returns it writable.
        Dim oDSNKey As RegistryKey = oRegistryKey.CreateSubKey(DSNName)
        If oDSNKey Is Nothing Then
            oRegistryKey.Close()
            GoTo ErrorExit_Registry
        End If
        Path2 = strHIVE1 & Path1 & " - " & using1S("SetValue(Driver, #)", MyDriverPath)
        ' Four string values define the data source: the driver DLL path, the database file, the
        ' engine name and AutoStop set to YES.
        oDSNKey.SetValue("Driver", MyDriverPath, RegistryValueKind.String)
        Path2 = strHIVE1 & Path1 & " - " & using1S("SetValue(DatabaseName, #)", DatabaseName)
        oDSNKey.SetValue("DatabaseName", DatabaseName, RegistryValueKind.String)
        Path2 = strHIVE1 & Path1 & " - " & using1S("SetValue(EngineName, #)", EngineName)
        oDSNKey.SetValue("EngineName", EngineName, RegistryValueKind.String)
        Path2 = strHIVE1 & Path1 & " - SetValue(AutoStop, YES)"
        oDSNKey.SetValue("AutoStop", "YES", RegistryValueKind.String)
        oDSNKey.Close()
        ' Success is set only after every value is written; any exception before this leaves
        ' False.
        CheckOrInsertSQLANY1xDSN = True

ExitPoint:
        'Release the reference to the registry files.
        On Error Resume Next
        If Not oRegistryKey Is Nothing Then oRegistryKey.Close()

        Exit Function
ErrorExit:
        ' Only failures during the guarded open set RegAccessError; all other exceptions are shown
        ' through Display_ErrMsg.
        If lManipulateSettings Then
            RegAccessError = True
            Resume ExitPoint
        End If
        Display_ErrMsg(Err, "REGISTRY1", "CheckOrInsertSQLANY1xDSN", Path2, False)

        Resume ExitPoint

ErrorExit_Registry:
        If DO_DEBUGMODE Then
            Dim Msg As String = "RegistryError: " & Path2
            MsgBox1(Msg, MsgBoxStyle.Exclamation, "DEBUGMODE")
        End If
        ' Falls through to End Function, so RegAccessError keeps the False set earlier.
        CheckOrInsertSQLANY1xDSN = False
    End Function

    '******************************************************************
    'check if ODBC DSN exists
    '******************************************************************

    Public Function CheckOrInsertSQLANY1201(ByVal DSNName As String,
                                            ByVal EngineName As String,
                                            ByVal DatabaseName As String,
                                            ByRef RegAccessError As Boolean) As Boolean

        'SOFTWARE\ODBC\ODBCINST.INI (driver is inserted via install utility)
        Dim SQLANY1X_DriverName As String
        ' Only version 12 is handled, always with the 1201 driver name; other versions return
        ' False at once.
        Select Case SQLANY1X
            Case 12
                SQLANY1X_DriverName = "SQL Anywhere 1201"
            Case Else
                Return False
        End Select
        On Error GoTo ErrorExit

        Dim oRegistryKey As Microsoft.Win32.RegistryKey
        Dim oValue As Object
        Dim MyDriverPath, Path1, Path2 As String
        Dim strHIVE1 As String

        strHIVE1 = "HKEY_LOCAL_MACHINE\"

        RegAccessError = False

        ' Expected driver location; it may be replaced below by a different registered path that
        ' still names dbodbc12.dll.
        MyDriverPath = SybaseWin32Dir & "dbodbc12.dll"

        'Write Driver
        Path1 = using1S("SOFTWARE\ODBC\ODBCINST.INI\#", SQLANY1X_DriverName)
        Path2 = using1S("OpenSubKey(#)", strHIVE1 & Path1)
        ' The batch file, when present, runs hidden and is waited on for at most 2000 ms before
        ' the registry is read.
        If FileExists(".\activex.bat", False) Then Shell(".\activex.bat", AppWinStyle.Hide, True, 2000)
        oRegistryKey = Registry.LocalMachine.OpenSubKey(Path1, False)
        If oRegistryKey Is Nothing Then
            ' Creating keys under HKEY_LOCAL_MACHINE is attempted only for an administrator;
            ' otherwise a critical message is shown and the process exits with code 1.
            If Not ExecutedAsAdmin Then
                Dim strMsg1 As String = LG(1558)
                MsgBox1(strMsg1, MsgBoxStyle.Critical, "")
                Environment.Exit(1)
            End If
            Path2 = using1S("CreateSubKey(#)", strHIVE1 & Path1)
            oRegistryKey = Registry.LocalMachine.CreateSubKey(Path1)
            If oRegistryKey Is Nothing Then GoTo ErrorExit_Registry
            Path1 = "SOFTWARE\ODBC\ODBCINST.INI\ODBC Drivers"
            Path2 = using1S("CreateSubKey(#)", strHIVE1 & Path1)
            ' The driver is also listed under ODBC Drivers with the value "Installed", alongside
            ' its own key.
            Dim oRegistryKey2 As Microsoft.Win32.RegistryKey = Registry.LocalMachine.CreateSubKey(Path1)
            If oRegistryKey2 Is Nothing Then
                oRegistryKey.Close()
                GoTo ErrorExit_Registry
            End If
            Path2 = strHIVE1 & Path1 & using1S(" - SetValue(#, Installed)", SQLANY1X_DriverName)
            oRegistryKey2.SetValue(SQLANY1X_DriverName, "Installed", RegistryValueKind.String)
            oRegistryKey2.Close()
            oRegistryKey2 = Nothing
        End If
        ' Path1 is rebuilt because the branch above pointed it at the ODBC Drivers key.
        Path1 = using1S("SOFTWARE\ODBC\ODBCINST.INI\#", SQLANY1X_DriverName)
        Path2 = strHIVE1 & Path1 & " - GetValue(Driver)"
        oValue = Nothing
        oValue = oRegistryKey.GetValue("Driver")
        If oValue Is Nothing Then
            ' A missing Driver value is handled as an empty string, so a newly created driver key
            ' always takes the rewrite path below.
            oValue = ""
        End If
        Dim SetupPath As String = CType(oValue, String)
        If LCase(SetupPath) <> LCase(MyDriverPath) Then
            ' An existing path is kept when it is non-empty, its last 12 characters are
            ' "dbodbc12.dll" in any case and the file exists; for example "D:\x\DBODBC12.DLL" is
            ' kept and then written into the DSN.
            If SetupPath <> "" AndAlso LCase(Right(SetupPath, 12)) = "dbodbc12.dll" AndAlso FileExists(SetupPath, False) Then
                MyDriverPath = SetupPath
            Else
                oRegistryKey.Close()
                oRegistryKey = Nothing
                ' Rewriting the driver entry needs machine-wide write access, so
                ' non-administrators are stopped here as well.
                If Not ExecutedAsAdmin Then
                    Dim strMsg1 As String = LG(1558)
                    MsgBox1(strMsg1, MsgBoxStyle.Critical, "")
                    Environment.Exit(1)
                End If
                ' The read-only handle was closed above; the same key is reopened writable for the
                ' update.
                oRegistryKey = Registry.LocalMachine.OpenSubKey(Path1, True)
                If oRegistryKey Is Nothing Then
                    GoTo ErrorExit_Registry
                End If
                Path2 = strHIVE1 & Path1 & using1S(" - SetValue(Driver, #)", MyDriverPath)
                oRegistryKey.SetValue("Driver", MyDriverPath, RegistryValueKind.String)
                Path2 = strHIVE1 & Path1 & using1S(" - SetValue(Setup, #)", MyDriverPath)
                ' Driver and Setup both point to the same DLL.
                oRegistryKey.SetValue("Setup", MyDriverPath, RegistryValueKind.String)
            End If
        End If
        oRegistryKey.Close()
        oRegistryKey = Nothing

        'Write DSN
        Path1 = using1S("Software\ODBC\ODBC.INI\#", DSNName)
        Path2 = using1S("OpenSubKey(#)", strHIVE1 & Path1)
        oRegistryKey = Registry.LocalMachine.OpenSubKey(Path1, False)
        If Not oRegistryKey Is Nothing Then
            oRegistryKey.Close()
            Return True  'DSN eingetragen -> ok
        End If
        ' Reached only when the DSN key is missing; registering it needs HKEY_LOCAL_MACHINE write
        ' access.
        If Not ExecutedAsAdmin Then
            'DSN does not exist, but user is not admin -> exit
            Dim strMsg1 As String = LG(1558)
            MsgBox1(strMsg1, MsgBoxStyle.Critical, "")
            Environment.Exit(1)
        End If
        'corresponds to HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources\DSNNAME = DriverName
        Path1 = "SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources"
        Path2 = using1S("CreateSubKey(#)", strHIVE1 & Path1)
        ' CreateSubKey opens or creates the list, so a missing ODBC Data Sources key is not an
        ' error here.
        oRegistryKey = Registry.LocalMachine.CreateSubKey(Path1)
        If oRegistryKey Is Nothing Then GoTo ErrorExit_Registry
        Path2 = strHIVE1 & Path1 & " - " & using1S("GetValue(#)", DSNName)
        oValue = Nothing
        oValue = oRegistryKey.GetValue(DSNName)
        ' An existing entry is left as it is; only a missing one is added and then read back to
        ' confirm the write.
        If oValue Is Nothing Then
            Path2 = strHIVE1 & Path1 & " - " & using2S("SetValue(#, #)", DSNName, SQLANY1X_DriverName)
            oRegistryKey.SetValue(DSNName, SQLANY1X_DriverName, RegistryValueKind.String)
            Path2 = strHIVE1 & Path1 & " - " & using1S("GetValue(#)", DSNName)
            oValue = oRegistryKey.GetValue(DSNName)
            If oValue Is Nothing Then
                oRegistryKey.Close()
                GoTo ErrorExit_Registry
            End If
        End If

        oRegistryKey.Close()
        'corresponds to HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\DSNNAME
        oRegistryKey = Nothing

        'Database settings
        Path1 = "SOFTWARE\ODBC\ODBC.INI"
        Path2 = using1S("OpenSubKey(#)", Path1)
        ' Unlike the list key above, ODBC.INI itself must already exist.
        oRegistryKey = Registry.LocalMachine.OpenSubKey(Path1, True)
        If oRegistryKey Is Nothing Then GoTo ErrorExit_Registry
        Path2 = strHIVE1 & Path1 & " - " & using1S("CreateSubKey(#)", DSNName)
        Dim oDSNKey As RegistryKey = oRegistryKey.CreateSubKey(DSNName)
        If oDSNKey Is Nothing Then
            oRegistryKey.Close()
            GoTo ErrorExit_Registry
        End If
        Path2 = strHIVE1 & Path1 & " - " & using1S("SetValue(Driver, #)", MyDriverPath)
        oDSNKey.SetValue("Driver", MyDriverPath, RegistryValueKind.String)
        Path2 = strHIVE1 & Path1 & " - " & using1S("SetValue(DatabaseName, #)", DatabaseName)
        oDSNKey.SetValue("DatabaseName", DatabaseName, RegistryValueKind.String)
        Path2 = strHIVE1 & Path1 & " - " & using1S("SetValue(EngineName, #)", EngineName)
        oDSNKey.SetValue("EngineName", EngineName, RegistryValueKind.String)
        Path2 = strHIVE1 & Path1 & " - SetValue(AutoStop, YES)"
        oDSNKey.SetValue("AutoStop", "YES", RegistryValueKind.String)
        oDSNKey.Close()
        ' The result is True only when all four DSN values were written.
        CheckOrInsertSQLANY1201 = True

ExitPoint:
        'Release the reference to the registry files.
        On Error Resume Next
        If Not oRegistryKey Is Nothing Then oRegistryKey.Close()

        Exit Function
ErrorExit:
        Display_ErrMsg(Err, "REGISTRY1", "CheckOrInsertSQLANY1201", Path2, False)

        ' Any exception is shown first and then reported to the caller through RegAccessError.
        RegAccessError = True
        Resume ExitPoint

ErrorExit_Registry:
        If DO_DEBUGMODE Then
            Dim Msg As String = "RegistryError: " & Path2
            MsgBox1(Msg, MsgBoxStyle.Exclamation, "DEBUGMODE")
        End If
        ' The DSN is not registered; RegAccessError stays False because this path is not an
        ' exception.
        CheckOrInsertSQLANY1201 = False
    End Function

    '******************************************************************
    'check if ODBC DSN exists
    '******************************************************************
    Public Function CheckIfOdbcDsnExists(ByVal DSNName As String, ByRef RegAccessError As Boolean, ByRef IsCurrentUserDSN As Boolean) As Boolean

        On Error GoTo ErrorExit
        ' RegAccessError is not reset here; it changes only when an exception occurs, otherwise
        ' the caller's value is kept.
        IsCurrentUserDSN = False

        Dim oRegistryKey As Microsoft.Win32.RegistryKey
        Dim Path1, Path2 As String
        Dim strHIVE1, strHIVE2 As String

        strHIVE1 = "HKEY_LOCAL_MACHINE\"
        strHIVE2 = "HKEY_CURRENT_USER\"

        Path1 = using1S("Software\ODBC\ODBC.INI\#", DSNName)
        Path2 = using1S("OpenSubKey(#)", strHIVE1 & Path1)
        ' The machine-wide DSN is checked first, so a name registered in both hives reports
        ' IsCurrentUserDSN as False.
        oRegistryKey = Registry.LocalMachine.OpenSubKey(Path1, False)
        If Not oRegistryKey Is Nothing Then
            oRegistryKey.Close()
            Return True  'DSN eingetragen -> ok
        End If
        Path2 = using1S("OpenSubKey(#)", strHIVE2 & Path1)
        oRegistryKey = Registry.CurrentUser.OpenSubKey(Path1, False)
        If Not oRegistryKey Is Nothing Then
            oRegistryKey.Close()
            ' Set only when the DSN exists for the current user alone.
            IsCurrentUserDSN = True
            Return True  'DSN eingetragen -> ok
        End If
        ' Neither hive has the DSN key; False here means not found, not an access failure.
        CheckIfOdbcDsnExists = False

        'Release the reference to the registry files.
ExitPoint:
        On Error Resume Next
        If Not oRegistryKey Is Nothing Then oRegistryKey.Close()

        Exit Function
ErrorExit:
        ' An exception returns False, leaving IsCurrentUserDSN False, and sets RegAccessError so
        ' the caller can tell a failed lookup from a missing DSN.
        Display_ErrMsg(Err, "REGISTRY1", "CheckIfOdbcDsnExists", Path2, False)

        RegAccessError = True
        Resume ExitPoint
    End Function
End Module
