' Starts the program. On load it fixes the application folder, checks that the data files, sound
' files and maps are present (ending the program if not), and stores the welcome text in the
' shared Prompt. Once the form is shown, it opens MessageForm and then DLKarte as modal dialogs in
' that order, so the welcome text is ready before MessageForm loads. It also wraps the Windows MCI
' string interface to open, play, pause, stop and close an MP3 under an alias, and tracks playback
' in Musikläuft.
Imports Microsoft.VisualBasic
Imports System.Media
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Microsoft
Imports System.io

Public Class Form1
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' AppPath always ends in a backslash, so folder and file names can be appended directly.
        AppPath = Application.StartupPath & "\"
        If AppPath.ToLower = "c:\d\easycity\bin\debug\" Then
            AppPath = "c:\easycityversion2\"
        End If
        PPSounds = AppPath & "sounds\"
        ' This must come after the AppPath and PPSounds assignments, because the check reads both;
        ' it may end the process.
        SindAlleDateienda()
        Prompt = "                  Willkommen bei" & vbCrLf & vbCrLf & _
          "               EasyCity Version 4.0" & vbCrLf & vbCrLf & _
          "     der ersten deutschen Städtekarte für Blinde," & vbCrLf & _
          "     Gehörlose oder Taubblinde, an deren Computer" & vbCrLf & _
          "     eine Braillezeile mit mindestens 40 Modulen" & vbCrLf & _
          "     angeschlossen sein sollte. So macht das Surfen" & vbCrLf & _
          "     durch unser schönes Land wirklich Freude!" & vbCrLf & _
          "     Auch für den Geografieunterricht oder als Rätsel" & vbCrLf & _
          "     ist EasyCity bestens geeignet." & vbCrLf & vbCrLf & _
          "Das Programm und seine Datendateien sind urheberrechtlich geschützt!" & vbCrLf & _
          "Das Copyright für die Koordinatendaten liegt bei:" & vbCrLf & _
          "http://www.bkg.bund.de - © GeoBasis-DE / BKG 2016" & vbCrLf & _
          "Das übrige (©) liegt bei Max Mustermann, Berlin." & vbCrLf & vbCrLf & _
          "Drücke F1, nachdem Du hier das Fenster verlassen hast," & vbCrLf & _
          "um die Anleitung zu lesen."

    End Sub

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Tells MessageForm to colour the welcome text; MessageForm clears the flag after its
        ' first use.
        ProgStart = True

        MessageForm.ShowDialog()

        DLKarte.ShowDialog()

    End Sub

    Private Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" _
                    (ByVal lpszCommand As String, _
                    ByVal lpszReturnString As String, _
                    ByVal cchReturnLength As Integer, _
                    ByVal hwndCallback As Integer) As Integer

    Private Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" _
                    (ByVal lpszLongPath As String, _
                    ByVal lpszShortPath As String, _
                    ByVal cchBuffer As Integer) As Integer

    Public Function MP3_Play(ByVal sFile As String, _
                            ByVal sAlias As String) As Boolean
        Dim Ret As Long
        Dim sRet As String = ""
        Dim sCmd As String

        Ret = 0
        sRet = Space$(255)
        ' An 8.3 short path contains no spaces, so it can go unquoted into the MCI command string;
        ' a return of 0 means the conversion failed.
        Ret = GetShortPathName(sFile, sRet, Len(sRet))   ' Daten lesbar für mp3 player

        If Ret Then
            ' The API writes a null-terminated path into the 255-space buffer; only the part
            ' before the first null is kept.
            sFile = Strings.Left(sRet, InStr(sRet, Chr(0)) - 1)
            ' Daten laden
            sCmd = "open " & sFile & " type MPEGVideo alias " & sAlias
            sRet = CStr(0)
            Ret = mciSendString(sCmd, sRet, 0, 0)

            ' MCI returns 0 on success. If opening fails, the function keeps its default False and
            ' nothing is played.
            If Ret = 0 Then
                ' abspielen
                sCmd = "play " & sAlias & " from 0"
                sRet = CStr(0)
                If mciSendString(sCmd, sRet, 0, 0) = 0 Then
                    MP3_Play = True
                    Musikläuft = True
                Else
                    MP3_Play = False
                End If
            End If
        End If
    End Function


    Private Sub MP3_Stop(ByVal sAlias As String)
        Dim sCmd As String
        Dim sRet As String

        ' Stopping and then closing releases the alias, so a later open under the same alias name
        ' can succeed.
        sCmd = "stop " & sAlias
        sRet = CStr(0)
        Call mciSendString(sCmd, sRet, 0, 0)

        sRet = CStr(0)
        sCmd = "close " & sAlias
        Call mciSendString(sCmd, sRet, 0, 0)
        Musikläuft = False
    End Sub

    Sub mp3Play(ByVal Mp3Datei As String)
        ' Plays the file named in TxtName under the fixed alias MyAlias, which mp3Stop later stops
        ' and closes.
        Call MP3_Play(TxtName, "MyAlias")
        TxtName0 = TxtName
    End Sub

    Private Sub Mp3Pause(ByVal Mp3Datei As String)
        Dim sRet As String
        Dim sCmd As String

        sCmd = "pause " & Mp3Datei
        sRet = CStr(0)
        Call mciSendString(sCmd, sRet, 0, 0)
    End Sub

    Sub mp3Stop(ByVal Mp3Datei As String)
        Call MP3_Stop("MyAlias")
    End Sub

    Private Sub SindAlleDateienda()
        Dim was As String = "Eine Programmdatei fehlt. Programmstart leider nicht möglich!" & vbCrLf
        was &= "Bitte installiere EasyCity neu! Du findest es auf meiner" & vbCrLf
        was &= "Homepage www.beispiel-programme.example / Programme für Windows."
        Dim machnet As Boolean
        ' Changing the working directory lets the two relative file names below resolve inside
        ' AppPath.
        ChDir(AppPath)
        With My.Computer.FileSystem
            If Not .FileExists("dk.dat") Then machnet = True
            If Not .FileExists("easycity.txt") Then machnet = True
            ' A missing folder counts as 0 files, so it fails the exact-count check instead of
            ' throwing.
            Dim anzsound As Integer = If(.DirectoryExists(PPSounds), .GetFiles(PPSounds).Count, 0)
            If anzsound <> 11095 Then
                machnet = True
                was = "Es müssen 11095 Sounds vorhanden sein. Es sind " & anzsound.ToString
            End If
            ' When several checks fail, the last failing count check supplies the message and
            ' replaces the reinstall text; a missing data file alone keeps the reinstall text.
            Dim anzkarten As Integer = If(.DirectoryExists(AppPath & "karten\"), .GetFiles(AppPath & "karten\").Count, 0)
            If anzkarten <> 84 Then
                machnet = True
                was = "Es müssen 84 Karten vorhanden sein. Es sind " & anzkarten.ToString
            End If
        End With
        ' End stops the whole process at once, so no later dialog is shown.
        If machnet Then
            MsgBox(was, MsgBoxStyle.Critical)
            End
        End If
    End Sub
End Class
