' Opens a file with the system's default program on a new thread, so the caller never waits.
' Show_DataSheetOrAGB hands the name to Show_Thread, which calls StartDosProcess and shows any
' error text in a message box.
Imports System.Threading

Module SHOW_PDF

    Private Sub Show_Thread(ByVal FileName As Object)
        Dim errinfo As String = ""

        StartDosProcess(FileName, "", errinfo)
        If errinfo <> "" Then MsgBox1(errinfo, MsgBoxStyle.Exclamation, "")


    End Sub

    Public Sub Show_DataSheetOrAGB(ByVal FileName As String)
        Dim THREAD As New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf Show_Thread))
        THREAD.Start(FileName)
    End Sub


    Function StartDosProcess(ByVal FileName As String, ByVal xpara As String, ByRef retinfo As String) As Boolean
        Dim psi As New System.Diagnostics.ProcessStartInfo
        psi.FileName = FileName
        psi.Arguments = Trim(xpara)
        psi.UseShellExecute = True
        psi.CreateNoWindow = True
        Try
            ' Using only releases the process handle; the started program keeps running and is not
            ' waited for.
            Using proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(psi)
            End Using
        Catch ex As Exception When Environment.OSVersion.Platform <> PlatformID.Unix OrElse Not System.IO.File.Exists(FileName)
            retinfo = FileName & vbNewLine & ex.Message
            Return False
        Catch
            ' Mono's shell execute starts programs only: a document goes to the desktop's opener.
            Return StartDosProcess("xdg-open", """" & Replace(FileName, "\", "/") & """", retinfo)
        End Try
        Return True
    End Function

End Module
