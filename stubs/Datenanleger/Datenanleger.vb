' Stand-in for the recorded sounds and the 84 prebuilt maps that the EasyCity installation brings
' along, which can't be had. Given the program folder, it writes blank placeholders into sounds\
' (the town names by the numbering of DLKarte.BaustatusZeileAuf, and the signal sounds) and the
' maps into karten\, built from dk.dat with DLKarte's own FülleMatrix and Einfärben.
Module Datenanleger
    Const AnzahlSounds As Integer = 11095
    ReadOnly Signaltöne As String() = {"Ruhe.wav", "Warten.wav", "erstesdatenfeld.wav", "Fehlerton.wav", _
        "kontrollton.wav", "hoch.wav", "runter.wav", "mehrtermine.wav"}

    Sub Main(ByVal args As String())
        Dim Ordner As String = Path.GetFullPath(args(0))
        LegeSoundsAn(Path.Combine(Ordner, "sounds"))
        LegeKartenAn(Ordner)
    End Sub

    ''' <summary>
    ''' Name of the recording of a town index, as BaustatusZeileAuf numbers it.
    ''' </summary>
    Function SoundName(ByVal Index As Integer) As String
        If Index < 4810 Then Return "o" & (Index + 3).ToString("0000000") & ".mp3"
        If Index < 9650 Then Return "dko" & (Index - 4807).ToString("00000") & ".mp3"
        Return "o3" & (Index - 9647).ToString("000000") & ".mp3"
    End Function

    Sub LegeSoundsAn(ByVal Ordner As String)
        Directory.CreateDirectory(Ordner)
        Dim Namen As New List(Of String)(Signaltöne)
        Do While Namen.Count < AnzahlSounds
            Namen.Add(SoundName(Namen.Count - Signaltöne.Length))
        Loop
        For Each Name As String In Namen
            File.WriteAllBytes(Path.Combine(Ordner, Name), New Byte() {})
        Next
    End Sub

    Sub LegeKartenAn(ByVal Ordner As String)
        Dim Programm As Assembly = GetType(easycity.DLKarte).Assembly
        Dim Alle As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Programm.GetType("easycity.Module1").GetField("AppPath").SetValue(Nothing, Ordner & "\")
        Dim IniDatei As String = Path.Combine(Ordner, "easycity.ini")
        Dim IniWarDa As Boolean = File.Exists(IniDatei)
        Dim Karte As New easycity.DLKarte()
        Dim Art As Type = Karte.GetType()
        ' The load reads dk.dat into the town arrays; it writes a default easycity.ini, which is
        ' not left behind.
        Art.GetMethod("DLKarte_Load", Alle).Invoke(Karte, New Object() {Nothing, EventArgs.Empty})
        If Not IniWarDa Then File.Delete(IniDatei)
        Dim Text As RichTextBox = Art.GetProperty("MainText", Alle).GetValue(Karte, Nothing)
        Directory.CreateDirectory(Path.Combine(Ordner, "karten"))
        For Each farbig As Boolean In New Boolean() {False, True}
            Art.GetField("farbig", Alle).SetValue(Karte, farbig)
            For Modus As Integer = 1 To 7
                Art.GetField("Modus", Alle).SetValue(Karte, Modus)
                Art.GetMethod("FülleMatrix", Alle).Invoke(Karte, Nothing)
                Dim Linie As String() = Art.GetField("Linie", Alle).GetValue(Karte)
                For Quadrant As Integer = 1 To 6
                    ' Sections 1 to 3 take columns 1 to 64, 4 to 6 columns 64 to 127; rows 6 to
                    ' 68, 69 to 131 and 132 to 174.
                    Dim AbSpalte As Integer = If(Quadrant > 3, 63, 0)
                    Dim Abzeile As Integer = New Integer() {6, 69, 132}((Quadrant - 1) Mod 3)
                    Dim Bis As Integer = New Integer() {68, 131, 174}((Quadrant - 1) Mod 3)
                    Dim Zeilen As New List(Of String)
                    For Zeile As Integer = Abzeile To Bis
                        Zeilen.Add(Linie(Zeile).Substring(AbSpalte, 64))
                    Next
                    Text.Text = String.Join(vbLf, Zeilen.ToArray())
                    Art.GetMethod("Einfärben", Alle).Invoke(Karte, Nothing)
                    Text.SaveFile(Path.Combine(Ordner, "karten", farbig.ToString & " " & Quadrant & " " & Modus & ".rtf"))
                Next
            Next
        Next
    End Sub
End Module
