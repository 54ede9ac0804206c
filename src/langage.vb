''' <summary>
''' Loads one language's strings from an XML file into four lists, returns them by zero-based
''' position, and names days and months from built-in tables. LangageCourant selects both the
''' element name initlangage reads and the table row LangageCourant - 1, so 1 gives the first
''' (French) row. initlangage must run before TXT, BTXT, ETXT or CTXT, because until then each list
''' is empty and any index throws.
''' </summary>
Module langage
    ''' <summary>
    ''' Each list keeps the document order of matching language elements, so callers' numbers follow
    ''' the XML file's order.
    ''' </summary>
    Private textes As ArrayList = New ArrayList
    Private Boutons As ArrayList = New ArrayList
    Private Erreurs As ArrayList = New ArrayList
    Private Configs As ArrayList = New ArrayList
    ''' <summary>
    ''' Sunday fills columns 0 and 7 so both DayOfWeek (Sunday = 0) and a Monday-based DatePart
    ''' weekday (Sunday = 7) land on it.
    ''' </summary>
    Private Jours As String(,) = New String(,) {{"Dimanche", "Lundi", "Mardi", "Mercredi", "Jeudi", "Vendredi", "Samedi", "Dimanche"}, {"Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday"}, {"Domingo", "Lunes", "Martes", "Miércoles", "Jueves", "Viernes", "Sábado", "Domingo"}, {"Sonntag", "Montag", "Dienstag", "Mittwoch", "Donnerstag", "Freitag", "Samstag", "Sonntag"}}
    ''' <summary>
    ''' Columns start at January = 0, so March, month 3, reads column 2.
    ''' </summary>
    Private Mois As String(,) = New String(,) {{"janvier", "février", "mars", "avril", "mai", "juin", "juillet", "aout", "septembre", "octobre", "novembre", "décembre"}, {"january", "february", "march", "april", "may", "june", "july", "august", "september", "october", "november", "december"}, {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}, {"Januar", "Februar", "März", "April", "Mai", "Juni", "Juli", "August", "September", "Oktober", "November", "Dezember"}}

    ReadOnly Property TXT(ByVal numero As Integer) As String
        Get
            Return textes.Item(numero)
        End Get
    End Property
    ''' <summary>
    ''' Retourn le Nom du jour sur base de la numero du jour en semaine ecoule, Donc Lundi = 1
    ''' </summary>
    Public Function NomDuJour(ByVal NumJourSemaine As Integer) As String
        ' Values 0 and 7 both give Sunday; anything outside 0 to 7 throws
        ' IndexOutOfRangeException.
        Return Jours(LangageCourant - 1, NumJourSemaine)
    End Function
    Function JourSemaine(Optional ByVal AddJourToToday As Integer = 0) As String
        ' The offset shifts from today, so -1 gives yesterday's name and 7 gives today's again.
        Return Jours(LangageCourant - 1, Date.Today.AddDays(AddJourToToday).DayOfWeek)
    End Function
    Public Function JourSemaine(ByVal LaDate As DateTime)
        ' DatePart with FirstDayOfWeek.Monday returns 1 for Monday through 7 for Sunday; with no
        ' declared return type the name comes back as Object.
        Return Jours(LangageCourant - 1, DatePart(DateInterval.Weekday, LaDate, FirstDayOfWeek.Monday))
    End Function
    Public Function MoisAnnee(ByVal LaDate As DateTime)
        Return Mois(LangageCourant - 1, (DatePart(DateInterval.Month, LaDate, FirstDayOfWeek.Monday) - 1))
    End Function
    Public Function BTXT(ByVal numero As Integer) As String
        Return Boutons.Item(numero)
    End Function
    Public Function ETXT(ByVal numero As Integer) As String
        Return Erreurs.Item(numero)
    End Function
    Public Function CTXT(ByVal numero As Integer) As String
        Return Configs.Item(numero)
    End Function
    Public Sub initlangage()
        Dim fichierLangue As New xmlfile
        Dim xmlnew As New Xml.XmlDocument
        Dim node As Xml.XmlNodeList
        Dim child1 As Xml.XmlNode
        Dim child2 As Xml.XmlNode
        Dim child3 As Xml.XmlNode
        Dim langval As String = ""
        ' Any other value leaves langval empty, and since no element name is empty, all four lists
        ' then stay empty.
        Select Case moduleglobal.LangageCourant
            Case Constantes.enumlangage.langage_francais
                langval = "FR"
            Case Constantes.enumlangage.langage_americain
                langval = "US"
            Case Constantes.enumlangage.langage_espagnol
                langval = "ES"
            Case Constantes.enumlangage.langage_allemand
                langval = "DE"
        End Select
        If fichierLangue.load("\config\langage.xml") = True Then
            xmlnew = fichierLangue.getxml
            ' GetElementsByTagName matches texte at any depth; each child entry adds its
            ' grandchildren named after the language, so an entry lacking one adds nothing and
            ' shifts later indexes down.
            node = xmlnew.DocumentElement.GetElementsByTagName("texte")
            For Each child1 In node
                For Each child2 In child1.ChildNodes
                    For Each child3 In child2.ChildNodes
                        If child3.Name = langval Then
                            ' InnerXml keeps markup, so an entity written as &amp; comes back as
                            ' that text.
                            textes.Add(child3.InnerXml)
                        End If
                    Next
                Next
            Next
            ' The lists are only appended to, so a second initlangage call adds another copy after
            ' the first and existing indexes keep their earlier text.
            node = xmlnew.DocumentElement.GetElementsByTagName("boutons")
            For Each child1 In node
                For Each child2 In child1.ChildNodes
                    For Each child3 In child2.ChildNodes
                        If child3.Name = langval Then
                            Boutons.Add(child3.InnerXml)
                        End If
                    Next
                Next
            Next
            node = xmlnew.DocumentElement.GetElementsByTagName("erreurs")
            For Each child1 In node
                For Each child2 In child1.ChildNodes
                    For Each child3 In child2.ChildNodes
                        If child3.Name = langval Then
                            Erreurs.Add(child3.InnerXml)
                        End If
                    Next
                Next
            Next
            node = xmlnew.DocumentElement.GetElementsByTagName("config")
            For Each child1 In node
                For Each child2 In child1.ChildNodes
                    For Each child3 In child2.ChildNodes
                        If child3.Name = langval Then
                            Configs.Add(child3.InnerXml)
                        End If
                    Next
                Next
            Next
        Else
            ' Application.Exit asks the message loops to close and returns, so the caller keeps
            ' running with empty lists.
            MsgBox("language.xml file is missing...", MsgBoxStyle.Critical)
            Application.Exit()
        End If
    End Sub
End Module
