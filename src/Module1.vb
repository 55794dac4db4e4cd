' Holds the program-wide state and the sound file names that all forms share, plus a number
' formatter and the sound player. SetzeTausenderPunkt returns its result through Prompt, the same
' field the forms show as message text. PlaySound resolves names against PPSounds, so Form1 must
' set that folder first.
Imports Microsoft
Module Module1
    Public Demoversion As Boolean = True

    Public AppPath As String = ""

    Public PPSounds As String = ""
    Public Musikläuft As Boolean
    Public ProgStart As Boolean
    Public Const PathSeparator As String = "\"

    Public TxtName As String = ""
    Public TxtName0 As String = ""
    Public Const RTon As String = "Ruhe.wav"
    Public Const wTon As String = "Warten.wav"
    Public Prompt As String = ""
    Public Const ErstesElementTon As String = "erstesdatenfeld.wav"
    Public Const fTon As String = "Fehlerton.wav"
    Public Const kTon As String = "kontrollton.wav"
    Public Const Blank As String = " "

    Public Const RskEinDatei As String = "hoch.wav"
    Public Const RskAusDatei As String = "runter.wav"
    Public Const WeiterMitLeer As String = vbCrLf & vbCrLf & "   weiter mit der Leertaste, Eingabetaste oder Escape"
    Public AnzeigeDauerI As Integer = 3

    Public ZeigeStadt As Boolean
    ''' <summary>
    ''' Groups the integer part of a German-format number with dots, up to nine digits, keeping the
    ''' sign and the comma part. "-1234567,5" splits into "-", "1234567" and ",5"; seven digits hit
    ''' case 6, giving "1.234.567" and then "-1.234.567,5". Ten or more digits stay ungrouped.
    ''' </summary>
    Sub SetzeTausenderPunkt(ByVal Tau As String)
        Prompt = ""
        Dim vz As String = ""
        If Tau.StartsWith("+") Or Tau.StartsWith("-") Then
            vz = Tau.Substring(0, 1)
            Tau = Tau.Substring(1)
            Prompt = Tau
        End If
        ' Existing dots are removed first, so already grouped input is regrouped rather than
        ' doubled.
        Tau = Tau.Replace(".", "")
        Dim nachkomma As String = ""
        Dim komma As Integer = Tau.IndexOf(",")
        If komma <> -1 Then
            nachkomma = Tau.Substring(komma)
            Tau = Tau.Remove(komma)
        End If
        Select Case Tau.Length - 1
            Case 0, 1, 2
                Prompt = Tau & nachkomma
            Case 3, 4, 5
                Prompt = Tau.Insert(Tau.Length - 3, ".") & nachkomma
            Case 6, 7, 8
                Tau = Tau.Insert(Tau.Length - 6, ".")
                Prompt = Tau.Insert(Tau.Length - 3, ".") & nachkomma
            Case Else
                Prompt = Tau & nachkomma
        End Select
        Prompt = vz & Prompt
    End Sub
    Sub PlaySound(ByVal Gibwieder As String)
        Dim Abspielmodus As AudioPlayMode = AudioPlayMode.Background
        Gibwieder = PPSounds & Gibwieder
        ' The first-field sound blocks until it ends; all others play in the background.
        If Gibwieder.Contains(ErstesElementTon) Then
            Abspielmodus = AudioPlayMode.WaitToComplete
        End If
        ' A missing or unplayable file raises an exception here. It is swallowed and any current
        ' sound is stopped, so a playback problem does not stop the program.
        Try
            My.Computer.Audio.Play(Gibwieder, Abspielmodus)
        Catch ex As Exception
            My.Computer.Audio.Stop()
        End Try

    End Sub
End Module
