' Declares the state of a device form: its designer-managed controls, two separate sets of numeric
' index constants, and a block of fields holding form state and per-device-type flags. No methods
' are declared here, so every field keeps its language default (Nothing, zero or False) until
' other code in the partial class assigns it. The WithEvents controls can be wired to handlers
' through Handles clauses, while the plain label fields and the public tool tip and file dialog
' cannot.
Imports cyvilor

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Public rather than Friend, so these two components are reachable wherever the form instance
    ''' is, within the assembly limit set by the Friend class.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public cDlg1Open As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' The four line labels are plain Private fields, not WithEvents, so handlers can only be
    ''' attached to them with AddHandler.
    ''' </summary>
    Private _Line1_0 As System.Windows.Forms.Label
    Private _Line1_1 As System.Windows.Forms.Label
    Private _Line2_0 As System.Windows.Forms.Label
    Private _Line2_1 As System.Windows.Forms.Label
    ''' <summary>
    ''' Declared WithEvents, so assigning a different instance detaches Handles-declared handlers
    ''' from the old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents cmsZuo As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmdTrsProg As System.Windows.Forms.Button
    Friend WithEvents chkLPMode As System.Windows.Forms.CheckBox
    Friend WithEvents cmdRFIO As System.Windows.Forms.Button
    Friend WithEvents picGU As System.Windows.Forms.PictureBox
    Friend WithEvents picSF As System.Windows.Forms.PictureBox
    Friend WithEvents lblRFOnlineCards As System.Windows.Forms.Label
    Friend WithEvents imgLargeIcons As System.Windows.Forms.ImageList
    Friend WithEvents cmdRFIO2 As System.Windows.Forms.Button
    Friend WithEvents lblMasterCard As System.Windows.Forms.Label
    Friend WithEvents CB_BuzzerOn As System.Windows.Forms.CheckBox
#End Region

#Region "Preprocessing"
    '--- Images

    Private RFIOImage As Image    '@v5.6.1_12

    ''' <summary>
    ''' The value of this key is the same text as the name of the DisplayIPSettings Boolean field
    ''' below.
    ''' </summary>
    Private Const Display_IPSettings As String = "DisplayIPSettings"
    Private Const Butler_ShortDistance As String = "ButlerShortDistance"

#End Region

#Region "Constants"
    ''' <summary>
    ''' The two texts differ only in the bracketed suffix: a plus sign versus a double dash.
    ''' </summary>
    Private Const LSE_Deister_Enabled As String = "Deister(+)"
    Private Const LSE_Deister_Disabled As String = "Deister(--)"

    ''' <summary>
    ''' Equals 36, one more than AEVO_IDX at 35, the last of the contiguous IDX constants that start
    ''' at 1.
    ''' </summary>
    Private Const MAX_VIEW_FIELDS As Integer = 36
    ''' <summary>
    ''' MAX_EDIT is 14, the value of FKPG_TXT, so text indices 0 through 14 form one contiguous
    ''' block, and IP_M_TXT and IP_G_TXT at 15 and 16 lie above it.
    ''' </summary>
    Private Const MAX_EDIT As Integer = 14

    ''' <summary>
    ''' Shares the value 2 with DXXX_TXT, but sits in its own label numbering.
    ''' </summary>
    Private Const DXXX_LBL As Short = 2

    ''' <summary>
    ''' Text indices are Short and start at 0, while the IDX constants below are Integer and start
    ''' at 1. For example, DXNR_TXT is 0 but DXNR_IDX is 1, so the two sets are not interchangeable.
    ''' </summary>
    Private Const DXNR_TXT As Short = 0
    Private Const DESC_TXT As Short = 1
    Private Const DXXX_TXT As Short = 2
    Private Const MTRA_TXT As Short = 3
    Private Const DATE_TXT As Short = 4
    Private Const IP_A_TXT As Short = 5
    Private Const IP_P_TXT As Short = 6
    Private Const LENR_TXT As Short = 7
    Private Const Z1XX_TXT As Short = 8
    Private Const Z2XX_TXT As Short = 9
    Private Const Z3XX_TXT As Short = 10
    Private Const Z4XX_TXT As Short = 11
    Private Const ZZNR_TXT As Short = 12
    Private Const KPNR_TXT As Short = 13
    Private Const FKPG_TXT As Short = 14

    Private Const IP_M_TXT As Short = 15
    Private Const IP_G_TXT As Short = 16

    ''' <summary>
    ''' Numbered 1 to 35 in steps of one with no gaps or repeats, so inserting a constant in the
    ''' middle shifts every later value.
    ''' </summary>
    Private Const DXNR_IDX As Integer = 1
    Private Const DTYP_IDX As Integer = 2
    Private Const TYDE_IDX As Integer = 3
    Private Const DSNR_IDX As Integer = 4
    Private Const LENR_IDX As Integer = 5
    Private Const IP_A_IDX As Integer = 6
    Private Const IP_P_IDX As Integer = 7
    Private Const DESC_IDX As Integer = 8
    Private Const LINE_IDX As Integer = 9
    Private Const MTRA_IDX As Integer = 10
    Private Const FTKL_IDX As Integer = 11
    Private Const DXS0_IDX As Integer = 12
    Private Const DXS1_IDX As Integer = 13
    Private Const DXS2_IDX As Integer = 14
    Private Const DXS3_IDX As Integer = 15
    Private Const DXS4_IDX As Integer = 16
    Private Const DXI1_IDX As Integer = 17
    Private Const DXI2_IDX As Integer = 18
    Private Const DXI3_IDX As Integer = 19
    Private Const DXI4_IDX As Integer = 20
    Private Const DXD1_IDX As Integer = 21
    Private Const DXD2_IDX As Integer = 22
    Private Const DXT1_IDX As Integer = 23
    Private Const DXT2_IDX As Integer = 24
    Private Const DXC1_IDX As Integer = 25
    Private Const DXC2_IDX As Integer = 26
    Private Const DXC3_IDX As Integer = 27
    Private Const DXC4_IDX As Integer = 28
    Private Const STAT_IDX As Integer = 29
    Private Const ZE_B_IDX As Integer = 30
    Private Const Z_BD_IDX As Integer = 31
    Private Const SP_L_IDX As Integer = 32
    Private Const SP_E_IDX As Integer = 33
    Private Const AEAM_IDX As Integer = 34
    Private Const AEVO_IDX As Integer = 35

    '---
    Private Const MNDT_IDX As Integer = 36
    '*** Constants
