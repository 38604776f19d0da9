Imports Microsoft.VisualBasic.Compatibility

Module EVENT1

    Public Function BuildDateTime8String(DateTimeDB As String) As String
        Dim D1 As String
        Dim E8 As New VB6.FixedLengthString(8)
        Dim i As Integer
        Dim T1 As String
        Dim b(4) As Byte
        Dim d As Integer
        Dim m As Integer
        Dim j As Integer
        Dim h As Integer
        Dim n As Integer
        Dim s As Integer
        Dim I1 As Integer

        D1 = Mid(DateTimeDB, 1, 10)
        d = valI(Mid(D1, 9, 2))
        m = valI(Mid(D1, 6, 2))
        j = valI(Mid(D1, 1, 4))

        T1 = Mid(DateTimeDB, 12, 8)
        h = valI(Mid(T1, 1, 2))
        n = valI(Mid(T1, 4, 2))
        s = valI(Mid(T1, 7, 2))

        b(1) = d * 8 + (m \ 2)
        b(2) = (m And 1) * 128 + (j Mod 2000) * 2 + (h \ 16)
        b(3) = (h And 15) * 16 + (n \ 4)
        b(4) = (n And 3) * 64 + (s And 63)
        i = 1
        For I1 = 1 To 8 Step 2
            Mid(E8.Value, I1, 2) = hex0(b(i), 2)
            i += 1
        Next I1
        BuildDateTime8String = E8.Value
    End Function

    Public Function BuildEventString(ByVal EreignisNr As Byte, ByVal trspndrTyp2 As String, ByVal trspndrSNr8 As String) As String
        Dim d As Integer
        Dim E10 As New VB6.FixedLengthString(10)
        Dim h As Integer
        Dim I1 As Integer
        Dim j As Integer
        Dim m As Integer
        Dim n As Integer
        Dim s As Integer
        Dim T0 As String
        Dim b(10) As Byte

        T0 = Microsoft.VisualBasic.DateString
        d = valI(Mid(T0, 4, 2))
        m = valI(Mid(T0, 1, 2))
        j = valI(Mid(T0, 7, 4))

        Dim T1 As String

        T1 = TimeString
        h = valI(Mid(T1, 1, 2))
        n = valI(Mid(T1, 4, 2))
        s = valI(Mid(T1, 7, 2))

        b(1) = EreignisNr
        b(2) = d * 8 + (m \ 2)
        b(3) = (m And 1) * 128 + (j Mod 2000) * 2 + (h \ 16)
        b(4) = (h And 15) * 16 + (n \ 4)
        b(5) = (n And 3) * 64 + (s And 63)

        b(6) = valHexStrB(trspndrTyp2)
        b(7) = valHexStrB(Mid(trspndrSNr8, 1, 2))
        b(8) = valHexStrB(Mid(trspndrSNr8, 3, 2))
        b(9) = valHexStrB(Mid(trspndrSNr8, 5, 2))
        b(10) = valHexStrB(Mid(trspndrSNr8, 7, 2))

        For I1 = 1 To 10
            Mid(E10.Value, I1, 1) = Chr(b(I1))
        Next I1

        BuildEventString = E10.Value
    End Function


End Module
