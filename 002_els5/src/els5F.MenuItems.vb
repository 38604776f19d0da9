' Declares the main-menu fields of the els5F form: a MenuStrip and the ToolStripMenuItem and
' ToolStripSeparator objects for its entries and dividers. The fields only hold references, and no
' item is created, labelled or placed in the menu here. Each field stays Nothing until other code
' of the class assigns it, so using one before then raises a NullReferenceException. Because the
' fields are Public, code outside the form can read them or replace the items they hold. The
' Inherits Form clause applies to the whole class, so no other partial part of els5F may name a
' different base.
Partial Class els5F
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets a Sub with a Handles clause on these fields receive their events. Assigning
    ''' a new item to a field moves those handlers to it. Setting the field to Nothing unhooks them.
    ''' </summary>
    Public WithEvents mDomCom_History As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_EvtExport_Start As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_EvtExport As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripSeparator only draws a dividing line and carries no user command, so WithEvents
    ''' on it matters only if some handler names it in a Handles clause.
    ''' </summary>
    Public WithEvents mDomCom_x2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mDomCom_ReadCards As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_ShowCards As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mExcCom_ShowCards As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_x3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mDomCom_KdsZuo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_x4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mDomCom_SetPort As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_SetNetCard As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_x5 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mDomCom_Search As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_x6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mDomCom_Alarm_Start As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_Alarm As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Field order here has no effect on the menu; the visible order of items comes only from the
    ''' order in which they are added to Items or DropDownItems.
    ''' </summary>
    Public WithEvents mDomCom As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_x7 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mJournal_x0 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mJournal_Anzeigen As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mJournal As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mJournal_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mZeitausw_x0 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mZeitausw_Anzeigen As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mZeitausw As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mZeitausw_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mLine_x0 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mLine_Start As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Start and stop are separate items, so their Enabled states are independent; nothing in these
    ''' declarations keeps one enabled while the other is disabled.
    ''' </summary>
    Public WithEvents mLine_Stop As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mLine_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mLine_Properties As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mLine As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mLine_x2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mHelp_x0 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mHelp_Contents As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mHelp_x1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mHelp_Info1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mHelp_License As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mHelp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mHelp_x2 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Declaring the ToolStripMenuItem fields does not show them. An item appears only once it is
    ''' added to this MenuStrip's Items or to a parent item's DropDownItems.
    ''' </summary>
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Public WithEvents mDomCom_PDAGate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mDomCom_PDAGate_Start As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripItem can sit in only one item collection at a time; adding it to a second Items
    ''' or DropDownItems collection removes it from the first.
    ''' </summary>
    Public WithEvents mEdit_PrintCSV As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mEdit_x7 As System.Windows.Forms.ToolStripSeparator
End Class
