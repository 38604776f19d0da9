''' <summary>
''' Sets up the importer: MainInit makes the current directory the working directory, reads Language
''' from els5.ini there, loads texts from importCli5x1.lg and takes the title from lg(1), returning
''' False if loading fails. DisposeClient releases clntHandle through ELS5App, which must be
''' assigned first.
''' </summary>
Module ELS_CLI_1

    Public client As clientF
    Public ELS5App As els5.ClientFunctions50 = Nothing
    Public clntHandle As IntPtr

    Public AppTitle As String
    Public AppDir0 As String
    Public AppDir As String

    Public Function MainInit() As Boolean

        Dim sp1 As String = ""

        AppTitle = "Transponderdaten-Import (*.csv)"

        AppDir0 = CurDir()
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0) ' a path with a drive letter
        ChDir(AppDir0)

        AppDir = AppDir0
        If Microsoft.VisualBasic.Right(AppDir, 1) <> "\" Then
            AppDir &= "\"
        End If

        sp1 = SearchIniString(AppDir & "els5.ini", "Settings", "Language", "")
        Select Case UCase(sp1)
            ' Listed codes are kept as read, since UCase is used only for comparing.
            Case "UK", "NL", "FR", "SP", "IT"
            Case Else
                sp1 = "GR"
        End Select

        If LoadTextFile(AppDir & "importCli5x1.lg", sp1) = False Then
            Return False
        End If
        AppTitle = lg(1)

        Return True
    End Function

    Public Sub DisposeClient()
        ELS5App.Dispose_ELS_Client(clntHandle)
    End Sub


End Module