#End Region

#Region "Class Data"
    '--- internal
    Private ar() As String
    ''' <summary>
    ''' Arrays declared without bounds stay Nothing until ReDim or assignment. HhDevCnt is a
    ''' separate Integer and is not derived from the array length.
    ''' </summary>
    Private hhDev() As Integer
    Private IPF As IP_FCT
    Private ZuoDev As CONSTS.ZuoDeviceType
    Private deviceX As CONSTS.DeviceXType
    Private xtable As String
    Private xview As String

    Private _DeviceTyp As String
    Private _DeviceTyp2 As String
    Private _DeviceSNr As String
    ''' <summary>
    ''' A VB6 compatibility string with a fixed length of one character, so assigned text is cut or
    ''' padded to that length.
    ''' </summary>
    Private menuSEL As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(1)
    Private HhDevCnt As Integer
    Private DeviceMandant As Integer
    Private SPS_ConfigNr As Integer
    Private LastTabIndex As Integer
    Private Form_Keycode As Integer
    Private FrmMousePtr As Integer
    Private FormHelpContextID As Integer
    ''' <summary>
    ''' Starts at the zero value of CONSTS.UnloadModeEnum until it is assigned.
    ''' </summary>
    Private UnloadMode As CONSTS.UnloadModeEnum

    ''' <summary>
    ''' Every Boolean in this block starts False, so each flag reads as off until code sets it.
    ''' </summary>
    Private EnableDoorButton As Boolean
    Private Activating As Boolean
    Private Deactivating As Boolean
    Private CancelRequest As Boolean
    Private SelectOnly As Boolean
    Private ActiveOnLoad As Boolean
    Private DisplayIPSettings As Boolean
    Private DeviceKomGeh As Boolean
    Private EditSerialNrEnabled As Boolean
    Private DeviceHistoryOk As Boolean
    Private MandantChangedCB As Boolean
    Private ZuoDeviceCBEnabled As Boolean
    Private OutOfFieldWarnDone As Boolean
    Private GetCardVisible As Boolean
    '@2.6.10
    '--- product/devicetype guards
    Private IsMfsDevice As Boolean
    ''' <summary>
    ''' These are separate flags for each device variant. Nothing in their declaration ties them
    ''' together, so more than one can be True at once unless the code that assigns them prevents
    ''' it.
    ''' </summary>
    Private IsV10Device As Boolean
    Private IsOemDevice As Boolean
    Private IsButDevice As Boolean
    Private IsButlerReader As Boolean
    Private IsTyp04Hheld As Boolean            '@4.3.0
    Private IsTyp06Hheld As Boolean            '@4.3.0
    Private IsTyp08Hheld As Boolean            '@5.6.1
    '@2.6.10


    Private OemReadTrsMsgDone As Boolean

    '--- butler/short distance
    Private ButShortDistance As Boolean     '@1.1.2/i=63
    ''' <summary>
    ''' Independent of ButShortDistance even though the names pair them. Both default to False.
    ''' </summary>
    Private ButShortDistanceOk As Boolean
    Private IsPtgDevice As Boolean

    '--- product/devicetype guards
    Private IsAcmReader As Boolean          '@5.7.0
    Private IsAcmDevice As Boolean          '@4.3.0
    Private IsAcm1Device As Boolean         '@2.8.2
    Private IsAcm2Device As Boolean         '@2.8.2
    Private IsAcm3Device As Boolean         '@2.8.2
    Private IsAcm3CDevice As Boolean        '@2.9.0
    Private IsAcm3EDevice As Boolean        '@2.9.0
    Private IsAcm3FDevice As Boolean        '@4.0.13

    Private IsProDevice As Boolean          '@2.7.2 = Pro10, Pro20 (O/L)
    Private IsProOnline As Boolean          '@2.7.2 = Pro10, Pro20 (O/L)
    Private IsProMFOnline As Boolean        '@4.1.4 = Pr3F
    Private IsAcmMFOnline As Boolean        '@5.0.0_11 = Ac5F

    Private IsProBSDevice As Boolean        '@4.3.0
    Private IsBslDevice As Boolean          '@4.3.0
    Private IsBslOnline As Boolean          '@4.3.0

    Private IsVirtualDevice As Boolean      ' virtual device
    Private IsAcmMFDevice As Boolean        '@4.2.3
    Private IsAcmMFReader As Boolean        '@4.3.0
    Private IsXxxMFDevice As Boolean        '@4.2.3
    Private IsELSPro47 As Boolean           '@4.8.0

    ''' <summary>
    ''' Like the other Is flags, this one reads False until assigned.
    ''' </summary>
    Private IsAcmRFNM As Boolean            '@5.6.1_13

#End Region

End Class
