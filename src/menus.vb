' Builds the menu pages once, at construction, from config\menus.xml in the current language. Init
' fills BMP with each menu's title and, for pages 1 to 4, a drawn picture, and stores every
' entry's rectangle, target screen, parameter and mode in ZonesClick. DefineZones later hands one
' page's stored entries to Z through AddZone, so it relies on Init having run, which the
' constructor ensures.
Imports System.Drawing
Imports System.Xml

Partial Public Class menus


    ''' <summary>
    ''' NBmenus counts menu 0 plus pages 1 to 4; Init fills BMP at indexes 0 to NBmenus - 1.
    ''' </summary>
    Private NBmenus As Integer = 5

    Private Structure TitreImages
        Dim BMP As Bitmap
        Dim titre As String
    End Structure


    Private BMP(NBmenus) As TitreImages
    ''' <summary>
    ''' ZonesClick holds the ZoneClickable values of all pages together, told apart by Menu.
    ''' </summary>
    Private ZonesClick As New ArrayList()
    Private Structure ZoneClickable
        Dim Menu As Integer
        Dim zone As Rectangle
        Dim ecran As String
        Dim Param As String
        Dim SlideSens As String
        Dim Mode As String
    End Structure


    Public ReadOnly Property NBmenu As Integer
        Get
            Return NBmenus
        End Get
    End Property

    Public ReadOnly Property Bitmap(ByVal N As Integer) As Bitmap
        Get
            Return BMP(N).BMP
        End Get
    End Property

    Default Public ReadOnly Property SousTitre(ByVal N As Integer) As String
        Get
            Return BMP(N).titre
        End Get
    End Property

    Public Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Reads config\menus.xml. Ligne 0 of each menu holds its title; every other ligne is one
    ''' entry, drawn as a box with its label on pages 1 to 4 and recorded as a zone leading to its
    ''' screen. Each page is saved as generated\menuN.png, the picture ScreenPredraw shows for it.
    ''' </summary>
    Private Sub Init()
        Dim xmldoc As New XmlDocument
        ' Choose maps LangageCourant 1 to 4 onto the language element read under titre; any other
        ' value gives Nothing.
        Dim langue As String = Choose(LangageCourant, "FR", "US", "ES", "DE")
        xmldoc.Load(cheminCourant & "\config\menus.xml")
        For N As Integer = 0 To NBmenus - 1
            BMP(N).titre = GetXMLvalue(xmldoc, N, 0, "", "titre/" & langue)
            If N > 0 Then
                BMP(N).BMP = New Bitmap(OriginalWidth, OriginalHeight)
                Dim G As Graphics = Graphics.FromImage(BMP(N).BMP)
                G.Clear(CouleurFond)
                DrawTitre(G, 0, 0, OriginalWidth, BMP(N).titre)
                Dim L As Integer = 1
                While GetXMLvalue(xmldoc, N, L, "", "ecran") <> ""
                    Dim Zone As New ZoneClickable
                    Zone.Menu = N
                    ' Entries stack down the page 110 pixels apart in 100 pixel boxes: ligne 1 at
                    ' Y 50, ligne 2 at 160, ligne 3 at 270. The loop stops at the first ligne with
                    ' no ecran, so ligne numbers must run without gaps.
                    Zone.zone = New Rectangle(20, 50 + (L - 1) * 110, 440, 100)
                    Zone.ecran = GetXMLvalue(xmldoc, N, L, "", "ecran")
                    Zone.Param = GetXMLvalue(xmldoc, N, L, "", "param")
                    Zone.SlideSens = "3"
                    Zone.Mode = GetXMLvalue(xmldoc, N, L, "", "mode")
                    DrawBox("box", G, Zone.zone.X, Zone.zone.Y, Zone.zone.Width, Zone.zone.Height)
                    DrawTxt(G, Zone.zone.X, Zone.zone.Y, GetXMLvalue(xmldoc, N, L, "", "titre/" & langue), Color.White, 12, FontStyle.Bold, StringAlignment.Center, Zone.zone.Width, Zone.zone.Height)
                    ZonesClick.Add(Zone)
                    L += 1
                End While
                G.Dispose()
                BMP(N).BMP.Save((cheminCourant & "\generated\menu" & N & ".png").Replace("\"c, IO.Path.DirectorySeparatorChar), Imaging.ImageFormat.Png)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds an XPath from the menu and ligne numbers and returns the element text with commas
    ''' turned into points. A missing element makes InnerText fail on Nothing, which the Catch turns
    ''' into an empty string, the end signal Init relies on.
    ''' </summary>
    Private Function GetXMLvalue(ByVal xmldoc As XmlDocument, ByVal MENU As String, ByVal LIG As String, ByVal COL As String, ByVal champ As String)
        Dim Valeur As String
        Try
            Valeur = xmldoc.SelectSingleNode("/root/menu[@numero=" & MENU & "]/ligne[@numero=" & LIG & "]/" & champ).InnerText
            Valeur = Replace(Valeur, ",", ".")

        Catch ex As Exception
            Valeur = ""
        End Try

        Return Valeur
    End Function

    ''' <summary>
    ''' Registers only the entries of page NumMenu, after emptying Z, each with an empty label, the
    ''' Haut direction and the mode read in Init.
    ''' </summary>
    Public Sub DefineZones(ByVal NumMenu As Integer)

        Z.Clear()
        Dim Zone As ZoneClickable
        For Each Zone In ZonesClick
            If Zone.Menu = NumMenu Then
                Z.AddZone(Zone.zone, Zone.ecran, Zone.Param, "", directions.Haut, Zone.Mode, "")
            End If
        Next

    End Sub
End Class
