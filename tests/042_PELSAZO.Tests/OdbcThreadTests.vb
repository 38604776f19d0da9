Imports System.Data.Odbc
Imports System.Windows.Forms
Imports Xunit

' clsOdbc4 as clsEls4DB runs it (els4_RunAsThread): each call goes to a worker thread while the
' calling thread handles its messages until the answer is there.
Public Class OdbcThreadTests

    ' A message handled while a count waits for its answer reads a field of the same device: each
    ' call gets its own answer, the reader 2F/00009292 is counted once and its serial number read.
    <Fact>
    Public Sub CallStartedWhileAnotherWaitsGetsItsOwnAnswer()
        Using db As New OdbcConnection("DSN=els5db-els5;UID=quadalin;PWD=")
            db.Open()
            Dim c As New OdbcCommand("delete from quadalin.Devices where DeviceNr=92", db)
            c.ExecuteNonQuery()
            c.CommandText = "insert into quadalin.Devices (DeviceNr,DeviceTyp,DeviceSerienNr) values (92,'2F','00009292')"
            c.ExecuteNonQuery()
        End Using
        Dim odbc As New clsOdbc4
        odbc.ODBC_Init(False, False)
        odbc.ODBC_RunAsThread = True
        Dim msg As String = "", err As Boolean
        Assert.True(odbc.ODBC_OpenDatabase("quadalin", "", "els5db-els5", msg), msg)
        Dim field As String = Nothing, fieldMsg As String = "", fieldErr As Boolean
        Using ctl As New Control
            ctl.CreateControl()
            ctl.BeginInvoke(New MethodInvoker(Sub() field = odbc.ODBC_Get_Field("quadalin.Devices", "DeviceSerienNr", "where DeviceNr=92", fieldErr, fieldMsg)))
            Assert.Equal(1, odbc.ODBC_Get_Count("quadalin.Devices", "where DeviceNr=92", 0, err, msg))
        End Using
        Assert.Equal("00009292", field)
        Assert.False(err Or fieldErr, msg & fieldMsg)
        odbc.ODBC_CloseDatabase("els5db-els5", msg)
    End Sub

End Class
