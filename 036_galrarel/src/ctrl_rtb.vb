''' <summary>
''' Extends a rich text box with focus-dependent background colors and with multi-page printing of
''' its selection or its whole text. SelPrint records the start and end character positions and
''' starts the print document. Each PrintPage event then calls Print, which asks the control through
''' EM_FORMATRANGE to render from the current position into the page's device context and returns
''' where the next page must start. Pages continue until that position reaches the end, and a final
''' formatting message then closes the job. Background colors change on focus only while the control
''' is editable.
''' </summary>
Public Class ctrl_rtb
    Inherits System.Windows.Forms.RichTextBox
    'Structures required in printing routines below
    Private Structure CHARRANGE
        Public cpMin As Integer
        Public cpMax As Integer
    End Structure

    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Private Structure FORMATRANGE
        Public hdc As IntPtr
        Public hdcTarget As IntPtr
        Public rc As RECT
        Public rcPage As RECT
        Public chrg As CHARRANGE
    End Structure

    'An inch can be divided into Twips
    Private Const AnInch As Double = 14.4

    'Special declarations for user in printing
    Private WithEvents m_PrintDocument As System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' End character position, not a count: for a selection that starts at 10 with length 5, it is
    ''' 15.
    ''' </summary>
    Private intCharactersToPrint As Integer
    ''' <summary>
    ''' Position where the next page starts; each PrintPage call advances it from the value Print
    ''' returns.
    ''' </summary>
    Private intCurrentPosition As Integer

    ''' <summary>
    ''' An Ansi SendMessage with pointer-sized wParam and lParam, so a pointer to FORMATRANGE can be
    ''' passed directly.
    ''' </summary>
    Private Declare Ansi Function SendMessage Lib "USER32" _
      Alias "SendMessageA" _
      (ByVal hWnd As IntPtr, _
      ByVal msg As Integer, _
      ByVal wp As IntPtr, _
      ByVal lp As IntPtr) As IntPtr

    Private Const WM_USER As Integer = &H400
    Private Const EM_FORMATRANGE As Integer = WM_USER + 57

    Private rtb1DefBackColor As Color = System.Drawing.ColorTranslator.FromOle(&HF0FFFF)
    Private rtb1EditBackColor As Color = System.Drawing.SystemColors.Window

    Public Property BackColorDefault() As System.Drawing.Color
        Set(value As System.Drawing.Color)
            rtb1DefBackColor = value
        End Set
        Get
            Return rtb1DefBackColor
        End Get
    End Property

    Public Property EditBackColor() As System.Drawing.Color
        Set(value As System.Drawing.Color)
            rtb1EditBackColor = value
        End Set
        Get
            Return rtb1EditBackColor
        End Get
    End Property

    Private Sub ctrl_rtb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' A read-only control keeps whatever background it has; only editable ones switch colors
        ' on focus.
        If Not MyBase.ReadOnly Then
            If Not System.Drawing.ColorTranslator.ToOle(Me.BackColor) = System.Drawing.ColorTranslator.ToOle(rtb1EditBackColor) Then Me.BackColor = rtb1EditBackColor
        End If
    End Sub

    Private Sub ctrl_rtb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        If Not MyBase.ReadOnly Then
            If Not System.Drawing.ColorTranslator.ToOle(MyBase.BackColor) = System.Drawing.ColorTranslator.ToOle(rtb1DefBackColor) Then MyBase.BackColor = rtb1DefBackColor
        End If
    End Sub

    Public Sub SelPrint()
        If MyBase.SelectionLength > 0 Then
            ' With no selection, the whole text from position 0 is printed.
            intCharactersToPrint = MyBase.SelectionStart + MyBase.SelectionLength
            intCurrentPosition = MyBase.SelectionStart
        Else
            intCharactersToPrint = MyBase.TextLength
            intCurrentPosition = 0
        End If
        PrintDocument.Print()
    End Sub

    Private Function Print(ByVal charFrom As Integer, ByVal charTo As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs) As Integer
        Dim rcMargin As RECT
        Dim rcPage As RECT
        Dim cr As New CHARRANGE
        Dim fr As New FORMATRANGE
        Dim hDC As IntPtr
        Dim wp As IntPtr
        Dim lgp As IntPtr
        Dim res As IntPtr

        cr.cpMin = charFrom
        cr.cpMax = charTo

        ' Margin and page bounds arrive in hundredths of an inch, while EM_FORMATRANGE expects
        ' twips at 1440 per inch; multiplying by AnInch converts them, so a 100-unit margin
        ' becomes 1440 twips.
        rcMargin.Top = e.MarginBounds.Top * AnInch
        rcMargin.Bottom = e.MarginBounds.Bottom * AnInch
        rcMargin.Left = e.MarginBounds.Left * AnInch
        rcMargin.Right = e.MarginBounds.Right * AnInch

        rcPage.Top = e.PageBounds.Top * AnInch
        rcPage.Bottom = e.PageBounds.Bottom * AnInch
        rcPage.Left = e.PageBounds.Left * AnInch
        rcPage.Right = e.PageBounds.Right * AnInch

        ' The same device context serves as both the render target and the measure target, and it
        ' must be released before the Graphics is used again.
        hDC = e.Graphics.GetHdc

        With fr
            .chrg = cr
            .hdc = hDC
            .hdcTarget = hDC
            .rc = rcMargin
            .rcPage = rcPage
        End With

        res = IntPtr.Zero
        wp = IntPtr.Zero
        ' A nonzero wParam makes the control draw the text rather than only measure it.
        wp = New IntPtr(1)
        lgp = IntPtr.Zero
        ' FORMATRANGE is copied into unmanaged memory because the control reads it through a raw
        ' pointer; the block is new, so StructureToPtr has no old contents to free.
        lgp = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(fr))
        Runtime.InteropServices.Marshal.StructureToPtr(fr, lgp, False)

        ' The result is the index of the first character that did not fit on this page, and it
        ' becomes the start of the next page.
        res = SendMessage(MyBase.Handle, EM_FORMATRANGE, wp, lgp)

        Runtime.InteropServices.Marshal.FreeCoTaskMem(lgp)

        e.Graphics.ReleaseHdc(hDC)

        Return res.ToInt32
    End Function

    ''' <summary>
    ''' A document is created on first access if none was assigned; because the field is declared
    ''' WithEvents, assigning a different document moves the PrintPage handler to it.
    ''' </summary>
    Public Property PrintDocument() As System.Drawing.Printing.PrintDocument
        Get
            If m_PrintDocument Is Nothing Then
                m_PrintDocument = New System.Drawing.Printing.PrintDocument()
            End If
            Return m_PrintDocument
        End Get
        Set(ByVal value As System.Drawing.Printing.PrintDocument)
            m_PrintDocument = value
        End Set
    End Property

    Private Sub m_PrintDocument_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles m_PrintDocument.PrintPage
        intCurrentPosition = Print(intCurrentPosition, intCharactersToPrint, e)
        ' For example, printing 0 to 5000 where a page holds 2000 characters gives positions 2000,
        ' 4000 and then 5000, so three pages are printed.
        If intCurrentPosition < intCharactersToPrint Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
            ' A null lParam makes the control free its cached formatting data.
            SendMessage(MyBase.Handle, EM_FORMATRANGE, IntPtr.Zero, IntPtr.Zero)
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        ' The control starts in the default color, as if it were unfocused.
        MyBase.BackColor = rtb1DefBackColor
    End Sub
End Class
