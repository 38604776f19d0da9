' Stand-in for one member of Visual Basic's run-time, My.Computer.Keyboard.ScrollLock, which Mono's
' Microsoft.VisualBasic answers with a fixed False (Mono keeps no Scroll Lock state): here the lock
' is on and off as the Scroll Lock key presses that the program receives toggle it, as Windows keeps
' it, off at the start. A message filter that the program adds as My.Application initializes counts
' them; the rest of My.Computer.Keyboard is Microsoft.VisualBasic's. Linked into 002 and 042.
Namespace My

    Partial Class MyApplication
        Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            System.Windows.Forms.Application.AddMessageFilter(New MyKeyboard)
            Return MyBase.OnInitialize(commandLineArgs)
        End Function
    End Class

    Partial Class MyComputer
        Public Shadows ReadOnly Property Keyboard As New MyKeyboard
    End Class

    Friend Class MyKeyboard
        Inherits Microsoft.VisualBasic.Devices.Keyboard
        Implements System.Windows.Forms.IMessageFilter

        Private Shared Locked As Boolean

        Public Shadows ReadOnly Property ScrollLock As Boolean
            Get
                Return Locked
            End Get
        End Property

        ' WM_KEYDOWN, and WM_SYSKEYDOWN while Alt is held, of the Scroll Lock key
        Private Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
            If (m.Msg = &H100 OrElse m.Msg = &H104) AndAlso CInt(m.WParam) = System.Windows.Forms.Keys.Scroll Then Locked = Not Locked
            Return False
        End Function
    End Class

End Namespace
