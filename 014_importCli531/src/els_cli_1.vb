''' <summary>
''' Sets up the client from the current directory, which becomes AppDir with a trailing backslash.
''' It reads Language from the Settings section of els5.ini there. UK, NL, FR, SP and IT are kept as
''' read, and any other value, including an empty one, becomes GR. MainInit returns False if loading
''' importCli5x1.lg for that language fails; otherwise it replaces AppTitle with text 1.
''' DisposeClient needs ELS5App to be set.
''' </summary>
Module ELS_CLI_1
	Public ELS5App As els5.ClientFunctions50 = Nothing
	'File-Pfade
	Public AppTitle As String
	Public AppDir0 As String
	Public AppDir As String
    Public client As clientF
    Public clntHandle As IntPtr
	Public Function MainInit() As Boolean
		'----------------------------------------------------------------------------
		' Allgemeine ClientApp-Intialisierungen: ini-Datei, lg-Datei,Texte laden + mehr . ..
		'----------------------------------------------------------------------------
		AppTitle = "Transponderdaten-Import (*.csv)"
		AppDir0 = CurDir()
		ChDrive(AppDir0)
		ChDir(AppDir0)
		AppDir = AppDir0
		If Right(AppDir, 1) <> Chr(92) Then AppDir = AppDir & Chr(92)
        Dim ini As String = AppDir & "els5.ini"
        Dim Language As String = SearchIniString(ini, "Settings", "Language", "")
		Select Case UCase(Language)
			Case "UK" 'nichts tun
			Case "NL"
			Case "FR"
			Case "SP"
			Case "IT"
			Case Else
				Language = "GR"
		End Select
        Dim Lgfile0 As String = AppDir & "importCli5x1.lg"
        If Not LOAD_LG.LoadTextFile(Lgfile0, Language) Then
            Return False
        End If
		AppTitle = LOAD_LG.lg(1)
        Return True
	End Function
	Public Sub DisposeClient()
        ELS5App.Dispose_ELS_Client(clntHandle)
	End Sub
End Module
