' Stand-in for the servers PocketWind talks to, none of which exists here: its data server (the
' four mirrors www.mirrorN.example/pocketwind/V4/), the licence server
' (www.licensing-service.example), the register server (www.register-service.example) and the
' download server (www.downloads.example). The program reaches it as its HTTP proxy (http_proxy),
' so every request arrives here with its host, path and query. Each answer is computed from the
' small store in data\: weather, tides and lists are worked out per request. The licence and
' register servers always refuse. Web page captures are not rendered: the picture only shows the
' address asked for.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml.Linq

Module Serveur
    Dim Donnees As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    Dim Inv As CultureInfo = CultureInfo.InvariantCulture
    Dim Langues() As String = {"FR", "US", "ES", "DE"}

    Sub Main(ByVal args() As String)
        Dim port As String = If(args.Length > 0, args(0), "8642")
        Dim ecoute As New HttpListener
        ecoute.Prefixes.Add("http://*:" & port & "/")
        ecoute.Start()
        Console.WriteLine("PocketWind server stand-in on port " & port)
        Do
            Dim ctx As HttpListenerContext = ecoute.GetContext()
            Try
                Repondre(ctx)
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
                Envoyer(ctx, 500, "text/plain", Encoding.UTF8.GetBytes(ex.Message))
            End Try
        Loop
    End Sub

    Sub Envoyer(ByVal ctx As HttpListenerContext, ByVal statut As Integer, ByVal genre As String, ByVal contenu() As Byte)
        ctx.Response.StatusCode = statut
        ctx.Response.ContentType = genre
        ctx.Response.ContentLength64 = contenu.Length
        ctx.Response.OutputStream.Write(contenu, 0, contenu.Length)
        ctx.Response.Close()
    End Sub

    Sub Texte(ByVal ctx As HttpListenerContext, ByVal s As String)
        Envoyer(ctx, 200, "text/plain; charset=utf-8", Encoding.UTF8.GetBytes(s))
    End Sub

    Sub Xml(ByVal ctx As HttpListenerContext, ByVal racine As XElement)
        Envoyer(ctx, 200, "text/xml; charset=utf-8", Encoding.UTF8.GetBytes(New XDocument(New XDeclaration("1.0", "utf-8", Nothing), racine).Declaration.ToString() & vbLf & racine.ToString()))
    End Sub

    Sub Repondre(ByVal ctx As HttpListenerContext)
        Dim url As Uri = ctx.Request.Url
        Dim q As Specialized.NameValueCollection = ctx.Request.QueryString
        Dim page As String = url.AbsolutePath.Substring(url.AbsolutePath.LastIndexOf("/"c) + 1).ToLowerInvariant()
        Console.WriteLine(url.Host & " " & url.PathAndQuery)
        Select Case page
            Case "checkregister.asp"
                ' Neither the licence server nor the register server accepts anyone here.
                Texte(ctx, "REFUSED")
            Case "download.aspx"
                Dim fichier As String = Path.Combine(Donnees, Path.GetFileName(q("fichier")))
                If File.Exists(fichier) Then
                    Envoyer(ctx, 200, "application/octet-stream", File.ReadAllBytes(fichier))
                Else
                    Envoyer(ctx, 404, "text/plain", Encoding.UTF8.GetBytes("not found"))
                End If
            Case "getfavoris.aspx"
                Dim s As New StringBuilder
                For Each code As String In If(q.GetValues("codeville"), New String() {})
                    Dim v() As String = Ville(code)
                    If v IsNot Nothing Then s.Append(Favori(v))
                Next
                Texte(ctx, s.ToString())
            Case "getweatherchannel.aspx"
                Dim v() As String = Ville(q("codeville"))
                If v Is Nothing Then
                    Envoyer(ctx, 404, "text/plain", Encoding.UTF8.GetBytes("unknown city"))
                Else
                    Xml(ctx, Previsions(v))
                End If
            Case "getliste.aspx"
                Xml(ctx, ListeVilles(q("lieu"), q("codepays"), q("ville")))
            Case "getairports.aspx"
                Dim racine As New XElement("root")
                For Each a() As String In Lignes("aeroports.txt")
                    If Commence(a(0), q("code")) Or Commence(a(1), q("code")) Then
                        racine.Add(New XElement("aeroport", New XAttribute("code", a(0)), New XAttribute("ville", a(1) & "@" & a(0))))
                    End If
                Next
                Xml(ctx, racine)
            Case "getsinglemetar.aspx"
                Dim a() As String = Aeroport(q("code"))
                If a Is Nothing Then Texte(ctx, "") Else Texte(ctx, Metar(a))
            Case "getsingletaf.aspx"
                Dim a() As String = Aeroport(q("code"))
                If a Is Nothing Then Texte(ctx, "") Else Texte(ctx, Taf(a))
            Case "getbulletin.aspx"
                Texte(ctx, Bulletin(q("zone")))
            Case "airfrance.aspx"
                Xml(ctx, AirFrance())
            Case "getmeteofrance.aspx"
                Xml(ctx, MeteoFrance())
            Case "getmaree.aspx"
                Xml(ctx, Marees(q("numport")))
            Case "getgps.aspx"
                Texte(ctx, PlusProche(Nombre(q("latitude")), Nombre(q("longitude"))))
            Case "getpays.aspx"
                Xml(ctx, ListePays(Array.IndexOf(Langues, q("langue"))))
            Case "getsatellites.aspx"
                Xml(ctx, ListeSatellites(Array.IndexOf(Langues, q("langue"))))
            Case "getwebcams.aspx"
                Xml(ctx, ListeWebcams(Array.IndexOf(Langues, q("langue"))))
            Case "getversion.aspx"
                Dim courante As New Version(File.ReadAllText(Path.Combine(Donnees, "version.txt")).Trim())
                If New Version(q("version")) >= courante Then Texte(ctx, "OK") Else Texte(ctx, courante.ToString())
            Case "capturetojpg.aspx"
                ' The address is taken raw: the program sends it with its own "/", ":" and "."
                Dim adresse As String = url.Query.Substring(url.Query.IndexOf("url=") + 4)
                Envoyer(ctx, 200, "image/jpeg", Capture(Uri.UnescapeDataString(adresse.Replace("+", " "))))
            Case Else
                Envoyer(ctx, 404, "text/plain", Encoding.UTF8.GetBytes("unknown page " & page))
        End Select
    End Sub

