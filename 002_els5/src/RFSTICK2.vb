Module RFSTICK2
    Public Const REGSET47_0 As String = "06.2E.00.01.D3.91.FF.A4.45.00.00.0A.00.21.65.6A.3C.C6.16.32.F8.56.07.00.18.1D.1C.07.05.B3.87.6B.F8.B6.17.EA.2A.00.1F.41.00.59.7F.3F.88.31.09"
    Public Const REGSET47_2 As String = "06.2E.00.01.4A.4A.FF.A4.45.00.00.06.00.21.65.6A.CA.83.16.33.3B.35.07.30.18.16.6C.43.40.91.87.6B.F8.B6.17.E9.2A.00.1F.41.00.59.7F.3F.88.31.09"
    ''' <summary>
    ''' A variable holding the same text as REGSET47_0, so it can be replaced at run time while the
    ''' constant stays fixed.
    ''' </summary>
    Public TW_REGSET47_0 As String = "06.2E.00.01.D3.91.FF.A4.45.00.00.0A.00.21.65.6A.3C.C6.16.32.F8.56.07.00.18.1D.1C.07.05.B3.87.6B.F8.B6.17.EA.2A.00.1F.41.00.59.7F.3F.88.31.09"

    ''' <summary>
    ''' Each entry is eight two-digit hex bytes separated by dots.
    ''' </summary>
    Public PATABLE8() As String _
        = {"19.33.36.3F.8C.84.CA.C0", _
           "19.33.36.3F.50.8A.85.CA", _
           "19.33.36.57.3C.8C.88.85", _
           "19.23.33.27.8F.3C.52.8C", _
           "19.23.33.26.27.8F.57.53", _
           "19.1A.1E.33.26.27.8F.57", _
           "00.6E.20.03.21.0E.1E.26", _
           "6F.00.6E.20.03.21.0E.1E"}

    Public CHANNEL2() As String _
        = {"656A", _
           "74AD", _
           "63F0", _
           "66E5", _
           "3628", _
           "3B14", _
           "4000", _
           "49D9", _
           "4EC5", _
           "53B1", _
           "589E", _
           "5D8A"}

    'Datentyp, um die aktuellen RF-Kopfdaten zu speichern

    Structure BroadcastDataType
        Public _00_DEST_TYP_SNR As String
        Public _01_SOURCE_TYP_SNR As String
        Public _02_DEVICE_TYP_SNR As String
        Public _03_CPU_ID As String
        Public _04_KEY_DEV_PUB As String
        Public _05_ROUTING_NO As Integer
        Public _06_CNT_SM_DL As Integer
        Public _07_CNT_SM_UL As Integer
        Public _08_CRYPTO As Integer
        Public _09_SIGNATURE As Integer
        Public _10_NONCE As Integer
        Public _11_RF_CHANNEL As Integer
        Public _12_SYNCWORD As Integer
        Public _13_BC_DOT_DATA As String
        ''' <summary>
        ''' Clears the header: texts become empty, numeric fields -1 and the sync word &amp;HFFFF.
        ''' The RF channel keeps its value unless ResetRFChannel is True, so a header reset can
        ''' leave the current channel in place.
        ''' </summary>
        Public Sub Initialize(ByVal ResetRFChannel As Boolean)
            _00_DEST_TYP_SNR = ""
            _01_SOURCE_TYP_SNR = ""
            _02_DEVICE_TYP_SNR = ""
            _03_CPU_ID = ""
            _04_KEY_DEV_PUB = ""
            _05_ROUTING_NO = -1
            _06_CNT_SM_DL = -1
            _07_CNT_SM_UL = -1
            _08_CRYPTO = -1
            _09_SIGNATURE = -1
            _10_NONCE = -1
            If (ResetRFChannel = True) Then
                _11_RF_CHANNEL = 0
            End If
            ' Without a type suffix &HFFFF is an Integer literal, so this stores 65535, not -1
            ' like the other numeric fields.
            _12_SYNCWORD = &HFFFF
            _13_BC_DOT_DATA = ""
        End Sub
    End Structure
End Module
