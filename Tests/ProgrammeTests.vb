Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' Form1 as the program runs it, started with French already chosen: taps on its screen and its
''' toolbar, and the boxes it raises answered as a user answers them.
''' </summary>
Public Class ProgrammeTests
    Implements IDisposable

    Private ReadOnly Forme As Form1
    Private ReadOnly Erreurs As New List(Of Exception)
    Private ReadOnly Fin As New CancellationTokenSource

    Public Sub New()
        Dossier()
        Francais()
        Call New config().SaveConfig("internal", "langue", "numero", "1")
        AddHandler Application.ThreadException, AddressOf Erreur
        Forme = pocketwindV4.My.MyProject.Forms.Form1
        LicStatut = -1
        Task.Run(AddressOf Repondre)
        Forme.Show()
        Assert.True(Attendre(Function() Forme.TB IsNot Nothing AndAlso Not Forme.fTimer.Enabled AndAlso Not mouselocked))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Fin.Cancel()
        Forme.fTimer.Enabled = False
        RemoveHandler Application.ThreadException, AddressOf Erreur
        Forme.Dispose()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Private Sub Erreur(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Erreurs.Add(e.Exception)
    End Sub

    ''' <summary>
    ''' A tap on the form or its toolbar, then the slide it starts, until the next screen is built.
    ''' </summary>
    Private Sub Tape(ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
        Doigt(c, "Down", x, y)
        Doigt(c, "Up", x, y)
        Assert.True(Attendre(Function() Not Forme.fTimer.Enabled AndAlso Not mouselocked))
    End Sub

    ''' <summary>
    ''' Answers each box the program raises: the message box once the screen behind it has been
    ''' repainted, as the system repaints what a box covers, and the program's own box, where one
    ''' spot lies on both its OK and its YES.
    ''' </summary>
    Private Sub Repondre()
        Dim vues As New HashSet(Of Form)
        Do Until Fin.IsCancellationRequested
            Thread.Sleep(100)
            Dim boites() As Form = {}
            Try
                boites = Application.OpenForms.Cast(Of Form).Where(Function(f) TypeOf f IsNot Form1 AndAlso f.IsHandleCreated).ToArray()
            Catch ex As InvalidOperationException
            End Try
            For Each f As Form In boites.Where(Function(b) vues.Add(b))
                f.Invoke(New MethodInvoker(Sub()
                                               Try
                                                   If TypeOf f Is FormOuiNon Then
                                                       Doigt(f, "Up", (480 - 440) \ 2 + 280, (800 - 240) \ 3 + 195)
                                                   Else
                                                       Forme.Refresh()
                                                       f.Close()
                                                   End If
                                               Catch ex As Exception
                                                   Erreurs.Add(ex)
                                               End Try
                                           End Sub))
            Next
        Loop
    End Sub

    <Fact>
    Sub UnTelechargementRefuseMeneQuandMemeAuTexteDuBulletinEtDuMetar()
        AvecServeur()
        Telecharge("getairports.aspx?code=LFML", "xml", "liste.xml")
        Telecharge("getsinglemetar.aspx?code=LFML", "xml", "LFML.txt")
        Telecharge("getsingletaf.aspx?code=LFML", "xml", "LFMLTAF.txt")
        Tape(Forme.TB, 240, 40)     ' menu page 2
        Tape(Forme, 240, 430)       ' Bulletins marins
        Tape(Forme, 445, 450)       ' Corse: no file, the download is refused
        Assert.Empty(Erreurs)
        Assert.Equal(3, Forme.TB.Mode)
        Tape(Forme.TB, 240, 40)     ' Retour
        Assert.Equal(5, Forme.TB.Mode)

        Tape(Forme, 240, 100)       ' METAR / TAF
        Tape(Forme.TB, 300, 40)     ' the keyboard's OK: the airports' download is refused
        Assert.Equal(2, Forme.TB.Mode)
        Tape(Forme, 100, 95)        ' the airport already listed: its METAR's download is refused
        Assert.Empty(Erreurs)
        Assert.Equal(3, Forme.TB.Mode)
        Dim historique As New Xml.XmlDocument
        historique.Load(Path.Combine(cheminCourant, "config", "histometar.xml"))
        Assert.Equal("LFML", historique.DocumentElement.FirstChild.Attributes("code").Value)
    End Sub

    <Fact>
    Sub UnFavoriSupprimeLaisseSaCaseOuverteAUnAjout()
        Call New config().UpdateFavori("2", "FRBR0002", "Brest")
        Tape(Forme.TB, 140, 40)     ' menu page 1
        Tape(Forme, 240, 540)       ' Personnaliser l'accueil
        Tape(Forme, 300, 100)       ' slot 2, then YES to "Supprimer ce favori ?"
        Dim favoris As New Xml.XmlDocument
        favoris.Load(Path.Combine(cheminCourant, "config", "favoris.xml"))
        Assert.Equal("", favoris.SelectSingleNode("/root/favori[@numero=2]").Attributes("code").Value)
        Tape(Forme, 300, 100)       ' the emptied slot opens the keyboard
        Assert.Equal(2, Forme.TB.Mode)
    End Sub

    <Fact>
    Sub LeBasDUneTuileDeLAccueilOuvreSaVille()
        AvecServeur()
        Dim cfg As New config
        cfg.UpdateFavori("1", "FRPA0001", "Paris")
        cfg.UpdateFavori("3", "FRBR0002", "Brest")
        Telecharge("getweatherchannel.aspx?codeville=FRPA0001", "xml", "FRPA0001.xml")
        Tape(Forme.TB, 40, 40)      ' home, now with its favourites
        Tape(Forme, 100, 166)       ' the lower part of slot 1's tile
        Dim historique As New Xml.XmlDocument
        historique.Load(Path.Combine(cheminCourant, "config", "historique.xml"))
        Assert.Equal("FRPA0001", historique.DocumentElement.FirstChild.Attributes("code").Value)
    End Sub
End Class
