' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString: a VB6 "String * n".
' Text assigned to it is padded with spaces or cut to its length; it converts to and from String.
Public Class FixedLengthString
    Private ReadOnly m_MaxChars As Integer
    Private m_Value As String

    ' Like VB6, a new fixed-length string holds null characters.
    Public Sub New(ByVal MaxChars As Integer)
        m_MaxChars = MaxChars
        m_Value = New String(ChrW(0), MaxChars)
    End Sub

    Public Sub New(ByVal MaxChars As Integer, ByVal InitialValue As String)
        m_MaxChars = MaxChars
        Value = InitialValue
    End Sub

    Public Property Value() As String
        Get
            Return m_Value
        End Get
        Set(ByVal s As String)
            If s Is Nothing Then s = ""
            If s.Length > m_MaxChars Then m_Value = s.Substring(0, m_MaxChars) Else m_Value = s.PadRight(m_MaxChars)
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return m_Value
    End Function

    Public Shared Widening Operator CType(ByVal f As FixedLengthString) As String
        If f Is Nothing Then Return Nothing
        Return f.m_Value
    End Operator

    ' "&" binds no user conversion, so the code's "text" & f and f & "text" need their own.
    Public Shared Operator &(ByVal f As FixedLengthString, ByVal s As String) As String
        Return CStr(f) & s
    End Operator

    Public Shared Operator &(ByVal s As String, ByVal f As FixedLengthString) As String
        Return s & CStr(f)
    End Operator

    Public Shared Narrowing Operator CType(ByVal s As String) As FixedLengthString
        If s Is Nothing Then Return Nothing
        Return New FixedLengthString(s.Length, s)
    End Operator
End Class
