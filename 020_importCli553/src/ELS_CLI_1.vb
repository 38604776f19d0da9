' Written for this part: ELS_CLI_2 imports importCli553.ELS_CLI_1, which neither copy of this client
' held. MainInit and the globals follow 014_importCli531's ELS_CLI_1 with this client's title and
' language file; MsgInfo (msgbox4F) and lvColumns (clientF, fieldzuoF) are written from their callers.
Module ELS_CLI_1

    Public ELS5App As els5.ClientFunctions50 = Nothing
    Public client As clientF
    Public clntHandle As IntPtr

    Public AppTitle As String
    Public AppDir0 As String
    Public AppDir As String

    ' The columns of the CSV file as clientF lists them; entry 0 is the picture column.
    Public Structure lvColumnType
        Public colName As String
    End Structure
    Public lvColumns() As lvColumnType

    ' Caption, text and answer of msgbox4F (Yes / Yes to all / No / No to all).
    Public Class MsgInfo
        Public Shared cpt As String
        Public Shared txt As String
        Public Shared mbRes As MsgBoxResult
        Public Shared vbNoDisabled As Boolean
    End Class

    Public Function MainInit() As Boolean
        AppTitle = "Personendaten-Import (*.csv)"
        AppDir0 = CurDir()
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0) ' a path with a drive letter
        ChDir(AppDir0)
        AppDir = AppDir0
        If Right(AppDir, 1) <> "\" Then AppDir = AppDir & "\"
        Dim Language As String = SearchIniString(AppDir & "els5.ini", "Settings", "Language", "")
        Select Case UCase(Language)
            Case "UK", "NL", "FR", "SP", "IT"
            Case Else
                Language = "GR"
        End Select
        If Not LOAD_LG.LoadTextFile(AppDir & "importCli5x3.lg", Language) Then
            Return False
        End If
        AppTitle = LOAD_LG.lg(1)
        Return True
    End Function

    Public Sub DisposeClient()
        ELS5App.Dispose_ELS_Client(clntHandle)
    End Sub

End Module
