' Declares the fields and constants of a designer-generated Windows Forms form and contains no
' methods. The declarations cover a tooltip, a save-file dialog, WithEvents menu items and
' separators, eight string constants, a tree root node, three find forms, String and Int16 atoms,
' and eight Boolean flags.
Imports System.Drawing.Printing
Imports System.IO.Path
Imports Microsoft.VisualBasic.Compatibility
Imports cyvilor
Imports calderio
Imports STKCom2
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class els5F
    Inherits System.Windows.Forms.Form
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public cDlg1Save As System.Windows.Forms.SaveFileDialog
    Friend WithEvents mFile_x1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mFile_Import As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mStamm_TrsProgCheck As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mConfig_RFNM_6D As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mConfig_RFNM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mStamm_MastercardDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mStamm_x5 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Each value is the class name els5F, an underscore and a suffix, so the eight constants
    ''' differ only in that suffix.
    ''' </summary>
    Private Const els5_LEFT As String = "els5F_Left"
    Private Const els5_TOP As String = "els5F_Top"
    Private Const els5_WIDTH As String = "els5F_Width"
    Private Const els5_HEIGHT As String = "els5F_Height"
    Private Const els5_VSPLIT As String = "els5F_VSplit"
    Private Const els5_HSPLIT As String = "els5F_HSplit"
    Private Const els5_LV2_OK As String = "els5F_lv2_Ok"
    Private Const els5_LV1_LISTMODE As String = "els5F_lv1_ListMode"

    Private RootNode As TreeNode
    ''' <summary>
    ''' f0 has the type findtvF, while f1 and f2 share findlvF.
    ''' </summary>
    Private f0 As findtvF
    Private f1 As findlvF
    Private f2 As findlvF
    Private atomXK As String
    Private atomTR As String
    Private atomAV As String
    Private atomEE As String
    Private mEditIndex As Integer
    Private FormMousePtr, FormHelpContextID As Integer
    ''' <summary>
    ''' One declaration gives all five atoms the type Int16, unlike the four String atoms above.
    ''' </summary>
    Private AtomAufenthalt, AtomKomGeh, AtomTempRechte, AtomAlarmView, AtomEvtExport As Int16
    ''' <summary>
    ''' The trailing As Boolean applies to all eight names, so each flag starts as False.
    ''' </summary>
    Private LoadingForm,
            NeedToActualizeTv1,
            ShowLogo,
            lv2_Ok,
            lv2_Maximized,
            lv1RightButton,
            els5F_ShownDone,
            SelectMandantOk As Boolean
    ''' <summary>
    ''' As an enum field, it starts at the zero value of CONSTS.UnloadModeEnum.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum
End Class
