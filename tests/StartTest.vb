''' <summary>
''' Checks the start of the program. The welcome message waits for Enter, the map then opens at the
''' first cell, and Escape ends the program. Without dk.dat, the program shows a message and ends
''' its whole process.
''' </summary>
Public Class StartTest
    <Fact>
    Sub StartZeigtWillkommenUndDannDieKarte()
        Programm.Prüfe(Me, Sub()
                               Dim p As Programm = Programm.Starte()
                               Dim Willkommen As MessageForm = p.Warte(Of MessageForm)()
                               Assert.Contains("Willkommen bei", p.Lies(Function() Willkommen.Rtf.Text))
                               ' It waits for the user, also when the window manager moves the focus.
                               Assert.False(p.Zu(Willkommen, 1))
                               Dim Karte As DLKarte = p.Karte()
                               ' Zeile 1 Spalte 1 is caret position 0 of section 1.
                               Assert.StartsWith("Normalansicht - Karte 1 - Zeile 1 Spalte 1", p.Lies(Function() Karte.TxtStatus.Text))
                               p.Drücke(Karte.MainText, Keys.Escape)
                               Assert.True(p.Beendet())
                           End Sub)
    End Sub

    <Fact>
    Sub OhneDkDatVerweigertDenStart()
        ' Ohne names dk.dat, so the test runs in a temporary folder of links to the program folder
        ' that lacks that file. Only the test process's console output comes back.
        Dim Ausgabe As String = Programm.Prüfe(Me, Sub()
                                                       Dim p As Programm = Programm.Starte()
                                                       Dim Meldung As Form = p.Warte(Of Form)("easycity")
                                                       Console.WriteLine(p.Beantworte(Meldung, DialogResult.OK))
                                                       ' After OK the program ends itself, and with it this process.
                                                       Threading.Thread.Sleep(20000)
                                                       Console.WriteLine("noch da")
                                                   End Sub, Ohne:="dk.dat")
        Assert.Contains("Eine Programmdatei fehlt", Ausgabe)
        ' The missing "noch da" shows that the process ended during the 20-second sleep, after OK.
        Assert.DoesNotContain("noch da", Ausgabe)
    End Sub
End Class
