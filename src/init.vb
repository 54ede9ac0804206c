Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml
Public Class init
    ''' <summary>
    ''' FILE_DEVICE_HAL, FILE_ANY_ACCESS and METHOD_BUFFERED are instance fields, so the control
    ''' code below is built again for each new instance, from these values.
    ''' </summary>
    Private FILE_DEVICE_HAL As Integer = &H101
    Private FILE_ANY_ACCESS As Integer = &H0
    Private METHOD_BUFFERED As Integer = &H0
    ''' <summary>
    ''' The device type goes into bits 16 and up, access into bits 14-15, function 21 into bits 2-13
    ''' and the method into bits 0-1. For example, &amp;H101 &lt;&lt; 16 = &amp;H1010000 and 21
    ''' &lt;&lt; 2 = &amp;H54, which gives &amp;H01010054.
    ''' </summary>
    Private IOCTL_HAL_GET_DEVICEID As Integer = ((FILE_DEVICE_HAL) << 16) Or ((FILE_ANY_ACCESS) << 14) Or ((21) << 2) Or (METHOD_BUFFERED)

    ''' <summary>
    ''' This is the Windows CE kernel entry point. The output array is filled in place, and
    ''' BytesReturned receives the count written. SetLastError keeps the native error code available
    ''' after a False return.
    ''' </summary>
    <DllImport("coredll.dll", EntryPoint:="KernelIoControl", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function KernelIoControl(ByVal IoControlCode As Integer, ByVal InputBuffer As IntPtr, ByVal InputBufferSize As Integer, ByVal OutputBuffer() As Byte, ByVal OutputBufferSize As Integer, ByRef BytesReturned As Integer) As Boolean
    End Function
    ''' <summary>
    ''' Constructing the class runs the whole start-up sequence synchronously, including drawing
    ''' progress text on Form1, so Form1 must already be usable.
    ''' </summary>
    Public Sub New()
        Initialisation()
    End Sub

    Private Sub Initialisation()
        ' Screens taller than 640 pixels get 8 favourite slots and others get 6. This count is the
        ' default written into a new or upgraded config, and ConfigXMLtoVAR later replaces it when
        ' the file holds a favoris entry.
        If ScreenHeight > 640 Then
            Configuration.favoris = 8
        Else
            Configuration.favoris = 6
        End If
        ' Echelle is clamped to at most 1, and smaller values are kept as they are.
        If Echelle > 1 Then
            Echelle = 1
        End If
        InitInfo("Screen : " & Screen.PrimaryScreen.WorkingArea.Width & " par " & Screen.PrimaryScreen.WorkingArea.Height)
        Dim monXML As New System.Xml.XmlDocument
        Dim monfich As New xmlfile
        DateFinFree = "01/01/11"
        ' GetDeviceID returns Nothing when the kernel call fails. The id is read before the config
        ' because the stored user is matched against it.
        UserDevice = GetDeviceID()

        'verification de la présence du fichier de config, sinon on le créer
        If monfich.load("\config\config.xml") = False Then
            ' The default document has two sections. config holds user settings as valeur
            ' attributes, and internal holds language, server and user identity. Its element names
            ' are the keys that ConfigXMLtoVAR and the loops below switch on.
            Dim root As XmlNode
            Dim element As XmlElement
            Dim config As XmlElement
            Dim internal As XmlElement
            monXML.LoadXml("<root infos='Configuration Pocketwind 404'></root>")
            root = monXML.DocumentElement 'on se place sur la racine
            config = monXML.CreateElement("config")
            root.AppendChild(config)

            element = monXML.CreateElement("autocnx")
            element.SetAttribute("valeur", "0")
            config.AppendChild(element)
            element = monXML.CreateElement("autodcnx")
            element.SetAttribute("valeur", "0")
            config.AppendChild(element)
            element = monXML.CreateElement("doubleclick")
            element.SetAttribute("valeur", "0")
            config.AppendChild(element)
            element = monXML.CreateElement("cleaning")
            element.SetAttribute("valeur", "1")
            config.AppendChild(element)
            element = monXML.CreateElement("autoupdate")
            element.SetAttribute("valeur", "7")
            config.AppendChild(element)
            element = monXML.CreateElement("data")
            element.SetAttribute("valeur", "60")
            config.AppendChild(element)
            element = monXML.CreateElement("vent")
            element.SetAttribute("valeur", "NDS")
            config.AppendChild(element)
            element = monXML.CreateElement("temp")
            element.SetAttribute("valeur", "C")
            config.AppendChild(element)
            element = monXML.CreateElement("gps")
            element.SetAttribute("valeur", "3")
            config.AppendChild(element)
            element = monXML.CreateElement("azerty")
            element.SetAttribute("valeur", "1")
            config.AppendChild(element)
            element = monXML.CreateElement("son")
            element.SetAttribute("valeur", "0")
            config.AppendChild(element)
            element = monXML.CreateElement("vibreur")
            element.SetAttribute("valeur", "1")
            config.AppendChild(element)
            element = monXML.CreateElement("km")
            element.SetAttribute("valeur", "10")
            config.AppendChild(element)
            element = monXML.CreateElement("favoris")
            ' This uses the screen-dependent count chosen above, so a new file on a tall screen
            ' starts with 8.
            element.SetAttribute("valeur", Configuration.favoris)
            config.AppendChild(element)


            internal = monXML.CreateElement("internal")
            root.AppendChild(internal)

            element = monXML.CreateElement("langue")
            element.SetAttribute("numero", "")
            internal.AppendChild(element)
            element = monXML.CreateElement("serveur")
            element.SetAttribute("numero", "1")
            internal.AppendChild(element)
            ' Empty email, licence and id mean no registered user. The id is compared to the
            ' device id on every start.
            element = monXML.CreateElement("user")
            element.SetAttribute("email", "")
            element.SetAttribute("licence", "")
            element.SetAttribute("id", "")
            internal.AppendChild(element)
            ' The file is saved at once so that the load that follows reads this default document
            ' back.
            monfich.SaveTo(monXML)
        End If

        ' This becomes True only when a serveur child exists under config.
        Dim ServeurTrouve As Boolean = False
        ' This runs whether the file already existed or was just created. If the load still fails,
        ' the licence and settings steps are skipped and those globals are not assigned here.
        If monfich.load("\config\config.xml") Then
            InitInfo("Checking licence...")
            monXML = monfich.getxml
            Dim nodelist As XmlNodeList = monXML.DocumentElement.GetElementsByTagName("internal")
            ' GetElementsByTagName searches all descendants, so every internal element anywhere in
            ' the document is read.
            For Each internal As XmlNode In nodelist

                For Each element As XmlNode In internal
                    Select Case element.Name
                        Case "user"
                            UserEmail = element.Attributes("email").Value
                            UserLicence = element.Attributes("licence").Value
                            ' A licence stored with another device id is discarded by blanking
                            ' email and licence. Because VB treats Nothing and an empty string as
                            ' equal, a device whose id could not be read matches an empty stored
                            ' id.
                            If element.Attributes("id").Value <> UserDevice Then
                                UserEmail = ""
                                UserLicence = ""
                            End If

                        Case "langue"
                            If element.Attributes("numero").Value = "" Then
                                LangageCourant = 0
                            Else
                                ' CInt throws on a non-numeric value, which would abort
                                ' initialisation.
                                LangageCourant = CInt(element.Attributes("numero").Value)
                            End If
                    End Select
                Next
            Next

            ' Only children of config are examined, so the serveur written under internal by the
            ' default file does not count. When none is found, a serveur with numero 1 is appended
            ' to the first config element and the file is saved.
            nodelist = monXML.DocumentElement.GetElementsByTagName("config")
            For Each config As XmlNode In nodelist
                For Each element As XmlNode In config
                    Select Case element.Name
                        Case "serveur"
                            ServeurTrouve = True
                    End Select
                Next
            Next
            If ServeurTrouve = False Then
                Dim config As XmlElement = monXML.CreateElement("serveur")
                config.SetAttribute("numero", "1")
                nodelist(0).AppendChild(config)
                monfich.SaveTo(monXML)
            End If
            'verification des nouvelles valeurs ajouté au fur et a mesure des versions
            nodelist = monXML.DocumentElement.GetElementsByTagName("autodcnx")
            ' Each setting missing from the file is appended to the first config element, using
            ' the same default as a new file, and saved at once. This upgrades older files in
            ' place, and existing values are never modified.
            If nodelist.Count = 0 Then
                nodelist = monXML.DocumentElement.GetElementsByTagName("config")
                Dim config As XmlElement = monXML.CreateElement("autodcnx")
                config.SetAttribute("valeur", "0")
                nodelist(0).AppendChild(config)
                monfich.SaveTo(monXML)
            End If
            nodelist = monXML.DocumentElement.GetElementsByTagName("vibreur")
            If nodelist.Count = 0 Then
                nodelist = monXML.DocumentElement.GetElementsByTagName("config")
                Dim config As XmlElement = monXML.CreateElement("vibreur")
                config.SetAttribute("valeur", "1")
                nodelist(0).AppendChild(config)
                monfich.SaveTo(monXML)
            End If
            nodelist = monXML.DocumentElement.GetElementsByTagName("son")
            If nodelist.Count = 0 Then
                nodelist = monXML.DocumentElement.GetElementsByTagName("config")
                Dim config As XmlElement = monXML.CreateElement("son")
                config.SetAttribute("valeur", "0")
                nodelist(0).AppendChild(config)
                monfich.SaveTo(monXML)
            End If
            nodelist = monXML.DocumentElement.GetElementsByTagName("azerty")
            If nodelist.Count = 0 Then
                nodelist = monXML.DocumentElement.GetElementsByTagName("config")
                Dim config As XmlElement = monXML.CreateElement("azerty")
                config.SetAttribute("valeur", "1")
                nodelist(0).AppendChild(config)
                monfich.SaveTo(monXML)
            End If
            nodelist = monXML.DocumentElement.GetElementsByTagName("km")
            If nodelist.Count = 0 Then
                nodelist = monXML.DocumentElement.GetElementsByTagName("config")
                Dim config As XmlElement = monXML.CreateElement("km")
                config.SetAttribute("valeur", "10")
                nodelist(0).AppendChild(config)
                monfich.SaveTo(monXML)
            End If
            nodelist = monXML.DocumentElement.GetElementsByTagName("favoris")
            If nodelist.Count = 0 Then
                nodelist = monXML.DocumentElement.GetElementsByTagName("config")
                Dim config As XmlElement = monXML.CreateElement("favoris")
                ' This uses the same screen-dependent default as a newly created file.
                config.SetAttribute("valeur", Configuration.favoris)
                nodelist(0).AppendChild(config)
                monfich.SaveTo(monXML)
            End If

            ' UserEmail is non-empty only if the stored id matched this device above. In that case
            ' DateFinFree moves to ten days from now, replacing the fixed string assigned at
            ' start.
            If UserEmail <> "" Then
                DateFinFree = Now.AddDays(10) 'avec 10 de plus pour ne pas etre pris de cour
            End If

            InitInfo("Checking setup files...")
            nodelist = monXML.DocumentElement.GetElementsByTagName("config")
            ' Settings are copied into globals last, after all upgrades, so every expected key is
            ' present when it is read.
            ConfigXMLtoVAR(nodelist)
        End If
        ' Each folder is created under cheminCourant if it is absent, and a failure ends the
        ' application.
        CheckRep("config")
        CheckRep("generated")
        CheckRep("images")
        CheckRep("sons")
        CheckRep("xml")
        InitInfo("Checking favoris.xml...")
        ' Eight favori slots numbered 1 to 8 are always written, whether the screen gave 6 or 8
        ' favourites.
        If monfich.load("\config\favoris.xml") = False Then
            Dim root As XmlNode
            Dim element As XmlElement
            monXML = monfich.getxml
            ' LoadXml replaces whatever getxml returned, so the new document starts from this root
            ' alone.
            monXML.LoadXml("<root infos='Favoris Pocketwind'></root>")
            root = monXML.DocumentElement 'on se place sur la racine
            For i As Integer = 1 To 8
                element = monXML.CreateElement("favori")
                element.SetAttribute("numero", i)
                element.SetAttribute("code", "")
                element.SetAttribute("ville", "")
                root.AppendChild(element)
            Next

            monfich.SaveTo(monXML)
        End If
    End Sub

    ''' <summary>
    ''' Copies each known child of the given elements into globals. Flags are True only for the
    ''' exact string "1", so "true" or "01" read as False. data, gps, km, favoris and serveur go
    ''' through CInt and throw on non-numeric text. A known element without its attribute makes
    ''' Attributes(...) return Nothing, and .Value then throws. Unknown names are ignored.
    ''' </summary>
    Public Sub ConfigXMLtoVAR(ByVal element As XmlNodeList)
        For Each config As XmlNode In element
            For Each noeud As XmlNode In config
                Select Case noeud.Name
                    Case "autocnx"
                        Configuration.Autocnx = noeud.Attributes("valeur").Value = "1"
                    Case "autodcnx"
                        Configuration.Autodcnx = noeud.Attributes("valeur").Value = "1"
                    Case "cleaning"
                        Configuration.cleaning = noeud.Attributes("valeur").Value = "1"
                    Case "azerty"
                        Configuration.Azerty = noeud.Attributes("valeur").Value = "1"
                    Case "doubleclick"
                        Configuration.doubleclick = noeud.Attributes("valeur").Value = "1"
                    Case "son"
                        Configuration.son = noeud.Attributes("valeur").Value = "1"
                    Case "vibreur"
                        Configuration.vibreur = noeud.Attributes("valeur").Value = "1"
                    Case "data"
                        Configuration.data = CInt(noeud.Attributes("valeur").Value)
                    Case "gps"
                        Configuration.gps = CInt(noeud.Attributes("valeur").Value)
                    Case "km"
                        Configuration.km = CInt(noeud.Attributes("valeur").Value)
                    Case "vent"
                        Configuration.vent = noeud.Attributes("valeur").Value
                    Case "temp"
                        Configuration.temp = noeud.Attributes("valeur").Value
                    Case "favoris"
                        Configuration.favoris = CInt(noeud.Attributes("valeur").Value)
                    Case "serveur"
                        Configuration.serveur = CInt(noeud.Attributes("numero").Value)
                    Case "langue"
                        If noeud.Attributes("numero").Value = "" Then
                            LangageCourant = 0
                        Else
                            LangageCourant = CInt(noeud.Attributes("numero").Value)
                        End If
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds a readable id from the HAL device-id structure. The structure is a header of Int32
    ''' offsets and sizes, followed by a preset block and a platform block located by those offsets.
    ''' </summary>
    Private Function GetDeviceID() As String
        ' New Byte(256) allocates 257 bytes (indices 0 to 256), and the full length is passed as
        ' the output size.
        Dim OutputBuffer() As Byte = New Byte(256) {}

        Dim OutputBufferSize As Integer = OutputBuffer.Length
        Dim BytesReturned As Integer = 0
        If Not (KernelIoControl(IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, OutputBuffer, OutputBufferSize, BytesReturned)) Then
            Return Nothing 'Not a real device
        End If

        ' The offsets are read little-endian from fixed header positions 4, 12 and 16, and they
        ' index into this same buffer.
        Dim PresetIDOffset As Integer = BitConverter.ToInt32(OutputBuffer, 4)
        Dim PlatformIDOffset As Integer = BitConverter.ToInt32(OutputBuffer, 12)
        Dim PlatformIDSize As Integer = BitConverter.ToInt32(OutputBuffer, 16)

        Dim DeviceId As StringBuilder = New StringBuilder()
        ' The preset block gives one Int32 and three Int16 values, formatted as 8, 4, 4 and 4 hex
        ' digits separated by dashes with a trailing dash, for example 0000ABCD-0001-0002-0003-.
        DeviceId.Append(String.Format("{0:X8}-{1:X4}-{2:X4}-{3:X4}-", BitConverter.ToInt32(OutputBuffer, PresetIDOffset), BitConverter.ToInt16(OutputBuffer, PresetIDOffset + 4), BitConverter.ToInt16(OutputBuffer, PresetIDOffset + 6), BitConverter.ToInt16(OutputBuffer, PresetIDOffset + 8)))

        Dim i As Integer = PlatformIDOffset
        ' Each platform byte adds two uppercase hex digits, so a PlatformIDSize of 6 appends 12
        ' characters after the trailing dash.
        While (i < (PlatformIDOffset + PlatformIDSize))
            DeviceId.Append(String.Format("{0:X2}", OutputBuffer(i)))
            i += 1
        End While
        Return DeviceId.ToString()
    End Function

    ''' <summary>
    ''' The path is relative to cheminCourant, and an existing folder is left untouched.
    ''' </summary>
    Private Sub CheckRep(ByVal Repertoire As String)
        InitInfo("Checking folder " & Repertoire)
        If System.IO.Directory.Exists(cheminCourant & "\" & Repertoire) = False Then
            Try
                System.IO.Directory.CreateDirectory(cheminCourant & "\" & Repertoire)
            Catch ex As Exception
                ' Any creation error is treated as fatal: the message names the folder and gives
                ' the exception text before the application is asked to exit.
                MsgBox("impossible de créer le répertoire '" & Repertoire & "'. " & ex.Message & ". PocketWind va maintenant se fermer.", MsgBoxStyle.Critical, "Erreur d'initialisation")
                Application.Exit()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Reports each start-up step in two places: the debug log, with an init prefix, and
    ''' highlighted title text across OriginalWidth at the top of Form1. The Graphics object is
    ''' disposed after each draw.
    ''' </summary>
    Public Sub InitInfo(ByVal txt As String)
        debugme("init : " & txt)
        Using gTitre As Graphics = Form1.CreateGraphics
            dessin.DrawTitreHilight(gTitre, 0, 0, OriginalWidth, txt)
        End Using
    End Sub


End Class
