Partial Class els5F
    Inherits System.Windows.Forms.Form
#Region "Vom Windows Form Designer generierter Code "
    Public WithEvents _tbToolBar_Button26 As System.Windows.Forms.ToolStripButton
    Public WithEvents _tbToolBar_Button27 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tbToolBar As System.Windows.Forms.ToolStrip
    Public WithEvents lblTitle As System.Windows.Forms.Label
    Public WithEvents mStamm_Typen As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
    Public WithEvents mView_ListMode As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
    Public WithEvents mFile_x0 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mFile_PrnSelect As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_Print As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_Properties As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_Language As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_Login As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_x2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mFile_SelectMandant As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_InsertMandant As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_x3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mFile_ELS_Client1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_ELS_Client2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_ELS_Client3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_ELS_Client4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_x4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mFile_DbBackup As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_x5 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mFile_Exit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mFile_x6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mEdit_x0 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mEdit_EditMode_New As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_EditMode_Edit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_EditMode_Cut As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_EditMode_Copy As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_EditMode_Paste As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_EditMode_Delete As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mEdit_Connect As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_x2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mEdit_PrintForm As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_x3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mEdit_ShowCards As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_x4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mEdit_WriteData As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_ReadEvents As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_x5 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mEdit_GroupMembers As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_x6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mEdit_HheldMode As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_x8 As System.Windows.Forms.ToolStripSeparator
#End Region 
End Class
