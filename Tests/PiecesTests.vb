Imports System.Threading.Tasks

''' <summary>
''' Tests of the shared building blocks: keyboard, XML list, toolbar, yes/no box, alpha drawing and
''' GPS.
''' </summary>
Public Class PiecesTests

    ''' <summary>
    ''' A tap is a press and a release at the same point; only the release types a key.
    ''' </summary>
    Private Sub Tape(ByVal c As clavier, ByVal x As Integer, ByVal y As Integer)
        c.Touche(x, y, True)
        c.Touche(x, y, False)
    End Sub

    <Theory>
    <InlineData(True, "AZ 1")>
    <InlineData(False, "QW 1")>
    Sub UnMotSeTapeAuClavier(ByVal azerty As Boolean, ByVal attendu As String)
        Dossier()
        Francais()
        Configuration.Azerty = azerty
        ' Sound and vibration are switched on so that the tap path runs with both, and sound is
        ' switched off again at the end because Configuration is shared.
        Configuration.son = True
        Configuration.vibreur = True
        Dim c As New clavier("Ville", "Tape")
        ' On AZERTY, row 2, columns 1 and 2 type "AZ" (on QWERTY, "QW"); then come a space, "1"
        ' and "3", and backspace removes the "3", leaving "AZ 1".
        Tape(c, 24, 307)   ' row 2, column 1
        Tape(c, 72, 307)   ' row 2, column 2
        Tape(c, 312, 417)  ' space
        Tape(c, 24, 252)   ' 1
        Tape(c, 120, 252)  ' 3
        Tape(c, 408, 417)  ' backspace
        Assert.Equal(attendu, c.mot)
        ' A press moved off its key types nothing.
        c.Touche(24, 252, True)
        ' The key is pressed on "1" and released on "2", which differ, so nothing is added to the
        ' word.
        c.Touche(72, 252, False)
        Assert.Equal(attendu, c.mot)
        Configuration.son = False
    End Sub

    <Fact>
    Sub UneListeXmlDescendEtRemonteSesNiveaux()
        Dossier()
        Francais()
        Dim retour As String = Nothing, nb As String = Nothing
        ' The world-city screen's list of countries, in the current language.
        LangageCourant = 4
        Dim l As New liste("config", "pays" & LangageCourant.ToString & ".xml", "Pays", "code", True, "nom", "nom", "", "Continents", "Pays", "", "nb")
        AddHandler l.Clicked, Sub(r1, r2, r3)
                                  retour = r1
                                  nb = r3
                              End Sub
        ' The list starts at level 1 with two continent zones; zone 2 reads "Afrika", and the list
        ' height is 120.
        l.start()
        Assert.Equal(1, l.CurLevel)
        Assert.Equal(2, Z.ZonesClick.Count)
        Assert.Equal("Afrika", Z(2).Param2)
        Assert.Equal(120, l.H)
        ' A tap at y 30 opens a continent, and its level has two country zones.
        l.TestClick(Z.GetClicked(100, 30))
        Assert.Equal(2, l.CurLevel)
        Assert.Equal("Pays", l.TitreCourant)
        Assert.Equal(2, Z.ZonesClick.Count)
        ' A tap at y 90 picks the second country; the Clicked event returns its code and its "nb"
        ' attribute.
        l.TestClick(Z.GetClicked(100, 90))
        Assert.Equal("GB", retour)
        Assert.Equal("2", nb)
        l.GoBack()
        Assert.Equal(1, l.CurLevel)
        l.dispose()
        ' A continent with no country yet: its level shows the empty message.
        File.WriteAllText(Path.Combine(cheminCourant, "config", "vide.xml"), "<root><continent nom='Europa'><pays code='ES' nom='Spanien' nb='3'/></continent><continent nom='Asien'/></root>")
        l = New liste("config", "vide.xml", "Pays", "code", True, "nom", "nom", "", "Continents", "Pays", "", "nb")
        l.start()
        ' y 90 is the second continent, Asien; its level has height 100 instead of 120.
        l.TestClick(Z.GetClicked(100, 90))
        Assert.Equal(2, l.CurLevel)
        Assert.Equal(100, l.H)
        l.dispose()
        ' The language is set back to French for the tests that follow.
        LangageCourant = 1
    End Sub

    <Fact>
    Sub LaBarreNeCliqueQueSurUnBoutonNommeEtChangeDeMenuAuGlisser()
        Dossier()
        Francais()
        ' unlockmouse is called first so that the toolbar reacts to the finger.
        unlockmouse()
        Dim tb As New toolbar(5)
        Dim clics As New List(Of Integer), menus As New List(Of String)
        AddHandler tb.Clicked, Sub(n) clics.Add(n)
        AddHandler tb.MenuChange, Sub(n) menus.Add("change " & n)
        AddHandler tb.MenuUp, Sub(n) menus.Add("up " & n)
        tb.Mode = 2
        ' Only button 1 gets a name; button 2 stays unnamed.
        tb.SetBouton(1, "Annuler", 9)
        tb.SetBouton(2, "", 9)
        Doigt(tb, "Down", 100, 40) : Doigt(tb, "Up", 100, 40)
        Doigt(tb, "Down", 300, 40) : Doigt(tb, "Up", 300, 40)
        ' A press on button 1 that is released over button 2 clicks neither.
        Doigt(tb, "Down", 100, 40) : Doigt(tb, "Up", 300, 40)
        ' Of the three gestures, only the tap on the named button is recorded.
        Assert.Equal({1}, clics)
        tb.Mode = 5
        ' In mode 5 a drag from x 50 to x 250 raises a change to tab 2, and the release raises up
        ' for tab 2.
        Doigt(tb, "Down", 50, 40)
        Doigt(tb, "Move", 250, 40)
        Doigt(tb, "Up", 250, 40)
        Assert.Equal({"change 2", "up 2"}, menus)
        Assert.Equal(2, tb.GetMenuActif)
        ' Dragged on past the right edge, the finger stays on the last tab.
        Doigt(tb, "Down", 250, 40)
        ' Both moves lie past the 480 px width, yet only one change is recorded, to tab 4, the
        ' last tab.
        Doigt(tb, "Move", 600, 40)
        Doigt(tb, "Move", 700, 40)
        Doigt(tb, "Up", 700, 40)
        Assert.Equal({"change 2", "up 2", "change 4", "up 4"}, menus)
    End Sub

    <Fact>
    Sub UneQuestionRecoitOui()
        Dossier()
        Francais()
        ' reponse is awaited on a worker task while the test thread pumps messages in Attendre to
        ' find the box.
        Dim question As Task(Of String) = Task.Run(Function() New BoxOuiNon("Supprimer ce favori ?", "ouinon").reponse)
        Dim boite As Form = Nothing
        Assert.True(Attendre(Function()
                                 ' Invoke needs a created handle, so the wait also requires
                                 ' IsHandleCreated.
                                 boite = Application.OpenForms.OfType(Of FormOuiNon)().FirstOrDefault()
                                 Return boite IsNot Nothing AndAlso boite.IsHandleCreated
                             End Function))
        ' The YES button of the box centred across the screen and a third of the way down.
        boite.Invoke(New MethodInvoker(Sub() Doigt(boite, "Up", (480 - 440) \ 2 + 300, (800 - 240) \ 3 + 195)))
        Assert.True(question.Wait(5000))
        Assert.Equal("YES", question.Result)
        ' The box's thread ends with its form; what it left to the finalizer goes before the next
        ' test draws.
        Assert.True(Attendre(Function() boite.IsDisposed))
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    <Fact>
    Sub UnDemiTransparentSeMelangeAuFond()
        Using fond As New Bitmap(10, 10), rouge As New Bitmap(4, 4)
            Using g As Graphics = Graphics.FromImage(fond)
                g.Clear(Color.White)
            End Using
            Using g As Graphics = Graphics.FromImage(rouge)
                g.Clear(Color.Red)
            End Using
            Using g As Graphics = Graphics.FromImage(fond)
                ' A 4 x 4 red square drawn at (2, 2) with alpha 128 covers pixels 2 to 5.
                dessin.DrawAlpha(g, rouge, 128, 2, 2)
            End Using
            Dim p As Color = fond.GetPixel(3, 3)
            ' Red stays 255, while green and blue fall to about 255 x (1 - 128 / 255) = 127; the
            ' range allows for rounding.
            Assert.Equal(255, p.R)
            Assert.InRange(p.G, 126, 128)
            Assert.InRange(p.B, 126, 128)
            ' The pixels (7, 7) and (1, 1) lie outside the square and stay white.
            Assert.Equal(Color.White.ToArgb(), fond.GetPixel(7, 7).ToArgb())
            Assert.Equal(Color.White.ToArgb(), fond.GetPixel(1, 1).ToArgb())
        End Using
    End Sub

    <Fact>
    Sub LeGpsFixeSaPositionPuisTrouveLaVilleLaPlusProche()
        Dossier()
        Francais()
        AvecServeur()
        Dim fichier As String = Path.Combine(cheminCourant, "gps.txt")
        ' The file gives a position line and one line per satellite; the environment variable
        ' points Xgps to it.
        File.WriteAllLines(fichier, {"position 43.30 5.40", "satellite 5 45 120 38 1", "satellite 12 30 200 20 0"})
        Environment.SetEnvironmentVariable("POCKETWIND_GPS", fichier)
        ' Located and VilleFound are delivered through this thread's message loop, which Attendre
        ' pumps.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim g As New Xgps
        Dim position As String = Nothing, ville As String = Nothing
        AddHandler g.Located, Sub(lat, lon) position = lat & " " & lon
        AddHandler g.VilleFound, Sub(code, nom) ville = code & "@" & nom
        Assert.True(Attendre(Function() ville IsNot Nothing))
        ' 43.30 and 5.40 come back as "43.3 5.4".
        Assert.Equal("43.3 5.4", position)
        Assert.Equal("FRMA0003@Marseille", ville)
        ' Satellite 5, the highest (57 px out), at azimuth 120°: right of the centre (84, 84) and below.
        Assert.Equal(Color.Green.ToArgb(), g.BMP.GetPixel(137, 116).ToArgb())
        g.Dispose()
        ' The variable is cleared so that no later Xgps reads this file.
        Environment.SetEnvironmentVariable("POCKETWIND_GPS", Nothing)
    End Sub
End Class
