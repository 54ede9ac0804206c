' Loads images\photo.jpg and keeps the scale and the top-left offset at which it is shown centred
' on the screen. The starting zoom fits a photo wider than the screen to ScreenWidth and is also
' the lowest zoom SetZoom allows. Vertical centring leaves 80 px of the screen height out.
Imports System.Drawing
Public Class zoom

    Dim _BMP As Bitmap
    Dim _ZoomLevel As Single
    Dim _ZoomMini As Single
    Dim _X As Integer
    Dim _Y As Integer

    '
    ' Propriétés pour les coordonnées de la photo
    '
    Public Property X() As Integer
        Get
            Return _X
        End Get
        Set(ByVal value As Integer)
            _X = value
        End Set
    End Property

    Public Property Y() As Integer
        Get
            Return _Y
        End Get
        Set(ByVal value As Integer)
            _Y = value
        End Set
    End Property

    Public ReadOnly Property Width() As Integer
        Get
            If _BMP Is Nothing Then
                Return 0
            Else
                Return _BMP.Width
            End If
        End Get
    End Property

    Public ReadOnly Property Height() As Integer
        Get
            If _BMP Is Nothing Then
                Return 0
            Else
                Return _BMP.Height
            End If
        End Get
    End Property

    '
    ' Propriétés pour le niveau de zoom
    '
    Public Property ZoomLevel() As Single
        Get
            Return _ZoomLevel
        End Get
        Set(ByVal value As Single)
            _ZoomLevel = value
        End Set
    End Property

    Public ReadOnly Property BMP() As Bitmap
        Get
            Return _BMP
        End Get
    End Property

    Public Sub dispose()
        If Not _BMP Is Nothing Then
            _BMP.Dispose()
            _BMP = Nothing
        End If
    End Sub

    Public Sub New()
        ' The path's separators are changed to the platform's before loading.
        _BMP = New Bitmap((cheminCourant & "\images\photo.jpg").Replace("\"c, IO.Path.DirectorySeparatorChar))
        If _BMP.Width > ScreenWidth Then
            ' With ScreenWidth 480 and a 960 px photo, the zoom is 0.5 and X is 0.
            _ZoomLevel = ScreenWidth / _BMP.Width
            _ZoomMini = _ZoomLevel
        Else
            ' A narrower photo is shown at its own size, which is also its zoom-out limit.
            _ZoomLevel = 1.0F
            _ZoomMini = _ZoomLevel
        End If

        _X = (ScreenWidth - (_BMP.Width * _ZoomLevel)) / 2
        _Y = (ScreenHeight - 80 - (_BMP.Height * _ZoomLevel)) / 2
    End Sub

    ''' <summary>
    ''' A sens of +1 or -1 changes the zoom by 0.2 per call. The zoom has no upper limit, only the
    ''' lower one set at construction. X and Y are recomputed so the photo stays centred, which
    ''' discards any offset set through the properties.
    ''' </summary>
    Public Sub SetZoom(ByVal sens As Integer)
        _ZoomLevel += sens * 0.2
        If _ZoomLevel < _ZoomMini Then _ZoomLevel = _ZoomMini
        Me.X = CInt((ScreenWidth - _BMP.Width * _ZoomLevel) / 2)
        Me.Y = CInt((ScreenHeight - 80 - _BMP.Height * _ZoomLevel) / 2)

    End Sub
End Class
