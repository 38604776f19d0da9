Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports cyvilor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class stammF
  Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	''' <summary>
	''' Controls exist only after InitializeComponent. Code that touches them must run after this
	''' call.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		' Managed components are released only on an explicit Dispose. On the finalizer path
		' (Disposing False) they are not touched. components can be Nothing when the designer
		' placed no components in the container.
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		' The base form is disposed on both paths, whatever the value of Disposing.
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
#End Region 
	Public cDlg1Open As System.Windows.Forms.OpenFileDialog
  Public WithEvents cmdSBitsZuo As System.Windows.Forms.Button
  Public WithEvents _TabStamm_TabPage2 As System.Windows.Forms.TabPage
  Public WithEvents _lblEdit_13 As System.Windows.Forms.Label
	Public WithEvents lvAufenthalt As cyvilor.ctrl_lv
	Public WithEvents _TabStamm_TabPage3 As System.Windows.Forms.TabPage
  Public WithEvents _lblEdit_14 As System.Windows.Forms.Label
  Public WithEvents _lblEdit_10 As System.Windows.Forms.Label
  Public WithEvents cbMandant As cyvilor.ctrl_cb
  Public WithEvents _TabStamm_TabPage4 As System.Windows.Forms.TabPage
  Public WithEvents TabStamm As System.Windows.Forms.TabControl
  Public WithEvents picUser As System.Windows.Forms.PictureBox
  Public WithEvents _lblEdit_4 As System.Windows.Forms.Label
  Public WithEvents _lblEdit_2 As System.Windows.Forms.Label
  Public WithEvents _lblEdit_3 As System.Windows.Forms.Label
  Public WithEvents lblChanged As System.Windows.Forms.Label
  Public WithEvents lblLastChanged As System.Windows.Forms.Label
  Public WithEvents _lblEdit_1 As System.Windows.Forms.Label
  Public WithEvents _lblEdit_0 As System.Windows.Forms.Label
  Public WithEvents cmdGrpZuo As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
  Public WithEvents lblEdit As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents lvGroup As Microsoft.VisualBasic.Compatibility.VB6.ListViewArray
	Public WithEvents txtEdit As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
	Public WithEvents picBlacklist0 As System.Windows.Forms.PictureBox
	Public WithEvents picBlacklist1 As System.Windows.Forms.PictureBox
  Public WithEvents lblBLDatum As System.Windows.Forms.Label
  Public WithEvents lblTrsProgGU As System.Windows.Forms.Label
  Public WithEvents cmdABZuo As System.Windows.Forms.Button
  Public WithEvents cmdBadge As System.Windows.Forms.Button
  Public WithEvents cmdForm01 As System.Windows.Forms.Button
  Private WithEvents cmsPicUser As System.Windows.Forms.ContextMenuStrip
  Private WithEvents cmsPicUser_Edit As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents cmsPicUser_Delete As System.Windows.Forms.ToolStripMenuItem
  Public WithEvents Timer3 As System.Windows.Forms.Timer
  Public WithEvents cmdHTSPrgChk As System.Windows.Forms.Button
  Public WithEvents llMaxGU As System.Windows.Forms.LinkLabel
  Public WithEvents _lblEdit_19 As System.Windows.Forms.Label
  Public WithEvents chkExtensionParticipation As System.Windows.Forms.CheckBox

  '''''''''''''''''''''''''''''''''
  ' // PROGRAMMBESCHREIBUNG
  ' // 
  ' // LIEFERT EINE ÜBERSICHT ALLER STAMMDATEN
  ' // DIE VOM DIENSTHERRN NUTZBAR SIND
  ' // 
  ' // IN DIESER FENSTERMASKE KÖNNEN DATEN 
  ' // EINGEGEBEN, GEÄNDERT UND GELÖSCHT WERDEN
  ' // 
  '''''''''''''''''''''''''''''''''''''''''''''''''''''''''

  '''''''''''''''''''''''''''''''''
  ' // VARIABLEN-DEKLARATION 
  '''''''''''''''''''''''''''''''''

  Const TAB_DATA As Short = 0
  ''' <summary>
  ''' Tab constants are zero based and consecutive, so they can serve directly as indexes into
  ''' TabStammTabVisible.
  ''' </summary>
  Const TAB_GROUP As Short = 1
  Const TAB_ZRECHTE As Short = 2
  Const TAB_AUFENTHALT As Short = 3
  Const TAB_MANDANT As Short = 4

  ' muss so wie STAMMV in der domcom erfolgen 
  Const MAX_TABLE_FIELDS As Short = 37
  ''' <summary>
  ''' 39 equals MNDT_IDX, the highest field index below, and MAX_TABLE_FIELDS (37) equals AEAM_IDX.
  ''' So AEVO_IDX and MNDT_IDX fall only within the view range. Adding a field means raising the
  ''' matching maximum.
  ''' </summary>
  Const MAX_VIEW_FIELDS As Short = 39

  ' alle edits (diplayfelder)
  Const MAX_EDIT As Short = 12

  ' konstant für das einzige Label im Frame1 Top-Bar
  Const TTNR_LBL As Short = 5

  ' alle Eingabefelder (sichtbare Felder)
  Const NAME_TXT As Short = 1
  Const VNAM_TXT As Short = 2
  Const FLD1_TXT As Short = 3
  Const FLD2_TXT As Short = 4
  Const FLD3_TXT As Short = 5
  Const KART_TXT As Short = 6
  Const TTNR_TXT As Short = 7
  Const GUVD_TXT As Short = 8
  Const GUVZ_TXT As Short = 9
  Const GUBD_TXT As Short = 10
  Const GUBZ_TXT As Short = 11
  ''' <summary>
  ''' BEME_TXT is the last visible input and equals MAX_EDIT (12). A new input field past it needs
  ''' MAX_EDIT raised, or loops bounded by MAX_EDIT will not reach it.
  ''' </summary>
  Const BEME_TXT As Short = 12

  ' Konstanten für den Zugriff auf das txtEdit Array 
  Const STNR_IDX As Short = 1
  ''' <summary>
  ''' The field indexes start at 1, so index 0 is never addressed through these constants.
  ''' </summary>
  Const STYP_IDX As Short = 2
  Const STDE_IDX As Short = 3
  Const TTYP_IDX As Short = 4
  Const TSNR_IDX As Short = 5
  Const TTDE_IDX As Short = 6
  Const KART_IDX As Short = 7
  Const NAME_IDX As Short = 8
  Const VNAM_IDX As Short = 9

  Const FLD1_IDX As Short = 10
  Const FLD2_IDX As Short = 11
  Const FLD3_IDX As Short = 12
  Const KOST_IDX As Short = 13 ' Kostenstelle
  Const EDAT_IDX As Short = 14 ' Eintritt
  Const GDAT_IDX As Short = 15 ' Gültig bis
  Const PLZX_IDX As Short = 16
  Const WOHN_IDX As Short = 17
  Const STRA_IDX As Short = 18
  Const TELE_IDX As Short = 19
  Const RESV_IDX As Short = 20
  Const GESP_IDX As Short = 21 ' Sperrstatus
  Const GUVO_IDX As Short = 22
  Const GUBI_IDX As Short = 23
  Const GVAK_IDX As Short = 24 ' GUVAR)
  Const ZEBU_IDX As Short = 25
  Const STS1_IDX As Short = 26
  Const STS2_IDX As Short = 27
  Const STI1_IDX As Short = 28 ' Kopfsatz - not visible
  Const STI2_IDX As Short = 29
  Const STD1_IDX As Short = 30
  Const STD2_IDX As Short = 31
  Const STT1_IDX As Short = 32
  Const STT2_IDX As Short = 33
  Const STC1_IDX As Short = 34
  Const STC2_IDX As Short = 35
  ''' <summary>
  ''' BEME_IDX (36) is the field index of the remark, while BEME_TXT (12) is its input field number.
  ''' The two numberings are separate and must not be mixed.
  ''' </summary>
  Const BEME_IDX As Short = 36
  Const AEAM_IDX As Short = 37
  Const AEVO_IDX As Short = 38 ' Rest, keine "sicheren" Infos, wie es zu interpretieren ist.
  Const MNDT_IDX As Short = 39

  ''' <summary>
  ''' Created when the instance is constructed, before InitializeComponent runs in New, and it is
  ''' not one of the designer declared controls.
  ''' </summary>
  Private WithEvents UnloadTimer As New System.Windows.Forms.Timer

  ''' <summary>
  ''' Declared without bounds, so ar stays Nothing until it is assigned or ReDim'd. Reading it
  ''' before that fails.
  ''' </summary>
  Dim ar() As String ' auch als Zeilenarray für die Aufenthalts Darstellung
  Dim itmDx As ListViewItem ' für Diensthernbereich
  Dim itmZz As ListViewItem ' für Zutrittszonen
  Dim itmGr As ListViewItem ' für Gruppen

  ' find für Group / Zonen
  Dim f1(1) As findlvF ' für Group- u Zzone
  Dim f2 As findlvF ' für Zeit und
  Dim f3 As findlvF ' für Bereich

  ''' <summary>
  ''' Declared with upper bound 4, so it has five entries, one for each tab constant from TAB_DATA
  ''' (0) to TAB_MANDANT (4). Adding a tab constant needs this bound raised as well.
  ''' </summary>
  Dim TabStammTabVisible(4) As Boolean   ' Tabpage visible ???
  Dim xtable As String ' merkt sich welche Tabelle mit Feldausgabe arbeitet
  Dim xview As String

  Dim aTable As String ' merkt sich welche Tabelle der Anzeige unter dem Button .... steht

  Dim LastStammTyp As String ' wird zum test bei stammnummerlosten gespeichert 

  ' 091208 sollte immer gleich einem i3Xxx. sein und kann auch so abgeschnitten mit substr verwendet werden
  ' für Combobox-Select verwendet
  Dim UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser

  ' 100408
  Dim FormHelpContextID As Integer
  Dim FormMousePtr As Integer

  ' 220408 als Entwurf
  Dim StammNr As Integer
  Dim StammMandant As Integer
  ' 251008
  Dim LastTabIndex As Integer
  ' 091208
  Dim SelStammTypNr As Integer
  ' 010908 - denke eventuel doppelte Werte, aber egal
  Dim ZutrittsRechteCount As Integer
  ' 071208 Form_KeyUp(&H1B, Shift) - Value -aufgefangen für AbbOk-Test im QueryUnload (Exit - Minus Button)
  Dim Form_Keycode As Integer
  Dim txtEditIndex As Short ' dzt. Gültigkeits geprüftes Eingabefeld, mit keyup-txt check
  '051108
  Dim gueltig As Boolean
  Dim gueltigX As Boolean  ' hier direkt wegen subroutine-call
  Dim SperrStatus0 As Boolean ' zum Zeitpunkt der Anzeige (nur wenn STS1_IDX <> STS2_IDX )
  ' um nur 1x reagieren zu können. Ma kann im Combo zurück rutschen
  Dim SelectRightOk As Boolean
  Dim GueltigKeyUp As Boolean
  ' wegen activate
  Dim Activating As Boolean
  Dim Valid_Picture As Boolean
  ' 110109 bei Deactivating vermerken, um Activating dafür auszuklammern
  Dim Deactivating As Boolean ' für Form mit Busy-Activating
  ' 150109
  Dim SetToFFEnabled As Boolean
  ' 100909 für Paste Event
  Dim ExecutingPaste As Boolean
  ' 270410 für Zuo Fehler Event (nur SetFocus)
  Dim ZuoErr As Boolean
  ' 210611
  Dim StammHistoryOk As Boolean
  ' 080312
  Dim IsPtgTrsp As Boolean
  ' 110612 - für Picturebox 
  Dim picUserMouseRight As Boolean


  Dim ExtensionParticipation_OldValue As Boolean
End Class
