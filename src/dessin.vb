''' <summary>
''' Paints text, skinned title bars, nine-part boxes, translucent overlays and a yes/no prompt onto
''' a Graphics supplied by the caller. The other routines here call DrawTxt for their labels. Title
''' bars and boxes are built from bitmaps fetched by name from the shared Skin object. DrawMsgBox
''' stacks several DrawAlpha layers and then registers its two buttons as hit zones in the shared Z
''' object, so it must be drawn on the surface the user taps. Font sizes and title widths depend on
''' the global Echelle scale.
''' </summary>
Module dessin

    Public Sub DrawTxt(ByVal Cible As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal Texte As String, ByVal Couleur As Color, ByVal Taille As Integer, Optional ByVal Style As FontStyle = FontStyle.Regular, Optional ByVal Alignement As StringAlignment = StringAlignment.Center, Optional ByVal Largeur As Integer = 0, Optional ByVal Hauteur As Integer = 0, Optional ByVal Fond As Boolean = False, Optional ByVal Ombre As Boolean = False, Optional ByVal OmbreBlanche As Boolean = False)
        ' At half scale the size is remapped rather than halved: a size of 4 becomes 7 and any
        ' other size becomes 14.
        If Echelle = 0.5 Then
            If Taille = 4 Then Taille = 7 Else Taille = 14
        End If
        Dim Police As Font = New Font("Tahoma", Taille, Style)
        ' A zero width runs the box from X to the right edge of the 480-unit design width, so X=30
        ' gives a width of 450.
        If Largeur = 0 Then Largeur = OriginalWidth - X
        Dim HauteurTexte As Integer = Hauteur
        ' Without a given height the box reaches down to 1600 and the text is top-aligned; with a
        ' height the text is centred vertically inside it.
        If Hauteur = 0 Then
            HauteurTexte = 1600 - Y
        End If
        Dim rec As Rectangle = New Rectangle(X, Y, Largeur, HauteurTexte)
        ' NoClip lets glyphs overflow the rectangle instead of being cut at its edges.
        Dim txtformat As StringFormat = New StringFormat(Drawing.StringFormatFlags.NoClip)

        If Hauteur = 0 Then
            txtformat.LineAlignment = StringAlignment.Near
        Else
            txtformat.LineAlignment = StringAlignment.Center
        End If
        txtformat.Alignment = Alignement
        ' The shadow offset grows with the font size: Int(7/10)+1 = 1 and Int(14/10)+1 = 2.
        Dim decal As Integer = Int(Taille / 10) + 1
        Dim rec2 As Rectangle
        ' The background is painted first, over the whole rectangle, in the global CouleurFond, so
        ' the text lands on top of it.
        If Fond = True Then Cible.FillRectangle(New SolidBrush(CouleurFond), rec)
        If Ombre = True Then
            ' Draws the text nine times, shifted by -decal, 0 and +decal on each axis. This forms
            ' an outline behind the coloured text drawn afterwards.
            For ox As Integer = -1 To 1
                For oY As Integer = -1 To 1
                    rec2 = New Rectangle(X + ox * decal, Y + oY * decal, Largeur, HauteurTexte)
                    Cible.DrawString(Texte, Police, New SolidBrush(IIf(OmbreBlanche = True, Color.White, Color.Black)), rec2, txtformat)
                Next
            Next
        End If
        Cible.DrawString(Texte, Police, New SolidBrush(Couleur), rec, txtformat)
        Police.Dispose()
        Police = Nothing
    End Sub
    ''' <summary>
    ''' A line of plain white text at X,Y.
    ''' </summary>
    Public Sub DrawTxt(ByVal Cible As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal Texte As String)
        DrawTxt(Cible, X, Y, Texte, Color.White, 7)
    End Sub
    ''' <summary>
    ''' Lays a left cap at X, 35-pixel middle tiles at X+35, X+70 and so on, and a right cap whose
    ''' right edge is at X+Largeur.
    ''' </summary>
    Public Sub DrawTitre(ByVal Cible As Graphics, Optional ByVal X As Integer = 0, Optional ByVal Y As Integer = 0, Optional ByVal Largeur As Integer = 0, Optional ByVal Texte As String = "")
        Dim skinimg As Bitmap = Skin.getskin("titreleft")
        Dim i As Integer
        Cible.DrawImage(skinimg, New Rectangle(X, Y, 35, 35), New Rectangle(0, 0, 35, 35), GraphicsUnit.Pixel)
        skinimg = Skin.getskin("titremain")
        ' The bound is rounded to an Integer. Largeur 480 gives 11.71, so tiles 1 to 12 are drawn
        ' and the last one slips under the right cap. The default width of 0 draws no middle
        ' tiles.
        For i = 1 To ((Largeur - 70) / 35) + 0
            Cible.DrawImage(skinimg, New Rectangle(X + (35 * i), Y, 35, 35), New Rectangle(0, 0, 35, 35), GraphicsUnit.Pixel)
        Next
        skinimg = Skin.getskin("titreright")
        Cible.DrawImage(skinimg, New Rectangle(X + Largeur - 35, Y, 35, 35), New Rectangle(0, 0, 35, 35), GraphicsUnit.Pixel)
        ' The caption goes at 0,3 and spans the full design width, independent of X and Y.
        DrawTxt(Cible, 0, 3, Texte, Color.Yellow, 7, FontStyle.Bold, StringAlignment.Center)
        skinimg.Dispose()
        skinimg = Nothing
    End Sub
    Public Sub DrawTitreHilight(ByVal Cible As Graphics, Optional ByVal X As Integer = 0, Optional ByVal Y As Integer = 0, Optional ByVal Largeur As Integer = OriginalWidth, Optional ByVal Texte As String = "")
        ' Same layout as DrawTitre with highlight tiles, but the width is first multiplied by
        ' Echelle. At scale 2 the default 480 becomes 960.
        Largeur = Largeur * Echelle
        Dim skinimg As Bitmap = Skin.getskin("titrehilightleft")
        Dim i As Integer
        Cible.DrawImage(skinimg, New Rectangle(X, Y, 35, 35), New Rectangle(0, 0, 35, 35), GraphicsUnit.Pixel)
        skinimg = Skin.getskin("titrehilightmain")
        For i = 1 To ((Largeur - 70) / 35) + 0
            Cible.DrawImage(skinimg, New Rectangle(X + (35 * i), Y, 35, 35), New Rectangle(0, 0, 35, 35), GraphicsUnit.Pixel)
        Next
        skinimg = Skin.getskin("titrehilightright")
        Cible.DrawImage(skinimg, New Rectangle(X + Largeur - 35, Y, 35, 35), New Rectangle(0, 0, 35, 35), GraphicsUnit.Pixel)
        ' At Echelle 0.5, 7*0.5 = 3.5 rounds to 4, which DrawTxt then remaps to 7.
        DrawTxt(Cible, 0, 3, Texte, Color.Yellow, 7 * Echelle, FontStyle.Bold, StringAlignment.Center, Largeur)
        skinimg.Dispose()
        skinimg = Nothing
    End Sub
    ''' <summary>
    ''' Nine-part box whose pieces are named genre plus a suffix. Each piece is read as a square
    ''' whose side plat is the width of the topleft image.
    ''' </summary>
    Public Sub DrawBox(ByVal genre As String, ByVal Cible As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal Largeur As Integer, ByVal Hauteur As Integer)
        Dim skinimg As Bitmap = Skin.getskin(genre & "topleft")
        Dim i As Integer
        Dim plat As Integer = skinimg.Width
        Cible.DrawImage(skinimg, New Rectangle(X, Y, plat, plat), New Rectangle(0, 0, plat, plat), GraphicsUnit.Pixel)
        skinimg = Skin.getskin(genre & "top")
        ' Whole tiles along the top edge. With Largeur 190 and plat 30, (190-60)/30 = 4.33 gives 4
        ' tiles.
        For i = 1 To (Largeur - (2 * plat)) / plat
            Cible.DrawImage(skinimg, New Rectangle(X + plat * i, Y, plat, plat), New Rectangle(0, 0, plat, plat), GraphicsUnit.Pixel)
        Next
        ' After the loop i is one past the last tile. In that example 5*30 = 150 < 160, so a tile
        ' squeezed to half width fills the gap before the corner.
        If i * plat < Largeur - plat Then
            Cible.DrawImage(skinimg, New Rectangle(X + plat * i, Y, plat / 2, plat), New Rectangle(0, 0, plat, plat), GraphicsUnit.Pixel)
        End If
        skinimg = Skin.getskin(genre & "topright")
        Cible.DrawImage(skinimg, New Rectangle(X + Largeur - plat, Y, plat, plat), 0, 0, plat, plat, GraphicsUnit.Pixel, attr)
        skinimg = Skin.getskin(genre & "right")
        ' The side edges and the centre stretch a single source tile over the needed length
        ' instead of tiling it.
        Cible.DrawImage(skinimg, New Rectangle(X + Largeur - plat, Y + plat, plat, Hauteur - (2 * plat)), 0, 0, plat, plat, GraphicsUnit.Pixel, attr)
        skinimg = Skin.getskin(genre & "bottomright")
        ' The bottom corners are drawn at their natural image size.
        Cible.DrawImage(skinimg, X + Largeur - plat, Y + Hauteur - plat)
        skinimg = Skin.getskin(genre & "bottom")
        For i = 1 To (Largeur - (2 * plat)) / plat
            Cible.DrawImage(skinimg, New Rectangle(X + plat * i, Y + Hauteur - plat, plat, plat), New Rectangle(0, 0, plat, plat), GraphicsUnit.Pixel)
        Next
        If i * plat < Largeur - plat Then
            Cible.DrawImage(skinimg, New Rectangle(X + plat * i, Y + Hauteur - plat, plat / 2, plat), New Rectangle(0, 0, plat, plat), GraphicsUnit.Pixel)
        End If
        skinimg = Skin.getskin(genre & "bottomleft")
        Cible.DrawImage(skinimg, X, Y + Hauteur - plat)
        skinimg = Skin.getskin(genre & "left")
        Cible.DrawImage(skinimg, New Rectangle(X, Y + plat, plat, Hauteur - (2 * plat)), 0, 0, plat, plat, GraphicsUnit.Pixel, attr)
        skinimg = Skin.getskin(genre & "main")
        Cible.DrawImage(skinimg, New Rectangle(X + plat, Y + plat, Largeur - (2 * plat), Hauteur - (2 * plat)), 0, 0, plat, plat, GraphicsUnit.Pixel, attr)
        skinimg.Dispose()
        skinimg = Nothing
    End Sub
    ''' <summary>
    ''' Blends all of image onto gx at x,y at a constant opacity, from 0 (invisible) to 255
    ''' (opaque), through the native AlphaBlend. With AlphaFormat 0 the source's per-pixel alpha is
    ''' not used.
    ''' </summary>
    Public Sub DrawAlpha(ByVal gx As Graphics, ByVal image As Bitmap, ByVal transp As Byte, ByVal x As Integer, ByVal y As Integer)
        ' The Graphics on image exists only to obtain its device context. Both contexts are
        ' released before the Using block ends.
        Using g As Graphics = Graphics.FromImage(image)
            Dim hdc As IntPtr = gx.GetHdc()
            Dim hdc2 As IntPtr = g.GetHdc()
            Dim bf As BlendFunction = New BlendFunction()
            bf.BlendOp = BlendOperation.AC_SRC_OVER
            bf.BlendFlags = BlendFlags.Zero
            bf.SourceConstantAlpha = transp
            bf.AlphaFormat = 0
            PlatformAPIs.AlphaBlend(hdc, x, y, image.Width, image.Height, hdc2, 0, 0, image.Width, image.Height, bf)
            gx.ReleaseHdc(hdc)
            g.ReleaseHdc(hdc2)
        End Using
    End Sub
    ''' <summary>
    ''' Dims the whole screen with black at opacity 99, then draws a white 440x200 panel at 20,99
    ''' holding the question. Red NON and green OUI buttons follow, and each is registered with Z
    ''' along with the screen and parameters for its answer.
    ''' </summary>
    Public Sub DrawMsgBox(ByVal Cible As Graphics, ByVal EcranYes As String, ByVal p1Yes As String, ByVal p2Yes As String, ByVal EcranNo As String, ByVal P1No As String, ByVal p2No As String, ByVal Question As String)
        Dim img As New Bitmap(OriginalWidth, OriginalHeight)
        Dim gx As Graphics = Graphics.FromImage(img)
        gx.Clear(Color.Black)
        DrawAlpha(Cible, img, 99, 0, 0)
        gx.Dispose()
        img.Dispose()
        img = New Bitmap(440, 200)
        gx = Graphics.FromImage(img)
        gx.Clear(Color.White)
        DrawAlpha(Cible, img, 200, 20, 99)
        Cible.DrawRectangle(New Pen(Color.White, 2), 20, 99, img.Width, 200)
        DrawTxt(Cible, 30, 119, Question, Color.Black, 7, FontStyle.Regular, StringAlignment.Center, img.Width - 20)
        gx.Dispose()
        img.Dispose()
        img = New Bitmap(205, 50)
        gx = Graphics.FromImage(img)
        gx.Clear(Color.Red)
        ' The buttons are 205x50 with their tops at 289-50 = 239. NON sits at x 30 and OUI at
        ' 30+205+10 = 245.
        DrawAlpha(Cible, img, 127, 30, 289 - img.Height)
        Dim r As Rectangle = New Rectangle(30, 289 - img.Height, img.Width, img.Height)
        Cible.DrawRectangle(New Pen(Color.Red, 2), r)
        DrawTxt(Cible, 30, 289 - img.Height, "NON", Color.Red, 10, FontStyle.Bold, StringAlignment.Center, img.Width, 50)
        Z.AddZone(r, EcranNo, P1No, p2No, directions.None, "E", "")
        gx.Dispose()
        ' The same bitmap is cleared to green and reused for the second button.
        gx = Graphics.FromImage(img)
        gx.Clear(Color.Green)
        DrawAlpha(Cible, img, 127, 30 + img.Width + 10, 289 - img.Height)
        r = New Rectangle(30 + img.Width + 10, 289 - img.Height, img.Width, img.Height)
        Cible.DrawRectangle(New Pen(Color.Green, 2), r)
        DrawTxt(Cible, 30 + img.Width + 10, 289 - img.Height, "OUI", Color.Green, 10, FontStyle.Bold, StringAlignment.Center, img.Width, 50)
        Z.AddZone(r, EcranYes, p1Yes, p2Yes, directions.None, "E", "")
        img.Dispose()
        gx.Dispose()
    End Sub
End Module
