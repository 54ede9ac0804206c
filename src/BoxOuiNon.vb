Imports System.Threading
Imports System.Windows.Forms

Partial Public Class BoxOuiNon

    Dim question As String
    Dim mode As String
    Dim _reponse As String = ""
    Public ReadOnly Property reponse As String
        Get
            Return _reponse
        End Get

    End Property
    Private Shared boite As FormOuiNon = Nothing
    ''' <summary>
    ''' OuiNon
    ''' </summary>
    ''' <param name="LaQuestion">Question posée</param>
    ''' <param name="LeMode">Type de réponse</param>
    Public Sub New(ByVal LaQuestion As String, ByVal LeMode As String)

        question = LaQuestion
        mode = LeMode
        ' The touch that asked the question may still hold the mouse; the box must get it.
        For Each f As Form In Application.OpenForms
            LibereSouris(f)
        Next
        ' The form runs its own message loop on a separate thread, so this constructor can block
        ' until the user answers.
        Dim newThread As Thread = New Thread(New ThreadStart(AddressOf go))
        newThread.Start()

        ' Polls every 500 ms: boite stays Nothing until the other thread has created it, and
        ' bouton stays empty until a button sets it.
        Do
            Thread.Sleep(500)
        Loop While boite Is Nothing OrElse boite.bouton = ""
        _reponse = boite.bouton
        Debug.WriteLine("Reponse = " & _reponse)
        Me.FermeBoite()
    End Sub

    Private Sub go()

        boite = New FormOuiNon(question, mode)
        boite.bouton = ""
        Application.Run(boite)


    End Sub

    Private Sub LibereSouris(ByVal c As Control)
        c.Capture = False
        For Each enfant As Control In c.Controls
            LibereSouris(enfant)
        Next
    End Sub

    ''' <summary>
    ''' Closes the box on its own thread and forgets it, so the next box waits for its own form.
    ''' </summary>
    Private Sub FermeBoite()
        boite.Invoke(New EventHandler(AddressOf boite.KillMe))
        boite = Nothing
    End Sub

    
End Class
