Imports System.Xml

Public Class DemarrageTests

    <Fact>
    Sub UnDossierNeufRecoitSaConfigEtLEcranDesLanguesChoisitLaLangue()
        Dim d As String = Dossier(False)
        Dim a As New init
        Assert.Null(UserDevice)
        Assert.True(File.Exists(Path.Combine(d, "config", "config.xml")))
        Dim favoris As New XmlDocument
        favoris.Load(Path.Combine(d, "config", "favoris.xml"))
        Assert.Equal(8, favoris.GetElementsByTagName("favori").Count)
        Assert.Equal(0, LangageCourant)

        ' The flags: a tap on the third one asks to confirm language 3.
        Z.Clear()
        Dim bmp As New Bitmap(480, 800)
        Call New ecrans(bmp, "langage", "", "").langage()
        Dim zone As Integer = Z.GetCliked(300, 260)
        Assert.Equal("3", Z(zone).Param1)
        Assert.Equal("choisir", Z(zone).Param2)

        ' Confirming sets the language and starts the timer that saves it and builds the home.
        pocketwindV4.My.MyProject.Forms.Form1.fTimer = New Timer
        Dim choix As String = Z(zone).Param1
        Z.Clear()
        Call New ecrans(bmp, "langage", choix, "confirmer").langage()
        Assert.Equal(3, LangageCourant)
        Assert.Equal(1002, pocketwindV4.My.MyProject.Forms.Form1.fTimer.Interval)
        pocketwindV4.My.MyProject.Forms.Form1.fTimer.Enabled = False
    End Sub

    <Fact>
    Sub LesZonesDUnePageDeMenuMenentASesEcrans()
        Dim d As String = Dossier()
        Francais()
        Dim m As New menus
        Assert.Equal("Villes", m(1))
        Assert.True(File.Exists(Path.Combine(d, "generated", "menu4.png")))
        m.DefineZones(2)
        Dim metar As Integer = Z.GetCliked(240, 100)
        Assert.Equal("metar", Z(metar).ecran)
        Assert.Equal("K", Z(metar).Mode)
        m.DefineZones(3)
        Dim cartes As Integer = Z.GetCliked(240, 100)
        Assert.Equal("meteofrance", Z(cartes).ecran)
        Assert.Equal("0", Z(cartes).Param1)
        Assert.Equal(0, Z.GetCliked(240, 700))
    End Sub

    ''' <summary>
    ''' Loads one language in a domain of its own, since the program keeps the first one it loads.
    ''' </summary>
    Public Class Chargeur
        Inherits MarshalByRefObject
        Public Function Textes(ByVal dossier As String, ByVal langue As Integer) As String()
            cheminCourant = dossier
            LangageCourant = langue
            langage.initlangage()
            Return {langage.TXT(14), langage.TXT(59), langage.BTXT(9), langage.ETXT(4), langage.CTXT(15), langage.TXT(26)}
        End Function
    End Class

    <Theory>
    <InlineData(1, "Quitter PocketWind ?", " nds")>
    <InlineData(2, "Quit PocketWind?", " kt")>
    <InlineData(3, "¿Salir de PocketWind?", " nd")>
    <InlineData(4, "PocketWind beenden?", " kn")>
    Sub ChaqueLangueDonneSesTextesAuxNumerosQueLeCodeLit(ByVal langue As Integer, ByVal quitter As String, ByVal noeuds As String)
        Dim domaine As AppDomain = AppDomain.CreateDomain("langue" & langue, Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            Dim c As Chargeur = CType(domaine.CreateInstanceAndUnwrap(GetType(Chargeur).Assembly.FullName, GetType(Chargeur).FullName), Chargeur)
            Dim t() As String = c.Textes(AppDomain.CurrentDomain.BaseDirectory, langue)
            Assert.Equal(quitter, t(0))
            Assert.Equal(noeuds, t(5))
            Assert.All(t, Sub(s) Assert.False(String.IsNullOrEmpty(s)))
        Finally
            AppDomain.Unload(domaine)
        End Try
    End Sub
End Class
