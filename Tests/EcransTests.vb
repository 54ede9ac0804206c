Imports System.Xml

''' <summary>
''' The screens of each job, drawn from files fetched from the server stand-in with the program's
''' own downloader (the licence stand-in refuses every download the screens start themselves).
''' </summary>
Public Class EcransTests

    ''' <summary>
    ''' Each screen writes a PNG under "generated", named after the screen and its parameters; for
    ''' example "ville" with FRPA0001 and "5" gives villeFRPA00015.png.
    ''' </summary>
    Private Function Genere(ByVal nom As String) As Boolean
        Return File.Exists(Path.Combine(cheminCourant, "generated", nom & ".png"))
    End Function

    ''' <summary>
    ''' Builds the screen on a fresh 480 x 800 bitmap; the caller still has to invoke the drawing
    ''' method named after it.
    ''' </summary>
    Private Function Ecran(ByVal nom As String, Optional ByVal p1 As String = "", Optional ByVal p2 As String = "") As ecrans
        Return New ecrans(New Bitmap(480, 800), nom, p1, p2)
    End Function

    <Fact>
    Sub LAccueilDeballeLesFavorisPuisLaVilleSeDessineEn5Jours24Et12Heures()
        Dossier()
        Francais()
        AvecServeur()
        Dim cfg As New config
        ' Slots 1 and 4 get cities, and the combined download below asks for both codes.
        cfg.UpdateFavori("1", "FRPA0001", "Paris")
        cfg.UpdateFavori("4", "SPXX0081", "Tarifa")
        ' One file carries every favourite; the home screen splits it into one file per city, such
        ' as the FRPA0001.xml read below.
        Telecharge("getfavoris.aspx?codeville=FRPA0001&codeville=SPXX0081&", "xml", "favoris.xml")
        Ecran("accueil").Accueil()
        Assert.True(Genere("accueil"))
        Dim paris As New XmlDocument
        paris.Load(Path.Combine(cheminCourant, "xml", "FRPA0001.xml"))
        Assert.Equal("Paris", paris.SelectSingleNode("/root/now/C").InnerText)
        ' The city file holds 5 "jours" nodes and 24 "heure" nodes; these feed the 5-day, 24-hour
        ' and 12-hour views.
        Assert.Equal(5, paris.SelectNodes("/root/jours").Count)
        Assert.Equal(24, paris.SelectNodes("/root/heure").Count)

        ' Each duration gives its own PNG: villeFRPA00015, villeFRPA000124 and villeFRPA000112.
        For Each duree As String In {"5", "24", "12"}
            Ecran("ville", "FRPA0001", duree).ville()
            Assert.True(Genere("villeFRPA0001" & duree))
        Next
        ' Tarifa was only in the combined file, so its own file is fetched before its screen is
        ' drawn.
        Telecharge("getweatherchannel.aspx?codeville=SPXX0081", "xml", "SPXX0081.xml")
        Ecran("ville", "SPXX0081", "5").ville()
        Dim historique As New XmlDocument
        historique.Load(Path.Combine(cheminCourant, "config", "historique.xml"))
        ' After Tarifa is drawn, historique.xml still starts with Paris, while Tarifa is recorded
        ' in historiquew.xml under its name.
        Assert.Equal("FRPA0001", historique.DocumentElement.FirstChild.Attributes("code").Value)
        historique.Load(Path.Combine(cheminCourant, "config", "historiquew.xml"))
        Assert.Equal("Tarifa", historique.DocumentElement.FirstChild.Attributes("ville").Value)
    End Sub

    <Fact>
    Sub UneVilleOuUnAeroportRevuRemonteEnTeteDeSonHistorique()
        Dossier()
        Francais()
        AvecServeur()
        Dim historique As New XmlDocument
        For Each code As String In {"FRPA0001", "FRBR0002"}
            Telecharge("getweatherchannel.aspx?codeville=" & code, "xml", code & ".xml")
        Next
        ' Paris is drawn, then Brest, then Paris again.
        For Each code As String In {"FRPA0001", "FRBR0002", "FRPA0001"}
            Ecran("ville", code, "5").ville()
        Next
        historique.Load(Path.Combine(cheminCourant, "config", "historique.xml"))
        ' The second visit moves Paris to the front without adding a copy, so two entries remain.
        Assert.Equal({"FRPA0001", "FRBR0002"}, historique.DocumentElement.ChildNodes.Cast(Of XmlNode).Select(Function(n) n.Attributes("code").Value))
        For Each code As String In {"LFML", "LFPG"}
            Telecharge("getsinglemetar.aspx?code=" & code, "xml", code & ".txt")
            Telecharge("getsingletaf.aspx?code=" & code, "xml", code & "TAF.txt")
        Next
        For Each code As String In {"LFML", "LFPG", "LFML"}
            ' Constructing a metar is enough to record the airport; LFML seen again moves back to
            ' the front, as the check below shows.
            Dim aeroport As New metar(code, code)
        Next
        historique.Load(Path.Combine(cheminCourant, "config", "histometar.xml"))
        Assert.Equal({"LFML", "LFPG"}, historique.DocumentElement.ChildNodes.Cast(Of XmlNode).Select(Function(n) n.Attributes("code").Value))
    End Sub

    <Fact>
    Sub UnMetarEtSonTafSeDecodentEtEntrentDansLHistorique()
        Dossier()
        Francais()
        AvecServeur()
        Telecharge("getsinglemetar.aspx?code=LFML", "xml", "LFML.txt")
        Telecharge("getsingletaf.aspx?code=LFML", "xml", "LFMLTAF.txt")
        ' The history keeps only "Marseille Provence", so the part of the name from "@" onward
        ' does not reach it.
        Dim m As New metar("LFML", "Marseille Provence@LFML")
        Dim texte As String = CStr(m.MetarTaf)
        Assert.Contains("Vent de secteur NO (320°)", texte)
        Assert.Contains("Décodage TAF", texte)
        ' The decoded text, drawn by the text view, is more than 300 px tall.
        Dim vue As New texte("LFML", texte, "Marseille Provence")
        Assert.True(vue.BMP.Height > 300)
        Dim historique As New XmlDocument
        historique.Load(Path.Combine(cheminCourant, "config", "histometar.xml"))
        Assert.Equal("Marseille Provence", historique.DocumentElement.FirstChild.Attributes("ville").Value)
        ' Statute miles: "1 1/2SM" is 2414 m, "1/2SM" 805 m; a TAF wind in metres per second.
        For Each code As String In {"KJFK", "UUEE"}
            Telecharge("getsinglemetar.aspx?code=" & code, "xml", code & ".txt")
            Telecharge("getsingletaf.aspx?code=" & code, "xml", code & "TAF.txt")
        Next
        texte = CStr(New metar("KJFK", "New York Kennedy").MetarTaf)
        ' Splitting on the phrase gives one more piece than it has occurrences, so this checks it
        ' appears exactly twice: 1.5 x 1609.344 m = 2414 m, and 0.5 x 1609.344 = 804.7, which
        ' rounds to 805.
        Assert.Equal(2, Split(texte, "Visibilité 2414m").Length - 1)
        Assert.Contains("Visibilité 805m", texte)
        texte = CStr(New metar("UUEE", "Moscou Cheremetievo").MetarTaf)
        Assert.Contains("soufflant à 06 m/s", texte)
    End Sub

    <Fact>
    Sub LeBulletinMarinDefileEtChangeDeTaille()
        Dossier()
        Francais()
        AvecServeur()
        Telecharge("getbulletin.aspx?zone=1330", "xml", "1330.txt")
        ' The view is built with empty text for zone 1330 and starts at Y 40.
        Dim vue As New texte("1330", "", "Cap de la Hague - Penmarc'h")
        Assert.Equal(40, vue.Y)
        Dim hauteur As Integer = vue.BMP.Height
        ' Raising the zoom redraws the text taller than before.
        vue.ZoomLevel = 1
        Assert.True(vue.BMP.Height > hauteur)
        Dim tics As Integer = 0
        ' The handler counts timer ticks, so the wait below ends after the first scroll step.
        AddHandler vue.OnTimer, Sub() tics += 1
        ' A negative speed scrolls the text up, so Y falls below its starting 40.
        vue.Vitesse = -20
        vue.slide(True)
        Assert.True(Attendre(Function() tics > 0))
        Assert.True(vue.Y < 40)
        ' Disposing the view stops its timer before the next test runs.
        vue.dispose()
    End Sub

    <Fact>
    Sub LesAeroportsSeDessinentParCarteRegionEtClassement()
        Dossier()
        Francais()
        ' Without airfrance.xml the screen writes no PNG.
        Ecran("airfrance").airfrance()
        Assert.False(Genere("airfrance"))
        AvecServeur()
        Telecharge("airfrance.aspx", "xml", "airfrance.xml")
        Ecran("airfrance").airfrance()
        Assert.True(Genere("airfrance"))
        Ecran("airregion", "5").airregion()
        Assert.True(Genere("airregion5"))
        Ecran("airhpvent").airhpvent()
        Dim froids As New Bitmap(480, 800)
        ' The cold ranking is drawn on a bitmap of its own so its pixels can be read.
        Call New ecrans(froids, "airhpfroid").airhpfroid()
        Assert.True(Genere("airhpvent") And Genere("airhpfroid"))
        ' The first row (y 43 to 71) lights 470 / 30 px a degree from x 5, dark (30, 30, 30) past
        ' the coldest airport's temperature; a blank row is dark throughout.
        Dim xml As New XmlDocument
        xml.Load(Path.Combine(cheminCourant, "xml", "airfrance.xml"))
        ' Only airports with a non-empty temperature count, and the coldest one sets where the
        ' first row's bar ends.
        Dim t As Integer = xml.SelectNodes("//aeroport[@temperature!='']").Cast(Of XmlNode).Min(Function(n) CInt(n.Attributes("temperature").Value))
        ' For example, at 6 degrees the bar ends at 5 + CInt(470 / 30 x 6) = 5 + 94 = 99; the
        ' pixels 4 px on either side of that end must differ.
        Dim fin As Integer = 5 + CInt(470 / 30 * t)
        Assert.NotEqual(Color.FromArgb(30, 30, 30), froids.GetPixel(fin - 4, 68))
        Assert.Equal(Color.FromArgb(30, 30, 30), froids.GetPixel(fin + 4, 68))
        ' Two airports: two rows, and nothing in the third (y 103 to 131).
        File.WriteAllText(Path.Combine(cheminCourant, "xml", "airfrance.xml"), "<root><region numero='1' nom='Nord'><aeroport code='LFPG' ville='Paris' vent='9' temperature='8'/><aeroport code='LFQQ' ville='Lille' vent='14' temperature='6'/></region></root>")
        Dim vents As New Bitmap(480, 800)
        Call New ecrans(vents, "airhpvent").airhpvent()
        ' The point (240, 117) lies in the third row, which must show only the background colour.
        Assert.Equal(CouleurFond.ToArgb(), vents.GetPixel(240, 117).ToArgb())
    End Sub

    <Fact>
    Sub LesCartesMeteoFranceSeDessinentPourChaqueJour()
        Dossier()
        Francais()
        AvecServeur()
        Telecharge("getmeteofrance.aspx", "xml", "meteofrance.xml")
        ' Days "0" and "4" each produce a weather map and a temperature map.
        For Each jour As String In {"0", "4"}
            Ecran("meteofrance", jour).meteofrance()
            Ecran("meteofrancetemp", jour).meteofrancetemp()
            Assert.True(Genere("meteofrance" & jour) And Genere("meteofrancetemp" & jour))
        Next
    End Sub

    <Fact>
    Sub LaTableDesMareesSeDessineDepuisLeFichierDuPort()
        Dossier()
        Francais()
        ' Without port1.xml the tide screen writes no PNG.
        Ecran("marees", "1").marees()
        Assert.False(Genere("marees1"))
        AvecServeur()
        Telecharge("getmaree.aspx?numport=1", "xml", "port1.xml")
        Ecran("marees", "1").marees()
        Assert.True(Genere("marees1"))
    End Sub

    <Fact>
    Sub LaPhotoSatelliteSAjusteALEcranEtZoome()
        Dossier()
        Francais()
        AvecServeur()
        ' The image URL is URL-encoded into the capture page's query and saved as
        ' images\photo.jpg, where the zoom view reads it.
        Telecharge("capturetojpg.aspx?url=" & URLEncode("http://sat.example/noaa/atlantic.jpg"), "images", "photo.jpg")
        Dim photo As New zoom
        ' The 640 px photo starts at 480 / 640 = 0.75 so that it fits the screen width.
        Assert.Equal(640, photo.Width)
        Assert.Equal(0.75, photo.ZoomLevel, 3)
        ' Zooming out from 0.75 leaves the level unchanged; one step in adds 0.2, giving 0.95.
        photo.SetZoom(-1)
        Assert.Equal(0.75, photo.ZoomLevel, 3)
        photo.SetZoom(1)
        Assert.Equal(0.95, photo.ZoomLevel, 3)
        photo.dispose()
    End Sub
End Class
