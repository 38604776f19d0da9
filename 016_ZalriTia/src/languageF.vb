' Lets the user pick a user-interface language from six choices, each shown as a label and a
' picture. Every label click forwards to its picture's handler. That handler stores a two-letter
' code through SaveSetting under the "Language" key and sets DialogResult to OK. On a form shown
' with ShowDialog, that closes it and reports OK to the caller. Escape closes it with Cancel and
' saves nothing. On load, the caption is set from LOAD_LG.LG(36) and top-level controls get a hand
' cursor.
Imports VB = Microsoft.VisualBasic

Friend Class languageF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Forwarding to the picture handler keeps one save path per language, so a new language needs
	''' a matching label and picture pair.
	''' </summary>
	Private Sub lblGerman_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblGerman.Click
		picLangGerman_Click(picLangGerman, New System.EventArgs())
	End Sub
	
	Private Sub lblEnglish_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblEnglish.Click
		picLangEnglish_Click(picLangEnglish, New System.EventArgs())
	End Sub
	
	Private Sub lblFrancais_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblFrancais.Click
		picLangFrancais_Click(picLangFrancais, New System.EventArgs())
	End Sub
	
	Private Sub lblNederlands_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblNederlands.Click
		picLangNederlands_Click(picLangNederlands, New System.EventArgs())
	End Sub
	
	Private Sub lblEspanol_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblEspanol.Click
		picLangEspanol_Click(picLangEspanol, New System.EventArgs())
	End Sub
	
	Private Sub lblItaliano_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles lblItaliano.Click
		picLangItaliano_Click(picLangItaliano, New System.EventArgs())
	End Sub
	
	Private Sub picLangGerman_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangGerman.Click
		' Overwrites any earlier choice; the stored value is only the code, not the language name.
		SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "GR")
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub picLangEnglish_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangEnglish.Click
		SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "UK")
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picLangFrancais_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangFrancais.Click
        SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "FR")
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picLangNederlands_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangNederlands.Click
        SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "NL")
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picLangEspanol_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangEspanol.Click
        SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "SP")
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub picLangItaliano_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles picLangItaliano.Click
        SaveSetting("SolnoRio-IPConfig", "Settings", "Language", "IT")
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Public Sub LoadForm()
        ' The FormLoaded guard makes repeated LoadForm calls on the same instance do nothing after
        ' the first.
        If FormLoaded = False Then
            FormLoaded = True
            Me.Text = LOAD_LG.LG(36)

            Dim Ctl As System.Windows.Forms.Control
            ' Me.Controls holds only direct children, so controls nested inside containers keep
            ' their own cursor.
            For Each Ctl In Me.Controls
                Ctl.Cursor = Cursors.Hand
            Next Ctl
        End If
	End Sub

    Private Sub startupF_Load(ByVal Sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        LoadForm()
    End Sub

    Private FormLoaded As Boolean ' has form been loaded

    Private Sub languageF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the flag on disposal leaves the guard in its unloaded state.
        FormLoaded = False
    End Sub

    Private Sub languageF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            ' Returning Cancel lets the caller tell a dismissal apart from a saved choice.
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub
End Class
