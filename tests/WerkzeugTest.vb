''' <summary>
''' Exercises the map's tools on a running program: the two lupes, the town list, setting the home,
''' the information and manual windows, and removing the activation. Each test runs in its own
''' process through Programm.Prüfe and drives the program from the test thread. Keys that open a
''' modal window are sent without waiting, and that window is then awaited by type or title and
''' answered. Results are read from the status line, MainText, easycity.ini or the registry.
''' </summary>
Public Class WerkzeugTest
    ''' <summary>
    ''' Row 5, column 49 of section 1: Zeile 6 Spalte 50, Flensburg's cell.
    ''' </summary>
    Const Flensburg As Integer = 5 * 65 + 49
    ''' <summary>
    ''' Row 15, column 58 of section 1: Zeile 16 Spalte 59, Kiel's cell.
    ''' </summary>
    Const Kiel As Integer = 15 * 65 + 58

    <Fact>
    Sub LupeVergrößertUmDenOrt()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte(NamenTest.OhneNamen)
                               Dim Karte As DLKarte = p.Karte()
                               ' At a line's end, on its line feed, no town is magnified.
                               p.Tue(Sub() Karte.MainText.SelectionStart = 64)
                               ' L on a line feed finds no town, so the view stays normal.
                               p.Drücke(Karte.MainText, Keys.L, True)
                               Assert.StartsWith("Normalansicht", p.Lies(Function() Karte.TxtStatus.Text))
                               p.Tue(Sub() Karte.MainText.SelectionStart = Flensburg)
                               ' Each entry gives a key, the caret position of Flensburg's letter
                               ' in that lupe, the expected start of the status, and the width of
                               ' the lupe's top line. L gives a 62-cell lupe, M a 40-cell one.
                               For Each Lupe As Object() In {New Object() {Keys.L, 1984, "Lupenansicht - Karte 1 - Zeile 32 Spalte 32", 62}, _
                                                             New Object() {Keys.M, 820, "Lupenansicht40 - Karte 1 - Zeile 21 Spalte 20", 40}}
                                   p.Drücke(Karte.MainText, Lupe(0), True)
                                   Assert.StartsWith(Lupe(2), p.Lies(Function() Karte.TxtStatus.Text))
                                   ' The lupe's first line is a frame of Ÿ as wide as the lupe.
                                   Assert.Equal(New String("Ÿ"c, Lupe(3)), p.Lies(Function() Karte.MainText.Lines(0)))
                                   ' The town's letter sits in the lupe's middle line. For the
                                   ' 40-cell lupe, 820 = 801 + 19 is column 20 of the line that
                                   ' starts at 801, matching Spalte 20 in the status.
                                   Assert.Equal("F"c, p.Lies(Function() Karte.MainText.Text(Lupe(1))))
                                   p.Tue(Sub() Karte.MainText.SelectionStart = 100)
                                   ' After the caret was moved away to 100, Z puts it back on the
                                   ' town's letter.
                                   p.Drücke(Karte.MainText, Keys.Z, True)
                                   Assert.Equal(Lupe(1), p.Lies(Function() Karte.MainText.SelectionStart))
                               Next
                               ' The frame holds no town to inform about.
                               p.Tue(Sub() Karte.MainText.SelectionStart = 0)
                               p.Drücke(Karte.MainText, Keys.Space)
                               Assert.Null(p.Warte(Of MessageForm)(Sekunden:=1))
                               ' The 40-cell lupe's edges: the line in the middle starts at 801, and its end is column 40.
                               p.Tue(Sub() Karte.MainText.SelectionStart = 801 + 12)
                               ' Offset 12 is column 13 of the middle line, not an edge, so Left
                               ' passes. Offset 39 is column 40, the right edge, so Right is held
                               ' there.
                               Assert.False(p.Drücke(Karte.MainText, Keys.Left, True).SuppressKeyPress)
                               p.Tue(Sub() Karte.MainText.SelectionStart = 801 + 39)
                               Assert.True(p.Drücke(Karte.MainText, Keys.Right, True).SuppressKeyPress)
                               ' Escape returns to the normal view of the same section and removes
                               ' the frame.
                               p.Drücke(Karte.MainText, Keys.Escape, True)
                               Assert.StartsWith("Normalansicht - Karte 1", p.Lies(Function() Karte.TxtStatus.Text))
                               Assert.DoesNotContain("Ÿ", p.Lies(Function() Karte.MainText.Text))
                               ' A display mode chosen in the lupe shows the whole map and finds its towns.
                               p.Tue(Sub() Karte.MainText.SelectionStart = Flensburg)
                               p.Drücke(Karte.MainText, Keys.L, True)
                               p.Wähle(Karte.ContextMenu, "7 Komplette Übersicht")
                               p.Tue(Sub() Karte.MainText.SelectionStart = Flensburg)
                               ' The status again counts from the home in Köln, giving the same
                               ' 459,21 km as the normal view.
                               Assert.StartsWith("Normalansicht - Karte 1 - Zeile 6 Spalte 50" & vbCrLf & "Ab Köln, Domstadt ..459,21 km", p.Lies(Function() Karte.TxtStatus.Text))
                           End Sub)
    End Sub

    <Fact>
    Sub FindenSpringtZurStadt()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte()
                               Dim Karte As DLKarte = p.Karte()
                               ' Without settings the name display is on, so choosing a town from
                               ' the list also shows its name window.
                               p.Drücke(Karte.MainText, Keys.F, True)
                               Dim Liste As String() = p.Lies(Function() Karte.CityList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                               ' The list holds 43 towns, in the order the current culture sorts
                               ' strings.
                               Assert.Equal(43, Liste.Length)
                               Assert.Equal(Liste.OrderBy(Function(n) n, StringComparer.CurrentCulture), Liste)
                               p.Tue(Sub() Karte.CityList.Items(Array.IndexOf(Liste, "Berlin, Stadt")).Selected = True)
                               ' Enter is sent without waiting because it opens the name window. A
                               ' typed space closes that window.
                               p.Drücke(Karte.CityList, Keys.Enter)
                               Dim Name As EinsteigerMld = p.Warte(Of EinsteigerMld)()
                               Assert.Equal("Berlin, Stadt", p.Lies(Function() Name.Txt.Text))
                               p.Tippe(Name.Txt, " "c)
                               Assert.True(p.Zu(Name))
                               ' Berlin lies in section 4, the top right. Its Spalte 105 counts
                               ' across the whole map, since the right-hand sections start at
                               ' column 64.
                               Assert.StartsWith("Normalansicht - Karte 4 - Zeile 56 Spalte 105", p.Lies(Function() Karte.TxtStatus.Text))
                               p.Drücke(Karte.MainText, Keys.F, True)
                               p.Drücke(Karte.CityList, Keys.Escape, True)
                               ' Escape on the list hides it.
                               Assert.False(p.Lies(Function() Karte.CityList.Visible))
                           End Sub)
    End Sub

    <Fact>
    Sub StandortWirdFestgelegt()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte(NamenTest.OhneNamen)
                               Dim Karte As DLKarte = p.Karte()
                               p.Drücke(Karte.MainText, Keys.F3, True)
                               ' The map opens at Zeile 1 Spalte 1, where no town lies, so F3 asks
                               ' nothing.
                               Assert.Null(p.Warte(Of Form)("Abfrage", 1))
                               p.Tue(Sub() Karte.MainText.SelectionStart = Flensburg)
                               p.Drücke(Karte.MainText, Keys.F3)
                               Dim Frage As Form = p.Warte(Of Form)("Abfrage")
                               Assert.Equal("Flensburg, Stadt als Standort festlegen?", p.Beantworte(Frage, DialogResult.Yes))
                               Assert.True(p.Zu(Frage))
                               Assert.EndsWith("Du bist am Standort!", p.Lies(Function() Karte.TxtStatus.Text))
                               ' Yes stores Flensburg as the home: its name and two coordinates,
                               ' with Zeile 6 and Spalte 50 in fields 6 and 7. The other fields
                               ' keep their values.
                               Assert.Equal("False\Flensburg, Stadt\9,43751\54,78252\False\3\6\50\0\0", String.Join("\", Programm.Ini()))
                               p.Tue(Sub() Karte.MainText.SelectionStart = Kiel)
                               ' From Zeile 6 Spalte 50 to Kiel at Zeile 16 Spalte 59 it is 59 −
                               ' 50 = 9 steps right and 16 − 6 = 10 steps down.
                               Assert.EndsWith("Ab Flensburg, Stadt 68,34 km - 9 Schritte rechts, 10 Schritte runter", p.Lies(Function() Karte.TxtStatus.Text))
                               ' From the lupe the home is the town's cell in the map, not the caret's in the lupe.
                               p.Drücke(Karte.MainText, Keys.L, True)
                               p.Drücke(Karte.MainText, Keys.F3)
                               Frage = p.Warte(Of Form)("Abfrage")
                               p.Beantworte(Frage, DialogResult.Yes)
                               Assert.True(p.Zu(Frage))
                               p.Drücke(Karte.MainText, Keys.Escape, True)
                               Assert.Equal("Kiel, Landeshauptstadt\10,13489\54,32133\False\3\16\59", String.Join("\", Programm.Ini().Skip(1).Take(7)))
                               ' From the list, answered No: nothing changes. (Mono's list takes F3 as a search
                               ' for "r" first and selects the first town with R.)
                               p.Drücke(Karte.MainText, Keys.F, True)
                               p.Tue(Sub() Karte.CityList.Items(16).Selected = True)
                               p.Drücke(Karte.CityList, Keys.F3)
                               Frage = p.Warte(Of Form)("Abfrage")
                               ' The expected question is built from the selection as it stands
                               ' after F3, since that key may change it.
                               Assert.Equal(p.Lies(Function() Karte.CityList.SelectedItems(0).Text) & " als Standort festlegen?", p.Beantworte(Frage, DialogResult.No))
                               Assert.True(p.Zu(Frage))
                               ' No leaves Kiel as the home.
                               Assert.Equal("Kiel, Landeshauptstadt", Programm.Ini(1))
                           End Sub)
    End Sub

    <Fact>
    Sub InformationenNennenDieOrteDerZelle()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte(NamenTest.OhneNamen)
                               Dim Karte As DLKarte = p.Karte()
                               ' At the end of the text no cell lies under the caret, so Space
                               ' opens no window.
                               p.Tue(Sub() Karte.MainText.SelectionStart = Karte.MainText.TextLength)
                               p.Drücke(Karte.MainText, Keys.Space, True)
                               Assert.Null(p.Warte(Of MessageForm)(Sekunden:=1))
                               p.Drücke(Karte.MainText, Keys.D2, True)
                               ' The Mannheim cell of section 2 holds two towns. The information
                               ' lists each town's name, coordinates and inhabitants, and the
                               ' current display mode.
                               p.Tue(Sub() Karte.MainText.SelectionStart = 59 * 65 + 35)
                               p.Drücke(Karte.MainText, Keys.Space)
                               Dim Info As MessageForm = p.Warte(Of MessageForm)()
                               Dim Text As String = p.Lies(Function() Info.Rtf.Text)
                               For Each Zeile As String In {"Name: Mannheim, Universitätsstadt", "Längengrad: 8,466", "Breitengrad: 49,4875", "Einwohner: 315.554", _
                                                            "Name: Ludwigshafen am Rhein, Stadt", "Einwohner: 172.253", "Gewählter Anzeigemodus: 6", "6 Über 25.000 Einwohner - >25.000"}
                                   Assert.Contains(Zeile, Text)
                               Next
                               ' The window stays open until a key closes it, here Escape on its
                               ' text.
                               Assert.False(p.Zu(Info, 1))
                               p.Drücke(Info.Rtf, Keys.Escape)
                               Assert.True(p.Zu(Info))
                           End Sub)
    End Sub

    <Fact>
    Sub AnleitungSpringtVonAbschnittZuAbschnitt()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte(NamenTest.OhneNamen)
                               Dim Karte As DLKarte = p.Karte()
                               p.Drücke(Karte.MainText, Keys.F1)
                               Dim Anleitung As MessageForm = p.Warte(Of MessageForm)()
                               Dim Text As String = p.Lies(Function() Anleitung.Rtf.Text)
                               Assert.StartsWith("## Anleitung zu EasyCity", Text)
                               Assert.False(p.Zu(Anleitung, 1))
                               Dim Abschnitte As New List(Of Integer)
                               Do
                                   ' Each F4 moves the caret to the next ## and sets the
                                   ' accessible name to the text from there on. The loop ends once
                                   ' the jump wraps back to position 0.
                                   p.Drücke(Anleitung.Rtf, Keys.F4, True)
                                   Abschnitte.Add(p.Lies(Function() Anleitung.Rtf.SelectionStart))
                                   Assert.Equal(Text.Substring(Abschnitte.Last), p.Lies(Function() Anleitung.Rtf.AccessibleName))
                               Loop Until Abschnitte.Last = 0
                               ' Splitting on ## gives one piece more than there are markers, so
                               ' the jumps met every section once.
                               Assert.Equal(Text.Split({"##"}, StringSplitOptions.None).Length - 1, Abschnitte.Count)
                               Assert.All(Abschnitte, Sub(i) Assert.Equal("##", Text.Substring(i, 2)))
                               p.Drücke(Anleitung.Rtf, Keys.L, True)
                               ' L in the manual shows a text that contains Testtext.
                               Assert.Contains("Testtext", p.Lies(Function() Anleitung.Rtf.Text))
                               ' Space closes the manual.
                               p.Drücke(Anleitung.Rtf, Keys.Space)
                               Assert.True(p.Zu(Anleitung))
                           End Sub)
    End Sub

    <Fact>
    Sub AktivierungWirdNurNachJaGelöscht()
        Programm.Prüfe(Me, Sub()
                               Dim Schlüssel As String = "HKEY_CURRENT_USER\Software\MyAppCity"
                               ' The registry key's default value is set to 1234 first, so any
                               ' change to it can be seen.
                               Microsoft.Win32.Registry.SetValue(Schlüssel, "", "1234")
                               Dim p As Programm = Programm.Starte(NamenTest.OhneNamen)
                               Dim Karte As DLKarte = p.Karte()
                               For Each Antwort As DialogResult In {DialogResult.No, DialogResult.Yes}
                                   ' Y is sent without waiting because it opens a message box,
                                   ' which is answered below.
                                   p.Drücke(Karte.MainText, Keys.Y)
                                   Dim Frage As Form = p.Warte(Of Form)("easycity")
                                   Assert.Equal("Möchtest Du die Aktivierung löschen?", p.Beantworte(Frage, Antwort))
                                   Assert.True(p.Zu(Frage))
                                   ' After No the value is still 1234.
                                   If Antwort = DialogResult.No Then Assert.Equal("1234", Microsoft.Win32.Registry.GetValue(Schlüssel, "", Nothing))
                               Next
                               ' After Yes a second message confirms the removal. OK on it ends
                               ' the program, and the value then reads 0000.
                               Assert.Equal("gelöscht!", p.Beantworte(p.Warte(Of Form)("easycity"), DialogResult.OK))
                               Assert.True(p.Beendet())
                               Assert.Equal("0000", Microsoft.Win32.Registry.GetValue(Schlüssel, "", Nothing))
                           End Sub)
    End Sub
End Class
