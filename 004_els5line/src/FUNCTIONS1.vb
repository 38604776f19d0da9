' Helpers that clean and format strings, and that save and restore a form's geometry and its
' ListView column widths through SaveSetting/GetSetting under AppTitle's "Settings" section. Each
' Save/Load pair builds the same keys from the form name (and the ListView name), so Load only
' finds what the matching Save wrote and otherwise falls back to the control's current size or
' position. Both Save routines skip minimized or maximized windows, so stored values always
' describe the normal window.
Option Strict Off
Option Explicit On
Module FUNCTIONS1

    ''' <summary>
    ''' Replaces every character with code below 32 by "." and keeps the length, so "A" &amp; vbTab
    ''' &amp; "B" gives "A.B".
    ''' </summary>
    Function AsciiStr(ByVal s1 As String) As String
        Dim lenX As Integer
        Dim s2 As String
        Dim i As Integer
        lenX = Len(s1)
        If lenX = 0 Then
            AsciiStr = ""
            Exit Function
        End If
        s2 = s1
        For i = 1 To lenX
            If Asc(Mid$(s1, i, 1)) < 32 Then Mid$(s2, i, 1) = "."
        Next
        AsciiStr = s2
    End Function

    ''' <summary>
    ''' Reads the padded digit string by fixed position: characters 1-2 day, 3-4 month, 5-6
    ''' two-digit year, 7-8 hour, 9-10 minute. So "3112231545" becomes "2023-12-31 15:45:00".
    ''' </summary>
    Function ShortDateTimeDblToDb(ByVal xDbl As Double) As String
        Dim s0 As String
        Dim s1, s2, s3, s4, s5 As String
        s0 = Right$(StringS("0", 9) & CStr(xDbl), 10)
        s1 = "20" & Mid$(s0, 5, 2) & "-"
        s2 = Mid$(s0, 3, 2) & "-"
        s3 = Mid$(s0, 1, 2) & " "
        s4 = Mid$(s0, 7, 2) & ":"
        s5 = Mid$(s0, 9, 2) & ":00"
        ShortDateTimeDblToDb = s1 & s2 & s3 & s4 & s5
    End Function

    ''' <summary>
    ''' Right$ keeps only the last stellen characters, so a longer hex value loses its high digits:
    ''' Hex(&amp;H12345) with stellen 4 gives "2345".
    ''' </summary>
    Function hex0L(ByVal x As Long, ByVal stellen As Integer) As String
        hex0L = Right$(StringS("0", stellen) & Hex(x), stellen)
    End Function


    ''' <summary>
    ''' Blanks at most one leading "&lt;" and one trailing "&gt;" before trimming, so "&lt;abc&gt;"
    ''' gives "abc" and a lone "&lt;" gives "".
    ''' </summary>
    Function DelHdLR(ByVal s As String) As String
        If s = "" Then DelHdLR = s : Exit Function
        Dim x As String
        x = s
        If Mid$(x, 1, 1) = "<" Then Mid$(x, 1, 1) = " "

        If Mid$(x, x.Length, 1) = ">" Then Mid$(x, x.Length, 1) = " "
        DelHdLR = Trim$(x)
    End Function


    Public Sub SaveFormSettings(ByVal f As System.Windows.Forms.Form)
        Dim x As String
        If f.WindowState <> System.Windows.Forms.FormWindowState.Normal Then Exit Sub
        x = f.Name & "_LeftP"
        SaveSetting(AppTitle, "Settings", x, f.Left)
        x = f.Name & "_TopP"
        SaveSetting(AppTitle, "Settings", x, f.Top)
        x = f.Name & "_WidthP"
        SaveSetting(AppTitle, "Settings", x, f.Width)
        x = f.Name & "_HeightP"
        SaveSetting(AppTitle, "Settings", x, f.Height)
    End Sub

    ''' <summary>
    ''' Manual start position is forced first, or Windows would ignore the SetBounds location. With
    ''' no stored height, the form is centered first, and its new position becomes the default for
    ''' the reads below.
    ''' </summary>
    Public Sub LoadFormSettings(ByVal f As System.Windows.Forms.Form)
        If f.StartPosition <> Windows.Forms.FormStartPosition.Manual Then
            f.StartPosition = Windows.Forms.FormStartPosition.Manual
        End If

        Dim x As String
        x = f.Name & "_HeightP"
        Dim myHeight As Integer = valI(GetSetting(AppTitle, "Settings", x, "0"))
        If myHeight = 0 Then
            CenterForm(f)
        End If
        With My.Computer.Screen.WorkingArea
            x = f.Name & "_HeightP"
            myHeight = valI(GetSetting(AppTitle, "Settings", x, CStr(f.Height)))
            myHeight = MaxI(myHeight, 50)
            myHeight = MinI(myHeight, .Height - 50)
            x = f.Name & "_WidthP"
            Dim myWidth As Integer = valI(GetSetting(AppTitle, "Settings", x, CStr(f.Width)))
            myWidth = MaxI(myWidth, 50)
            myWidth = MinI(myWidth, .Width - 50)

            x = f.Name & "_LeftP"
            Dim myLeft As Integer = valI(GetSetting(AppTitle, "Settings", x, CStr(f.Left)))
            myLeft = MaxI(myLeft, 50)
            ' The limit on left depends on the clamped width, so width must be settled before
            ' position.
            myLeft = MinI(myLeft, .Width - myWidth - 50)
            x = f.Name & "_TopP"
            Dim myTop As Integer = valI(GetSetting(AppTitle, "Settings", x, CStr(f.Top)))
            myTop = MaxI(myTop, 50)
            myTop = MinI(myTop, .Height - myHeight - 50)

            ' The cap matters mainly for the fixed-border branch, which keeps the form's current
            ' size.
            If f.Width > Screen.PrimaryScreen.Bounds.Width Then f.Width = Screen.PrimaryScreen.Bounds.Width
            If f.Height > Screen.PrimaryScreen.Bounds.Height Then f.Height = Screen.PrimaryScreen.Bounds.Height

            If f.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse f.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                f.SetBounds(myLeft, myTop, myWidth, myHeight)
            Else
                ' Fixed-size forms get only the stored position; their stored width and height are
                ' ignored.
                f.SetBounds(myLeft, myTop, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
            End If
        End With
    End Sub

    Public Sub SaveListViewSettings(ByVal f As System.Windows.Forms.Form, ByVal lv As System.Windows.Forms.ListView)

        If lv Is Nothing Then Exit Sub
        If f.WindowState <> System.Windows.Forms.FormWindowState.Normal Then Exit Sub

        Dim v As String
        Dim keyX As String
        Dim i As Integer

        v = f.Name & "_" & lv.Name & "_ColWidthP_"

        ' One key per column index, so a changed column count or order restores widths onto the
        ' wrong columns.
        For i = 0 To lv.Columns.Count - 1
            keyX = v & str0(i, 2)
            SaveSetting(AppTitle, "Settings", keyX, CStr(lv.Columns.Item(i).Width))
        Next

    End Sub

    Public Sub LoadListViewSettings(ByVal f As System.Windows.Forms.Form, ByVal lv As System.Windows.Forms.ListView)
        If lv Is Nothing Then Exit Sub
        Dim v As String
        Dim keyX As String
        Dim i As Integer
        Dim x As Integer


        v = f.Name & "_" & lv.Name & "_ColWidthP_"

        For i = 0 To lv.Columns.Count - 1
            keyX = v & str0(i, 2)
            x = valI(GetSetting(AppTitle, "Settings", keyX, CStr(lv.Columns.Item(i).Width)))
            ' Widths are kept at least 20, and a column wider than the list itself is set to the
            ' list width minus 20.
            If x < 20 Then x = 20
            If x > lv.Width Then x = lv.Width - 20
            lv.Columns.Item(i).Width = x
        Next

    End Sub

End Module
