Imports System.Runtime.InteropServices

Module INC_CLIENT
    Public Const EmptyString = ""
    Public Const Space = " "
    Public Const Apostrophe = "'"
    Public Const Period = "."
    Public Const Colon = ":"
    Public Const ColonSpace = ": "
    Public Const Dash = "-"
    Public Const SpacedDash = " - "
    Public Const OpenParen = "("
    Public Const CloseParen = ")"
    Public Const ZeroChar = "0"

    Public Const YesNoCancelStyle = MsgBoxStyle.YesNoCancel
    Public Const YesNoStyle = MsgBoxStyle.YesNo
    Public Const CriticalStyle = MsgBoxStyle.Critical
    Public Const QuestionStyle = MsgBoxStyle.Question
    Public Const ExclamationStyle = MsgBoxStyle.Exclamation
    Public Const InformationStyle = MsgBoxStyle.Information
    Public Const SecondButtonDefaultStyle = MsgBoxStyle.DefaultButton2
    Public Const ThirdButtonDefaultStyle = MsgBoxStyle.DefaultButton3

    Public Const TIMER_START = 1
    Public Const TIMER_DONE = 2


    ''' <summary>
    ''' The ANSI entry point copies at most nSize - 1 characters plus a terminating null, and
    ''' returns the count copied without the null.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileNameAs As String) As Integer
    '**************************************************************************************************
    Public Function SearchIniString(ByVal Inifile As String, ByVal section As String, ByVal SearchString As String, ByVal DefaultString As String) As String
        Dim s As String
        Dim ss As String
        Dim anz As Integer
        Dim MAX_SZ As Integer
        '*
        '* search for string in ini file. The variables have to end with a
        '* 0-char.
        '*
        section = section & Chr(0)
        SearchString = SearchString & Chr(0)
        DefaultString = DefaultString & Chr(0)
        ' Values longer than 255 characters come back cut to that length.
        MAX_SZ = 256
        s = New String(Chr(0), MAX_SZ)
        Inifile = Inifile & Chr(0)
        anz = GetPrivateProfileString(section, SearchString, DefaultString, s, MAX_SZ, Inifile)
        ' Keeping only the first anz characters drops the null padding. A missing key yields the
        ' default, so an empty default gives "".
        ss = Mid(s, 1, anz)
        SearchIniString = ss
    End Function
    '**************************************************************************************************
    Public Function PadNumber(x As Integer, stellen As Integer) As String
        '*
        '* number x in Zeichenkette mit stellen Nullen umwandeln
        '*
        PadNumber = Right(StringS("0", stellen) & x, stellen)
    End Function
    '**************************************************************************************************
    Public Function Format2(s1 As String, s2 As String) As String
        '*
        '* in die Klammern wird ergänzt, was nicht in s1 steht.
        '* Sind beide Zeichenketten gleich, wird nur s1 zurückgegeben
        '*
        If s2 = "" Then
            ' Only an empty s2 leaves s1 unchanged. Otherwise "A" and "B" give "A (B)".
            Format2 = s1
        Else
            Format2 = s1 & " " & OpenParen & s2 & CloseParen
        End If
    End Function
    '**************************************************************************************************
    Public Function valI(ByVal v As String) As Integer
        Dim z As Integer
        '*
        '* Zahl steht an der Stelle, und
        '* Wert ist nicht auf Zeichen zu prüfen
        '*
        On Error Resume Next
        ' Val reads the leading number and stops at the first other character, so "12abc" gives 12
        ' and "abc" gives 0. A value outside the Integer range raises an error that is skipped,
        ' and 0 is returned.
        z = Val(v)
        valI = z
    End Function
    '**************************************************************************************************
    Public Function valHexStrB(ByVal v As String) As Byte
        Dim z As Byte
        '*
        '* Zahl steht an der Stelle, und
        '* Wert ist nicht auf Zeichen zu prüfen
        '*
        Call usHex_check(v)
        On Error Resume Next
        ' "1F" gives 31. Text that is not hex, or is above FF, fails; the error is skipped and 0
        ' is returned.
        z = CByte("&H" & v)
        valHexStrB = z
    End Function
    '**************************************************************************************************
    Public Sub usHex_check(ByRef v As String)
        ' Leaves the hex digits in the form CByte("&H" & v) reads: without the spaces around them,
        ' in upper case. Anything else stays for that conversion to refuse.
        v = UCase(Trim(v))
    End Sub
    '**************************************************************************************************
    Public Function minI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then
            minI = a
        Else
            minI = b
        End If
    End Function
    '**************************************************************************************************
    Public Function StringS(ByVal c As String, ByVal count As Integer) As String
        ' Only the first character of c is repeated. A negative count throws.
        StringS = New String(CChar(c), count)
    End Function
    '**************************************************************************************************
    Public Sub pause(ByVal msec As Integer)
        '** ********************************************
        '**   - Function used to pause for msec
        '**     milliseconds.
        '** ********************************************
        '**   - Parameters msec.   Integer.  (In)
        '** ********************************************
        '** ********************************************
        PauseTimer(msec, TIMER_START)
        ' DoEvents keeps the window responsive, but it lets event handlers run in the middle of
        ' the wait. The timer state is shared, so a pause started from such a handler replaces the
        ' start and delay of the outer one.
        Do Until PauseTimer(0, TIMER_DONE)
            Application.DoEvents()
        Loop

    End Sub

    '**************************************************************************************************
    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        ' Static values persist across calls and are shared by every caller, so only one wait can
        ' be timed at a time.
        Static mStartTime As Integer
        Static mDelay As Integer
        Dim mTimeNow As Integer

        '** ********************************************
        '**   - Function used to start a timer, and to
        '**   determine if a certain time period has
        '**   elapsed. To use it, first call the
        '**   function with a start call passing the
        '**   length of the delay, in milliseconds.
        '**   Then, you can poll the function by calling
        '**   it with a done call, which will return
        '**   True when the delay time has elapsed.
        '** ********************************************


        '** ********************************************
        '**   - Parameters: mode                       (In)
        '**               TIMER_START               - Start timer
        '**               TIMER_DONE                - Determine if timer done
        '**                                           ( ReturnVal = True : Done
        '**                                           ( ReturnVal = False: Not Done)
        '**                 msec        Integer.   (In)
        '** ********************************************
        '**
        '** ********************************************
        '** ********************************************

        Select Case mode
            Case TIMER_START
                ' Timer counts seconds since midnight, and times 100 gives hundredths, so 250 ms
                ' becomes a delay of 25. Delays under 10 ms become 0 and end at the first poll.
                mStartTime = DateAndTime.Timer * 100
                mDelay = msec \ 10
            Case TIMER_DONE
                mTimeNow = DateAndTime.Timer * 100
                ' A start time later than now means midnight has passed and Timer restarted at 0.
                ' The wait then ends at once instead of hanging.
                If mStartTime > mTimeNow Or (mTimeNow - mStartTime) >= mDelay Then
                    mDelay = 0
                    PauseTimer = True
                End If
        End Select
    End Function

End Module
