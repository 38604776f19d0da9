' Gathers Win32 declarations, message and flag constants, interop layouts and small helpers used
' across the program. The window helpers build on GetWindowPlacement and GetAncestor: GetWindowPos
' reads a window's restored rectangle and its parent chain, and GetChildWindowAbsolutePos calls it
' repeatedly to add up the offsets of enclosing windows. GetWindowLong and SetWindowLong choose
' the 32- or 64-bit user32 entry point by pointer size. The remaining functions stand alone:
' keyboard repeat timing from system settings, zero padding, a leap-year test, an upper-case
' counter and a cursor hit test.
Imports VB = Microsoft.VisualBasic
Module ConstsAndFunctions
    'Win Declarations
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer

    ''' <summary>
    ''' These SendMessageA aliases differ only in parameter types, so callers pick the overload or
    ''' name that matches what they pass as wParam and lParam: an integer, a string, or the first
    ''' field of a structure passed ByRef.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As Integer) As IntPtr
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
    Public Declare Function SendMessage0 Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function PostMessage0 Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function GetTickCount Lib "kernel32" Alias "GetTickCount" () As Integer
    Public Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Integer
    Public Declare Function WindowFromPoint Lib "user32" (ByVal xPoint As Integer, ByVal yPoint As Integer) As Integer
    ''' <summary>
    ''' Takes POINTAPI by value so UnderMouse can pass the result of GetCursorPos directly instead
    ''' of splitting it into X and Y.
    ''' </summary>
    Private Declare Function WindowFromPointPt Lib "user32" Alias "WindowFromPoint" (ByVal Point As POINTAPI) As Integer

    Public Declare Function GetScrollInfo Lib "user32" (ByVal hWnd As IntPtr, ByVal fnBar As Integer, ByRef SCROLLINFO_cbSize As Integer) As Boolean
    Public Declare Function SendMessageHITTESTINFO Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByRef HDHITTESTINFO_pt_x As Integer) As Integer
    Public Declare Function SendMessageString Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As String) As IntPtr
    Public Declare Function SendMessageTOOLINFO Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByRef TOOLINFO_cbSize As Integer) As IntPtr

    ''' <summary>
    ''' Each 32/64-bit pair maps to a different user32 export. GetWindowLongPtr and SetWindowLongPtr
    ''' are exported only by 64-bit user32, so the wrappers below pick one by pointer size.
    ''' </summary>
    Public Declare Function GetWindowLongPtr32 Lib "user32" Alias "GetWindowLong" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As IntPtr
    Public Declare Function GetWindowLongPtr64 Lib "user32" Alias "GetWindowLongPtr" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As IntPtr
    Public Declare Function SetWindowLongPtr32 Lib "user32" Alias "SetWindowLong" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As IntPtr
    Public Declare Function SetWindowLongPtr64 Lib "user32" Alias "SetWindowLongPtr" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As IntPtr

    Private Declare Function GetAncestor Lib "user32.dll" (ByVal hwnd As Integer, ByVal gaFlags As Integer) As Integer
    Public Declare Function GetWindowPlacement Lib "user32" (ByVal hwnd As Integer, ByRef lpwndpl As WINDOWPLACEMENT) As Integer

    Private Const GA_PARENT As Integer = 1
    Private Const GA_ROOT As Integer = 2
    Private Const GA_ROOTOWNER As Integer = 3

    ''' <summary>
    ''' Several names share a value: SW_NORMAL equals SW_SHOWNORMAL (1) and SW_MAX equals
    ''' SW_SHOWDEFAULT (10), so converting a number back to this enum cannot tell the aliases apart.
    ''' </summary>
    Public Enum WNDSTATE
        SW_HIDE = 0
        SW_SHOWNORMAL = 1
        SW_NORMAL = 1
        SW_SHOWMINIMIZED = 2
        SW_MAXIMIZE = 3
        SW_SHOWNOACTIVATE = 4
        SW_SHOW = 5
        SW_MINIMIZE = 6
        SW_SHOWMINNOACTIVE = 7
        SW_SHOWNA = 8
        SW_RESTORE = 9
        SW_SHOWDEFAULT = 10
        SW_MAX = 10
    End Enum

    Public ReadOnly Property IsVistaOrLater() As Boolean
        Get
            ' Major version 6 or higher counts as true.
            Return Environment.OSVersion.Version.Major >= 6
        End Get
    End Property

    Public Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
        ' IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit one. In both branches the IntPtr
        ' result is narrowed to Integer.
        If IntPtr.Size = 4 Then
            Return CType(GetWindowLongPtr32(hWnd, nIndex), Integer)
        End If
        Return CType(GetWindowLongPtr64(hWnd, nIndex), Integer)
    End Function

    Public Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
        If IntPtr.Size = 4 Then
            Return CType(SetWindowLongPtr32(hWnd, nIndex, dwNewLong), Integer)
        End If
        Return CType(SetWindowLongPtr64(hWnd, nIndex, dwNewLong), Integer)
    End Function

    ''' <summary>
    ''' Starts from the window's own restored top-left corner, then walks up through its parents,
    ''' adding each visited parent's top-left corner to ptPointX.
    ''' </summary>
    Public Sub GetChildWindowAbsolutePos(ByVal hWnd As Integer, ByRef ptPointX As Point)
        Dim hwndA As Integer
        Dim hwndB As Integer
        Dim hwndC As Integer
        GetWindowPos(hWnd, hwndA, hwndB, hwndC, ptPointX)
        ' The loop runs only if the window has a third-level ancestor. Each pass moves up one
        ' parent and adds that parent's offset. The walk stops without adding when the newly
        ' reached window has no third-level ancestor of its own.
        If hwndC Then
            Dim ptPoint As Point
            Do
                hWnd = hwndA
                GetWindowPos(hWnd, hwndA, hwndB, hwndC, ptPoint)
                If hwndC = 0 Then Exit Do
                ptPointX.X = ptPointX.X + ptPoint.X
                ptPointX.Y = ptPointX.Y + ptPoint.Y
            Loop
        End If
    End Sub

    Public Sub GetWindowPos(ByVal hWnd As Integer, ByRef ptrP1hWnd As Integer, ByRef ptrP2hWnd As Integer, ByRef ptrP3hWnd As Integer, ByRef ptPoint As Point)
        Dim rc As WINDOWPLACEMENT
        ' GetWindowPlacement expects Length to hold the structure size before the call, so it is
        ' filled from the marshalled size.
        rc.Length = Runtime.InteropServices.Marshal.SizeOf(rc)
        GetWindowPlacement(hWnd, rc)

        ' rcNormalPosition holds the restored position, so a minimized or maximized window reports
        ' the coordinates it would return to.
        ptPoint = New Point(rc.rcNormalPosition.left, rc.rcNormalPosition.top)

        ptrP1hWnd = GetAncestor(hWnd, GA_PARENT)
        ' When the chain ends, the deeper outputs are set to zero so callers can test each level
        ' without reading stale values.
        If ptrP1hWnd = 0 Then
            ptrP2hWnd = 0
            ptrP3hWnd = 0
            Exit Sub
        End If

        ptrP2hWnd = GetAncestor(ptrP1hWnd, GA_PARENT)
        If ptrP2hWnd = 0 Then
            ptrP3hWnd = 0
            Exit Sub
        End If

        ptrP3hWnd = GetAncestor(ptrP2hWnd, GA_PARENT)

    End Sub

    ''' <summary>
    ''' This overload reads only the direct parent and also returns the restored size and the show
    ''' state.
    ''' </summary>
    Public Sub GetWindowPos(ByVal hWnd As Integer, ByRef ptrP1hWnd As Integer, ByRef ptPoint As Point, ByRef szSize As Size, ByRef intShowCmd As WNDSTATE)
        Dim rc As WINDOWPLACEMENT
        rc.Length = Runtime.InteropServices.Marshal.SizeOf(rc)
        GetWindowPlacement(hWnd, rc)

        ' Width and height are edge differences; for example, left 10 and right 110 give a width
        ' of 100.
        szSize = New Size(rc.rcNormalPosition.right - rc.rcNormalPosition.left, _
                          rc.rcNormalPosition.bottom - rc.rcNormalPosition.top)
        ptPoint = New Point(rc.rcNormalPosition.left, rc.rcNormalPosition.top)

        ptrP1hWnd = GetAncestor(hWnd, GA_PARENT)

        intShowCmd = CType(rc.showCmd, WNDSTATE)
    End Sub

    ''' <summary>
    ''' Because of the Conditional attribute, calls to this sub are dropped unless DEBUG is defined,
    ''' so release builds show no message box.
    ''' </summary>
    <Diagnostics.Conditional("DEBUG")> _
    Public Sub DbgMsgBox(ByVal xErr As VB.ErrObject, ByVal FunctionName As String)
        VB.MsgBox("Error: " & xErr.Number & vbCrLf & xErr.Description & vbCrLf & "Function: " & FunctionName, mbs_48)
    End Sub

    Public Function minI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then Return a
        Return b
    End Function

    Public Function maxI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then Return a
        Return b
    End Function

    Public Sub Get_KeybTimes(ByRef KeybWaitTime As Integer, ByRef KeybRepeatTime As Integer)
        Dim Speed As Integer = SystemInformation.KeyboardSpeed

        ' An out-of-range keyboard speed falls back to 20, which gives 400 - CInt(234.0) = 166.
        If Speed < 0 OrElse Speed > 31 Then
            Speed = 20
        End If

        ' The repeat time falls as the speed rises: speed 0 gives 400, and speed 31 gives 400 -
        ' CInt(362.7) = 400 - 363 = 37.
        KeybRepeatTime = 400 - CInt(CSng(Speed) * 11.7)

        KeybWaitTime = SystemInformation.KeyboardDelay

        If KeybWaitTime < 0 OrElse KeybWaitTime > 3 Then
            KeybWaitTime = 1
        End If

        ' KeyboardDelay values 0 to 3 become 310, 560, 810 and 1060; an out-of-range value is
        ' first forced to 1, giving 560.
        KeybWaitTime = (KeybWaitTime + 1) * 250 + 60
    End Sub

    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Class SCROLLINFO
        ''' <summary>
        ''' 28 is the size of the seven Integer fields, 7 × 4 bytes.
        ''' </summary>
        Public cbSize As Integer = 28
        Public fMask As Integer
        Public nMin As Integer
        Public nMax As Integer
        Public nPage As Integer
        Public nPos As Integer
        Public nTrackPos As Integer
    End Class
    Public Const SB_HORZ As Integer = 0
    Public Const SB_VERT As Integer = 1
    Public Const SB_CTL As Integer = 2
    Public Const SB_BOTH As Integer = 3
    Public Const SIF_RANGE As Integer = &H1
    Public Const SIF_PAGE As Integer = &H2
    Public Const SIF_POS As Integer = &H4
    Public Const SIF_DISABLENOSCROLL As Integer = &H8
    Public Const SIF_TRACKPOS As Integer = &H10
    ''' <summary>
    ''' Evaluates to &amp;H17, which leaves out SIF_DISABLENOSCROLL.
    ''' </summary>
    Public Const SIF_ALL As Integer = _
        SIF_RANGE Or SIF_PAGE Or SIF_POS Or SIF_TRACKPOS

    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Class TOOLINFO
        ''' <summary>
        ''' 44 is the total field size when IntPtr is 4 bytes: four 4-byte fields, a 16-byte RECT,
        ''' then three more 4-byte fields.
        ''' </summary>
        Public cbSize As Integer = 44
        Public uFlags As Integer
        Public hwnd As IntPtr
        Public uId As IntPtr
        Public _rect As RECT
        Public hinst As IntPtr = New IntPtr
        Public lpszText As IntPtr
        Public lParam As IntPtr = New IntPtr
    End Class

