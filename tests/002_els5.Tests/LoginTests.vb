Imports Xunit
Imports System.Windows.Forms

' Runs on the MariaDB of db/setup.sh with its first user (README: ADMIN / els5admin). The program's
' own start (MainInit: els5.ini, els5.lg, database engine) and login connect; the licence row that
' Get_ELS_Config reads ships with no database, so the tests begin behind it: the shared start
' (Els5Start) sets what it sets for a plain ELS licence with the line option (OPTIONEN &H2).
<Collection("els5")>
Public Class LoginTests

    Private ReadOnly Started As Boolean

    Public Sub New(start As Els5Start)
        Started = start.Started
    End Sub

    ' Each test connects under its own connection name.
    Private Shared Function Login(ByVal pw As String, ByRef Refused As Boolean) As Boolean
        UserConnName = ConnectionName() & Len(pw)
        Return ConnectAsUser("ADMIN", pw, -103, Refused)
    End Function

    <Fact>
    Public Sub AWrongPasswordIsRefused()
        Assert.True(Started)
        Dim refused As Boolean
        Assert.False(Login("wrong", refused))
        Assert.True(refused)
    End Sub

    ' A password with a double quote (as userF grants one) logs in.
    <Fact>
    Public Sub APasswordWithAQuoteLogsIn()
        Assert.True(Started)
        Sql("drop user if exists 'TQUOTE'@'%'; create user 'TQUOTE'@'%' identified by 'pa""ss1'; grant select on quadalin.* to 'TQUOTE'@'%';")
        Dim refused As Boolean
        UserConnName = ConnectionName() & "Q"
        Dim loggedIn = ConnectAsUser("TQUOTE", "pa""ss1", -103, refused)
        Sql("drop user if exists 'TQUOTE'@'%';")
        ' Refused, the admin logs in again, so that the tests after it start from a connection in use.
        If Not loggedIn Then UserConnName = ConnectionName() & "QA" : ConnectAsUser("ADMIN", "els5admin", -103, New Boolean)
        Assert.True(loggedIn)
        Assert.False(refused)
    End Sub

    ' No licence row ships: the licence load refuses (its message box, Mono's, is read and closed by a timer).
    <Fact>
    Public Sub WithoutALicenceRowTheLoginIsRefused()
        Assert.True(Started)
        Dim refused As Boolean
        UserConnName = ConnectionName() & "L"
        Assert.True(ConnectAsUser("ADMIN", "els5admin", -103, refused))
        Dim shown As String = ""
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each fx As Form In Application.OpenForms
                                   If fx.Modal Then shown = CStr(fx.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(fx)) : fx.Close() : t.Stop() : Exit For
                               Next
                           End Sub
        t.Start()
        Assert.False(Get_ELS_Config())
        Assert.Contains("ELS_Config", shown)
    End Sub

    <Fact>
    Public Sub TheReadmeUserReachesTheMainWindowWithItsTreeFilled_AndAToolbarButtonRunsItsCommand()
        Assert.True(Started)
        Dim refused As Boolean
        Assert.True(Login("els5admin", refused))
        Assert.False(refused)
        Assert.True(Check_User("ADMIN"))
        Assert.True(UserIsDBA)
        Dim f As els5F = Global.els5.My.MyProject.Forms.els5F
        f.Show()
        Application.DoEvents()
        Dim keys = f.tv1.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Name).ToList()
        For Each k In {"tvlv-zzone", "tvlv-geraet", "tvlv-gruppe", "tvlv-user", "tvlv-ftagkl", "tvlv-szeit", "tvlv-trspndr", "tvlv-rfnm"}
            Assert.Contains(k, keys)
        Next
        ' Toolbar button 18 (Tag ViewDetails) runs View, List mode, Details.
        f._tbToolBar_Button18.PerformClick()
        Assert.Equal(View.Details, f.lv1.View)
        Assert.True(f.mView_ListMode(3).Checked)
    End Sub

End Class
