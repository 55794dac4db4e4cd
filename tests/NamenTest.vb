''' <summary>
''' With the name display off, moving the caret onto a town plays its recording. The test points
''' MCI_PROTOKOLL at a temporary file and reads the mciSendString lines found there to see which
''' files were played and in what order.
''' </summary>
Public Class NamenTest
    ''' <summary>
    ''' easycity.ini with the name display and the colours off.
    ''' </summary>
    Public Const OhneNamen As String = "False\Köln, Domstadt mit Ford\6,957068\50,93811\False\3\91\15\0\0"

    <Fact>
    Sub OhneNamensanzeigeSpieltDerOrtSeinenNamen()
        Programm.Prüfe(Me, Sub()
                               Dim Protokoll As String = Path.GetTempFileName()
                               Environment.SetEnvironmentVariable("MCI_PROTOKOLL", Protokoll)
                               Dim p As Programm = Programm.Starte(OhneNamen)
                               Dim Karte As DLKarte = p.Karte()
                               ' Kiel, index 1, in line 15, column 59; then Flensburg, index 0, line 5, column 50.
                               p.Tue(Sub() Karte.MainText.SelectionStart = 15 * 65 + 58)
                               p.Tue(Sub() Karte.MainText.SelectionStart = 5 * 65 + 49)
                               Dim Zeilen As String() = File.ReadAllLines(Protokoll)
                               ' Kiel has index 1, so its file is o followed by 1 + 3 = 4 in seven
                               ' digits, o0000004.mp3. Flensburg's index 0 gives o0000003.mp3.
                               Dim Kiel As Integer = Array.FindIndex(Zeilen, Function(z) z.EndsWith("sounds\o0000004.mp3") And z.StartsWith("mciSendString: play MyAlias"))
                               Dim Flensburg As Integer = Array.FindIndex(Zeilen, Function(z) z.EndsWith("sounds\o0000003.mp3") And z.StartsWith("mciSendString: play MyAlias"))
                               Assert.InRange(Kiel, 0, Zeilen.Length)
                               Assert.True(Flensburg > Kiel)
                               ' A close of the alias must come between the two play commands, so
                               ' the first recording is closed before the second one plays.
                               Assert.Contains("mciSendString: close MyAlias = 0", Zeilen.Skip(Kiel).Take(Flensburg - Kiel))
                           End Sub)
    End Sub
End Class
