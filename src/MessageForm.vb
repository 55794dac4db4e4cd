' Displays the shared Prompt, followed by a hint on how to continue, in a rich-text box inside a
' modal dialog. The dialog closes on a click, Enter, Escape, Space or loss of focus, and reports
' OK or Cancel. On the first showing after startup (ProgStart), it colours two fixed ranges of the
' welcome text. F4 moves the caret from one "##" marker to the next.
Imports Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports System.Media

Public Class MessageForm
    Dim OffsetMld As Integer = 0
    Private Sub MessageForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Me.Close()
    End Sub

    Private Sub MessageForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Rtf.Text = ""
        PlaySound("kontrollton.wav")
        ' Prompt itself is extended, so the hint stays in the shared text after this form closes.
        Prompt &= WeiterMitLeer

        Rtf.Text = Prompt
        ' AccessibleName holds the text from OffsetMld onward; with OffsetMld at 0 that is the
        ' whole text.
        Rtf.AccessibleName = Rtf.Text.Substring(OffsetMld)
        Rtf.SelectionStart = OffsetMld
        Rtf.SelectionLength = 0

        Me.Text = ""
        Me.Refresh()
    End Sub

    Private Sub MessageForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        Rtf.SelectAll()
        Rtf.SelectionBackColor = Color.Beige

        If ProgStart Then
            ' Cleared so only the first showing gets these colours; the fixed character ranges fit
            ' only the startup welcome text.
            ProgStart = False
            Rtf.SelectionStart = 49
            Rtf.SelectionLength = 20
            Rtf.SelectionColor = Color.Magenta
            Rtf.SelectionStart = 407
            Rtf.SelectionLength = 217
            Rtf.SelectionColor = Color.Blue
            Rtf.SelectionStart = 0
        Else
            Rtf.SelectAll()
            Rtf.SelectionColor = Color.Black
        End If
        Rtf.SelectionLength = 0
        Rtf.Visible = True

        Rtf.ScrollToCaret()
        Rtf.Focus()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

    End Sub

    Private Sub Rtf_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Rtf.KeyDown
        Select Case e.KeyData
            Case Keys.L
                Me.Rtf.LoadFile(AppPath & "testnew.rtf")
                Me.Rtf.Focus()
            Case Keys.Enter
                DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Case Keys.F4

                Dim zähler As Integer = 0
                Dim stichwort As String = "##"
                Dim index As Integer

                ' Searches for the next "##" after the caret and wraps to the start; the Contains
                ' check guarantees the wrap finds one, so the loop ends. For "a##b##" with the
                ' caret at 1, the search starts at 2 and lands on 4. From 4 it finds nothing,
                ' wraps, lands on 1 and also plays the first-field sound.
                If Rtf.Text.Contains(stichwort) Then
                    zähler = Me.Rtf.SelectionStart + 1
                    If zähler > Rtf.Text.Length Then zähler = 0

                    Do
                        index = Rtf.Text.Substring(zähler).IndexOf(stichwort)
                        If index <> -1 Then
                            Me.Rtf.AccessibleName = Me.Rtf.Text.Substring(zähler + index)
                            Me.Rtf.SelectionStart = zähler + index
                            Me.Rtf.ScrollToCaret()
                            PlaySound("kontrollton.wav")

                            If zähler + index = Rtf.Text.IndexOf(stichwort) Then
                                PlaySound("erstesdatenfeld.wav")
                            End If
                            Exit Do
                        Else
                            zähler = 0
                        End If
                    Loop
                End If

            Case Keys.Escape, Keys.Space
                DialogResult = Windows.Forms.DialogResult.Cancel

                Me.Close()
        End Select

    End Sub

    Private Sub Rtf_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Rtf.LostFocus
        If Me.Visible And Not ContainsFocus Then Me.Close()
    End Sub

End Class
