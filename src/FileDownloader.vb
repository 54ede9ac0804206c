Imports System.ComponentModel
Imports System.IO
Imports System.Net

''' <summary>
''' Fetches the queued files over HTTP one after another and writes each under LocalDirectory.
''' The work runs on a BackgroundWorker, so every event is raised on the thread that called Start
''' (the form's thread) and the handlers can draw. A file that fails raises FileDownloadFailed and
''' the next one is tried. fini is True before Completed is raised.
''' </summary>
Public Class FileDownloader

    ''' <summary>
    ''' Path is the URL to fetch, Name the file to write, relative to LocalDirectory.
    ''' </summary>
    Public Class FileInfo
        Dim _Path As String
        Dim _Name As String
        Public Sub New(ByVal LePath As String, ByVal LeName As String)
            _Path = LePath
            _Name = LeName
        End Sub
        Public ReadOnly Property Path() As String
            Get
                Return _Path
            End Get
        End Property
        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property
    End Class

    Public Files As New Generic.List(Of FileInfo)
    Public LocalDirectory As String = ""
    Public fini As Boolean = True

    Dim Synchrone As Boolean
    Dim WithEvents Worker As BackgroundWorker
    Dim _CurrentFile As FileInfo
    Dim Pourcentage As Double

    Public Event FileDownloadAttempting()
    Public Event FileDownloadSucceeded()
    Public Event FileDownloadFailed()
    Public Event ProgressChanged()
    Public Event StateChanged()
    Public Event Completed()

    ''' <summary>
    ''' With EnAttente True, Start downloads on the calling thread and returns when all is done.
    ''' </summary>
    Public Sub New(ByVal EnAttente As Boolean)
        Synchrone = EnAttente
    End Sub

    Public ReadOnly Property CurrentFile() As FileInfo
        Get
            Return _CurrentFile
        End Get
    End Property

    Public ReadOnly Property IsFini() As Boolean
        Get
            Return fini
        End Get
    End Property

    Public ReadOnly Property IsBusy() As Boolean
        Get
            Return Worker IsNot Nothing AndAlso Worker.IsBusy
        End Get
    End Property

    Public Function CurrentFilePercentage(ByVal decimales As Integer) As Double
        Return Math.Round(Pourcentage, decimales)
    End Function

    Public Function IsConnected() As Boolean
        Return connexionmanager.IsConnected
    End Function

    Public Sub Start()
        If IsBusy Then Exit Sub
        fini = False
        RaiseEvent StateChanged()
        If Synchrone Then
            Telecharger(Nothing)
            Termine()
        Else
            Worker = New BackgroundWorker
            Worker.WorkerReportsProgress = True
            Worker.WorkerSupportsCancellation = True
            Worker.RunWorkerAsync(Files.ToArray())
        End If
    End Sub

    Private Sub Worker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles Worker.DoWork
        Telecharger(CType(sender, BackgroundWorker))
    End Sub

    ''' <summary>
    ''' Each step is sent as {kind, file, percentage}: through the worker when there is one, so it
    ''' reaches the caller's thread in order, else straight to Signaler.
    ''' </summary>
    Private Sub Telecharger(ByVal W As BackgroundWorker)
        For Each Fichier As FileInfo In Files.ToArray()
            If W IsNot Nothing AndAlso W.CancellationPending Then Exit For
            Signaler(W, "attempt", Fichier, 0)
            Dim Cible As String = LocalDirectory
            If Not (Cible.EndsWith("\") Or Cible.EndsWith("/") Or Cible = "") Then Cible &= "\"
            Cible &= Fichier.Name
            Try
                Dim Reponse As WebResponse = WebRequest.Create(Fichier.Path).GetResponse()
                Dim Total As Long = Reponse.ContentLength
                Dim Recu As Long = 0
                Using Flux As Stream = Reponse.GetResponseStream(), Sortie As New FileStream(Cible, FileMode.Create)
                    Dim Tampon(8191) As Byte
                    Dim Lus As Integer = Flux.Read(Tampon, 0, Tampon.Length)
                    While Lus > 0
                        Sortie.Write(Tampon, 0, Lus)
                        Recu += Lus
                        If Total > 0 Then Signaler(W, "progress", Fichier, Recu * 100.0 / Total)
                        Lus = Flux.Read(Tampon, 0, Tampon.Length)
                    End While
                End Using
                Reponse.Close()
                Signaler(W, "succeeded", Fichier, 100)
            Catch ex As Exception
                debugme("FileDownloader " & Fichier.Path & " : " & ex.Message)
                If File.Exists(Cible) Then File.Delete(Cible)
                Signaler(W, "failed", Fichier, 0)
            End Try
        Next
    End Sub

    Private Sub Signaler(ByVal W As BackgroundWorker, ByVal Genre As String, ByVal Fichier As FileInfo, ByVal Pourcent As Double)
        If W IsNot Nothing Then
            W.ReportProgress(CInt(Pourcent), New Object() {Genre, Fichier, Pourcent})
            Exit Sub
        End If
        _CurrentFile = Fichier
        Pourcentage = Pourcent
        Select Case Genre
            Case "attempt"
                RaiseEvent FileDownloadAttempting()
            Case "progress"
                RaiseEvent ProgressChanged()
            Case "succeeded"
                RaiseEvent FileDownloadSucceeded()
            Case "failed"
                RaiseEvent FileDownloadFailed()
        End Select
    End Sub

    Private Sub Worker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles Worker.ProgressChanged
        Dim Etape() As Object = CType(e.UserState, Object())
        Signaler(Nothing, CStr(Etape(0)), CType(Etape(1), FileInfo), CDbl(Etape(2)))
    End Sub

    Private Sub Worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        Worker.Dispose()
        Worker = Nothing
        Termine()
    End Sub

    Private Sub Termine()
        fini = True
        RaiseEvent StateChanged()
        RaiseEvent Completed()
    End Sub

    Public Sub Dispose()
        If Worker IsNot Nothing Then
            Worker.CancelAsync()
        End If
    End Sub
End Class
