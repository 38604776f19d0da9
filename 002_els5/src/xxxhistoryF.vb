' A dialog that lists history entries in the list view lvHist, either for the current stamm
' transponder (when Tag is "1") or for the current device (any other Tag). Load runs its setup
' once, centring the form, blanking the captions and setting the Esc button text. Shown then picks
' the icon and title, builds the columns and has HISTORY1 fill the list. The find form f1 is
' shared by the find handler and FormClosing, where it is unloaded.
Option Strict Off
Option Explicit On
Friend Class xxxhistoryF
   Inherits System.Windows.Forms.Form

   Private f1 As findlvF

   ''' <summary>
   ''' Records how the form is being closed: ulLoading during Load, ulUser once Shown finishes,
   ''' ulCancel from the Esc button and ulUnload from Unload().
   ''' </summary>
   Private UnloadMode As CONSTS.UnloadModeEnum = CONSTS.UnloadModeEnum.ulUser
   Public Sub Unload()
      UnloadMode = CONSTS.UnloadModeEnum.ulUnload
      Me.Close()
   End Sub
   Private FormMousePtr As Integer
   ''' <summary>
   ''' Only the codes 0 (default), 11 (wait) and 13 (app starting) map to cursors; any other value
   ''' raises error 5.
   ''' </summary>
   Private Property MousePointer() As Integer
      Get
         Return FormMousePtr
      End Get
      Set(ByVal value As Integer)

         FormMousePtr = value
         Select Case FormMousePtr
            Case 0
               Cursor = System.Windows.Forms.Cursors.Default
            Case 11
               Cursor = System.Windows.Forms.Cursors.WaitCursor
            Case 13
               Cursor = System.Windows.Forms.Cursors.AppStarting
            Case Else
               Err.Raise(5)
         End Select
      End Set
   End Property

   Private Sub cmdEsc_ClickEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
      UnloadMode = CONSTS.UnloadModeEnum.ulCancel
      Me.DialogResult = Windows.Forms.DialogResult.Cancel
   End Sub

   Private Sub xxxhistoryF_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
      ' The Or of the three Booleans is 0 only when no modifier is held, so Shift+F1 or Ctrl+F1
      ' does not open help.
      If (e.Shift Or e.Control Or e.Alt) = 0 Then
         Select Case e.KeyCode
            Case Windows.Forms.Keys.F1
               els5F.ShowHelpContextID(0)
         End Select
      End If
   End Sub

   Private Sub xxxhistoryF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

      ' The wait cursor stays on while the columns are built and the list is filled, and is reset
      ' to 0 at the end.
      MousePointer = 11
      ' Tag "1" selects the stamm transponder history; any other Tag value selects the device
      ' history branch.
      If Me.Tag = "1" Then
         Dim index As Integer = STAMM1.Select_Trsp_Icon("", False)
         Dim MapIcon As Bitmap = CType(els5F.imgSmallIcons.Images.Item(index), Bitmap)
         Me.Icon = IconOfBitmap(MapIcon)
         Me.Text = ELS5_FCT.Format2(ELS_5.LG(523), ELS_5.LG(1017)) '###### BENUTZER IM ZEITPARAMETER (HISTORY) #####
         With Me.lvHist.ColumnHeaders
            .Add(ELS_5.LG(150), 103) 'Datum
            .Add(ELS_5.LG(151), 90)
            .Add(ELS_5.LG(337), 113) 'Name
            .Add(ELS_5.LG(359), 56, HorizontalAlignment.Right) 'NR
            .Add(ELS_5.karte, 80, HorizontalAlignment.Center)
            ' The KOMGEH and MANDANTEN_VERSION flags decide whether extra columns are added, so
            ' the column count can differ between runs.
            If ELS_5.KOMGEH Then .Add(ELS_5.LG(227), 60, HorizontalAlignment.Center)
            .Add(ELS_5.LG(1006), 60)
            If ELS_5.MANDANTEN_VERSION Then .Add(ELS_5.LG(291), 45, HorizontalAlignment.Center)
         End With
         Me.lvHist.FitColumnWidth0(2, 113)
         Me.Refresh()
         ' The lookup key is the transponder type value joined directly to its serial number
         ' string.
         Call HISTORY1.Get_StammHistory_lv1(ELS_5.stamm.TransponderTyp.Value & ELS_5.stamm.TransponderSNrX, Me.lvHist)

      Else
         Me.Icon = deviceF.Icon
         Me.Text = ELS5_FCT.Format2(ELS_5.LG(720), ELS_5.LG(1017)) '###### LESER IM ZEITPARAMETER (HISTORY) #####
         With Me.lvHist.ColumnHeaders
            .Add(ELS_5.LG(150), 103) 'Datum
            .Add(ELS_5.LG(151), 90)
            .Add(ELS_5.LG(255), 113) 'Name
            .Add(ELS_5.LG(169), 56, HorizontalAlignment.Right) 'NR
            .Add(ELS_5.leser, 80, HorizontalAlignment.Center)
            If ELS_5.KOMGEH Then .Add(ELS_5.LG(227), 60, HorizontalAlignment.Center)
            If ELS_5.MANDANTEN_VERSION Then .Add(ELS_5.LG(291), 45, HorizontalAlignment.Center)
         End With
         Me.lvHist.FitColumnWidth0(2, 113)
         Me.Refresh()
         Call HISTORY1.Get_DeviceHistory_lv1(ELS_5.device.DeviceTyp.Value & ELS_5.device.DeviceSNr.Value, Me.lvHist)
      End If 'DEVICE    

      ' Load cleared lblInfo, so its Tag text only appears once the list has been filled.
      Me.lblInfo.Text = Me.lblInfo.Tag
      MousePointer = 0
      UnloadMode = CONSTS.UnloadModeEnum.ulUser
   End Sub

   Private FormLoaded As Boolean 'gibt an, ob die Formularfelder schon gefüllt sind

   Private Sub xxxhistoryF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' FormLoaded keeps the setup from running twice; Disposed resets it.
      If Not FormLoaded Then 'nur einmal ausfuehren
         FormLoaded = True

         UnloadMode = CONSTS.UnloadModeEnum.ulLoading

         Me.CenterToParent()
         Me.Text = ""
         Me.lblInfo.Text = ""

         Me.cmdEsc.Text = ELS_5.LG(10)
      End If 'NOT FORMLOADED
   End Sub

   Private Sub xxxhistoryF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

      ' The list is cleared and the find form f1 is unloaded before the form closes.
      Me.lvHist.Clear(True)

      Call ELS5_FCT.UnloadNewFindLvF(f1)

   End Sub

   Private Sub xxxhistoryF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
      FormLoaded = False
   End Sub

   Private Sub lvHist_xStartFind1(ByVal FindNext As Boolean, ByRef findlvF_loaded As Boolean) Handles lvHist.xStartFind
      TVLV_FCT.Find_lv(Me, f1, Me.lvHist, FindNext)
      ' ByRef reports back to the list view that the find form has been set up.
      findlvF_loaded = True
   End Sub

End Class
