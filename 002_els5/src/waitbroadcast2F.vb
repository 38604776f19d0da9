' Waits in a modal dialog for one broadcast packet from the RF stick, checks it and unpacks it
' into DOMCOM1.xBroadcastData. The caller sets the CPU id, device type, icon type and timeout
' properties before showing the form, because the Shown handler reads them. Shown starts the
' progress timer, blocks in Wait_BroadcastPacket2 and then sets DialogResult: OK after a valid
' packet, Cancel otherwise. Timer1_Tick counts the bar down from the same iWait budget, and Escape
' cancels the pending receive.
Imports GenTrsData.MiFare
Imports GenTrsData.ValConv


Public Class waitbroadcast2F

#Region " Form-Funktionen "

  Private FormLoaded As Boolean

  Public Sub Unload()
    Const PROC = "Unload"

    Dim s1 As String = LG(1764)
    Dim s2 As String = LG(1858)
    Dim s3 As String = LG(1859)
    Dim s4 As String = LG(1865)

    Me.pic.Image = Nothing

    Me.Close()

  End Sub

#End Region

#Region " private Variable "

  Private _BroadcastData As RFSTICK2.BroadcastDataType
  ''' <summary>
  ''' Stays "--------" until a valid packet arrives.
  ''' </summary>
  Private _AnlagenNr As String = "--------"
  Private _BroadcastDotData As String = ""
  Private _BroadcastCPUid As String = ""
  Private _BroadcastDeviceTyp As String = ""
  ''' <summary>
  ''' Replaced by the syncword the receiver reports once a packet is accepted.
  ''' </summary>
  Private _BroadcastSyncword As Int32 = 65535
  Private _BroadcastWaitTimeout As Int32 = 14000
  Private _IconDeviceTyp As String = ""

  ''' <summary>
  ''' iWait is the full wait budget in ms and iWaitX the part left, so the timer can work out a
  ''' percentage.
  ''' </summary>
  Private iWaitX As Int32
  Private iWait As Int32

#End Region

#Region " Properties "

  ''' <summary>
  ''' Read only in the Shown handler, so it must be set before the form is shown.
  ''' </summary>
  Public Property Broadcast_WaitTimeout() As Int32
    Get
      Return _BroadcastWaitTimeout
    End Get
    Set(ByVal Value As Int32)
      _BroadcastWaitTimeout = Value
    End Set
  End Property

  Public Property Icon_DeviceTyp() As String
    Get
      Return _IconDeviceTyp
    End Get
    Set(ByVal Value As String)
      _IconDeviceTyp = Value
    End Set
  End Property

  Public Property Broadcast_Syncword() As Int32
    Get
      Return _BroadcastSyncword
    End Get
    Set(ByVal Value As Int32)
      _BroadcastSyncword = Value
    End Set
  End Property

  ''' <summary>
  ''' Passed with Broadcast_DeviceTyp into Wait_BroadcastPacket2 as the receive filter.
  ''' </summary>
  Public Property Broadcast_CPUid() As String
    Get
      Return _BroadcastCPUid
    End Get
    Set(ByVal Value As String)
      _BroadcastCPUid = Value
    End Set
  End Property

  Public Property Broadcast_DeviceTyp() As String
    Get
      Return _BroadcastDeviceTyp
    End Get
    Set(ByVal Value As String)
      _BroadcastDeviceTyp = Value
    End Set
  End Property


  Public ReadOnly Property AnlagenNr() As String
    Get
      Return _AnlagenNr
    End Get
  End Property

  Public ReadOnly Property BroadcastDotData() As String
    Get
      Return _BroadcastDotData
    End Get
  End Property

