' Edits the application's settings stored in config\config.xml under cheminCourant, using
' checkboxes and option groups on a tabbed form. When the form is activated or shown, captions are
' filled from CTXT and each control is set from the child elements of every "config" element.
' Validating writes the control states back into those same elements and copies them into the
' shared Configuration values through ConfigXMLtoVAR. It then saves the document to a side file
' that replaces the original, runs config.Nettoyage and closes the form, while Cancel closes
' without writing. Both directions match child elements by name, so only names in their Select
' Case lists are touched.
Imports System.Xml
Public Class FormConfig
    Inherits System.Windows.Forms.Form

#Region " Code généré par le Concepteur Windows Form "

    ''' <summary>
    ''' Only builds the controls through InitializeComponent; reading the file waits for the first
    ''' Activated or Shown event.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

    End Sub


#End Region

    Private Sub MenuValider_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuValider.Click
        ' The title serves as a status line during the save; the load handler sets it back to
        ' "Configuration" the next time the form is activated or shown.
        Me.Text = "Sauvegarde"
        ' cette fonction écrit les valeurs définies par l'untilisateur dans le fichier de configuration

        Dim NodeElt As XmlNode
        Dim objDocXMLlocal As New XmlDocument

        Dim lesElements As XmlNodeList
        ' If this file is absent, nothing is written and Configuration is left as it was, yet
        ' Nettoyage still runs and the form still closes.
        Dim Fichier As String = cheminCourant + "\config\config.xml"

        If System.IO.File.Exists(Fichier) = True Then


            ' ****************************************************************************************************
            ' modification de la valeur pour le fichier de config

            objDocXMLlocal.Load(Fichier)

            ' GetElementsByTagName finds every "config" element at any depth below the root, not
            ' just direct children, and each one is handled by the loop below.
            lesElements = objDocXMLlocal.DocumentElement.GetElementsByTagName("config")

            Dim elementsFils As System.Xml.XmlNode

            For Each elementsFils In lesElements

                ' Enumerating an XmlNode walks its child nodes. Text or comment nodes have names
                ' like "#text", match no Case and are skipped. A recognised element that lacks the
                ' expected attribute makes Attributes(...) return Nothing, so the assignment
                ' throws outside the Try below.
                For Each NodeElt In elementsFils
                    Select Case NodeElt.Name
                        ' IIf yields an Object holding "1" or "0", so these single checkboxes
                        ' always rewrite their attribute.
                        Case "autocnx" : NodeElt.Attributes("valeur").Value = IIf(TAutoCnx.Checked = True, "1", "0")
                        Case "autodcnx" : NodeElt.Attributes("valeur").Value = IIf(TAutoDcnx.Checked = True, "1", "0")
                        Case "doubleclick" : NodeElt.Attributes("valeur").Value = IIf(TDoubleClick.Checked = True, "1", "0")
                        ' Option groups write only when a control is checked. If none is, the old
                        ' value stays, and if several are, the last matching If wins; for example
                        ' with only KB2 checked, "0" is stored.
                        Case "azerty"
                            If KB1.Checked = True Then NodeElt.Attributes("valeur").Value = "1"
                            If KB2.Checked = True Then NodeElt.Attributes("valeur").Value = "0"
                        Case "data"
                            ' Control names differ from the stored numbers: o45 stores "60" and
                            ' o60 stores "90". The load handler uses the same pairs, so a saved
                            ' value reloads onto the same control.
                            If o30.Checked = True Then NodeElt.Attributes("valeur").Value = "30"
                            If o45.Checked = True Then NodeElt.Attributes("valeur").Value = "60"
                            If o60.Checked = True Then NodeElt.Attributes("valeur").Value = "90"
                            If o120.Checked = True Then NodeElt.Attributes("valeur").Value = "120"
                        Case "vent"
                            If W1.Checked = True Then NodeElt.Attributes("valeur").Value = "NDS"
                            If W2.Checked = True Then NodeElt.Attributes("valeur").Value = "KMH"
                            If W3.Checked = True Then NodeElt.Attributes("valeur").Value = "MPH"
                        Case "temp"
                            If T1.Checked = True Then NodeElt.Attributes("valeur").Value = "C"
                            If T2.Checked = True Then NodeElt.Attributes("valeur").Value = "F"
                        Case "gps"
                            If GPST2.Checked = True Then NodeElt.Attributes("valeur").Value = "2"
                            If GPST3.Checked = True Then NodeElt.Attributes("valeur").Value = "3"
                            If GPST4.Checked = True Then NodeElt.Attributes("valeur").Value = "4"
                            If GPST5.Checked = True Then NodeElt.Attributes("valeur").Value = "5"
                        Case "km"
                            If GPSK5.Checked = True Then NodeElt.Attributes("valeur").Value = "5"
                            If GPSK10.Checked = True Then NodeElt.Attributes("valeur").Value = "10"
                            If GPSK15.Checked = True Then NodeElt.Attributes("valeur").Value = "15"
                            If GPSK20.Checked = True Then NodeElt.Attributes("valeur").Value = "20"
                        Case "serveur"
                            ' Unlike the other settings, the server choice is kept in the "numero"
                            ' attribute, which is also what the load handler and ConfigXMLtoVAR
                            ' read.
                            If SRV1.Checked = True Then NodeElt.Attributes("numero").Value = "1"
                            If SRV2.Checked = True Then NodeElt.Attributes("numero").Value = "2"
                            If SRV3.Checked = True Then NodeElt.Attributes("numero").Value = "3"
                            If SRV4.Checked = True Then NodeElt.Attributes("numero").Value = "4"

                        Case "son" : NodeElt.Attributes("valeur").Value = IIf(sons.Checked = True, "1", "0")
                        Case "vibreur" : NodeElt.Attributes("valeur").Value = IIf(vibreur.Checked = True, "1", "0")
                        Case "cleaning" : NodeElt.Attributes("valeur").Value = IIf(cleaning.Checked = True, "1", "0")

                    End Select
                Next

            Next

            ' The list is taken again from the edited document and handed to ConfigXMLtoVAR. The
            ' in-memory Configuration therefore holds the new values whether or not the file write
            ' below succeeds.
            lesElements = objDocXMLlocal.DocumentElement.GetElementsByTagName("config")
            ConfigXMLtoVAR(lesElements)
            ' on sauvegarde le nouveau fichier, qui ne remplace l'ancien qu'une fois écrit
            Try
                ' Using closes the side file before the rename below. XmlTextWriter creates the
                ' file afresh, so a ".new" file left by an earlier failed save is simply
                ' overwritten.
                Using writer As New XmlTextWriter(Fichier & ".new", Nothing)
                    writer.Formatting = System.Xml.Formatting.Indented
                    objDocXMLlocal.Save(writer)
                End Using
                ' File.Move throws when the target already exists, which is why the old file is
                ' deleted first.
                System.IO.File.Delete(Fichier)
                System.IO.File.Move(Fichier & ".new", Fichier)
            Catch excpt As Exception
                ' A write failure keeps the old file and is shown; the form still closes.
                debugme("writer ERREUR " & excpt.Message)
                MsgBox("Impossible d'enregistrer le fichier config.xml : " & excpt.Message, MsgBoxStyle.Critical, "Erreur de sauvegarde")
            End Try
        End If


        ' Runs after every validation, whatever happened to the file; Nettoyage is called with
        ' True, True, -1 and the instance is dropped before the form closes.
        Dim cfg As config
        cfg = New config
        cfg.Nettoyage(True, True, -1)
        cfg = Nothing
        Me.Close()
    End Sub



    ''' <summary>
    ''' This handles Activated, not Load, so it runs each time the form regains focus. Any unsaved
    ''' change in the controls is then overwritten with the values from the file. Shown too: a
    ''' screen with no window manager never activates a window.
    ''' </summary>
    Private Sub FormConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
        ' on charge les valeurs depuis le fichier de configuration
        Application.DoEvents()
        ' Captions come from CTXT by fixed index and are set before the file check, so they appear
        ' even when config.xml is missing; in that case the controls keep whatever state they had.
        Me.Text = "Configuration"
        MenuAnnuler.Text = CTXT(15)
        MenuValider.Text = CTXT(14)
        TabPage1.Text = CTXT(6)
        TAutoCnx.Text = CTXT(7)
        lobsol.Text = CTXT(8)
        TAutoDcnx.Text = CTXT(9)
        lrouge.Text = CTXT(10)
        lunittemp.Text = CTXT(1)
        Lunitvent.Text = CTXT(0)
        sons.Text = CTXT(4)
        vibreur.Text = CTXT(2)
        cleaning.Text = CTXT(5)
        lclavier.Text = CTXT(11)


        Dim NodeElt As XmlNode
        Dim objDocXMLlocal As New XmlDocument

        Dim lesElements As XmlNodeList
        Dim Fichier As String = cheminCourant + "\config\config.xml"

        ' ****************************************************************************************************
        ' ****************************************************************************************************
        ' récupère la valeur une fois
        If System.IO.File.Exists(Fichier) = True Then

            ' The document is read again on each activation, so the controls always reflect what
            ' is currently on disk.
            objDocXMLlocal.Load(Fichier)
            lesElements = objDocXMLlocal.DocumentElement.GetElementsByTagName("config")

            Dim elementsFils As System.Xml.XmlNode

            For Each elementsFils In lesElements

                For Each NodeElt In elementsFils
                    Select Case NodeElt.Name
                        ' A checkbox becomes checked only for the exact string "1"; "0", an empty
                        ' string or anything else unchecks it.
                        Case "autocnx" : TAutoCnx.Checked = (NodeElt.Attributes("valeur").Value = "1")
                        Case "autodcnx" : TAutoDcnx.Checked = (NodeElt.Attributes("valeur").Value = "1")
                        Case "doubleclick" : TDoubleClick.Checked = (NodeElt.Attributes("valeur").Value = "1")
                        Case "vibreur" : vibreur.Checked = (NodeElt.Attributes("valeur").Value = "1")
                        Case "son" : sons.Checked = (NodeElt.Attributes("valeur").Value = "1")
                        Case "data"
                            ' Each control in a group gets the result of its own comparison with a
                            ' distinct string, so at most one ends up checked. A stored value
                            ' outside the list, say "45", leaves every control of the group
                            ' unchecked.
                            o30.Checked = (NodeElt.Attributes("valeur").Value = "30")
                            o45.Checked = (NodeElt.Attributes("valeur").Value = "60")
                            o60.Checked = (NodeElt.Attributes("valeur").Value = "90")
                            o120.Checked = (NodeElt.Attributes("valeur").Value = "120")
                        Case "vent"
                            W1.Checked = (NodeElt.Attributes("valeur").Value = "NDS")
                            W2.Checked = (NodeElt.Attributes("valeur").Value = "KMH")
                            W3.Checked = (NodeElt.Attributes("valeur").Value = "MPH")
                        Case "temp"
                            T1.Checked = (NodeElt.Attributes("valeur").Value = "C")
                            T2.Checked = (NodeElt.Attributes("valeur").Value = "F")
                        Case "gps"
                            GPST2.Checked = (NodeElt.Attributes("valeur").Value = "2")
                            GPST3.Checked = (NodeElt.Attributes("valeur").Value = "3")
                            GPST4.Checked = (NodeElt.Attributes("valeur").Value = "4")
                            GPST5.Checked = (NodeElt.Attributes("valeur").Value = "5")
                        Case "km"
                            GPSK5.Checked = (NodeElt.Attributes("valeur").Value = "5")
                            GPSK10.Checked = (NodeElt.Attributes("valeur").Value = "10")
                            GPSK15.Checked = (NodeElt.Attributes("valeur").Value = "15")
                            GPSK20.Checked = (NodeElt.Attributes("valeur").Value = "20")
                        Case "serveur"
                            SRV1.Checked = (NodeElt.Attributes("numero").Value = "1")
                            SRV2.Checked = (NodeElt.Attributes("numero").Value = "2")
                            SRV3.Checked = (NodeElt.Attributes("numero").Value = "3")
                            SRV4.Checked = (NodeElt.Attributes("numero").Value = "4")

                        ' "1" checks KB1 and "0" checks KB2. Any other value clears both, and a
                        ' later save then leaves the attribute as it was.
                        Case "azerty"
                            KB1.Checked = (NodeElt.Attributes("valeur").Value = "1")
                            KB2.Checked = (NodeElt.Attributes("valeur").Value = "0")
                        Case "cleaning" : cleaning.Checked = (NodeElt.Attributes("valeur").Value = "1")
                    End Select
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Nothing is written and Configuration is not touched; edits in the controls are discarded
    ''' when the load handler refills them on the next activation.
    ''' </summary>
    Private Sub MenuAnnuler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAnnuler.Click
        ' on sort du menu sans sauvegarder les paramètres...
        Me.Close()
    End Sub
    ''' <summary>
    ''' Copies the settings from the children of every node in the list into the shared
    ''' Configuration values and LangageCourant. The flags are True only for "1", while data, gps,
    ''' km, vent, temp and serveur are stored as raw strings. It also reads favoris and langue,
    ''' which the form has no controls for, so those pass from the file unchanged on each save.
    ''' </summary>
    Public Sub ConfigXMLtoVAR(ByVal element As XmlNodeList)
        Dim NodeElt As XmlNode
        Dim elementsFils As XmlNode

        For Each elementsFils In element

            For Each NodeElt In elementsFils
                Select Case NodeElt.Name
                    Case "autocnx" : Configuration.Autocnx = (NodeElt.Attributes("valeur").Value = "1")
                    Case "autodcnx" : Configuration.Autodcnx = (NodeElt.Attributes("valeur").Value = "1")
                    Case "cleaning" : Configuration.cleaning = (NodeElt.Attributes("valeur").Value = "1")
                    Case "azerty" : Configuration.Azerty = (NodeElt.Attributes("valeur").Value = "1")
                    Case "doubleclick" : Configuration.doubleclick = (NodeElt.Attributes("valeur").Value = "1")
                    Case "son" : Configuration.son = (NodeElt.Attributes("valeur").Value = "1")
                    Case "vibreur" : Configuration.vibreur = (NodeElt.Attributes("valeur").Value = "1")
                    Case "data" : Configuration.data = NodeElt.Attributes("valeur").Value
                    Case "gps" : Configuration.gps = NodeElt.Attributes("valeur").Value
                    Case "km" : Configuration.km = NodeElt.Attributes("valeur").Value
                    Case "vent" : Configuration.vent = NodeElt.Attributes("valeur").Value
                    Case "temp" : Configuration.temp = NodeElt.Attributes("valeur").Value
                    ' CInt throws on a valeur that is not numeric; nothing here catches it, so the
                    ' exception reaches the caller.
                    Case "favoris" : Configuration.favoris = CInt(NodeElt.Attributes("valeur").Value)
                    Case "serveur" : Configuration.serveur = NodeElt.Attributes("numero").Value
                    Case "langue"
                        ' An empty numero maps to language 0; otherwise the attribute string is
                        ' assigned to LangageCourant as it stands.
                        If (NodeElt.Attributes("numero").Value = "") Then
                            LangageCourant = 0
                        Else
                            LangageCourant = NodeElt.Attributes("numero").Value
                        End If

                End Select
            Next

        Next
    End Sub

    Private Sub TabPage1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage1.Click

    End Sub
End Class
