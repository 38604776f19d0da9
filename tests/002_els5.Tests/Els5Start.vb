Imports Xunit

' One start of els5 for all test classes, as the program starts once: MainInit (els5.ini, els5.lg,
' database engine) runs once a process, since a second run meets its own els5.lg entries and opens
' a modal box. The first DoEvents opens the display, which stays open to the end of the run (Xvfb
' resets when its last client leaves). The licence flags a licensed admin login sets (no licence
' row ships) stand before any class shows the main window, whose tree they shape; each class
' logs in under its own connection name.
Public Class Els5Start
    Public ReadOnly Started As Boolean
    Public Sub New()
        Started = els5.ELS5_FCT.MainInit("")
        OPTIONEN = &H2 : ELSLINE_ONLINE2 = True : ELS_VERSION = True : XXX_ELS_DEVICES = True
        XXX_TRANSPONDER = True : XXX_GRUPPEN = True : XXX_FEIERTAGE = True : MAX_LESER = 25
        Windows.Forms.Application.DoEvents()
    End Sub
End Class

<CollectionDefinition("els5")>
Public Class Els5Collection
    Implements ICollectionFixture(Of Els5Start)
End Class

' The tests' own look at the database: runs text with the mariadb client on quadalin and returns
' its output (columns separated by tabs, rows by line ends).
Public Module TestDb
    Public Function Sql(text As String) As String
        Dim p As New ProcessStartInfo("mariadb", "-N quadalin") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using pr = Process.Start(p)
            pr.StandardInput.Write(text)
            pr.StandardInput.Close()
            Dim out = pr.StandardOutput.ReadToEnd()
            pr.WaitForExit()
            Return out.Trim()
        End Using
    End Function
End Module
