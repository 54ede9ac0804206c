Imports System.IO
Imports System.Net

Public Class FormRegister

    ''' <summary>
    ''' The soft input panel is turned on whenever the form is active or either text box gains
    ''' focus, and turned off when the form loses activation.
    ''' </summary>
    Private Sub FormRegister_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        InputPanel1.Enabled = True
    End Sub

    Private Sub FormRegister_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        InputPanel1.Enabled = False
    End Sub

    ''' <summary>
    ''' Prefills from the globals UserEmail and UserLicence, which a successful check below also
    ''' updates.
    ''' </summary>
    Private Sub FormRegister_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        TextEmail.Text = UserEmail
        TextSerial.Text = UserLicence
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' The email must exceed 6 characters and the serial 5; otherwise the message ETXT(3) is
        ' shown and nothing is sent.
        If TextEmail.Text.Length > 6 And TextSerial.Text.Length > 5 Then
            If (MsgBox("PocketWind va maintenant se connecter pour vérifier votre licence", MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes) = True Then

                infos.ForeColor = Color.Blue
                infos.Text = "Vérification en cours..."


                Dim myHttpWebRequest As WebRequest
                Dim myHttpWebResponse As WebResponse

                ' The email, the licence and the device id from UserDevice are appended as query
                ' parameters, and the whole URL is then passed through moduleglobal.URLEncode.
                Dim URL As String = "http://www.register-service.example/checkregister.asp"
                URL = URL & "?email=" & TextEmail.Text
                URL = URL & "&licence=" & TextSerial.Text
                URL = URL & "&deviceid=" & UserDevice

                ' The fields stay locked while the check runs and are unlocked again on both
                ' failure paths below; if the user answers No above, they are never locked.
                TextSerial.Enabled = False
                TextEmail.Enabled = False
                URL = moduleglobal.URLEncode(URL)

                myHttpWebRequest = Net.WebRequest.Create(URL)

                ' Any exception from the request is folded into a Nothing response and reported as
                ' a generic retry error.
                Try
                    myHttpWebResponse = myHttpWebRequest.GetResponse()
                Catch ex As Exception
                    myHttpWebResponse = Nothing
                End Try

                If Not (myHttpWebResponse Is Nothing) Then

                    Dim sr As StreamReader = New StreamReader(myHttpWebResponse.GetResponseStream())
                    ' Only the first line of the body is read, and registration succeeds only if
                    ' it equals "OK" exactly.
                    Dim Answer As String = sr.ReadLine

                    If Answer = "OK" Then

                        infos.ForeColor = Color.Green
                        infos.Text = "Enregistrement réussi !"

                        ' Marks the licence as valid and sets DateFinFree ten days ahead; the
                        ' entered values are copied to the globals and also saved through config
                        ' under "internal"/"user", together with the device id.
                        LicStatut = 1
                        DateFinFree = Now.AddDays(10)
                        UserEmail = TextEmail.Text
                        UserLicence = TextSerial.Text


                        Dim cfg As New config
                        cfg.SaveConfig("internal", "user", "email", TextEmail.Text)
                        cfg.SaveConfig("internal", "user", "licence", TextSerial.Text)
                        cfg.SaveConfig("internal", "user", "id", UserDevice)
                        cfg = Nothing

                        ' The form is hidden, closed and disposed before the confirmation box, and
                        ' DoEvents lets the close be processed first.
                        Me.Visible = False

                        Me.Close()
                        Me.Dispose()
                        Application.DoEvents()

                        MsgBox("ENREGISTREMENT REUSSI !", MsgBoxStyle.Information)

                    Else
                        TextSerial.Enabled = True
                        TextEmail.Enabled = True
                        infos.ForeColor = Color.Red
                        infos.Text = "Enregistrement incorrect."
                    End If
                Else
                    TextSerial.Enabled = True
                    TextEmail.Enabled = True
                    infos.ForeColor = Color.Red
                    infos.Text = "Erreur... Veuillez recommencer"
                End If

            End If
        Else
            MsgBox(ETXT(3), MsgBoxStyle.Exclamation, Nothing)
        End If

    End Sub

    Private Sub TextEmail_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextEmail.GotFocus
        InputPanel1.Enabled = True
    End Sub

    Private Sub TextSerial_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextSerial.GotFocus
        InputPanel1.Enabled = True
    End Sub

End Class
