Imports Xunit

' A client program's calls (ClientFunctions50) as els5 answers them with its main window shown,
' logged in as admin with the rights a licensed admin login gives (no licence row is made).
' Person 97621 is this file's own.
<Collection("els5")>
Public Class ClientFunctionsTests

    ' A person's field, read by the person's number or with -1 by the filter after the field, is
    ' given only with the right to read persons: without it both answer NoPermission (4).
    <Fact>
    Public Sub PersonField_ByNumberOrByFilter_NeedsTheRightToReadPersons()
        LoginAsAdmin("CF")
        Sql("delete from stamms where StammNr=97621;" &
            "insert into stamms (StammNr, StammTyp, TransponderTyp, TransponderSNr, KartenNr, Name, Vorname, Gesperrt, Gueltig_von, Gueltig_bis) values (97621, '00', '00', '9762AA01', '97621', 'Field', 'Fay', 0, '2000-01-01', '2099-12-31');")
        Dim main = els5.My.MyProject.Forms.els5F
        If Not main.Visible Then main.Show()
        Dim clients = els5.ELS_5.els5ClientCount
        Dim client As New els5.ClientFunctions50
        Dim name As String = ""
        Try
            Assert.Equal(0, client.Get_StammFeldX(97621, "Name", name))
            Assert.Equal("Field", name)
            Assert.Equal(0, client.Get_StammFeldX(-1, "Vorname where StammNr=97621", name))
            Assert.Equal("Fay", name)
            els5.USER1.ZUGRIFFSRECHT(els5.USER1.ZGR_STAMMTYP_0) = 0
            Assert.Equal(4, client.Get_StammFeldX(97621, "Name", name))
            Assert.Equal(4, client.Get_StammFeldX(-1, "Vorname where StammNr=97621", name))
            Assert.Equal("", name)
        Finally
            els5.USER1.ZUGRIFFSRECHT(els5.USER1.ZGR_STAMMTYP_0) = 15
            els5.ELS_5.els5ClientCount = clients
            Sql("delete from stamms where StammNr=97621;")
        End Try
    End Sub

End Class