#Region "Store"

    ''' <summary>
    ''' The lines of a store file, split on ";", without comments and blank lines.
    ''' </summary>
    Function Lignes(ByVal fichier As String) As List(Of String())
        Dim res As New List(Of String())
        For Each l As String In File.ReadAllLines(Path.Combine(Donnees, fichier), Encoding.UTF8)
            If l.Trim() <> "" And Not l.StartsWith("#") Then res.Add(l.Split(";"c))
        Next
        Return res
    End Function

    Function Ville(ByVal code As String) As String()
        Return Lignes("villes.txt").Find(Function(v) v(0) = code)
    End Function

    Function Aeroport(ByVal code As String) As String()
        Return Lignes("aeroports.txt").Find(Function(a) a(0) = code)
    End Function

    Function Nombre(ByVal s As String) As Double
        Return Double.Parse(s.Replace(",", "."), Inv)
    End Function

    ''' <summary>
    ''' True when texte starts with debut, case and accents aside; an empty debut matches all.
    ''' </summary>
    Function Commence(ByVal texte As String, ByVal debut As String) As Boolean
        If String.IsNullOrEmpty(debut) Then Return True
        Return String.Compare(texte, 0, debut, 0, debut.Length, Inv, CompareOptions.IgnoreCase Or CompareOptions.IgnoreNonSpace) = 0
    End Function

#End Region

