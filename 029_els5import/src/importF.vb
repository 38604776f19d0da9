' Designer half of the import form: the constructor builds its controls, Dispose releases the
' designer's component container, and the fields declare the common dialogs, version and
' access-right constants, database file and path names, and the cursor and cancel state.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class importF
    Inherits System.Windows.Forms.Form
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public cDlg1Open As System.Windows.Forms.OpenFileDialog
    Public cDlg1Save As System.Windows.Forms.SaveFileDialog
    Public cDlg1Font As System.Windows.Forms.FontDialog
    Public cDlg1Color As System.Windows.Forms.ColorDialog
    Public cDlg1Print As System.Windows.Forms.PrintDialog

    '-- ELS-Version for Version relative transitions
    Private Const PRE_VER As String = "v5.4"  '-- Last els-Version
    Private Const AKT_VER As String = "v5.6"  '-- new Version
    Private Const VARCFG_VER As String = "50506"  '-- varcfg.ver
    '-----------------------------------------------------------------------------
    '-- compatibility to HiAccess-Library 1.4.9
    Private Const TIMESTAMP_NOW As String = "'TIMESTAMPNOW'"

    '-- compatibility to ELS 5.3.8.3179
    Private Const ACCESS_OFFSET As Integer = 64
    Private Const ACCESS_ALL As Integer = 15              '-- alle Schreib-/Loeschrechte
    Private Const ZGR_HISTORY As Integer = 22                              '-- Z_HISTORY
    Private Const ZGR_HISTORY_ZUTRITT As Integer = 26                              '-- Z_HISTORY_ZUTRITT
    ''' <summary>
    ''' In Visual Basic .NET the As clause applies to every name in the list, so both variables here
    ''' are String.
    ''' </summary>
    Private DbFile0, DbFile1 As String
    Private DbPath0, DbPath1 As String

    Private FormMousePtr As Integer
    Private CancelRequest As Boolean

    ''' <summary>
    ''' InitializeComponent must run first so the controls and dialogs exist before any other code
    ''' uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Designer components are released only on explicit disposal (Disposing True), not during
    ''' finalization; the base form is disposed in both cases.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
End Class
