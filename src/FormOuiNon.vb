''' <summary>
''' Shows a question box drawn into an off-screen 440×240 bitmap and blended onto a full-screen
''' borderless form, then records in the public field bouton which drawn button the mouse is
''' released over. The constructor paints the question and buttons once. Load places the box on
''' screen, opens a window Graphics clipped to it and draws it, and OnPaint redraws through the same
''' path. Button rectangles are kept relative to the bitmap, so the mouse handler adds the box
''' offset before testing. The form does not close itself on a click; KillMe releases the bitmap and
''' the Graphics and closes it.
''' </summary>
Public Class FormOuiNon
    ''' <summary>
    ''' Stays Nothing until a release lands strictly inside a button; it then holds "YES", "NO" or
    ''' "OK", and a later hit overwrites it.
    ''' </summary>
    Public bouton As String

    Private BMPmain As Bitmap

    Private g As Graphics
    ''' <summary>
    ''' Screen position and size of the box, set in Load; both Draw and the hit tests depend on it.
    ''' </summary>
    Private ZoneBoite As Rectangle

    Private rectYes As Rectangle
    Private rectNo As Rectangle
    Private rectOK As Rectangle
    ''' <summary>
    ''' Compared with "ouinon" exactly; any other value, not only "erreur", gives the single OK
    ''' layout, and rectYes and rectNo then stay empty.
    ''' </summary>
    Private _Mode As String

    ''' <summary>
    ''' Builds the box: the question on top, then NO and YES for "ouinon", or OK for "erreur". The
    ''' button rectangles are relative to the box.
    ''' </summary>
    Public Sub New(ByVal question As String, ByVal mode As String)
        InitializeComponent()
        _Mode = mode
        ' The form covers the screen, as a maximized form does on the device.
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.StartPosition = FormStartPosition.Manual
        Me.Bounds = Screen.PrimaryScreen.Bounds
        ' The layout fits this fixed size with 10-pixel margins: text area 420×140 at y 15,
        ' buttons 205×55 at y 170, and 10 + 205 + 10 + 205 + 10 = 440.
        BMPmain = New Bitmap(440, 240)
        Dim gx As Graphics = Graphics.FromImage(BMPmain)
        gx.Clear(Color.White)
        gx.DrawRectangle(New Pen(Color.Gray, 2), 1, 1, 437, 237)
        DrawTxt(gx, 10, 15, question, Color.Black, 8, FontStyle.Regular, StringAlignment.Center, 420, 140)
        If mode = "ouinon" Then
            rectNo = New Rectangle(10, 170, 205, 55)
            rectYes = New Rectangle(225, 170, 205, 55)
            DrawBouton(gx, rectNo, "NON", Color.Red)
            DrawBouton(gx, rectYes, "OUI", Color.Green)
        Else
            ' Centred: 117 + 205 / 2 = 219.5, next to the bitmap's middle at 220.
            rectOK = New Rectangle(117, 170, 205, 55)
            DrawBouton(gx, rectOK, "OK", Color.Green)
        End If
        gx.Dispose()
        AddHandler Me.Load, AddressOf FormOuiNon_Load
        AddHandler Me.MouseUp, AddressOf FormOuiNon_MouseUp
    End Sub

    Private Sub DrawBouton(ByVal gx As Graphics, ByVal r As Rectangle, ByVal texte As String, ByVal couleur As Color)
        gx.FillRectangle(New SolidBrush(couleur), r)
        DrawTxt(gx, r.X, r.Y, texte, Color.White, 10, FontStyle.Bold, StringAlignment.Center, r.Width, r.Height)
    End Sub

    Private Sub FormOuiNon_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Set the display text.
        Me.Text = ""
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ControlBox = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.WindowState = FormWindowState.Maximized
        Me.Menu = Nothing

        ' Centres the box horizontally and places it a third of the way down. For example, an
        ' 800×600 screen gives X = 180 and Y = 120. The division yields a Double, which is rounded
        ' when it is stored in the Integer field.
        ZoneBoite.X = (Screen.PrimaryScreen.Bounds.Width - BMPmain.Width) / 2
        ZoneBoite.Y = (Screen.PrimaryScreen.Bounds.Height - BMPmain.Height) / 3
        ZoneBoite.Width = BMPmain.Width
        ZoneBoite.Height = BMPmain.Height

        ' Draw uses this window Graphics instead of the paint event's, so nothing is drawn before
        ' Load has created it; the clip keeps the output inside the box.
        g = Me.CreateGraphics()
        g.SetClip(ZoneBoite)

        Draw(True)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Draw(True)
    End Sub

    ''' <summary>
    ''' Left empty so the base class does not fill the form with its background colour before each
    ''' repaint.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    ''' <summary>
    ''' Has the EventHandler signature so it can be attached to an event; setting g to Nothing makes
    ''' any later Draw call return early.
    ''' </summary>
    Public Sub KillMe(ByVal o As System.Object, ByVal e As System.EventArgs)
        If Me.BMPmain IsNot Nothing Then
            Me.BMPmain.Dispose()
            Me.BMPmain = Nothing
        End If
        If g IsNot Nothing Then
            g.Dispose()
            g = Nothing
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Passes False, so this overload reaches the lock but draws nothing.
    ''' </summary>
    Protected Sub Draw(ByVal state As Object)
        System.Diagnostics.Debug.WriteLine("drawing")
        Draw(False)
    End Sub

    Protected Sub Draw(ByVal bFullImage As Boolean)
        If g Is Nothing Then
            Return
        End If

        ' Serialises drawing on the form instance. Only the full-image path blends BMPmain,
        ' passing 210 and the box's top-left corner to dessin.DrawAlpha.
        SyncLock Me
            If (bFullImage) Then
                Cursor.Current = Cursors.Default
                dessin.DrawAlpha(g, BMPmain, 210, ZoneBoite.X, ZoneBoite.Y)
            End If

        End SyncLock
    End Sub

    Private Sub FormOuiNon_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If _Mode = "ouinon" Then
            'Si clic dans bouton YES
            If e.X > rectYes.X + ZoneBoite.X And e.X < rectYes.X + ZoneBoite.X + rectYes.Width Then
                If e.Y > rectYes.Y + ZoneBoite.Y And e.Y < rectYes.Y + ZoneBoite.Y + rectYes.Height Then
                    bouton = "YES"
                End If
            End If

            'Si clic dans bouton NO
            If e.X > rectNo.X + ZoneBoite.X And e.X < rectNo.X + ZoneBoite.X + rectNo.Width Then
                If e.Y > rectNo.Y + ZoneBoite.Y And e.Y < rectNo.Y + ZoneBoite.Y + rectNo.Height Then
                    bouton = "NO"
                End If
            End If
        Else
            'Si clic dans bouton OK
            If e.X > rectOK.X + ZoneBoite.X And e.X < rectOK.X + ZoneBoite.X + rectOK.Width Then
                If e.Y > rectOK.Y + ZoneBoite.Y And e.Y < rectOK.Y + ZoneBoite.Y + rectOK.Height Then
                    bouton = "OK"

                End If
            End If
        End If

    End Sub

End Class
