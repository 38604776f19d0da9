Partial Friend Class deviceF
    Inherits System.Windows.Forms.Form
#Region "Vom Windows Form-Designer generierter Code "
    Public WithEvents _txtEdit_3 As cyvilor.ctrl_txt
    Public WithEvents _txtEdit_4 As cyvilor.ctrl_txt
    Public WithEvents _txtEdit_5 As cyvilor.ctrl_txt
    Public WithEvents _txtEdit_6 As cyvilor.ctrl_txt
    Public WithEvents _txtEdit_7 As cyvilor.ctrl_txt
    Public WithEvents _txtEdit_8 As cyvilor.ctrl_txt
    Public WithEvents _txtEdit_9 As cyvilor.ctrl_txt
    Public WithEvents cbAK As cyvilor.ctrl_cb
    Public WithEvents cbALen As cyvilor.ctrl_cb
    Public WithEvents cbFTagKalender As cyvilor.ctrl_cb
    Public WithEvents cbGoTime As cyvilor.ctrl_cb
    Public WithEvents cbHandheld As cyvilor.ctrl_cb
    Public WithEvents cbILen As cyvilor.ctrl_cb
    Public WithEvents cbIPDevice As cyvilor.ctrl_cb
    Public WithEvents cbKomGeh As cyvilor.ctrl_cb
    Public WithEvents cbMandant As cyvilor.ctrl_cb
    Public WithEvents cbOutOfField As cyvilor.ctrl_cb
    Public WithEvents cbSPSConfig As cyvilor.ctrl_cb
    Public WithEvents chkEventGroup As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
    Public WithEvents chkOnlineCardread As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
    Public WithEvents chkRS232IPConfig As System.Windows.Forms.CheckBox
    Public WithEvents chkShortDistance As System.Windows.Forms.CheckBox
    Public WithEvents cmdConfigIPDevice As System.Windows.Forms.Button
    Public WithEvents cmdConfigSPS As System.Windows.Forms.Button
    Public WithEvents cmdConfigTTyp2 As System.Windows.Forms.Button
    Public WithEvents cmdConfZMLE As System.Windows.Forms.Button
    Public WithEvents cmdEsc As System.Windows.Forms.Button
    Public WithEvents cmdGetCard As System.Windows.Forms.Button
    Public WithEvents cmdGetDateTime As System.Windows.Forms.Button
    Public WithEvents cmdGetDevices As System.Windows.Forms.Button
    Public WithEvents cmdGetVersion As System.Windows.Forms.Button
    Public WithEvents cmdLoadSPS As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdOpenDoor As System.Windows.Forms.Button
    Public WithEvents cmdSetDateTime As System.Windows.Forms.Button
    Public WithEvents cmdSetHhNull As System.Windows.Forms.Button
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents lblChanged As System.Windows.Forms.Label
    Public WithEvents lblEdit As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lblLastChanged As System.Windows.Forms.Label
    Public WithEvents lblOnlineCardread As System.Windows.Forms.Label
    Public WithEvents lblSPS As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    Public WithEvents lstDevice As cyvilor.ctrl_lst
    Public WithEvents lstSpEreig As System.Windows.Forms.CheckedListBox
    Public WithEvents pic As System.Windows.Forms.PictureBox
    Public WithEvents TabX As System.Windows.Forms.TabControl
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents Timer2 As System.Windows.Forms.Timer
#End Region
End Class
