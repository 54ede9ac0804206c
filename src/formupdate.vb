''' <summary>
''' Runs a two-step update for the application through one shared downloader. The check button
''' fetches the country, satellite and webcam lists for the current language into the config folder,
''' along with a version answer. The update button fetches the installer cab into the application
''' folder. Each button sets Mode before starting the download. The single Completed handler reads
''' Mode to decide whether to interpret the version answer or to hand the cab to the system opener
''' and quit.
''' </summary>
Public Class formupdate

    ''' <summary>
    ''' Holds either "CHECK" or "UPDATE". It is written by whichever button started the current
    ''' download and read when the download ends, so it always refers to the most recent Start.
    ''' </summary>
    Dim Mode As String

    Private WithEvents Downloader As FileDownloader = New pocketwindV4.FileDownloader(False)

    Private Sub Bupdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bupdate.Click
        infos.Text = "Pocket télécharge la mise à jour..." & vbCrLf
        infos.Text &= "Dès la fin du téléchargement," & vbCrLf & "l'installation se lancera automatiquement."
        Mode = "UPDATE"
        ' The mouse stays locked until downloader_Completed calls unlockmouse. A download that
        ' never completes leaves the form locked.
        lockmouse(True)
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True
        With Downloader
            ' The same downloader is reused for both modes, so its finished flag and file list are
            ' reset before each new batch.
            .fini = False
            .Files.Clear()
            .LocalDirectory = cheminCourant & "\"
            .Files.Add(New FileDownloader.FileInfo("http://www.downloads.example/download.aspx?fichier=pocketwind4.cab", "pocketwind4.cab"))
            .Start()
        End With

    End Sub
    Private Sub Bcheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bcheck.Click
        Mode = "CHECK"


        ' Stays "FR" when the current language matches none of the four cases below.
        Dim Langue As String = "FR"
        Select Case LangageCourant
            Case Constantes.enumlangage.langage_francais
                Langue = "FR"
            Case Constantes.enumlangage.langage_americain
                Langue = "US"
            Case Constantes.enumlangage.langage_espagnol
                Langue = "ES"
            Case Constantes.enumlangage.langage_allemand
                Langue = "DE"

        End Select

        Bcheck.Enabled = False

        lockmouse(True)

        infos.Text = "Vérification en cours..."
        ProgressBar1.Visible = True
        With Downloader
            .fini = False
            .Files.Clear()
            .LocalDirectory = cheminCourant & "\config\"
            ' The saved file name includes the current language value, so lists for different
            ' languages are kept as separate files.
            .Files.Add(New FileDownloader.FileInfo(ServeurHTML(Configuration.serveur) & "getpays.aspx?langue=" & Langue, "pays" & LangageCourant & ".xml"))
            .Files.Add(New FileDownloader.FileInfo(ServeurHTML(Configuration.serveur) & "getsatellites.aspx?langue=" & Langue, "satellites" & LangageCourant & ".xml"))
            .Files.Add(New FileDownloader.FileInfo(ServeurHTML(Configuration.serveur) & "getwebcams.aspx?langue=" & Langue, "webcams" & LangageCourant & ".xml"))
            ' The running assembly version is sent to the server. Its reply is stored as
            ' version.txt and read back in downloader_Completed.
            .Files.Add(New FileDownloader.FileInfo(ServeurHTML(Configuration.serveur) & "getversion.aspx?version=" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString, "version.txt"))
            .Start()
        End With

    End Sub

    Private Sub downloader_Completed() Handles Downloader.Completed

        debugme("download completed " & Mode)

        unlockmouse()
        ProgressBar1.Visible = False

        If Mode = "CHECK" Then

            Dim sr As System.IO.StreamReader
            Dim reponse As String
            Dim fichier As String
            fichier = cheminCourant & "\config\version.txt"

            reponse = ""
            If System.IO.File.Exists(fichier) = True Then

                sr = New System.IO.StreamReader(fichier)
                reponse = sr.ReadToEnd
                sr.Close()
                ' The answer is deleted after reading. A later check whose download fails then
                ' reports "Impossible" instead of reusing a stale reply.
                System.IO.File.Delete(fichier)

                ' An exact "OK" means the version is current. Any other content is shown to the
                ' user as the number of the newer version.
                If reponse = "OK" Then
                    infos.Text = "Version à jour !"
                    Bcheck.Visible = True
                    Bcheck.Enabled = True
                Else
                    infos.Text = "Votre version est " & _
                    System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
                    infos.Text &= ". Une nouvelle version " & reponse & " est disponible. " & _
                    "Pour lancer le téléchargement et l'installation, cliquez sur le bouton UPDATE."
                    Bupdate.Visible = True
                    Bcheck.Visible = False
                End If
            Else
                infos.Text = "Impossible de vérifier la mise à jour"
                Bcheck.Visible = True
                Bcheck.Enabled = True
            End If
        Else
            ' The system's opener (xdg-open on this host) hands the .cab to its installer.
            System.Diagnostics.Process.Start("xdg-open", """" & (cheminCourant & "\pocketwind4.cab").Replace("\"c, IO.Path.DirectorySeparatorChar) & """")
            ' Quits immediately after starting the opener. The installer runs as a separate
            ' process.
            Application.Exit()
        End If

    End Sub

    Private Sub downloader_FileDownloadAttempting() Handles Downloader.FileDownloadAttempting
        debugme("download Attempting " & Downloader.CurrentFile.Path.ToString)

        If Not Downloader.IsFini Then
        End If
    End Sub

    Private Sub downloader_FileDownloadSucceeded() Handles Downloader.FileDownloadSucceeded

        debugme("download Succeeded")


        If Not Downloader.IsFini Then

        End If
    End Sub

    Private Sub downloader_FileDownloadFailed() Handles Downloader.FileDownloadFailed
        debugme("download Failed")
    End Sub

    Private Sub downloader_ProgressChanged() Handles Downloader.ProgressChanged
        debugme("download ProgressChanged")
        If Mode = "UPDATE" Then
        End If

        Try
            ' Any exception from reading the percentage or setting the bar is ignored, including a
            ' value outside the bar's range. Progress display therefore never interrupts the
            ' download.
            ProgressBar1.Value = CInt(Downloader.CurrentFilePercentage(0))
        Catch ex As Exception
        End Try

    End Sub

End Class
