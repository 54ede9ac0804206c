' Polls a GPS receiver once a second, tracks the satellites it reports, and renders a skinned
' status bitmap with a sky plot, signal bars and the formatted coordinates. When a valid fix lies
' at least 5 km from the last reported one, it redraws, raises Located, slows polling to ten
' seconds and asks the server for the town at that position through a FileDownloader. The download
' completion handler reads the saved answer and splits it into a code and a town. It then redraws
' with the town name and raises VilleFound. The constructor opens the device and starts the timer.
' Dispose stops the timer, closes the device and releases the bitmap, after which BMP returns
' Nothing.
Imports Microsoft.WindowsMobile.Samples.Location
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices


Public Class Xgps

    Public Delegate Sub LocatedEventHandler(ByVal latitude As Double, ByVal longitude As Double)
    Public Event Located As LocatedEventHandler

    ''' <summary>
    ''' One satellite as kept between ticks; IsOn is True when the satellite was last reported in
    ''' the solution, not only in view.
    ''' </summary>
    Private Structure unSat
        Dim ID As Integer
        Dim Elevation As Integer
        Dim Azimuth As Integer
        Dim SignalStrength As Integer
        Dim IsOn As Boolean
    End Structure

    ''' <summary>
    ''' Largest elevation seen so far; it never decreases and is the divisor that scales every sky
    ''' plot radius.
    ''' </summary>
    Dim ElevationMax As Integer = 0
    ''' <summary>
    ''' Slot 0 is an empty placeholder with ID 0. draw starts at index 1, and AddSatellite drops ID
    ''' 0, so that slot never matches a real satellite.
    ''' </summary>
    Dim LesSats(0) As unSat
    Dim TheGPS As Gps
    Dim TimeOut As Integer = 0
    Dim IsTimeOut As Boolean = False

    Private Const MinuteTimeOut As Integer = 15
    Private WithEvents downloader As FileDownloader
    Dim DeviceName As String = "Recherche du GPS en cours..."
    Dim servicestate As String
    Dim NBsat As String = "aucun"
    Dim Latitude As String = "?°?'?''"
    Dim Longitude As String = "?°?'?''"
    ''' <summary>
    ''' Last position reported through Located; because these start at (0,0), the first valid fix is
    ''' normally more than 5 km away and is reported at once.
    ''' </summary>
    Dim OldLatitude As Double = 0
    Dim OldLongitude As Double = 0


    Dim _BMP As Bitmap = Nothing
    ''' <summary>
    ''' Skin drawn at the top of each rendering; _BMP gets its width and is 100 px taller, which
    ''' leaves room for the town name below.
    ''' </summary>
    Dim TBMP As Bitmap = moduleglobal.Skin.getskin("gps")
    Dim WithEvents T As Windows.Forms.Timer

    Dim _Ville As String = ""
    Dim _Code As String = ""

    ''' <summary>
    ''' Also serves as the loop variable of both For Each loops in T_timer.
    ''' </summary>
    Dim Sat As New Microsoft.WindowsMobile.Samples.Location.Satellite

    Public ReadOnly Property BMP() As Bitmap
        Get
            Return _BMP
        End Get
    End Property

    ''' <summary>
    ''' Draws once before any data arrives so BMP is usable immediately, then starts polling every
    ''' 1000 ms and opens the device.
    ''' </summary>
    Public Sub New()
        TheGPS = New Gps
        draw()

        '' Time
        T = New Windows.Forms.Timer
        T.Interval = 1000
        T.Enabled = True
        Me.TheGPS.Open()
    End Sub

    Public Sub Dispose()
        If Not T Is Nothing Then
            T.Enabled = False
        End If
        If TheGPS.Opened Then
            TheGPS.Close()
        End If
        TheGPS = Nothing

        Sat = Nothing
        If Not _BMP Is Nothing Then
            _BMP.Dispose()
            _BMP = Nothing
        End If
    End Sub

    Private Sub draw()
        Dim i, c As Integer


        ' Each draw builds a new bitmap and disposes the previous one first, so a bitmap obtained
        ' from BMP is only valid until the next redraw.
        If Not _BMP Is Nothing Then _BMP.Dispose()
        _BMP = New Bitmap(TBMP.Width, TBMP.Height + 100)
        Dim G As Graphics = Graphics.FromImage(_BMP)
        G.Clear(CouleurFond)
        G.DrawImage(TBMP, 0, 0)

        If IsTimeOut Then
            dessin.DrawTxt(G, 0, 30, "Géolocalisation impossible", Color.Red, 12, FontStyle.Bold, StringAlignment.Center, , , , True)
            dessin.DrawTxt(G, 0, 80, "Pocketwind n'a pas réussi à obtenir", Color.White, 9, , StringAlignment.Center)
            dessin.DrawTxt(G, 0, 105, "les coordonnées du GPS dans le temps", Color.White, 9, , StringAlignment.Center)
            dessin.DrawTxt(G, 0, 130, "imparti. Si tu veux ré-essayer, clique", Color.White, 9, , StringAlignment.Center)
            dessin.DrawTxt(G, 0, 155, "sur Fermer pour revenir à l'accueil et", Color.White, 9, , StringAlignment.Center)
            dessin.DrawTxt(G, 0, 180, "slide à nouveau vers le haut.", Color.White, 9, , StringAlignment.Center)

        Else
            G.FillEllipse(Brushes.White, New Rectangle(84, 84, 10, 10))
            ' The highest elevation seen lands 57 px from (84,84); half of it lands 28.5 px away.
            ' The azimuth, in degrees clockwise from north, puts north up and east to the right.
            For i = 1 To LesSats.Length - 1
                ' With elevation equal to ElevationMax, azimuth 90 puts the dot's corner at about
                ' (141, 84), right of the centre, and azimuth 0 puts it at (84, 27), straight up.
                ' The fill and the outline use the same coordinates.
                G.FillEllipse(IIf(LesSats(i).IsOn, Brushes.Green, Brushes.Red), _
                                New Rectangle(84 + (LesSats(i).Elevation / ElevationMax * 57 * Math.Sin(deg2rad(LesSats(i).Azimuth))), 84 - (LesSats(i).Elevation / ElevationMax * 57 * Math.Cos(deg2rad(LesSats(i).Azimuth))), 8, 8))
                G.DrawEllipse(IIf(LesSats(i).IsOn, Pens.DarkGreen, Pens.DarkRed), _
                                New Rectangle(84 + (LesSats(i).Elevation / ElevationMax * 57 * Math.Sin(deg2rad(LesSats(i).Azimuth))), 84 - (LesSats(i).Elevation / ElevationMax * 57 * Math.Cos(deg2rad(LesSats(i).Azimuth))), 8, 8))

                ' Row i of the list sits 13 px below row i-1, starting at y 8. The gray bar is 90
                ' px wide, so a SignalStrength of 100 fills it at 0.9 px per unit.
                dessin.DrawTxt(G, 175, 8 + ((i - 1) * 13), LesSats(i).ID, Color.Gray, 5)
                G.FillRectangle(Brushes.Gray, 194, 14 + ((i - 1) * 13), 90, 5)
                G.FillRectangle(Brushes.DarkCyan, 194, 14 + ((i - 1) * 13), CInt(0.9 * LesSats(i).SignalStrength), 5)
            Next
            ' Pads the list to 12 rows. With 5 satellites LesSats.Length is 6, so rows 6 to 12
            ' show "??" and an empty bar. With 12 or more satellites this loop does not run.
            For c = LesSats.Length To 12
                dessin.DrawTxt(G, 175, 8 + ((c - 1) * 13), "??", Color.Gray, 5)
                G.FillRectangle(Brushes.Gray, 194, 14 + ((c - 1) * 13), 90, 5)
            Next

            dessin.DrawTxt(G, 300, 10, "Latitude", Color.Gray, 5, , StringAlignment.Far, 135)
            dessin.DrawTxt(G, 300, 27, Latitude, Color.White, 7, , StringAlignment.Far, 135)
            dessin.DrawTxt(G, 300, 47, "Longitude", Color.Gray, 5, , StringAlignment.Far, 135)
            dessin.DrawTxt(G, 300, 64, Longitude, Color.White, 7, , StringAlignment.Far, 135)

            ' Town name under the skin; it stays empty until a server answer sets _Ville.
            dessin.DrawTxt(G, 0, TBMP.Height + 10, _Ville, Color.Orange, 14, FontStyle.Bold, StringAlignment.Center, OriginalWidth, , , True)


        End If
        G.Dispose()

    End Sub

    ''' <summary>
    ''' Each tick reads one position snapshot; nothing happens while the device is not open.
    ''' </summary>
    Private Sub T_timer() Handles T.Tick
        Dim zStat As String = ""
        If TheGPS.Opened Then
            'GPS is open
            Dim myPosition As GpsPosition = TheGPS.GetPosition()
            DeviceName = TheGPS.GetDeviceState.FriendlyName & " " & TheGPS.GetDeviceState.DeviceState.ToString

            If myPosition.SatellitesInViewValid = True Then
                If myPosition.SatelliteCountValid Then
                    zStat = zStat & " Vus=" & myPosition.GetSatellitesInView.Length
                    ' Satellites in view are stored with IsOn False. Those in the solution are
                    ' stored afterwards with IsOn True, so this order lets a satellite that is in
                    ' use end up green.
                    For Each Sat In myPosition.GetSatellitesInView
                        AddSatellite(Sat, False)
                    Next
                End If
            End If
            If myPosition.SatellitesInSolutionValid Then
                zStat = zStat & " Sol=" & myPosition.GetSatellitesInSolution.Length
                For Each Sat In myPosition.GetSatellitesInSolution
                    AddSatellite(Sat, True)
                Next
            End If

            If myPosition.LatitudeValid Then
                ' Builds text such as 48°51'24.123'' N: whole degrees and minutes, then seconds
                ' cut to three decimals, so 24.1238 gives 24.123. If a later fix is invalid, the
                ' text keeps its previous value.
                Latitude = Int(myPosition.LatitudeInDegreesMinutesSeconds.Degrees) & "°"
                Latitude = Latitude & Int(myPosition.LatitudeInDegreesMinutesSeconds.Minutes) & "'"
                Latitude = Latitude & Int(myPosition.LatitudeInDegreesMinutesSeconds.Seconds * 1000) / 1000 & "''"

                If myPosition.LatitudeInDegreesMinutesSeconds.IsPositive Then
                    Latitude = Latitude & " N"
                Else
                    Latitude = Latitude & " S"
                End If
            End If

            If myPosition.LongitudeValid Then
                ' Same format for longitude; the letter O marks west.
                Longitude = Int(myPosition.LongitudeInDegreesMinutesSeconds.Degrees) & "°"
                Longitude = Longitude & Int(myPosition.LongitudeInDegreesMinutesSeconds.Minutes) & "'"
                Longitude = Longitude & Int(myPosition.LongitudeInDegreesMinutesSeconds.Seconds * 1000) / 1000 & "''"
                If myPosition.LongitudeInDegreesMinutesSeconds.IsPositive Then
                    Longitude = Longitude & " E"
                Else
                    Longitude = Longitude & " O"
                End If
            End If

            If myPosition.SatelliteCountValid Then
                zStat = zStat & " Count=" & myPosition.SatelliteCount
            End If

            ' Si Position valide
            If myPosition.LatitudeValid And myPosition.LongitudeValid Then
                ' Distance in kilometres from the last reported point; movement under 5 km skips
                ' the report, the redraw and the town lookup.
                If distance(OldLatitude, OldLongitude, myPosition.Latitude, myPosition.Longitude, "K") >= 5 Then

                    draw()

                    RaiseEvent Located(myPosition.Latitude, myPosition.Longitude)
                    debugme("Position valide")
                    ' Once a position is reported, polling drops from once a second to once every
                    ' ten seconds; nothing shown sets it back.
                    Me.T.Interval = 10000
                    OldLatitude = myPosition.Latitude
                    OldLongitude = myPosition.Longitude

                    ' The query carries the raw Double values, which concatenation formats with
                    ' the current culture.
                    DownLoad("getgps.aspx?latitude=" & myPosition.Latitude & "&longitude=" & myPosition.Longitude)
                End If
            End If


            debugme("Device Name " & DeviceName)
            debugme("Latitude    " & Latitude)
            debugme("Longitude   " & Longitude)
            debugme("Code        " & _Code)
            debugme("Ville       " & _Ville)

        End If

    End Sub

    Public Event VilleFound(ByVal code As String, ByVal ville As String)

    ''' <summary>
    ''' Entries are never removed, so a satellite that leaves view keeps its last values and colour.
    ''' ElevationMax grows from both updated and newly added entries.
    ''' </summary>
    Private Sub AddSatellite(ByVal S As Satellite, ByVal OnOff As Boolean)
        ' ------------------------------------------
        ' Ajoute ou rafraichit un satellite 
        ' ------------------------------------------

        Dim i As Integer

        ' Management du zéro
        If S.Id = 0 Then Exit Sub

        ' Deja dans la liste ?
        For i = 0 To LesSats.Length - 1
            If LesSats(i).ID = S.Id Then
                LesSats(i).Azimuth = S.Azimuth
                LesSats(i).Elevation = S.Elevation
                LesSats(i).SignalStrength = S.SignalStrength
                LesSats(i).IsOn = OnOff

                If S.Elevation > ElevationMax Then
                    ElevationMax = S.Elevation
                End If
                Exit Sub
            End If
        Next

        ' Pas dans la liste ? Ajoute
        ReDim Preserve LesSats(LesSats.Length)
        LesSats(LesSats.Length - 1).ID = S.Id
        LesSats(LesSats.Length - 1).Azimuth = S.Azimuth
        LesSats(LesSats.Length - 1).Elevation = S.Elevation
        LesSats(LesSats.Length - 1).SignalStrength = S.SignalStrength
        LesSats(LesSats.Length - 1).IsOn = OnOff

        If S.Elevation > ElevationMax Then
            ElevationMax = S.Elevation
        End If
    End Sub

    ''' <summary>
    ''' Spherical law of cosines. The central angle in degrees times 60 gives nautical miles, and
    ''' times 1.1515 gives statute miles. Unit "K" converts to kilometres and "N" to nautical miles,
    ''' in either case; any other unit returns miles. Points 1 degree of latitude apart give about
    ''' 69.09 miles, or 111.2 km.
    ''' </summary>
    Public Function distance(ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double, ByVal unit As String) As Single
        Dim theta As Double
        Dim dist As Double
        Dim result As Single
        theta = lon1 - lon2

        dist = Math.Sin(deg2rad(lat1)) * Math.Sin(deg2rad(lat2)) + Math.Cos(deg2rad(lat1)) * Math.Cos(deg2rad(lat2)) * Math.Cos(deg2rad(theta))
        dist = acos(dist)
        dist = rad2deg(dist)
        result = dist * 60 * 1.1515
        Select Case UCase(unit)
            Case "K"
                result = result * 1.609344
            Case "N"
                result = result * 0.8684
        End Select

        Return result

    End Function

    ''' <summary>
    ''' Arc cosine through atan: acos(x) = pi/2 - atan(x / sqrt(1 - x^2)). The two ends, where the
    ''' square root is zero, are handled apart: -1 gives pi, and 1 leaves ret at its default 0.
    ''' </summary>
    Public Function acos(ByVal rad As Double) As Double
        Dim ret As Double
        If (Math.Abs(rad) <> 1) Then
            ''SIN / COS
            ret = (Math.PI / 2) - Math.Atan(rad / Math.Sqrt(1 - rad * rad))
        ElseIf rad = -1 Then
            ret = Math.PI
        Else
        End If
        Return ret
    End Function

    Public Function deg2rad(ByVal deg As Double) As Double
        Return (deg * Math.PI / 180.0)
    End Function

    Public Function rad2deg(ByVal rad As Double) As Double
        Return rad * 180.0 / Math.PI
    End Function


    Private Sub AddDownload(ByVal URL As String, ByVal FichierLocal As String, Optional ByVal NombreMinutes As Integer = 60)
        Dim infofile As FileInfo = New FileInfo(cheminCourant & "\xml\" & FichierLocal)
    End Sub


    ''' <summary>
    ''' A new FileDownloader is made for every request. The WithEvents field holds it so that the
    ''' handlers below receive its events. The answer is saved as gps.txt in the xml folder.
    ''' </summary>
    Private Sub DownLoad(ByVal URL As String)

        downloader = New FileDownloader(False)

        If downloader.IsConnected Then debugme("Connexion effectuée !") Else debugme("Connexion a internet KO")

        With downloader
            .fini = False
            .LocalDirectory = cheminCourant & "\xml"
            .Files.Add(New FileDownloader.FileInfo(ServeurHTML(Configuration.serveur) & URL, "gps.txt"))
            .Start()
        End With
    End Sub

    Private Sub downloader_FileDownloadAttempting() Handles downloader.FileDownloadAttempting
        debugme("downloader ATTEMPT")
    End Sub

    Private Sub downloader_FileDownloadFailed() Handles downloader.FileDownloadFailed
        debugme("downloader FAILED")
    End Sub

    Private Sub downloader_Completed() Handles downloader.Completed

        debugme("downloader COMPLETED")

        ' The expected answer is code@town: "75001@Paris" gives _Code 75001 and _Ville Paris, and
        ' any text after a second @ is ignored.
        Dim Fichier As String = cheminCourant & "\xml\gps.txt"
        Dim SR As System.IO.StreamReader
        Dim res As String = ""
        If File.Exists(Fichier) Then
            SR = New System.IO.StreamReader(Fichier)
            res = SR.ReadToEnd
            SR.Close()
            ' An answer without the separator (empty, or an error page) names no town.
            If InStr(res, "@") = 0 Then res = "@"
            _Ville = res.Split(CChar("@"))(1)
            _Code = res.Split(CChar("@"))(0)

            ' Redraw and event happen only when both parts are non-empty.
            If Not _Code = "" And Not _Ville = "" Then
                draw()
                RaiseEvent VilleFound(_Code, _Ville)
            End If


            ' Deleting the answer after reading means File.Exists above fails unless a new answer
            ' has been saved.
            File.Delete(Fichier)

        End If

        ' Releases this download; the next DownLoad call creates a new one.
        downloader.Dispose()
        downloader = Nothing
    End Sub
End Class