#Region "from Header.vb"

    Public Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    Public Structure WINDOWPLACEMENT
        Public Length As Integer
        Public flags As Integer
        Public showCmd As Integer
        Public ptMinPosition As POINTAPI
        Public ptMaxPosition As POINTAPI
        Public rcNormalPosition As RECT
    End Structure

    Public Structure LVHITTESTINFO
        Dim pt_x As Integer
        Dim pt_y As Integer
        Dim flags As Integer
        Dim iItem As Integer
        Dim iSubItem As Integer
        Dim iGroup As Integer
    End Structure

    Public Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure

    Public Const WM_DESTROY As Integer = 2
    Public Const WM_SETCURSOR As Integer = &H20
    Public Const WM_NOTIFY As Integer = &H4E

    Private Const LVM_FIRST As Integer = &H1000
    ''' <summary>
    ''' Each list-view message is an offset from LVM_FIRST; for example, LVM_GETHEADER is &amp;H1000
    ''' + 31 = &amp;H101F.
    ''' </summary>
    Public Const LVM_GETNEXTITEM As Integer = LVM_FIRST + 12
    Public Const LVM_GETHEADER As Integer = (LVM_FIRST + 31)
    Public Const LVM_GETCOUNTPERPAGE As Integer = (LVM_FIRST + 40)
    Public Const LVM_GETSELECTEDCOUNT As Integer = (LVM_FIRST + 50)
    Public Const LVNI_SELECTED As Integer = &H2
    Public Const LVM_SUBITEMHITTEST As Integer = (LVM_FIRST + 57)
    Public Const LVIHT_ONITEM As Integer = &HE

    Public Const WM_MOUSEMOVE As Integer = &H200
    Public Const WM_LBUTTONDOWN As Integer = &H201
    Public Const WM_LBUTTONUP As Integer = &H202

    Public Const MK_LBUTTON As Integer = &H1
    Public Const MK_RBUTTON As Integer = &H2
    Public Const MK_SHIFT As Integer = &H4
    Public Const MK_CONTROL As Integer = &H8
    Public Const MK_MBUTTON As Integer = &H10

    Public Const HDM_FIRST As Integer = &H1200
    Public Const HDM_LAYOUT As Integer = (HDM_FIRST + 5)
    ''' <summary>
    ''' HDM_FIRST plus 6 gives &amp;H1206. HHT_ONHEADER and HHT_ONDIVIDER are bit flags tested
    ''' against the hit-test result.
    ''' </summary>
    Public Const HDM_HITTEST As Integer = (HDM_FIRST + 6)
    Public Const HDM_GETITEMRECT As Integer = (HDM_FIRST + 7)
    Public Const HDM_GETITEM As Integer = (HDM_FIRST + 11)
    Public Const HDM_SETITEM As Integer = (HDM_FIRST + 12)
    Public Const HHT_ONHEADER As Integer = &H2
    Public Const HHT_ONDIVIDER As Integer = &H4


    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Class HDHITTESTINFO
        Public pt_x As Integer
        Public pt_y As Integer
        Public flags As Integer
        Public iItem As Integer
    End Class

