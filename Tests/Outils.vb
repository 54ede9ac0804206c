Imports System.Net
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a fresh application folder, the French strings, the server stand-in as
''' proxy, and the finger (mouse events raised as the system raises them).
''' </summary>
Module Outils
    Private ReadOnly Origine As String = cheminCourant
    Private Serveur As Process

    ''' <summary>
    ''' A new empty application folder holding the config files the program ships, made current,
    ''' then set up by init as each start does.
    ''' </summary>
    Function Dossier(Optional ByVal demarre As Boolean = True) As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "pocketwind-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(d, "config"))
        For Each f As String In Directory.GetFiles(Path.Combine(Origine, "config"), "*.xml")
            If Not Path.GetFileName(f).StartsWith("config") And Not Path.GetFileName(f).StartsWith("favoris") Then File.Copy(f, Path.Combine(d, "config", Path.GetFileName(f)))
        Next
        For Each s As String In {"generated", "images", "sons", "xml"}
            Directory.CreateDirectory(Path.Combine(d, s))
        Next
        cheminCourant = d
        If demarre Then
            Dim demarrage As New init
        End If
        Return d
    End Function

    ''' <summary>
    ''' The program keeps the strings of the first language loaded; the tests use French.
    ''' </summary>
    Sub Francais()
        LangageCourant = 1
        Try
            langage.TXT(0).ToString()
        Catch ex As ArgumentOutOfRangeException
            langage.initlangage()
        End Try
        Configuration.vent = "NDS"
        Configuration.temp = "C"
        Configuration.data = 60
        Configuration.favoris = 8
        Echelle = 1
    End Sub

    ''' <summary>
    ''' Starts the server stand-in once and makes it the proxy of every request, as http_proxy does
    ''' for the program.
    ''' </summary>
    Sub AvecServeur()
        If Serveur Is Nothing Then
            Dim port As Integer = New Random().Next(20000, 40000)
            Dim exe As String = Path.GetFullPath(Path.Combine(Origine, "..", "..", "..", "stubs", "server", "bin", "Debug", "ServerStub.exe"))
            Serveur = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Serveur.StandardOutput.ReadLine()
            ' The tests run in a domain of their own, unloaded when they end.
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Serveur.Kill()
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
        End If
        Configuration.serveur = 1
    End Sub

    ''' <summary>
    ''' Fetches one page of the data server into the application folder with the program's
    ''' downloader, as Form1.AddDownload names it.
    ''' </summary>
    Sub Telecharge(ByVal page As String, ByVal RepLocal As String, ByVal Fichier As String)
        Dim d As New FileDownloader(True)
        d.LocalDirectory = cheminCourant & "\"
        d.Files.Add(New FileDownloader.FileInfo(ServeurHTML(Configuration.serveur) & page, RepLocal & "\" & Fichier))
        d.Start()
        Assert.True(File.Exists(Path.Combine(cheminCourant, RepLocal, Fichier)), page)
    End Sub

    ''' <summary>
    ''' Raises a mouse event on a control through its protected OnMouseDown, OnMouseMove or
    ''' OnMouseUp, with the left button down as a finger is.
    ''' </summary>
    Sub Doigt(ByVal c As Control, ByVal geste As String, ByVal x As Integer, ByVal y As Integer)
        Dim m As MethodInfo = GetType(Control).GetMethod("OnMouse" & geste, BindingFlags.Instance Or BindingFlags.NonPublic)
        m.Invoke(c, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ''' <summary>
    ''' Lets the message loop run until the condition holds or ten seconds have passed.
    ''' </summary>
    Function Attendre(ByVal condition As Func(Of Boolean)) As Boolean
        Dim fin As Date = Now.AddSeconds(10)
        While Not condition() And Now < fin
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return condition()
    End Function
End Module
