Imports Xunit

Public Class ViewerTests

    <Fact>
    Public Sub Viewer_StartsAndShowsTheRtfFile_ThenTakesTheNextInstancesFile()
        AssertViewerShowsFiles(AddressOf CAPTPSRV1.MainInit, Sub(f) CAPTPSRV1.CaptPSrv_LogFile = f, Global.capt5psrv.My.MyProject.Forms.captpsrvF,
                               Global.capt5psrv.My.MyProject.Forms.captpsrvF.rtText1, New Global.capt5psrv.My.MyApplication(), "(Review: ELS5 PSRV)")
    End Sub

    <Fact>
    Public Sub Viewer_ReportsAFileThatDoesNotExist()
        AssertMissingFileReported(Sub(f) CAPTPSRV1.CaptPSrv_LogFile = f, AddressOf CAPTPSRV1.Load_KBildRTF)
    End Sub

End Class
