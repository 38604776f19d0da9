' Runs wsqlexec on a new foreground thread while the caller loops on DoEvents, keeping the window
' responsive until the call ends. Command, result and busy flag live in shared module fields, so
' calls must not overlap.
Option Explicit On
Option Strict On
Public Module wsqlexecThread

    Public RunAsThread As Boolean

    Declare Sub DoWait Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)

    Private cmd As String
    Private ret As Int32
    Private ThreadInProgress As Boolean


    Private Sub wsqlexec_Thread()
        ret = wsqlexec(cmd)
        ' Cleared only after ret is stored, so wsqlexecX reads the finished result.
        ThreadInProgress = False
    End Sub

    Public Function wsqlexecX(ByVal xcmd As String) As Integer

        cmd = xcmd
        ret = 0

        Dim thread As New Threading.Thread(AddressOf wsqlexec_Thread)
        thread.IsBackground = False
        ThreadInProgress = True
        thread.Start()

        ' wait for ready
        While ThreadInProgress
            System.Windows.Forms.Application.DoEvents()
        End While
        wsqlexecX = ret
    End Function
End Module
