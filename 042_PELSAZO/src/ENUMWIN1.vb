' Finds a top-level window by caption by walking all windows with EnumWindows. FindWindowByEnum
' puts the search text and a cleared result handle into module fields, then passes a mode number
' through lParam. EnumWindowsProc reads those fields for each window and ends the walk by
' returning 0 when it records a match. Because the fields are shared, each search overwrites the
' previous one's state.
Option Explicit On
Module ENUMWIN1
    Public Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal Hwnd As Integer) As Integer
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal Hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Public Delegate Function _
             EnumWindowsDelegate(ByVal Hwnd As Integer, ByVal ProcID As Integer) As Integer
    Public Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As EnumWindowsDelegate, ByVal lParam As Integer) As Integer
    Private WindowCaption As String
    Private WindowHWnd As Integer
    ''' <summary>
    ''' Callback for EnumWindows: a return of 1 continues the walk, and a return of 0 stops it after
    ''' WindowHWnd has been set.
    ''' </summary>
    Public Function EnumWindowsProc(ByVal hwnd As Integer, ByVal ProcID As Integer) As Integer
        Dim slen As Integer = GetWindowTextLength(hwnd)
        If slen > 0 Then
            ' One extra character leaves room for the terminating null that GetWindowText writes.
            slen = slen + 1
            Dim wText As String = New String(Chr(0), slen)
            slen = GetWindowText(hwnd, wText, slen)
            If slen > 0 Then
                Dim sTxt As String = Mid(wText, 1, slen)
                Dim ipos As Integer = InStr(1, sTxt, WindowCaption, CompareMethod.Text)
                If ipos > 0 Then
                    Dim slen1 As Integer = Len(WindowCaption)
                    ' Mode 1111 (FindOnly) requires the caption to start the title, and the title
                    ' must either be exactly the caption or the caption followed by one of two
                    ' fixed suffixes. Example: caption "abc" and title "abc - SQL Anywhere" give
                    ' ipos=1, and Mid(title,4,15) equals the suffix, so it matches.
                    If ProcID = 1111 Then
                        Dim bMatch As Boolean = ipos = 1 And slen = slen1
                        If Not bMatch Then bMatch = Mid(sTxt, slen1 + 1, 27) = " - Adaptive Server Anywhere"
                        If Not bMatch Then bMatch = Mid(sTxt, slen1 + 1, 15) = " - SQL Anywhere"
                        bMatch = bMatch AndAlso ipos = 1
                        If Not bMatch Then
                            GoTo ex
                        Else
                            WindowHWnd = hwnd
                        End If
                    Else
                        WindowHWnd = hwnd
                    End If
                    ' Jumping past ex leaves the function's default return of 0, which stops the
                    ' enumeration.
                    GoTo ex1
                End If
            End If
        End If
ex:
        EnumWindowsProc = 1
ex1:
    End Function

    Public Function FindWindowByEnum(ByVal wCaption As String, ByRef hwnd As Integer, Optional ByVal FindOnly As Boolean = False) As Boolean
        WindowCaption = wCaption
        WindowHWnd = 0
        Dim iMode As Integer
        If FindOnly = True Then
            iMode = 1111
        Else
            iMode = 1234
        End If
        ' EnumWindows returns 0 when the callback stopped it, but also when the call fails, so
        ' WindowHWnd is checked too. If no window matches, the function returns its default False
        ' and hwnd is left unchanged.
        If EnumWindows(AddressOf EnumWindowsProc, iMode) = 0 Then
            If WindowHWnd <> 0 Then
                hwnd = WindowHWnd
                FindWindowByEnum = True
            End If
        End If
    End Function
End Module
