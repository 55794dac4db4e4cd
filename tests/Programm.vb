Imports System.Runtime.CompilerServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs EasyCity as its start does. The program takes its folder from the path of the running
''' executable, so each test runs again in a process of its own, started from this test build's
''' folder: there easycity.exe lies beside the data and the stand-in's sounds\ and karten\.
''' </summary>
Public Class Programm
    Private Shared ImEigenenProzess As Boolean
    Private Const Bestanden As String = "Test bestanden."
    Private Fehler As Exception

    Public Shared ReadOnly Property Ordner As String
        Get
            Return Path.GetDirectoryName(GetType(Programm).Assembly.Location)
        End Get
    End Property

    ''' <summary>
    ''' The test's own process: runs the test, then ends, whatever windows the program still shows.
    ''' </summary>
    Shared Sub Main(ByVal args As String())
        ImEigenenProzess = True
        Dim Art As Type = GetType(Programm).Assembly.GetType(args(0))
        Try
            Art.GetMethod(args(1)).Invoke(Activator.CreateInstance(Art), Nothing)
        Catch ex As Reflection.TargetInvocationException
            Console.Error.WriteLine(ex.InnerException)
            Environment.Exit(1)
        End Try
        ' Mono's finalizers may still fail while the process ends; the test has passed by then.
        Console.WriteLine(Bestanden)
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Runs the calling test in a process of its own and gives back what it wrote. Ohne leaves a
    ''' file out of the program folder.
    ''' </summary>
    Public Shared Function Prüfe(ByVal Test As Object, ByVal Ablauf As Action, Optional ByVal Ohne As String = "", _
                                 <CallerMemberName> Optional ByVal Name As String = "") As String
        If ImEigenenProzess Then
            Ablauf()
            Return ""
        End If
        Dim Start As String = LegeAn(Ohne)
        Dim Info As New ProcessStartInfo("mono", "--debug """ & Path.Combine(Start, "easycity.Tests.exe") & """ " & Test.GetType.FullName & " " & Name)
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True
        Info.RedirectStandardError = True
        Try
            Using Kind As Process = Process.Start(Info)
                Dim Ausgabe As Threading.Tasks.Task(Of String) = Kind.StandardOutput.ReadToEndAsync()
                Dim Fehlerausgabe As Threading.Tasks.Task(Of String) = Kind.StandardError.ReadToEndAsync()
                If Not Kind.WaitForExit(120000) Then Kind.Kill()
                Kind.WaitForExit()
                If Not Ausgabe.Result.Contains(Bestanden) Then
                    Assert.True(Kind.ExitCode = 0, Ausgabe.Result & Fehlerausgabe.Result)
                    Assert.DoesNotContain("Unhandled Exception", Fehlerausgabe.Result)
                End If
                Return Ausgabe.Result
            End Using
        Finally
            If Ohne <> "" Then Process.Start("rm", "-rf """ & Start & """").WaitForExit()
        End Try
    End Function

    ''' <summary>
    ''' Lays sounds\ and karten\ by the stand-in once and removes easycity.ini, so the start writes
    ''' its default. Without a file, the folder is a copy of links to all others.
    ''' </summary>
    Private Shared Function LegeAn(ByVal Ohne As String) As String
        If Not Directory.Exists(Path.Combine(Ordner, "karten")) Then
            Reflection.Assembly.Load("Datenanleger").EntryPoint.Invoke(Nothing, New Object() {New String() {Ordner}})
        End If
        File.Delete(Path.Combine(Ordner, "easycity.ini"))
        If Ohne = "" Then Return Ordner
        Dim Kopie As String = Path.Combine(Path.GetTempPath(), "easycity-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Kopie)
        For Each Eintrag As String In Directory.GetFileSystemEntries(Ordner)
            If Path.GetFileName(Eintrag) <> Ohne And Path.GetFileName(Eintrag) <> "easycity.ini" Then
                Process.Start("ln", "-s """ & Eintrag & """ """ & Kopie & """").WaitForExit()
            End If
        Next
        Return Kopie
    End Function

    ''' <summary>
    ''' Starts the program as easycity.exe does, on a thread of its own; with the settings given,
    ''' easycity.ini holds them first.
    ''' </summary>
    Public Shared Function Starte(Optional ByVal Einstellungen As String = Nothing) As Programm
        If Einstellungen IsNot Nothing Then File.WriteAllText(Path.Combine(Ordner, "easycity.ini"), Einstellungen)
        Dim p As New Programm
        Dim Lauf As New Thread(Sub()
                                   Try
                                       Dim Anwendung As New Global.easycity.My.MyApplication
                                       Anwendung.Run(New String() {})
                                   Catch ex As Exception
                                       p.Fehler = ex
                                   End Try
                               End Sub)
        Lauf.SetApartmentState(ApartmentState.STA)
        Lauf.IsBackground = True
        Lauf.Start()
        Return p
    End Function

    ''' <summary>
    ''' Closes the welcome message with Enter and returns the map, once shown.
    ''' </summary>
    Public Function Karte() As DLKarte
        Drücke(Warte(Of MessageForm)().Rtf, Keys.Enter)
        Return Warte(Of DLKarte)()
    End Function

    ''' <summary>
    ''' The visible open form of that type (and title, where given); Nothing after the time is up.
    ''' </summary>
    Public Function Warte(Of T As Form)(Optional ByVal Titel As String = Nothing, Optional ByVal Sekunden As Integer = 20) As T
        Dim Ende As Date = Now.AddSeconds(Sekunden)
        Do While Now < Ende
            Dim f As T = Lies(Function() Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible And (Titel Is Nothing OrElse x.Text = Titel)))
            If f IsNot Nothing Then Return f
            Thread.Sleep(100)
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Evaluates on the program's thread.
    ''' </summary>
    Public Function Lies(Of T)(ByVal Wert As Func(Of T)) As T
        Do
            If Fehler IsNot Nothing Then Throw New Exception("Programm abgebrochen", Fehler)
            Dim Ziel As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.IsHandleCreated)
            If Ziel IsNot Nothing Then Return Ziel.Invoke(Wert)
            Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>
    ''' Does on the program's thread and waits for it.
    ''' </summary>
    Public Sub Tue(ByVal Handlung As Action)
        Lies(Function()
                 Handlung()
                 Return True
             End Function)
    End Sub

    ''' <summary>
    ''' A key pressed on a control, as its KeyDown handler gets it. Without Warten it returns at
    ''' once, since the key may open a modal window.
    ''' </summary>
    Public Function Drücke(ByVal Ziel As Control, ByVal Taste As Keys, Optional ByVal Warten As Boolean = False) As KeyEventArgs
        Dim Args As New KeyEventArgs(Taste)
        Dim Handlung As Action = Sub() Löse(Ziel, GetType(Control), "OnKeyDown", Args)
        If Warten Then Tue(Handlung) Else Ziel.BeginInvoke(Handlung)
        Return Args
    End Function

    ''' <summary>
    ''' Raises an event of a control through its protected On method, as Windows Forms does.
    ''' </summary>
    Private Shared Sub Löse(ByVal Ziel As Control, ByVal Art As Type, ByVal Methode As String, ByVal Args As EventArgs)
        Art.GetMethod(Methode, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Ziel, New Object() {Args})
    End Sub

    ''' <summary>
    ''' A character typed into a control, as its KeyPress handler gets it.
    ''' </summary>
    Public Sub Tippe(ByVal Ziel As Control, ByVal Zeichen As Char)
        Ziel.BeginInvoke(New Action(Sub() Löse(Ziel, GetType(Control), "OnKeyPress", New KeyPressEventArgs(Zeichen))))
    End Sub

    ''' <summary>
    ''' Chooses a context menu item as a click does: the menu raises ItemClicked.
    ''' </summary>
    Public Sub Wähle(ByVal Menü As ToolStrip, ByVal Eintrag As String)
        Menü.BeginInvoke(New Action(Sub() Löse(Menü, GetType(ToolStrip), "OnItemClicked", New ToolStripItemClickedEventArgs(Menü.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = Eintrag)))))
    End Sub

    ''' <summary>
    ''' Answers an input box (InputBox) with the text, or cancels it where the text is Nothing.
    ''' </summary>
    Public Sub Antworte(ByVal Abfrage As Form, ByVal Text As String)
        Abfrage.BeginInvoke(New Action(Sub()
                                           If Text IsNot Nothing Then Abfrage.Controls.OfType(Of TextBox).First.Text = Text
                                           Abfrage.Controls.OfType(Of Button).First(Function(b) b.Text = If(Text Is Nothing, "Cancel", "OK")).PerformClick()
                                       End Sub))
    End Sub

    ''' <summary>
    ''' Whether a form closed within the time.
    ''' </summary>
    Public Function Zu(ByVal Fenster As Form, Optional ByVal Sekunden As Integer = 10) As Boolean
        Dim Ende As Date = Now.AddSeconds(Sekunden)
        Do While Lies(Function() Fenster.Visible) And Now < Ende
            Thread.Sleep(100)
        Loop
        Return Not Lies(Function() Fenster.Visible)
    End Function

    ''' <summary>
    ''' The fields of easycity.ini.
    ''' </summary>
    Public Shared Function Ini() As String()
        Return File.ReadAllText(Path.Combine(Ordner, "easycity.ini")).Split("\"c)
    End Function

    ''' <summary>
    ''' The text of a message box (MsgBox), answered with that result.
    ''' </summary>
    Public Function Beantworte(ByVal Meldung As Form, ByVal Antwort As DialogResult) As String
        Dim Text As String = Lies(Function() Meldung.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Meldung))
        Meldung.BeginInvoke(New Action(Sub() Meldung.DialogResult = Antwort))
        Return Text
    End Function

    ''' <summary>
    ''' Whether all of the program's windows closed within the time, as they do when it ends.
    ''' (Under Xvfb the ended message loop may wait for one more X event before it returns.)
    ''' </summary>
    Public Function Beendet(Optional ByVal Sekunden As Integer = 20) As Boolean
        Dim Ende As Date = Now.AddSeconds(Sekunden)
        Do Until Application.OpenForms.Count = 0 Or Now > Ende
            Thread.Sleep(100)
        Loop
        If Fehler IsNot Nothing Then Throw New Exception("Programm abgebrochen", Fehler)
        Return Application.OpenForms.Count = 0
    End Function
End Class
