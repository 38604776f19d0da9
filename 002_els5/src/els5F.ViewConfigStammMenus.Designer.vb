Partial Class els5F
	Inherits System.Windows.Forms.Form
#Region "Vom Windows Form Designer generierter Code"
	''' <summary>
	''' Because these fields are declared WithEvents, a method whose Handles clause names one is
	''' attached when the field is assigned and detached when it is reassigned. Renaming a field
	''' breaks those Handles clauses at compile time.
	''' </summary>
	Public WithEvents mView_x0 As System.Windows.Forms.ToolStripSeparator

	''' <summary>
	''' The four list-mode entries are separate fields, not an array. Adding a fifth needs its
	''' own declaration, and its own handler or an entry in a shared Handles list.
	''' </summary>
	Public WithEvents _mView_ListMode_0 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mView_ListMode_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mView_ListMode_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mView_ListMode_3 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mView_x1 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mView_lv2Visible As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mView_lv2Maximized As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mView_x2 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mView_Refresh As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mView As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mView_x3 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mConfig_x0 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mConfig_Timezone As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_Line As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_Hheld As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_Area As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_Device As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_Device_AS As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_Device_X1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_Device_X0 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_Group As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_User As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_Holiday As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_Summertime As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_x2 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mConfig_Upgrade As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mConfig_x3 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mStamm_x0 As System.Windows.Forms.ToolStripSeparator
	''' <summary>
	''' The five type entries, numbered 0 to 4, are separate fields in the same way as the
	''' list-mode entries.
	''' </summary>
	Public WithEvents _mStamm_Typen_0 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mStamm_Typen_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mStamm_Typen_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mStamm_Typen_3 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mStamm_Typen_4 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mStamm_x1 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mStamm_Search As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mStamm_x2 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mStamm_KomGeh_Start As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mStamm_KomGeh As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mStamm_Aufenthalt_Start As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mStamm_Aufenthalt As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mStamm_TempRechte_Start As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mStamm_TempRechte As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mStamm As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mStamm_x3 As System.Windows.Forms.ToolStripSeparator
	''' <summary>
	''' Friend, unlike the Public fields around it, limits access to this entry and the next
	''' separator to code in the same assembly.
	''' </summary>
	Friend WithEvents mStamm_Blacklist As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mStamm_x4 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mDomCom_x0 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mDomCom_WriteData As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mDomCom_Handheld As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mDomCom_x1 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mDomCom_ReadEvents As System.Windows.Forms.ToolStripMenuItem
#End Region 
End Class
