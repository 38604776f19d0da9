' Keeps the shared log file path and window title, and loads that file as RTF into the main form.
' MainInit fills both from the clock and the command line before the form opens, and Load_KBildRTF
' later reads the path.
Option Strict Off
Option Explicit On

Module CAPTPSRV1
	
	Public CaptPSrv_LogFile As String
    Public AppTitle As String

	Function Load_KBildRTF() As Boolean
		
		'Laden der Datei in der Textbox
		
        On Error Resume Next
        ' With On Error Resume Next, a failed load only sets Err, and the check below turns that
        ' into a message and a False result.
        My.Forms.captpsrvF.rtText1.LoadFile(CaptPSrv_LogFile, System.Windows.Forms.RichTextBoxStreamType.RichText)
		
		If Err.Number Then
			Dim tmp As String
			tmp = "Fehler: " & CaptPSrv_LogFile & Chr(13)
			tmp = tmp & Err.Description
			MsgBox(tmp, MsgBoxStyle.Critical)
			Return False
		End If
		
        My.Forms.captpsrvF.rtText1.SelectionStart = Len(My.Forms.captpsrvF.rtText1.Text) 'ans Ende scrollen
		
		Return True
	End Function

    Public Function MainInit() As Boolean

        ' Title-Text soll aktuelle Zeit enhaelten...
        AppTitle = Format(Now, "H:mm:ss") & " - " & Format(Now, "dd.MM.yyyy") & " (Review: ELS5 PSRV)"

        'Pfad einstellen
        Dim tmp As String
        tmp = My.Application.Info.DirectoryPath
        If Mid(tmp, 2, 1) = ":" Then ChDrive(tmp)
        ChDir(tmp)

        'Argument von Programmaufruf?
        If Command() = "" Then
            MsgBox("Fehler im Aufruf von capt5psrv.exe." & Chr(13) & "Als Parameter wird <dateiname.rtf> erwartet.", MsgBoxStyle.Critical)
            Return False
        End If

        'Dateinamen &(hoffentlich) kompletten Pfadnamen kopieren
        CaptPSrv_LogFile = Replace(Command(), Chr(34), "")

        Return True

    End Function
End Module
