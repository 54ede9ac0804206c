Imports System.Net
Imports System.Threading

''' <summary>
''' Tests of the downloader against a local HTTP listener, and of the connection manager.
''' </summary>
Public Class TelechargementTests

    ''' <summary>
    ''' A small HTTP server on 127.0.0.1 answering /a and /b, and 404 for anything else.
    ''' </summary>
    Private Function Ecoute(ByRef adresse As String) As HttpListener
        ' The range 40000 to 50000 stays clear of the 20000 to 40000 range AvecServeur picks from.
        Dim port As Integer = New Random().Next(40000, 50000)
        Dim l As New HttpListener
        l.Prefixes.Add("http://127.0.0.1:" & port & "/")
        l.Start()
        adresse = "http://127.0.0.1:" & port & "/"
        Dim boucle As New Thread(Sub()
                                     While l.IsListening
                                         Try
                                             Dim ctx As HttpListenerContext = l.GetContext()
                                             ' CChar keeps the first letter of the path, so /a
                                             ' returns 20000 "a" bytes and /absent returns a body
                                             ' of "a" bytes with status 404.
                                             Dim nom As String = ctx.Request.Url.AbsolutePath.Trim("/"c)
                                             Dim corps() As Byte = Text.Encoding.UTF8.GetBytes(New String(CChar(nom), 20000))
                                             ctx.Response.StatusCode = If(nom = "a" Or nom = "b", 200, 404)
                                             ctx.Response.ContentLength64 = corps.Length
                                             ctx.Response.OutputStream.Write(corps, 0, corps.Length)
                                             ctx.Response.Close()
                                         Catch ex As Exception
                                         End Try
                                     End While
                                 End Sub)
        ' As a background thread, the loop does not keep the test process alive.
        boucle.IsBackground = True
        boucle.Start()
        Return l
    End Function

    ''' <summary>
    ''' Starts the downloader from a thread with a form's message loop, as the program does, and
    ''' notes its events in order.
    ''' </summary>
    Private Function Telecharger(ByVal d As FileDownloader) As List(Of String)
        Dim evenements As New List(Of String)
        AddHandler d.FileDownloadAttempting, Sub() evenements.Add("attempt " & d.CurrentFile.Name)
        AddHandler d.FileDownloadSucceeded, Sub() evenements.Add("ok " & d.CurrentFile.Name)
        AddHandler d.FileDownloadFailed, Sub() evenements.Add("failed " & d.CurrentFile.Name)
        ' Progress is logged only when the current file reaches 100 percent, giving one "100" per
        ' successful file.
        AddHandler d.ProgressChanged, Sub() If d.CurrentFilePercentage(0) = 100 Then evenements.Add("100")
        AddHandler d.Completed, Sub() evenements.Add("completed " & d.IsFini)
        ' The downloader is started where a form's message loop context is current, as under the
        ' program, and Attendre pumps that loop.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' fini is reset before Start; IsFini being false right after Start shows that Start
        ' returns before the work is done.
        d.fini = False
        d.Start()
        Assert.False(d.IsFini)
        ' The wait ends when the last logged event is the completion.
        Assert.True(Attendre(Function() evenements.Count > 0 AndAlso evenements(evenements.Count - 1).StartsWith("completed")))
        Return evenements
    End Function

    <Fact>
    Sub DeuxFichiersSontEcritsSousLeDossierLocalDansLOrdre()
        Dim adresse As String = Nothing
        Dim l As HttpListener = Ecoute(adresse)
        Dim d As String = Dossier()
        Try
            Dim f As New FileDownloader(False)
            f.LocalDirectory = cheminCourant & "\"
            f.Files.Add(New FileDownloader.FileInfo(adresse & "a", "xml\a.txt"))
            f.Files.Add(New FileDownloader.FileInfo(adresse & "b", "xml\b.txt"))
            ' Each file is attempted, reaches 100 and succeeds before the next one starts, and the
            ' completion comes last.
            Assert.Equal({"attempt xml\a.txt", "100", "ok xml\a.txt", "attempt xml\b.txt", "100", "ok xml\b.txt", "completed True"}, Telecharger(f))
            Assert.Equal(New String("a"c, 20000), File.ReadAllText(Path.Combine(d, "xml", "a.txt")))
            Assert.Equal(New String("b"c, 20000), File.ReadAllText(Path.Combine(d, "xml", "b.txt")))

            ' Xgps names the folder without its last separator.
            Dim g As New FileDownloader(False)
            ' Without a trailing separator, gps.txt still ends up inside the xml folder.
            g.LocalDirectory = cheminCourant & "\xml"
            g.Files.Add(New FileDownloader.FileInfo(adresse & "b", "gps.txt"))
            Telecharger(g)
            Assert.True(File.Exists(Path.Combine(d, "xml", "gps.txt")))
        Finally
            ' Stopping the listener frees its port and ends its thread, even if an assertion
            ' failed.
            l.Stop()
        End Try
    End Sub

    <Fact>
    Sub UnFichierManquantEchoueEtLesAutresSuivent()
        Dim adresse As String = Nothing
        Dim l As HttpListener = Ecoute(adresse)
        Dim d As String = Dossier()
        Try
            Dim f As New FileDownloader(False)
            f.LocalDirectory = cheminCourant & "\"
            f.Files.Add(New FileDownloader.FileInfo(adresse & "absent", "xml\absent.txt"))
            f.Files.Add(New FileDownloader.FileInfo(adresse & "a", "xml\a.txt"))
            Dim e As List(Of String) = Telecharger(f)
            ' The 404 yields a failure without a 100, the next file still downloads, and
            ' completion still reports True.
            Assert.Equal({"attempt xml\absent.txt", "failed xml\absent.txt", "attempt xml\a.txt", "100", "ok xml\a.txt", "completed True"}, e)
            ' No file is written for the failed download, although its response carried a body.
            Assert.False(File.Exists(Path.Combine(d, "xml", "absent.txt")))
            Assert.True(File.Exists(Path.Combine(d, "xml", "a.txt")))
        Finally
            l.Stop()
        End Try
    End Sub

    <Fact>
    Sub LaConnexionSEtablitEtSeCoupe()
        ' Connect has to report success before Disconnect is called.
        Assert.True(connexionmanager.Connect())
        connexionmanager.Disconnect()
    End Sub
End Class
