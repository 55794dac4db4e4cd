''' <summary>
''' Drives the map window of a running program through the Programm helper. Each test runs in its
''' own process via Prüfe, starts the program with chosen easycity.ini contents and closes the
''' welcome message through Karte(). It then sets the caret, sends keys and reads controls on the
''' program's thread. Caret positions in MainText stand for map cells, and the tests check what the
''' status line, the name window, the section keys and the display modes make of them. Ini() reads
''' easycity.ini back to show what was stored.
''' </summary>
Public Class KarteTest
    ' Caret positions: a text line is 64 cells and a line feed, from the section's first row.
    Const Flensburg As Integer = 5 * 65 + 49
    ''' <summary>
    ''' Row 27, column 14 of section 2, the home cell of both default settings (fields 91 and 15).
    ''' Section 2 starts 63 rows below section 1, so its Zeile is 27 + 63 + 1 = 91.
    ''' </summary>
    Const Köln As Integer = 27 * 65 + 14
    ''' <summary>
    ''' Row 59, column 35 of section 2, a cell that holds two towns at once.
    ''' </summary>
    Const MannheimUndLudwigshafen As Integer = 59 * 65 + 35
    ''' <summary>
    ''' The settings the program writes when easycity.ini is missing or incomplete. By their use in
    ''' these tests, the fields are: name display, home town, its two coordinates, colours, display
    ''' seconds, home row, home column, and two more fields left at 0.
    ''' </summary>
    Const Grundeinstellung As String = "True\Köln, Domstadt mit Ford\6,957068\50,93811\True\3\91\15\0\0"

    <Fact>
    Sub StatuszeileZähltVomStandort()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte(NamenTest.OhneNamen)
                               Dim Karte As DLKarte = p.Karte()
                               p.Tue(Sub() Karte.MainText.SelectionStart = Flensburg)
                               ' From the home at Zeile 91 Spalte 15 to Zeile 6 Spalte 50 it is 50
                               ' − 15 = 35 steps right and 91 − 6 = 85 steps up. A distance
                               ' appears because Flensburg lies in this cell.
                               Assert.Equal("Normalansicht - Karte 1 - Zeile 6 Spalte 50" & vbCrLf & "Ab Köln, Domstadt ..459,21 km - 35 Schritte rechts, 85 Schritte hoch", p.Lies(Function() Karte.TxtStatus.Text))
                               p.Tue(Sub() Karte.MainText.SelectionStart = 1)
                               ' Position 1 is Zeile 1 Spalte 2 and holds no town, so the distance
                               ' shows as ?. The steps are still counted: 15 − 2 = 13 left and 91
                               ' − 1 = 90 up.
                               Assert.EndsWith("Spalte 2" & vbCrLf & "Ab Köln, Domstadt .. ? km - 13 Schritte links, 90 Schritte hoch", p.Lies(Function() Karte.TxtStatus.Text))
                               ' Key 2 switches to section 2, and the caret offset is kept. On the
                               ' home cell the steps give way to the at-home text.
                               p.Drücke(Karte.MainText, Keys.D2, True)
                               p.Tue(Sub() Karte.MainText.SelectionStart = Köln)
                               Assert.Equal("Normalansicht - Karte 2 - Zeile 91 Spalte 15" & vbCrLf & "Ab Köln, Domstadt .. ? km - Du bist am Standort!", p.Lies(Function() Karte.TxtStatus.Text))
                           End Sub)
    End Sub

    <Fact>
    Sub KartenwechselBehältDieStelleUndRänderHalten()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte(NamenTest.OhneNamen)
                               Dim Karte As DLKarte = p.Karte()
                               ' Each entry holds a section key, a caret position on that
                               ' section's edge, and the arrow that would leave it. The positions
                               ' are column 0 and offset 64 (the line feed) of the first row, row
                               ' 42 (the last of the 43-row section 3), and row 0 of section 2.
                               For Each Rand As Integer() In {New Integer() {Keys.D1, 0, Keys.Left}, New Integer() {Keys.D1, 64, Keys.Right}, _
                                                             New Integer() {Keys.D3, 42 * 65, Keys.Down}, New Integer() {Keys.D4, 0, Keys.Left}, _
                                                             New Integer() {Keys.D5, 64, Keys.Right}, New Integer() {Keys.D2, 0, Keys.Up}}
                                   p.Tue(Sub() Karte.MainText.SelectionStart = Rand(1))
                                   p.Drücke(Karte.MainText, Rand(0), True)
                                   ' Chr of the key code gives the digit shown in the status, for
                                   ' example Keys.D1 = 49 and Chr(49) = "1".
                                   Assert.Contains("Karte " & Chr(Rand(0)), p.Lies(Function() Karte.TxtStatus.Text))
                                   ' Switching sections leaves the caret offset unchanged.
                                   Assert.Equal(Rand(1), p.Lies(Function() Karte.MainText.SelectionStart))
                                   ' A set SuppressKeyPress means the arrow is held at the edge.
                                   ' Of these entries, only Up on the first row of section 2 is
                                   ' not suppressed.
                                   Assert.Equal(Rand(2) <> Keys.Up, p.Drücke(Karte.MainText, Rand(2), True).SuppressKeyPress)
                               Next
                               p.Tue(Sub() Karte.MainText.SelectionStart = 1)
                               ' Off the edge, at column 1 of section 2, Left is not suppressed.
                               Assert.False(p.Drücke(Karte.MainText, Keys.Left, True).SuppressKeyPress)
                           End Sub)
    End Sub

    <Fact>
    Sub NamensfensterZeigtDieOrteDerZelle()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte()
                               Dim Karte As DLKarte = p.Karte()
                               ' Started without settings, the program has written the default
                               ' easycity.ini, with the name display on.
                               Assert.Equal(Grundeinstellung, String.Join("\", Programm.Ini()))
                               p.Drücke(Karte.MainText, Keys.D2, True)
                               ' The caret move is posted, not awaited, because moving onto a town
                               ' opens the name window, which is then awaited by type.
                               Karte.BeginInvoke(New Action(Sub() Karte.MainText.SelectionStart = MannheimUndLudwigshafen))
                               Dim Name As EinsteigerMld = p.Warte(Of EinsteigerMld)()
                               Assert.Equal("Mannheim, Universitätsstadt und Ludwigshafen am Rhein, Stadt", p.Lies(Function() Name.Txt.Text))
                               p.Tippe(Name.Txt, ChrW(27))
                               ' Character 27, Escape, closes the name window within two seconds,
                               ' before its three-second display time would.
                               Assert.True(p.Zu(Name, 2))
                               Karte.BeginInvoke(New Action(Sub() Karte.MainText.SelectionStart = Köln))
                               Name = p.Warte(Of EinsteigerMld)()
                               Assert.Equal("Köln, Stadt", p.Lies(Function() Name.Txt.Text))
                               ' Closes by itself after the display time, 3 seconds, not before.
                               Assert.False(p.Zu(Name, 1))
                               Assert.True(p.Zu(Name, 6))
                           End Sub)
    End Sub

    <Fact>
    Sub AnzeigemodusLädtSeineKarteUndFindetSeineOrte()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte(NamenTest.OhneNamen)
                               Dim Karte As DLKarte = p.Karte()
                               ' Arnis (271 inhabitants) in mode 1, Friedrichstadt (2520) in mode 3, Husum (23200) in mode 5.
                               For Each Ort As Object() In {New Object() {"1 bis 1.000 Einwohner", 8 * 65 + 56}, New Object() {"3 Städte bis 5.000 Einwohner", 14 * 65 + 44}, _
                                                            New Object() {"5 von 5.000 bis 25.000 Einwohner", 12 * 65 + 43}}
                                   ' Each of these cells is blank in the starting mode 6.
                                   Assert.Equal(" "c, p.Lies(Function() Karte.MainText.Text(Ort(1))))
                                   p.Drücke(Karte.MainText, Keys.Apps, True)
                                   Assert.True(p.Lies(Function() Karte.ContextMenu.Visible))
                                   ' Wähle picks the menu item whose text matches exactly, so
                                   ' these strings must equal the item texts.
                                   p.Wähle(Karte.ContextMenu, Ort(0))
                                   p.Tue(Sub() Karte.MainText.SelectionStart = Ort(1))
                                   Assert.NotEqual(" "c, p.Lies(Function() Karte.MainText.Text(Ort(1))))
                                   ' No ? in the status shows that the town in the cell was found
                                   ' and its distance given.
                                   Assert.DoesNotContain("?", p.Lies(Function() Karte.TxtStatus.Text))
                                   ' Going back to mode 6 restores the starting state, so the next
                                   ' entry's cell starts blank again.
                                   p.Wähle(Karte.ContextMenu, "6 Über 25.000 Einwohner")
                               Next
                           End Sub)
    End Sub

    <Fact>
    Sub NamenUndFarbeWerdenUmgeschaltetUndGemerkt()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte(NamenTest.OhneNamen)
                               Dim Karte As DLKarte = p.Karte()
                               ' Mono shows no colours of a loaded map; the lupe colours its letters as the setting says.
                               Dim LupenFarbe As Func(Of Integer) = Function()
                                                                        Karte.MainText.SelectionStart = Flensburg
                                                                        p.Drücke(Karte.MainText, Keys.L, True)
                                                                        Karte.MainText.Select(Karte.MainText.Text.IndexOf("F"), 1)
                                                                        Return Karte.MainText.SelectionColor.ToArgb
                                                                    End Function
                               ' B switches the colours on: field 4 goes from False to True.
                               p.Drücke(Karte.MainText, Keys.B, True)
                               Assert.Equal("True", Programm.Ini(4))
                               Assert.Equal(Color.Magenta.ToArgb, p.Lies(LupenFarbe))
                               ' With the lupe still open from LupenFarbe, B changes nothing. The
                               ' setting stays True and the lupe's frame of Ÿ is still shown.
                               p.Drücke(Karte.MainText, Keys.B, True)
                               Assert.Equal("True", Programm.Ini(4))
                               Assert.Contains("Ÿ", p.Lies(Function() Karte.MainText.Text))
                               ' Escape leaves the lupe; only after that does B switch the colours
                               ' off.
                               p.Drücke(Karte.MainText, Keys.Escape, True)
                               p.Drücke(Karte.MainText, Keys.B, True)
                               Assert.Equal("False", Programm.Ini(4))
                               Assert.NotEqual(Color.Magenta.ToArgb, p.Lies(LupenFarbe))
                               ' A switches the name display, field 0, from False to True.
                               p.Drücke(Karte.MainText, Keys.A, True)
                               Assert.Equal("True", Programm.Ini(0))
                           End Sub)
    End Sub

    <Fact>
    Sub AnzeigedauerNimmtNurEinsBisZwanzig()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte()
                               Dim Karte As DLKarte = p.Karte()
                               ' Each wrong value (zero, above twenty, or not a number) brings the
                               ' same message, then the question again. The first round answers 7
                               ' and the later rounds cancel.
                               For Each Falsch As String In {"0", "21", "abc"}
                                   p.Drücke(Karte.MainText, Keys.D)
                                   p.Antworte(p.Warte(Of Form)("Abfrage"), Falsch)
                                   Assert.Equal("Es sind nur Werte zwischen 1 und 20 möglich!", p.Beantworte(p.Warte(Of Form)("easycity"), DialogResult.OK))
                                   Dim Abfrage As Form = p.Warte(Of Form)("Abfrage")
                                   p.Antworte(Abfrage, If(Falsch = "0", "7", Nothing))
                                   Assert.True(p.Zu(Abfrage))
                               Next
                               ' Cancelling the repeated question keeps the 7 stored in the first
                               ' round.
                               Assert.Equal("7", Programm.Ini(5))
                               p.Drücke(Karte.MainText, Keys.D)
                               ' An empty answer leaves the display time at 7. With the name
                               ' display on, the name window's timer then runs 7 × 1000 = 7000 ms.
                               p.Antworte(p.Warte(Of Form)("Abfrage"), "")
                               Karte.BeginInvoke(New Action(Sub() Karte.MainText.SelectionStart = Flensburg))
                               Dim Name As EinsteigerMld = p.Warte(Of EinsteigerMld)()
                               Assert.Equal(7000, p.Lies(Function() Name.Timer1.Interval))
                           End Sub)
    End Sub

    <Fact>
    Sub FalscheEinstellungenWerdenErsetzt()
        Programm.Prüfe(Me, Sub()
                               ' Settings with only two fields are replaced at start by the
                               ' complete defaults.
                               Dim p As Programm = Programm.Starte("False\Flensburg, Stadt")
                               p.Karte()
                               Assert.Equal(Grundeinstellung, String.Join("\", Programm.Ini()))
                           End Sub)
    End Sub
End Class
