''' <summary>
''' Provides a bottom-docked WinForms bar that draws a skinned image into an offscreen bitmap and
''' copies it onto the control. NBcases chooses how it works. At 5 it is a tab strip whose highlight
''' tile follows the finger and which raises MenuDown, MenuChange and MenuUp. At any other value the
''' screen width is split into NBcases equal cells of outlined button text, and Clicked is raised
''' when the press and the release land in the same cell and that cell has text. Mode, SetBouton and
''' SetActifBouton each redraw at once, and the mouse handlers do nothing while mouselocked is set.
''' </summary>
Public Class toolbar
    Inherits System.Windows.Forms.Control

    ''' <summary>
    ''' Holds the text and the font size of one button cell.
    ''' </summary>
    Private Structure bt
        Dim Texte As String
        Dim Taille As Integer
    End Structure

    ''' <summary>
    ''' Draw and the mouse handlers read slots from 1 up to the cell count, so slot 0 is never read
    ''' by them.
    ''' </summary>
    Private Boutons() As bt
    Private BMP As Bitmap
    Private BMPfond As Bitmap
    ''' <summary>
    ''' Left edge of the highlight tile while dragging, centred on the finger by subtracting half a
    ''' tile width.
    ''' </summary>
    Private Xcurseur As Integer
    Private DestRect As Rectangle
    Private MenuActif As Integer
    Private NBcases As Integer
    Private Srect As Rectangle
    ''' <summary>
    ''' Cell number recorded on press and compared again on release.
    ''' </summary>
    Private Bouton As Integer
    ''' <summary>
    ''' Is true between press and release in tab mode, so that Draw places the tile at Xcurseur
    ''' instead of snapping it to MenuActif.
    ''' </summary>
    Private CursorOn As Boolean

    Public Event MenuChange(ByVal Numero As Integer)
    Public Event MenuDown(ByVal Numero As Integer)
    Public Event MenuUp(ByVal Numero As Integer)
    Public Event Clicked(ByVal Numero As Integer)

    Public ReadOnly Property GetMenuActif() As Integer
        Get
            Return MenuActif
        End Get
    End Property

    Public Property Mode() As Integer
        Get
            Return NBcases
        End Get
        Set(ByVal value As Integer)
            ' Changing the mode redraws at once but leaves MenuActif unchanged.
            NBcases = value
            Draw()
        End Set
    End Property

    ''' <summary>
    ''' Builds the bar across the bottom of the form, 80 px high at scale 1, with ModeInitial as its
    ''' first mode and room for three buttons.
    ''' </summary>
    Public Sub New(ByVal ModeInitial As Integer)
        BMPfond = Skin.getskin("toolbar")
        ' The background is the top 80 rows of the skin; the highlight tiles start at row 240.
        Srect = New Rectangle(0, 0, BMPfond.Width, 80)
        ReDim Boutons(3)
        NBcases = ModeInitial
        Me.Dock = DockStyle.Bottom
        Me.Height = CInt(80 * ScreenScale)
        BMP = New Bitmap(ScreenWidth, Me.Height)
        AddHandler Me.Paint, AddressOf C_Paint
        AddHandler Me.MouseDown, AddressOf C_MouseDown
        AddHandler Me.MouseUp, AddressOf C_MouseUp
        AddHandler Me.MouseMove, AddressOf C_MouseMove
    End Sub

    Sub SetBouton(ByVal Numero As Integer, ByVal Texte As String, ByVal Taille As Integer)
        Boutons(Numero).Texte = Texte
        Boutons(Numero).Taille = Taille
        Draw()
    End Sub

    Sub SetActifBouton(ByVal numero As Integer)
        MenuActif = numero
        Draw()
    End Sub

    Private Sub C_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Draw()
    End Sub

    ''' <summary>
    ''' Composes the background, then either the highlight tile or the button texts, then paints
    ''' through CreateGraphics instead of the Paint arguments, so setters and mouse handlers can
    ''' call it directly.
    ''' </summary>
    Private Sub Draw()
        Dim Ecran As Graphics
        Dim I As Integer
        Ecran = Graphics.FromImage(BMP)
        Ecran.Clear(CouleurFond)

        Ecran.DrawImage(BMPfond, New Rectangle(0, 0, BMPfond.Width * ScreenScale, 80 * ScreenScale), Srect, GraphicsUnit.Pixel)

        If NBcases = 5 Then
            If CursorOn Then
                ' During a drag the source column equals the destination X, so the tile shows the
                ' row-240 artwork lying under the finger.
                Ecran.DrawImage(BMPfond, New Rectangle(Xcurseur, 0, 96 * ScreenScale, 80 * ScreenScale), New Rectangle(Xcurseur, 240, 96, 80), GraphicsUnit.Pixel)
            Else
                ' When not dragging, the tile snaps to the active tab: at scale 1, tab 2 starts at
                ' x = 192.
                Ecran.DrawImage(BMPfond, New Rectangle(MenuActif * 96 * ScreenScale, 0, 96 * ScreenScale, 80 * ScreenScale), New Rectangle(MenuActif * 96, 240, 96, 80), GraphicsUnit.Pixel)
            End If

        Else
            For I = 1 To NBcases
                If Not Boutons(I).Texte = "" Then

                    ' Four black copies offset one pixel diagonally form an outline around the
                    ' white text drawn last. With ScreenWidth 480 and 3 cells, cell 2 starts at x
                    ' = 160.
                    DrawTxt(Ecran, ScreenWidth / NBcases * (I - 1) + 1, 1, Boutons(I).Texte, Color.Black, Boutons(I).Taille, FontStyle.Bold, StringAlignment.Center, ScreenWidth / NBcases, 80 * Echelle, False, False, False)
                    DrawTxt(Ecran, ScreenWidth / NBcases * (I - 1) + 1, -1, Boutons(I).Texte, Color.Black, Boutons(I).Taille, FontStyle.Bold, StringAlignment.Center, ScreenWidth / NBcases, 80 * Echelle, False, False, False)
                    DrawTxt(Ecran, ScreenWidth / NBcases * (I - 1) - 1, 1, Boutons(I).Texte, Color.Black, Boutons(I).Taille, FontStyle.Bold, StringAlignment.Center, ScreenWidth / NBcases, 80 * Echelle, False, False, False)
                    DrawTxt(Ecran, ScreenWidth / NBcases * (I - 1) - 1, -1, Boutons(I).Texte, Color.Black, Boutons(I).Taille, FontStyle.Bold, StringAlignment.Center, ScreenWidth / NBcases, 80 * Echelle, False, False, False)

                    DrawTxt(Ecran, ScreenWidth / NBcases * (I - 1), 0, Boutons(I).Texte, Color.White, Boutons(I).Taille, FontStyle.Bold, StringAlignment.Center, ScreenWidth / NBcases, 80 * Echelle, False, False, False)
                End If
            Next
        End If

        Ecran.Dispose()

        Dim g As Graphics
        g = Me.CreateGraphics()
        g.DrawImage(BMP, 0, 0)
        g.Dispose()

    End Sub

    Private Sub C_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' While the shared mouselocked flag is set, presses are ignored and no event is raised.
        If mouselocked Then Exit Sub
        Select Case NBcases
            Case 5
                CursorOn = True
                Xcurseur = e.X - 96 * ScreenScale / 2
                ' Reports the tab that was active before the press, because MenuActif is only
                ' updated below.
                RaiseEvent MenuDown(MenuActif)

                ' The tab index rounds down: with a 480-pixel background at scale 1 each tab is 96
                ' wide, so X = 200 gives Int(199 / 96) = 2. X = 0 gives -1, which is clamped to 0
                ' before it is compared and kept.
                If MenuActif <> Math.Max(Int((e.X - 1) / (BMPfond.Width * ScreenScale / NBcases)), 0) Then
                    MenuActif = Int((e.X - 1) / (BMPfond.Width * ScreenScale / NBcases))
                    If MenuActif < 0 Then MenuActif = 0

                    RaiseEvent MenuChange(MenuActif)
                End If
                Draw()

            Case Else
                ' Cells are numbered from 1: with ScreenWidth 480 and 3 cells, X = 250 gives
                ' Int(250 / 160) + 1 = 2.
                Bouton = Int(e.X / (ScreenWidth / NBcases)) + 1
        End Select
    End Sub

    Private Sub C_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If mouselocked Then Exit Sub
        Select Case NBcases
            Case 5
                CursorOn = False
                ' On release the tile position snaps back to the active tab's unscaled column.
                Xcurseur = MenuActif * 96
                RaiseEvent MenuUp(MenuActif)
                Draw()

            Case Else
                ' Clicked fires only when the release falls in the pressed cell and that cell has
                ' text, so sliding off a button cancels it.
                If Bouton = Int(e.X / (ScreenWidth / NBcases)) + 1 Then
                    If Not Boutons(Bouton).Texte = "" Then RaiseEvent Clicked(Bouton)
                End If
        End Select
    End Sub

    Private Sub C_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If mouselocked Then Exit Sub
        ' As on the form, only a move with the finger down counts.
        If e.Button = MouseButtons.None Then Exit Sub

        Select Case NBcases
            Case 5
                ' While the mouse is captured the finger may go past either edge: the index is
                ' kept between the first and the last tab.
                If MenuActif <> Math.Min(Math.Max(Int((e.X - 1) / (BMPfond.Width * ScreenScale / NBcases)), 0), NBcases - 1) Then
                    MenuActif = Int((e.X - 1) / (BMPfond.Width * ScreenScale / NBcases))
                    If MenuActif < 0 Then MenuActif = 0
                    If MenuActif > NBcases - 1 Then MenuActif = NBcases - 1

                    RaiseEvent MenuChange(MenuActif)
                End If

                ' The tile follows the finger on every move, even when the active tab has not
                ' changed.
                Xcurseur = e.X - 96 * ScreenScale / 2
                Draw()

        End Select
    End Sub

End Class
