' Renders each screen of the program into one bitmap given to the constructor, along with a screen
' name and two string parameters that each screen reads in its own way. Every drawing method opens
' a Graphics on that bitmap, clears it to CouleurFond, draws a title and its content, then
' disposes the Graphics. The content comes mostly from XML files under cheminCourant. Most data
' screens then call SaveMe, which writes the bitmap to a PNG named from the screen name and both
' parameters. Accueil first unpacks a one-line favourites cache into one XML file per city, and
' ville records each city it shows in a history file. The private helpers at the end are shared by
' the data screens: they read XML values with empty-string fallbacks, turn wind and temperature
' strings into colours, and pick wind-arrow tiles from the vent skin.
Imports System.Drawing.Imaging
Imports System.Xml
Imports System.Drawing
Public Class ecrans
  ''' <summary>
  ''' Target of every drawing method here; airhitparade draws into the bitmap it is given, which its
  ''' three wrappers pass as this one. SaveMe writes this same bitmap, so a PNG holds whatever was
  ''' last drawn into it.
  ''' </summary>
  Dim BMP As Bitmap
  ''' <summary>
  ''' Screen name; used only as the first part of the PNG file name in SaveMe and in the noscreen
  ''' diagnostic line.
  ''' </summary>
  Dim lecran As String
  ''' <summary>
  ''' First screen parameter, always read as a string: the city code in ville, the region number in
  ''' airregion, the day suffix in meteofrance and meteofrancetemp, the port number in marees, the
  ''' language choice in langage and the slot number in AccueilPerso.
  ''' </summary>
  Dim Lparam1 As String
  ''' <summary>
  ''' Second screen parameter: the duration (5, 12 or 24) in ville and the step word in langage and
  ''' AccueilPerso. Those two compare it to fixed words, so any other value falls through their
  ''' checks and only the base layout is drawn.
  ''' </summary>
  Dim Lparam2 As String
  ''' <summary>
  ''' Only stores the arguments; nothing is drawn until one screen method is called. Both parameters
  ''' default to empty, which langage and AccueilPerso treat as their first state.
  ''' </summary>
  Public Sub New(ByVal BitmapCible As Bitmap, ByVal _Ecran As String, Optional ByVal _Param1 As String = "", Optional ByVal _Param2 As String = "")
    BMP = BitmapCible
    lecran = _Ecran
    Lparam1 = _Param1
    Lparam2 = _Param2
  End Sub
  ''' <summary>
  ''' Clears the bitmap and draws only the title strip across OriginalWidth; unlike the data screens
  ''' it does not call SaveMe, so no PNG is written.
  ''' </summary>
  Public Sub DrawClavier(Optional ByVal titre As String = "Liste de choix")
    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    DrawTitre(G, 0, 0, OriginalWidth, titre)
    G.Dispose()
  End Sub
  ''' <summary>
  ''' Draws the title and a 'liste' box from y 35 down. Its height works out to ScreenHeight −
  ''' Form1.TB.Height − 45 (−65 − 30 + 50), so for ScreenHeight 640 and a height of 40 the box is
  ''' 555 pixels tall. Nothing is saved.
  ''' </summary>
  Public Sub DrawListe(Optional ByVal titre As String = "Liste de choix")
    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    DrawTitre(G, 0, 0, OriginalWidth, titre)
    pocketwindV4.dessin.DrawBox("liste", G, 0, 35, OriginalWidth, ScreenHeight - 65 - Form1.TB.Height - 30 + 50)
    G.Dispose()
  End Sub
  ''' <summary>
  ''' Same title-only layout as DrawClavier, with a different default title; nothing is saved.
  ''' </summary>
  Public Sub DrawZoom(Optional ByVal titre As String = "Loading...")
    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    DrawTitre(G, 0, 0, OriginalWidth, titre)
    G.Dispose()
  End Sub
  ''' <summary>
  ''' Title-only layout again; nothing is saved.
  ''' </summary>
  Public Sub DrawTexte(Optional ByVal titre As String = "Loading...")
    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    DrawTitre(G, 0, 0, OriginalWidth, titre)
    G.Dispose()
  End Sub
  ''' <summary>
  ''' Home screen. It shows the favourite slots as 230 × 140 boxes two per row, or as one 470-wide
  ''' box when the row partner is empty. First it rebuilds one XML file per city from the first line
  ''' of xml\favoris.xml. Then it reads config\favoris.xml to find which slots hold a code, and
  ''' loads each slot's xml\&lt;code&gt;.xml to draw it.
  ''' </summary>
  Public Sub Accueil()
    Dim Thermometre As Bitmap = Skin.getskin("thermometre")
    Dim vent As Bitmap
    Dim Image100 As Bitmap
    Image100 = Skin.getskin("ico100")
    vent = Skin.getskin("vent")
    Dim Xcentre, Ycentre, Noposition As Integer
    Dim LigneIcone As Integer
    Dim VitesseVent, pression As String
    Dim rect As Rectangle
    Dim arrayjours() As String
    Dim PleineLargeur As Boolean
    ' load returns a Boolean that decides each branch below; getxml is read only after a True
    ' result.
    Dim xml As New xmlfile
    ' Indexed directly by each favori's numero attribute, so numeros must lie within 0 to 8. When
    ' drawing, an odd slot checks the next index and an even slot the previous one.
    Dim Occupe(8) As Boolean
    ' Stays True only if every favori has an empty code; then the help text is drawn instead of
    ' boxes.
    Dim AucunFavori As Boolean = True
    Dim SecteurVent As String
    Dim G As Graphics = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    ' The title is the localised weekday, the day of the month and the localised month of the
    ' current date.
    DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.JourSemaine(Now) + " " + DatePart(DateInterval.Day, Now).ToString + " " + pocketwindV4.langage.MoisAnnee(Now))
    Dim XMLf1 As New XmlDocument

    'difficile d'inserer un cdata, on va donc passer par une astuce
    'On va Nuzzer le fichier xml, pour ne conserver que les noeuds que l'on recherche, puis on va écrire ces noeuds dans un XmlTextwriter
    'pour obtenir le fichier XML qu'on cherche.
    'Est-ce vraiment la meilleur solution ?

    Dim Xmld2 As XmlDocument
    Dim Xmld As New XmlDocument
    Dim currentfile As String = ""
    ' Everything below depends on config\favoris.xml loading. When it does not, only the red error
    ' line is drawn, yet the bitmap is still saved at the end.
    If xml.load("\config\favoris.xml") Then

      Try

        ' The cache file sits in the xml folder, not config, and only its first line is read. A
        ' missing or unreadable file leaves currentfile empty, so no per-city file is rebuilt and
        ' those already on disk are used as they are.
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(cheminCourant & "\xml\" & "favoris.xml")
        currentfile = sr.ReadLine
        sr.Close()

      Catch ex As Exception

        currentfile = ""

      End Try
      If Not currentfile = "" Then
        ' The line is a run of records, each followed by '@'. The loop stops at Length − 2, so
        ' whatever follows the final '@' is not taken as a record; for 'A@B@' Split gives three
        ' pieces and records 0 and 1 are built.
        Dim arrayCodes() As String = currentfile.Split("@")
        For NombreCode As Integer = 0 To arrayCodes.Length - 2
          Xmld2 = New XmlDocument
          Xmld2.LoadXml("<root></root>")
          Dim racine As XmlNode = Xmld2.DocumentElement

          ' Each record splits on '{' into pieces. Piece 0 is the code used as the output file
          ' name and piece 1 holds the current conditions. Pieces 2 to 6 are five day forecasts
          ' and pieces 7 onward are hourly entries. Fields inside a piece are split on '/' and
          ' taken strictly by position, so a piece with too few fields throws IndexOutOfRange.
          Dim Pieces() As String = arrayCodes(NombreCode).Split("{")
          arrayjours = Pieces(1).Split("/")


          ' noeud now
          Dim noeud_parent As XmlElement = Xmld2.CreateElement("now")
          ' The now element gets fifteen children in fixed order from fields 0 to 14: C, H, T, F,
          ' W, U, UV, V, S, R, P, E, I, K, IM. The drawing code below and in ville reads them back
          ' by these names.
          racine.AppendChild(noeud_parent)

          Dim noeud_enfant As XmlElement = Xmld2.CreateElement("C")
          ' InnerXml, not InnerText, so each field is parsed as markup; this is how CDATA sections
          ' or entities in the packed line reach the saved file. A field with an unbalanced '<' or
          ' '&' makes this assignment throw.
          noeud_enfant.InnerXml = arrayjours(0)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("H")
          noeud_enfant.InnerXml = arrayjours(1)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("T")
          noeud_enfant.InnerXml = arrayjours(2)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("F")
          noeud_enfant.InnerXml = arrayjours(3)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("W")
          noeud_enfant.InnerXml = arrayjours(4)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("U")
          noeud_enfant.InnerXml = arrayjours(5)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("UV")
          noeud_enfant.InnerXml = arrayjours(6)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("V")
          noeud_enfant.InnerXml = arrayjours(7)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("S")
          noeud_enfant.InnerXml = arrayjours(8)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("R")
          noeud_enfant.InnerXml = arrayjours(9)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("P")
          noeud_enfant.InnerXml = arrayjours(10)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("E")
          noeud_enfant.InnerXml = arrayjours(11)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("I")
          noeud_enfant.InnerXml = arrayjours(12)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("K")
          noeud_enfant.InnerXml = arrayjours(13)
          noeud_parent.AppendChild(noeud_enfant)

          noeud_enfant = Xmld2.CreateElement("IM")
          noeud_enfant.InnerXml = arrayjours(14)
          noeud_parent.AppendChild(noeud_enfant)

          ' Pieces 2 to 6 become jours elements numbered 0 to 4, each from seventeen fields. The
          ' first five are day, hi, low, sunr and suns. The next six go into a jour child (I, P,
          ' U, V, S, R) and the last six into a nuit child with the same names.
          For index As Integer = 2 To 6
            arrayjours = Pieces(index).Split("/")


            noeud_parent = Xmld2.CreateElement("jours")
            noeud_parent.SetAttribute("numero", index - 2)
            racine.AppendChild(noeud_parent)
            noeud_enfant = Xmld2.CreateElement("day")
            noeud_enfant.InnerXml = arrayjours(0)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("hi")
            noeud_enfant.InnerXml = arrayjours(1)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("low")
            noeud_enfant.InnerXml = arrayjours(2)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("sunr")
            noeud_enfant.InnerXml = arrayjours(3)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("suns")
            noeud_enfant.InnerXml = arrayjours(4)
            noeud_parent.AppendChild(noeud_enfant)

            Dim jour_parent As XmlElement = Xmld2.CreateElement("jour")
            noeud_parent.AppendChild(jour_parent)
            noeud_enfant = Xmld2.CreateElement("I")
            noeud_enfant.InnerXml = arrayjours(5)
            jour_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("P")
            noeud_enfant.InnerXml = arrayjours(6)
            jour_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("U")
            noeud_enfant.InnerXml = arrayjours(7)
            jour_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("V")
            noeud_enfant.InnerXml = arrayjours(8)
            jour_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("S")
            noeud_enfant.InnerXml = arrayjours(9)
            jour_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("R")
            noeud_enfant.InnerXml = arrayjours(10)
            jour_parent.AppendChild(noeud_enfant)

            Dim nuit_parent As XmlElement = Xmld2.CreateElement("nuit")
            noeud_parent.AppendChild(nuit_parent)
            noeud_enfant = Xmld2.CreateElement("I")
            noeud_enfant.InnerXml = arrayjours(11)
            nuit_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("P")
            noeud_enfant.InnerXml = arrayjours(12)
            nuit_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("U")
            noeud_enfant.InnerXml = arrayjours(13)
            nuit_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("V")
            noeud_enfant.InnerXml = arrayjours(14)
            nuit_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("S")
            noeud_enfant.InnerXml = arrayjours(15)
            nuit_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("R")
            noeud_enfant.InnerXml = arrayjours(16)
            nuit_parent.AppendChild(noeud_enfant)

          Next
          ' Each remaining piece becomes a heure element numbered from 1 (piece 7 gives numero 1),
          ' with ten fields. Field 6 is stored under a second H; the '/root/heure[@numero=j]/H'
          ' queries used for drawing return the first H, which holds field 0.
          For index As Integer = 7 To Pieces.Length - 1
            arrayjours = Pieces(index).Split("/")
            noeud_parent = Xmld2.CreateElement("heure")
            noeud_parent.SetAttribute("numero", index - 6)
            racine.AppendChild(noeud_parent)

            noeud_enfant = Xmld2.CreateElement("H")
            noeud_enfant.InnerXml = arrayjours(0)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("J")
            noeud_enfant.InnerXml = arrayjours(1)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("T")
            noeud_enfant.InnerXml = arrayjours(2)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("F")
            noeud_enfant.InnerXml = arrayjours(3)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("I")
            noeud_enfant.InnerXml = arrayjours(4)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("P")
            noeud_enfant.InnerXml = arrayjours(5)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("H")
            noeud_enfant.InnerXml = arrayjours(6)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("V")
            noeud_enfant.InnerXml = arrayjours(7)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("R")
            noeud_enfant.InnerXml = arrayjours(8)
            noeud_parent.AppendChild(noeud_enfant)

            noeud_enfant = Xmld2.CreateElement("S")
            noeud_enfant.InnerXml = arrayjours(9)
            noeud_parent.AppendChild(noeud_enfant)
          Next

          ' Each record overwrites xml\<code>.xml, the file that the drawing loop below and the
          ' ville screen load for that code.
          Xmld2.Save(cheminCourant & "\xml\" & Pieces(0) & ".xml")
        Next

      End If
      ' From here the slot list comes from config\favoris.xml; each favori's numero and code
      ' attributes are read directly.
      XMLf1 = xml.getxml
      Dim nodeListfavori As XmlNodeList
      nodeListfavori = XMLf1.DocumentElement.GetElementsByTagName("favori")

      Dim valeur As String

      Dim noeud As XmlNode
      ' Every slot is marked in Occupe before any box is drawn, because each box checks whether
      ' its row neighbour is occupied. Any non-empty code also turns off the help text.
      For Each noeud In nodeListfavori
        Noposition = CType(noeud.Attributes("numero").Value, Integer)
        Occupe(Noposition) = Not (noeud.Attributes("code").Value = "")
        If Not noeud.Attributes("code").Value = "" Then AucunFavori = False
      Next
      'Apres la gestion des sauts de ligne car C. impossible d'envoyer accueilperso de manière brute
      If Not AucunFavori Then
        'gestion des sauts de ligne
        For Each noeud In nodeListfavori
          Noposition = CType(noeud.Attributes("numero").Value, Integer)
          'Lecture
          If noeud.Attributes("code").Value <> "" Then
            ' A slot whose city file fails to load is skipped and its area stays blank. Its Occupe
            ' mark still keeps its row partner from going full width.
            If xml.load("\xml\" & noeud.Attributes("code").Value & ".xml") Then
              ' 1ere position de ligne avec le deplacement
              If Noposition / 2 = Int(Noposition / 2) Then
                ' An even slot (Noposition / 2 equal to its integer part) checks the slot before
                ' it, an odd one the slot after it. Example: slot 4 checks Occupe(3) and slot 3
                ' checks Occupe(4); if the partner is empty, the box spans the whole row.
                PleineLargeur = Not Occupe(Noposition - 1)
              Else
                PleineLargeur = Not Occupe(Noposition + 1)

              End If

              Xmld = xml.getxml
              ' Grid placement from the 1-based slot: row = Int((n − 1) / 2) + 1 and column = n −
              ' (row − 1) × 2. Then x = (column − 1) × 240 + 5 and y = (row − 1) × 145 + 35.
              ' Example: slot 4 gives row 2, column 2, x 245, y 180.
              Ycentre = CType(Int((Noposition - 1) / 2) + 1, Integer)

              Xcentre = Noposition - (Ycentre - 1) * 2
              Xcentre = (Xcentre - 1) * 240 + 5
              Ycentre = (Ycentre - 1) * 145 + 35
              If PleineLargeur Then
                DrawBox("box", G, 5, Ycentre, 470, 140)
                ' A full-width box always starts at the left edge, so an even slot whose odd
                ' partner is empty is drawn from x 5 as well.
                Xcentre = 5
              Else
                DrawBox("box", G, Xcentre, Ycentre, 230, 140)
              End If
              ' All offsets below are relative to this y, raised 7 pixels above the box top.
              Ycentre = Ycentre - 7


              'ville
              valeur = VGetXMLvalue(Xmld, "/root/now/C")


              DrawTxt(G, Xcentre + 15, Ycentre - 1, valeur, Color.White, 5, FontStyle.Bold, StringAlignment.Near, 240, 30,, False, False)


              'icone
              valeur = VGetXMLvalue(Xmld, "/root/now/I")
              If valeur <> "" And IsNumeric(valeur) Then

                ' Icons are 100 × 100 tiles in rows of ten on the ico100 sheet: row = Int((code −
                ' 1) / 10) + 1 and column = code − (row − 1) × 10. Example: code 23 gives row 3,
                ' column 3, source origin (200, 200). Noposition is reused here as the column and
                ' again for the thermometer tile below.
                LigneIcone = Int((CType(valeur, Double) - 1) / 10) + 1
                Noposition = CInt(valeur - (LigneIcone - 1) * 10)
                rect = New Rectangle(Xcentre + 120 - 50, Ycentre + 30, 100, 100)
                G.DrawImage(Image100, rect, (Noposition - 1) * 100, (LigneIcone - 1) * 100, 100, 100, GraphicsUnit.Pixel, attr)

              End If

              'Thermometre & temp
              'graduations du thermo
              valeur = VGetXMLvalue(Xmld, "/root/now/T")
              Dim T As Integer
              ' The thermometer level comes from F when present, else from T if it is numeric,
              ' else 0. The Integer assignment converts the string.
              If VGetXMLvalue(Xmld, "/root/now/F") <> "" Then
                T = VGetXMLvalue(Xmld, "/root/now/F")
              Else
                If IsNumeric(valeur) Then
                  T = valeur
                Else
                  T = 0
                End If
              End If
              ' Seven thermometer tiles 16 pixels wide, one per 10-degree band with open ends: T ≤
              ' −20 gives tile 0 and T > 30 gives tile 6. Example: T = 15 falls in ≤ 20, tile 4,
              ' source x 64.
              Select Case T

                Case Is <= -20
                   Noposition = 0

                Case Is <= -10
                   Noposition = 1

                Case Is <= 0
                   Noposition = 2

                Case Is <= 10
                   Noposition = 3

                Case Is <= 20
                   Noposition = 4

                Case Is <= 30
                   Noposition = 5

                Case Else
                   Noposition = 6

              End Select
              G.DrawImage(Thermometre, Xcentre + 10, Ycentre + 33, New Rectangle(Noposition * 16, 0, 16, Thermometre.Height), GraphicsUnit.Pixel)

              'température
              If valeur <> VGetXMLvalue(Xmld, "/root/now/F") Then
                ' When T differs from F both are drawn, T small at +88 and F large at +28; when
                ' they are equal, only T is drawn large. CouleurTemp returns no colour for empty
                ' or non-numeric text, which skips that DrawTxt and its CInt; an empty T with F
                ' '5' therefore shows only F.
                If CouleurTemp(valeur) <> Nothing Then DrawTxt(G, Xcentre + 25, Ycentre + 88, GetTemperature(CInt(valeur), True), CouleurTemp(valeur), 7, FontStyle.Regular, StringAlignment.Near, 120)
                valeur = VGetXMLvalue(Xmld, "/root/now/F")
                If CouleurTemp(valeur) <> Nothing Then DrawTxt(G, Xcentre + 25, Ycentre + 28, GetTemperature(CInt(valeur), True), CouleurTemp(valeur), 9, FontStyle.Regular, StringAlignment.Near, 120)
              Else
                If CouleurTemp(valeur) <> Nothing Then DrawTxt(G, Xcentre + 25, Ycentre + 28, GetTemperature(CInt(valeur), True), CouleurTemp(valeur), 9, FontStyle.Regular, StringAlignment.Near, 120)
              End If

              'pression
              pression = ""
              pression = VGetXMLvalue(Xmld, "/root/now/E")
              ' Only the three trend words become arrows. Any other E text, including empty, is
              ' appended after ' Hpa' as it is.
              Select Case pression
                Case "steady"
                  pression = "→"
                Case "rising"
                  pression = "↑"
                Case "falling"
                  pression = "↓"
              End Select
              'Attention, il y a eu une modif ici...
              valeur = VGetXMLvalue(Xmld, "/root/now/P")
              DrawTxt(G, Xcentre + 10, Ycentre + 120, valeur & " Hpa" & pression, Color.DarkGray, 6, FontStyle.Regular, StringAlignment.Near, 120)

              'vent
              'si valeur = 0 ==>
              '         afficher CALM
              'valeur<>0, afficher icone+valeur+
              VitesseVent = VGetXMLvalue(Xmld, "/root/now/V")
              ' CouleurVent returns no colour for an empty or non-numeric speed, which skips the
              ' whole wind block. A speed of exactly '0' shows localised text 27 instead of a
              ' value and an arrow.
              If CouleurVent(VitesseVent) <> Nothing Then
                If VitesseVent = "0" Then
                  DrawTxt(G, Xcentre + 105, Ycentre + 28, pocketwindV4.langage.txt(27), Color.DarkGray, 8, FontStyle.Bold, StringAlignment.Far, 120)
                Else
                  DrawTxt(G, Xcentre + 105, Ycentre + 28, GetVent(CInt(VitesseVent), True), CouleurVent(VitesseVent), 10, FontStyle.Bold, StringAlignment.Far, 120, 0, False, True)
                  'icone vent
                  valeur = VGetXMLvalue(Xmld, "/root/now/R")
                  ' The red second wind value from R is drawn only when R is present and not '0'.
                  If valeur <> "" And valeur <> "0" Then DrawTxt(G, Xcentre + 105, Ycentre + 55, GetVent(CInt(valeur), True), Color.Red, 8, FontStyle.Bold, StringAlignment.Far, 120, 0, False, True)
                  SecteurVent = VGetXMLvalue(Xmld, "/root/now/S")
                  If SecteurVent <> "" Then
                    ' The arrow tile chosen by GetRectangleVent is drawn 60 × 60, centred on
                    ' (Xcentre + 120, Ycentre + 90).
                    rect = GetRectangleVent(SecteurVent, VitesseVent)
                    Dim rect2 As New Rectangle(Xcentre + 120 - 30, Ycentre + 90 - 30, 60, 60)
                    G.DrawImage(vent, rect2, rect.Left, rect.Top, rect.Width, rect.Height, GraphicsUnit.Pixel, attr)
                  End If

                End If
              End If

              valeur = VGetXMLvalue(Xmld, "/root/now/H")
              ' H is right-aligned in a 210-wide area on the same line as the pressure, which is
              ' left-aligned.
              DrawTxt(G, Xcentre + 10, Ycentre + 120, valeur, Color.DarkGray, 6, FontStyle.Regular, StringAlignment.Far, 210)
              'heures du jour si sur la meme ligne
              If PleineLargeur Then
                ' The hourly strip uses the right half of a full-width box. Column j is centred at
                ' 250 + (j − 0.5) × 44, so centres run 272, 316, 360, 404 and 448, and each cell
                ' starts 22 pixels left of its centre.
                Dim largeurtexte As Integer = 44
                Dim TXTy As Integer = Ycentre + 25

                For j As Integer = 1 To 5
                  Dim tx As Integer = CInt(250 + ((j - 1) + 0.5) * largeurtexte)
                  If VGetXMLvalue(Xmld, "/root/heure[@numero=" & j & "]/H") <> "" Then
                    valeur = VGetXMLvalue(Xmld, "/root/heure[@numero=" & j & "]/H")
                    DrawTxt(G, CInt(tx - largeurtexte / 2), TXTy, valeur & "h", Color.White, 5,,, largeurtexte)

                    valeur = VGetXMLvalue(Xmld, "/root/heure[@numero=" & j & "]/I")

                    LigneIcone = Int((CType(valeur, Double) - 1) / 10) + 1
                    Noposition = CInt(valeur - (LigneIcone - 1) * 10)
                    rect = New Rectangle(CInt(tx - largeurtexte / 2), TXTy + 15, largeurtexte, largeurtexte)
                    G.DrawImage(Image100, rect, (Noposition - 1) * 100, (LigneIcone - 1) * 100, 100, 100, GraphicsUnit.Pixel, attr)

                    valeur = VGetXMLvalue(Xmld, "/root/heure[@numero=" & j & "]/T")

                    If CouleurTemp(valeur) <> Nothing Then DrawTxt(G, CInt(tx - largeurtexte / 2), TXTy + largeurtexte + 15, GetTemperature(CInt(valeur), True), CouleurTemp(valeur), 5,,, largeurtexte)
                    VitesseVent = VGetXMLvalue(Xmld, "/root/heure[@numero=" & j & "]/V")
                    SecteurVent = VGetXMLvalue(Xmld, "/root/heure[@numero=" & j & "]/S")

                    Dim rectsrc As Rectangle = GetRectangleVent(SecteurVent, VitesseVent)
                    ' The wind arrow is inset 5 pixels on every side, 34 × 34, over the 44 × 44
                    ' weather icon.
                    rect = New Rectangle(CInt(tx - largeurtexte / 2 + 5), TXTy + 15 + 5, largeurtexte - 10, largeurtexte - 10)
                    G.DrawImage(vent, rect, rectsrc.Left, rectsrc.Top, rectsrc.Width, rectsrc.Height, GraphicsUnit.Pixel, attr)

                    If CouleurVent(VitesseVent) <> Nothing Then
                      DrawTxt(G, CInt(tx - largeurtexte / 2), TXTy + largeurtexte + 35, GetVent(CInt(VitesseVent), True), CouleurVent(VitesseVent), 4,,, largeurtexte)
                    End If

                    valeur = VGetXMLvalue(Xmld, "/root/heure[@numero=" & j & "]/R")
                    If valeur <> "0" And CouleurVent(valeur) <> Nothing Then
                      DrawTxt(G, CInt(tx - largeurtexte / 2), TXTy + largeurtexte + 50, GetVent(CInt(valeur), True), CouleurVent(valeur), 4,,, largeurtexte)
                    End If

                    valeur = VGetXMLvalue(Xmld, "/root/heure[@numero=" & j & "]/P")
                    ' Precipitation bar: a dark red 40-pixel track with a red fill of P / 100 × 40
                    ' pixels; P = 50 gives 20 pixels.
                    G.FillRectangle(New SolidBrush(Color.DarkRed), CInt(tx - largeurtexte / 2 + 2), TXTy + largeurtexte + 65, largeurtexte - 4, 4)

                    G.FillRectangle(New SolidBrush(Color.Red), CInt(tx - largeurtexte / 2 + 2), TXTy + largeurtexte + 65, CInt((CType(valeur, Double) / 100) * (largeurtexte - 4)), 4)

                  End If

                Next

              End If

            End If

          End If


        Next
      Else

        ' No favourite holds a code, so localised help texts 16 to 20 are drawn instead, the first
        ' as an orange heading.
        DrawTxt(G, 0, 80, pocketwindV4.langage.txt(16), Color.Orange, 9, FontStyle.Bold)
        DrawTxt(G, 0, 110, pocketwindV4.langage.txt(17), Color.White, 7)
        DrawTxt(G, 0, 130, pocketwindV4.langage.txt(18), Color.White, 7)
        DrawTxt(G, 0, 150, pocketwindV4.langage.txt(19), Color.White, 7)
        DrawTxt(G, 0, 170, pocketwindV4.langage.txt(20), Color.White, 7)
      End If
    Else

      DrawTxt(G, 0, 80, "CONFIG.XML ERROR", Color.Red, 8, FontStyle.Bold)
    End If
    ' The skin bitmaps are disposed after the Graphics, and SaveMe runs on every path, including
    ' the configuration error one.
    G.Dispose()

    Thermometre.Dispose()
    Image100.Dispose()
    vent.Dispose()
    SaveMe()
  End Sub
  ''' <summary>
  ''' Draws the 'france' skin centred horizontally at y 60, the localised title 22, and then calls
  ''' Z.DrawZones with this Graphics and white before saving.
  ''' </summary>
  Public Sub bulletins()
    Dim G As Graphics

    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    Dim imfr As Bitmap = Skin.getskin("france")
    Dim imw As Integer = imfr.Width
    Dim imh As Integer = imfr.Height
    ' The Double quotient is rounded on Integer assignment; for example, a 300-wide map on a 480
    ' OriginalWidth starts at x 90.
    Dim imx As Integer = (OriginalWidth - imw) / 2
    Dim imy As Integer = 60
    Dim r2 As New Rectangle(imx, imy, imw, imh)

    G.DrawImage(imfr, r2, 0, 0, imw, imh, GraphicsUnit.Pixel, pocketwindV4.attr)

    DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(22))
    Z.DrawZones(G, Color.White)
    G.Dispose()
    imfr.Dispose()

    SaveMe()
  End Sub
  ''' <summary>
  ''' Draws the given image at (10, 100) over the cleared background, with no title and no SaveMe.
  ''' ImageGPS is not disposed here.
  ''' </summary>
  Public Sub GPS(ByVal ImageGPS As Bitmap)
    Dim G As Graphics

    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    G.DrawImage(ImageGPS, 10, 100)
    G.Dispose()
  End Sub
  ''' <summary>
  ''' Language picker in three steps driven by the parameters. Both empty shows four flags; Lparam2
  ''' 'choisir' shows the chosen flag between two other tiles; 'confirmer' applies the choice. The
  ''' 'country' skin is read as a strip of six equal tiles. Nothing is saved.
  ''' </summary>
  Public Sub langage()
    Dim rectsrc, rect As Rectangle
    Dim G As Graphics

    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    Dim imsplash As New Bitmap(My.Resources.splash)
    G.DrawImage(imsplash, 0, 0)

    Dim pays As New Bitmap(pocketwindV4.Skin.getskin("country"))

    If Lparam2 = "" And Lparam1 = "" Then
      ' The source covers the first four sixths of the strip, drawn at y 200. The four zones below
      ' are fixed at 120 wide and get 'langage', the numbers 1 to 4 and 'choisir'.
      rectsrc = New Rectangle(0, 0, pays.Width / 6 * 4, pays.Height)
      rect = New Rectangle(0, 200, pays.Width / 6 * 4, pays.Height)
      G.DrawImage(pays, rect, rectsrc, GraphicsUnit.Pixel)
      Z.AddZone(New Rectangle(0, 200, 120, 120), "langage", "1", "choisir", directions.None, "E", "")
      Z.AddZone(New Rectangle(120, 200, 120, 120), "langage", "2", "choisir", directions.None, "E", "")
      Z.AddZone(New Rectangle(240, 200, 120, 120), "langage", "3", "choisir", directions.None, "E", "")
      Z.AddZone(New Rectangle(360, 200, 120, 120), "langage", "4", "choisir", directions.None, "E", "")
    Else

      If Lparam2 = "choisir" Then
        ' Tile Lparam1 − 1 is drawn centred. Example: a 720-wide strip has 120-wide tiles, so
        ' choice 3 reads from x 240 and, on a 480 OriginalWidth, is drawn at x 180.
        rectsrc = New Rectangle(CType((CInt(Lparam1) - 1) * pays.Width / 6, Integer), 0, pays.Width / 6, pays.Height)
        rect = New Rectangle(CType((OriginalWidth - pays.Width / 6) / 2, Integer), 200, pays.Width / 6, pays.Height)
        G.DrawImage(pays, rect, rectsrc, GraphicsUnit.Pixel)

        ' Tile 5 goes right of the chosen flag, and its zone carries the choice with 'confirmer'.
        ' Tile 6 goes left, with a zone whose parameters are empty, the same state as the first
        ' step.
        rectsrc = New Rectangle(CType(4 * pays.Width / 6, Integer), 0, pays.Width / 6, pays.Height)
        rect = New Rectangle(CType((OriginalWidth - pays.Width / 6) / 2 + pays.Width / 6, Integer), 200, pays.Width / 6, pays.Height)
        G.DrawImage(pays, rect, rectsrc, GraphicsUnit.Pixel)
        Z.AddZone(rect, "langage", Lparam1, "confirmer", directions.None, "E", "") 'vert par courir
        rectsrc = New Rectangle(CType(5 * pays.Width / 6, Integer), 0, pays.Width / 6, pays.Height)
        rect = New Rectangle(CType((OriginalWidth - pays.Width / 6) / 2 - pays.Width / 6, Integer), 200, pays.Width / 6, pays.Height)
        G.DrawImage(pays, rect, rectsrc, GraphicsUnit.Pixel)
        Z.AddZone(rect, "langage", "", "", directions.None, "E", "")

      End If
      If Lparam2 = "confirmer" Then

        ' Stores the chosen language number, then sets Form1.fTimer to a 1002 ms interval and
        ' enables it.
        LangageCourant = CType(Lparam1, Integer)
        Form1.fTimer.Interval = 1002
        Form1.fTimer.Enabled = True

      End If

    End If

    G.Dispose()

    pays.Dispose()
    imsplash.Dispose()
  End Sub
  ''' <summary>
  ''' Favourites editor. It lays out every configured slot as a 230 × 140 box, two per row. A filled
  ''' slot's zone gets its numero with 'confirmer', an empty one's its 1-based index with 'ajouter'.
  ''' With Lparam2 'confirmer' it asks for confirmation; with 'supprimer' it first clears the slot
  ''' numbered Lparam1, both in the configuration and in the loaded document.
  ''' </summary>
  Public Sub AccueilPerso()
    debugme("accueilperso " & Lparam1 & "/" & Lparam2)
    Dim Xmlf2 As New XmlDocument
    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(47))

    Try
      ' Reads config\favoris.xml directly rather than through xmlfile. On failure a message box is
      ' shown and the sub returns with only the title drawn and nothing saved.
      Xmlf2.Load(cheminCourant & "\config\favoris.xml")

    Catch ex As Exception
      MsgBox("Le fichier favoris.xml est introuvable dans le répertoire config. Pocketwind ne pas fonctionner ainsi. Il faut le re-télécharger. Pocketwind va maintenant se fermer.", MsgBoxStyle.Critical, "Fichier manquant")
      G.Dispose()
      Exit Sub

    End Try
    Dim nodeListfavori As XmlNodeList = Xmlf2.DocumentElement.GetElementsByTagName("favori")
    Dim noeud As XmlNode
    ' Configuration.favoris sets the slot count. Indexing past the last favori gives Nothing, and
    ' the Try turns that, or a missing code attribute, into an empty code.
    For i As Integer = 0 To Configuration.favoris - 1
      noeud = nodeListfavori(i)
      Dim reqcode As String
      Try

        reqcode = noeud.Attributes("code").Value

      Catch ex As Exception
        reqcode = ""

      End Try
      If reqcode <> "" Then
        ' Deletion runs only when the requested numero matches a slot that still holds a code.
        ' Clearing the attribute in memory makes the drawing loop show that slot as empty without
        ' reloading the file. Resetting both parameters keeps the confirmation step at the end
        ' from running.
        If Lparam1 = noeud.Attributes("numero").Value And Lparam2 = "supprimer" Then
          Dim cfg As New config
          cfg.UpdateFavori(Lparam1, "", "")
          noeud.Attributes("code").Value = ""
          Lparam2 = ""
          Lparam1 = ""
          Exit For
        End If
      End If

    Next
    For i As Integer = 0 To Configuration.favoris - 1

      ' Grid from the 0-based index: row = Int(i / 2) + 1 and column = i + 1 − (row − 1) × 2. Then
      ' x = (column − 1) × 240 and y = (row − 1) × 150 + 35. Example: i = 3 gives row 2, column 2,
      ' x 240, y 185.
      Dim py As Integer = CType(Int((i - 0) / 2) + 1, Integer)
      Dim px As Integer = i + 1 - (py - 1) * 2
      px = (px - 1) * 240
      py = (py - 1) * 150 + 35

      DrawBox("box", G, px, py + 5, 230, 140)

      Dim reqcode As String

      noeud = nodeListfavori(i)
      Try

        reqcode = noeud.Attributes("code").Value

      Catch ex As Exception
        reqcode = ""

      End Try
      If reqcode <> "" Then

        ' A filled slot's zone carries the favori's numero attribute, while an empty slot's zone
        ' carries i + 1. The two agree only when numero equals the 1-based position in the list.
        Z.AddZone(New Rectangle(px, py, 240, 150), "accueilperso", noeud.Attributes("numero").Value, "confirmer", directions.None, "E", "")
        DrawTxt(G, px, py - 5, noeud.Attributes("ville").Value, Color.White, 7,,, 240, 150)
        DrawTxt(G, px, py + 35, pocketwindV4.langage.BTXT(5), Color.Red, 7, FontStyle.Bold,, 240, 120)

      Else
        Z.AddZone(New Rectangle(px, py, 240, 150), "accueilperso", i + 1, "ajouter", directions.None, "E", "")
        DrawTxt(G, px, py - 10, pocketwindV4.langage.BTXT(7), Color.Green, 10, FontStyle.Bold,, 240, 150)
        DrawTxt(G, px, py + 35, pocketwindV4.langage.BTXT(6), Color.LightGreen, 7, FontStyle.Bold,, 240, 120)

      End If

    Next
    G.Dispose()
    ' If the confirmation is declined nothing more happens and the screen stays as drawn;
    ' AccueilPerso never calls SaveMe.
    If Lparam2 = "confirmer" Then
      Dim box As New BoxOuiNon(pocketwindV4.langage.BTXT(9), "ouinon")
      ' On YES the whole screen is drawn again with "supprimer", and the first loop then removes
      ' the slot. This pass's zones go first, so the new ones are the only ones left.
      If box.reponse = "YES" Then
        Lparam2 = "supprimer"
        Z.Clear()
        AccueilPerso()

      End If

    End If
  End Sub
  ''' <summary>
  ''' Title only, with the assembly version appended straight after the text with no space; nothing
  ''' is saved.
  ''' </summary>
  Public Sub satellites()
    Dim G As Graphics

    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    DrawTitre(G, 0, 0, OriginalWidth, "Photo satellite" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString)
    G.Dispose()
  End Sub
  ''' <summary>
  ''' Same title-plus-version layout as satellites; nothing is saved.
  ''' </summary>
  Public Sub webcams()
    Dim G As Graphics

    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    DrawTitre(G, 0, 0, OriginalWidth, "WEBCAMS" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString)
    G.Dispose()

  End Sub
  ''' <summary>
  ''' City forecast. It loads xml\&lt;Lparam1&gt;.xml, records the city in the history and draws the
  ''' current conditions in a grey band at the top. Below the band it draws a five-day, 24-hour or
  ''' 12-hour table chosen by Lparam2. CInt(Lparam2) runs first, so a non-numeric duration throws
  ''' before anything is drawn.
  ''' </summary>
  Public Sub ville()

    Dim i As Integer
    Dim code As String = Lparam1
    Dim rect As Rectangle
    Dim duree As Integer = CInt(Lparam2)
    Dim prevision As String
    Dim LigneIcone As Integer
    Dim SecteurVent, pression As String
    Dim Eyecandy As Bitmap = Nothing
    Dim Image100 As Bitmap
    Image100 = Skin.getskin("ico100")
    Dim SkinVent As Bitmap = Skin.getskin("vent")
    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    Dim heure As String
    Dim LigneActuelle As Integer
    Dim LigneY As Integer
    Dim couleurbarre As Color
    Dim rectvent As Rectangle
    Dim xml As New XmlDocument
    ' A load failure shows a message, releases the bitmaps opened so far and returns without
    ' saving; Eyecandy is still Nothing at this point.
    Try
      xml.Load(cheminCourant & "\xml\" & code & ".xml")
    Catch ex As Exception
      debugme("XML " & ex.Message)
      MsgBox("Le format des données XML est incorrect. Je ne peux pas dessiner l'écran.", MsgBoxStyle.Critical, "Problème XML")
      G.Dispose()
      Image100.Dispose()
      SkinVent.Dispose()
      Exit Sub
    End Try

    ' The history is updated on every display, before any of the drawing below.
    AddHistorique(code, VGetXMLvalue(xml, "/root/now/C"))
    DrawBox("gris", G, 3, 35, 474, 130)

    prevision = VGetXMLvalue(xml, "/root/now/C")
    ' Title: the city, localised text 23, the duration, then text 25 when the duration is 5 or
    ' text 24 otherwise, then an 's'.
    DrawTitre(G, 0, 0, OriginalWidth, prevision & " - " & pocketwindV4.langage.txt(23) & " " & duree.ToString & " " & CType(IIf(duree = 5, pocketwindV4.langage.txt(25), pocketwindV4.langage.txt(24)), String) & "s")

    ' Current-conditions icon, using the same 100-pixel tile formula as Accueil, drawn at (14, 45)
    ' only for a numeric code.
    prevision = VGetXMLvalue(xml, "/root/now/I")
    If IsNumeric(prevision) Then

      LigneIcone = Int((CType(prevision, Double) - 1) / 10) + 1
      i = CInt(prevision - (LigneIcone - 1) * 10)

      rect = New Rectangle(14, 45, 100, 100)
      G.DrawImage(Image100, rect, (i - 1) * 100, (LigneIcone - 1) * 100, 100, 100, GraphicsUnit.Pixel, pocketwindV4.attr)

    End If
    ' The compass skin is drawn at (245, 45), and its size centres the wind arrow: the 60 × 60
    ' arrow sits at 245 + width / 2 − 30, 44 + height / 2 − 30.
    Eyecandy = Skin.getskin("boussole")

    rect = New Rectangle(245, 45, Eyecandy.Width, Eyecandy.Height)
    G.DrawImage(Eyecandy, rect, 0, 0, Eyecandy.Width, Eyecandy.Height, GraphicsUnit.Pixel, pocketwindV4.attr)
    Dim boussole_x As Integer = Eyecandy.Width
    Dim boussole_y As Integer = Eyecandy.Height
    SecteurVent = VGetXMLvalue(xml, "/root/now/S")
    Dim VitesseVent As String = VGetXMLvalue(xml, "/root/now/V")

    heure = VGetXMLvalue(xml, "/root/now/H")
    ' All remaining drawing, forecast tables included, happens only when H parses as a date; the
    ' five-day table needs its hour. A file without a valid H shows just the title, the icon and
    ' the compass.
    If IsDate(heure) Then
      debugme("Heure =" & CType(heure, Date).Hour)

      ' Wind needs a numeric speed and a non-empty sector. Speed '0' shows text 27 instead of a
      ' value and arrow, and R adds a red second value when present and not '0'.
      If CouleurVent(VitesseVent) <> Nothing Then
        If SecteurVent <> "" And VitesseVent <> "" Then
          If VitesseVent = "0" Then

            DrawTxt(G, 340, 41, pocketwindV4.langage.txt(27), Color.DarkGray, 10, FontStyle.Bold, StringAlignment.Near)

          Else

            DrawTxt(G, 340, 41, GetVent(CInt(VitesseVent), True), CouleurVent(VitesseVent), 13, FontStyle.Bold, StringAlignment.Near, 0, 0, False, True)
            rect = New Rectangle(CType(245 + boussole_x / 2 - 30, Integer), CType(44 + boussole_y / 2 - 30, Integer), 60, 60)
            Dim rect2 As Rectangle = GetRectangleVent(SecteurVent, VitesseVent)
            G.DrawImage(SkinVent, rect, rect2.Left, rect2.Top, rect2.Width, rect2.Height, GraphicsUnit.Pixel, pocketwindV4.attr)
            prevision = VGetXMLvalue(xml, "/root/now/R")
            If prevision <> "" And prevision <> "0" Then DrawTxt(G, 342, 82, GetVent(CInt(prevision), True), Color.Red, 11, FontStyle.Bold, StringAlignment.Near, 0, 0, False, True)
          End If

        End If

      End If

      ' The displayed temperature is F whenever T is numeric and differs from it, so a numeric T
      ' with an empty F draws nothing. A non-numeric T is kept and then skipped by CouleurTemp.
      prevision = VGetXMLvalue(xml, "/root/now/T")
      If IsNumeric(prevision) Then
        If prevision <> VGetXMLvalue(xml, "/root/now/F") Then prevision = VGetXMLvalue(xml, "/root/now/F")
      End If

      If CouleurTemp(prevision) <> Nothing Then DrawTxt(G, 123, 41, GetTemperature(CInt(prevision), True), CouleurTemp(prevision), 14, FontStyle.Bold, StringAlignment.Near)

      prevision = VGetXMLvalue(xml, "/root/now/P")
      pression = ""

      pression = VGetXMLvalue(xml, "/root/now/E")

      ' Same trend-to-arrow mapping as the home screen; other E text is appended as it is.
      Select Case pression
        Case "steady"
          pression = "→"
        Case "rising"
          pression = "↑"
        Case "falling"
          pression = "↓"
      End Select
      DrawTxt(G, 125, 83, prevision & " Hpa" & pression, Color.LightGray, 7, FontStyle.Regular, StringAlignment.Near)
      prevision = VGetXMLvalue(xml, "/root/now/U")
      DrawTxt(G, 125, 107, "Hum " & prevision & "%", Color.LightGray, 7, FontStyle.Regular, StringAlignment.Near)

      prevision = VGetXMLvalue(xml, "/root/now/UV")
      DrawTxt(G, 125, 132, "Ind UV " & prevision, Color.LightGray, 7, FontStyle.Regular, StringAlignment.Near)

      prevision = VGetXMLvalue(xml, "/root/now/K")
      DrawTxt(G, 240, 132, "Vis. " & prevision & " Km", Color.LightGray, 7, FontStyle.Regular, StringAlignment.Far, 230)


      Eyecandy.Dispose()
      ' Eyecandy is reused for the 'lune' skin after the compass is disposed, so the final cleanup
      ' disposes whichever bitmap it holds last.
      Eyecandy = Skin.getskin("lune")
      prevision = VGetXMLvalue(xml, "/root/now/IM")

      ' Moon phases are 30 × 30 tiles in rows of ten. Code 0 would give row 0 and column 10
      ' (source y −30), so it is mapped to row 3, column 10, source (270, 60). Code 14 gives row
      ' 2, column 4, source (90, 30).
      If IsNumeric(prevision) Then
        LigneIcone = Int((CType(prevision, Double) - 1) / 10) + 1
        i = CInt(prevision - (LigneIcone - 1) * 10)
        If prevision = "0" Then
          LigneIcone = 3
          i = 10
        End If

        rect = New Rectangle(10, 130, 30, 30)
        G.DrawImage(Eyecandy, rect, (i - 1) * 30, (LigneIcone - 1) * 30, 30, 30, GraphicsUnit.Pixel, pocketwindV4.attr)

      End If
      '' If xml 5 jours On va dessiner le tableau en haut des prévision à la Miroir/tour Eiffel
      If duree = 5 Then
        ' Five columns centred at CInt(96 × (j + 0.5)): 48, 144, 240, 336 and 432. Each has a
        ' 90-wide box starting 45 left of its centre, 335 tall from y 172, with a day half from y
        ' 175 and a night half from y 325.
        For j As Integer = 0 To 4

          LigneY = 172

          LigneActuelle = CInt(96 * (j + 0.5))
          DrawBox("box", G, LigneActuelle - 60 + 15, LigneY, 90, 335)
          LigneY = LigneY + 3

          ' NomDuJour gets the day field converted to Integer, so the day element must be numeric.
          DrawTxt(G, LigneActuelle - 48, LigneY - 4, pocketwindV4.langage.NomDuJour(CType(VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/day"), Integer)), Color.LightGray, 5, FontStyle.Regular, StringAlignment.Center, 96)

          DrawTxt(G, LigneActuelle - 48, LigneY + 12, pocketwindV4.langage.txt(25), Color.Gray, 5, FontStyle.Regular, StringAlignment.Center, 96)

          prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/sunr")
          DrawTxt(G, LigneActuelle - 48, LigneY + 25, prevision, Color.Gray, 5,,, 96)
          ' The day half of today's column (j = 0) is left empty once the hour from H is past 14;
          ' the night half is always drawn.
          If Not (j = 0 And CType(heure, Date).Hour > 14) Then
            prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/jour/I")

            LigneIcone = Int((CType(prevision, Double) - 1) / 10) + 1
            i = CInt(prevision - (LigneIcone - 1) * 10)

            rect = New Rectangle(LigneActuelle - 40, LigneY + 57, 80, 80)
            G.DrawImage(Image100, rect, (i - 1) * 100, (LigneIcone - 1) * 100, 100, 100, GraphicsUnit.Pixel, pocketwindV4.attr)

            prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/hi")
            If CouleurTemp(prevision) <> Nothing Then DrawTxt(G, LigneActuelle - 42, LigneY + 37, GetTemperature(CInt(prevision), True), CouleurTemp(prevision), 8, FontStyle.Regular, StringAlignment.Near, 96)
            VitesseVent = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/jour/V")
            prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/jour/S")
            rectvent = GetRectangleVent(prevision, VitesseVent)

            rect = New Rectangle(LigneActuelle - 25, LigneY + 60, 50, 50)
            G.DrawImage(SkinVent, rect, rectvent.Left, rectvent.Top, rectvent.Width, rectvent.Height, GraphicsUnit.Pixel, pocketwindV4.attr)
            If CouleurVent(VitesseVent) <> Nothing Then DrawTxt(G, LigneActuelle - 48, LigneY + 132, GetVent(CInt(VitesseVent), True), CouleurVent(VitesseVent), 8, FontStyle.Bold, StringAlignment.Center, 96)
            ' Two 80-pixel bars per half: humidity U in steel blue over midnight blue, then
            ' precipitation P in red over dark red. Each is filled to value / 100 × 80, so U = 75
            ' gives 60 pixels.
            G.FillRectangle(New SolidBrush(Color.MidnightBlue), LigneActuelle - 40, LigneY + 158, 80, 5)

            prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/jour/U")
            G.FillRectangle(New SolidBrush(Color.SteelBlue), LigneActuelle - 40, LigneY + 158, CInt((CType(prevision, Double) / 100) * 80), 5)

            prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/jour/P")
            G.FillRectangle(New SolidBrush(Color.DarkRed), LigneActuelle - 40, LigneY + 165, 80, 5)

            G.FillRectangle(New SolidBrush(Color.Red), LigneActuelle - 40, LigneY + 165, CInt((CType(prevision, Double) / 100) * 80), 5)
          End If
          ' The night half uses a fixed y of 325, so it lines up across all columns whatever was
          ' drawn in the day half.
          LigneY = 325
          DrawTxt(G, LigneActuelle - 48, LigneY + 23, pocketwindV4.langage.txt(28), Color.Gray, 5, FontStyle.Regular, StringAlignment.Center, 96)
          prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/suns")
          DrawTxt(G, LigneActuelle - 48, LigneY + 36, prevision, Color.Gray, 5,,, 96)

          prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/nuit/I")

          LigneIcone = Int((CType(prevision, Double) - 1) / 10) + 1
          i = CInt(prevision - (LigneIcone - 1) * 10)

          rect = New Rectangle(LigneActuelle - 35, LigneY + 63, 70, 70)
          G.DrawImage(Image100, rect, (i - 1) * 100, (LigneIcone - 1) * 100, 100, 100, GraphicsUnit.Pixel, pocketwindV4.attr)

          prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/low")
          If CouleurTemp(prevision) <> Nothing Then DrawTxt(G, LigneActuelle - 42, LigneY + 48, GetTemperature(CInt(prevision), True), CouleurTemp(prevision), 7, FontStyle.Regular, StringAlignment.Near, 96)
          VitesseVent = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/nuit/V")
          prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/nuit/S")
          rectvent = GetRectangleVent(prevision, VitesseVent)
          rect = New Rectangle(LigneActuelle - 20, LigneY + 80, 40, 40)
          G.DrawImage(SkinVent, rect, rectvent.Left, rectvent.Top, rectvent.Width, rectvent.Height, GraphicsUnit.Pixel, pocketwindV4.attr)
          If CouleurVent(VitesseVent) <> Nothing Then DrawTxt(G, LigneActuelle - 48, LigneY + 132, GetVent(CInt(VitesseVent), True), CouleurVent(VitesseVent), 7, FontStyle.Bold, StringAlignment.Center, 96)
          G.FillRectangle(New SolidBrush(Color.MidnightBlue), LigneActuelle - 40, LigneY + 158, 80, 5)
          prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/nuit/U")
          G.FillRectangle(New SolidBrush(Color.SteelBlue), LigneActuelle - 40, LigneY + 158, CInt((CType(prevision, Double) / 100) * 80), 5)
          prevision = VGetXMLvalue(xml, "/root/jours[@numero=" & j & "]/nuit/P")
          G.FillRectangle(New SolidBrush(Color.DarkRed), LigneActuelle - 40, LigneY + 165, 80, 5)
          G.FillRectangle(New SolidBrush(Color.Red), LigneActuelle - 40, LigneY + 165, CInt((CType(prevision, Double) / 100) * 80), 5)

        Next
      ElseIf duree = 24 Then
        'tableau sur 24 heures
        LigneY = 170
        ' 24-hour table: a 474 × 330 box from y 170. Each column's bar area has its base at y 470
        ' and rises at most 200 pixels, to y 270.
        DrawBox("box", G, 3, LigneY, 474, 330)
        DrawTxt(G, 0, LigneY + 70, "Courbe du vent sur 24 heures et chance de précipitation (rouge)", Color.Gray, 5,,, OriginalWidth)

        ' Columns are 19 wide from x 12: column j starts at (j − 1) × 19 + 12, so column 24 starts
        ' at 449 and ends at 468.
        Dim largeurtexte As Integer = 19
        For j As Integer = 1 To 24

          LigneActuelle = CInt((j - 1 + 0.5) * 20)
          LigneActuelle = (j - 1) * largeurtexte + 12

          ' A missing hour is drawn as a dark grey 200-pixel placeholder bar and nothing else.
          If VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/H") <> "" Then
            Dim numheure As Integer = CInt(VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/H"))

            DrawTxt(G, LigneActuelle, LigneY, CStr(numheure), Color.White, 5,,, largeurtexte)

            DrawTxt(G, LigneActuelle, LigneY + 302, CStr(numheure), Color.White, 5,,, largeurtexte)

            prevision = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/I")

            ' Background bar colour: black when J is 'NUIT', royal blue for the listed icon codes,
            ' grey otherwise.
            If VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/J") = "NUIT" Then
              couleurbarre = Color.Black
            Else
              Select Case prevision
                Case "24", "28", "30", "32", "34", "36", "44"
                  couleurbarre = Color.RoyalBlue
                Case Else
                  couleurbarre = Color.Gray
              End Select
            End If

            LigneIcone = Int((CType(prevision, Double) - 1) / 10) + 1
            i = CInt(prevision - (LigneIcone - 1) * 10)
            rect = New Rectangle(LigneActuelle, LigneY + 25, largeurtexte, largeurtexte)
            G.DrawImage(Image100, rect, (i - 1) * 100, (LigneIcone - 1) * 100, 100, 100, GraphicsUnit.Pixel, pocketwindV4.attr)

            prevision = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/T")

            If CouleurTemp(prevision) <> Nothing Then
              DrawTxt(G, LigneActuelle, LigneY + 45, GetTemperature(CInt(prevision), False), CouleurTemp(prevision), 4,,, largeurtexte)
            End If
            VitesseVent = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/V")
            prevision = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/S")
            rectvent = GetRectangleVent(prevision, VitesseVent)

            ' Rain and wind share one scale, where 40 units fill 200 pixels (5 pixels per unit). R
            ' = 10 draws a red gradient 50 pixels tall ending at the base. V = 20 draws a wind
            ' gradient 100 pixels tall, with the arrow 20 pixels above its top and the speed 40
            ' above. The wind gradient is painted after the rain one and covers it where they
            ' overlap.
            G.FillRectangle(New SolidBrush(couleurbarre), LigneActuelle + 1, LigneY + 300 - 200, largeurtexte - 2, 200)
            prevision = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/R")
            If prevision <> "" Then
              GradientFill.Fill(G, New Rectangle(LigneActuelle + 1, CInt(LigneY + 300 - (CType(prevision, Double) / 40) * 200), largeurtexte - 2, CInt(CType(prevision, Double) / 40 * 200)), Color.Red, Color.Black, GradientFill.FillDirection.TopToBottom)
            End If
            rect = New Rectangle(LigneActuelle, CInt(LigneY + 300 - (CType(VitesseVent, Double) / 40) * 200 - 20), largeurtexte, largeurtexte)
            G.DrawImage(SkinVent, rect, rectvent.Left, rectvent.Top, rectvent.Width, rectvent.Height, GraphicsUnit.Pixel, pocketwindV4.attr)

            If CouleurVent(VitesseVent) <> Nothing Then DrawTxt(G, LigneActuelle, CInt(LigneY + 300 - (CType(VitesseVent, Double) / 40) * 200 - 40), GetVent(CInt(VitesseVent), False), CouleurVent(VitesseVent), 4,,, largeurtexte)
            GradientFill.Fill(G, New Rectangle(LigneActuelle + 1, CInt(LigneY + 300 - (CType(VitesseVent, Double) / 40) * 200), largeurtexte - 2, CInt(CType(VitesseVent, Double) / 40 * 200)), CouleurVent(VitesseVent), Color.Black, GradientFill.FillDirection.TopToBottom)
            prevision = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/P")
            ' The red line for P rises from the base by 2 × P pixels, so 100 reaches the top of
            ' the bar area; P = 30 spans y 410 to 470.
            G.DrawLine(New Pen(Color.Red), LigneActuelle, CInt(LigneY + 100 + (200 - 200 * CType(prevision, Double) / 100)), LigneActuelle, LigneY + 100 + 200)
          Else
            G.FillRectangle(New SolidBrush(Color.FromArgb(40, 40, 40)), LigneActuelle + 1, LigneY + 300 - 200, largeurtexte - 2, 200)

          End If

        Next
      ElseIf duree = 12 Then
        'tableau sur 12 heures
        LigneY = 170
        DrawBox("box", G, 3, LigneY, 474, 330)
        DrawTxt(G, 0, LigneY + 80, "Courbe du vent sur 12 heures et chance de précipitation (rouge)", Color.Gray, 5,,, OriginalWidth)

        ' 12-hour table: the same scale and bar logic as the 24-hour one, with columns 38 wide, so
        ' the last starts at 430 and ends at 468. The arrow sits one column width, and the speed a
        ' further 20 pixels, above the wind bar top. Hour labels gain an 'h'.
        Dim largeurtexte As Integer = 38
        For j As Integer = 1 To 12

          LigneActuelle = CInt((j - 1 + 0.5) * 20)
          LigneActuelle = (j - 1) * largeurtexte + 12

          If VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/H") <> "" Then
            Dim numheure As Integer = CInt(VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/H"))

            DrawTxt(G, LigneActuelle, LigneY, CStr(numheure) & "h", Color.White, 5,,, largeurtexte)

            DrawTxt(G, LigneActuelle, LigneY + 302, CStr(numheure) & "h", Color.White, 5,,, largeurtexte)

            prevision = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/I")

            If VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/J") = "NUIT" Then
              couleurbarre = Color.Black
            Else
              Select Case prevision
                Case "24", "28", "30", "32", "34", "36", "44"
                  couleurbarre = Color.RoyalBlue
                Case Else
                  couleurbarre = Color.Gray
              End Select
            End If

            LigneIcone = Int((CType(prevision, Double) - 1) / 10) + 1
            i = CInt(prevision - (LigneIcone - 1) * 10)
            rect = New Rectangle(LigneActuelle, LigneY + 25, largeurtexte, largeurtexte)
            G.DrawImage(Image100, rect, (i - 1) * 100, (LigneIcone - 1) * 100, 100, 100, GraphicsUnit.Pixel, pocketwindV4.attr)

            prevision = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/T")

            If CouleurTemp(prevision) <> Nothing Then
              DrawTxt(G, LigneActuelle, LigneY + 25 + largeurtexte, GetTemperature(CInt(prevision), True), CouleurTemp(prevision), 5,,, largeurtexte)
            End If
            VitesseVent = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/V")
            prevision = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/S")
            rectvent = GetRectangleVent(prevision, VitesseVent)

            G.FillRectangle(New SolidBrush(couleurbarre), LigneActuelle + 1, LigneY + 300 - 200, largeurtexte - 2, 200)
            prevision = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/R")
            If prevision <> "" Then
              GradientFill.Fill(G, New Rectangle(LigneActuelle + 1, CInt(LigneY + 300 - (CType(prevision, Double) / 40) * 200), largeurtexte - 2, CInt(CType(prevision, Double) / 40 * 200)), Color.Red, Color.Black, GradientFill.FillDirection.TopToBottom)
            End If
            rect = New Rectangle(LigneActuelle, CInt(LigneY + 300 - (CType(VitesseVent, Double) / 40) * 200 - largeurtexte), largeurtexte, largeurtexte)
            G.DrawImage(SkinVent, rect, rectvent.Left, rectvent.Top, rectvent.Width, rectvent.Height, GraphicsUnit.Pixel, pocketwindV4.attr)

            If CouleurVent(VitesseVent) <> Nothing Then DrawTxt(G, LigneActuelle, CInt(LigneY + 300 - (CType(VitesseVent, Double) / 40) * 200 - largeurtexte - 20), GetVent(CInt(VitesseVent), False), CouleurVent(VitesseVent), 6,,, largeurtexte)
            GradientFill.Fill(G, New Rectangle(LigneActuelle + 1, CInt(LigneY + 300 - (CType(VitesseVent, Double) / 40) * 200), largeurtexte - 2, CInt(CType(VitesseVent, Double) / 40 * 200)), CouleurVent(VitesseVent), Color.Black, GradientFill.FillDirection.TopToBottom)
            prevision = VGetXMLvalue(xml, "/root/heure[@numero=" & j & "]/P")
            G.DrawLine(New Pen(Color.Red), LigneActuelle, CInt(LigneY + 100 + (200 - 200 * CType(prevision, Double) / 100)), LigneActuelle, LigneY + 100 + 200)
          Else
            G.FillRectangle(New SolidBrush(Color.FromArgb(40, 40, 40)), LigneActuelle + 1, LigneY + 300 - 200, largeurtexte - 2, 200)

          End If

        Next

      End If

    End If
    ' Cleanup covers both skins and whichever bitmap Eyecandy last held. Then the PNG is saved,
    ' also when H was not a date.
    G.Dispose()
    SkinVent.Dispose()
    SkinVent = Nothing
    Image100.Dispose()
    Image100 = Nothing
    If Eyecandy IsNot Nothing Then
      Eyecandy.Dispose()
      Eyecandy = Nothing
    End If
    SaveMe()
  End Sub
  ''' <summary>
  ''' Map of wind arrows. The 'france' skin is centred at y 60, and each child of every region gets
  ''' a 35 × 35 arrow at the point given by its latitude and longitude; Z.DrawZones follows. The PNG
  ''' is saved only when xml\airfrance.xml loads; otherwise localised texts 43 to 46 are drawn.
  ''' </summary>
  Public Sub airfrance()
    Dim rect As Rectangle

    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    Dim vent As Bitmap

    Dim prevision As String
    Dim VitesseVent As String
    Dim xml As xmlfile
    Dim reg As String

    Dim imfr As Bitmap = Skin.getskin("france")
    vent = Skin.getskin("vent")
    Dim imw As Integer = imfr.Width
    Dim imh As Integer = imfr.Height
    Dim imx As Integer = (OriginalWidth - imw) / 2
    Dim imy As Integer = 60
    Dim r2 As New Rectangle(imx, imy, imw, imh)

    G.DrawImage(imfr, r2, 0, 0, imw, imh, GraphicsUnit.Pixel, pocketwindV4.attr)
    imfr.Dispose()
    imfr = Nothing
    DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(21))

    xml = New xmlfile
    If xml.load("\xml\airfrance.xml") Then
      Dim XMLf1 As New XmlDocument

      XMLf1 = xml.getxml

      Dim nodeListregion As XmlNodeList
      nodeListregion = XMLf1.DocumentElement.GetElementsByTagName("region")
      For Each noeudregion As XmlNode In nodeListregion
        reg = noeudregion.Attributes("numero").Value

        For Each noeud As XmlNode In noeudregion.ChildNodes
          Dim secteur As String = GetAttribut(noeud, "numero")

          prevision = GetAttribut(noeud, "latitude")

          If prevision <> "" Then
            Dim y As Single
            Dim x As Single
            ' Latitude is mapped linearly, with 41.365 at the map's bottom edge and 41.365 + 9.722
            ' = 51.087 at its top. Example: latitude 46.226 gives (46.226 − 41.365) / 9.722 = 0.5,
            ' so y = Int(imh / 2) + 60. The 60 matches imy, the map's top.
            y = CSng(((CType(prevision, Double) - 41.365) / 9.722))
            y = Int(imh - y * imh) + 60
            prevision = GetAttribut(noeud, "longitude")

            ' Longitude is mapped with −5.139 at the left edge and −5.139 + 14.698 = 9.559 at the
            ' right. For example, 2.21 gives 0.5, so x = Int(imw / 2) + imx. Values outside those
            ' ranges give points off the map image.
            x = CSng(((CType(prevision, Double) - -5.139) / 14.698))
            x = Int(x * imw) + imx

            prevision = GetAttribut(noeud, "secteur")

            VitesseVent = GetAttribut(noeud, "vent")

            ' Children without a latitude are skipped entirely; those without a sector or wind get
            ' a position but no arrow.
            If Not prevision = "" And Not VitesseVent = "" Then
              rect = New Rectangle(CInt(x - 17.5), CInt(y - 17.5), 35, 35)

              Dim rect2 As Rectangle = GetRectangleVent(prevision, VitesseVent)

              G.DrawImage(vent, rect, rect2.Left, rect2.Top, rect2.Width, rect2.Height, GraphicsUnit.Pixel, pocketwindV4.attr)
            End If
          End If
        Next

      Next
      Z.DrawZones(G, Color.White)
      G.Dispose()
      SaveMe()
    Else

      DrawTxt(G, 0, 100, pocketwindV4.langage.TXT(43), Color.Red, 8)
      DrawTxt(G, 0, 130, pocketwindV4.langage.TXT(44))
      DrawTxt(G, 0, 160, pocketwindV4.langage.TXT(45))
      DrawTxt(G, 0, 190, pocketwindV4.langage.TXT(46))
      G.Dispose()

    End If
    vent.Dispose()
    vent = Nothing
  End Sub
  ''' <summary>
  ''' Detail grid for one region. The region whose numero equals Lparam1 gives the title and one 150
  ''' × 150 box per child, three per row, with icon, wind arrow, city, temperature and speed in
  ''' knots. If no region matches, the screen stays blank but is still saved.
  ''' </summary>
  Public Sub airregion()
    Dim rect As Rectangle

    Dim G As Graphics
    Dim noposition As Integer = 0
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    Dim xml As New xmlfile()
    Dim i As Integer
    If xml.load("\xml\airfrance.xml") Then
      Dim Image100 As Image
      Dim vent As Image
      Image100 = Skin.getskin("ico100")
      vent = Skin.getskin("vent")

      Dim XMLf1 As New XmlDocument
      XMLf1 = xml.getxml
      Dim nodeListregion As XmlNodeList
      nodeListregion = XMLf1.DocumentElement.GetElementsByTagName("region")

      Dim prevision As String
      Dim VitesseVent As String
      Dim Xcentre, Ycentre As Integer
      Dim LigneIcone As Integer
      For Each noeudregion As XmlNode In nodeListregion
        If noeudregion.Attributes("numero").Value = Lparam1 Then

          DrawTitre(G, 0, 0, OriginalWidth, GetAttribut(noeudregion, "nom"))
          For Each noeud As XmlNode In noeudregion.ChildNodes
            Dim numero As String = noeud.Attributes("numero").Value
            noposition = noposition + 1
            ' Grid from the 1-based counter: row = Int((n − 1) / 3) + 1, column = n − (row − 1) ×
            ' 3, centre x = column × 160 − 80 and top y = (row − 1) × 155 + 35. Example: n = 5
            ' gives row 2, column 2, centre 240, y 190; the box starts 75 pixels left of the
            ' centre.
            Ycentre = CType(Int((noposition - 1) / 3) + 1, Integer)

            Xcentre = noposition - (Ycentre - 1) * 3
            Xcentre = Xcentre * 160 - 80
            Ycentre = (Ycentre - 1) * 155 + 35
            DrawBox("box", G, (Xcentre - 80) + 5, Ycentre, 150, 150)
            prevision = GetAttribut(noeud, "icone")
            If prevision <> "" Then
              LigneIcone = Int((CType(prevision, Double) - 1) / 10) + 1

              i = CInt(prevision - (LigneIcone - 1) * 10)
              ' Drawing errors for one icon are swallowed, so the rest of the box still draws.
              Try
                rect = New Rectangle(Xcentre - 50, Ycentre + 20, 100, 100)
                G.DrawImage(Image100, rect, (i - 1) * 100, (LigneIcone - 1) * 100, 100, 100, GraphicsUnit.Pixel, pocketwindV4.attr)
              Catch et As Exception
              End Try

            End If


            VitesseVent = GetAttribut(noeud, "vent")
            prevision = GetAttribut(noeud, "secteur")

            If Not prevision = "" And Not VitesseVent = "" Then
              ' The 60 × 60 arrow shares the 100 × 100 icon's centre, (Xcentre, Ycentre + 70), and
              ' is drawn over it.
              rect = New Rectangle(Xcentre - 30, Ycentre + 40, 60, 60)

              Dim rect2 As Rectangle = GetRectangleVent(prevision, VitesseVent)

              G.DrawImage(vent, rect, rect2.Left, rect2.Top, rect2.Width, rect2.Height, GraphicsUnit.Pixel, pocketwindV4.attr)
            End If
            prevision = GetAttribut(noeud, "ville")
            DrawTxt(G, Xcentre - 80, Ycentre - 5, prevision, Color.White, 7,,, 160)


            prevision = GetAttribut(noeud, "temperature")

            If CouleurTemp(prevision) <> Nothing Then
              ' The temperature starts 30 pixels into the box, left-aligned. The speed is
              ' right-aligned in a 160-wide area shifted 10 pixels left, both on the line at y +
              ' 105.
              DrawTxt(G, Xcentre - 80 + 30, Ycentre + 105, GetTemperature(CInt(prevision), True), CouleurTemp(prevision), 6, FontStyle.Regular, StringAlignment.Near, 160)
            End If

            If CouleurVent(VitesseVent) <> Nothing Then
              DrawTxt(G, Xcentre - 80 - 10, Ycentre + 105, VitesseVent & " Nds", CouleurVent(VitesseVent), 8, FontStyle.Bold, StringAlignment.Far, 160)
            End If
          Next

        End If

      Next
      G.Dispose()
      If Image100 IsNot Nothing Then Image100.Dispose()
      If vent IsNot Nothing Then vent.Dispose()

      SaveMe()
    Else

      DrawTxt(G, 0, 100, pocketwindV4.langage.TXT(43), Color.Red, 8)
      DrawTxt(G, 0, 130, pocketwindV4.langage.TXT(44))
      DrawTxt(G, 0, 160, pocketwindV4.langage.TXT(45))
      DrawTxt(G, 0, 190, pocketwindV4.langage.TXT(46))
      G.Dispose()
    End If

  End Sub
  ''' <summary>
  ''' Icon map for day Lparam1 ('0' to '4'), with the title depending on that day; any other value
  ''' draws no title. Each v element of xml\meteofrance.xml supplies lat and lon. Its child named
  ''' 'd' + Lparam1 supplies icon I, speed V and sector S.
  ''' </summary>
  Public Sub meteofrance()

    Dim rect As Rectangle

    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    Dim prevision As String
    Dim noposition As Integer
    Dim imfr As Bitmap = Skin.getskin("france")

    Dim SkinIcones As Bitmap = Skin.getskin("icones100transp")

    Dim SkinVent As Bitmap = Skin.getskin("vent")

    Dim NomDeFichier As String = cheminCourant & "\xml\meteofrance.xml"
    Dim imw As Integer = imfr.Width
    Dim imh As Integer = imfr.Height
    Dim imx As Integer = (OriginalWidth - imw) / 2
    Dim imy As Integer = 60
    Dim r2 As New Rectangle(imx, imy, imw, imh)

    G.DrawImage(imfr, r2, 0, 0, imw, imh, GraphicsUnit.Pixel, pocketwindV4.attr)
    Select Case Lparam1
      Case "0"
        DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(33))
      Case "1"
        DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(34))
      Case "2"
        DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(35))
      Case "3"
        DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(36) & pocketwindV4.langage.JourSemaine(3))
      Case "4"
        DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(36) & pocketwindV4.langage.JourSemaine(4))
    End Select

    If System.IO.File.Exists(NomDeFichier) Then
      Dim XMLf1 As New XmlDocument
      XMLf1.Load(NomDeFichier)
      Dim nodeListville As XmlNodeList
      nodeListville = XMLf1.DocumentElement.GetElementsByTagName("v")

      Dim VitesseVent As String
      Dim Xcentre As Single, Ycentre As Single
      Dim LigneIcone As Integer
      For Each noeudville As XmlNode In nodeListville
        prevision = GetAttribut(noeudville, "lat")

        ' Ycentre comes from latitude and Xcentre from longitude, with the same mapping as the
        ' airport map.
        Ycentre = CSng(((CType(prevision, Double) - 41.365) / 9.722))
        Ycentre = Int(imh - Ycentre * imh) + 60
        prevision = GetAttribut(noeudville, "lon")

        Xcentre = CSng(((CType(prevision, Double) - -5.139) / 14.698))
        Xcentre = Int(Xcentre * imw) + imx

        For Each noeud As XmlNode In noeudville.ChildNodes
          If noeud.Name = "d" & Lparam1 Then

            VitesseVent = GetAttribut(noeud, "V")
            prevision = GetAttribut(noeud, "I")

            rect = New Rectangle(CInt(Xcentre - 30), CInt(Ycentre - 30), 60, 60)

            ' This sheet uses 60 × 60 tiles in rows of ten, drawn at full size centred on the
            ' city; code 23 reads from (120, 120).
            LigneIcone = CInt(Int((CType(prevision, Double) - 1) / 10) + 1)

            noposition = CInt(prevision - (LigneIcone - 1) * 10)

            G.DrawImage(SkinIcones, rect, (noposition - 1) * 60, (LigneIcone - 1) * 60, 60, 60, GraphicsUnit.Pixel, pocketwindV4.attr)


            prevision = GetAttribut(noeud, "S")

            If Not prevision = "" And Not VitesseVent = "" Then
              ' The 35 × 35 arrow is centred on the same point, over the icon.
              rect = New Rectangle(CInt(Xcentre - 17.5), CInt(Ycentre - 17.5), 35, 35)

              Dim rect2 As Rectangle = GetRectangleVent(prevision, VitesseVent)

              G.DrawImage(SkinVent, rect, rect2.Left, rect2.Top, rect2.Width, rect2.Height, GraphicsUnit.Pixel, pocketwindV4.attr)
            End If
          End If

        Next

      Next
      Z.DrawZones(G, Color.White)
      G.Dispose()
      SaveMe()
    Else

      DrawTxt(G, 0, 100, pocketwindV4.langage.TXT(43), Color.Red, 8)
      DrawTxt(G, 0, 130, pocketwindV4.langage.TXT(44))
      DrawTxt(G, 0, 160, pocketwindV4.langage.TXT(45))
      DrawTxt(G, 0, 190, pocketwindV4.langage.TXT(46))
      G.Dispose()

    End If
    imfr.Dispose()
    SkinIcones.Dispose()
    SkinVent.Dispose()
  End Sub
  ''' <summary>
  ''' Same day selection, title and city positions as meteofrance. Each city instead gets a 50-pixel
  ''' disc filled with the temperature colour, a 3-pixel white ring and the T value in black at its
  ''' centre.
  ''' </summary>
  Public Sub meteofrancetemp()
    Dim rect As Rectangle


    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    Dim prevision As String
    Dim imfr As Bitmap = Skin.getskin("france")
    Dim NomDeFichier As String = cheminCourant & "\xml\meteofrance.xml"

    Dim imw As Integer = imfr.Width
    Dim imh As Integer = imfr.Height
    Dim imx As Integer = (OriginalWidth - imw) / 2
    Dim imy As Integer = 60
    Dim r2 As New Rectangle(imx, imy, imw, imh)

    G.DrawImage(imfr, r2, 0, 0, imw, imh, GraphicsUnit.Pixel, pocketwindV4.attr)
    Select Case Lparam1
      Case "0"
        DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(33))
      Case "1"
        DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(34))
      Case "2"
        DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(35))
      Case "3"
        DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(36) & pocketwindV4.langage.JourSemaine(3))
      Case "4"
        DrawTitre(G, 0, 0, OriginalWidth, pocketwindV4.langage.TXT(36) & pocketwindV4.langage.JourSemaine(4))
    End Select
    If System.IO.File.Exists(NomDeFichier) Then
      Dim XMLf1 As New XmlDocument
      XMLf1.Load(NomDeFichier)
      Dim nodeListville As XmlNodeList
      nodeListville = XMLf1.DocumentElement.GetElementsByTagName("v")

      Dim Xcentre As Single, Ycentre As Single
      For Each noeudville As XmlNode In nodeListville
        prevision = GetAttribut(noeudville, "lat")

        Ycentre = CSng(((CType(prevision, Double) - 41.365) / 9.722))
        Ycentre = Int(imh - Ycentre * imh) + 60
        prevision = GetAttribut(noeudville, "lon")

        Xcentre = CSng(((CType(prevision, Double) - -5.139) / 14.698))
        Xcentre = Int(Xcentre * imw) + imx

        For Each noeud As XmlNode In noeudville.ChildNodes
          If noeud.Name = "d" & Lparam1 Then
            prevision = GetAttribut(noeud, "T")

            rect = New Rectangle(CInt(Xcentre - 25), CInt(Ycentre - 25), 50, 50)

            ' CouleurTemp gives Color.Empty, whose alpha is 0, for an empty or non-numeric T, so
            ' the disc fill is then invisible and only the ring and text show.
            G.FillEllipse(New SolidBrush(CouleurTemp(prevision)), rect)

            G.DrawEllipse(New Pen(Color.White, 3), rect)

            DrawTxt(G, CInt(Xcentre - 25), CInt(Ycentre - 25), prevision, Color.Black, 9, FontStyle.Bold, StringAlignment.Center, 50, 50, False, True, True)

          End If

        Next

      Next
      Z.DrawZones(G, Color.White)
      G.Dispose()
      SaveMe()
    Else

      DrawTxt(G, 0, 100, pocketwindV4.langage.TXT(43), Color.Red, 8)
      DrawTxt(G, 0, 130, pocketwindV4.langage.TXT(44))
      DrawTxt(G, 0, 160, pocketwindV4.langage.TXT(45))
      DrawTxt(G, 0, 190, pocketwindV4.langage.TXT(46))
      G.Dispose()

    End If
    imfr.Dispose()
  End Sub
  ''' <summary>
  ''' Tide table of port Lparam1 from xml\portN.xml: a root with the attribute port holding one
  ''' maree element per high or low water (date, heure, hauteur in metres, type "haute" or
  ''' "basse", coef), in time order. Each day gets a heading line.
  ''' </summary>
  Public Sub marees()
    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    Dim xml As New xmlfile
    ' Port file xml\port<Lparam1>.xml. The title comes from the root's port attribute, and lines
    ' are drawn from y 40 downward.
    If xml.load("\xml\port" & Lparam1 & ".xml") Then
      Dim XMLf1 As XmlDocument = xml.getxml
      DrawTitre(G, 0, 0, OriginalWidth, GetAttribut(XMLf1.DocumentElement, "port"))
      Dim Y As Integer = 40
      Dim jour As String = ""
      For Each noeud As XmlNode In XMLf1.DocumentElement.GetElementsByTagName("maree")
        ' A day heading is drawn whenever the date differs from the previous entry, so entries of
        ' one day must be consecutive. The heading sits 6 pixels below Y and takes 38 pixels.
        ' Example: the first entry puts its heading at 46 and its own line at 78, and the next
        ' line of that day goes at 106.
        If GetAttribut(noeud, "date") <> jour Then
          jour = GetAttribut(noeud, "date")
          ' CDate parses with the current culture, so the date text must be in a form it accepts.
          Dim LeJour As Date = CDate(jour)
          DrawTxt(G, 10, Y + 6, pocketwindV4.langage.JourSemaine(LeJour) & " " & LeJour.Day & " " & pocketwindV4.langage.MoisAnnee(LeJour), Color.Orange, 8, FontStyle.Bold, StringAlignment.Near, 460, 30)
          Y += 38
        End If
        ' High water is marked with a rising arrow and low water with a falling one.
        If GetAttribut(noeud, "type") = "haute" Then
          DrawTxt(G, 30, Y, "↑ " & GetAttribut(noeud, "heure"), Color.LightBlue, 8, FontStyle.Bold, StringAlignment.Near, 150, 28)
        Else
          DrawTxt(G, 30, Y, "↓ " & GetAttribut(noeud, "heure"), Color.SteelBlue, 8, FontStyle.Bold, StringAlignment.Near, 150, 28)
        End If
        ' Height and coef sit at fixed x 180 and 320; coef is drawn only when present.
        DrawTxt(G, 180, Y, GetAttribut(noeud, "hauteur") & " m", Color.White, 8, FontStyle.Regular, StringAlignment.Near, 140, 28)
        If GetAttribut(noeud, "coef") <> "" Then DrawTxt(G, 320, Y, "coef " & GetAttribut(noeud, "coef"), Color.LightGray, 7, FontStyle.Regular, StringAlignment.Near, 150, 28)
        Y += 28
      Next
      G.Dispose()
      SaveMe()
    Else
      DrawTxt(G, 0, 100, pocketwindV4.langage.TXT(43), Color.Red, 8)
      DrawTxt(G, 0, 130, pocketwindV4.langage.TXT(44))
      DrawTxt(G, 0, 160, pocketwindV4.langage.TXT(45))
      DrawTxt(G, 0, 190, pocketwindV4.langage.TXT(46))
      G.Dispose()
    End If
  End Sub
  ''' <summary>
  ''' Placeholder screen. Existe True shows a progress title. False shows a cancellation notice
  ''' ending with the screen name and both parameters joined by '/'. Nothing is saved.
  ''' </summary>
  Public Sub noscreen(ByVal Existe As Boolean)
    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)
    If Existe = True Then
      DrawTitre(G, 0, 0, OriginalWidth, "Creation de l'écran en cours...")
    Else
      DrawTitre(G, 0, 0, OriginalWidth, "Pas d'écran disponible")
      DrawTxt(G, 0, 50, "Création annulée", Color.Red, 7, FontStyle.Bold, StringAlignment.Center, ScreenWidth)
      DrawTxt(G, 0, 80, "l'écran demandé n'est pas disponible.", Color.White, 6,,, ScreenWidth)
      DrawTxt(G, 0, 100, "le programmeur a encore du travail !", Color.White, 6,,, ScreenWidth)
      DrawTxt(G, 0, 120, lecran & "/" & Lparam1 & "/" & Lparam2, Color.Gray, 5,,, ScreenWidth)
    End If
    G.Dispose()
  End Sub
  ''' <summary>
  ''' Ranking by wind (row 3), highest first, with unit text 26. The bitmap is saved afterwards even
  ''' when the data file is missing.
  ''' </summary>
  Public Sub airhpvent()

    airhitparade(BMP, pocketwindV4.langage.TXT(30), 3, pocketwindV4.langage.TXT(26), -1)
    SaveMe()
  End Sub
  ''' <summary>
  ''' Ranking by temperature (row 4), highest first, with unit '°' plus Configuration.temp.
  ''' </summary>
  Public Sub airhpchaud()

    airhitparade(BMP, pocketwindV4.langage.TXT(31), 4, "°" & Configuration.temp, -1)
    SaveMe()
  End Sub
  ''' <summary>
  ''' Same temperature ranking, lowest first (SensTri 1).
  ''' </summary>
  Public Sub airhpfroid()

    airhitparade(BMP, pocketwindV4.langage.TXT(32), 4, "°" & Configuration.temp, 1)
    SaveMe()
  End Sub
  ''' <summary>
  ''' Ranks airports from xml\airfrance.xml by wind or temperature and draws up to fifteen bars into
  ''' LeBitmapCible. champdetri picks the Airportinfos row to sort on (3 wind, 4 temperature), and
  ''' SensTri −1 sorts descending and 1 ascending. The caller saves the bitmap.
  ''' </summary>
  Public Sub airhitparade(ByVal LeBitmapCible As Bitmap, ByVal TitreEcran As String, ByVal champdetri As Integer, ByVal unite As String, ByVal SensTri As Integer)
    ' Bar is the value that fills the full 470-pixel bar: 50 for wind, 30 for temperature. The two
    ' colours are the ends of the gradient drawn under each bar.
    Dim Bar As Integer = CType(IIf(champdetri = 3, 50, 30), Integer)
    Dim couleur1 As Color = CType(IIf(champdetri = 3, Color.DarkBlue, Color.Blue), Color)
    Dim couleur2 As Color = CType(IIf(champdetri = 3, Color.Blue, Color.OrangeRed), Color)

    Dim G As Graphics
    G = Graphics.FromImage(LeBitmapCible)
    G.Clear(CouleurFond)

    DrawTitre(G, 0, 0, OriginalWidth, TitreEcran)
    Dim i, j As Integer
    Dim tampon As String
    Dim NomDeFichier As String = cheminCourant & "\xml\airfrance.xml"
    Dim nodeListairport As XmlNodeList
    If System.IO.File.Exists(NomDeFichier) Then
      ' Rows 1 to 4 hold code, city, wind and temperature. The slots are in the second index
      ' because ReDim Preserve can only resize the last dimension.
      Dim Airportinfos(5, 0) As Object
      Dim xml As New XmlDocument
      xml.Load(NomDeFichier)
      nodeListairport = xml.DocumentElement.GetElementsByTagName("aeroport")
      ' This leaves Count + 1 slots. Only airports with both temperature and wind filled take one,
      ' in order from slot 0.
      ReDim Preserve Airportinfos(5, nodeListairport.Count)
      For Each noeud As XmlNode In nodeListairport
        If Not (noeud.Attributes("temperature").Value = "" Or noeud.Attributes("vent").Value = "") Then
          Airportinfos(1, i) = noeud.Attributes("code").Value
          Airportinfos(2, i) = noeud.Attributes("ville").Value
          Airportinfos(3, i) = noeud.Attributes("vent").Value
          Airportinfos(4, i) = noeud.Attributes("temperature").Value
          i += 1
        End If
      Next

      ' Bubble sort over the i slots filled above; the unfilled ones stay at the end. Only rows 1
      ' to 4 are swapped.
      Dim nbaeroports As Integer = i
      For i = 0 To nbaeroports - 1
        For j = 0 To nbaeroports - 2
          ' Values are compared as Integers. With SensTri −1 a pair is swapped when the left one
          ' is smaller, giving largest first; winds 12, 25 become 25, 12.
          If (CType(Airportinfos(champdetri, j), Integer) < CType(Airportinfos(champdetri, j + 1), Integer) And SensTri = -1) Or (CType(Airportinfos(champdetri, j), Integer) > CType(Airportinfos(champdetri, j + 1), Integer) And SensTri = 1) Then
            'inverser les valeurs
            For k As Integer = 1 To 4
              tampon = CType(Airportinfos(k, j), String)
              Airportinfos(k, j) = Airportinfos(k, j + 1)
              Airportinfos(k, j + 1) = tampon
            Next
          End If
        Next
      Next
      Dim rect As Rectangle
      ' Only the first 15 ranked slots are drawn, and no more than the array holds; an empty slot
      ' draws nothing. Slot i goes at y = (i - 1) × 30 + 73, so slot 0 sits at 43.
      For i = 0 To Math.Min(14, UBound(Airportinfos, 2))

        If Not IsNothing(Airportinfos(1, i)) Then
          rect = New Rectangle(5, (i - 1) * 30 + 73, 470, 28)
          GradientFill.Fill(G, rect, couleur1, couleur2, GradientFill.FillDirection.LeftToRight)
          G.DrawRectangle(New Pen(Color.Black), rect)
          ' The gradient spans the whole 470 pixels, and a dark block covers the part beyond the
          ' value. With Bar 50 and wind 20, each unit is 9.4 pixels, so the block is 9.4 × 30 =
          ' 282 wide from x 193, leaving 188 pixels of gradient.
          rect = New Rectangle(CInt(475 - ((470 / Bar) * (Bar - Airportinfos(champdetri, i)))), (i - 1) * 30 + 73, CInt((470 / Bar) * (Bar - Airportinfos(champdetri, i))), 28)

          G.FillRectangle(New SolidBrush(Color.FromArgb(30, 30, 30)), rect)
          G.DrawRectangle(New Pen(Color.Black), rect)
          ' A dark outline one pixel inside the visible gradient part, width value × 470 / Bar −
          ' 2.
          rect = New Rectangle(6, (i - 1) * 30 + 73 + 1, CInt((470 / Bar) * Airportinfos(champdetri, i) - 2), 26)
          G.DrawRectangle(New Pen(Color.FromArgb(30, 30, 30)), rect)

          DrawTxt(G, 10, (i - 1) * 30 + 73, CStr(Airportinfos(2, i)), Color.White, 7, FontStyle.Regular, StringAlignment.Near, ScreenWidth, 30)

          ' The city is left-aligned and '(value unit )' right-aligned on the same row. The value
          ' is coloured by CouleurVent for wind and by CouleurTemp otherwise.
          If champdetri = 3 Then

            DrawTxt(G, 10, (i - 1) * 30 + 73, "(" & CStr(Airportinfos(champdetri, i)) & " " & unite & " )", CouleurVent(CStr(Airportinfos(champdetri, i))), 6, FontStyle.Regular, StringAlignment.Far, ScreenWidth - 20, 30)
          Else

            DrawTxt(G, 10, (i - 1) * 30 + 73, "(" & CStr(Airportinfos(champdetri, i)) & " " & unite & " )", CouleurTemp(CStr(Airportinfos(champdetri, i))), 6, FontStyle.Regular, StringAlignment.Far, ScreenWidth - 20, 30)
          End If
        End If

      Next

      G.Dispose()

    Else

      DrawTxt(G, 0, 100, pocketwindV4.langage.TXT(43), Color.Red, 8)
      DrawTxt(G, 0, 130, pocketwindV4.langage.TXT(44))
      DrawTxt(G, 0, 160, pocketwindV4.langage.TXT(45))
      DrawTxt(G, 0, 190, pocketwindV4.langage.TXT(46))
      G.Dispose()
    End If
  End Sub
  ''' <summary>
  ''' About screen. The version goes in the title and the 'about' skin is centred at y 50 on a white
  ''' box. The text lines are placed at offsets from the logo's height, so a taller logo moves every
  ''' line down. Nothing is saved.
  ''' </summary>
  Public Sub About()
    Dim G As Graphics
    G = Graphics.FromImage(BMP)
    G.Clear(CouleurFond)

    DrawTitre(G, 0, 0, OriginalWidth, "A propos de pocketwind " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString)
    Dim pocketwindlogo As Bitmap = Skin.getskin("about")

    DrawBox("white", G, 0, 40, OriginalWidth, 300)
    G.DrawImage(pocketwindlogo, CInt((OriginalWidth - pocketwindlogo.Width) / 2), 50)
    DrawTxt(G, 20, 60 + pocketwindlogo.Height + 0, "PocketWind est un logiciel permettant d'obtenir la météo", Color.Black, 6,,, ScreenWidth - 40)
    DrawTxt(G, 20, 60 + pocketwindlogo.Height + 20, "dans le monde entier grâce aux informations en provenance", Color.Black, 6,,, ScreenWidth - 40)
    DrawTxt(G, 20, 60 + pocketwindlogo.Height + 40, "des sites weatherchannel, NNOA et météo France et des", Color.Black, 6,,, ScreenWidth - 40)
    DrawTxt(G, 20, 60 + pocketwindlogo.Height + 60, "relevés TAF et METAR fournies par les aéroports.", Color.Black, 6,,, ScreenWidth - 40)


    DrawTxt(G, 20, 60 + pocketwindlogo.Height + 150, "Développé par Jean Dupont.", Color.Orange, 6, FontStyle.Bold,, ScreenWidth - 40)
    DrawTxt(G, 20, 60 + pocketwindlogo.Height + 200, "www.meteo-vent.example", Color.White, 9,,, ScreenWidth - 40)
    G.Dispose()
    pocketwindlogo.Dispose()
    pocketwindlogo = Nothing
  End Sub
  ''' <summary>
  ''' Keeps a most-recent-first list of viewed cities: codes starting with 'FR' go to
  ''' config\historique.xml and all others to config\historiquew.xml.
  ''' </summary>
  Private Sub AddHistorique(ByVal code As String, ByVal ville As String)

    Dim xmlH As New XmlDocument
    Dim xml As New xmlfile
    Dim XmlNodeNow As XmlElement = Nothing
    Dim fichier As String
    ' InStr returns 1 only when the code starts with 'FR'; a code with 'FR' further in goes to the
    ' second file.
    If InStr(code, "FR") = 1 Then fichier = "\config\historique.xml" Else fichier = "\config\historiquew.xml"
    If xml.load(fichier) Then
      xmlH = xml.getxml
    Else
      ' When the file cannot be loaded, a fresh root is built with the current date and time as
      ' its date attribute.
      xmlH.LoadXml("<root date='" & Now & "'></root>")
    End If
    Dim racine As XmlNode = xmlH.DocumentElement
    Dim nodeListNow As XmlNodeList
    nodeListNow = xmlH.GetElementsByTagName("ville")
    Dim noeud As XmlNode
    ' Any entry with the same code is removed from the root first, so each city appears once.
    ' Codes are unique and the node list is live, so the loop ends there.
    For Each noeud In nodeListNow
      If noeud.Attributes("code").Value = code Then
        Try
          racine.RemoveChild(noeud)
          Exit For

        Catch ex As Exception
          ' A failed removal returns without saving, leaving the file as it was.
          Exit Sub

        End Try

      End If

    Next

    ' The new entry always gets numero 1 and goes in front of the first child, so the newest city
    ' comes first; older entries keep the numero they already had.
    XmlNodeNow = xmlH.CreateElement("ville")
    XmlNodeNow.SetAttribute("numero", 1)
    XmlNodeNow.SetAttribute("code", code)
    XmlNodeNow.SetAttribute("ville", ville)
    racine.InsertBefore(XmlNodeNow, racine.FirstChild)
    ' Saved through the same xmlfile instance used for loading, whether or not the load succeeded.
    xml.SaveTo(xmlH)
    xml = Nothing
    xmlH = Nothing


  End Sub
  ''' <summary>
  ''' Maps a speed string to a colour: above 30 red, above 20 orange-red, above 12 lime, else white.
  ''' So '25' gives orange-red and '0' white. Empty or non-numeric text returns Nothing
  ''' (Color.Empty); the &lt;&gt; Nothing checks elsewhere in the class use this to skip drawing and
  ''' the CInt that follows.
  ''' </summary>
  Private Function CouleurVent(ByVal V As String) As Color
    CouleurVent = Nothing

    If V <> "" And IsNumeric(V) Then
      ' CType rounds a decimal string to the nearest integer, halves going to the even one, before
      ' the thresholds apply; '12.5' becomes 12 and stays white.
      Dim i As Integer = CType(V, Integer)

      If i > 30 Then
        CouleurVent = Color.Red
      Else
        If i > 20 Then
          CouleurVent = Color.OrangeRed
        Else
          If i > 12 Then
            CouleurVent = Color.Lime
          Else
            CouleurVent = Color.White
          End If
        End If
      End If
    End If
  End Function
  ''' <summary>
  ''' Temperature bands: 0 or below aqua, below 10 light blue, below 25 light grey, 25 and above
  ''' gold. So '9' gives light blue and '10' light grey. Empty or non-numeric input returns Nothing
  ''' (Color.Empty).
  ''' </summary>
  Private Function CouleurTemp(ByVal T As String) As Color
    CouleurTemp = Nothing

    If T <> "" And IsNumeric(T) Then
      Dim i As Integer = CType(T, Integer)
      If i <= 0 Then
        CouleurTemp = Color.Aqua
      Else
        If i < 10 Then
          CouleurTemp = Color.LightBlue
        Else
          If i < 25 Then
            CouleurTemp = Color.LightGray
          Else
            CouleurTemp = Color.Gold
          End If
        End If
      End If
    End If
  End Function
  ''' <summary>
  ''' Source rectangle in the vent skin, made of 60 × 60 tiles. The column comes from the direction
  ''' in 22.5-degree sectors and the row from the speed band (below 12, below 20, below 30, 30 and
  ''' above). Example: sector '135' with speed '25' gives column 6, row 2, source (360, 120, 60,
  ''' 60). Either input empty gives a 0 × 0 rectangle.
  ''' </summary>
  Private Function GetRectangleVent(ByVal Secteur As String, ByVal Vent As String) As Rectangle
    'retourne le rectangle à dessiner de la souris où il faut
    'secteur= 0 Secteur= 1 :secteur/360
    'Vent=0 Vent=12 Vent=1: 3 vitesses
    Dim pl As Integer
    GetRectangleVent = New Rectangle(0, 0, 0, 0)
    If Not Secteur = "" And Not Vent = "" Then
      ' '360' is folded to 0 so that it shares column 0. Any value from 0 to 359 gives columns 0
      ' to 15 through Int(degrees / 22.5), e.g. 359 gives 15.
      If Secteur = "360" Then Secteur = 0
      Secteur = Int(CType(Secteur, Integer) / 22.5)
      ' The speed is converted with CType here, so it must be numeric text.
      Dim i As Integer = CType(Vent, Integer)
      If i < 12 Then
        pl = 0
      Else
        If i < 20 Then
          pl = 1
        Else
          If i < 30 Then
            pl = 2
          Else
            pl = 3
          End If
        End If
      End If
      GetRectangleVent = New Rectangle(CType(Secteur, Double) * 60, pl * 60, 60, 60)


    End If
  End Function
  ''' <summary>
  ''' Draws a highlighted title straight onto Form1 through a temporary Graphics, bypassing BMP; the
  ''' Using disposes that Graphics at the end.
  ''' </summary>
  Private Sub Wait(ByVal txt As String)
    Using gTitre As Graphics = Form1.CreateGraphics
      dessin.DrawTitreHilight(gTitre, 0, 0, OriginalWidth, txt)
    End Using
  End Sub
  ''' <summary>
  ''' Returns the attribute text with commas replaced by SeparateurDecimal, for the CType
  ''' conversions to Double elsewhere. A missing attribute or a Nothing node yields an empty string.
  ''' </summary>
  Private Function GetAttribut(ByVal noeud As XmlNode, ByVal NomAttribut As String) As String
    Dim res As String = ""
    Try
      res = noeud.Attributes(NomAttribut).Value
      res = Replace(res, ",", SeparateurDecimal)

    Catch ex As Exception

    End Try
    Return res
  End Function
  ''' <summary>
  ''' Returns the InnerText of the first node matching the XPath, with commas changed to dots. No
  ''' match makes SelectSingleNode return Nothing, and the exception from reading it is caught, so
  ''' absent data reads as an empty string.
  ''' </summary>
  Private Function VGetXMLvalue(ByVal xmldoc As XmlDocument, ByVal chemin As String) As String
    Dim res As String

    Try
      res = xmldoc.SelectSingleNode(chemin).InnerText
      res = Replace(res, ",", ".")
    Catch ex As Exception
      res = ""
    End Try
    Return res
  End Function
  ''' <summary>
  ''' Writes BMP as a PNG to cheminCourant\generated\, named from the screen name followed by both
  ''' parameters, with '\' swapped for the platform's directory separator. Example: screen 'ville'
  ''' with parameters 'P1' and '5' gives villeP15.png.
  ''' </summary>
  Private Sub SaveMe()

    BMP.Save((cheminCourant & "\generated\" & lecran & Lparam1 & Lparam2 & ".png").Replace("\"c, IO.Path.DirectorySeparatorChar), ImageFormat.Png)

  End Sub

End Class
