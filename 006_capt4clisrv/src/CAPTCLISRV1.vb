' Holds the log file path and window title shared by the form and the startup handlers. MainInit
' runs first, setting the working directory and taking the file name from the command line.
' Load_KBildRTF later loads that file as RTF into the form's text box and shows a message box if
' that fails.
Option Strict Off
Option Explicit On
Module CAPTCLISRV1

  Public CaptCliSrv_LogFile As String
  Public AppTitle As String
  '------------------------------------------------------------
  ' Function Load_KBildRTF
  ' Task     : Lade die RTF Datei
  ' Return   : true/false
  '------------------------------------------------------------
  Public Function Load_KBildRTF() As Boolean
    ' LoadFile errors are handled by the Err check below instead of being thrown.
    On Error Resume Next
    captclisrvF.rtText1.LoadFile(CaptCliSrv_LogFile, RichTextBoxStreamType.RichText)
    If Err.Number <> 0 Then
      Dim MsgTxt As String
      MsgTxt = "Fehler: " & CaptCliSrv_LogFile & Chr(13)
      MsgTxt = MsgTxt & Err.Description
      MsgBox(MsgTxt, MsgBoxStyle.Critical)
      Return (False)
    End If
    ' Puts the caret after the last character of the loaded text.
    captclisrvF.rtText1.SelectionStart = Len(captclisrvF.rtText1.Text)
    Return (True)
  End Function

  '------------------------------------------------------------
  ' Main-Routine, START !
  ' Task     : Pfade und Aufrufparameter initialisieren
  ' Return   : true/false
  '------------------------------------------------------------
  Public Function MainInit() As Boolean
    Dim Path As String
    AppTitle = Format(Now, "H:mm:ss") & " - " & Format(Now, "dd.MM.yyyy") & " (Review: ELS4 CLISRV)"

    Path = My.Application.Info.DirectoryPath
    ' A path like C:\Apps switches to drive C before changing the directory.
    If Mid(Path, 2, 1) = ":" Then ChDrive(Path)
    ChDir(Path)
    If Command() = "" Then
      MsgBox("Fehler im Aufruf von capt4clisrv.exe." & Chr(13) & "Als Parameter wird <dateiname.rtf> erwartet.", MsgBoxStyle.Critical)
      Return (False)
    End If
    ' The whole argument string, unsplit and without quotes, is the file name.
    CaptCliSrv_LogFile = Replace(Command(), Chr(34), "")

    Return (True)
  End Function
End Module
