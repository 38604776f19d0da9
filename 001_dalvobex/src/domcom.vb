' Sends the single character "A" through Comm_Output, then polls Get_CommData until a reply of at
' least one character arrives or the timer set with Max_Response_Wait runs out. Only an exact
' lowercase "a" counts as success; every failure sets retcode and retinfo and returns False.
Option Compare Text
Option Strict Off
Option Explicit On
Partial Public Class domcom
#Region "local to ClassKeeper"
    Private Function Send_ShortAck1_Request(ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        ' Sends ACK1 attention code, expects short (a) in reply
        Dim rxTemp As String
        Dim ExpectedReplyCount As Integer
        Dim ExpectedReply As String

        Const Max_Response_Wait As Integer = 400
        ExpectedReply = "a" : ExpectedReplyCount = 1

        System.Windows.Forms.Application.DoEvents()

        '// throw ACK1:
        Comm_Output = "A"
        System.Windows.Forms.Application.DoEvents()

        ' Setup response timer
        xTimer(Max_Response_Wait, 1) ' Start timer
        Dim Response As Integer
        Dim NoResponse As Boolean = True
        rxTemp = ""
        While xTimer(0, 2) = False ' check for timeout
            '// get data if any
            Response = Get_CommData(rxTemp)
            ' A negative result from Get_CommData ends the wait at once and passes that code and
            ' the rxTemp text back unchanged.
            If Response < 0 Then
                retinfo = rxTemp : retcode = Response
                Return False
            ElseIf Response > 0 Then
                ' Any reply of one or more characters ends the wait, so a reply of "ab" leaves the
                ' loop and then fails the comparison with retcode -8.
                If Len(rxTemp) >= ExpectedReplyCount Then
                    NoResponse = False
                    Exit While
                Else
                    Continue While
                End If
            End If
            System.Windows.Forms.Application.DoEvents()
        End While
        ' NoResponse is still True only when the timer ran out, so retcode -5 reports a timeout,
        ' with rxTemp passed through HexAsciiStr.
        If NoResponse Then
            retinfo = HexAsciiStr(rxTemp) : retcode = -5
            Return False
        ElseIf String.Equals(rxTemp, ExpectedReply, System.StringComparison.Ordinal) Then ' get a
            Return True
        Else
            retinfo = HexAsciiStr(rxTemp) : retcode = -8
            Return False
        End If
    End Function
#End Region
End Class
