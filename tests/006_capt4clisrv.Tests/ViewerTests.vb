Imports Xunit

Public Class ViewerTests

    <Fact>
    Public Sub Viewer_StartsAndShowsTheRtfFile_ThenTakesTheNextInstancesFile()
        AssertViewerShowsFiles(AddressOf CAPTCLISRV1.MainInit, Sub(f) CAPTCLISRV1.CaptCliSrv_LogFile = f, Global.capt4clisrv.My.MyProject.Forms.captclisrvF,
                               Global.capt4clisrv.My.MyProject.Forms.captclisrvF.rtText1, New Global.capt4clisrv.My.MyApplication(), "(Review: ELS4 CLISRV)")
    End Sub

    <Fact>
    Public Sub Viewer_ReportsAFileThatDoesNotExist()
        AssertMissingFileReported(Sub(f) CAPTCLISRV1.CaptCliSrv_LogFile = f, AddressOf CAPTCLISRV1.Load_KBildRTF)
    End Sub

End Class
