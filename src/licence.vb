''' <summary>
''' Asks a remote licensing page whether the stored email, licence and device id are registered,
''' passing them with the assembly version as query parameters. The whole URL goes through URLEncode
''' before the request, and only the first line of the response is read. The result is True only
''' when that line is exactly "OK" or "OKOK", and network exceptions reach the caller.
''' </summary>
Public Class licence
    Public Shared Function CheckLicence() As Boolean
        Dim myRequest As System.Net.WebRequest
        Dim myResponse As System.Net.WebResponse
        Dim sr As System.IO.StreamReader
        Dim ResultWeb As String
        Dim URL As String = "http://www.licensing-service.example/checkregister.asp"
        URL = URL & "?email=" & UserEmail
        URL = URL & "&licence=" & UserLicence
        URL = URL & "&deviceid=" & UserDevice
        URL = URL & "&version=" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()
        URL = URLEncode(URL)
        debugme(URL)
        myRequest = System.Net.WebRequest.Create(URL)
        myResponse = myRequest.GetResponse()
        sr = New System.IO.StreamReader(myResponse.GetResponseStream())
        ResultWeb = sr.ReadLine
        sr.Close()
        myResponse.Close()
        If ResultWeb = "OK" Or ResultWeb = "OKOK" Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
