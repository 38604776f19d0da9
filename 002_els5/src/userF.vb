' Partial designer-side definition of the userF form: the constructor builds its controls through
' InitializeComponent, Dispose releases the component container, and the fields hold the controls
' plus form-level state such as table and view names, mandant selection and flags about the edited
' user.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
#Const PROGTYPE = "client"
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class userF
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		' The base Form must be constructed before InitializeComponent adds controls to it.
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		'Add any initialization after the InitializeComponent() call

	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			' components stays Nothing when the designer created no non-visual components, so it
			' is checked first.
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		' Runs whether or not Disposing is True, so the base form always gets its cleanup.
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdSetAll As System.Windows.Forms.Button
	Public WithEvents _txtEdit_1 As cyvilor.ctrl_txt
	Public WithEvents _txtEdit_2 As cyvilor.ctrl_txt
	Public WithEvents _txtEdit_3 As cyvilor.ctrl_txt
	Public WithEvents _txtEdit_4 As cyvilor.ctrl_txt
	Public WithEvents picUser As System.Windows.Forms.PictureBox
	Public WithEvents _txtEdit_0 As cyvilor.ctrl_txt
	Public WithEvents lblAction As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Friend WithEvents llEnforcePwd As System.Windows.Forms.LinkLabel
#End Region

	Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

	Const MAX_TABLE_FIELDS As Integer = 7
	Const MAX_VIEW_FIELDS As Integer = 8
	''' <summary>
	''' Equals the highest index of the five edit boxes _txtEdit_0 through _txtEdit_4.
	''' </summary>
	Const MAX_EDIT As Short = 4
	Const PW_DUMMY_LEN As Integer = 6

	Dim ar() As String

	Dim xtable As String
	Dim xview As String

	Dim CHECK_INPUT As String
	Dim MandantSelectX As String

	Dim UserMandant As Integer

	Dim FormMousePtr As Integer
	Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

	Dim EditedUserIsDBA As Boolean
	Dim EditedUserIsMndt0 As Boolean
	Dim UserIsEditedUser As Boolean
	Dim cbMandantClickOk As Boolean

	Dim _PasswordChangeRequired As Boolean

End Class
