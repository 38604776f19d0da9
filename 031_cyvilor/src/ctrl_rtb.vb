' Extends RichTextBox with focus-driven back colors for editable boxes and with printing of the
' selection or the whole text. SelPrint records a character range and starts the PrintDocument.
' Each PrintPage calls Print, which sends EM_FORMATRANGE with margin and page rectangles converted
' to twips and returns the first character that did not fit. The page handler continues from that
' character until the range end is reached. The two range fields are shared state, so they must be
' set before printing starts.
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Public Class ctrl_rtb
    Inherits System.Windows.Forms.RichTextBox

    ''' <summary>
    ''' PrintPageEventArgs bounds are in hundredths of an inch and EM_FORMATRANGE expects twips
    ''' (1440 per inch), so values are multiplied by 14.4; a margin of 100 becomes 1440.
    ''' </summary>
    Const AnInch As Double = 14.4

    Private Structure CHARRANGE
        Public cpMin As Integer
        Public cpMax As Integer
    End Structure

    ''' <summary>
    ''' Sequential layout lets Marshal.StructureToPtr produce the field order that EM_FORMATRANGE
    ''' reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure FORMATRANGE
        Public hdc As IntPtr
        Public hdcTarget As IntPtr
        Public rc As RECT
        Public rcPage As RECT
        Public chrg As CHARRANGE
    End Structure

    <StructLayout(LayoutKind.Sequential)> Private Structure RECT
        Public Left As Int32
        Public Top As Int32
        Public Right As Int32
        Public Bottom As Int32
    End Structure

    Private Declare Function SendMessage Lib "USER32" Alias "SendMessageA" ( _
     ByVal hWnd As IntPtr, ByVal msg As Int32, ByVal wp As IntPtr, _
     ByVal lp As IntPtr) As IntPtr

    Private WithEvents m_PrintDocument As PrintDocument

    ''' <summary>
    ''' This is an exclusive end position, not a count of characters.
    ''' </summary>
    Private intCharactersToPrint As Integer
    ''' <summary>
    ''' Where the next page starts; it is advanced by Print's return value.
    ''' </summary>
    Private intCurrentPosition As Integer

    Private Const WM_USER As Int32 = &H400S
    Private Const EM_FORMATRANGE As Int32 = WM_USER + 57

    Private rtb1DefBackColor As System.Drawing.Color = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
    Private rtb1EditBackColor As System.Drawing.Color = System.Drawing.SystemColors.Window

    Public Property BackColorDefault() As System.Drawing.Color
        Get
            Return rtb1DefBackColor
        End Get
        Set(ByVal BackColorDefault As System.Drawing.Color)
            rtb1DefBackColor = BackColorDefault
        End Set
    End Property
    Public Property EditBackColor() As System.Drawing.Color
        Get
            EditBackColor = rtb1EditBackColor
        End Get
        Set(ByVal EditBackColor As System.Drawing.Color)
            rtb1EditBackColor = EditBackColor
        End Set
    End Property

    Private Sub ctrl_rtb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' Read-only boxes keep whatever color they have.
        If Me.ReadOnly = False Then
            If System.Drawing.ColorTranslator.ToOle(Me.BackColor) <> System.Drawing.ColorTranslator.ToOle(rtb1EditBackColor) Then Me.BackColor = rtb1EditBackColor
        End If
    End Sub

    Private Sub ctrl_rtb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        If Me.ReadOnly = False Then
            If System.Drawing.ColorTranslator.ToOle(Me.BackColor) <> System.Drawing.ColorTranslator.ToOle(rtb1DefBackColor) Then Me.BackColor = rtb1DefBackColor
        End If
    End Sub

    Public Sub SelPrint()

        If SelectionLength > 0 Then

            ' Example: a selection starting at 10 with length 5 prints characters 10 up to 15.
            intCharactersToPrint = SelectionStart + SelectionLength
            intCurrentPosition = SelectionStart

        Else

            intCharactersToPrint = TextLength
            intCurrentPosition = 0

        End If

        ' Going through the property creates the document if needed; PrintPage is then raised once
        ' per page.
        Me.PrintDocument.Print()

    End Sub

    Private Function Print(ByVal charFrom As Integer, _
     ByVal charTo As Integer, _
     ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Integer

        Dim cr As CHARRANGE
        cr.cpMin = charFrom
        cr.cpMax = charTo

        Dim rc As RECT
        rc.Top = CInt(e.MarginBounds.Top * AnInch)
        rc.Bottom = CInt(e.MarginBounds.Bottom * AnInch)
        rc.Left = CInt(e.MarginBounds.Left * AnInch)
        rc.Right = CInt(e.MarginBounds.Right * AnInch)

        Dim rcPage As RECT
        rcPage.Top = CInt(e.PageBounds.Top * AnInch)
        rcPage.Bottom = CInt(e.PageBounds.Bottom * AnInch)
        rcPage.Left = CInt(e.PageBounds.Left * AnInch)
        rcPage.Right = CInt(e.PageBounds.Right * AnInch)

        ' GetHdc locks the Graphics until ReleaseHdc. The same DC serves as the target, so layout
        ' is measured for the device it is drawn on.
        Dim hdc As IntPtr = e.Graphics.GetHdc
        Dim fmtRange As FORMATRANGE
        fmtRange.chrg = cr
        fmtRange.hdc = hdc
        fmtRange.hdcTarget = hdc
        fmtRange.rc = rc
        fmtRange.rcPage = rcPage

        Dim res As IntPtr = IntPtr.Zero
        ' A nonzero wParam tells the control to render the range, not only measure it.
        Dim wparam As New IntPtr(1)
        Dim lparam As IntPtr = IntPtr.Zero

        ' The structure is copied to unmanaged memory because the message takes a pointer, and the
        ' memory is freed right after the call.
        lparam = Marshal.AllocCoTaskMem( _
          Marshal.SizeOf(fmtRange))
        Marshal.StructureToPtr(fmtRange, _
          lparam, False)

        res = SendMessage(Handle, _
          EM_FORMATRANGE, wparam, _
          lparam)

        Marshal.FreeCoTaskMem(lparam)
        e.Graphics.ReleaseHdc(hdc)

        ' EM_FORMATRANGE returns the index of the first character that did not fit on this page.
        Return res.ToInt32

    End Function

    Public Property PrintDocument() As PrintDocument
        Get
            ' The document is created lazily, so a caller may assign its own document before
            ' printing.
            If m_PrintDocument Is Nothing Then
                Me.m_PrintDocument = New PrintDocument()
            End If
            Return m_PrintDocument
        End Get
        Set(ByVal Value As PrintDocument)
            ' Because the field is WithEvents, assigning a new document moves the PrintPage
            ' handler to it.
            m_PrintDocument = Value
        End Set
    End Property

    Private Sub m_PrintDocument_PrintPage(ByVal sender As _
      System.Object, ByVal e As _
      System.Drawing.Printing.PrintPageEventArgs) Handles _
      m_PrintDocument.PrintPage

        intCurrentPosition = Print(intCurrentPosition, intCharactersToPrint, e)
        ' Pages continue while the returned position is short of the range end.
        If intCurrentPosition < intCharactersToPrint Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
            ' A null lParam tells the control to release the formatting information it cached
            ' during printing.
            SendMessage(Handle, EM_FORMATRANGE, IntPtr.Zero, IntPtr.Zero)
        End If

    End Sub

    Public Sub New()
        ' The box starts in the default, unfocused color.
        MyBase.BackColor = rtb1DefBackColor
    End Sub

End Class
