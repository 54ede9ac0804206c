' Builds a scrolling list picture from an XML file of up to three nested levels and lets the user
' walk down through it. The constructor loads the file and works out the depth from the first
' entry. start, and later MakeListe, then count and draw the rows of the current level into
' BMPliste, with DrawNode registering one click region per row. TestClick either raises Clicked
' with the chosen row's values at the deepest level, or stores the row's key in ChampRecherche and
' rebuilds one level down; GoBack rebuilds one level up. After slide(True), LTimer moves Y with a
' decaying speed and raises OnTimer on each step.
Imports System.Drawing
Imports System.Xml
Imports System.Windows.Forms

Public Class liste

    ''' <summary>
    ''' Yliste is the resting top of the list and also the base of the lower scroll limit; Lliste is
    ''' the row width and HZone the row height, so a drawn list is always a multiple of 60 pixels
    ''' high.
    ''' </summary>
    Private Const Yliste As Integer = 65
    Private Const Lliste As Integer = 460
    Private Const HZone As Integer = 60
    Private PosListe As Integer = Yliste
    Private XMLdoc As New XmlDocument
    ''' <summary>
    ''' LevelTotal is 0 when the file failed to load or has no entries, which MakeListe turns into
    ''' the empty message; otherwise it is 1 to 3.
    ''' </summary>
    Private LevelTotal As Integer = 1   'Nombre de niveau de la liste
    Private LevelCourant As Integer = 1 'Niveau de la liste actuelle
    Private PremierNode As String       'Node racine de la liste
    Private ChampRetour As String       'Champ dont le adress en retour
    Private ChampRetour2 As String      'Champ dont le param 2 en retour
    Private ChampRetourSeul As Boolean  'Y a t il un champ a renvoyé
    ''' <summary>
    ''' The constructor fills these arrays at indexes 1 to 3 to match LevelCourant.
    ''' </summary>
    Private Titres(3) As String         'Titres et sous titres 
    Private ChampAffiche(3) As String   'Champ à afficher pour chaque niveau
    Private ChampRecherche(3) As String 'Valeur du champ recherche

    Private BMPliste As Bitmap
    Private Speed As Single
    Private WithEvents LTimer As New Timer()

    Private Titre As String = ""
    Private Titre2 As String = ""


    Public Event Clicked(ByVal Retour1 As String, ByVal Retour2 As String, ByVal Retour3 As String)
    Public Event Reload()
    Public Event OnLoaded()
    Public Event OnEmpty()
    Public Event OnTimer()


    Public ReadOnly Property BMP() As Bitmap
        Get
            Return BMPliste
        End Get
    End Property

    ''' <summary>
    ''' Starts or stops the inertia timer at a 10 ms interval; Speed must already be set through
    ''' Vitesse, since each tick only decays it.
    ''' </summary>
    Public Sub slide(ByVal OnOff As Boolean)
        LTimer.Interval = 10
        LTimer.Enabled = OnOff
    End Sub

    Public Property Y As Integer
        Get
            Return PosListe
        End Get
        Set(ByVal value As Integer)
            PosListe = value
        End Set
    End Property

    Public Property Vitesse As Single
        Get
            Return Speed
        End Get
        Set(ByVal value As Single)
            Speed = value
        End Set
    End Property

    Public ReadOnly Property H As Integer
        Get
            Return BMPliste.Height
        End Get
    End Property

    ''' <summary>
    ''' Ho gives Yliste, which LTimer_Tick uses in the lower scroll limit.
    ''' </summary>
    Public ReadOnly Property Ho As Integer
        Get
            Return Yliste
        End Get
    End Property

    Public ReadOnly Property CurLevel As Integer
        Get
            Return LevelCourant
            End Get
    End Property

    Public ReadOnly Property TitreCourant As String
        Get
            Return Titres(LevelCourant)
            End Get
    End Property



    ''' <summary>
    ''' At the deepest level the row's values go out through Clicked, with the second one replaced
    ''' by Nothing when the constructor was told only one value is returned. Above that level,
    ''' Param1 becomes this level's search key, so MakeListe then shows only the children of the
    ''' entry whose first attribute equals it, and the list is rebuilt one level down.
    ''' </summary>
    Public Sub TestClick(ByVal Zdown As Integer)

        If LevelTotal = LevelCourant Then
            If ChampRetourSeul Then
                RaiseEvent Clicked(Z(Zdown).Param1, Nothing, Z(Zdown).Param3)
            Else
                RaiseEvent Clicked(Z(Zdown).Param1, Z(Zdown).Param2, Z(Zdown).Param3)
            End If
        Else
            ChampRecherche(LevelCourant) = Z(Zdown).Param1
            LevelCourant = LevelCourant + 1
            ' Cleared before MakeListe, because DrawNode calls AddZone again for every row it
            ' draws.
            Z.Clear()
            MakeListe()
            RaiseEvent Reload()
        End If

    End Sub


    ''' <summary>
    ''' Only records settings and reads the file; nothing is drawn until start. On a load failure
    ''' LevelTotal becomes 0 and the constructor returns early, so Z is not replaced and PremierNode
    ''' stays unset.
    ''' </summary>
    Public Sub New(ByVal RepertoireXML As String, ByVal FichierXML As String, ByVal Titr As String, ByVal LeChampRetour As String, ByVal UnseulRetour As Boolean, ByVal ChampAffiche1 As String, Optional ByVal ChampAffiche2 As String = "", Optional ByVal ChampAffiche3 As String = "", Optional ByVal Titre1 As String = "", Optional ByVal Titre2 As String = "", Optional ByVal Titre3 As String = "", Optional ByVal LeChampRetour2 As String = "")

        ChampRetourSeul = UnseulRetour
        Titres(1) = Titre1
        Titres(2) = Titre2
        Titres(3) = Titre3
        Titre = (langage.TXT(2))
        Titre2 = Titr


        ChampRetour = LeChampRetour
        ChampRetour2 = LeChampRetour2
        ChampAffiche(1) = ChampAffiche1
        ChampAffiche(2) = ChampAffiche2
        ChampAffiche(3) = ChampAffiche3


        XMLdoc = New XmlDocument
        Try
            XMLdoc.Load(cheminCourant & "\" & RepertoireXML & "\" & FichierXML)
        Catch ex As Exception
            LevelTotal = 0
            RaiseEvent OnEmpty()
            Exit Sub
        End Try


        Z = New zones
        LevelTotal = 1
        ' The depth comes from the first entry only. Its tag name becomes PremierNode, and every
        ' element with that name, at any depth, counts as a top row. If that entry has children
        ' the list has two levels, and three if its first child has children too; ville containing
        ' rue containing num gives 3.
        If XMLdoc.DocumentElement.ChildNodes.Count > 0 Then

            PremierNode = XMLdoc.DocumentElement.FirstChild.Name
            Dim node As XmlNodeList = XMLdoc.DocumentElement.GetElementsByTagName(PremierNode)
            If node.Count > 0 Then
                If node(0).HasChildNodes Then
                    LevelTotal = 2
                    If node(0).FirstChild.HasChildNodes Then
                        LevelTotal = 3
                    End If
                End If
            End If

        Else
            LevelTotal = 0

        End If


    End Sub
    ''' <summary>
    ''' Draws the first level and raises OnLoaded.
    ''' </summary>
    Public Sub start()
        MakeListe()
    End Sub

    ''' <summary>
    ''' Rebuilds the previous level from its top. ChampRecherche keeps its old entries, and the one
    ''' for the level reached is overwritten by the next TestClick that descends.
    ''' </summary>
    Public Sub GoBack()
        LevelCourant = LevelCourant - 1
        Z.Clear()
        PosListe = Yliste
        MakeListe()
    End Sub


    ''' <summary>
    ''' The timer is stopped first because LTimer_Tick reads BMPliste.Height, and BMPliste is set to
    ''' Nothing here.
    ''' </summary>
    Public Sub dispose()

        LTimer.Enabled = False
        LTimer.Dispose()
        Z.Clear()
        If Not BMPliste Is Nothing Then
            BMPliste.Dispose()
            BMPliste = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Replaces the list picture with a 440 by 100 bitmap holding the empty message, centred at
    ''' height 50.
    ''' </summary>
    Private Sub ListeIsEmpty()

        '*** la liste est vide
        BMPliste = New Bitmap(440, 100)
        Dim G As Graphics = Graphics.FromImage(BMPliste)
        DrawTxt(G, 0, 50, ETXT(4), Color.LightPink, 10, FontStyle.Bold, StringAlignment.Center, OriginalWidth, 0, False, False, False)
        G.Dispose()

    End Sub


    Private Sub MakeListe()

        debugme("liste makeliste")
        ' The bitmap of the previous level is released before the new one is built.
        If Not BMPliste Is Nothing Then BMPliste.Dispose()

        '*** Construit la feuille en mémoire
        If LevelTotal = 0 Then                      'pas de liste
            ListeIsEmpty()

        Else
            Dim NBrNodes As Integer = 0
            Dim Content As XmlNodeList
            Dim Node As XmlNode
            Dim subNode As XmlNode
            Dim subsubNode As XmlNode
            Dim Y As Integer = 0
            ' Each rebuild puts the list back at its top position.
            PosListe = Yliste
            Content = XMLdoc.DocumentElement.GetElementsByTagName(PremierNode)
            If Content.Count = 0 Then               'Pas de liste 
                ListeIsEmpty()
            Else
                '*** calcul le nombre de lignes à afficher
                For Each Node In Content
                    If LevelCourant >= 2 Then
                        If Node.Attributes(0).Value = ChampRecherche(1) Then
                            For Each subNode In Node
                                If LevelCourant = 3 Then
                                    If subNode.Attributes(0).Value = ChampRecherche(2) Then
                                        For Each subsubNode In subNode
                                            NBrNodes = NBrNodes + 1
                                        Next
                                    End If
                                Else
                                    NBrNodes = NBrNodes + 1
                                End If
                            Next
                        End If
                    Else
                        NBrNodes = NBrNodes + 1
                    End If
                Next

                '*** Dessine les lignes
                ' An entry whose sub-level holds no row shows the empty message.
                If NBrNodes = 0 Then
                    ListeIsEmpty()
                Else
                    ' For example, 4 matching rows give a 460 by 240 bitmap, with rows drawn at Y
                    ' 0, 60, 120 and 180.
                    BMPliste = New Bitmap(Lliste, NBrNodes * HZone)
                    Dim G As Graphics = Graphics.FromImage(BMPliste)
                    G.Clear(Color.Black)
                    For Each Node In Content
                        If LevelCourant >= 2 Then
                            If Node.Attributes(0).Value = ChampRecherche(1) Then
                                For Each subNode In Node
                                    If LevelCourant = 3 Then
                                        If subNode.Attributes(0).Value = ChampRecherche(2) Then
                                            For Each subsubNode In subNode
                                                DrawNode(G, subsubNode, Y) : Y = Y + HZone
                                            Next
                                        End If
                                    Else
                                        DrawNode(G, subNode, Y) : Y = Y + HZone
                                    End If
                                Next
                            End If
                        Else
                            DrawNode(G, Node, Y) : Y = Y + HZone

                        End If
                    Next
                    G.Dispose()
                End If
            End If
        End If
        ' Once a list has been built, Titre switches from the constructor's initial text to the
        ' title passed as Titr.
        Titre = Titre2

        RaiseEvent OnLoaded()

    End Sub


    ''' <summary>
    ''' Draws one 460 by 60 row at offset Y: a dark gradient band, an orange to yellow marker square
    ''' at (10, Y+15), and a grey separator on the row's last pixel line, Y+59.
    ''' </summary>
    Private Sub DrawNode(ByVal G As Graphics, ByVal N As XmlNode, ByVal Y As Integer)
        '*** dessine une ligne
        Dim R As New Rectangle(0, Y, Lliste, HZone)
        GradientFill.Fill(G, R, Color.Black, Color.FromArgb(35, 35, 35), GradientFill.FillDirection.TopToBottom)

        GradientFill.Fill(G, New Rectangle(10, Y + 15, 20, 20), Color.Orange, Color.Yellow, GradientFill.FillDirection.TopToBottom)

        Dim Parties() As String
        Using crayon As New Pen(Color.FromArgb(50, 50, 50))
            G.DrawLine(crayon, 0, Y + HZone - 1, Lliste, Y + HZone - 1)
        End Using
        ' The label comes from the attribute named for the current level. With an @, the part
        ' before it is the title and the part after it a smaller italic subtitle, so "Gare@Quai 2"
        ' gives two lines, at Y+2 and Y+32; text after a second @ is not drawn.
        Dim Texte As String = N.Attributes(ChampAffiche(LevelCourant)).Value
        If InStr(Texte, "@") > 0 Then
            '*** Ajoute un soustitre
            Parties = Texte.Split("@"c)
            DrawTxt(G, 40, Y + 2, Parties(0), Color.White, 9, FontStyle.Regular, StringAlignment.Near, 0, 0, False, False, False)
            DrawTxt(G, 40, Y + 32, Parties(1), Color.DarkGray, 7, FontStyle.Italic, StringAlignment.Near, 0, 0, False, False, False)

        Else
            '*** affiche une ligne avec ajout automatique des ...
            DrawTxt(G, 40, Y + 5, Texte, Color.White, 11, FontStyle.Regular, StringAlignment.Near, 0, 0, False, False, False)

        End If


        ' Rows of the deepest level carry the ChampRetour attribute, the label and, when
        ' ChampRetour2 is set, that attribute too. Rows above carry their first attribute, which
        ' MakeListe compares with ChampRecherche after a click.
        If LevelCourant = LevelTotal Then

            If ChampRetour2 = "" Then
                Z.AddZone(R, "ecran", N.Attributes(ChampRetour).Value, N.Attributes(ChampAffiche(LevelCourant)).Value, directions.Haut, "E", "")
            Else
                Z.AddZone(R, "ecran", N.Attributes(ChampRetour).Value, N.Attributes(ChampAffiche(LevelCourant)).Value, directions.Haut, "E", N.Attributes(ChampRetour2).Value)
            End If
        Else
            '*** Zone clickable
            Z.AddZone(R, "ecran", N.Attributes(0).Value, N.Attributes(ChampAffiche(LevelCourant)).Value, directions.Haut, "E", "")
        End If


    End Sub

    ''' <summary>
    ''' Each tick multiplies Speed by 0.9 and adds it to PosListe until its magnitude is 3 or less.
    ''' Starting from 10, the steps are 9, 8.1, 7.29 and so on, ending after 11 moves. An Interval
    ''' of 200 ends the slide at once.
    ''' </summary>
    Private Sub LTimer_Tick() Handles LTimer.Tick
        If LTimer.Interval = 200 Then
            Speed = 0 : LTimer.Enabled = False : Exit Sub
        End If

        Speed *= 0.9


        If Math.Abs(Speed) > 3 Then
            PosListe = PosListe + Speed
            ' The position is clamped between Yliste at the top and Yliste - height + Ho - 5 at
            ' the bottom, and reaching either limit stops the motion. With a 300 pixel list the
            ' lower limit is 65 - 300 + 65 - 5 = -175.
            If PosListe > Yliste Then
                PosListe = Yliste : Speed = 0
            ElseIf PosListe < Yliste - BMPliste.Height + Ho - 5 Then
                PosListe = Yliste - BMPliste.Height + Ho - 5 : Speed = 0

            End If
            RaiseEvent OnTimer()
        Else
            LTimer.Enabled = False
        End If

    End Sub

End Class
