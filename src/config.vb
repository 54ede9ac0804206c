''' <summary>
''' Edits the application's XML settings and cleans its working folders. UpdateFavori loads
''' favoris.xml through xmlfile, rewrites the favori element whose numero matches or appends a new
''' one, saves, and then removes the generated home image and the xml copy of the favourites.
''' SaveConfig sets one attribute on matching child elements of every section element in config.xml,
''' and ends the application when the file is missing or cannot be written. Nettoyage deletes files
''' from the generated and xml folders by name or by days since last access.
''' </summary>
Public Class config
    Public Sub UpdateFavori(ByVal Numero As String, ByVal CodeVille As String, ByVal NomVille As String)
        Dim xmlC As xmlfile
        Dim xml As New System.Xml.XmlDocument

        ' chercher le num du Favori à mettre à jour
        '------------------------------------------
        Dim racine As System.Xml.XmlNode
        Dim NouveauFavori As System.Xml.XmlElement = Nothing
        Dim Listenoeud As System.Xml.XmlNodeList
        Dim ok As Boolean

        xmlC = New xmlfile
        ok = False
        ' When the load fails nothing is saved, but the two files below are still deleted.
        If xmlC.load("\config\favoris.xml") Then
            xml = xmlC.getxml

            racine = xml.DocumentElement
            Listenoeud = xml.GetElementsByTagName("favori")

            Dim favori As System.Xml.XmlNode
            For Each favori In Listenoeud
                ' numero is compared as a number, so an attribute of "01" matches "1". Every
                ' favori with that number is updated, and a new element is appended only when none
                ' matched.
                If CInt(favori.Attributes("numero").Value) = Numero Then
                    favori.Attributes("code").Value = CodeVille
                    favori.Attributes("ville").Value = NomVille
                    ok = True
                End If
            Next
            If Not ok Then
                NouveauFavori = xml.CreateElement("favori")
                NouveauFavori.SetAttribute("numero", Numero)
                NouveauFavori.SetAttribute("code", CodeVille)
                NouveauFavori.SetAttribute("ville", NomVille)
                racine.AppendChild(NouveauFavori)

            End If

            xmlC.SaveTo(xml)
        End If
        If IO.File.Exists(cheminCourant & "\generated\accueil.png") Then
            IO.File.Delete(cheminCourant & "\generated\accueil.png")
        End If
        If IO.File.Exists(cheminCourant & "\xml\favoris.xml") Then
            IO.File.Delete(cheminCourant & "\xml\favoris.xml")
        End If

    End Sub

    Public Sub SaveConfig(ByVal section As String, ByVal champ As String, ByVal attribut As String, ByVal Valeur As String)
        Dim noeud As System.Xml.XmlNode
        Dim xml As New System.Xml.XmlDocument
        Dim pathconfig As String = cheminCourant & "\config\config.xml"

        Dim racine As System.Xml.XmlNode
        Dim Listenoeud As System.Xml.XmlNodeList

        If IO.File.Exists(pathconfig) Then
            xml.Load(pathconfig)
        Else
            MsgBox("Fichier config.xml introuvable", MsgBoxStyle.Critical, "Fichier manquant")
            Application.Exit()
            Exit Sub
        End If

        ' Each element named section is searched, and within it each direct child named champ gets
        ' the attribute set. When nothing matches, the file is still rewritten unchanged.
        Listenoeud = xml.DocumentElement.GetElementsByTagName(section)
        For Each racine In Listenoeud
            For Each noeud In racine
                If noeud.Name = champ Then
                    noeud.Attributes(attribut).Value = Valeur
                End If
            Next
        Next

        ' sauvegarder le fichier config.xml dans le répertoire config ; le nouveau fichier ne
        ' remplace l'ancien qu'une fois écrit
        '------------------------------------------------------------

        Try
            ' Passing Nothing as the encoding makes the writer use UTF-8. A failure anywhere in
            ' this block, including the delete or the move, ends the application.
            Using sEnregistrerXML As Xml.XmlTextWriter = New Xml.XmlTextWriter(pathconfig & ".new", Nothing)
                sEnregistrerXML.Formatting = System.Xml.Formatting.Indented
                xml.Save(sEnregistrerXML)
            End Using
            If IO.File.Exists(pathconfig) Then
                IO.File.Delete(pathconfig)
            End If
            IO.File.Move(pathconfig & ".new", pathconfig)
        Catch ex As Exception
            MsgBox("Impossible d'enregistrer le fichier config.xml dans le répertoire config. Pocketwind va se fermer.", MsgBoxStyle.Critical, "Erreur d'initialisation")
            Application.Exit()
        End Try

    End Sub


    Public Sub Nettoyage(ByVal ImagesSeulement As Boolean, ByVal PreserveMenus As Boolean, ByVal nbjours As Integer)

        ' Vider le répertoire generated
        '------------------------------------
        Dim MonDir As IO.DirectoryInfo = New IO.DirectoryInfo(cheminCourant & "\generated")
        Dim MesFichiers() As IO.FileInfo = MonDir.GetFiles("*.*")

        Dim MonFichier As IO.FileInfo
        For Each MonFichier In MesFichiers
            ' With PreserveMenus set, only files whose name begins with "menu" are kept. All
            ' others go regardless of age. Without it, only files nbjours old or more go.
            If PreserveMenus Then
                If Not InStr(MonFichier.Name, "menu") = 1 Then
                    MonFichier.Delete()
                End If
            Else
                ' With nbjours 0, every file accessed at or before now is removed; larger values
                ' keep files accessed within that many days.
                If DateDiff(DateInterval.Day, MonFichier.LastAccessTime, Now) >= nbjours Then
                    MonFichier.Delete()
                End If
            End If

        Next

        ' nettoyer le répertoire xml
        '----------------------------------
        If Not ImagesSeulement Then
            ' The xml folder is pruned by age only, with no menu exception, and is skipped
            ' entirely when ImagesSeulement is True.
            MonDir = New IO.DirectoryInfo(cheminCourant & "\xml")
            MesFichiers = MonDir.GetFiles("*.*")
            For Each MonFichier In MesFichiers
                If DateDiff(DateInterval.Day, MonFichier.LastAccessTime, Now) >= nbjours Then
                    MonFichier.Delete()
                End If

            Next
        End If
    End Sub
End Class
