Imports System.Xml

''' <summary>
''' Start-up tests: the first run in a fresh folder, the pages of the menu, and the four languages'
''' string tables.
''' </summary>
Public Class DemarrageTests

    <Fact>
    Sub UnDossierNeufRecoitSaConfigEtLEcranDesLanguesChoisitLaLangue()
        ' Dossier(False) copies no config*.xml or favoris*.xml and runs no init, so the init on
        ' the next line is a first start and has to write both files itself.
        Dim d As String = Dossier(False)
        Dim a As New init
        Assert.Null(UserDevice)
        Assert.True(File.Exists(Path.Combine(d, "config", "config.xml")))
        Dim favoris As New XmlDocument
        favoris.Load(Path.Combine(d, "config", "favoris.xml"))
        ' The first start creates eight favourite slots, the same count Francais later sets in
        ' Configuration.favoris.
        Assert.Equal(8, favoris.GetElementsByTagName("favori").Count)
        ' No language has been chosen yet, so the current language is still 0.
        Assert.Equal(0, LangageCourant)

        ' The flags: a tap on the third one asks to confirm language 3.
        Z.Clear()
        ' Every screen is drawn on a 480 x 800 bitmap, the size the tap coordinates below assume.
        Dim bmp As New Bitmap(480, 800)
        Call New ecrans(bmp, "langage", "", "").langage()
        ' GetClicked returns the index of the zone under the point, here the third flag, whose
        ' zone asks for the "choisir" step with language "3".
        Dim zone As Integer = Z.GetClicked(300, 260)
        Assert.Equal("3", Z(zone).Param1)
        Assert.Equal("choisir", Z(zone).Param2)

        ' Confirming sets the language and starts the timer that saves it and builds the home.
        pocketwindV4.My.MyProject.Forms.Form1.fTimer = New Timer
        ' The choice has to be read before Z.Clear on the next line empties the zones it comes
        ' from.
        Dim choix As String = Z(zone).Param1
        Z.Clear()
        Call New ecrans(bmp, "langage", choix, "confirmer").langage()
        Assert.Equal(3, LangageCourant)
        ' The test checks that confirming leaves the form's timer set to 1002.
        Assert.Equal(1002, pocketwindV4.My.MyProject.Forms.Form1.fTimer.Interval)
        ' The timer is stopped so that it cannot fire during a later test.
        pocketwindV4.My.MyProject.Forms.Form1.fTimer.Enabled = False
    End Sub

    <Fact>
    Sub LesZonesDUnePageDeMenuMenentASesEcrans()
        Dim d As String = Dossier()
        Francais()
        Dim m As New menus
        ' With French loaded, entry 1 of the menus is "Villes".
        Assert.Equal("Villes", m(1))
        Assert.True(File.Exists(Path.Combine(d, "generated", "menu4.png")))
        ' DefineZones replaces the registered zones with those of the given menu page, so the same
        ' point (240, 100) leads to a different screen on each page.
        m.DefineZones(2)
        Dim metar As Integer = Z.GetClicked(240, 100)
        Assert.Equal("metar", Z(metar).ecran)
        Assert.Equal("K", Z(metar).Mode)
        m.DefineZones(3)
        Dim cartes As Integer = Z.GetClicked(240, 100)
        Assert.Equal("meteofrance", Z(cartes).ecran)
        Assert.Equal("0", Z(cartes).Param1)
        ' A point with no zone gives 0; y 700 lies below every zone of page 3.
        Assert.Equal(0, Z.GetClicked(240, 700))
    End Sub

    ''' <summary>
    ''' Empties the strings, as a new start of the program finds them.
    ''' </summary>
    Private Sub Vider()
        ' Francais reloads only when TXT(0) is out of range, so the four lists have to be emptied
        ' for each language to load its own strings.
        For Each liste As String In {"textes", "Boutons", "Erreurs", "Configs"}
            CType(GetType(FileDownloader).Assembly.GetType("pocketwindV4.langage").GetField(liste, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), ArrayList).Clear()
        Next
    End Sub

    <Theory>
    <InlineData(1, "Quitter PocketWind ?", " nds")>
    <InlineData(2, "Quit PocketWind?", " kt")>
    <InlineData(3, "¿Salir de PocketWind?", " nd")>
    <InlineData(4, "PocketWind beenden?", " kn")>
    Sub ChaqueLangueDonneSesTextesAuxNumerosQueLeCodeLit(ByVal langue As Integer, ByVal quitter As String, ByVal noeuds As String)
        Dossier(False)
        ' The lists are emptied first, so initlangage fills them with this language and not one
        ' left by an earlier test.
        Vider()
        Try
            LangageCourant = langue
            langage.initlangage()
            Assert.Equal(quitter, langage.TXT(14))
            Assert.Equal(noeuds, langage.TXT(26))
            Assert.All({langage.TXT(59), langage.BTXT(9), langage.ETXT(4), langage.CTXT(15)}, Sub(t) Assert.False(String.IsNullOrEmpty(t)))
            ' Index 59 holds text and index 60 throws, so each language has exactly 60 texts.
            Assert.Throws(Of ArgumentOutOfRangeException)(Function() langage.TXT(60))
        Finally
            ' The lists are emptied again so that the next Francais call finds them empty and
            ' loads French.
            Vider()
        End Try
    End Sub
End Class
