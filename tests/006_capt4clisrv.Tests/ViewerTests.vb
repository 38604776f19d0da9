Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class ViewerTests

    <Fact>
    Public Sub Viewer_StartsAndShowsTheRtfFile_ThenTakesTheNextInstancesFile()
        Assert.True(CAPTCLISRV1.MainInit())
        Assert.Equal(Path.GetDirectoryName(GetType(CAPTCLISRV1).Assembly.Location), Environment.CurrentDirectory)
        Dim first As String = RtfFile("Linie 1 empfangen")
        CAPTCLISRV1.CaptCliSrv_LogFile = first
        Dim form = Global.capt4clisrv.My.MyProject.Forms.captclisrvF
        form.Show()
        Activate(form)
        Assert.Equal("Linie 1 empfangen", form.rtText1.Text.Trim())
        Assert.Contains("(Review: ELS4 CLISRV)", form.Text)

        Dim second As String = RtfFile("Linie 2 empfangen")
        StartNextInstance(New Global.capt4clisrv.My.MyApplication(), second)
        Assert.Equal("Linie 2 empfangen", form.rtText1.Text.Trim())
        form.Close()
        File.Delete(first)
        File.Delete(second)
    End Sub

    <Fact>
    Public Sub Viewer_ReportsAFileThatDoesNotExist()
        CAPTCLISRV1.CaptCliSrv_LogFile = Path.Combine(Path.GetTempPath(), "fehlt-els4clisrv.$$$")
        Dim message As String = Nothing
        Assert.False(AnswerMessage(AddressOf CAPTCLISRV1.Load_KBildRTF, message))
        Assert.StartsWith("Fehler: " & CAPTCLISRV1.CaptCliSrv_LogFile & Chr(13), message)
    End Sub

End Class
