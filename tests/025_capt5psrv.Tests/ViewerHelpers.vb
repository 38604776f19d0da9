Imports System.IO
Imports System.Windows.Forms

' Shared by the tests of the two RTF viewers (025_capt5psrv, 006_capt4clisrv).
Public Module ViewerHelpers

    Public Function RtfFile(text As String) As String
        Dim f As String = Path.GetTempFileName()
        File.WriteAllText(f, "{\rtf1\ansi " & text & "\par}")
        Return f
    End Function

    ' Closes the message box that the viewer opens and returns its text.
    Public Function AnswerMessage(action As Func(Of Boolean), ByRef message As String) As Boolean
        Dim shown As String = Nothing
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.GetType().Name = "MessageBoxForm" Then
                                       shown = CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                                       t.Stop()
                                       f.Close()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Dim result As Boolean = action()
        t.Dispose()
        message = shown
        Return result
    End Function

    ' Without a window manager (Xvfb) no window gets activated: do what its activation does.
    Public Sub Activate(form As Form)
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {EventArgs.Empty})
    End Sub

    ' What the framework does in the running copy when a second copy starts with this command line.
    Public Sub StartNextInstance(app As ApplicationServices.WindowsFormsApplicationBase, file As String)
        GetType(ApplicationServices.WindowsFormsApplicationBase).GetMethod("OnStartupNextInstance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(app, {New ApplicationServices.StartupNextInstanceEventArgs(New ObjectModel.ReadOnlyCollection(Of String)({file}), True)})
    End Sub

End Module