#End Region

  Private Sub cmdEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsc.Click
    '-- macht "pblwaitdefaultservice" unbrauchbar
    '-- muss wahrscheinlich mit CancelReceive abgeben und USB- neu starten
    Dim i As UInt32
    RFSTICK1.stkcom2.CancelReceive(i)

    ' None does not close a modal dialog; OK or Cancel is set later by the Shown handler once the
    ' wait returns.
    Me.DialogResult = Windows.Forms.DialogResult.None

  End Sub

  Private Sub waitbroadcast2F_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    Const PROC = "waitbroadcast2F_Shown"

    If Me.Tag Is Nothing Then Me.Tag = ""
    DEVICE2.SetDevicePicture(pic, _IconDeviceTyp)

    Select Case CType(Me.Tag, String)
      Case "WAITRESET" : Me.lblInfo.Text = LG(1756) & " ..."
      Case "TIMEOUT" : Me.lblInfo.Text = LG(1757)
      Case Else : Me.lblInfo.Text = LG(1758) & " ..." & vbNewLine & LG(1759)
    End Select
    DECLARES.SetForegroundWindow(Me.Handle.ToInt32())
    ELS5_FCT.DoEvents(False)

    RFSTICK1.Set_DefaultService5e("58", "FFFFFFFF")

    ' The timeout gets a 1200 ms margin with a floor of 2000; the default 14000 gives 15200.
    iWait = _BroadcastWaitTimeout + 1200
    If iWait < 2000 Then iWait = 2000
    iWaitX = iWait
    Timer1.Interval = 100 : Timer1.Start()

    Try
      Dim BData() As Byte
      Dim BDotData As String
      Dim BDataLength As Integer
      Dim iExpectedLen As Integer
      Dim bSyncword As Int32
      Dim BCmd As Byte
      Dim bDataError As Boolean
      Dim bUPGLENexadoError As Boolean
      Dim bSyncwordError As Boolean
      Dim bUPGLENexado As Boolean

      BData = RFSTICK1.Wait_BroadcastPacket2(iWait, _BroadcastCPUid, _BroadcastDeviceTyp, _
                        bDataError, bUPGLENexadoError, bSyncwordError, bSyncword, BCmd)

      Timer1.Enabled = False : pb1.Value = 0

      ' A Nothing or single-byte result skips all parsing and ends at EXIT_SUB with Cancel.
      If Not (BData Is Nothing) Then
        BDataLength = BData.Length
        If BDataLength <> 1 Then
          'convert ByteArray to DotData for saving (nach 'Timer1.Enabled = False' sonst wird vom Timer überschrieben)
          BDotData = MIFARE1.ByteArrayToHexAscii(BData, False)

          ' BDotData (no flag) is used for slicing by offset, while this True form is the one
          ' shown in the debug view, put in error messages and stored.
          _BroadcastDotData = MIFARE1.ByteArrayToHexAscii(BData, True)
          ELS_5.DisplayDebug(_BroadcastDotData, True)
          If bDataError Then
            ELS5_FCT.MsgBox1("Fehlerhafte Broadcastdaten (PacketDataError) empfangen: " & _BroadcastDotData, MsgBoxStyle.Exclamation, "")
            GoTo EXIT_SUB

          Else
            ' A 117-byte packet carries one extra trailing byte; the flag is recorded and the
            ' length is counted without it.
            If BDataLength = 117 Then
              bUPGLENexado = True
              BDataLength = 116
            End If
            ' Keeps bytes 0-9 and 39-99 (plus byte 100 when flagged), dropping bytes 10-38;
            ' 10+5+12+32+12 = 71 bytes, or 72. The command byte is taken from byte 37 before that
            ' range is removed.
            If bSyncwordError AndAlso BDataLength = 116 Then
              'combine 2x56-new to 2x56 (but with UPGLENexado [Byte3])
              BCmd = ELS5_FCT.valHexStrB(Mid(BDotData, 75, 2))
              '0000 _TYP_SNR_SRC._TYP_SNR_DST._APPLI_ID
              Dim BDotData2 As String = Mid(BDotData, 1, 20) & Mid(BDotData, 79, 10)
              BDotData2 += Mid(BDotData, 89, 24) & Mid(BDotData, 113, 64)
              BDotData2 += Mid(BDotData, 177, 24)
              '0080 [_11_RF_CHANNEL]
              If bUPGLENexado Then
                BDotData2 += Mid(BDotData, 201, 2)
              End If
              ' Two hex characters per byte, so a 144-character string gives 72, which the next
              ' check folds to 71 with the flag set.
              BDataLength = BDotData2.Length \ 2
              BDotData = BDotData2
            End If
            If BDataLength = 72 Then
              bUPGLENexado = True
              BDataLength = 71
            End If

            'Broadcastpacketgroesse festgelegt als BroadcastDataType: "CONFIG_5E.INC"
            iExpectedLen = 71
            If BDataLength <> iExpectedLen Then
              ELS5_FCT.MsgBox1("Fehlerhafte Broadcastdaten (LengthError) empfangen: " & _BroadcastDotData, MsgBoxStyle.Exclamation, "")
              GoTo EXIT_SUB

            Else
              ' Only command 0x61 is accepted, even when the length is correct.
              If BCmd <> &H61 Then
                ELS5_FCT.MsgBox1(USINGX.using1S("Fehlerhafte Broadcastdaten (CommandError) empfangen: " & _
                        "Exp.: 0x61 - Got: 0x#", ELS5_FCT.hex0(BCmd, 2)), MsgBoxStyle.Exclamation, "")
                GoTo EXIT_SUB

              Else
                _AnlagenNr = "FFFFFFFF"
                ' Unless the first ten hex characters equal "01FFFFFFFF", the number is the 8
                ' characters after the first byte, e.g. "01123456789A..." gives "12345678".
                If Mid(BDotData, 1, 10) <> "01FFFFFFFF" Then
                  _AnlagenNr = Mid(BDotData, 3, 8)
                End If

                ' The slices cover exactly 142 characters (5+5+5+12+32+1+4+4+1+1+1 = 71 bytes);
                ' the RF channel at characters 143-144 is read only when the extra byte was
                ' flagged.
                With DOMCOM1.xBroadcastData
                  ._00_DEST_TYP_SNR = Mid(BDotData, 1, 10)
                  ._01_SOURCE_TYP_SNR = Mid(BDotData, 11, 10)
                  ._02_DEVICE_TYP_SNR = Mid(BDotData, 21, 10)
                  ._03_CPU_ID = Mid(BDotData, 31, 24)
                  ._04_KEY_DEV_PUB = Mid(BDotData, 55, 64)
                  ._05_ROUTING_NO = ELS5_FCT.valHexStrI(Mid(BDotData, 119, 2))
                  ' The two counters are 4 bytes each and are decoded by MIFARE1.valH8ILoHi.
                  ._06_CNT_SM_DL = MIFARE1.valH8ILoHi(Mid(BDotData, 121, 8))
                  ._07_CNT_SM_UL = MIFARE1.valH8ILoHi(Mid(BDotData, 129, 8))
                  ._08_CRYPTO = ELS5_FCT.valHexStrI(Mid(BDotData, 137, 2))
                  ._09_SIGNATURE = ELS5_FCT.valHexStrI(Mid(BDotData, 139, 2))
                  ._10_NONCE = ELS5_FCT.valHexStrI(Mid(BDotData, 141, 2))
                  _BroadcastSyncword = bSyncword
                  If bUPGLENexado Then
                    ._11_RF_CHANNEL = ELS5_FCT.valHexStrI(Mid(BDotData, 143, 2))
                  Else
                    ._11_RF_CHANNEL = 0
                  End If
                  ._12_SYNCWORD = _BroadcastSyncword
                  ._13_BC_DOT_DATA = _BroadcastDotData
                End With
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Exit Sub  '-- SUCCESS 
              End If
            End If
          End If
        End If
      End If

    Catch ex As Exception
      ELS5_FCT.MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")

    End Try