#Region "Weather"

    ''' <summary>
    ''' Temperature, wind, icon and humidity of a city at a time, from its base values, the trend
    ''' of that day and the hour (warmest and windiest at 15h).
    ''' </summary>
    Class Moment
        Public T, F, V, S, R, I, P, U As Integer
        Public Nuit As Boolean
    End Class

    Function Tendance(ByVal jour As Integer) As String()
        Dim jours As List(Of String()) = Lignes("tendances.txt")
        Return jours(Math.Min(Math.Max(jour, 0), jours.Count - 1))
    End Function

    ''' <summary>
    ''' Sunrise and sunset in local solar hours for the latitude and date.
    ''' </summary>
    Sub Soleil(ByVal lat As Double, ByVal d As Date, ByRef lever As Double, ByRef coucher As Double)
        Dim declinaison As Double = 23.44 * Math.PI / 180 * Math.Sin(2 * Math.PI * (284 + d.DayOfYear) / 365)
        Dim c As Double = -Math.Tan(lat * Math.PI / 180) * Math.Tan(declinaison)
        Dim angle As Double = Math.Acos(Math.Max(-1, Math.Min(1, c))) * 180 / Math.PI
        lever = 12 - angle / 15
        coucher = 12 + angle / 15
    End Sub

    Function Heure(ByVal h As Double) As String
        Return CInt(Math.Floor(h)).ToString("00") & ":" & CInt(Math.Floor((h - Math.Floor(h)) * 60)).ToString("00")
    End Function

    Function Calcul(ByVal v() As String, ByVal t As Date) As Moment
        Dim m As New Moment
        Dim jour As Integer = (t.Date - Date.Today).Days
        Dim tend() As String = Tendance(jour)
        Dim lever, coucher As Double
        Soleil(Nombre(v(3)), t, lever, coucher)
        Dim h As Double = t.Hour + t.Minute / 60
        m.Nuit = h < lever Or h > coucher
        Dim cycle As Double = Math.Cos(2 * Math.PI * (h - 15) / 24)
        m.T = CInt(Math.Round(CInt(v(5)) + CInt(tend(1)) + 4 * cycle))
        m.V = CInt(Math.Round(Math.Max(0, CInt(v(6)) + CInt(tend(2))) * (1 + 0.25 * cycle)))
        m.S = (CInt(v(7)) + CInt(tend(3))) Mod 360
        m.R = If(m.V >= 10, CInt(Math.Round(m.V * 1.4)), 0)
        If m.Nuit Then
            m.I = CInt(tend(5))
        ElseIf jour = 0 Then
            m.I = CInt(v(8))
        Else
            m.I = CInt(tend(4))
        End If
        m.P = CInt(tend(6))
        m.U = Math.Min(100, CInt(v(10)) + If(m.Nuit, 10, 0))
        ' Wind chill, from the temperature and the wind in km/h.
        Dim kmh As Double = m.V * 1.852
        If m.T <= 10 And kmh > 4.8 Then
            m.F = CInt(Math.Round(13.12 + 0.6215 * m.T - 11.37 * kmh ^ 0.16 + 0.3965 * m.T * kmh ^ 0.16))
        Else
            m.F = m.T
        End If
        Return m
    End Function

    ''' <summary>
    ''' The age of the moon in days (0 to 29) from a known new moon.
    ''' </summary>
    Function Lune(ByVal t As Date) As Integer
        Dim age As Double = (t.ToUniversalTime() - New Date(2000, 1, 6, 18, 14, 0, DateTimeKind.Utc)).TotalDays
        Return CInt(Math.Floor(age - 29.530588853 * Math.Floor(age / 29.530588853)))
    End Function

    ''' <summary>
    ''' The three parts of a city's forecast, field by field in the order the program reads them:
    ''' now (15 fields), five days (17 fields each), 24 hours (10 fields each).
    ''' </summary>
    Sub Champs(ByVal v() As String, ByRef maintenant() As String, ByRef jours As List(Of String()), ByRef heures As List(Of String()))
        Dim t As Date = Date.Now
        Dim m As Moment = Calcul(v, t)
        Dim pression As Integer = CInt(v(9))
        Dim evolution As Integer = CInt(Tendance(1)(7))
        maintenant = New String() {v(1), t.ToString("yyyy-MM-dd HH:mm", Inv), m.T, m.F, "", m.U, If(m.Nuit, 0, 2), m.V, m.S, m.R, pression,
                                   If(evolution > 0, "rising", If(evolution < 0, "falling", "steady")), m.I, If(m.P >= 50, 5, 10), Lune(t)}
        jours = New List(Of String())
        For d As Integer = 0 To 4
            Dim jour As Date = Date.Today.AddDays(d)
            Dim tend() As String = Tendance(d)
            Dim lever, coucher As Double
            Soleil(Nombre(v(3)), jour, lever, coucher)
            Dim j As Moment = Calcul(v, jour.AddHours(15))
            Dim n As Moment = Calcul(v, jour.AddHours(3))
            jours.Add(New String() {CInt(jour.DayOfWeek), j.T, n.T, Heure(lever), Heure(coucher),
                                    If(d = 0, v(8), tend(4)), j.P, j.U, j.V, j.S, j.R, n.I, n.P, n.U, n.V, n.S, n.R})
        Next
        heures = New List(Of String())
        Dim debut As Date = t.Date.AddHours(t.Hour)
        For k As Integer = 1 To 24
            Dim h As Moment = Calcul(v, debut.AddHours(k))
            heures.Add(New String() {debut.AddHours(k).Hour, If(h.Nuit, "NUIT", "JOUR"), h.T, h.F, h.I, h.P, h.U, h.V, h.R, h.S})
        Next
    End Sub

    ''' <summary>
    ''' One record of getfavoris: pieces split by "{", fields by "/", ended by "@".
    ''' </summary>
    Function Favori(ByVal v() As String) As String
        Dim maintenant() As String = Nothing
        Dim jours As List(Of String()) = Nothing
        Dim heures As List(Of String()) = Nothing
        Champs(v, maintenant, jours, heures)
        Dim pieces As New List(Of String)
        pieces.Add(v(0))
        pieces.Add(String.Join("/", maintenant))
        For Each j() As String In jours
            pieces.Add(String.Join("/", j))
        Next
        For Each h() As String In heures
            pieces.Add(String.Join("/", h))
        Next
        Return String.Join("{", pieces) & "@"
    End Function

    Function Elements(ByVal noms() As String, ByVal valeurs() As String, ByVal debut As Integer) As List(Of XElement)
        Dim res As New List(Of XElement)
        For i As Integer = 0 To noms.Length - 1
            res.Add(New XElement(noms(i), valeurs(debut + i)))
        Next
        Return res
    End Function

    ''' <summary>
    ''' getweatherchannel: the tree ecrans.Accueil builds from a favoris record.
    ''' </summary>
    Function Previsions(ByVal v() As String) As XElement
        Dim maintenant() As String = Nothing
        Dim jours As List(Of String()) = Nothing
        Dim heures As List(Of String()) = Nothing
        Champs(v, maintenant, jours, heures)
        Dim racine As New XElement("root", New XElement("now", Elements({"C", "H", "T", "F", "W", "U", "UV", "V", "S", "R", "P", "E", "I", "K", "IM"}, maintenant, 0)))
        Dim demi() As String = {"I", "P", "U", "V", "S", "R"}
        For d As Integer = 0 To 4
            racine.Add(New XElement("jours", New XAttribute("numero", d), Elements({"day", "hi", "low", "sunr", "suns"}, jours(d), 0),
                                    New XElement("jour", Elements(demi, jours(d), 5)), New XElement("nuit", Elements(demi, jours(d), 11))))
        Next
        For k As Integer = 1 To 24
            racine.Add(New XElement("heure", New XAttribute("numero", k), Elements({"H", "J", "T", "F", "I", "P", "H", "V", "R", "S"}, heures(k - 1), 0)))
        Next
        Return racine
    End Function

    ''' <summary>
    ''' getmeteofrance: the French cities with wind, icon, sector and highest temperature of days 0
    ''' to 4.
    ''' </summary>
    Function MeteoFrance() As XElement
        Dim racine As New XElement("root")
        For Each v() As String In Lignes("villes.txt").FindAll(Function(x) x(2) = "FR")
            Dim ville As New XElement("v", New XAttribute("lat", v(3)), New XAttribute("lon", v(4)), New XAttribute("nom", v(1)))
            For d As Integer = 0 To 4
                Dim m As Moment = Calcul(v, Date.Today.AddDays(d).AddHours(15))
                ville.Add(New XElement("d" & d, New XAttribute("V", m.V), New XAttribute("I", m.I), New XAttribute("S", m.S), New XAttribute("T", m.T)))
            Next
            racine.Add(ville)
        Next
        Return racine
    End Function

    ''' <summary>
    ''' getgps: "code@ville" of the store's city nearest the point, by great-circle distance.
    ''' </summary>
    Function PlusProche(ByVal lat As Double, ByVal lon As Double) As String
        Dim meilleure() As String = Nothing
        Dim plusCourte As Double = Double.MaxValue
        For Each v() As String In Lignes("villes.txt")
            Dim la1 As Double = lat * Math.PI / 180, la2 As Double = Nombre(v(3)) * Math.PI / 180
            Dim dl As Double = (Nombre(v(4)) - lon) * Math.PI / 180
            Dim angle As Double = Math.Acos(Math.Min(1, Math.Sin(la1) * Math.Sin(la2) + Math.Cos(la1) * Math.Cos(la2) * Math.Cos(dl)))
            If angle < plusCourte Then
                plusCourte = angle
                meilleure = v
            End If
        Next
        Return meilleure(0) & "@" & meilleure(1)
    End Function

#End Region

#Region "Lists"

    ''' <summary>
    ''' getliste: the cities whose name starts with debut, in France, in one country or anywhere.
    ''' </summary>
    Function ListeVilles(ByVal lieu As String, ByVal codepays As String, ByVal debut As String) As XElement
        Dim noms As New Dictionary(Of String, String)
        For Each p() As String In Lignes("pays.txt")
            If p(0) = "P" Then noms(p(2)) = p(3)
        Next
        noms("FR") = "France"
        Dim racine As New XElement("root")
        For Each v() As String In Lignes("villes.txt")
            Dim retenue As Boolean
            Select Case lieu
                Case "france"
                    retenue = v(2) = "FR"
                Case "world"
                    retenue = v(2) = codepays
                Case Else
                    retenue = True
            End Select
            If retenue And Commence(v(1), debut) Then
                racine.Add(New XElement("ville", New XAttribute("code", v(0)), New XAttribute("ville", v(1) & "@" & noms(v(2)))))
            End If
        Next
        Return racine
    End Function

    ''' <summary>
    ''' getpays: continents holding their countries in one language; nb is the number of the
    ''' country's cities in the store.
    ''' </summary>
    Function ListePays(ByVal langue As Integer) As XElement
        Dim villes As List(Of String()) = Lignes("villes.txt")
        Dim racine As New XElement("root")
        Dim continents As New Dictionary(Of String, XElement)
        For Each p() As String In Lignes("pays.txt")
            If p(0) = "C" Then
                continents(p(1)) = New XElement("continent", New XAttribute("nom", p(2 + langue)))
                racine.Add(continents(p(1)))
            Else
                Dim code As String = p(2)
                continents(p(1)).Add(New XElement("pays", New XAttribute("code", code), New XAttribute("nom", p(3 + langue)), New XAttribute("nb", villes.FindAll(Function(v) v(2) = code).Count)))
            End If
        Next
        Return racine
    End Function

    ''' <summary>
    ''' getsatellites: groups, areas, then pictures (titre, url), in one language.
    ''' </summary>
    Function ListeSatellites(ByVal langue As Integer) As XElement
        Dim racine As New XElement("root")
        Dim parents As New Dictionary(Of String, XElement)
        For Each s() As String In Lignes("satellites.txt")
            Select Case s(0)
                Case "G"
                    parents(s(1)) = New XElement("groupe", New XAttribute("nom", s(2 + langue)))
                    racine.Add(parents(s(1)))
                Case "Z"
                    parents(s(2)) = New XElement("zone", New XAttribute("nom", s(3 + langue)))
                    parents(s(1)).Add(parents(s(2)))
                Case "I"
                    parents(s(1)).Add(New XElement("image", New XAttribute("titre", s(3 + langue)), New XAttribute("url", s(2))))
            End Select
        Next
        Return racine
    End Function

    ''' <summary>
    ''' getwebcams: countries, regions, then webcams (ville, url), in one language.
    ''' </summary>
    Function ListeWebcams(ByVal langue As Integer) As XElement
        Dim racine As New XElement("root")
        Dim parents As New Dictionary(Of String, XElement)
        For Each w() As String In Lignes("webcams.txt")
            Select Case w(0)
                Case "P"
                    parents(w(1)) = New XElement("pays", New XAttribute("nom", w(2 + langue)))
                    racine.Add(parents(w(1)))
                Case "R"
                    parents(w(2)) = New XElement("region", New XAttribute("nom", w(3 + langue)))
                    parents(w(1)).Add(parents(w(2)))
                Case "W"
                    parents(w(1)).Add(New XElement("webcam", New XAttribute("ville", w(3)), New XAttribute("url", w(2))))
            End Select
        Next
        Return racine
    End Function

