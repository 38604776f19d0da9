Partial Class userF
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents lb0 As System.Windows.Forms.Label
    Public WithEvents lb1 As System.Windows.Forms.Label
    Public WithEvents lb2 As System.Windows.Forms.Label
    Public WithEvents lb3 As System.Windows.Forms.Label
    Public WithEvents lb4 As System.Windows.Forms.Label
    Public WithEvents lb5 As System.Windows.Forms.Label
    Public WithEvents lb6 As System.Windows.Forms.Label
    Public WithEvents lb7 As System.Windows.Forms.Label
    Public WithEvents lb8 As System.Windows.Forms.Label
    Public WithEvents lb9 As System.Windows.Forms.Label
	Public WithEvents imgButtonIcons As System.Windows.Forms.ImageList

    Public WithEvents tsb0_Button1 As System.Windows.Forms.ToolStripButton
	Public WithEvents tsb0_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsb0_Button2 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb0_Button3 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb0_Button4 As System.Windows.Forms.ToolStripButton
    Public WithEvents tb0 As System.Windows.Forms.ToolStrip
    Public WithEvents tsb1_Button1 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb1_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsb1_Button2 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb1_Button3 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb1_Button4 As System.Windows.Forms.ToolStripButton
    Public WithEvents tb1 As System.Windows.Forms.ToolStrip
    Public WithEvents tsb2_Button1 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb2_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsb2_Button2 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb2_Button3 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb2_Button4 As System.Windows.Forms.ToolStripButton
    Public WithEvents tb2 As System.Windows.Forms.ToolStrip
    Public WithEvents tsb3_Button1 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb3_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsb3_Button2 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb3_Button3 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb3_Button4 As System.Windows.Forms.ToolStripButton
    Public WithEvents tb3 As System.Windows.Forms.ToolStrip
    Public WithEvents tsb4_Button1 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb4_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsb4_Button2 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb4_Button3 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb4_Button4 As System.Windows.Forms.ToolStripButton
    Public WithEvents tb4 As System.Windows.Forms.ToolStrip
    Public WithEvents tsb5_Button1 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb5_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsb5_Button2 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb5_Button3 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb5_Button4 As System.Windows.Forms.ToolStripButton
    Public WithEvents tb5 As System.Windows.Forms.ToolStrip
    Public WithEvents tsb6_Button1 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb6_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tsb6_Button2 As System.Windows.Forms.ToolStripButton
    Public WithEvents tsb6_Button3 As System.Windows.Forms.ToolStripButton
#End Region
End Class
