' The record types of skwsock5's STRUCTURES1 and the logger and order types that ITT_MAIN declares
' fields of. No member of them is used in this program, so they stay empty.
Public Module STRUCTURES1
    Public Class CDat008Type
    End Class
    Public Class CDat0002Type
    End Class
    Public Class ITT_SETTINGS_Type
    End Class
    Public Class EntprTyp
    End Class
    Public Class EncryptDecrypt
    End Class
End Module

Public Class clsSyslogJChem
End Class

Public Class OrderDefType
End Class
