''' <summary>
''' Shows towns as a text grid in a RichTextBox. Each cell holds a symbol for the town's population,
''' or the first letter of a large town, and moving the caret announces the town under it.
''' DLKarte_Load reads the settings file and the town list into parallel arrays, and FülleMatrix
''' turns coordinates into matrix rows and columns held in Linie, eLinie and eSpalte. The normal map
''' is a prebuilt RTF file chosen by colour, quadrant and mode, while the lupe views are built live
''' from Linie. On every caret move BaustatusZeileAuf turns the caret position plus the AbSpalte,
''' Abzeile and WertWegenLupe offsets into matrix coordinates, so FülleMatrix must have run with the
''' Modus and window that match the shown map.
''' </summary>
Public Class DLKarte

    Const einUhr As String = "Ein Uhr"
    Const ZweiUhr As String = "Zwei Uhr"
    Const DreiUhr As String = "Drei Uhr"
    Const Vieruhr As String = "Vier Uhr"
    Const FünfUhr As String = "Fünf Uhr"
    Const SechsUhr As String = "Sechs Uhr"
    Const SiebenUhr As String = "Sieben Uhr"
    Const AchtUhr As String = "Acht Uhr"
    Const NeunUhr As String = "Neun Uhr"
    Const ZehnUhr As String = "Zehn Uhr"
    Const ElfUhr As String = "Elf Uhr"
    Const ZwölfUhr As String = "Zwölf Uhr"

    Const HEins As String = "Halb Eins"
    Const hZwei As String = "Halb Zwei"
    Const hDrei As String = "Halb Drei"
    Const hVier As String = "Halb Vier"
    Const hFünf As String = "Halb Fünf"
    Const hSechs As String = "Halb Sechs"
    Const hSieben As String = "Halb Sieen"
    Const hAcht As String = "Halb Acht"
    Const hNeu As String = "Halb Neun"
    Const hZehn As String = "Halb Zehn"
    Const HElf As String = "Halb Elf"
    Const hZwölf As String = "Halb Zwölf"

    ''' <summary>
    ''' Characters that mark a cell as taken for good: FülleMatrix never overwrites a cell holding
    ''' one of them, and Einfärben paints them magenta. '%' is the top population symbol; the
    ''' letters are first letters of towns over 50,000.
    ''' </summary>
    Const ABisZ As String = "%ABCDEFGHIJKLMNOPQRSTUVWXYZ"

    ''' <summary>
    ''' These texts are both the menu entries and the keys ContextMenu_ItemClicked compares the
    ''' clicked text against, so editing one changes the entry and its match together.
    ''' </summary>
    Const BisTausend As String = "1 bis 1.000 Einwohner"
    Const BisZweiEinhalbTausend As String = "2 Städte bis 2.500 Einwohner"
    Const BisfünfTausend As String = "3 Städte bis 5.000 Einwohner"
    Const TausendBisZehnTausend As String = "4 1.000 bis 10.000 Einwohner"
    Const FünfBisFünfundzwanzigTausend As String = "5 von 5.000 bis 25.000 Einwohner"
    Const ÜberfünfundzwanzigTausend As String = "6 Über 25.000 Einwohner"
    Const Alles As String = "7 Komplette Übersicht"


    Const MAnzeigeAutomatik As String = "Anzeige der Städtenamen ein- und ausschalten"
    Const MAnzeigeDauer As String = "Dauer der Anzeige von Städtenamen festlegen..."
    Const MBunt As String = "Bunte Darstellung ein- und ausschalten"
    Const MFinde As String = "Finde eine Stadt"
    Const MInfos As String = "Informationen zum aktuellen Ort   Leertaste"
    Const MLupe As String = "Lupenansicht"
    Const MLupe40 As String = "M Lupenansicht für 40er Braillezeile"
    Const MYAktivierungLöschen As String = "Y Aktivierung von EasyCity löschen"
    Const MZurück As String = "Zurück zum Ausgangspunkt in Lupenansicht"


    ''' <summary>
    ''' Highest index of the per-town arrays Ort, l, b, Einw, eLinie and eSpalte; Linie uses it as
    ''' its highest row index too.
    ''' </summary>
    Private Ortsmax As Integer = 11085
    ''' <summary>
    ''' Added to the caret's text column and line to get matrix column and row. Quadrants 4–6 start
    ''' at column 63, quadrants 2 and 3 at rows 69 and 132, and the lupe uses 0 and 1.
    ''' </summary>
    Private AbSpalte As Integer = 0
    Private Abzeile As Integer = 6

    Private Anzeige As String = ""
    Private Breite As Single = 0.0F
    Private b(Ortsmax) As Single
    Private BMax As Single = 0.0F
    Private BMin As Single = 100.0F

    ''' <summary>
    ''' Frame rows of the lupe views; 'Ÿ' is also the character BaustatusZeileAuf, Infos and
    ''' LupenAnsicht treat as holding no town.
    ''' </summary>
    Const Rahmen As String = "ŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸ"
    Const Rahmen40 = "ŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸŸ"

    Dim Doppel As Integer = 0
    Private Einw(Ortsmax) As String

    Const Zentrum As Integer = 1984
    Const Zentrum40 As Integer = 820
    ''' <summary>
    ''' Matrix row and column of each town as FülleMatrix last placed it. Both are cleared at each
    ''' fill, so towns outside the band or window stay at 0 and never match a caret cell, whose
    ''' column is at least 1.
    ''' </summary>
    Private eLinie(Ortsmax) As Integer
    Private Entfernung As Double = 0.0
    Private eSpalte(Ortsmax) As Integer
    Private farbig As Boolean
    Dim Ini As Array
    ''' <summary>
    ''' Settings as ten backslash-separated fields: show-name switch, home name, home longitude,
    ''' home latitude, colour flag, display seconds, home row, home column and two zeros.
    ''' </summary>
    Private IniDatei As String = AppPath & "easycity.ini"
    Private KartenDatei As String = AppPath & "dk.dat"
    Dim Länge As Single = 0.0F
    ''' <summary>
    ''' Blank row of 127 cells; every Linie row starts as one, so a column up to 127 fits.
    ''' </summary>
    Dim LeerZeile As String = Space(127)
    Private Linie(Ortsmax) As String
    Dim l(Ortsmax) As Single
    Private LMax As Single = 0.0F
    Private LMin As Single = 100.0F
    Dim LsvIndex As Integer = 0
    Private LupeIstAktiv As Boolean
    Private Lupe40IstAktiv As Boolean
    Private LupenBreite As Single = 0.0F
    Private LupenLänge As Single = 0.0F
    Private LupenSpagatB As Single = 0.0F
    Private LupenSpagatL As Single = 0.0F
    ''' <summary>
    ''' Population band 1–7 used by FülleMatrix; it is also part of the prebuilt map's file name.
    ''' </summary>
    Private Modus As Integer = 6
    Private Modus0 As Integer = 0
    ''' <summary>
    ''' Caret position ZeigeFertigeKarte restores after loading, so the caret keeps its place when
    ''' only the mode, colour or quadrant changes.
    ''' </summary>
    Dim Offset As Integer = 0
    Dim oGrenze As Single = 0.0F
    Private Ort(Ortsmax) As String
    Dim P As Integer = 0
    Dim Quadrant As Integer = 1
    Dim Richtung As String = ""
    ''' <summary>
    ''' Mutes ZeigeFertigeKarte's tone for one load; it is cleared after each load.
    ''' </summary>
    Private Ruhe As Boolean
    Dim S As Integer = 0
    ''' <summary>
    ''' Index of the first town in the caret's cell, or -1. BaustatusZeileAuf sets it; F3,
    ''' LupenAnsicht and the distance read it.
    ''' </summary>
    Dim S0 As Integer = -1
    Private StandardBreite As Single = 0.0F
    Private StandardLänge As Single = 0.0F
    Dim StandOrt As String = ""
    Dim StandOrtB As Single = 0.0F
    ''' <summary>
    ''' Home cell in status-line row and column numbers, compared with Z and P by RichtungErmitteln.
    ''' </summary>
    Private StandortZ As Integer = 0
    Dim StandOrtL As Single = 0.0F
    Private StandortP As Integer = 0
    Private SuchWort As String = ""
    Private Symbol As String = ""
    Dim uGrenze As Single = 0.0F
    ''' <summary>
    ''' 5 while a lupe is shown, 0 otherwise. It cancels the -5 in Z, so Z counts from the lupe's
    ''' first line, and it is subtracted again for the matrix lookup.
    ''' </summary>
    Private WertWegenLupe As Integer = 0
    Private WertA As Integer = 0
    Dim WertB As Integer = 0
    Dim WertC As Integer = 0
    Dim WertD As Integer = 0
    ''' <summary>
    ''' Longitude and latitude window FülleMatrix steps through. These are the full-map values;
    ''' LupenAnsicht narrows them around one town and ZeigeErstenQuadranten restores them.
    ''' </summary>
    Dim xA As Single = 5.9
    Dim xB As Single = 15.0
    Dim yA As Single = 47.4
    Dim yB As Single = 55.1
    Dim Z As Integer = 0
    Dim ZeigStadtSwitsch As Boolean
    Dim zs As String = ""


    ''' <summary>
    ''' On Yes, writes "0000" as the default value of a registry key under the current user. It then
    ''' closes the form, which ends the application through DLKarte_FormClosed.
    ''' </summary>
    Private Sub AktivierungLöschen()
        Dim Antwort As MsgBoxResult = MsgBox("Möchtest Du die Aktivierung löschen?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
        ' DefaultButton2 makes No the default.
        If Antwort = MsgBoxResult.Yes Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\MyAppCity", "", "0000")
            MsgBox("gelöscht!")
            Me.Close()
        End If

    End Sub


    ''' <summary>
    ''' Makes the town named SuchWort the home point: it copies the coordinates and home cell, saves
    ''' them and rebuilds the status line, so distance and direction count from it at once.
    ''' </summary>
    Private Sub AlsStandort()
        Dim Antwort As MsgBoxResult = MsgBox(SuchWort & " als Standort festlegen?", MsgBoxStyle.YesNo, "Abfrage")
        If Antwort = MsgBoxResult.Yes Then
            StandOrt = SuchWort
            For i As Integer = 0 To Ortsmax
                If Ort(i) = StandOrt Then
                    StandOrtB = b(i)
                    StandOrtL = l(i)
                    ' The home cell is the one the town's coordinates give in the normal map,
                    ' counted as FülleMatrix does, wherever the caret is. The coordinates come
                    ' from the first town with that name. If no town matches, nothing is saved.
                    StandortP = 0
                    ' Example: longitude 9.43751 with a step of about 0.0718 passes 50 values
                    ' below it, so StandortP = 50.
                    For x As Single = 5.9 To 15 Step StandardLänge
                        If x >= StandOrtL Then Exit For
                        StandortP = StandortP + 1
                    Next
                    StandortZ = 0
                    For y As Single = 47.4 To 55.1 Step StandardBreite
                        If y > StandOrtB Then Exit For
                        StandortZ = StandortZ + 1
                    Next
                    ' Mirrored as there; the status line counts rows from matrix row 6.
                    StandortZ = Math.Abs(StandortZ - 174) + 1 - 5
                    SchreibeIniDatei()
                    BaustatusZeileAuf()
                    Exit Sub
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Asks for the name display time until a whole number from 1 to 20 is given; Cancel or an
    ''' empty answer keeps the old value. Val reads only the leading number with a period as decimal
    ''' sign and Fix truncates, so "7.9" and "7,9" both give 7, and plain text gives 0, which is
    ''' refused.
    ''' </summary>
    Private Sub AnzeigeDauer()
        Dim Antwort As String
        Dim Sekunden As Double
        Do
            Antwort = InputBox("Anzeigedauer der Städtenamen in Sekunden festlegen", "Abfrage", AnzeigeDauerI.ToString)
            If Antwort = "" Then Exit Sub
            Sekunden = Val(Antwort) : Sekunden = Fix(Sekunden)
            If Sekunden > 20 Or Sekunden < 1 Then
                MsgBox("Es sind nur Werte zwischen 1 und 20 möglich!", MsgBoxStyle.Critical)
                Continue Do
            Else
                Exit Do
            End If
        Loop
        AnzeigeDauerI = Sekunden
        SchreibeIniDatei()
    End Sub


    ''' <summary>
    ''' Toggles whether a found town opens EinsteigerMld or plays its recorded name, and saves the
    ''' choice; the rising or falling sound tells which way it went.
    ''' </summary>
    Private Sub AnzeigeJaNein()
        If ZeigStadtSwitsch = True Then
            ZeigStadtSwitsch = False
            SchreibeIniDatei()
            PlaySound("runter.wav")
        Else
            ZeigStadtSwitsch = True
            SchreibeIniDatei()
            PlaySound("hoch.wav")
        End If
    End Sub


    Private Sub BaustatusZeileAuf()
        Z = MainText.GetLineFromCharIndex(MainText.GetFirstCharIndexOfCurrentLine()) + Abzeile - 5 + WertWegenLupe
        P = MainText.SelectionStart - MainText.GetFirstCharIndexOfCurrentLine() + 1 + AbSpalte
        ' Line k of the 40-cell lupe shows matrix row k + 12, and its column c shows matrix column
        ' c + 13. Z and P are raised here for the lookup and lowered again further down for
        ' display.
        If Lupe40IstAktiv Then
            Z = Z + 11
            P = P + 12
        End If
        ' Reset first, so a cell without towns leaves S0 at -1, which blocks F3 and the lupe and
        ' sets the distance to 0.
        S0 = -1
        Dim Sch As String = ""
        If MainText.Text.Length > MainText.SelectionStart Then
            Sch = MainText.Text.Substring(MainText.SelectionStart, 1)
            If Sch <> " " And Sch <> "Ÿ" Then
                Anzeige = ""
                Dim Orte As String = ""
                ' Cleared, then read back after each SetzeTausenderPunkt call as the inhabitants
                ' text.
                Prompt = ""
                ' Every matching town is collected, since several can share a cell; S0 keeps the
                ' lowest index.
                For S = 0 To Ortsmax
                    If eLinie(S) = Z + 5 - WertWegenLupe And eSpalte(S) = P Then
                        If S0 = -1 Then
                            S0 = S
                        End If
                        Orte = Orte & Ort(S) & " und "
                        SetzeTausenderPunkt(Einw(S))
                        Anzeige = Anzeige & "Name: " & Ort(S) & vbCrLf _
                        & "Längengrad: " & l(S).ToString & vbCrLf _
                        & "Breitengrad: " & b(S).ToString & vbCrLf _
                        & "Einwohner: " & Prompt & vbCrLf _
                        & vbCrLf
                    End If
                Next

                If Orte <> "" Then
                    ' Drops the trailing " und " (five characters): "A und B und " becomes "A und
                    ' B".
                    Prompt = Orte.Remove(Orte.Length - 5)
                    If ZeigStadtSwitsch = True Then
                        ZeigeStadt = True
                        EinsteigerMld.ShowDialog()
                        ZeigeStadt = False
                    Else
                        Dim Ort0 As Integer
                        Ort0 = S0

                        ' Town indexes fall into three numbered sound series. Index 0 plays
                        ' o0000003.mp3, index 5000 plays dko00193.mp3 and index 10000 plays
                        ' o3000353.mp3; the padding keeps the last 7, 5 or 6 digits.
                        If Ort0 < 4810 Then
                            Ort0 = Ort0 + 3
                            TxtName = PPSounds & "o" & ("0000000" & Ort0.ToString).Substring(Ort0.ToString.Length) & ".mp3"
                            Form1.mp3Stop(TxtName)
                            Form1.mp3Play(TxtName)
                        ElseIf Ort0 < 9650 Then
                            Ort0 = Ort0 - 4807
                            TxtName = PPSounds & "dko" & ("00000" & Ort0.ToString).Substring(Ort0.ToString.Length) & ".mp3"
                            Form1.mp3Stop(TxtName)
                            Form1.mp3Play(TxtName)
                        ElseIf Ort0 < 11100 Then
                            Ort0 = Ort0 - 9647
                            TxtName = PPSounds & "o3" & ("000000" & Ort0.ToString).Substring(Ort0.ToString.Length) & ".mp3"
                            Form1.mp3Stop(TxtName)
                            Form1.mp3Play(TxtName)
                        End If

                        ' A cell holding more than one town gets an extra tone after the first
                        ' town's name.
                        If Prompt.Contains(" und ") Then
                            PlaySound("mehrtermine.wav")
                        End If
                    End If
                End If
            End If
        End If
        Dim Ansicht As String = "Normalansicht"
        If LupeIstAktiv Then
            Ansicht = MLupe
        End If
        If Lupe40IstAktiv Then
            Ansicht = Ansicht & "40"
        End If
        If Lupe40IstAktiv Then
            Z = Z - 11
            P = P - 12
        End If
        If S0 <> -1 Then
            LuftlinienBerechnung(StandOrtL, StandOrtB, l(S0), b(S0))
        Else
            Entfernung = 0.0
        End If
        RichtungErmitteln()
        ' Catches a NaN result however the culture spells it. This happens when the town lies
        ' exactly at the home coordinates, because LuftlinienBerechnung then divides zero by zero.
        If Entfernung.ToString = "n. def." Or Entfernung.ToString = "NaN" Then Entfernung = 0
        Dim Ent As String = Entfernung.ToString
        ' Cuts to two decimals without rounding: "12,3456" becomes "12,3456" & "00" and then
        ' "12,34", and "12,3" becomes "12,30". A number without a comma stays whole.
        If Ent.Contains(",") Then
            Ent = Ent & "00"
            Ent = Ent.Substring(0, Ent.IndexOf(",") + 3)
        End If
        Ent = Ent & " km"
        ' The home name takes 17 characters. Names up to 18 long are padded or cut to 17; longer
        ' ones keep 15 characters plus "..", because Remove(17) trims the added "...  ".
        Dim stO As String = StandOrt & "               "
        If stO.Trim.Length > 18 Then stO = stO.Remove(15) & "...  "
        stO = stO.Remove(17)
        ' Distances under 0.01 km print as "0,00 km", which becomes "0 km" and then, like no town
        ' at all, " ? km".
        Ent = Ent.Replace("0,00", "0")
        If Ent = "0 km" Then Ent = " ? km"
        TxtStatus.Text = Ansicht & " - Karte " & Quadrant.ToString & " - Zeile " & Z.ToString & " Spalte " & P.ToString & vbCrLf & _
            "Ab " & stO & Ent & Richtung
    End Sub


    ''' <summary>
    ''' Dispatches a menu choice by its text. The settings entries work in any view. The population
    ''' entries rebuild the lookup arrays for the chosen Modus and then load the matching prebuilt
    ''' map at the same caret position.
    ''' </summary>
    Private Sub ContextMenu_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenu.ItemClicked
        ContextMenu.Close()
        Dim cs As String = e.ClickedItem.ToString
        If cs = MAnzeigeAutomatik Then
            AnzeigeJaNein()
            Exit Sub
        End If
        If cs = MAnzeigeDauer Then
            AnzeigeDauer()
            Exit Sub
        End If
        If cs = MBunt Then
            FarbeJaNein()
            Exit Sub
        End If
        If cs = MFinde Then
            ZeigeErstenQuadranten()
            PlaySound("Warten.wav")
            CityList.Visible = True
            CityList.Focus()
            Exit Sub
        End If
        If cs = MInfos Then
            Infos()
            Exit Sub
        End If
        If cs = MLupe Then
            Lupe40IstAktiv = False
            LupenAnsicht()
            Exit Sub
        End If
        If cs = MLupe40 Then
            Lupe40IstAktiv = True
            LupenAnsicht()
            Exit Sub
        End If
        If cs = MYAktivierungLöschen Then
            AktivierungLöschen()
            Exit Sub
        End If
        If cs = MZurück Then
            ZurückInsZentrum()
            Exit Sub
        End If
        ' The display modes load a whole prebuilt map, so the lupe is left first and the lookup
        ' arrays describe that map.
        If LupeIstAktiv Then ZeigeErstenQuadranten()
        If cs = BisTausend Then
            Modus = 1
            FülleMatrix()
            ' After ZeigeErstenQuadranten has left a lupe the caret is at 0, so the new map also
            ' starts at 0.
            Offset = MainText.SelectionStart
            ZeigeFertigeKarte()
            Exit Sub
        End If
        If cs = BisZweiEinhalbTausend Then
            Modus = 2
            FülleMatrix()
            Offset = MainText.SelectionStart
            ZeigeFertigeKarte()
            Exit Sub
        End If
        If cs = BisfünfTausend Then
            Modus = 3
            FülleMatrix()
            Offset = MainText.SelectionStart
            ZeigeFertigeKarte()
            Exit Sub
        End If
        If cs = TausendBisZehnTausend Then
            Modus = 4
            FülleMatrix()
            Offset = MainText.SelectionStart
            ZeigeFertigeKarte()
            Exit Sub
        End If
        If cs = FünfBisFünfundzwanzigTausend Then
            Modus = 5
            FülleMatrix()
            Offset = MainText.SelectionStart
            ZeigeFertigeKarte()
            Exit Sub
        End If
        If cs = ÜberfünfundzwanzigTausend Then
            Modus = 6
            FülleMatrix()
            Offset = MainText.SelectionStart
            ZeigeFertigeKarte()
            Exit Sub
        End If
        If cs = Alles Then
            Modus = 7
            FülleMatrix()
            Offset = MainText.SelectionStart
            ZeigeFertigeKarte()
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Closing this form ends the whole application.
    ''' </summary>
    Private Sub DLKarte_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Application.Exit()
    End Sub


    ''' <summary>
    ''' Reads settings and towns, builds the menu and step sizes, and fills the matrix for mode 6 in
    ''' quadrant 1; DLKarte_Shown then loads the map.
    ''' </summary>
    Private Sub DLKarte_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Orte As String()
        Dim Anzahl As Integer
        Dim Zeile As String


        LöschDieLinien()
        Do
            With My.Computer.FileSystem
                ' A missing file is recreated with defaults. A file that does not split into
                ' exactly ten fields is deleted and written anew, so Ini always has ten entries
                ' after the loop.
                If Not .FileExists(IniDatei) Then
                    .WriteAllText(IniDatei, "True\Köln, Domstadt mit Ford\6,957068\50,93811\True\3\91\15\0\0", False)
                End If
                Ini = .ReadAllText(IniDatei).Split("\")
            End With
            If Ini.Length = 10 Then Exit Do
            My.Computer.FileSystem.DeleteFile(IniDatei)
        Loop
        If Ini(0).ToString = "True" Then
            ZeigStadtSwitsch = True
        Else
            ZeigStadtSwitsch = False
        End If
        If Ini(4).ToString = "True" Then
            farbig = True
            MainText.BackColor = Color.Beige
        Else
            farbig = False
        End If
        ' Ini holds strings, so these lines parse them in the current culture, the same culture
        ' SchreibeIniDatei's ToString calls use to write them. Durations under 1 are raised to 1.
        AnzeigeDauerI = Ini(5)
        If AnzeigeDauerI < 1 Then AnzeigeDauerI = 1
        StandOrt = Ini(1).ToString
        StandOrtL = Ini(2)
        StandOrtB = Ini(3)
        StandortZ = Ini(6)
        StandortP = Ini(7)
        ' Fixed bounds of the data; their spans set every grid step below.
        LMin = 6.007969
        LMax = 14.988035
        BMin = 47.409637
        BMax = 54.85
        Länge = LMax - LMin
        Breite = BMax - BMin
        Anzahl = -1
        Zeile = ""
        CityList.Clear()
        ' Each line is name\longitude\latitude\inhabitants. Reading stops at the first empty line
        ' or at the end of the file, since a Nothing line also equals "" in VB.
        Using sr As New IO.StreamReader(KartenDatei)
            Do
                Zeile = sr.ReadLine
                If Zeile = "" Then
                    Exit Do
                Else
                    Anzahl = Anzahl + 1
                    Orte = Zeile.Split("\")
                    Ort(Anzahl) = Orte(0)
                    CityList.Items.Add(Ort(Anzahl))
                    Einw(Anzahl) = Orte(3)
                    l(Anzahl) = CSng(Orte(1))
                    b(Anzahl) = CSng(Orte(2))
                End If
            Loop
            sr.Close()
        End Using
        ' Filled only once, so a repeated Load adds no duplicate entries.
        If ContextMenu.Items.Count = 0 Then
            ContextMenu.Items.Add(BisTausend)
            ContextMenu.Items.Add(BisZweiEinhalbTausend)
            ContextMenu.Items.Add(BisfünfTausend)
            ContextMenu.Items.Add(TausendBisZehnTausend)
            ContextMenu.Items.Add(FünfBisFünfundzwanzigTausend)
            ContextMenu.Items.Add(ÜberfünfundzwanzigTausend)
            ContextMenu.Items.Add(Alles)
            ContextMenu.Items.Add(MAnzeigeAutomatik)
            ContextMenu.Items.Add(MAnzeigeDauer)
            ContextMenu.Items.Add(MBunt)
            ContextMenu.Items.Add(MFinde)
            ContextMenu.Items.Add(MInfos)
            ContextMenu.Items.Add(MLupe)
            ContextMenu.Items.Add(MLupe40)
            ContextMenu.Items.Add(MYAktivierungLöschen)
            ContextMenu.Items.Add(MZurück)
        End If
        ' Must run before FülleMatrix, which overwrites Breite and Länge with the current step.
        ' Example: the span 7.440363 gives a normal row step of about 0.0451 and a lupe row step
        ' of about 0.00897, and the lupe reaches 30 lupe steps each way.
        LupenBreite = Breite / 829
        LupenSpagatB = LupenBreite * 30
        LupenLänge = Länge / 629
        LupenSpagatL = LupenLänge * 30
        StandardBreite = Breite / 165
        StandardLänge = Länge / 125
        Modus = 6
        Quadrant = 1
        FülleMatrix()
    End Sub


    ''' <summary>
    ''' The map is loaded once the form is shown, and the status line is built directly so it is
    ''' filled before the first caret move.
    ''' </summary>
    Private Sub DLKarte_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Offset = 0
        ZeigeFertigeKarte()
        BaustatusZeileAuf()
    End Sub


    ''' <summary>
    ''' Colours the lupe text built in code: letters and '%' magenta, '=' blue, '-' dark green and
    ''' '.' left black, then a beige background for all of it. It moves the selection cell by cell,
    ''' so callers set SelectionStart afterwards.
    ''' </summary>
    Private Sub Einfärben()
        If farbig = True Then
            For i = 0 To MainText.Text.Length - 1
                Dim Zeichen As String = MainText.Text.Substring(i, 1)
                If ABisZ.Contains(Zeichen) Then
                    MainText.SelectionStart = i
                    MainText.SelectionLength = 1
                    MainText.SelectionColor = Color.Magenta
                ElseIf Zeichen = "=" Then
                    MainText.SelectionStart = i
                    MainText.SelectionLength = 1
                    MainText.SelectionColor = Color.Blue
                ElseIf Zeichen = "-" Then
                    MainText.SelectionStart = i
                    MainText.SelectionLength = 1
                    MainText.SelectionColor = Color.DarkGreen
                End If
            Next
            MainText.SelectAll()
            MainText.SelectionBackColor = Color.Beige
            MainText.SelectionLength = 0
        End If
    End Sub


    ''' <summary>
    ''' Toggles colour and reloads the current quadrant from the matching file at the same caret
    ''' place; it does nothing in a lupe. Ruhe mutes the load tone because saving already plays one.
    ''' </summary>
    Private Sub FarbeJaNein()
        If LupeIstAktiv = False Then
            Offset = MainText.SelectionStart
            If farbig = True Then
                farbig = False
                SchreibeIniDatei()
                PlaySound("runter.wav")
            Else
                farbig = True
                SchreibeIniDatei()
                PlaySound("hoch.wav")
            End If
            Ruhe = True
            ZeigeFertigeKarte()
        End If
    End Sub


    ''' <summary>
    ''' Places each town of the current band in Linie and records its cell in eLinie and eSpalte.
    ''' Columns count grid steps from xA below the longitude; rows count steps from yA up to the
    ''' latitude and are then mirrored so north is on top. MainText stays hidden meanwhile, so
    ''' MainText_SelectionChanged does not run.
    ''' </summary>
    Private Sub FülleMatrix()
        MainText.Visible = False
        Dim MaxSpalte As Integer = 0
        Dim MaxZeile As Integer = 0
        ReDim eLinie(Ortsmax)
        ReDim eSpalte(Ortsmax)
        Dim gefunden As Boolean
        Dim Spalte As Integer
        Dim Stelle As Integer
        Dim SnglLänge As Single
        Dim SnglBreite As Single
        Dim x As Single
        Dim y As Single
        Dim z1 As String
        Dim Nr As Integer
        Doppel = 0
        LöschDieLinien()
        If LupeIstAktiv = False Then
            Breite = StandardBreite
            Länge = StandardLänge
        Else
            Breite = LupenBreite
            Länge = LupenLänge
        End If
        ' Each mode sets an open band uGrenze < inhabitants < oGrenze and four symbol thresholds.
        ' Example, mode 4: 3,000 lies inside 1,000–10,000 and is at least 2,500 but under 5,000,
        ' so it becomes '-'.
        Select Case Modus
            Case 1
                oGrenze = 1000
                uGrenze = 0
                WertA = 250
                WertB = 500
                WertC = 750
                WertD = 1000
            Case 2
                oGrenze = 2500
                uGrenze = 0
                WertA = 500
                WertB = 1000
                WertC = 1750
                WertD = 2500
            Case 3
                oGrenze = 5000
                uGrenze = 0
                WertA = 1250
                WertB = 2500
                WertC = 3750
                WertD = 5000
            Case 4
                oGrenze = 10000
                uGrenze = 1000
                WertA = 2500
                WertB = 5000
                WertC = 7500
                WertD = 10000
            Case 5
                oGrenze = 25000
                uGrenze = 5000
                WertA = 10000
                WertB = 15000
                WertC = 20000
                WertD = 25000
            Case 6
                uGrenze = 25000
                oGrenze = 10000000
                WertA = 50000
                WertB = 75000
                WertC = 100000
                WertD = 10000000
            Case 7
                uGrenze = 0
                oGrenze = 10000000
                WertA = 5000
                WertB = 25000
                WertC = 50000
                WertD = 10000000
        End Select
        For Nr = 0 To Ortsmax
            If CDbl(Einw(Nr)) > uGrenze And CDbl(Einw(Nr)) < oGrenze Then
                SnglLänge = 0
                SnglBreite = 0
                Spalte = 0
                Stelle = 0
                gefunden = False
                ' Counts the steps whose x lies below the longitude; a town west of xA stops at
                ' once with 0.
                For x = xA To xB Step Länge
                    If x >= l(Nr) Then
                        gefunden = True
                        Exit For
                    Else
                        Spalte = Spalte + 1
                    End If
                Next
                ' In a lupe, a town east of the window never sets gefunden and is left out.
                If LupeIstAktiv = True Then
                    If gefunden = False Then
                        Stelle = Stelle + 1
                        GoTo weiter
                    End If
                End If
                gefunden = False
                For y = yA To yB Step Breite
                    If y > b(Nr) Then
                        gefunden = True
                        Exit For
                    Else
                        Stelle = Stelle + 1
                    End If
                Next
                ' In the normal view, subtracting 174 and taking the absolute value mirrors the
                ' count, so a higher latitude gets a lower row: 54.78 counts 164 steps and gives
                ' row |164 - 174| + 1 = 11. The lupe mirrors around 61 and moves one column right.
                If LupeIstAktiv = False Then
                    Stelle = Stelle - 174
                ElseIf gefunden = False Then
                    GoTo weiter
                Else
                    Spalte = Spalte + 1
                    Stelle = Stelle - 61
                End If
                If Stelle > MaxZeile Then
                    MaxZeile = Stelle
                End If
                If Stelle < 0 Then
                    Stelle = Stelle * -1
                End If
                Stelle = Stelle + 1
                eLinie(Nr) = Stelle
                eSpalte(Nr) = Spalte

                Symbol = ""
                If CDbl(Einw(Nr)) < WertA Then
                    Symbol = "."
                ElseIf CDbl(Einw(Nr)) < WertB Then
                    Symbol = "-"
                ElseIf CDbl(Einw(Nr)) < WertC Then
                    Symbol = "="
                ElseIf CDbl(Einw(Nr)) < WertD Then
                    Symbol = "%"
                End If
                ' More than 50,000 inhabitants replaces the symbol with the town's first letter.
                If CDbl(Einw(Nr)) > 50000 Then
                    Symbol = Ort(Nr).Substring(0, 1)
                End If
                Try
                    ' Doppel counts towns landing on a taken cell. A letter or '%' already there
                    ' is kept; any other symbol is overwritten by the later town.
                    If Symbol <> " " And Symbol <> "" Then
                        z1 = Linie(Stelle).Substring(Spalte - 1, 1)
                        If z1 <> " " Then
                            Doppel = Doppel + 1
                        End If
                        If Not ABisZ.Contains(z1) Then
                            Linie(Stelle) = Linie(Stelle).Substring(0, Spalte - 1) & Symbol & Linie(Stelle).Substring(Spalte)
                        End If
                    End If

                Catch ex As Exception
                    ' A failure here reports the town and its cell, then ends the program.
                    MsgBox(Ort(Nr) & "Zeilenlänge:" & Linie(Stelle).Length.ToString & "Zelle: " & Spalte.ToString)
                    End
                End Try
            End If
weiter:
        Next
    End Sub


    ''' <summary>
    ''' Shows in MessageForm the towns collected for the caret cell in Anzeige, plus a key to modes,
    ''' symbols and colours. On an empty or frame cell it only plays an error tone.
    ''' </summary>
    Private Sub Infos()
        ' Past the last character the caret counts as on a space. The lupe's frame holds no town.
        Dim Inf As String = (MainText.Text & " ").Substring(MainText.SelectionStart, 1)
        If Inf <> " " And Inf <> "Ÿ" Then
            Prompt = Anzeige & "Gewählter Anzeigemodus: " & Modus.ToString & vbCrLf _
                & "Je nach Größe werden die vier Symbole . - = % verwendet." & vbCrLf _
                & "Hast Du die Farbansicht gewählt, so gibt es folgende Farben:" & vbCrLf _
                & "Der " & Chr(34) & "." & Chr(34) & " ist immer schwarz." & vbCrLf _
                & "Der " & Chr(34) & "-" & Chr(34) & " ist immer dunkelgrün." & vbCrLf _
                & "Das " & Chr(34) & "=" & Chr(34) & " ist immer blau." & vbCrLf _
                & "Das " & Chr(34) & "%" & Chr(34) & " bzw. Orte über 50.000 Einwohner sind immer magenta." & vbCrLf _
                & vbCrLf _
                & BisTausend & " - <250, <500, <750, <1.000" & vbCrLf _
                & BisZweiEinhalbTausend & " - <500, <1.000, <1.750, <2.500" & vbCrLf _
                & BisfünfTausend & " - <500, <1.000, <2.500, <5.000" & vbCrLf _
                & TausendBisZehnTausend & " - >1.000, >2.500, >5.000 <10.000" & vbCrLf _
                & FünfBisFünfundzwanzigTausend & " - >5.000, >10.000, >17.500, <25.000" & vbCrLf _
                & ÜberfünfundzwanzigTausend & " - >25.000, >50.000, >75.000, >100.000" & vbCrLf _
                & Alles & " - <5.000 <25.000, <50.000, >50.000"
            MessageForm.ShowDialog()
        Else
            PlaySound("Fehlerton.wav")
        End If
    End Sub


    ''' <summary>
    ''' Clears every matrix row; FülleMatrix calls it first, so nothing from the previous mode or
    ''' window remains.
    ''' </summary>
    Private Sub LöschDieLinien()
        Dim a As Integer
        For a = 0 To Ortsmax
            Linie(a) = LeerZeile
        Next
    End Sub


    Private Sub CityList_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CityList.GotFocus
        PlaySound("Ruhe.wav")
    End Sub


    ''' <summary>
    ''' F3 makes the selected town home, Enter jumps to it on the complete map (mode 7) in the
    ''' quadrant its cell falls in, and Escape hides the list.
    ''' </summary>
    Private Sub CityList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CityList.KeyDown
        Dim a As Integer
        Select Case e.KeyData
            Case Keys.F3
                SuchWort = CityList.Items.Item(LsvIndex).Text
                AlsStandort()
            Case Keys.Enter
                Dim Maxa As Integer
                Dim Zweig As Integer
                Dim Startspalte As Integer
                PlaySound("Warten.wav")
                SuchWort = CityList.Items.Item(LsvIndex).Text
                CityList.Visible = False
                For a = 0 To Ortsmax
                    ' Only the first town with that name is used.
                    If Ort(a) = SuchWort Then
                        Modus = 7
                        FülleMatrix()
                        Zweig = 0
                        Maxa = 0
                        AbSpalte = 0
                        Abzeile = 6
                        ' Columns above 63 belong to the right-hand quadrants 4–6; rows above 131
                        ' belong to the bottom quadrants and rows above 68 to the middle ones.
                        If eSpalte(a) > 63 Then
                            AbSpalte = 63
                            Zweig = 3
                        End If
                        If eLinie(a) > 131 Then
                            ' Maxa is the text offset of the quadrant's first row. Each text row
                            ' takes 65 characters, so 4095 = 63 * 65 and 8190 = 126 * 65.
                            Maxa = 8190
                            Abzeile = 132
                            Quadrant = 3 + Zweig
                            ZeigeFertigeKarte()
                        ElseIf eLinie(a) > 68 Then
                            Maxa = 4095
                            Abzeile = 69
                            Quadrant = 2 + Zweig
                            ZeigeFertigeKarte()
                        Else
                            Quadrant = 1 + Zweig
                            ZeigeFertigeKarte()
                        End If
                        Startspalte = eSpalte(a)
                        If Zweig = 3 Then Maxa = Maxa + 63
                        MainText.Visible = True
                        MainText.SelectionStart = (eLinie(a) - 6) * 65 + Startspalte - 1 - Maxa


                        Exit Sub
                    End If
                Next
            Case Keys.Escape
                CityList.Visible = False
                MainText.Focus()
        End Select
    End Sub


    Private Sub CityList_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CityList.LostFocus
    End Sub


    ''' <summary>
    ''' Keeps the last selected index, so an emptied selection leaves LsvIndex on the previous town.
    ''' </summary>
    Private Sub CityList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CityList.SelectedIndexChanged
        Dim Liste As ListView = CType(sender, ListView)
        If Liste.SelectedIndices.Count > 0 Then
            LsvIndex = Liste.SelectedIndices(0)
        End If
    End Sub


    ''' <summary>
    ''' Puts into Entfernung the distance in km between two points given in degrees. f is the
    ''' distance on a sphere of radius 6378.137 km, and the last step corrects it with the
    ''' flattening 1/298.257. c and H are reused for new values, so the order of these lines
    ''' matters.
    ''' </summary>
    Private Sub LuftlinienBerechnung(ByVal LängengradA As Double, BreitengradA As Double, _
        ByVal LängengradB As Double, BreitengradB As Double)
        Dim Erdradius As Double = 6378.137
        Dim d As Double
        Dim a As Double
        Dim c As Double
        Dim e As Double
        Dim f As Double
        Dim G As Double
        Dim H As Double
        Dim k As Double

        d = ((BreitengradA + BreitengradB) / 2) * Math.PI / 180
        e = ((BreitengradA - BreitengradB) / 2) * Math.PI / 180
        H = ((LängengradA - LängengradB) / 2) * Math.PI / 180
        a = (Math.Cos(e) ^ 2) * (Math.Cos(H) ^ 2) + (Math.Sin(d) ^ 2) * (Math.Sin(H) ^ 2)
        c = (Math.Sin(e) ^ 2) * (Math.Cos(H) ^ 2) + (Math.Cos(d) ^ 2) * (Math.Sin(H) ^ 2)
        f = 2 * (Math.Atan((c / a) ^ 0.5)) * Erdradius
        k = ((c * a) ^ 0.5) / (Math.Atan((c / a) ^ 0.5))
        G = ((3 * k - 1) / (2 * a))
        H = ((3 * k + 1) / (2 * c))
        c = 1 / 298.257
        Entfernung = f * (1 + c * G * (Math.Sin(d) ^ 2) * (Math.Cos(e) ^ 2) - _
                            c * H * (Math.Cos(d) ^ 2) * (Math.Sin(e) ^ 2))

    End Sub


    ''' <summary>
    ''' Opens a zoomed view around the caret's town. The window reaches LupenSpagatL and
    ''' LupenSpagatB each way, FülleMatrix fills it with all towns (mode 7), and the text is built
    ''' from Linie inside a 'Ÿ' frame. Modus0 keeps the mode from before the first zoom, and the
    ''' caret lands on the centre cell.
    ''' </summary>
    Private Sub LupenAnsicht()
        Dim Sch As String = ""
        If MainText.Text.Length > MainText.SelectionStart Then
            Sch = MainText.Text.Substring(MainText.SelectionStart, 1)
            ' S0 is -1 where the cell holds no town, as on a line's end, where the character is a line
            ' feed.
            If Sch <> " " And Sch <> "Ÿ" And S0 <> -1 Then
                AbSpalte = 0
                Abzeile = 1
                xA = l(S0) - LupenSpagatL
                xB = l(S0) + LupenSpagatL
                yA = b(S0) - LupenSpagatB
                yB = b(S0) + LupenSpagatB
                If LupeIstAktiv = False Then Modus0 = Modus
                LupeIstAktiv = True
                Modus = 7
                FülleMatrix()
                Dim ZeilenText As String = ""
                ' Full lupe: matrix rows 1–61 and columns 2–61 between frame cells. Text column c
                ' shows matrix column c + 1, the column P reports.
                If Lupe40IstAktiv = False Then
                    WertWegenLupe = 5
                    Linie(1) = Rahmen
                    Linie(61) = Rahmen
                    Dim ZeileNummer As Integer
                    ZeileNummer = 1
                    Do
                        ZeilenText = ZeilenText & "Ÿ" & Linie(ZeileNummer).Substring(1, 60) & "Ÿ" & vbLf
                        ZeileNummer += 1
                    Loop Until ZeileNummer > 60
                    ZeilenText = ZeilenText & Linie(61)
                    MainText.Text = ZeilenText
                    Einfärben()
                    MainText.Visible = True
                    MainText.SelectionStart = Zentrum
                Else
                    ' 40-cell lupe: matrix rows 13–49 and columns 14–50 between frames.
                    ' BaustatusZeileAuf's +11 and +12 shift matches this slice.
                    WertWegenLupe = 5
                    ZeilenText = Rahmen40 & vbLf
                    Dim ZeileNummer As Integer
                    ZeileNummer = 13
                    Do
                        ZeilenText = ZeilenText & "Ÿ" & Linie(ZeileNummer).Substring(13, 37) & "Ÿ" & vbLf
                        ZeileNummer = ZeileNummer + 1
                    Loop Until ZeileNummer > 49

                    ZeilenText = ZeilenText & Rahmen40

                    MainText.Text = ZeilenText
                    Einfärben()
                    MainText.Visible = True
                    MainText.SelectionStart = Zentrum40
                End If
                PlaySound("kontrollton.wav")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds the direction from the home cell to the caret cell as steps left or right and up or
    ''' down, in status-line numbers. Those numbers mean another grid in a lupe, so there the text
    ''' stays empty. Singular forms come from replacements: "1 Schritte hoch" loses its 'e' and
    ''' becomes "1 Schritt hoch".
    ''' </summary>
    Private Sub RichtungErmitteln()
        Dim WE As String = ""
        Dim SO As String = ""
        Dim West As Integer = 0
        Dim Ost As Integer = 0
        Dim Süd As Integer = 0
        If StandortZ > Z Then
            Süd = StandortZ - Z
            SO = Süd.ToString & " Schritte hoch"
            If Süd = 1 Then
                SO = SO.Replace("e", "")
            End If
        End If
        If StandortZ < Z Then
            Süd = Z - StandortZ
            SO = Süd.ToString & " Schritte runter"
            If Süd = 1 Then
                SO = SO.Replace("Schritte", "Schritt")
            End If
        End If
        If StandortP < P Then
            Ost = P - StandortP
            WE = Ost.ToString & " Schritte rechts"
            If Ost = 1 Then
                WE = WE.Replace("te", "t")
            End If
        End If
        If StandortP > P Then
            West = StandortP - P
            WE = West.ToString & " Schritte links"
            If West = 1 Then
                WE = WE.Replace("e", "")
            End If
        End If
        If LupeIstAktiv = False Then

            If WE <> "" Then
                Richtung = WE
                If SO <> "" Then
                    Richtung = Richtung & ", " & SO
                End If
            ElseIf SO <> "" Then
                Richtung = SO
            End If
            ' The two parts use different words, so they are equal only when both are empty, on
            ' the home cell itself.
            If SO = WE Then
                Richtung = "Du bist am Standort!"
            End If
            Richtung = " - " & Richtung

        Else
            Richtung = ""
        End If
    End Sub


    ''' <summary>
    ''' Letter keys repeat the menu entries, the arrow keys only check the edges, and the digits 1–6
    ''' load a quadrant of the normal map at the same caret offset.
    ''' </summary>
    Private Sub MainText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MainText.KeyDown
        Select Case e.KeyData
            Case Keys.A
                AnzeigeJaNein()
            Case Keys.B
                FarbeJaNein()
            Case Keys.D
                AnzeigeDauer()
            Case Keys.L
                Lupe40IstAktiv = False
                LupenAnsicht()
            Case Keys.M
                Lupe40IstAktiv = True
                LupenAnsicht()
            Case Keys.Y
                AktivierungLöschen()
            Case Keys.Z
                ZurückInsZentrum()
            Case Keys.F1
                e.SuppressKeyPress = True
                Prompt = My.Computer.FileSystem.ReadAllText(AppPath & "easycity.txt")
                MessageForm.ShowDialog()
            Case Keys.F3
                If S0 <> -1 Then
                    SuchWort = Ort(S0)
                    AlsStandort()
                Else
                    PlaySound("Fehlerton.wav")
                End If
            Case Keys.Space
                e.SuppressKeyPress = True
                Infos()
            Case Keys.Apps
                e.SuppressKeyPress = True
                ContextMenu.Show()
                ContextMenu.Focus()
            Case Keys.F
                ZeigeErstenQuadranten()
                PlaySound("Warten.wav")
                CityList.Visible = True
                CityList.Focus()
            Case Keys.Left
                ' Column 1 is the left edge of every view, the 40-cell lupe's included.
                If (P = 64 And Quadrant > 3) Or P = 1 Then
                    e.SuppressKeyPress = True
                    PlaySound("Fehlerton.wav")
                End If
            Case Keys.Right
                If LupeIstAktiv = True Then
                    If P = 63 Or (P = 40 And Lupe40IstAktiv = True) Then
                        e.SuppressKeyPress = True
                        PlaySound("Fehlerton.wav")
                    End If
                End If
                ' The right edge is the line feed after the last cell: column 65 in quadrants 1–3
                ' and column 128 in quadrants 4–6.
                If (P = 65 And Quadrant < 4) Or P = 128 Then
                    e.SuppressKeyPress = True
                    PlaySound("Fehlerton.wav")
                End If
            Case Keys.Down
                If LupeIstAktiv = True Then
                    If Z = 61 Then
                        e.SuppressKeyPress = True
                        PlaySound("Fehlerton.wav")
                    End If
                End If
                ' Rows 63, 126 and 169 are the last rows of the top, middle and bottom quadrants.
                If Z = 63 Or Z = 126 Or Z = 169 Then
                    e.SuppressKeyPress = True
                    PlaySound("Fehlerton.wav")
                End If
            Case Keys.Up
                ' Rows 1, 64 and 127 are the first rows of the three quadrant bands; here the tone
                ' sounds but the key is not suppressed.
                If Z = 1 Or Z = 64 Or Z = 127 Then
                    PlaySound("Fehlerton.wav")
                End If
            ' Quadrants 1–3 form the left column, starting at rows 6, 69 and 132; quadrants 4–6
            ' repeat those rows from column 63 on.
            Case Keys.D1
                If LupeIstAktiv = False Then
                    Quadrant = 1
                    Offset = MainText.SelectionStart
                    AbSpalte = 0
                    Abzeile = 6
                    ZeigeFertigeKarte()
                End If
            Case Keys.D2
                If LupeIstAktiv = False Then
                    Quadrant = 2
                    Offset = MainText.SelectionStart
                    AbSpalte = 0
                    Abzeile = 69
                    ZeigeFertigeKarte()
                End If
            Case Keys.D3
                If LupeIstAktiv = False Then
                    Quadrant = 3
                    Offset = MainText.SelectionStart
                    AbSpalte = 0
                    Abzeile = 132
                    ZeigeFertigeKarte()
                End If
            Case Keys.D4
                If LupeIstAktiv = False Then
                    Quadrant = 4
                    Offset = MainText.SelectionStart
                    AbSpalte = 63
                    Abzeile = 6
                    ZeigeFertigeKarte()
                End If
            Case Keys.D5
                If LupeIstAktiv = False Then
                    Quadrant = 5
                    Offset = MainText.SelectionStart
                    AbSpalte = 63
                    Abzeile = 69
                    ZeigeFertigeKarte()
                End If
            Case Keys.D6
                If LupeIstAktiv = False Then
                    Quadrant = 6
                    Offset = MainText.SelectionStart
                    AbSpalte = 63
                    Abzeile = 132
                    ZeigeFertigeKarte()
                End If
            ' Escape leaves a lupe for the overview; outside a lupe it closes the program.
            Case Keys.Escape
                If LupeIstAktiv Then
                    ZeigeErstenQuadranten()
                Else
                    PlaySound("Warten.wav")
                    Me.Close()
                End If
        End Select
    End Sub


    Private Sub MainText_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainText.SelectionChanged
        ' Skipped while the text is hidden, as during FülleMatrix.
        If MainText.Visible = True Then BaustatusZeileAuf()
    End Sub


    ''' <summary>
    ''' Writes the settings back in the field order DLKarte_Load reads, ending with two zeros so the
    ''' file has the ten fields Load requires. An empty home name is first replaced by a fixed
    ''' default. Prompt is overwritten.
    ''' </summary>
    Private Sub SchreibeIniDatei()
        If StandOrt = "" Then
            StandOrt = "Flensburg, Stadt"
            StandOrtL = 9.43751
            StandOrtB = 54.78252
            StandortZ = 6
            StandortP = 50
        End If
        Prompt = ZeigStadtSwitsch.ToString & "\" & StandOrt & "\" & StandOrtL.ToString & "\" & StandOrtB.ToString & "\" & farbig.ToString & "\" & AnzeigeDauerI.ToString & "\" & StandortZ.ToString & "\" & StandortP.ToString & "\0\0"
        With My.Computer.FileSystem
            .WriteAllText(IniDatei, Prompt, False)
        End With
        PlaySound("kontrollton.wav")
    End Sub


    ''' <summary>
    ''' Leaves any lupe and returns to the full window, mode 6 and quadrant 1, with the caret at 0;
    ''' the town list is opened from here, so CityList_KeyDown starts from the normal grid.
    ''' </summary>
    Private Sub ZeigeErstenQuadranten()
        LupeIstAktiv = False
        Lupe40IstAktiv = False
        Modus = 6
        xA = 5.9
        xB = 15
        yA = 47.4
        yB = 55.1
        FülleMatrix()
        WertWegenLupe = 0
        AbSpalte = 0
        Abzeile = 6
        Offset = 0
        Quadrant = 1
        ZeigeFertigeKarte()
    End Sub


    ''' <summary>
    ''' Loads a prebuilt map named from colour flag, quadrant and mode, such as "True 2 6.rtf" in
    ''' the karten folder, and then restores the caret from Offset.
    ''' </summary>
    Private Sub ZeigeFertigeKarte()
        Dim Datei As String = AppPath & "karten\" & farbig.ToString & " " & Quadrant.ToString & " " & Modus.ToString & ".rtf"
        MainText.Visible = True
        MainText.LoadFile(Datei)
        MainText.Focus()
        MainText.SelectionStart = Offset
        If Ruhe = False Then PlaySound("kontrollton.wav")
        Ruhe = False
    End Sub


    Private Sub ZeigeQ(ByVal Nr As Integer)

    End Sub


    ''' <summary>
    ''' Returns the caret to the centre cell of the open lupe; outside a lupe it does nothing.
    ''' </summary>
    Private Sub ZurückInsZentrum()
        If LupeIstAktiv = True Then
            Dim Ziel As Integer = Zentrum
            If Lupe40IstAktiv Then Ziel = Zentrum40
            MainText.SelectionStart = Ziel
            PlaySound("kontrollton.wav")
        End If
    End Sub
End Class
