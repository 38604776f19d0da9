' Fills lg from one section of a text file, where each line "NNNN=text" puts text at index NNNN,
' and accepts the load only when indices 1 to MAX_SZ are each present exactly once; otherwise it
' shows a message and returns False. Option Compare Text makes the header match ignore case.
Option Compare Text
Module LOAD_LG
	
#If IMPORTCLI5X3 Then
    Private Const MAX_SZ As Integer = 63 ' importCli5x3.lg of the person import (importCli553)
#Else
    Private Const MAX_SZ As Integer = 48
#End If
    Public lg(MAX_SZ) As String
	
    Function LoadTextFile(ByVal f As String, ByVal LgExt As String) As Boolean
		
		Dim i As Integer
		
        ' Cleared first so a previous load cannot fill gaps and the duplicate check starts empty.
        For i = 0 To MAX_SZ
            lg(i) = ""
        Next 
		Dim xsect As String
		xsect = "[" & UCase(LgExt) & "]"
		
		
		Dim sz As Integer
		Dim xline As String
		Dim ok As Boolean
		Dim er As String
		
        Dim free As Integer = FreeFile()
        FileOpen(free, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared, -1)
		
        Do While Not EOF(free)
            xline = LineInput(free)
            If Not ok Then
                ok = (xline = xsect)
            Else
                If Left(LTrim(xline), 1) = "[" Then
                    Exit Do
                End If
                ' The number must fill columns 1 to 4 with '=' in column 5; text starts at column
                ' 6 with every double quote removed, so 0012="Ja" stores Ja at index 12.
                If Mid(xline, 5, 1) = "=" Then
                    i = CInt(Val(Mid(xline, 1, 4)))
                    If i > 0 And i <= MAX_SZ Then
                        If lg(i) = "" Then
                            lg(i) = Replace(Mid(xline, 6), """", "")
                        Else
                            FileClose(free)
                            er = using1S("Fehler in Datei: #.", f) & vbCrLf
                            er = er & using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(i, 4), xsect)
                            MsgBox1(er, MsgBoxStyle.Exclamation)
                            Return False
                        End If
                    End If
                    ' Any numbered line raises sz, even out of range: 0099 with MAX_SZ 48 gives sz
                    ' 99, and the count check below fails.
                    If i > sz Then sz = i
                End If
            End If
        Loop 
		FileClose(free)
		

		If sz <> MAX_SZ Then
            er = f & vbCrLf
            er = er & using2S("hat # Textzeilen in Sektion: #.", CStr(sz), xsect) & vbCrLf & vbCrLf
            er = er & using1I("Erwartet wurden aber # Textzeilen !", MAX_SZ)
            MsgBox1(er, MsgBoxStyle.Exclamation)
            Return False
        End If

        ' A text that is empty after quote removal leaves its slot empty and is reported as
        ' missing here.
        For i = 1 To MAX_SZ
            If lg(i) = "" Then
                er = using1S("Fehler in Datei: #.", f) & vbCrLf
                er = er & using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(i, 4), xsect)
                MsgBox1(er, MsgBoxStyle.Exclamation)
                Return False
            End If
        Next i

        Return True

    End Function

End Module
