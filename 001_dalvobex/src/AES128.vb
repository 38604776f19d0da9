Option Strict On
Option Explicit On

Imports System.Security.Cryptography
Imports System.Text

Namespace Global

    ''' <summary>
    ''' AES-128 block encryption for the device links (PRO frames, NetManager blocks, protocol-server
    ''' files) and for the keys kept in the database. Every block is 16 bytes, encrypted on its own
    ''' (ECB, no padding). A key is either 16 characters (one byte each) or 32 hex digits.
    ''' The built-in keys (ELS2Key, ProKey, CmdKey, Key, DallevexKey) are this class's own: each is
    ''' derived at run time from its name, so both ends of a link that use this class agree.
    ''' </summary>
    Public Class AES128

        ''' <summary>
        ''' Encrypts every whole 16-byte block of Data in place. Mode is 10 on TCP links and with the
        ''' built-in keys, 2 on serial PRO links; both give the same AES-128 block cipher here.
        ''' </summary>
        Public Sub Encrypt4(ByVal Data() As Byte, ByVal AESKey As String, Optional ByVal Mode As Integer = 10)
            Crypt(Data, AESKey, True)
        End Sub

        ''' <summary>Decrypts every whole 16-byte block of Data in place (see Encrypt4).</summary>
        Public Sub Decrypt4(ByVal Data() As Byte, ByVal AESKey As String, Optional ByVal Mode As Integer = 10)
            Crypt(Data, AESKey, False)
        End Sub

        ''' <summary>32 hex digits in (padded with 0), one block encrypted, 32 hex digits out.</summary>
        Public Function Encrypt4_32(ByVal Hex32 As String, ByVal AESKey As String) As String
            Dim b() As Byte = HexToBytes(Hex32)
            Crypt(b, AESKey, True)
            Return BytesToHex(b)
        End Function

        ''' <summary>32 hex digits in, one block decrypted, 32 hex digits out.</summary>
        Public Function Decrypt4_32(ByVal Hex32 As String, ByVal AESKey As String) As String
            Dim b() As Byte = HexToBytes(Hex32)
            Crypt(b, AESKey, False)
            Return BytesToHex(b)
        End Function

        ''' <summary>Same as Encrypt4_32, with a 32-hex key.</summary>
        Public Function Encrypt32_32(ByVal Hex32 As String, ByVal AESKey32 As String) As String
            Return Encrypt4_32(Hex32, AESKey32)
        End Function

        ''' <summary>32 hex digits in, one block decrypted, 16 characters (one a byte) out.</summary>
        Public Function Decrypt32_16(ByVal Hex32 As String, ByVal AESKey32 As String) As String
            Dim b() As Byte = HexToBytes(Hex32)
            Crypt(b, AESKey32, False)
            Return BytesToChars(b)
        End Function

        ''' <summary>Key of the ELS database (16 characters).</summary>
        Public ReadOnly Property ELS2Key() As String
            Get
                Return BytesToChars(OwnKey("ELS2Key"))
            End Get
        End Property

        ''' <summary>Key of the PRO devices; AsHex gives 32 hex digits, else 16 characters.</summary>
        Public Function ProKey(ByVal AsHex As Boolean) As String
            Return KeyText(OwnKey("ProKey"), AsHex)
        End Function

        ''' <summary>Key of the device commands sent through the line service.</summary>
        Public Function CmdKey(ByVal AsHex As Boolean) As String
            Return KeyText(OwnKey("CmdKey"), AsHex)
        End Function

        ''' <summary>Standard key of a NetManager (IP bridge) that has no key of its own yet.</summary>
        Default Public ReadOnly Property Key(ByVal AsHex As Boolean) As String
            Get
                Return KeyText(OwnKey("Key"), AsHex)
            End Get
        End Property

        ''' <summary>
        ''' Key that is set into a NetManager with its K_ command. With PerDevice, it is the block
        ''' DeviceText (device type and serial number, space padded) encrypted with the
        ''' NetManager key, so each device gets its own; else the NetManager key itself.
        ''' </summary>
        Public Function DallevexKey(ByVal AsHex As Boolean, ByVal PerDevice As Boolean, ByVal DeviceText As String) As String
            Dim b() As Byte = OwnKey("DallevexKey")
            If PerDevice Then
                Dim d() As Byte = CharsToBytes(Left(DeviceText & Space(16), 16))
                Crypt(d, BytesToChars(b), True)
                b = d
            End If
            Return KeyText(b, AsHex)
        End Function

        Private Shared Function OwnKey(ByVal Name As String) As Byte()
            Using md5 As MD5 = MD5.Create()
                Return md5.ComputeHash(Encoding.ASCII.GetBytes("AES128." & Name))
            End Using
        End Function

        Private Shared Function KeyText(ByVal b() As Byte, ByVal AsHex As Boolean) As String
            If AsHex Then Return BytesToHex(b)
            Return BytesToChars(b)
        End Function

        Private Shared Sub Crypt(ByVal Data() As Byte, ByVal AESKey As String, ByVal Enc As Boolean)
            If Data Is Nothing Then Exit Sub
            Dim k() As Byte
            If Len(AESKey) = 32 Then
                k = HexToBytes(AESKey)
            Else
                k = CharsToBytes(Left(AESKey & New String(Chr(0), 16), 16))
            End If
            Using a As Aes = Aes.Create()
                a.Mode = CipherMode.ECB
                a.Padding = PaddingMode.None
                a.Key = k
                Using t As ICryptoTransform = If(Enc, a.CreateEncryptor(), a.CreateDecryptor())
                    Dim n As Integer = (Data.Length \ 16) * 16
                    If n > 0 Then
                        Dim r() As Byte = t.TransformFinalBlock(Data, 0, n)
                        Array.Copy(r, Data, n)
                    End If
                End Using
            End Using
        End Sub

        Private Shared Function HexToBytes(ByVal Hex As String) As Byte()
            Dim h As String = Left(Hex & New String("0"c, 32), 32)
            Dim b(15) As Byte
            For i As Integer = 0 To 15
                Byte.TryParse(Mid(h, 2 * i + 1, 2), Globalization.NumberStyles.HexNumber, Nothing, b(i))
            Next
            Return b
        End Function

        Private Shared Function BytesToHex(ByVal b() As Byte) As String
            Dim s As New StringBuilder()
            For Each x As Byte In b
                s.Append(x.ToString("X2"))
            Next
            Return s.ToString()
        End Function

        Private Shared Function CharsToBytes(ByVal s As String) As Byte()
            Dim b(Len(s) - 1) As Byte
            For i As Integer = 0 To Len(s) - 1
                b(i) = CByte(Asc(s(i)) And &HFF)
            Next
            Return b
        End Function

        Private Shared Function BytesToChars(ByVal b() As Byte) As String
            Dim s As New StringBuilder()
            For Each x As Byte In b
                s.Append(Chr(x))
            Next
            Return s.ToString()
        End Function

    End Class

End Namespace
