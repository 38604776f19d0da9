Imports System.IO
Imports System.Windows.Forms
Imports Xunit

' Shared by the tests of the two RTF viewers (025_capt5psrv, 006_capt4clisrv).
Public Module ViewerHelpers

    ' The start, the first activation showing the file from the command line, and a second start
    ' handing the next file to the running viewer.
    Public Sub AssertViewerShowsFiles(mainInit As Func(Of Boolean), setLogFile As Action(Of String), form As Form, text As RichTextBox,
                                      app As ApplicationServices.WindowsFormsApplicationBase, title As String)
        Assert.True(mainInit())
        Assert.Equal(Path.GetDirectoryName(form.GetType().Assembly.Location), Environment.CurrentDirectory)
        Dim first As String = RtfFile("Linie 1 empfangen")
        setLogFile(first)
        form.Show()
        Activate(form)
        Assert.Equal("Linie 1 empfangen", text.Text.Trim())
        Assert.Contains(title, form.Text)

        Dim second As String = RtfFile("Linie 2 empfangen")
        StartNextInstance(app, second)
        Assert.Equal("Linie 2 empfangen", text.Text.Trim())
        form.Close()
        File.Delete(first)
        File.Delete(second)
    End Sub

    ' A file that does not exist: the load reports it by a message naming the file and fails.
    Public Sub AssertMissingFileReported(setLogFile As Action(Of String), load As Func(Of Boolean))
        Dim missing As String = Path.Combine(Path.GetTempPath(), "fehlt.$$$")
        setLogFile(missing)
        Dim message As String = Nothing
        Assert.False(AnswerMessage(load, message))
        Assert.StartsWith("Fehler: " & missing & Chr(13), message)
    End Sub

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
