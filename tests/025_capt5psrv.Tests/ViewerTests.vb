Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class ViewerTests

    <Fact>
    Public Sub Viewer_StartsAndShowsTheRtfFile_ThenTakesTheNextInstancesFile()
        Assert.True(CAPTPSRV1.MainInit())
        Assert.Equal(Path.GetDirectoryName(GetType(CAPTPSRV1).Assembly.Location), Environment.CurrentDirectory)
        Dim first As String = RtfFile("Linie 1 empfangen")
        CAPTPSRV1.CaptPSrv_LogFile = first
        Dim form = Global.capt5psrv.My.MyProject.Forms.captpsrvF
        form.Show()
        Activate(form)
        Assert.Equal("Linie 1 empfangen", form.rtText1.Text.Trim())
        Assert.Contains("(Review: ELS5 PSRV)", form.Text)

        Dim second As String = RtfFile("Linie 2 empfangen")
        StartNextInstance(New Global.capt5psrv.My.MyApplication(), second)
        Assert.Equal("Linie 2 empfangen", form.rtText1.Text.Trim())
        form.Close()
        File.Delete(first)
        File.Delete(second)
    End Sub

    <Fact>
    Public Sub Viewer_ReportsAFileThatDoesNotExist()
        CAPTPSRV1.CaptPSrv_LogFile = Path.Combine(Path.GetTempPath(), "fehlt-els5psrv.$$$")
        Dim message As String = Nothing
        Assert.False(AnswerMessage(AddressOf CAPTPSRV1.Load_KBildRTF, message))
        Assert.StartsWith("Fehler: " & CAPTPSRV1.CaptPSrv_LogFile & Chr(13), message)
    End Sub

End Class
