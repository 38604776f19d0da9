' Declares the buffers, interface settings and fixed-layout record structures for this part of
' domcom, and turns reply bytes in recvbuf into return strings. Build_PRO_ReturnData picks a
' decoding per command letter: raw characters through Build_PRO_ReturnString, the Build_DateTime
' or Build_Version helpers, or a hex dump. RaiseError reports failures as COM-style errors. The
' constructor creates the AES128 helper, and Terminate_Class releases it along with the COM and
' TCP objects. Option Compare Text makes every string comparison here case-insensitive, so the
' command letters also match in lower case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports sylevio.xsock
Imports skwcomm4.xcomm

Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class domcom
    Inherits Object


    Private eventbuf(255) As String

    ''' <summary>
    ''' The 256 slots map onto status codes, as the existing note says.
    ''' </summary>
    Private pstatbuf(255) As Byte '  256 Byte Status-Speicher für den Programmer
    ' (stellt die Stauts 40h bis FFh dar)

    Private sendbuf(511) As Byte  ' einfacher Sendpuffer
    Private sendbufX(511) As Byte ' gefilterter Sendpuffer

    Private recvbuf(255) As Byte  ' einfacher Empfangspuffer
    Private recvbufX(255) As Byte ' gefilterter Empfangspuffer

    ''' <summary>
    ''' An upper bound of 256 gives 257 elements, one more than the other 256-byte buffers.
    ''' </summary>
    Private Eprom_dBuf(256) As Byte

    Private OEMComSettings As String = ""

    '// aktuelle Einstellungen der Schnittstellen
    Private BUTComSettings As String = ""
    Private KDSComSettings As String = ""
    Private PTGComSettings As String = ""
    Private ACMComSettings As String = ""
    Private THKComSettings As String = ""
    Private PROComSettings As String = ""

    ''' <summary>
    ''' The VB6 fixed-length string always holds exactly 4 characters, padding or cutting whatever
    ''' is assigned.
    ''' </summary>
    Private PTGCustomData4 As New VB6.FixedLengthString(4)

    Public Delegate Sub BI_BeforeSendDataEventHandler(ByVal SendData As String)
    Public Delegate Sub BI_ReceivedDataEventHandler(ByVal ReceivedData As String)

    ''' <summary>
    ''' Takes the first character from recvbuf(TYP_ISDN_TA) and the rest from recvbuf(12) onward,
    ''' giving DataLen characters. For example, DataLen 3 reads TYP_ISDN_TA, 12 and 13. A DataLen
    ''' below 2 yields the single first character.
    ''' </summary>
    Private Function Build_PRO_ReturnString(ByVal DataLen As Integer) As String

        Dim i As Integer
        Build_PRO_ReturnString = Chr(recvbuf(TYP_ISDN_TA))

        For i = 2 To DataLen

            Build_PRO_ReturnString = Build_PRO_ReturnString & Chr(recvbuf(10 + i))

        Next i

    End Function

    Private Function Build_PRO_ReturnData(ByVal cmd As String, ByVal dataLen As Integer) As String

        Dim ret As String
        Dim s As String = ""
        Dim X As Integer

        ' A zero length means no payload. Only "R" still returns something: the hex0 forms of
        ' recvbuf(2) through recvbuf(6), which is five bytes.
        If dataLen = 0 Then

            If cmd = "R" Then
                s = hex0(recvbuf(2), 2)
                For X = 3 To 6
                    s = s & hex0(recvbuf(X), 2)
                Next X
                ret = s
            Else
                ret = ""
            End If

        ElseIf _TestModeRandomCmd Then

            s = hex0(recvbuf(TYP_ISDN_TA), 2)
            For X = 2 To dataLen
                s = s & hex0(recvbuf(10 + X), 2)
            Next X
            ret = s

        Else

            Select Case cmd
                Case "E" ' Get Date and Time
                    s = Build_DateTime(recvbuf)

                Case "I" ' Get Identification
                    s = Build_PRO_ReturnString(dataLen)

                Case "Q" ' Get Version
                    s = Build_Version(recvbuf)

                Case "T" ' Get One Line Program Data
                    s = Build_PRO_ReturnString(dataLen)

                ' With Option Compare Text, Chr(&HCB) is matched as a one-character string.
                Case Chr(&HCB) '203   ' Do 256-Byte EEPROM-Data Read
                    s = Build_PRO_ReturnString(dataLen)

                Case Else

                    ' Same byte order as Build_PRO_ReturnString, but each byte goes through hex0
                    ' with width 2 instead of Chr.
                    s = hex0(recvbuf(TYP_ISDN_TA), 2)
                    For X = 2 To dataLen
                        s = s & hex0(recvbuf(10 + X), 2)
                    Next X
            End Select

            ret = s

        End If

        Build_PRO_ReturnData = ret

    End Function

    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)> _
    Private Sub RaiseError(ByVal eNumber As Integer, ByVal eDesc As String)
        '------------------------------------------
        ' The DalbeVio.DLL error base value
        ' (-2147221504) defines the number set where all errors
        ' belong to.
        ' The class-specific error number is added to this base value.
        ' This class now fires errors 4001 through 4999.
        '------------------------------------------
        Dim lErrBase As Integer

        ' -2147221504 is the value of vbObjectError. For example, eNumber 4001 becomes
        ' -2147217503, and the plain number is passed as the error source.
        lErrBase = -2147221504 + eNumber
        Err.Raise(lErrBase, CStr(eNumber), eDesc)
    End Sub


    Private Structure IntervalType
        Dim intv() As VonBisType
        ''' <summary>
        ''' Structure fields cannot have initializers, so the array must be sized by this call.
        ''' ReDim intv(3) gives four entries, 0 to 3.
        ''' </summary>
        Friend Sub Initialize_intv3()

            ReDim intv(3)
        End Sub
    End Structure
    Public Sub New()
        MyBase.New()

        Initialize_Class()

    End Sub


    Private Sub Initialize_Class()

        ' Creates the helper only when AES is Nothing, so an instance that is already set is kept.
        If AES Is Nothing Then AES = New AES128

    End Sub

    ''' <summary>
    ''' Setting these to Nothing drops this class's references; it does not close them explicitly.
    ''' </summary>
    Private Sub Terminate_Class()

        ComObject = Nothing

        TcpObject = Nothing

        AES = Nothing

    End Sub

    Private Structure xZzoneType
        Dim zznr As Byte
        Dim xtag() As IntervalType
        Dim ftag() As IntervalType

        ''' <summary>
        ''' Gives xtag eight entries (0 to 7); Initialize_ftag4 gives ftag five entries. Both must
        ''' be called before the arrays are used.
        ''' </summary>
        Friend Sub Initialize_xtag7()
            ReDim xtag(7)
        End Sub

        Friend Sub Initialize_ftag4()
            ReDim ftag(4)
        End Sub
    End Structure
    Private Structure xDescType
        Dim xTyp As Byte
        Dim x1 As Byte
        Dim xSNr As Integer
        Private Text1_20 As String
        ''' <summary>
        ''' Each text property has a fixed width. The getter lazily supplies 20 spaces, and the
        ''' setter pads with spaces and then cuts to 20, so "ABC" is stored as "ABC" followed by 17
        ''' spaces.
        ''' </summary>
        Friend Property Text1() As String
            Get
                If Text1_20 Is Nothing Then
                    Text1_20 = Space(20)
                End If
                Text1 = Text1_20
            End Get
            Set(ByVal Value As String)
                Text1_20 = Left(Value & New String(CChar(" "), 20), 20)
            End Set
        End Property

        Private Text2_20 As String
        Friend Property Text2() As String
            Get
                If Text2_20 Is Nothing Then
                    Text2_20 = Space(20)
                End If
                Text2 = Text2_20
            End Get
            Set(ByVal Value As String)
                Text2_20 = Left(Value & New String(CChar(" "), 20), 20)
            End Set
        End Property

        Private xdata_20 As String
        Friend Property xdata1() As String
            Get
                If xdata_20 Is Nothing Then
                    xdata_20 = Space(20)
                End If
                xdata1 = xdata_20
            End Get
            Set(ByVal Value As String)
                xdata_20 = Left(Value & New String(CChar(" "), 20), 20)
            End Set
        End Property

        Private xdata_10 As String
        ''' <summary>
        ''' Unlike the other properties, this one pads with Chr(255) to 10 characters, both for an
        ''' unset value and when assigning.
        ''' </summary>
        Friend Property xdata2() As String
            Get
                If xdata_10 Is Nothing Then
                    xdata_10 = New String(Chr(255), 10)
                End If
                xdata2 = xdata_10
            End Get
            Set(ByVal Value As String)
                xdata_10 = Left(Value & New String(Chr(255), 10), 10)
            End Set
        End Property
    End Structure
    Private Structure VonBisType
        Dim vonZeitHH As Byte
        Dim vonZeitMM As Byte
        Dim bisZeitHH As Byte
        Dim bisZeitMM As Byte
    End Structure
    Private Structure xFTagType
        Dim xtag As Byte
        Dim monat As Byte
        Dim jhdrt As Byte
        Dim jahr As Byte
    End Structure
    Private Structure xKeyType
        Dim tTyp As Byte
        Dim x1 As Byte
        Dim tNum As Integer
        Dim x2 As Byte
        Dim tMode As Byte
        Dim guVon As Double
        Dim guBis As Double
        Dim zzone As Byte
        Dim x3 As Byte
        Dim sByte1 As Byte
        Dim sByte2 As Byte
        Dim sByte3 As Byte
        Dim sByte4 As Byte
    End Structure

End Class