#End Region

#Region "from skGet_UCaseCount.bas"

    ''' <summary>
    ''' Nothing and the empty string both return 0 before the loop runs.
    ''' </summary>
    Public Function UCaseCount(ByVal txt As String) As Integer
        If txt Is Nothing OrElse txt.Length = 0 Then
            Return 0
        End If
        Dim upperFound As Integer
        ' Mid is 1-based, so the index runs from 1 to Length. The "A" To "Z" range compares
        ' strings under the project's Option Compare setting, and the three umlauts are counted
        ' separately because they fall outside that range.
        For i As Integer = 1 To txt.Length
            Select Case VB.Mid(txt, i, 1)
                Case "A" To "Z"
                    upperFound += 1
                Case "Ä", "Ö", "Ü"
                    upperFound += 1
            End Select
        Next
        Return upperFound
    End Function

#End Region

    Public Function str0(ByVal v As Integer, ByVal anz As Integer) As String
        ' Widths below 1 are raised to 1. A value already at least anz characters long is returned
        ' unchanged, so 1234 with anz 2 stays "1234".
        If anz < 1 Then anz = 1
        Dim s As String = CStr(v)
        If VB.Len(s) >= anz Then Return s
        ' Prefixes anz zeros and keeps the rightmost anz characters: 7 with anz 3 becomes "0007",
        ' which is cut to "007".
        Return VB.Right(New String("0"c, anz) & s, anz)
    End Function

    ''' <summary>
    ''' Pads a string the same way as str0. VB.Len returns 0 for Nothing, and concatenation treats
    ''' Nothing as empty, so Nothing with anz 3 yields "000".
    ''' </summary>
    Public Function str0S(ByVal s As String, ByVal anz As Integer) As String
        If anz < 1 Then anz = 1
        If VB.Len(s) >= anz Then Return s
        Return VB.Right(New String("0"c, anz) & s, anz)
    End Function

    Public Function IsSchaltjahr(ByVal jahr As Integer) As Boolean
        ' A year divisible by 4 is a leap year unless it is divisible by 100, in which case it
        ' must also be divisible by 400. So 8 and 400 return True, and 100 returns False.
        Dim d As Boolean = jahr Mod 4 = 0
        If d AndAlso jahr Mod 100 = 0 Then d = jahr Mod 400 = 0
        Return d
    End Function

    Public Function UnderMouse(ByVal xObj_hwnd As Integer) As Boolean
        Dim MousePos As POINTAPI
        GetCursorPos(MousePos)

        ' Compares the handle WindowFromPoint reports at the cursor with the given handle. If a
        ' child control lies under the cursor, its own handle is returned, so a parent's handle
        ' does not match there.
        Return WindowFromPointPt(MousePos) = xObj_hwnd
    End Function
    ''' <summary>
    ''' Processes the messages waiting in the current thread's queue before returning, which lets
    ''' the UI repaint and respond during long loops.
    ''' </summary>
    Public Sub DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2

    Public Const vbWhiteYellow As Integer = &HF0FFFF

    Public Const mbs_48 As VB.MsgBoxStyle = VB.MsgBoxStyle.Exclamation

End Module