#End Region

#Region "Airports"

    ''' <summary>
    ''' The METAR of an airport, its day and time group set to the last half hour (UTC).
    ''' </summary>
    Function Metar(ByVal a() As String) As String
        Dim t As Date = Date.UtcNow
        t = t.Date.AddMinutes(30 * Math.Floor((t.Hour * 60 + t.Minute) / 30))
        Return t.ToString("yyyy/MM/dd HH:mm", Inv) & vbLf & a(0) & " " & t.ToString("ddHHmm", Inv) & "Z " & a(5) & vbLf
    End Function

    ''' <summary>
    ''' The TAF of an airport, issued at the last full hour for the next 24 hours; "+N/+M" in the
    ''' store become the periods N to M hours from then.
    ''' </summary>
    Function Taf(ByVal a() As String) As String
        Dim t As Date = Date.UtcNow
        t = t.Date.AddHours(t.Hour)
        Dim lignes() As String = a(6).Split("|"c)
        Dim s As String = "TAF " & a(0) & " " & t.ToString("ddHHmm", Inv) & "Z " & t.ToString("ddHH", Inv) & "/" & t.AddHours(24).ToString("ddHH", Inv) & " " & lignes(0)
        For i As Integer = 1 To lignes.Length - 1
            Dim mots() As String = lignes(i).Split(" "c)
            Dim periode() As String = mots(1).Split("/"c)
            mots(1) = t.AddHours(CInt(periode(0))).ToString("ddHH", Inv) & "/" & t.AddHours(CInt(periode(1))).ToString("ddHH", Inv)
            s &= vbLf & String.Join(" ", mots)
        Next
        Return s & vbLf
    End Function

    ''' <summary>
    ''' airfrance: the seven regions holding their airports, with the wind, temperature and icon
    ''' read from each METAR.
    ''' </summary>
    Function AirFrance() As XElement
        Dim racine As New XElement("root")
        Dim aeroports As List(Of String()) = Lignes("aeroports.txt")
        For Each r() As String In Lignes("regions.txt")
            Dim region As New XElement("region", New XAttribute("numero", r(0)), New XAttribute("nom", r(1)))
            Dim n As Integer = 0
            For Each a() As String In aeroports.FindAll(Function(x) x(2) = r(0))
                Dim secteur As String = "", vent As String = "", temperature As String = "", icone As String = "32"
                For Each g As String In a(5).Split(" "c)
                    If g.EndsWith("KT") Then
                        secteur = If(g.StartsWith("VRB"), "", CInt(g.Substring(0, 3)).ToString())
                        vent = CInt(g.Substring(3, 2)).ToString()
                    ElseIf g.Length >= 5 And g.Contains("/") And Not g.Contains("//") Then
                        temperature = CInt(g.Split("/"c)(0).Replace("M", "-")).ToString()
                    ElseIf g.Contains("RA") Then
                        icone = "12"
                    ElseIf g.Contains("SN") Then
                        icone = "16"
                    ElseIf (g.StartsWith("BKN") Or g.StartsWith("OVC")) And icone = "32" Then
                        icone = "26"
                    ElseIf (g.StartsWith("FEW") Or g.StartsWith("SCT")) And icone = "32" Then
                        icone = "30"
                    End If
                Next
                n += 1
                region.Add(New XElement("aeroport", New XAttribute("numero", n), New XAttribute("code", a(0)), New XAttribute("ville", a(1)),
                                        New XAttribute("latitude", a(3)), New XAttribute("longitude", a(4)), New XAttribute("secteur", secteur),
                                        New XAttribute("vent", vent), New XAttribute("temperature", temperature), New XAttribute("icone", icone)))
            Next
            racine.Add(region)
        Next
        Return racine
    End Function

#End Region

#Region "Sea"

    Function Direction(ByVal degres As Integer) As String
        Dim noms() As String = {"nord", "nord-est", "est", "sud-est", "sud", "sud-ouest", "ouest", "nord-ouest"}
        Dim nom As String = noms(CInt(Math.Round(degres / 45.0)) Mod 8)
        Return If(nom.StartsWith("e") Or nom.StartsWith("o"), "d'" & nom, "de " & nom)
    End Function

    ''' <summary>
    ''' getbulletin: today's and tomorrow's coastal forecast of a zone, the wind turning and
    ''' strengthening with the trend of day 1.
    ''' </summary>
    Function Bulletin(ByVal zone As String) As String
        Dim z() As String = Lignes("bulletins.txt").Find(Function(x) x(0) = zone)
        If z Is Nothing Then Return ""
        Dim etats() As String = {"calme", "ridée", "belle", "peu agitée", "agitée", "forte", "très forte", "grosse", "très grosse", "énorme"}
        Dim tend() As String = Tendance(1)
        Dim force As Integer = CInt(z(3))
        Dim demain As Integer = Math.Max(0, Math.Min(12, force + CInt(Math.Round(CInt(tend(2)) / 5.0))))
        Dim mer As Integer = CInt(z(4))
        Dim s As New StringBuilder
        s.AppendLine("BULLETIN CÔTIER")
        s.AppendLine(z(1))
        s.AppendLine("Émis le " & Date.Now.ToString("dd/MM/yyyy à HH'h'mm", Inv))
        s.AppendLine()
        If force >= 7 Then s.AppendLine("AVIS DE COUP DE VENT EN COURS." & vbLf)
        s.AppendLine("Aujourd'hui : vent " & Direction(CInt(z(2))) & " force " & force & ". Mer " & etats(mer) & ". Visibilité " & z(5) & ".")
        s.AppendLine()
        s.AppendLine("Demain : vent " & Direction((CInt(z(2)) + CInt(tend(3))) Mod 360) & " force " & demain & ". Mer " & etats(Math.Min(9, Math.Max(0, mer + demain - force))) & ".")
        Return s.ToString()
    End Function

    ''' <summary>
    ''' getmaree: high and low waters of a port for today and the next two days, from its mean
    ''' level and half range: a semi-diurnal tide (12 h 25 min) whose range follows the spring and
    ''' neap cycle (14.77 days, springs two days after a new moon). The coefficient is the range
    ''' on the scale 20 to 120.
    ''' </summary>
    Function Marees(ByVal numero As String) As XElement
        Dim p() As String = Lignes("ports.txt").Find(Function(x) x(0) = numero)
        If p Is Nothing Then Return New XElement("root")
        Dim racine As New XElement("root", New XAttribute("port", p(1)))
        Const Periode As Double = 12.4206
        Dim reference As Date = Date.ParseExact(p(5), "yyyy-MM-dd HH:mm", Inv, DateTimeStyles.AssumeUniversal Or DateTimeStyles.AdjustToUniversal)
        Dim debut As Date = Date.Today.ToUniversalTime()
        Dim n As Integer = CInt(Math.Floor((debut - reference).TotalHours / Periode))
        Dim t As Date = reference.AddHours(n * Periode)
        Do While t < debut.AddDays(3)
            For Each haute As Boolean In {True, False}
                Dim instant As Date = If(haute, t, t.AddHours(Periode / 2))
                If instant >= debut And instant < debut.AddDays(3) Then
                    Dim age As Double = (instant - New Date(2000, 1, 8, 18, 14, 0, DateTimeKind.Utc)).TotalDays
                    Dim vives As Double = Math.Cos(2 * Math.PI * age / 14.765294)
                    Dim demi As Double = Nombre(p(4)) * (1 + 0.3 * vives)
                    Dim hauteur As Double = Nombre(p(3)) + If(haute, demi, -demi)
                    Dim local As Date = instant.ToLocalTime()
                    racine.Add(New XElement("maree", New XAttribute("date", local.ToString("yyyy-MM-dd", Inv)), New XAttribute("heure", local.ToString("HH:mm", Inv)),
                                            New XAttribute("hauteur", hauteur.ToString("0.00", Inv)), New XAttribute("type", If(haute, "haute", "basse")),
                                            New XAttribute("coef", If(haute, CInt(Math.Round(70 + 50 * vives)).ToString(), ""))))
                End If
            Next
            t = t.AddHours(Periode)
        Loop
        Return racine
    End Function

#End Region

    ''' <summary>
    ''' capturetojpg: a real server renders the web page; this one only draws a picture naming the
    ''' address.
    ''' </summary>
    Function Capture(ByVal adresse As String) As Byte()
        Using image As New Bitmap(640, 480), g As Graphics = Graphics.FromImage(image), flux As New MemoryStream
            g.Clear(Color.FromArgb(30, 60, 90))
            g.DrawRectangle(Pens.White, 10, 10, 619, 459)
            g.DrawString(adresse, New Font(FontFamily.GenericSansSerif, 14), Brushes.White, New RectangleF(30, 200, 580, 100))
            image.Save(flux, ImageFormat.Jpeg)
            Return flux.ToArray()
        End Using
    End Function
End Module
