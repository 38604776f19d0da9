' Picks and holds the resource set used to translate strings looked up by key, and shares it
' through ActiveResourcenManager. Translate(text) sets this up on first use from the INI Language
' setting. It falls back to the current UI culture through ChangeLanguage, which falls back to
' en-GB in turn. Every lookup returns the key unchanged when the resource has no entry for it.
Option Explicit On
Option Strict Off

Imports System.Globalization
Imports System.Resources
Imports System.Threading

Public Module Translation

    ''' <summary>
    ''' Stays Nothing until ChangeLanguage runs or a Translate or TranslateEventMessageMifare call
    ''' sets it.
    ''' </summary>
    Public ActiveResourcenManager As ResourceManager

    ' Sie wählen die Sprache
    Public Function ChangeLanguage(ByVal culture As CultureInfo) As Boolean

  Dim Result As Boolean

  ActiveResourcenManager = GetResourceManager(culture)

  ' An unsupported culture still leaves en-GB active, so later lookups work. False tells the
  ' caller that the requested language was not applied.
  If ActiveResourcenManager Is Nothing Then
    ActiveResourcenManager = New ResourceManager("els5.en-GB", GetType(els5F).Assembly)
    Result = False
  Else
    Result = True
  End If

  Return Result

    End Function

    ' Sie bekommen für eine angeforderte Sprache das richtige Ressourcen Manager Objekt
  Public Function GetResourceManager(ByVal culture As CultureInfo) As ResourceManager

    Dim resourcen As ResourceManager
    ' Only exact culture names match, so "de-AT" gives Nothing. "en-US" shares the en-GB
    ' resources.
    Select Case culture.Name
      Case "de-DE"
    resourcen = New ResourceManager("els5.de-DE", GetType(els5F).Assembly)
      Case "en-GB"
    resourcen = New ResourceManager("els5.en-GB", GetType(els5F).Assembly)
      Case "en-US"
    resourcen = New ResourceManager("els5.en-GB", GetType(els5F).Assembly)
      Case "fr-FR"
    resourcen = New ResourceManager("els5.fr-FR", GetType(els5F).Assembly)
      Case "nl-NL"
    resourcen = New ResourceManager("els5.nl-NL", GetType(els5F).Assembly)
      Case "es-ES"
    resourcen = New ResourceManager("els5.es-ES", GetType(els5F).Assembly)
      Case "it-IT"
    resourcen = New ResourceManager("els5.it-IT", GetType(els5F).Assembly)
      Case "pl-PL"
    resourcen = New ResourceManager("els5.pl-PL", GetType(els5F).Assembly)
    Case Else
    resourcen = Nothing
    End Select
    Return resourcen

  End Function

  Public Function Translate(ByVal text As String, ByVal language As String) As String
    ' Builds a fresh manager on each call and leaves ActiveResourcenManager untouched.
    Dim result As String = GetResourceManager(New CultureInfo(language)).GetString(text)
    If result Is Nothing Then Return text

    Return result
  End Function

  Public Function Translate(ByVal text As String) As String
    Dim result As String
    If ActiveResourcenManager Is Nothing Then
      ' The INI uses its own two-letter codes, not culture names. A value that matches none of
      ' them, including a missing key, falls through to the UI culture.
      Select Case SearchIniString(ELS5_Inifile, "Settings", "Language", "@@") 'Language von der ini lesen
        Case "GR"
          ActiveResourcenManager = New ResourceManager("els5.de-DE", GetType(els5F).Assembly)
        Case "UK"
          ActiveResourcenManager = New ResourceManager("els5.en-GB", GetType(els5F).Assembly)
        Case "FR"
          ActiveResourcenManager = New ResourceManager("els5.fr-FR", GetType(els5F).Assembly)
        Case "NL"
          ActiveResourcenManager = New ResourceManager("els5.nl-NL", GetType(els5F).Assembly)
        Case "SP"
          ActiveResourcenManager = New ResourceManager("els5.es-ES", GetType(els5F).Assembly)
        Case "IT"
          ActiveResourcenManager = New ResourceManager("els5.it-IT", GetType(els5F).Assembly)
        Case "PL"
          ActiveResourcenManager = New ResourceManager("els5.pl-PL", GetType(els5F).Assembly)
        Case Else
          ChangeLanguage(Thread.CurrentThread.CurrentUICulture)
      End Select
    End If

    ' GetString gives Nothing for an unknown key, so the key itself is shown.
    result = ActiveResourcenManager.GetString(text)
    If result Is Nothing Then Return text

    Return result
  End Function

    Public Function TranslateEventMessageMifare(ByVal text As String) As String
    Dim result As String
    If ActiveResourcenManager Is Nothing Then
      ChangeLanguage(Thread.CurrentThread.CurrentUICulture)
    End If

    ' Event texts are looked up under a prefixed key, so "12" looks up "EventMifare_12".
    result = ActiveResourcenManager.GetString("EventMifare_" & text)
    If result Is Nothing Then Return text
    ' A five-character marker at the start of an entry is cut off, so "*?!?*Door" becomes "Door".
    If result.StartsWith("*?!?*") Then
      result = result.Substring(5)
    End If
    Return result
  End Function
End Module
