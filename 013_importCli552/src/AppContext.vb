' Holds the program-wide state: the client handle, the client form, the title, the start directory
' and the ELS5 client object. MainInit must run first. It makes the current directory the working
' directory and reads the language code from els5.ini. It then loads that language's texts and
' takes AppTitle from them. DisposeClient later hands clntHandle back to ELS5App.
Imports els5

Module AppContext

#Region "global Variables"
    Public clntHandle As IntPtr

    Public client As importCli552.clientF
    Public AppTitle As String
    Public AppDir0 As String
    Public AppDir As String

    Public ELS5App As ClientFunctions50 = Nothing

#End Region

#Region "general helper functions for DLL calls"

    Public Function AddChr34(ByVal s As String) As String

        ' Empty input gives a pair of quote characters. Otherwise embedded quotes are removed
        ' before wrapping, so a"b becomes "ab".
        If s = EmptyString Then
            AddChr34 = """"""
        Else
            s = Replace(s, """", "")
            AddChr34 = """" & s & """"
        End If

    End Function

    Public Function MainInit() As Boolean
        Dim txt As String
        Dim lgext As String
        AppTitle = "Gerätedaten-Import (*.csv)"
        AppDir0 = CurDir()
        If Mid(AppDir0, 2, 1) = ":" Then ChDrive(AppDir0) ' a path with a drive letter
        ChDir(AppDir0)
        AppDir = AppDir0
        If Right(AppDir, 1) <> "\" Then AppDir = AppDir & "\"

        txt = SearchIniString(AppDir & "els5.ini", "Settings", "Language", "")

        lgext = UCase(txt)
        ' An absent or unrecognized setting falls back to GR.
        If lgext <> "UK" AndAlso lgext <> "NL" AndAlso lgext <> "FR" AndAlso lgext <> "SP" AndAlso lgext <> "IT" Then
            lgext = "GR"            'Default
        End If
        ' On failure MainInit returns False, and AppTitle keeps its German default.
        If Not LoadTextFile(AppDir & "importCli5x2.lg", lgext) Then Return False

        AppTitle = LanguageTexts(1)
        Return True
    End Function

    '**************************************************************************************************
    Public Sub DisposeClient()
        ' ELS5App starts as Nothing, so this call needs it to be assigned first.
        ELS5App.Dispose_ELS_Client(clntHandle)
    End Sub


#End Region 'general helper functions
End Module
