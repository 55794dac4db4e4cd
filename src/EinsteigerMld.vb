' Shows the shared Prompt as a short message with a tone, and closes on Enter, Escape, Space, the
' OK button or loss of focus. When ZeigeStadt is set, it also closes by itself after a timer. Load
' picks the tone and fills the text, Shown starts the timer, and the tick closes the form by
' clicking OK.
Option Explicit On

Public Class EinsteigerMld

    Private Sub CmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOK.Click
        Me.Close()
    End Sub

    Private Sub EinsteigerMld_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub

    Private Sub EinsteigerMld_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A prompt ending in "!" is treated as an error and gets the error tone; any other text
        ' gets the check tone.
        If Prompt.EndsWith("!") Then
            PlaySound("Fehlerton.wav")
        Else
            PlaySound("kontrollton.wav")
        End If

        Txt.Text = Prompt
        Txt.SelectionLength = 0
    End Sub

    Private Sub EinsteigerMld_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        CmdOK.Visible = True
        Txt.Visible = True
        Txt.Focus()

        If ZeigeStadt Then
            ' AnzeigeDauerI is in seconds, so the default of 3 gives 3000 ms. It must be positive,
            ' because a Windows Forms timer rejects an interval of 0.
            Timer1.Interval = AnzeigeDauerI * 1000
            Timer1.Enabled = True
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        CmdOK.PerformClick()
    End Sub

    Private Sub Txt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt.KeyPress
        ' Key codes 13, 27 and 32 are Enter, Escape and Space.
        Select Case Asc(e.KeyChar)
            Case 13, 27, 32
                Me.Close()
        End Select
    End Sub
    Private Sub Txt_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt.LostFocus
        If Me.Visible And Not ContainsFocus Then Me.Close()
    End Sub
End Class
