Imports System
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.WindowsCE.Forms
Imports Microsoft.WindowsMobile.Samples.Location
Imports System.Drawing
Imports System.ComponentModel
Imports System.Xml


Partial Public Class Form1

    Inherits Form

    ''' <summary>
    ''' Horizontal drag distance from the touch-down point that MouseMove must exceed before it
    ''' starts a left or right slide. With Ox at 100, a move to x 149 starts a right slide (49 &gt;
    ''' 48) but a move to x 148 does not.
    ''' </summary>
    Const DeltaDetectionSlideX = 48
    ''' <summary>
    ''' Vertical counterpart of DeltaDetectionSlideX, used for the Haut and Bas slides.
    ''' </summary>
    Const DeltaDetectionSlideY = 48

    ''' <summary>
    ''' Drives both the start-up sequence and the slide animation. fTimer_Tick branches on Interval,
    ''' so 1001, 1002, 1003 and 3010 act as stage markers, and any other value, such as the 10 used
    ''' during slides, means one animation step.
    ''' </summary>
    Public fTimer As Timer
    ''' <summary>
    ''' Created in Form1_Load with a five-minute interval and wired to fTimerGlobal_Tick.
    ''' </summary>
    Public fTimerGlobal As Timer
    ''' <summary>
    ''' Offset that the current screen is animated towards. A value of plus or minus OriginalWidth
    ''' or OriginalHeight completes a slide, and 0 on both axes makes fTimer_Tick treat the slide as
    ''' cancelled.
    ''' </summary>
    Private XanimDest As Integer = 0
    Private YanimDest As Integer = 0
    ''' <summary>
    ''' Current offset of BMPmain in ReDraw's NORMAL mode. During a slide, BMPnew is drawn exactly
    ''' one screen width or height away from it, on the side given by DirSlide.
    ''' </summary>
    Private Xanim As Integer = 0
    Private Yanim As Integer = 0
    ''' <summary>
    ''' Set when a drag or tap commits to a slide and cleared when fTimer_Tick reaches the
    ''' destination. While it is set, MouseDown skips the zone test and MouseMove moves the screens
    ''' instead of looking for a new direction.
    ''' </summary>
    Private IsSliding As Boolean = False
    ''' <summary>
    ''' Touch-down point. The list, text and zoom drags move it along with the finger, so each move
    ''' gives only the change since the previous event.
    ''' </summary>
    Private Ox As Integer
    Private Oy As Integer
    ''' <summary>
    ''' Pointer position at the moment a slide direction was detected. The offset is measured from
    ''' here, so the screen starts moving from 0 instead of jumping by the 48-pixel detection
    ''' distance.
    ''' </summary>
    Private SlideX As Integer = 0
    Private SlideY As Integer = 0
    ''' <summary>
    ''' Values returned by Z.GetClicked at touch-down and at touch-up. A tap counts only when both
    ''' are equal and above zero.
    ''' </summary>
    Private ZoneDown As Integer
    Private ZoneUp As Integer
    ''' <summary>
    ''' Environment.TickCount of the last mouse event. List and text drags use it to notice pauses
    ''' longer than 200 ms.
    ''' </summary>
    Private Chrono As Integer
    Private IsMenuOn As Boolean = False
    Private IsPreviewOn As Boolean = False
    ''' <summary>
    ''' Bitmap currently on screen, starting as the splash image. A finished slide copies BMPnew
    ''' into it, and ScreenSuite's ecrans instance is constructed with it as its target.
    ''' </summary>
    Private BMPmain As New Bitmap(My.Resources.splash)
    ''' <summary>
    ''' Target bitmap for ScreenPredraw: the incoming screen that is drawn next to BMPmain during a
    ''' slide.
    ''' </summary>
    Private BMPnew As New Bitmap(OriginalWidth, OriginalHeight)
    ''' <summary>
    ''' Decides at the end of ScreenSuite whether anything is downloaded or drawn. ScreenPredraw
    ''' sets it from the age of the cached PNG, and the downloader events and several phases
    ''' overwrite it.
    ''' </summary>
    Private HasToBeGenerated As Boolean
    ''' <summary>
    ''' Name of the screen ScreenSuite builds. Some phases rewrite it, for example to "ville" or
    ''' "metar", so that the next list click or keyboard OK builds a different screen.
    ''' </summary>
    Private EcranActif As String
    ''' <summary>
    ''' Parameters of the active screen. ScreenPredraw always replaces Lparam1 and Lparam3, but
    ''' replaces Lparam2 only when the value passed is not Nothing.
    ''' </summary>
    Private Lparam1 As String
    Private Lparam2 As String
    Private Lparam3 As String
    ''' <summary>
    ''' Holds the country code across the phases of choixvilleworld, because Lparam1 is reused for
    ''' the typed city name.
    ''' </summary>
    Private LparamTemp As String
    Public WithEvents TB As toolbar
    Public M As menus
    Private WithEvents TheListe As liste
    ''' <summary>
    ''' Selects which layers ReDraw composites and which branch each mouse and toolbar handler
    ''' takes.
    ''' </summary>
    Private Mode As Modes = Modes.NORMAL
    ''' <summary>
    ''' One-letter working mode that ScreenPredraw selects its placeholder on: E cached screen, L
    ''' list, K keyboard, Z photo, T text, G GPS. The downloader handlers also test it for Z and T.
    ''' </summary>
    Private ModeTravail As String = ""
    ''' <summary>
    ''' Step counter for multi-step screens. Each flow sets the next value before its step ends and
    ''' puts it back to 1 on its last step.
    ''' </summary>
    Public Phase As Integer = 1
    Private WithEvents clavier As clavier
    Private Photo As zoom
    Private WithEvents LeTexte As texte = Nothing
    Private WithEvents TheGPS As Xgps = Nothing
    ''' <summary>
    ''' Favourite slot chosen in step 2 of accueilperso, kept until step 5 saves the chosen city
    ''' into it.
    ''' </summary>
    Private CasePerso As Integer = 0
    ''' <summary>
    ''' Drawing routine to run once the screen's data is on disk. ScreenSuite clears it on entry,
    ''' and DownLoad, downloader_Completed and the tail of ScreenSuite invoke it.
    ''' </summary>
    Private CallBack As CallBackEcran

    ''' <summary>
    ''' Single downloader shared by every screen. ScreenSuite empties its Files list on entry and
    ''' AddDownload fills it.
    ''' </summary>
    Private WithEvents downloader As New FileDownloader(False)

    Private Delegate Sub CallBackEcran()

    ''' <summary>
    ''' Screen kinds ReDraw and the input handlers dispatch on; only NORMAL supports sliding between
    ''' screens.
    ''' </summary>
    Private Enum Modes
        NORMAL = 1
        LISTE = 2
        ZOOM = 3
        CLAVIER = 4
        TEXTE = 5
        GPS = 6
    End Enum

    ''' <summary>
    ''' Calls lockmouse before the components are created. The start-up branches of fTimer_Tick call
    ''' unlockmouse once the first screen is shown.
    ''' </summary>
    Public Sub New()
        lockmouse(True)
        InitializeComponent()
    End Sub

    Private Sub Form1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        debugme("FORM DISPOSED")
    End Sub

    ''' <summary>
    ''' Every paint request rebuilds the full frame through ReDraw instead of drawing incrementally.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ReDraw("OnPaintEvent")
    End Sub

    ''' <summary>
    ''' Performs the same disconnect and Nettoyage steps as the confirmed "quitter" path in
    ''' ScreenPredraw, so closing the form by any route leaves the same state.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Configuration.Autodcnx Then
            connexionmanager.Disconnect()
        End If
        Dim cfg As New config
        cfg.Nettoyage(True, True, 2)
        cfg = Nothing
    End Sub

    ''' <summary>
    ''' Sizes the form to the working area, runs init and starts fTimer on its first stage.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lockmouse(True)
        ' The form covers the screen, as a top-level form does on the device.
        Me.Location = Screen.PrimaryScreen.WorkingArea.Location
        Me.ClientSize = Screen.PrimaryScreen.WorkingArea.Size
        ' Only the constructor of init is used here; the reference is dropped straight away.
        Dim demarrage As New init
        demarrage = Nothing

        attr.SetColorKey(CouleurFond, CouleurFond)

        Me.fTimer = New Timer
        fTimer.Interval = 1001
        ' The first tick branches on this interval: with LangageCourant 0 it builds the language
        ' screen (1001); with any other value it saves the language and moves on to the home
        ' screen (1002, then 1003).
        If LangageCourant = 0 Then
            fTimer.Interval = 1001
        Else
            fTimer.Interval = 1002
        End If

        ' Five minutes (300000 ms).
        Me.fTimerGlobal = New Timer
        fTimerGlobal.Interval = 300000
        AddHandler fTimerGlobal.Tick, AddressOf fTimerGlobal_Tick

        AddHandler fTimer.Tick, AddressOf fTimer_Tick
        fTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' Builds each frame in a fresh bitmap of design size OriginalWidth by OriginalHeight filled
    ''' with CouleurFond, draws the layers for the current Mode, then stretches the result onto the
    ''' form in a single DrawImage so a half-built frame never appears. It is called on mouse moves,
    ''' timer ticks and download events, and each call allocates and disposes one full bitmap.
    ''' </summary>
    Public Sub ReDraw(Optional ByVal info As String = "")
        If info <> "" Then debugme("Redraw " & info)
        Dim BMPtemp As New Bitmap(OriginalWidth, OriginalHeight)
        Dim g As Graphics = Graphics.FromImage(BMPtemp)
        g.Clear(CouleurFond)
        Select Case Mode
            Case Modes.NORMAL
                ' During a slide, BMPnew sits flush against BMPmain. For a right slide with Xanim
                ' 100, BMPnew is drawn at 100 - OriginalWidth, so its right edge meets BMPmain's
                ' left edge.
                g.DrawImage(BMPmain, Xanim, Yanim)
                If IsSliding Then
                    Select Case DirSlide
                        Case directions.Droite
                            g.DrawImage(BMPnew, Xanim - OriginalWidth, 0)
                        Case directions.Gauche
                            g.DrawImage(BMPnew, Xanim + OriginalWidth, 0)
                        Case directions.Bas
                            g.DrawImage(BMPnew, 0, Yanim - OriginalHeight)
                        Case directions.Haut
                            g.DrawImage(BMPnew, 0, Yanim + OriginalHeight)
                    End Select
                End If

            Case Modes.LISTE
                g.DrawImage(BMPmain, 0, 0)
                If TheListe IsNot Nothing Then
                    ' The source window starts at row Ho - Y of the list bitmap and is drawn from
                    ' screen row Ho, so a negative Y scrolls further down the list. With Ho 40 and
                    ' Y -200, list row 240 appears at screen row 40. The visible height is the
                    ' screen height minus 65, the toolbar height and 30.
                    Dim srcListe As New Rectangle(0, 0 + TheListe.Ho - TheListe.Y, TheListe.BMP.Width, ScreenHeight - (65 + TB.Height + 30))
                    Dim destListe As New Rectangle(10, TheListe.Ho, TheListe.BMP.Width, ScreenHeight - (65 + TB.Height + 30))
                    dessin.DrawTitre(g, 0, 0, OriginalWidth, TheListe.TitreCourant)
                    g.DrawImage(TheListe.BMP, destListe, srcListe, GraphicsUnit.Pixel)
                    debugme("drawliste ScreenHeight=" & ScreenHeight.ToString)
                End If

            Case Modes.ZOOM
                g.DrawImage(BMPmain, 0, 0)
                debugme("zoom " & downloader.IsFini.ToString & " / " & downloader.CurrentFilePercentage(0).ToString & " ->" & (downloader.CurrentFilePercentage(0) > 0).ToString)
                ' Until IsFini is set, the photo view shows a progress bar instead of the photo.
                ' The bar is 440 * Echelle wide at (20, 100) * Echelle and 20 rows tall, and its
                ' fill is proportional to the percentage, so at Echelle 1 and 25 % the fill is 110
                ' pixels wide.
                If Not downloader.IsFini Then
                    g.FillRectangle(Brushes.Black, CInt(20 * Echelle), CInt(100 * Echelle), CInt(440 * Echelle), 20)
                    ' Any exception raised while reading the percentage or drawing the fill is
                    ' swallowed, so the empty bar and its frame are still drawn.
                    Try
                        g.FillRectangle(Brushes.LightGreen, CInt(20 * Echelle), CInt(100 * Echelle), CInt(440 * Echelle * downloader.CurrentFilePercentage(0) / 100), 20)
                    Catch ex As Exception
                    End Try
                    Using crayon As New Pen(Color.Black, 2)
                        g.DrawRectangle(crayon, CInt(20 * Echelle), CInt(100 * Echelle), CInt(440 * Echelle), 20)
                    End Using
                ElseIf Photo IsNot Nothing Then
                    If Photo.BMP IsNot Nothing Then
                        Dim srcPhoto As New Rectangle(0, 0, Photo.Width, Photo.Height)
                        ' The photo is scaled by ZoomLevel and placed at Photo.X and Photo.Y,
                        ' which the zoom drag in MouseMove keeps at or below zero.
                        Dim destPhoto As New Rectangle(Photo.X, Photo.Y, CInt(Photo.Width * Photo.ZoomLevel), CInt(Photo.Height * Photo.ZoomLevel))
                        g.DrawImage(Photo.BMP, destPhoto, srcPhoto, GraphicsUnit.Pixel)
                    End If
                End If

            Case Modes.TEXTE
                g.DrawImage(BMPmain, 0, 0)
                If Not downloader.IsFini Then
                    g.FillRectangle(Brushes.Black, CInt(20 * Echelle), CInt(100 * Echelle), CInt(440 * Echelle), 20)
                    Try
                        ' Unlike the photo view, the text view fills the bar only when the
                        ' percentage is positive.
                        If downloader.CurrentFilePercentage(0) > 0 Then
                            g.FillRectangle(Brushes.LightGreen, CInt(20 * Echelle), CInt(100 * Echelle), CInt(440 * Echelle * downloader.CurrentFilePercentage(0) / 100), 20)
                        End If
                    Catch ex As Exception
                    End Try
                    Using crayon As New Pen(Color.Black, 2)
                        g.DrawRectangle(crayon, CInt(20 * Echelle), CInt(100 * Echelle), CInt(440 * Echelle), 20)
                    End Using
                ElseIf LeTexte IsNot Nothing AndAlso LeTexte.BMP IsNot Nothing Then
                    dessin.DrawTitre(g, 0, 0, OriginalWidth, LeTexte.titre)
                    ' Text scrolls in the same way as the list: bitmap row 40 - Y is drawn at
                    ' screen row 40, so with Y -100 the text starts at bitmap row 140.
                    Dim srcTexte As New Rectangle(0, 40 - LeTexte.Y, LeTexte.Width, ScreenHeight - 65 - TB.Height - 30)
                    Dim destTexte As New Rectangle(5, 40, LeTexte.Width, ScreenHeight - 65 - TB.Height - 30)
                    g.DrawImage(LeTexte.BMP, destTexte, srcTexte, GraphicsUnit.Pixel)
                End If

            Case Modes.CLAVIER
                g.DrawImage(BMPmain, 0, 0)
                If clavier.BMP IsNot Nothing Then
                    g.DrawImage(clavier.BMP, 0, 0)
                    ' Erases a 57-row strip of the full width, starting 6 rows below getYmot,
                    ' before the word is drawn, so the previous word does not show through.
                    Using pinceau As New SolidBrush(CouleurFond)
                        g.FillRectangle(pinceau, 0, clavier.getYmot + 6, OriginalWidth, 57)
                    End Using
                    ' Only the last ten characters of a longer word are shown. Mid is 1-based, so
                    ' for an 11-letter word the start is 11 - 9 = 2 and characters 2 to 11 are
                    ' drawn.
                    If clavier.mot.Length > 9 Then
                        dessin.DrawTxt(g, 0, clavier.getYmot, Mid(clavier.mot, clavier.mot.Length - 9, 10), Color.Green, 18, FontStyle.Bold, StringAlignment.Center, ScreenWidth, 0, False, True, True)
                    Else
                        dessin.DrawTxt(g, 0, clavier.getYmot, clavier.mot, Color.Green, CInt(18 * Echelle), FontStyle.Bold, StringAlignment.Center, ScreenWidth, 0, False, True, True)
                    End If
                End If

            Case Modes.GPS
                ' The GPS view does not draw BMPmain; it shows only a title and TheGPS.BMP at (20,
                ' 100).
                dessin.DrawTitre(g, 0, 0, OriginalWidth, "Geolocalisation")
                g.DrawImage(TheGPS.BMP, 20, 100)

        End Select
        g.Dispose()
        Dim gEcran As Graphics = Me.CreateGraphics
        ' Stretches the design-size frame by Echelle onto the form; for example, a 480-pixel-wide
        ' frame with Echelle 1.5 covers 720 pixels.
        Dim destEcran As New Rectangle(0, 0, CInt(BMPtemp.Width * Echelle), CInt(BMPtemp.Height * Echelle))
        Dim srcEcran As New Rectangle(0, 0, BMPtemp.Width, BMPtemp.Height)
        gEcran.DrawImage(BMPtemp, destEcran, srcEcran, GraphicsUnit.Pixel)
        gEcran.Dispose()
        BMPtemp.Dispose()
    End Sub

    ''' <summary>
    ''' First half of every navigation. Stores the target screen, its parameters and ModeTravail,
    ''' then fills LeBitmapCible (BMPnew in every call in this class) with something to show during
    ''' the slide. The real screen is built later, by ScreenSuite, once the slide ends.
    ''' </summary>
    Public Sub ScreenPredraw(ByVal LeBitmapCible As Bitmap, ByVal NomEcran As String, Optional ByVal Param1 As String = "", Optional ByVal Param2 As String = "", Optional ByVal Param3 As String = "", Optional ByVal LeModeTravail As String = "E")
        Dim TheEcran As ecrans
        ' Asks for confirmation. On YES it disposes the toolbar, draws the farewell text,
        ' disconnects if configured, cleans up and exits; on any other answer it continues as a
        ' move to the home screen.
        If NomEcran = "quitter" Then
            Dim box As New BoxOuiNon(langage.TXT(14), "ouinon")
            If box.reponse = "YES" Then
                TB.Dispose()
                TB = Nothing
                NomEcran = ""
                Dim gQuit As Graphics = Me.CreateGraphics
                gQuit.Clear(Color.Black)
                dessin.DrawTxt(gQuit, 0, 100, "BYE BYE !", Color.White, 11, FontStyle.Bold, StringAlignment.Center, Screen.PrimaryScreen.WorkingArea.Width, 0, False, False, False)
                If Configuration.Autodcnx Then connexionmanager.Disconnect()
                Dim cfg As New config
                cfg.Nettoyage(True, True, 2)
                cfg = Nothing
                gQuit.Dispose()
                Close()
                Application.Exit()
                Exit Sub
            End If
            box = Nothing
            NomEcran = "accueil"
        End If
        EcranActif = NomEcran
        Lparam1 = Param1
        Lparam3 = Param3
        ' Only an explicit Nothing keeps the previous Lparam2; the optional default of "" clears
        ' it.
        If Param2 IsNot Nothing Then Lparam2 = Param2
        ModeTravail = LeModeTravail
        debugme("ScreenPredraw (" & EcranActif & "," & Lparam1 & "," & Lparam2 & "," & Lparam3 & "," & LeModeTravail & ")")
        ' Leaving the GPS screen for any other screen disposes the Xgps instance and clears the
        ' reference.
        If NomEcran = "gps" Then
        ElseIf TheGPS IsNot Nothing Then
            TheGPS.Dispose()
            TheGPS = Nothing
        End If
        Select Case ModeTravail
            ' Creates the Xgps at once and shows a loading placeholder on the target bitmap.
            Case "G"
                HasToBeGenerated = False
                TheGPS = New Xgps
                HasToBeGenerated = True
                TheEcran = New ecrans(LeBitmapCible, "gps", "", "")
                TheEcran.DrawZoom("Loading...")
            Case "E"
                ' The cached screen file is named from the screen name followed by Lparam1 and
                ' Lparam2, so "ville" with "123" and "5" looks for generated\ville1235.png.
                Dim fi As New FileInfo(cheminCourant & "\generated\" & NomEcran & Lparam1 & Lparam2 & ".png")
                If fi.Exists Then
                    debugme(fi.FullName & " existe")
                    ' The path is built with backslashes and converted to the platform separator
                    ' before the file is opened.
                    Dim bmp As New Bitmap(fi.FullName.Replace("\"c, Path.DirectorySeparatorChar))
                    Dim gCible As Graphics = Graphics.FromImage(LeBitmapCible)
                    gCible.DrawImage(bmp, 0, 0)
                    gCible.Dispose()
                    bmp.Dispose()
                    bmp = Nothing
                    gCible = Nothing
                    ' Regenerate once the cached image is at least Configuration.data minutes old;
                    ' for example, with a setting of 30, an image written 45 minutes ago is drawn
                    ' now and rebuilt after the slide.
                    HasToBeGenerated = DateDiff(DateInterval.Minute, fi.LastWriteTime, Now) >= Configuration.data
                    ' A cached menu page is never regenerated, so after the slide ScreenSuite only
                    ' updates the toolbar and slide targets, and the cached image remains as the
                    ' screen.
                    If NomEcran = "menu" Then HasToBeGenerated = False
                Else
                    debugme(fi.FullName & " n'existe pas encore")
                    ' With no cached image, a placeholder from noscreen(True) is shown and
                    ' generation is forced.
                    HasToBeGenerated = True
                    TheEcran = New ecrans(LeBitmapCible, EcranActif, "", "")
                    TheEcran.noscreen(True)
                    TheEcran = Nothing
                End If
            ' The list and keyboard modes show a placeholder and clear HasToBeGenerated, because
            ' the tail of ScreenSuite starts the list or keyboard on its own whatever that flag
            ' says.
            Case "L"
                HasToBeGenerated = False
                TheEcran = New ecrans(LeBitmapCible, "liste", "", "")
                TheEcran.DrawListe(langage.TXT(29))
            Case "K"
                HasToBeGenerated = False
                TheEcran = New ecrans(LeBitmapCible, "clavier", "", "")
                TheEcran.DrawClavier("Liste de choix")
            Case "Z"
                ' Photo and text screens always force generation, so their downloads run after the
                ' slide.
                HasToBeGenerated = True
                TheEcran = New ecrans(LeBitmapCible, "photo", "", "")
                TheEcran.DrawZoom("Loading...")
            Case "T"
                HasToBeGenerated = True
                TheEcran = New ecrans(LeBitmapCible, "texte", "", "")
                TheEcran.DrawTexte("Loading...")
        End Select
        TheEcran = Nothing
    End Sub

    ''' <summary>
    ''' Second half of navigation. It runs when a slide ends, directly on a tap whose zone has no
    ''' slide direction, and as CallBack within multi-step flows. It resets the slide targets,
    ''' builds an ecrans on BMPmain for EcranActif and lets that screen's case set its neighbours,
    ''' downloads, CallBack and Phase. The tail then starts a list, the keyboard, a download or the
    ''' callback, in that order of priority.
    ''' </summary>
    Public Sub ScreenSuite()
        Dim TheEcran As ecrans
        debugme("ScreenSuite (" & EcranActif & "," & Lparam1 & "," & Lparam2 & ") phase " & Phase.ToString)
        ' Clears the previous screen's queued files and tap zones before this screen adds its own.
        downloader.Files.Clear()
        Z.Clear()
        ' By default every direction leads back to the home screen with empty parameters; each
        ' case below overrides only the sides it uses.
        GoSlide.Droite = "accueil"
        GoSlide.ParamDroite = ""
        GoSlide.Paramdroite2 = ""
        GoSlide.TitreDroite = ""
        GoSlide.Gauche = "accueil"
        GoSlide.ParamGauche = ""
        GoSlide.ParamGauche2 = ""
        GoSlide.Bas = "accueil"
        GoSlide.ParamBas = ""
        GoSlide.ParamBas2 = ""
        GoSlide.Haut = "accueil"
        GoSlide.ParamHaut = ""
        GoSlide.ParamHaut2 = ""
        GoSlide.TitreDroite = ""
        GoSlide.TitreGauche = ""
        GoSlide.TitreBas = ""
        GoSlide.TitreHaut = ""
        GoSlide.Droite = "accueil"
        GoSlide.TitreDroite = "Favoris"
        CallBack = Nothing
        TheEcran = New ecrans(BMPmain, EcranActif, Lparam1, Lparam2)
        Select Case EcranActif
            Case "gps"
                Mode = Modes.GPS
                TB.Mode = 2
                TB.SetBouton(1, langage.BTXT(2), 9)
                TB.SetBouton(2, "", 9)

            ' The config, register and update screens are modal forms; once a form closes,
            ' RestoreAccueil slides back to the active menu page or the home screen.
            Case "config"
                Dim fc As New FormConfig
                fc.ShowDialog()
                fc.Dispose()
                RestoreAccueil()

            Case "register"
                Dim fr As New FormRegister
                fr.ShowDialog()
                fr.Dispose()
                RestoreAccueil()

            Case "update"
                Dim fu As New formupdate
                fu.ShowDialog()
                fu.Dispose()
                RestoreAccueil()

            Case "langage"
                TheEcran.langage()

            ' Four menu pages linked in a ring: sliding left goes to the next number and right to
            ' the previous one, wrapping round, so page 1 has 2 on the left and 4 on the right,
            ' and page 4 has 1 on the left and 3 on the right.
            Case "menu"
                Phase = 1
                ' Lparam1 must be numeric here, because CInt raises an exception for any other
                ' text.
                TB.SetActifBouton(CInt(Lparam1))
                M.DefineZones(CInt(Lparam1))
                GoSlide.Gauche = "menu"
                GoSlide.Droite = "menu"
                If Lparam1 = "1" Then
                    GoSlide.ParamGauche = "2"
                    GoSlide.ParamDroite = "4"
                ElseIf Lparam1 = "4" Then
                    GoSlide.ParamGauche = "1"
                    GoSlide.ParamDroite = "3"
                Else
                    GoSlide.ParamGauche = CStr(CInt(Lparam1) + 1)
                    GoSlide.ParamDroite = CStr(CInt(Lparam1) - 1)
                End If

            ' Three views of one city, chosen by Lparam2: "24" and "12" select those views, and
            ' any other value is rewritten to "5". Moving right goes 12 → 24 → 5 → home, and
            ' moving left goes 5 → 24 → 12 → home.
            Case "ville"
                If Lparam2 = "24" Then
                    GoSlide.Gauche = "ville"
                    GoSlide.TitreGauche = "12 Heures"
                    GoSlide.ParamGauche = Lparam1
                    GoSlide.ParamGauche2 = "12"
                    GoSlide.Droite = "ville"
                    GoSlide.ParamDroite = Lparam1
                    GoSlide.Paramdroite2 = "5"
                    GoSlide.TitreDroite = "5 jours"
                ElseIf Lparam2 = "12" Then
                    GoSlide.Gauche = "accueil"
                    GoSlide.TitreGauche = "Favoris"
                    GoSlide.ParamGauche = ""
                    GoSlide.ParamGauche2 = ""
                    GoSlide.Droite = "ville"
                    GoSlide.ParamDroite = Lparam1
                    GoSlide.Paramdroite2 = "24"
                    GoSlide.TitreDroite = "24 heures"
                Else
                    Lparam2 = "5"
                    GoSlide.Gauche = "ville"
                    GoSlide.TitreGauche = "24 Heures"
                    GoSlide.ParamGauche = Lparam1
                    GoSlide.ParamGauche2 = "24"
                    GoSlide.Droite = "accueil"
                    GoSlide.TitreDroite = "Favoris"
                End If
                ' All three views read the same per-city XML file, refreshed once it is
                ' Configuration.data minutes old, because 0 means the default age.
                AddDownload("getweatherchannel.aspx?codeville=" & Lparam1, "xml", Lparam1 & ".xml", 0)
                CallBack = New CallBackEcran(AddressOf TheEcran.ville)

            ' Airport lookup. Step 1 asks for text on the keyboard; step 2 fetches the matching
            ' airports; step 3 shows them as a list; step 4 fetches the observation and forecast
            ' for the code picked; step 5 switches to text mode; step 6 builds the text. Steps 2
            ' and 4 are reached through ScreenPredraw after the keyboard OK and the list click,
            ' and steps 3, 5 and 6 through CallBack.
            Case "metar"
                Select Case Phase
                    Case 1
                        ModeTravail = "L"
                        Mode = Modes.CLAVIER
                        Me.clavier = New clavier(langage.TXT(38), langage.TXT(39))
                        CallBack = New CallBackEcran(AddressOf ScreenSuite)
                        Phase = 2
                    Case 2
                        ' A maximum age of -1 is never replaced by the default and is always
                        ' exceeded, so the list is downloaded every time.
                        AddDownload("getairports.aspx?code=" & Lparam1, "xml", "liste.xml", -1)
                        CallBack = New CallBackEcran(AddressOf ScreenSuite)
                        Phase = 3
                        HasToBeGenerated = True
                    Case 3
                        Dim fichier As String = "liste.xml"
                        ' The tail of ScreenSuite starts this list. A click on it goes through
                        ' TheListe_Clicked, which passes the chosen code as Lparam1 with
                        ' ModeTravail "T", and step 4 runs once the slide ends.
                        TheListe = New liste("xml", fichier, langage.TXT(48), "code", False, "ville", "", "", langage.TXT(48), "", "", "")
                        Phase = 4
                        ModeTravail = "T"
                    Case 4
                        Phase = 5
                        CallBack = New CallBackEcran(AddressOf ScreenSuite)
                        AddDownload("getsinglemetar.aspx?code=" & Lparam1, "xml", Lparam1 & ".txt", 0)
                        AddDownload("getsingletaf.aspx?code=" & Lparam1, "xml", Lparam1 & "TAF.txt", 0)
                    ' Reached through CallBack after the downloads. No files are queued now, so
                    ' with HasToBeGenerated still set, the tail of this call invokes CallBack at
                    ' once and step 6 runs in the same chain.
                    Case 5
                        Phase = 6
                        CallBack = New CallBackEcran(AddressOf ScreenSuite)
                        ModeTravail = "T"
                        Mode = Modes.TEXTE
                    Case 6
                        ' Keeps only the text before the first '@', so "abc@def" becomes "abc";
                        ' text without '@' is kept whole.
                        Lparam2 = Lparam2.Split("@"c)(0)
                        Dim LeMetar As New metar(Lparam1, Lparam2)
                        Phase = 1
                        LeTexte = New texte(Lparam1, CStr(LeMetar.MetarTaf), Lparam2)
                        ' Toolbar mode 3 gives three buttons, which tb_clicked maps to text zoom
                        ' out, back and zoom in.
                        TB.Mode = 3
                        TB.SetBouton(1, "-", 18)
                        TB.SetBouton(2, langage.BTXT(0), 9)
                        TB.SetBouton(3, "+", 18)
                        LeMetar = Nothing
                End Select

            ' Enters the airport flow at step 4 with the saved history as the list. EcranActif is
            ' rewritten to "metar", so a click on a history entry continues with the downloads of
            ' step 4.
            Case "historiquemetar"
                TheListe = New liste("config", "histometar.xml", langage.TXT(48), "code", False, "ville", "", "", langage.TXT(48), "", "", "")
                CallBack = New CallBackEcran(AddressOf ScreenSuite)
                ModeTravail = "T"
                EcranActif = "metar"
                Phase = 4

            ' City search within one country: keyboard, then a list fetched for the typed text,
            ' then the five-day view of the chosen city.
            Case "choixvillefrance"
                Lparam2 = "5"
                Select Case Phase
                    Case 1
                        ModeTravail = "L"
                        Mode = Modes.CLAVIER
                        Me.clavier = New clavier(langage.TXT(9), langage.TXT(10))
                        CallBack = New CallBackEcran(AddressOf ScreenSuite)
                        Phase = 2
                    Case 2
                        Mode = Modes.NORMAL
                        AddDownload("getliste.aspx?lieu=france&ville=" & Lparam1, "xml", "liste.xml", -1)
                        CallBack = New CallBackEcran(AddressOf ScreenSuite)
                        Phase = 3
                        ModeTravail = "E"
                        HasToBeGenerated = True
                    Case 3
                        Dim fichier As String = "liste.xml"
                        TheListe = New liste("xml", fichier, langage.TXT(11), "code", True, "ville", "", "", langage.TXT(12), "", "", "")
                        Phase = 1
                        ModeTravail = "E"
                        ' The list click predraws and builds "ville" with the chosen code, and
                        ' Lparam2 has already been set to "5" for the five-day view.
                        EcranActif = "ville"
                End Select

            ' World city search. Step 2 tests Lparam3 from the clicked country row: below 200 it
            ' fetches the whole city list at once (step 10); otherwise it asks for a name first
            ' (steps 3 and 4). For example, 150 goes straight to the list, while 350 opens the
            ' keyboard with "@" in its text replaced by 350.
            Case "choixvilleworld"
                Lparam2 = "5"
                Select Case Phase
                    Case 1
                        Dim fichier As String = "pays" & LangageCourant.ToString & ".xml"
                        TheListe = New liste("config", fichier, langage.TXT(11), "code", True, "nom", "nom", "", langage.TXT(57), langage.TXT(11), langage.TXT(12), "nb")
                        Phase = 2
                        ModeTravail = "L"
                    Case 2
                        LparamTemp = Lparam1
                        ' Lparam3 must be numeric, because CInt raises an exception for any other
                        ' text.
                        If CInt(Lparam3) < 200 Then
                            AddDownload("getliste.aspx?lieu=world&codepays=" & Lparam1, "xml", "liste.xml", -1)
                            CallBack = New CallBackEcran(AddressOf ScreenSuite)
                            Phase = 10
                            ModeTravail = "E"
                            HasToBeGenerated = True
                        Else
                            ModeTravail = "L"
                            Mode = Modes.CLAVIER
                            Me.clavier = New clavier(langage.TXT(15), langage.TXT(13).Replace("@", Lparam3))
                            CallBack = New CallBackEcran(AddressOf ScreenSuite)
                            Phase = 3
                        End If
                    Case 3
                        Mode = Modes.NORMAL
                        ' Combines the country code saved in step 2 with the city text now held in
                        ' Lparam1.
                        AddDownload("getliste.aspx?lieu=world&codepays=" & LparamTemp & "&ville=" & Lparam1, "xml", "liste.xml", -1)
                        CallBack = New CallBackEcran(AddressOf ScreenSuite)
                        Phase = 4
                        ModeTravail = "E"
                        HasToBeGenerated = True
                    Case 4
                        Dim fichier As String = "liste.xml"
                        TheListe = New liste("xml", fichier, langage.TXT(11), "code", True, "ville", "", "", langage.TXT(12), "", "", "")
                        Phase = 1
                        ModeTravail = "E"
                        EcranActif = "ville"
                    ' Reached after the direct download of step 2, and identical to step 4.
                    Case 10
                        Dim fichier As String = "liste.xml"
                        TheListe = New liste("xml", fichier, langage.TXT(11), "code", True, "ville", "", "", langage.TXT(12), "", "", "")
                        Phase = 1
                        ModeTravail = "E"
                        EcranActif = "ville"
                End Select

            ' Shows the saved search history, from one file for "world" and another for any other
            ' Lparam1, and a click on it leads to the five-day city view.
            Case "historique"
                Lparam2 = "5"
                If Lparam1 = "world" Then
                    TheListe = New liste("config", "historiquew.xml", langage.TXT(8), "code", True, "ville", "", "", langage.TXT(8), "", "", "")
                Else
                    TheListe = New liste("config", "historique.xml", langage.TXT(8), "code", True, "ville", "", "", langage.TXT(8), "", "", "")
                End If
                CallBack = New CallBackEcran(AddressOf ScreenSuite)
                ModeTravail = "E"
                EcranActif = "ville"

            ' Edits a home-screen favourite. Lparam2 "ajouter" forces step 2, which records the
            ' slot and opens the keyboard; step 3 fetches matching cities; step 4 lists them; step
            ' 5 saves the chosen city into the slot and redraws the screen.
            Case "accueilperso"
                If Lparam2 = "ajouter" Then Phase = 2
                Select Case Phase
                    Case 1
                        ModeTravail = "E"
                        CallBack = New CallBackEcran(AddressOf TheEcran.AccueilPerso)
                    Case 2
                        CasePerso = CInt(Lparam1)
                        ' Clearing Lparam2 stops the "ajouter" test above from forcing step 2
                        ' again when the keyboard OK brings this screen back for step 3.
                        Lparam2 = ""
                        ModeTravail = "L"
                        Mode = Modes.CLAVIER
                        Me.clavier = New clavier(langage.TXT(12), langage.TXT(10))
                        CallBack = New CallBackEcran(AddressOf ScreenSuite)
                        Phase = 3
                    Case 3
                        Mode = Modes.NORMAL
                        AddDownload("getliste.aspx?lieu=all&ville=" & Lparam1, "xml", "liste.xml", -1)
                        CallBack = New CallBackEcran(AddressOf ScreenSuite)
                        Phase = 4
                        ModeTravail = "E"
                        HasToBeGenerated = True
                    Case 4
                        Dim fichier As String = "liste.xml"
                        TheListe = New liste("xml", fichier, langage.TXT(11), "code", False, "ville", "", "", langage.TXT(12), "", "", "")
                        Phase = 5
                        ModeTravail = "E"
                    Case 5
                        Phase = 1
                        debugme("AJOUTER VILLE " & Lparam1 & " case " & CasePerso.ToString)
                        Dim cfg As New config
                        ' Saves the slot recorded in step 2 with the code and second value from
                        ' the clicked list row.
                        cfg.UpdateFavori(CasePerso.ToString, Lparam1, Lparam2)
                        ModeTravail = "E"
                        CallBack = New CallBackEcran(AddressOf TheEcran.AccueilPerso)
                End Select

            ' Tap areas on the design-size map, each leading to the "bulletin" screen with a zone
            ' code and a left slide.
            Case "bulletins"
                Z.AddZone(New Rectangle(202, 63, 55, 54), "bulletin", "1310", "Belgique - Somme", directions.Gauche, "E", "")
                Z.AddZone(New Rectangle(90, 120, 142, 36), "bulletin", "1320", "Somme - Cap de la Hague", directions.Gauche, "E", "")
                Z.AddZone(New Rectangle(24, 160, 119, 57), "bulletin", "1330", "Cap de la Hague - Penmarc'h", directions.Gauche, "E", "")
                Z.AddZone(New Rectangle(54, 221, 107, 65), "bulletin", "1340", "Penmarc'h - l'Anse", directions.Gauche, "E", "")
                Z.AddZone(New Rectangle(102, 290, 51, 122), "bulletin", "1350", "l'Anse - Espagne", directions.Gauche, "E", "")
                Z.AddZone(New Rectangle(254, 388, 47, 71), "bulletin", "1360", "Cerbère - Camargue", directions.Gauche, "E", "")
                Z.AddZone(New Rectangle(304, 384, 73, 47), "bulletin", "1370", "Camargue - Saint Raphael", directions.Gauche, "E", "")
                Z.AddZone(New Rectangle(380, 356, 37, 50), "bulletin", "1380", "Saint Raphael - Menton", directions.Gauche, "E", "")
                Z.AddZone(New Rectangle(424, 414, 43, 82), "bulletin", "1390", "Corse", directions.Gauche, "E", "")
                Z.AddZone(New Rectangle(304, 434, 103, 52), "bulletin", "GDLG_MED_OCC", "Méditerranée Large", directions.Gauche, "E", "")
                CallBack = New CallBackEcran(AddressOf TheEcran.bulletins)

            ' Step 1 queues the bulletin text and switches to text mode, with ScreenSuite as
            ' CallBack; step 2 then builds the text view from the downloaded file.
            Case "bulletin"
                Select Case Phase
                    Case 1
                        Phase = 2
                        AddDownload("getbulletin.aspx?zone=" & Lparam1, "xml", Lparam1 & ".txt", 0)
                        CallBack = New CallBackEcran(AddressOf ScreenSuite)
                        ModeTravail = "T"
                        Mode = Modes.TEXTE
                    Case 2
                        Phase = 1
                        ModeTravail = "T"
                        Mode = Modes.TEXTE
                        LeTexte = New texte(Lparam1, "", Lparam2)
                        TB.Mode = 3
                        TB.SetBouton(1, "-", 18)
                        TB.SetBouton(2, langage.BTXT(0), 9)
                        TB.SetBouton(3, "+", 18)
                End Select

            Case "about"
                CallBack = New CallBackEcran(AddressOf TheEcran.About)

            ' Home screen. Reads the favourites file, marks which slots hold a city, adds a tap
            ' area for each filled slot and queues one request covering every code.
            Case "accueil"
                ' Index range 0 to 8. Slots pair as 1-2, 3-4, 5-6 and 7-8, and a numero outside
                ' the range raises an exception.
                Dim Occupe(8) As Boolean
                GoSlide.Gauche = "menu"
                GoSlide.ParamGauche = "1"
                GoSlide.TitreGauche = "Menu"
                Dim fichierXml As New xmlfile
                If fichierXml.load("\config\favoris.xml") Then
                    Dim doc As New XmlDocument
                    Dim codes As String = ""
                    Dim AuMoinsUn As Boolean = False
                    doc = fichierXml.getxml
                    Dim favoris As XmlNodeList = doc.DocumentElement.GetElementsByTagName("favori")
                    Dim favori As XmlNode
                    Dim numero As Integer
                    For Each favori In favoris
                        numero = CInt(favori.Attributes("numero").Value)
                        ' The first pass fills Occupe completely, because the second pass needs to
                        ' know about each slot's partner.
                        Occupe(numero) = Not (favori.Attributes("code").Value = "")
                    Next
                    For Each favori In favoris
                        If favori.Attributes("code").Value <> "" Then
                            AuMoinsUn = True
                            numero = CInt(favori.Attributes("numero").Value)
                            Dim PleineLargeur As Boolean
                            ' numero / 2 equals Int(numero / 2) only for even slots. An even slot
                            ' checks numero - 1 and an odd one numero + 1, so slot 3 is drawn full
                            ' width when slot 4 is empty.
                            If numero / 2 = Int(numero / 2) Then
                                PleineLargeur = Not Occupe(numero - 1)
                            Else
                                PleineLargeur = Not Occupe(numero + 1)
                            End If
                            ' The zones lie on the tiles as ecrans.Accueil draws them, 230x140 on rows
                            ' of 145 px from y 35. For example, slot 5 gives row 3 and column 1, so
                            ' x 5, y 325. Slot 6 gives x 245, y 325. Full-width tiles start at x 5
                            ' and are 470 wide.
                            Dim ligne As Integer = CInt(Int((numero - 1) / 2) + 1)
                            Dim colonne As Integer = numero - (ligne - 1) * 2
                            colonne = CInt((colonne - 1) * OriginalWidth / 2) + 5
                            ligne = (ligne - 1) * 145 + 35
                            If PleineLargeur Then
                                Z.AddZone(New Rectangle(5, ligne, 470, 140), "ville", favori.Attributes("code").Value, "5", directions.Gauche, "E", "")
                            Else
                                Z.AddZone(New Rectangle(colonne, ligne, 230, 140), "ville", favori.Attributes("code").Value, "5", directions.Gauche, "E", "")
                            End If
                            ' Builds "codeville=A&codeville=B&" with a trailing '&', one pair per
                            ' filled slot.
                            codes = codes & "codeville=" & favori.Attributes("code").Value & "&"
                        End If
                    Next
                    ' With no favourites nothing is queued, so the tail of ScreenSuite invokes
                    ' Accueil directly, without a download.
                    If AuMoinsUn Then AddDownload("getfavoris.aspx?" & codes, "xml", "favoris.xml", 0)
                Else
                    MsgBox("Le fichier " & fichierXml.getfilename & " est introuvable. Pocketwind ne pas fonctionner ainsi. Il faut le re-télécharger.", MsgBoxStyle.Critical, "Fichier manquant")
                End If
                ' CallBack is set even when the favourites file is missing.
                CallBack = New CallBackEcran(AddressOf TheEcran.Accueil)

            ' Map with six tappable regions that open airregion by sliding up. Vertically the
            ' screens form the ring airfrance → airhpvent → airhpchaud → airhpfroid → airfrance
            ' for Haut, and the reverse for Bas, all reading the same XML file.
            Case "airfrance"
                Z.AddZone(New Rectangle(103, 49, 151, 94), "airregion", "1", "", directions.Haut, "E", "")
                Z.AddZone(New Rectangle(20, 151, 125, 125), "airregion", "2", "", directions.Haut, "E", "")
                Z.AddZone(New Rectangle(88, 287, 73, 141), "airregion", "3", "", directions.Haut, "E", "")
                Z.AddZone(New Rectangle(251, 380, 67, 67), "airregion", "4", "", directions.Haut, "E", "")
                Z.AddZone(New Rectangle(324, 351, 93, 65), "airregion", "5", "", directions.Haut, "E", "")
                Z.AddZone(New Rectangle(424, 405, 43, 87), "airregion", "6", "", directions.Haut, "E", "")
                GoSlide.Droite = "accueil"
                GoSlide.Gauche = "airregion"
                GoSlide.ParamGauche = "1"
                GoSlide.Bas = "airhpfroid"
                GoSlide.Haut = "airhpvent"
                CallBack = New CallBackEcran(AddressOf TheEcran.airfrance)
                AddDownload("airfrance.aspx", "xml", "airfrance.xml", 0)

            ' Regions 1 to 7 in a ring: Bas goes to n - 1 and Haut to n + 1, wrapping so that 1
            ' goes down to 7 and 7 goes up to 1. An empty Lparam1 is treated as region 1, and any
            ' other value must be numeric.
            Case "airregion"
                GoSlide.Droite = "airfrance"
                GoSlide.Gauche = "aeroport"
                If Lparam1 = "1" Or Lparam1 = "" Then
                    GoSlide.Bas = "airregion"
                    GoSlide.ParamBas = "7"
                    GoSlide.TitreBas = "Région suivante"
                    GoSlide.TitreHaut = "Région précédente"
                    GoSlide.Haut = "airregion"
                    GoSlide.ParamHaut = "2"
                ElseIf Lparam1 = "7" Then
                    GoSlide.Bas = "airregion"
                    GoSlide.ParamBas = "6"
                    GoSlide.Haut = "airregion"
                    GoSlide.ParamHaut = "1"
                    GoSlide.TitreBas = "Région suivante"
                    GoSlide.TitreHaut = "Région précédente"
                Else
                    GoSlide.Bas = "airregion"
                    GoSlide.ParamBas = CStr(CInt(Lparam1) - 1)
                    GoSlide.Haut = "airregion"
                    GoSlide.ParamHaut = CStr(CInt(Lparam1) + 1)
                    GoSlide.TitreBas = "Région suivante"
                    GoSlide.TitreHaut = "Région précédente"
                End If
                AddDownload("airfrance.aspx", "xml", "airfrance.xml", 0)
                CallBack = New CallBackEcran(AddressOf TheEcran.airregion)

            Case "airhpvent"
                GoSlide.Droite = "accueil"
                GoSlide.Gauche = "airregion"
                GoSlide.Bas = "airfrance"
                GoSlide.Haut = "airhpchaud"
                CallBack = New CallBackEcran(AddressOf TheEcran.airhpvent)
                AddDownload("airfrance.aspx", "xml", "airfrance.xml", 0)

            Case "airhpchaud"
                GoSlide.Droite = "accueil"
                GoSlide.Gauche = "airregion"
                GoSlide.Bas = "airhpvent"
                GoSlide.Haut = "airhpfroid"
                CallBack = New CallBackEcran(AddressOf TheEcran.airhpchaud)
                AddDownload("airfrance.aspx", "xml", "airfrance.xml", 0)

            Case "airhpfroid"
                GoSlide.Droite = "accueil"
                GoSlide.Gauche = "airregion"
                GoSlide.Bas = "airhpchaud"
                GoSlide.Haut = "airfrance"
                CallBack = New CallBackEcran(AddressOf TheEcran.airhpfroid)
                AddDownload("airfrance.aspx", "xml", "airfrance.xml", 0)

            ' Days 0 to 4 in a ring: Bas goes to day n - 1 and Haut to day n + 1, wrapping so that
            ' day 0 goes down to 4 and day 4 goes up to 0. Sliding left opens the temperature view
            ' for the same day.
            Case "meteofrance"
                GoSlide.Droite = "accueil"
                GoSlide.TitreDroite = "Favoris"
                GoSlide.TitreBas = "Jour suivant"
                GoSlide.TitreHaut = "Jour précédent"
                GoSlide.Gauche = "meteofrancetemp"
                GoSlide.ParamGauche = Lparam1
                GoSlide.TitreGauche = "Températures"
                If Lparam1 = "0" Then
                    GoSlide.Bas = EcranActif
                    GoSlide.ParamBas = "4"
                    GoSlide.Haut = EcranActif
                    GoSlide.ParamHaut = CStr(CInt(Lparam1) + 1)
                ElseIf Lparam1 = "4" Then
                    GoSlide.Bas = EcranActif
                    GoSlide.ParamBas = CStr(CInt(Lparam1) - 1)
                    GoSlide.Haut = EcranActif
                    GoSlide.ParamHaut = "0"
                Else
                    GoSlide.Bas = EcranActif
                    GoSlide.ParamBas = CStr(CInt(Lparam1) - 1)
                    GoSlide.Haut = EcranActif
                    GoSlide.ParamHaut = CStr(CInt(Lparam1) + 1)
                End If
                AddDownload("getmeteofrance.aspx", "xml", "meteofrance.xml", 0)
                CallBack = New CallBackEcran(AddressOf TheEcran.meteofrance)

            ' Same day ring as meteofrance; sliding right goes back to the weather view for the
            ' same day.
            Case "meteofrancetemp"
                GoSlide.Droite = "meteofrance"
                GoSlide.TitreDroite = "Temps"
                GoSlide.ParamDroite = Lparam1
                GoSlide.TitreBas = "Jour suivant"
                GoSlide.TitreHaut = "Jour précédent"
                If Lparam1 = "0" Then
                    GoSlide.Bas = EcranActif
                    GoSlide.ParamBas = "4"
                    GoSlide.Haut = EcranActif
                    GoSlide.ParamHaut = CStr(CInt(Lparam1) + 1)
                ElseIf Lparam1 = "4" Then
                    GoSlide.Bas = EcranActif
                    GoSlide.ParamBas = CStr(CInt(Lparam1) - 1)
                    GoSlide.Haut = EcranActif
                    GoSlide.ParamHaut = "0"
                Else
                    GoSlide.Bas = EcranActif
                    GoSlide.ParamBas = CStr(CInt(Lparam1) - 1)
                    GoSlide.Haut = EcranActif
                    GoSlide.ParamHaut = CStr(CInt(Lparam1) + 1)
                End If
                AddDownload("getmeteofrance.aspx", "xml", "meteofrance.xml", 0)
                CallBack = New CallBackEcran(AddressOf TheEcran.meteofrancetemp)

            ' Step 1 lists entries from a per-language config file with ModeTravail "Z". A click
            ' passes the entry's URL as Lparam1, and step 2 requests it URL-encoded and shows it
            ' zoomed. No CallBack is set, because downloader_Completed builds the zoom view itself
            ' in mode Z.
            Case "satellites"
                Select Case Phase
                    Case 1
                        Dim fichier As String = "satellites" & LangageCourant.ToString & ".xml"
                        TheListe = New liste("config", fichier, langage.TXT(11), "url", False, "nom", "nom", "titre", langage.TXT(52), langage.TXT(53), langage.TXT(54), "")
                        Phase = 2
                        ModeTravail = "Z"
                    Case 2
                        Phase = 1
                        Dim url As String = "capturetojpg.aspx?url=" & URLEncode(Lparam1)
                        Mode = Modes.ZOOM
                        ' Always downloaded again (-1), so each click fetches a fresh picture into
                        ' the same file.
                        AddDownload(url, "images", "photo.jpg", -1)
                End Select

            ' Same two steps as the satellites screen, with the webcam list.
            Case "webcamsworld"
                Select Case Phase
                    Case 1
                        Dim fichier As String = "webcams" & LangageCourant.ToString & ".xml"
                        TheListe = New liste("config", fichier, langage.TXT(11), "url", False, "nom", "nom", "ville", langage.TXT(11), langage.TXT(11), langage.TXT(55), "")
                        Phase = 2
                        ModeTravail = "Z"
                    Case 2
                        Phase = 1
                        Dim url As String = "capturetojpg.aspx?url=" & URLEncode(Lparam1)
                        Mode = Modes.ZOOM
                        AddDownload(url, "images", "photo.jpg", -1)
                End Select

            Case "marees"
                Select Case Phase
                    Case 1
                        Dim fichier As String = "ports.xml"
                        TheListe = New liste("config", fichier, langage.TXT(11), "numero", True, "nom", "ville", "", langage.TXT(11), langage.TXT(11), langage.TXT(55), "")
                        ModeTravail = "E"
                        Phase = 2
                    Case 2
                        ' Each port's tide file is kept for 1440 minutes, one day, before it is
                        ' fetched again.
                        AddDownload("getmaree.aspx?numport=" & Lparam1, "xml", "port" & Lparam1 & ".xml", 1440)
                        CallBack = New CallBackEcran(AddressOf TheEcran.marees)
                End Select

            ' An unknown screen name gets the noscreen(False) image and nothing is generated.
            Case Else
                HasToBeGenerated = False
                TheEcran.noscreen(False)
                TheEcran = Nothing

        End Select

        ' Priority order: an open list wins over everything else, then the keyboard, and only then
        ' a download or a direct draw. TheListe stays set until a click or the toolbar disposes
        ' it.
        If TheListe IsNot Nothing Then
            Mode = Modes.LISTE
            TheListe.start()
        ElseIf Mode = Modes.CLAVIER Then
            clavier.start()
        ElseIf HasToBeGenerated Then
            ' With files queued, DownLoad runs, and CallBack is invoked only from its completion
            ' or failure path.
            If downloader.Files.Count > 0 Then
                DownLoad()
                TheEcran = Nothing
            Else
                debugme("invoke " & EcranActif & " " & Lparam1 & " " & Lparam2)
                If CallBack IsNot Nothing Then
                    ' Shows the working text in the title bar before a draw that may be slow.
                    Wait(langage.TXT(6))
                    CallBack.Invoke()
                End If
                TheEcran = Nothing
            End If
        End If
    End Sub

    Private Sub fTimerGlobal_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub


    ''' <summary>
    ''' Stage machine keyed on fTimer.Interval. 1001 shows the language screen and stops the timer;
    ''' 1002 saves the language, initialises the texts and moves to 1003; 1003 creates the toolbar
    ''' and menus and starts the home screen sliding up; 3010 shuts down. Any other interval is one
    ''' animation step.
    ''' </summary>
    Private Sub fTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)


        If fTimer.Interval = 1001 Then
            fTimer.Enabled = False
            EcranActif = "langage"
            ScreenSuite()
            ReDraw()
            unlockmouse()
        ElseIf fTimer.Interval = 1002 Then
            lockmouse(True)
            Dim cfg As New config
            cfg.SaveConfig("internal", "langue", "numero", CStr(LangageCourant))
            cfg = Nothing
            langage.initlangage()
            ' The next tick therefore takes the 1003 branch.
            fTimer.Interval = 1003
        ElseIf fTimer.Interval = 1003 Then
            TB = New toolbar(5)
            Me.Controls.Add(TB)
            M = New menus
            DirSlide = directions.Haut
            ' The home screen slides up over the splash image, reusing the normal slide animation.
            ScreenPredraw(BMPnew, "accueil")
            XanimDest = 0
            YanimDest = -OriginalHeight
            ' A 10 ms interval matches no stage value, so from now on every tick takes the
            ' animation branch.
            fTimer.Interval = 10
            IsSliding = True
        ElseIf fTimer.Interval = 3010 Then
            fTimer.Enabled = False
            Me.Dispose()
            Me.Close()
            Application.Exit()
        Else
            If IsSliding Then
                ' Each tick halves the remaining distance. Towards -480 the offset goes 0, -240,
                ' -360, -420, -450, -465, -472, -476, and stops once within 5 pixels, after seven
                ' steps (assignment to Integer rounds -472.5 to the even -472).
                Xanim = (Xanim + XanimDest) / 2
                Yanim = (Yanim + YanimDest) / 2
                ' Both axes must be within 5 pixels before the offset snaps to the destination and
                ' the timer stops.
                If Math.Abs(Xanim - XanimDest) < 5 And Math.Abs(Yanim - YanimDest) < 5 Then
                    fTimer.Enabled = False
                    Xanim = XanimDest
                    Yanim = YanimDest
                    ReDraw()
                    DirSlide = directions.None
                    IsSliding = False
                    ' A destination of (0, 0) is a cancelled slide, so BMPmain stays as it is. Any
                    ' other destination completes the move: BMPnew becomes BMPmain, the offsets
                    ' reset, and ScreenSuite builds the real screen before input is unlocked.
                    If XanimDest = 0 And YanimDest = 0 Then
                    Else
                        Dim g As Drawing.Graphics = Graphics.FromImage(BMPmain)
                        g.DrawImage(BMPnew, 0, 0)
                        g.Dispose()
                        Xanim = 0
                        Yanim = 0
                        YanimDest = 0
                        XanimDest = 0
                        ScreenSuite()
                        ReDraw("sliding terminé")
                        unlockmouse()
                    End If
                Else
                    ReDraw()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Records where and when the touch began. In NORMAL mode zones are tested only when no slide
    ''' is running, in LISTE mode any scrolling stops and the list is hit-tested, and in CLAVIER
    ''' mode the key is pressed.
    ''' </summary>
    Private Sub Form1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If mouselocked Then
            Exit Sub
        End If
        Me.Ox = e.X
        Me.Oy = e.Y
        Me.Chrono = Environment.TickCount
        Select Case Mode

            Case Modes.NORMAL
                If Not IsSliding Then
                    ZoneDown = Z.GetClicked(e.X, e.Y)
                End If

            Case Modes.LISTE
                TheListe.Vitesse = 0
                ' Converts the touch point into list coordinates by removing the scaled scroll
                ' offset; with Y -200 and Echelle 1, a touch at y 100 tests y 300.
                ZoneDown = Z.GetClicked(e.X, CInt(e.Y - TheListe.Y * Echelle))

            Case Modes.TEXTE
                LeTexte.Vitesse = 0

            Case Modes.CLAVIER
                clavier.Touche(e.X, e.Y, True)


            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Ends a gesture. A drag in progress commits or snaps back, a tap on the same zone as at
    ''' touch-down navigates, a slow list release clicks an item, a fast release flings the list or
    ''' text, and the keyboard gets its key release.
    ''' </summary>
    Private Sub Form1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If mouselocked Then
            Exit Sub
        End If
        Select Case Mode

            Case Modes.NORMAL
                If IsSliding Then
                    If DirSlide = directions.Gauche Or DirSlide = directions.Droite Then
                        ' A slide commits once the screen has moved at least two fifths of the
                        ' way; with a width of 480 that is 192 pixels. A shorter drag springs back
                        ' to 0.
                        If Math.Abs(Xanim) >= (ScreenWidth / 5) * 2 Then
                            Select Case DirSlide
                                Case directions.Droite
                                    XanimDest = ScreenWidth
                                    YanimDest = 0
                                Case directions.Gauche
                                    XanimDest = -ScreenWidth
                                    YanimDest = 0
                            End Select
                        Else
                            XanimDest = 0
                        End If
                    ElseIf DirSlide = directions.Bas Or DirSlide = directions.Haut Then
                        If Math.Abs(Yanim) >= (ScreenHeight / 5) * 2 Then
                            Select Case DirSlide
                                Case directions.Bas
                                    XanimDest = 0
                                    YanimDest = OriginalHeight
                                Case directions.Haut
                                    XanimDest = 0
                                    YanimDest = -OriginalHeight
                            End Select
                        Else
                            YanimDest = 0
                        End If
                    End If
                    fTimer.Enabled = True
                ElseIf ZoneDown > 0 Then
                    ZoneUp = Z.GetClicked(e.X, e.Y)
                    If ZoneDown = ZoneUp Then
                        MiniVibrate()
                        Sound.Play("click")
                        IsMenuOn = False
                        ' The zone's SlideSens selects the move. With None, EcranActif is
                        ' unchanged and only Lparam1 and Lparam2 are replaced, so the current
                        ' screen is rebuilt in place with the zone's parameters and no animation.
                        DirSlide = CType(Z(ZoneUp).SlideSens, directions)
                        Select Case DirSlide
                            Case directions.None
                                Lparam1 = Z(ZoneUp).Param1
                                Lparam2 = Z(ZoneUp).Param2
                                ScreenSuite()
                                ReDraw()
                                Exit Sub
                            Case directions.Bas
                                XanimDest = 0
                                YanimDest = OriginalHeight
                            Case directions.Haut
                                XanimDest = 0
                                YanimDest = -OriginalHeight
                            Case directions.Gauche
                                XanimDest = -OriginalWidth
                                YanimDest = 0
                            Case directions.Droite
                                XanimDest = OriginalWidth
                                YanimDest = 0
                        End Select
                        ' Any other direction predraws the zone's target screen and starts the
                        ' animation towards the destination set above.
                        Me.ScreenPredraw(BMPnew, Z(ZoneUp).ecran, Z(ZoneUp).Param1, Z(ZoneUp).Param2, Z(ZoneUp).Param3, Z(ZoneUp).Mode)
                        IsSliding = True
                        fTimer.Enabled = True
                    End If
                End If
            Case Modes.LISTE
                ' Counts as a tap only if the list is moving slower than 2 and the release lands
                ' on the same zone as the press; otherwise slide(True) is called.
                If Math.Abs(TheListe.Vitesse) < 2 And ZoneDown > 0 Then
                    If ZoneDown > 0 And ZoneDown = Z.GetClicked(e.X, CInt(e.Y - TheListe.Y * Echelle)) Then
                        Sound.Play("click")
                        TheListe.TestClick(ZoneDown)
                    End If
                Else
                    TheListe.slide(True)
                End If

            Case Modes.TEXTE
                ' A slow release leaves the text where it is; a faster one is passed to
                ' slide(True).
                If Math.Abs(LeTexte.Vitesse) < 2 Then
                Else
                    LeTexte.slide(True)
                End If

            Case Modes.CLAVIER
                clavier.Touche(e.X, e.Y, False)

        End Select
    End Sub

    ''' <summary>
    ''' Follows the finger. In NORMAL mode it first detects a slide direction and predraws that
    ''' side's GoSlide target, then moves the screens; lists and text scroll, the photo pans and the
    ''' keyboard tracks the finger.
    ''' </summary>
    Private Sub Form1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If mouselocked Then
            Exit Sub
        End If
        ' A touch screen only reports moves while touched; a mouse also moves with no button down.
        If e.Button = MouseButtons.None Then Exit Sub
        ' While LangageCourant is 0, every drag is ignored.
        If LangageCourant = 0 Then
            Exit Sub
        End If
        Select Case Mode

            Case Modes.NORMAL
                ' Directions are tested in a fixed order (right, left, down, up), and the first to
                ' pass its threshold wins. A finger moving right brings in GoSlide.Droite from the
                ' left.
                If Not IsSliding Then
                    DirSlide = directions.None
                    If (e.X - Ox) > DeltaDetectionSlideX Then
                        DirSlide = directions.Droite
                        ScreenPredraw(BMPnew, GoSlide.Droite, GoSlide.ParamDroite, GoSlide.Paramdroite2)
                        SlideX = e.X
                    ElseIf (Ox - e.X) > DeltaDetectionSlideX Then
                        DirSlide = directions.Gauche
                        ScreenPredraw(BMPnew, GoSlide.Gauche, GoSlide.ParamGauche, GoSlide.ParamGauche2)
                        SlideX = e.X
                    ElseIf (e.Y - Oy) > DeltaDetectionSlideY Then
                        DirSlide = directions.Bas
                        ScreenPredraw(BMPnew, GoSlide.Bas, GoSlide.ParamBas, GoSlide.ParamBas2)
                        SlideY = e.Y
                    ElseIf (Oy - e.Y) > DeltaDetectionSlideY Then
                        DirSlide = directions.Haut
                        ScreenPredraw(BMPnew, GoSlide.Haut, GoSlide.ParamHaut, GoSlide.ParamHaut2)
                        SlideY = e.Y
                    End If
                    If DirSlide <> directions.None Then
                        IsSliding = True
                    End If
                Else
                    If DirSlide = directions.Droite Then
                        ' The offset follows the finger from SlideX and is clamped to the slide's
                        ' side, so dragging back past the start pins the screen at 0 instead of
                        ' revealing the opposite side.
                        Xanim = e.X - SlideX
                        If Xanim <= 0 Then Xanim = 0
                        ReDraw()
                    ElseIf DirSlide = directions.Gauche Then
                        Xanim = e.X - SlideX
                        If Xanim >= 0 Then Xanim = 0
                        ReDraw()
                    ElseIf DirSlide = directions.Haut Then
                        Yanim = e.Y - SlideY
                        If Yanim >= 0 Then Yanim = 0
                        ReDraw()
                    ElseIf DirSlide = directions.Bas Then
                        Yanim = e.Y - SlideY
                        If Yanim <= 0 Then Yanim = 0
                        ReDraw()
                    End If
                End If

            Case Modes.LISTE
                ' Only moves of more than 10 pixels scroll the list, by the full change since Oy,
                ' which also becomes its speed.
                If Math.Abs(Oy - e.Y) > 10 Then
                    TheListe.Vitesse = e.Y - Oy
                    TheListe.Y = TheListe.Y + (e.Y - Oy)
                    Oy = e.Y
                    ReDraw()
                End If
                ' A gap of more than 200 ms since the previous move sets the speed to 2, which is
                ' not below MouseUp's threshold of 2, so that release goes to slide(True) instead
                ' of counting as a tap.
                If Environment.TickCount - Chrono > 200 Then
                    TheListe.Vitesse = 2
                End If
                Chrono = Environment.TickCount

            Case Modes.TEXTE
                If Math.Abs(Oy - e.Y) > 10 Then
                    LeTexte.Vitesse = e.Y - Oy
                    LeTexte.Y = LeTexte.Y + (e.Y - Oy)
                    Oy = e.Y
                    ReDraw()
                End If
                If Environment.TickCount - Chrono > 200 Then
                    LeTexte.Vitesse = 2
                End If
                Chrono = Environment.TickCount

            ' Pans the photo by the change since the last event and clamps it so no edge moves
            ' inside the view: X stays between ScreenWidth - Width * ZoomLevel and 0, and Y
            ' between ScreenHeight - 80 - Height * ZoomLevel and 0. For example, an 800-wide photo
            ' at zoom 1 on a 480-wide screen keeps X between -320 and 0.
            Case Modes.ZOOM
                Photo.X = Photo.X + (e.X - Ox)
                Photo.Y = Photo.Y + (e.Y - Oy)
                If Photo.X > 0 Then Photo.X = 0
                If Photo.Y > 0 Then Photo.Y = 0
                If Photo.X < ScreenWidth - (Photo.Width * Photo.ZoomLevel) Then Photo.X = CType(ScreenWidth - (Photo.Width * Photo.ZoomLevel), Integer)
                If Photo.Y < ScreenHeight - 80 - (Photo.Height * Photo.ZoomLevel) Then Photo.Y = CType(ScreenHeight - 80 - (Photo.Height * Photo.ZoomLevel), Integer)
                Ox = e.X
                Oy = e.Y
                ReDraw()

            Case Modes.CLAVIER
                clavier.Touche(e.X, e.Y, True)

            Case Else

        End Select
    End Sub

#Region "Downloader"

    ''' <summary>
    ''' Queues a file when it is missing, empty or at least NombreMinutes old. A value of 0 means
    ''' Configuration.data, and a negative value always downloads; with 1440, a file written two
    ''' hours ago is not queued.
    ''' </summary>
    Private Sub AddDownload(ByVal URL As String, ByVal RepLocal As String, ByVal FichierLocal As String, Optional ByVal NombreMinutes As Integer = 0)
        If NombreMinutes = 0 Then NombreMinutes = Configuration.data
        Dim fi As FileInfo
        Dim HasToBeDownloaded As Boolean = False
        ' The local path is the working folder, then RepLocal, then FichierLocal. The same
        ' relative part is handed to the downloader, whose LocalDirectory DownLoad sets to the
        ' working folder.
        fi = New FileInfo(cheminCourant & "\" & RepLocal & "\" & FichierLocal)
        If fi.Exists Then
            If fi.Length < 1 Then
                HasToBeDownloaded = True
            Else
                HasToBeDownloaded = DateDiff(DateInterval.Minute, fi.LastWriteTime, Now) >= NombreMinutes
            End If
        Else
            HasToBeDownloaded = True
        End If
        If HasToBeDownloaded Then
            ' The request URL is ServeurHTML(Configuration.serveur) followed by the relative URL
            ' given by the screen.
            downloader.Files.Add(New FileDownloader.FileInfo(ServeurHTML(Configuration.serveur) & URL, RepLocal & "\" & FichierLocal))
        End If
        debugme("HasToBedownloaded=" & HasToBeDownloaded.ToString)
    End Sub

    ''' <summary>
    ''' Runs the queued downloads. It disposes any photo, makes sure a connection exists
    ''' (automatically or after asking), checks the licence while LicStatut is 0, then starts the
    ''' downloader. When the connection or licence is refused, it falls back to the files already on
    ''' disk.
    ''' </summary>
    Private Sub DownLoad()
        Dim okdownload As Boolean = True
        If Photo IsNot Nothing Then
            Photo.dispose()
            Photo = Nothing
        End If
        If downloader.Files.Count > 0 Then
            lockmouse(True)
            debugme("download demandé")
            Using gTitre As Graphics = Me.CreateGraphics
                dessin.DrawTitreHilight(gTitre, 0, 0, OriginalWidth, langage.TXT(58))
            End Using
            Dim box As BoxOuiNon
            If connexionmanager.IsConnected Then
                debugme("Connexion effectuée !")
            Else
                If Configuration.Autocnx Then
                    okdownload = connexionmanager.Connect
                Else
                    box = New BoxOuiNon(langage.TXT(51), "ouinon")
                    If box.reponse = "YES" Then
                        okdownload = connexionmanager.Connect
                    Else
                        okdownload = False
                    End If
                    box = Nothing
                End If
            End If
            ' LicStatut 0 means the licence has not been checked yet; the check stores 1 on
            ' success and -1 on failure, so it runs again only while the value is still 0.
            If LicStatut = 0 Then
                If licence.CheckLicence Then
                    LicStatut = 1
                Else
                    okdownload = False
                    LicStatut = -1
                End If
                debugme("LicStatut = " & LicStatut.ToString)
            End If
            If LicStatut = -1 Then
                okdownload = False
                MsgBox(langage.TXT(37))
            End If
            If okdownload Then
                With downloader
                    ' fini is cleared before starting, because the success and progress handlers
                    ' test it.
                    .fini = False
                    .LocalDirectory = cheminCourant & "\"
                    .Start()
                End With
            Else
                Dim erreur As New BoxOuiNon(langage.TXT(59), "erreur")
                ' Even when the connection or licence is refused, the screen callback still runs,
                ' so the screen is drawn from whatever files are already cached. The photo view has
                ' no callback: it shows the picture already there, or goes back when there is none.
                If ModeTravail = "Z" Then
                    If File.Exists(cheminCourant & "\images\photo.jpg") Then downloader_Completed() Else RestoreAccueil()
                End If
                If CallBack IsNot Nothing Then CallBack.Invoke()
                ReDraw("okdownload = false")
            End If
        Else
            debugme("pas besoin de download")
            CallBack.Invoke()
            ReDraw("dowload")
        End If
    End Sub

    ''' <summary>
    ''' Locks input for each file and shows the downloading text in the title bar.
    ''' </summary>
    Private Sub downloader_FileDownloadAttempting() Handles downloader.FileDownloadAttempting
        lockmouse(True)
        debugme("downloader Attempt downloading " & downloader.CurrentFile.Path)
        Using gTitre As Graphics = Me.CreateGraphics
            dessin.DrawTitreHilight(gTitre, 0, 0, OriginalWidth, langage.TXT(4))
        End Using
    End Sub

    ''' <summary>
    ''' Shows the success text in the title bar only while fini is clear.
    ''' </summary>
    Private Sub downloader_FileDownloadSucceeded() Handles downloader.FileDownloadSucceeded
        If Not downloader.fini Then
            Using gTitre As Graphics = Me.CreateGraphics
                dessin.DrawTitreHilight(gTitre, 0, 0, OriginalWidth, langage.TXT(5))
            End Using
            debugme("downloader " & downloader.CurrentFile.Name & " : SUCCES")
        End If
    End Sub

    Private Sub downloader_StateChanged() Handles downloader.StateChanged
        debugme("downloader change " & CStr(downloader.IsBusy))
    End Sub

    ''' <summary>
    ''' Clears HasToBeGenerated and writes "FAILED" in the title bar.
    ''' </summary>
    Private Sub downloader_FileDownloadFailed() Handles downloader.FileDownloadFailed
        debugme("downloader FAILED")
        HasToBeGenerated = False
        Using gTitre As Graphics = Me.CreateGraphics
            dessin.DrawTitreHilight(gTitre, 0, 0, OriginalWidth, "FAILED")
        End Using
    End Sub

    ''' <summary>
    ''' Called by the downloader and also directly by DownLoad when a refused download still has a
    ''' cached photo. In mode Z it builds the zoom view and its three-button toolbar; otherwise it
    ''' invokes CallBack. Either way it redraws and unlocks input.
    ''' </summary>
    Private Sub downloader_Completed() Handles downloader.Completed
        debugme("downloader COMPLETED")
        HasToBeGenerated = True
        Using gTitre As Graphics = Me.CreateGraphics
            dessin.DrawTitreHilight(gTitre, 0, 0, OriginalWidth, langage.TXT(6))
        End Using
        If ModeTravail = "Z" Then
            Photo = New zoom
            TB.Mode = 3
            TB.SetBouton(1, "-", 18)
            TB.SetBouton(2, langage.BTXT(0), 9)
            TB.SetBouton(3, "+", 18)
        Else
            CallBack.Invoke()
        End If
        ReDraw("download completed")
        unlockmouse()
    End Sub

    ''' <summary>
    ''' In photo and text modes the whole frame is redrawn so ReDraw's progress bar advances; in
    ''' other modes only the title text is rewritten.
    ''' </summary>
    Private Sub downloader_ProgressChanged() Handles downloader.ProgressChanged
        If downloader.fini Then
        Else
            debugme("dwnl " & downloader.CurrentFilePercentage(0).ToString)
            If ModeTravail = "Z" Or ModeTravail = "T" Then
                Me.ReDraw("dwwnl " & downloader.CurrentFilePercentage(0).ToString)
            Else
                Using gTitre As Graphics = Me.CreateGraphics
                    dessin.DrawTitreHilight(gTitre, 0, 0, OriginalWidth, langage.TXT(2))
                End Using
            End If
        End If
    End Sub

#End Region

#Region "Gestion TB"

    ''' <summary>
    ''' Preview while a toolbar menu is held: redraws the current frame and writes the text M
    ''' returns for TB.GetMenuActif in large letters at y 150.
    ''' </summary>
    Private Sub tb_menudown(ByVal menu As Integer) Handles TB.MenuDown
        If mouselocked Then
            Exit Sub
        End If
        IsPreviewOn = True
        IsMenuOn = False
        ReDraw()
        Using gTitre As Graphics = Me.CreateGraphics
            dessin.DrawTxt(gTitre, 0, 150, M(TB.GetMenuActif), Color.White, CInt(26 * ScreenScale), FontStyle.Bold, StringAlignment.Center, ScreenWidth, 0, False, True, False)
        End Using
    End Sub

    ''' <summary>
    ''' Refreshes the same preview text as the highlighted menu changes.
    ''' </summary>
    Private Sub tb_menuchange(ByVal menu As Integer) Handles TB.MenuChange
        If mouselocked Then
            Exit Sub
        End If
        ReDraw()
        Using gTitre As Graphics = Me.CreateGraphics
            dessin.DrawTxt(gTitre, 0, 150, M(TB.GetMenuActif), Color.White, CInt(26 * ScreenScale), FontStyle.Bold, StringAlignment.Center, ScreenWidth, 0, False, True, False)
        End Using
    End Sub

    ''' <summary>
    ''' On release, slides up to the chosen menu page, or to the home screen when menu is 0 or less.
    ''' </summary>
    Private Sub tb_menuup(ByVal menu As Integer) Handles TB.MenuUp
        If mouselocked Then
            Exit Sub
        End If
        IsPreviewOn = False
        MiniVibrate()
        Sound.Play("menu")
        If menu > 0 Then
            IsMenuOn = True
            ScreenPredraw(BMPnew, "menu", menu.ToString)
        Else
            ScreenPredraw(BMPnew, "accueil")
        End If
        DirSlide = directions.Haut
        IsSliding = True
        XanimDest = 0
        YanimDest = -OriginalHeight
        fTimer.Enabled = True
        ReDraw()
    End Sub

    ''' <summary>
    ''' Leaves any overlay: back to mode E, NORMAL and toolbar mode 5, then slides up to the active
    ''' menu page or, if none is active, the home screen.
    ''' </summary>
    Private Sub RestoreAccueil()
        ModeTravail = "E"
        Mode = Modes.NORMAL
        TB.Mode = 5
        If TB.GetMenuActif > 0 Then
            ScreenPredraw(BMPnew, "menu", CStr(TB.GetMenuActif))
        Else
            ScreenPredraw(BMPnew, "accueil")
        End If
        DirSlide = directions.Haut
        IsSliding = True
        XanimDest = 0
        YanimDest = -OriginalHeight
        fTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Toolbar buttons act by Mode. In LISTE, 1 closes and 2 goes back a level; in ZOOM and TEXTE,
    ''' 1 and 3 zoom and 2 closes; in CLAVIER, 1 cancels and 2 accepts the word; in GPS, 1 closes
    ''' and 2 opens the located city.
    ''' </summary>
    Private Sub tb_clicked(ByVal bouton As Integer) Handles TB.Clicked
        If mouselocked Then
            Exit Sub
        End If
        MiniVibrate()
        debugme("tb_clicked " & bouton.ToString)
        Select Case Mode
            Case Modes.LISTE
                Select Case bouton
                    Case 1
                        TheListe.dispose()
                        TheListe = Nothing
                        RestoreAccueil()
                    Case 2
                        TheListe.GoBack()
                End Select

            Case Modes.ZOOM
                Select Case bouton
                    Case 1
                        Photo.SetZoom(-1)
                        ReDraw()
                    Case 3
                        Photo.SetZoom(1)
                        ReDraw()
                    Case 2
                        Photo.dispose()
                        Photo = Nothing
                        RestoreAccueil()
                End Select

            Case Modes.TEXTE
                Select Case bouton
                    Case 1
                        LeTexte.ZoomLevel = -1
                        ReDraw()
                    Case 3
                        LeTexte.ZoomLevel = 1
                        ReDraw()
                    Case 2
                        LeTexte.dispose()
                        LeTexte = Nothing
                        RestoreAccueil()
                End Select

            Case Modes.CLAVIER
                Select Case bouton
                    Case 1
                        clavier.dispose()
                        clavier = Nothing
                        RestoreAccueil()
                    Case 2
                        ' The typed word becomes Lparam1, and the same screen is predrawn with the
                        ' current ModeTravail, so the flow's next step receives the text (for
                        ' example the airport search in step 2).
                        Lparam1 = clavier.mot
                        clavier.dispose()
                        clavier = Nothing
                        Mode = Modes.NORMAL
                        TB.Mode = 5
                        Sound.Play("click")
                        IsMenuOn = False
                        DirSlide = directions.Haut
                        ScreenPredraw(BMPnew, EcranActif, Lparam1, Lparam2, Lparam3, ModeTravail)
                        IsSliding = True
                        XanimDest = 0
                        YanimDest = -OriginalHeight
                        fTimer.Enabled = True
                End Select

            Case Modes.GPS
                Select Case bouton
                    Case 1
                        TheGPS.Dispose()
                        TheGPS = Nothing
                        RestoreAccueil()
                    ' Opens the five-day view with the code and "5" that thegps_villefound stored
                    ' in Lparam1 and Lparam2.
                    Case 2
                        TB.Mode = 5
                        Sound.Play("click")
                        Mode = Modes.NORMAL
                        ModeTravail = "E"
                        EcranActif = "ville"
                        TheGPS.Dispose()
                        TheGPS = Nothing
                        DirSlide = directions.Haut
                        ScreenPredraw(BMPnew, EcranActif, Lparam1, Lparam2, Lparam3, ModeTravail)
                        IsSliding = True
                        XanimDest = 0
                        YanimDest = -OriginalHeight
                        fTimer.Enabled = True
                End Select

        End Select
    End Sub

#End Region

#Region "Gestion Clavier"

    Private Sub ClavierToucheChanged() Handles clavier.ToucheChanged
        ReDraw("touche changed")
    End Sub

    ''' <summary>
    ''' Once the keyboard has loaded, the toolbar shows two buttons, which tb_clicked maps to cancel
    ''' (1) and accept (2).
    ''' </summary>
    Private Sub ClavierOnload() Handles clavier.Onload
        debugme("Theclavier_Loaded")
        TB.Mode = 2
        TB.SetBouton(2, langage.BTXT(4), 9)
        TB.SetBouton(1, langage.BTXT(2), 9)
        ReDraw()
    End Sub

#End Region

#Region "Gestion Texte"

    Private Sub texte_OnTimer() Handles LeTexte.OnTimer
        ReDraw()
    End Sub

#End Region

    ''' <summary>
    ''' Draws TheGPS.BMP through a fresh ecrans on BMPmain, then redraws the frame.
    ''' </summary>
    Private Sub thegps_located() Handles TheGPS.Located
        debugme("GPS redraw")
        Dim TheEcran As New ecrans(BMPmain, EcranActif, Lparam1, Lparam2)
        TheEcran.GPS(TheGPS.BMP)
        ReDraw()
        TheEcran = Nothing
    End Sub

    ''' <summary>
    ''' Relabels button 2 and stores the found code with "5", which tb_clicked's GPS button 2 uses
    ''' to open the five-day view.
    ''' </summary>
    Private Sub thegps_villefound(ByVal code As String, ByVal ville As String) Handles TheGPS.VilleFound
        debugme("GPS villefound")
        TB.SetBouton(2, langage.BTXT(8), 9)
        ReDraw()
        Lparam1 = code
        Lparam2 = "5"
    End Sub

    Private Sub TheListe_OnTimer() Handles TheListe.OnTimer
        ReDraw()
    End Sub

    ''' <summary>
    ''' The back label on button 2 appears only below the first level of the list, and button 1
    ''' always closes the list.
    ''' </summary>
    Private Sub TheListe_Loaded() Handles TheListe.OnLoaded
        debugme("TheListe_Loaded")
        TB.Mode = 2
        If TheListe.CurLevel > 1 Then
            TB.SetBouton(2, langage.BTXT(0), 9)
        Else
            TB.SetBouton(2, "", 9)
        End If
        TB.SetBouton(1, langage.BTXT(2), 9)
        ReDraw()
    End Sub

    Private Sub TheListe_Reload() Handles TheListe.Reload
        debugme("TheListe_Reload")
        ReDraw()
    End Sub

    ''' <summary>
    ''' Closes the list and slides up to EcranActif with the clicked row's values and the current
    ''' ModeTravail. The earlier rewrite of EcranActif (for example to "ville" or "metar") decides
    ''' which screen is built next.
    ''' </summary>
    Private Sub TheListe_Clicked(ByVal param1 As String, Optional ByVal param2 As String = "", Optional ByVal param3 As String = "") Handles TheListe.Clicked
        debugme("TheListe_Clicked (" & param1 & "," & param2 & ")")
        TheListe.dispose()
        TheListe = Nothing
        Mode = Modes.NORMAL
        TB.Mode = 5
        Sound.Play("click")
        IsMenuOn = False
        DirSlide = directions.Haut
        ScreenPredraw(BMPnew, EcranActif, param1, param2, param3, ModeTravail)
        IsSliding = True
        XanimDest = 0
        YanimDest = -OriginalHeight
        fTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes txt as the highlighted title straight onto the form, outside ReDraw, so it stays
    ''' visible only until the next frame.
    ''' </summary>
    Private Sub Wait(ByVal txt As String)
        Using gTitre As Graphics = Me.CreateGraphics
            dessin.DrawTitreHilight(gTitre, 0, 0, OriginalWidth, txt)
        End Using
    End Sub

End Class
