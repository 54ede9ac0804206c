' Draws an on-screen keyboard into an offscreen bitmap and turns touch positions into typed text.
' The constructor fills LeClavier with a digit row and an AZERTY or QWERTY layout chosen by
' Configuration.Azerty, then paints the title, the text and every key once. After that, SetTouche
' repaints only single keys. Touche is called for each touch with a pressed flag: it tracks the
' lit cell in _lig/_col, appends to mot on release and raises ToucheChanged so the holder can
' redraw BMP.
Imports System.Windows.Forms
Imports skin
Partial Public Class clavier

    Private Const Yclavier As Integer = 225
    Private Const Ymot As Integer = 158
    ''' <summary>
    ''' _lig and _col are the lit cell, 1-based; 0 in either means no key is lit.
    ''' </summary>
    Dim _col, _lig As Integer
    ''' <summary>
    ''' Rows 1 to 4 each hold ten characters, where '+' fills the two cells of the space bar and '#'
    ''' the two cells of backspace.
    ''' </summary>
    Dim LeClavier(5) As String
    Dim _Mot As String = ""
    Dim _Titre As String = ""
    Dim _Texte As String = ""
    Dim F As New Font("Arial", 13, FontStyle.Bold), Fsmall As New Font("Arial", 6, FontStyle.Bold)
    Dim _BMP As Bitmap
    Dim _BMPtouche1 As Bitmap = Skin.getskin("touche1")
    Dim _BMPtouche2 As Bitmap = Skin.getskin("touche2")
    Dim Dsource As Rectangle
    Dim Ddest As Rectangle

    Public Event ToucheChanged()
    Public Event Onload()

    Public ReadOnly Property BMP() As Bitmap
        Get
            Return Me._BMP
        End Get
    End Property
    Public ReadOnly Property mot() As String
        Get
            Return Me._Mot
        End Get
    End Property
    Public ReadOnly Property getYmot() As Integer
        Get
            Return Ymot
        End Get
    End Property
    Public Sub dispose()
        If Not _BMP Is Nothing Then
            _BMP.Dispose()
            _BMP = Nothing

        End If
        If Not _BMPtouche1 Is Nothing Then
            _BMPtouche1.Dispose()
            _BMPtouche1 = Nothing
        End If
    End Sub
    ''' <summary>
    ''' A character is typed only when the release arrives in the same cell as the last press or
    ''' move. Releasing after sliding to another cell just moves the highlight there, drawn
    ''' released, and types nothing.
    ''' </summary>
    Public Sub Touche(ByVal X As Integer, ByVal Y As Integer, ByVal OnOff As Boolean)
        Dim Col, Lig As Integer

        ' Touch coordinates are divided by Echelle times the 48 by 55 cell size, with rows
        ' starting at Yclavier. With Echelle 1, X=100 gives Int(99/48)+1 = 3 and Y=300 gives
        ' Int(74/55)+1 = 2. Anything above the grid, or beyond 10 columns or 4 rows, becomes 0.
        Col = CInt(Int((X - 1) / (48 * Echelle)) + 1)
        Lig = CInt(Int((Y - 1 - Yclavier * Echelle) / (55 * Echelle)) + 1)
        If Lig < 1 Then Lig = 0
        If Col < 1 Then Col = 0
        If Col > 10 Then Col = 0
        If Lig > 4 Then Lig = 0
        ' The previous key is redrawn released before the new one is drawn; otherwise two keys
        ' would stay lit.
        If Not Me._lig = Lig Or Not Me._col = Col Then
            If Me._lig > 0 And Me._col > 0 Then
                Me.SetTouche(Me._lig, Me._col, False)
            End If
            Me._lig = Lig
            Me._col = Col
            If Lig > 0 And Col > 0 Then
                SetTouche(Lig, Col, OnOff)
                RaiseEvent ToucheChanged()
            End If
        Else
            If OnOff = False Then
                Me._col = 0
                Me._lig = 0
                If Lig > 0 And Col > 0 Then
                    Me.SetTouche(Lig, Col, OnOff)

                    Sound.play("clavier")

                    Select Case Mid(Me.LeClavier(Lig), Col, 1)
                        Case "*"     ' indesirable
                            Exit Sub
                        Case "/"
                            Exit Sub
                        Case "+"     ' espace
                            Me._Mot &= " "
                        Case "#"     ' backspace
                            If Len(Me._Mot) > 0 Then Me._Mot = Mid(Me._Mot, 1, Len(Me._Mot) - 1)
                        Case Else
                            Me._Mot &= Mid(Me.LeClavier(Lig), Col, 1)
                    End Select


                    MiniVibrate()
                    RaiseEvent ToucheChanged()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Cells 7-8 and 9-10 of row 4 share one wide image, so either cell of a pair repaints the
    ''' whole space or backspace key.
    ''' </summary>
    Private Sub SetTouche(ByVal lig As Integer, ByVal col As Integer, ByVal OnOff As Boolean)
        Dim GG As Graphics

        GG = Graphics.FromImage(Me._BMP)
        If lig = 4 And (col = 7 Or col = 8) Then
            Me.drawSpace(GG, OnOff)
        ElseIf lig = 4 And (col = 9 Or col = 10) Then
            Me.drawBackSpace(GG, OnOff)
        Else
            Me.drawTouche(GG, lig, col, OnOff)
        End If
        GG.Dispose()
    End Sub


    Public Sub New(ByVal Titre As String, ByVal leTexte As String)
        Dim Lig As Integer, col As Integer, GG As Graphics, i As Integer
        Me._BMP = New Bitmap(OriginalWidth, OriginalHeight)
        Me._Titre = Titre
        Me._Texte = leTexte

        LeClavier(1) = "1234567890"
        If Configuration.Azerty Then
            Me.LeClavier(2) = "AZERTYUIOP"
            Me.LeClavier(3) = "QSDFGHJKLM"
            Me.LeClavier(4) = "WXCVBN++##"
        Else
            Me.LeClavier(2) = "QWERTYUIOP"
            Me.LeClavier(3) = "ASDFGHJKLZ"
            Me.LeClavier(4) = "XCVBNM++##"
        End If

        GG = Graphics.FromImage(Me._BMP)
        GG.Clear(CouleurFond)

        Call DrawTitre(GG, 0, 0, OriginalWidth, Titre)
        Call DrawTxt(GG, 20, 35, Me._Texte, Color.DarkGray, 8, FontStyle.Regular, StringAlignment.Center, 440, 0, False, False, False)

        ' i numbers the cells 1 to 40 row by row. Cell 36 is row 4, column 6, the last single key.
        ' Cell 37 draws the space bar once and cell 39 the backspace, while cells 38 and 40 fall
        ' inside them.
        i = 0
        For Lig = 1 To 4
            For col = 1 To 10
                i = i + 1
                If i <= 36 Then
                    Me.drawTouche(GG, Lig, col, False)
                ElseIf i = 37 Then
                    Me.drawSpace(GG, False)
                ElseIf i = 39 Then
                    Me.drawBackSpace(GG, False)
                End If
            Next
        Next

        GG.Dispose()
    End Sub
    ''' <summary>
    ''' Draws the key of row lig and column col in its 48x55 cell, released or pressed, with its
    ''' character.
    ''' </summary>
    Private Sub drawTouche(ByVal G As Graphics, ByVal lig As Integer, ByVal col As Integer, ByVal OnOff As Boolean)
        Dim X As Integer
        Dim Lettre As String = Mid(Me.LeClavier(lig), col, 1)

        ' touche1 holds the two states stacked like touche2: released on top, pressed below.
        Dsource = New Rectangle(0, IIf(OnOff, Me._BMPtouche1.Height / 2, 0), Me._BMPtouche1.Width, Me._BMPtouche1.Height / 2)
        ' Row 2, column 3 lands at x = 96, y = 225 + 55 + 4 = 284. Its label is centred on x = 120
        ' and drawn 4 pixels lower.
        Ddest = New Rectangle((col - 1) * 48, Yclavier + (lig - 1) * 55 + 4, Me._BMPtouche1.Width, Me._BMPtouche1.Height / 2)
        X = G.MeasureString(Lettre, Me.F).Width
        G.DrawImage(Me._BMPtouche1, Ddest, Dsource, GraphicsUnit.Pixel)
        G.DrawString(Lettre, Me.F, Brushes.White, (col - 1) * 48 + 24 - X / 2, Yclavier + (lig - 1) * 55 + 8)
    End Sub
    Private Sub drawSpace(ByVal G As Graphics, ByVal OnOff As Boolean)
        Dim X As Integer
        Dim Dsource As Rectangle
        Dim Ddest As Rectangle

        Dsource = New Rectangle(0, IIf(OnOff, Me._BMPtouche2.Height / 2, 0), Me._BMPtouche2.Width, Me._BMPtouche2.Height / 2)
        ' y 394 is the top of row 4 (225 + 3×55 + 4), and the label centre 336 is the middle of
        ' columns 7 and 8 (288 to 384).
        Ddest = New Rectangle(312 - Me._BMPtouche2.Width / 4, 394, Me._BMPtouche2.Width, Me._BMPtouche2.Height / 2)
        X = G.MeasureString("Espace", Me.Fsmall).Width
        G.DrawImage(Me._BMPtouche2, Ddest, Dsource, GraphicsUnit.Pixel)
        G.DrawString("Espace", Me.Fsmall, Brushes.White, 336 - X / 2, 409)

    End Sub
    Private Sub drawBackSpace(ByVal G As Graphics, ByVal OnOff As Boolean)
        Dim X As Integer
        Dim Dsource As Rectangle
        Dim Ddest As Rectangle

        Dsource = New Rectangle(0, IIf(OnOff, Me._BMPtouche2.Height / 2, 0), Me._BMPtouche2.Width, Me._BMPtouche2.Height / 2)
        ' 432 is the middle of columns 9 and 10 (384 to 480).
        Ddest = New Rectangle(408 - Me._BMPtouche2.Width / 4, 394, Me._BMPtouche2.Width, Me._BMPtouche2.Height / 2)
        X = G.MeasureString("◄", Me.F).Width

        G.DrawImage(Me._BMPtouche2, Ddest, Dsource, GraphicsUnit.Pixel)
        G.DrawString("◄", Me.F, Brushes.White, 432 - X / 2, 398)
    End Sub


    Public Sub start()
        RaiseEvent Onload()
    End Sub


End Class
