Imports System.Xml

''' <summary>
''' Tests of the settings dialog and of the update dialog.
''' </summary>
Public Class DialoguesTests

    <Fact>
    Sub LesReglagesSeLisentEtSEnregistrent()
        Dim d As String = Dossier()
        Francais()
        Dim f As New FormConfig
        f.Show()
        ' The boxes are filled once the form has loaded; W1 stands for the "NDS" wind unit that
        ' Francais set.
        Assert.True(Attendre(Function() f.W1.Checked))
        Assert.True(f.vibreur.Checked)
        f.W2.Checked = True
        f.T2.Checked = True
        ' Validating writes config.xml, where W2 becomes "KMH", and T2 sets the temperature unit
        ' to "F".
        f.MenuValider.PerformClick()
        Dim config As New XmlDocument
        config.Load(Path.Combine(d, "config", "config.xml"))
        Assert.Equal("KMH", config.SelectSingleNode("//vent").Attributes("valeur").Value)
        Assert.Equal("F", Configuration.temp)
        ' After the change, the wind value 13 comes out as "24 kmh".
        Assert.Equal("24 kmh", GetVent(13))
        f.Dispose()
    End Sub

    <Fact>
    Sub LaMiseAJourRafraichitLesListesDansLaLangueEtAnnonceLaVersion()
        Dim d As String = Dossier()
        Francais()
        AvecServeur()
        ' The file is deleted so that finding it again at the end shows the update fetched it.
        File.Delete(Path.Combine(d, "config", "webcams1.xml"))
        ' Completion callbacks are posted to this thread's message loop, which Attendre pumps with
        ' DoEvents.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim u As New formupdate
        u.Show()
        u.Bcheck.PerformClick()
        Assert.True(Attendre(Function() u.Bupdate.Visible))
        Assert.Contains("4.1.0.0", u.infos.Text)
        Assert.True(File.Exists(Path.Combine(d, "config", "webcams1.xml")))
        Assert.False(File.Exists(Path.Combine(d, "config", "version.txt")))
        u.Dispose()
    End Sub
End Class
