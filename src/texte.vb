''' <summary>
''' Scrolling text view of the METAR and bulletin screens, drawn into one bitmap 470 px wide. Y is
''' the screen row where row 0 of the bitmap shows, under the 40 px title; it scrolls like liste.
''' </summary>
Public Class texte

    Private Const Ytexte As Integer = 40
    Private Const Ltexte As Integer = 470
    Private _BMP As Bitmap
    Private _Titre As String
    Private _Texte As String
    Private Taille As Integer = 8
    Private PosTexte As Integer = Ytexte
    Private Speed As Single
    Private WithEvents TTimer As New Timer()

    Public Event OnTimer()

    ''' <summary>
    ''' An empty LeTexte shows the file xml\code.txt.
    ''' </summary>
    Public Sub New(ByVal code As String, ByVal LeTexte As String, ByVal LeTitre As String)
        _Titre = LeTitre
        _Texte = LeTexte
        If _Texte = "" Then
            Dim fichier As String = cheminCourant & "\xml\" & code & ".txt"
            If IO.File.Exists(fichier) Then
                _Texte = IO.File.ReadAllText(fichier)
            Else
                _Texte = langage.TXT(43)
            End If
        End If
        Dessine()
    End Sub

    Public ReadOnly Property BMP() As Bitmap
        Get
            Return _BMP
        End Get
    End Property

    Public ReadOnly Property titre() As String
        Get
            Return _Titre
        End Get
    End Property

    Public ReadOnly Property Width() As Integer
        Get
            Return _BMP.Width
        End Get
    End Property

    Public Property Y() As Integer
        Get
            Return PosTexte
        End Get
        Set(ByVal value As Integer)
            PosTexte = value
        End Set
    End Property

    Public Property Vitesse() As Single
        Get
            Return Speed
        End Get
        Set(ByVal value As Single)
            Speed = value
        End Set
    End Property

    ''' <summary>
    ''' -1 makes the text one step smaller and +1 one step bigger, then the bitmap is redrawn.
    ''' </summary>
    Public WriteOnly Property ZoomLevel() As Integer
        Set(ByVal value As Integer)
            Taille += value
            If Taille < 4 Then Taille = 4
            Dessine()
        End Set
    End Property

    Public Sub slide(ByVal OnOff As Boolean)
        TTimer.Interval = 10
        TTimer.Enabled = OnOff
    End Sub

    Public Sub dispose()
        TTimer.Enabled = False
        TTimer.Dispose()
        If Not _BMP Is Nothing Then
            _BMP.Dispose()
            _BMP = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The bitmap is as tall as the wrapped text.
    ''' </summary>
    Private Sub Dessine()
        Dim Police As New Font("Tahoma", Taille, FontStyle.Regular)
        Dim Hauteur As Integer
        Using mesure As New Bitmap(1, 1)
            Using G As Graphics = Graphics.FromImage(mesure)
                Hauteur = CInt(G.MeasureString(_Texte, Police, Ltexte).Height) + 10
            End Using
        End Using
        If Not _BMP Is Nothing Then _BMP.Dispose()
        _BMP = New Bitmap(Ltexte, Hauteur)
        Using G As Graphics = Graphics.FromImage(_BMP)
            G.Clear(CouleurFond)
            G.DrawString(_Texte, Police, New SolidBrush(Color.White), New RectangleF(0, 0, Ltexte, Hauteur))
        End Using
        Police.Dispose()
    End Sub

    ''' <summary>
    ''' Inertia scroll, as in liste: speed loses 10% each tick and stops at 3 px per tick or less.
    ''' </summary>
    Private Sub TTimer_Tick() Handles TTimer.Tick
        Speed *= 0.9
        If Math.Abs(Speed) > 3 Then
            PosTexte = PosTexte + Speed
            If PosTexte > Ytexte Then
                PosTexte = Ytexte : Speed = 0
            ElseIf PosTexte < 2 * Ytexte - _BMP.Height - 5 Then
                PosTexte = 2 * Ytexte - _BMP.Height - 5 : Speed = 0
            End If
            RaiseEvent OnTimer()
        Else
            TTimer.Enabled = False
        End If
    End Sub
End Class
