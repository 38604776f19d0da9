' Login dialog that shows captions from lg, fills in the last user name from the stored settings
' and, on OK, connects with the entered credentials. The login succeeds only if the connection,
' the configuration load and the user's DBA check all pass. On success the name is saved, bediener
' is set and DialogResult becomes OK. Any failure disconnects and resets the cursor. The Enter and
' MouseDown handlers share xMouseDown to decide whether entering a box selects its text.
Option Strict Off
Option Explicit On

Friend Class loginF
    Inherits System.Windows.Forms.Form
    Dim FrmMousePtr As Integer
    ''' <summary>
    ''' Accepts only 0, 11 and 13, which map to the default, wait and app-starting cursors; any
    ''' other value raises error 5.
    ''' </summary>
    Private Property xMousePointer() As Integer
        Get
            Return FrmMousePtr
        End Get
        Set(ByVal value As Integer)
            FrmMousePtr = value
            Select Case FrmMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Selects the whole text unless it is already fully selected.
    ''' </summary>
    Private Sub SetSelText(ByVal t As TextBox)
        With t
            Dim xlen As Integer
            xlen = Len(.Text)
            If xlen <> .SelectionLength Then
                .SelectionStart = 0
                .SelectionLength = xlen
            End If
        End With
    End Sub


    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
    	Dim yUserName,yPassword As String
    	
    	' The name is uppercased for the connection and for bediener but saved in lowercase. Both
    	' fields are trimmed, so a blank entry only beeps and moves focus back to that box.
    	yUserName=UCase(Trim(txtUserName.Text))
    	yPassword=Trim(txtPassword.Text)
    	If yUserName="" Then 
    		Beep
    		xSetFocus(txtUserName)
    		Exit Sub
    	End If
    	If yPassword="" Then 
    		Beep
    		xSetFocus(txtPassword)
    		Exit Sub
    	End If
    	
    	' The connection name is the user name after CheckAlphaNum, or User if that is empty,
    	' followed by a suffix built from xLineNr.
    	UserConnName=CheckAlphaNum(yUserName)
    	If UserConnName="" Then UserConnName="User"
    	UserConnName=UserConnName & USINGx.using1I("LineCon#",xLineNr)
      xMousePointer=11
    	Dim  cUser_Auth1 As Boolean
    	
      ' AndAlso runs Get_ELS_Config only after a successful connect. If either call fails, or the
      ' DBA check fails, control reaches DisconnectUser below.
      If ConnectAsUser(yUserName,yPassword,0,cUser_Auth1) AndAlso Get_ELS_Config() Then
      	If Get_User_DBAauth(yUserName)=False Then
				MsgBox(USINGx.using1S(lg(196),yUserName) & vbNewLine & _
							lg(197) & Space(10),MsgBoxStyle.Exclamation) 
			Else
  		SaveSetting(AppTitle,"Settings", "LastUser", LCase(yUserName)) 
    		bediener=UCase(yUserName)
    		' Setting DialogResult closes the form when it is shown modally, and Exit Sub skips
    		' the disconnect.
    		DialogResult = System.Windows.Forms.DialogResult.OK
    	Exit Sub
			End If
      End If
    	DisconnectUser
    	xMousePointer=0
    End Sub

    Dim ax As Boolean
    Private Sub loginF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
  		' ax lets the focus move run only once per form instance; when a saved name is filled in,
  		' focus goes straight to the password.
  		If ax=False Then
  		ax=True
    	If txtUserName.Text<>"" Then xSetFocus(txtPassword)
    	End If
    End Sub


    Private Sub loginF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    	Me.Text=lg(191)
    	frmInfo.Text=""
    	lblInfo.Text=AppTitle
    	txtUsername.Text=GetSetting(AppTitle,"Settings", "LastUser", "") 
    	lblLabels(0).Text=lg(192)
    	lblLabels(1).Text=lg(193)
  			cmdOK.Text=lg(191)
    		cmdCancel.Text=lg(195)
    		
    	' bediener is cleared here so that only a successful OK sets it again.
    	bediener=""
    End Sub
''' <summary>
''' Records which box got a mouse press: 1 for the user name, 2 for the password, 0 for none.
''' </summary>
Dim xMouseDown As Integer

    Private Sub txtPassword_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword.Enter
        ' If this box was pressed with the mouse, select-all is skipped; the flag is cleared
        ' either way.
        If xMouseDown = 2 Then GoTo EventExitSub
        SetSelText(txtPassword)
EventExitSub:
        xMouseDown = 0
    End Sub

    Private Sub txtPassword_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtPassword.MouseDown
        xMouseDown = 2
    End Sub

    Private Sub txtUserName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUserName.Enter
        If xMouseDown = 1 Then GoTo EventExitSub
        SetSelText(txtUserName)
EventExitSub:
        xMouseDown = 0
    End Sub

    Private Sub txtUserName_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtUserName.MouseDown
        xMouseDown = 1
    End Sub
End Class