EXIT_SUB:
    ' Reached by each rejected packet, an empty or single-byte result, and any exception.
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
  End Sub

  Private Sub waitbroadcast2F_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Const PROC = "waitbroadcast2F_Load"

    ELS5_FCT.LoadFormSettings(Me)

    ' FormLoaded is cleared on Dispose, so this setup runs once per form instance.
    If Not Me.FormLoaded Then
      Me.FormLoaded = True

      Me.Text = LG(1601) & " ..."
      Me.frm1.Text = ""
      Me.lblInfo.Text = ""
      Me.pb1.Value = 100
      Me.cmdEsc.Top = 30
    End If

  End Sub

  Private Sub waitbroadcast2F_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    ELS5_FCT.SaveFormSettings(Me)

  End Sub

  Private Sub waitbroadcast2F_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

    FormLoaded = False

  End Sub

  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

    '--- Timer1: Progressbar display
    Static co As Int32

    iWaitX -= 100
    ' Percentage of time left, e.g. after the first tick with iWait 15200: 15100*100\15200 = 99.
    Dim proz As Int32 = (iWaitX * 100) \ iWait

    If proz <> co Then
      co = proz
      If co >= 0 And co <= 100 Then
        ' Only multiples of 5 are written, so the bar moves in steps of 5 percent.
        If co Mod 5 = 0 Then
          pb1.Value = co
        End If
      End If
    End If

    ' Stops itself at 0 percent; after a receive, Shown has already disabled it.
    If co <= 0 Then Timer1.Enabled = False

  End Sub

End Class
