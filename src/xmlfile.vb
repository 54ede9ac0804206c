Imports System.Xml
''' <summary>
''' Holds one XML document and the path given to load; SaveTo writes back to that path.
''' </summary>
Public Class xmlfile
    Dim doc As New Xml.XmlDocument
    Dim LocalPath As String

    ReadOnly Property getxml() As XmlDocument
        Get
            Return doc
        End Get
    End Property

    ReadOnly Property getfilename() As String
        Get
            Return LocalPath
        End Get
    End Property

    Public Function load(ByVal FilePathName As String) As Boolean
        ' FilePathName is appended as-is, so it needs its own leading backslash, like the "\xml"
        ' paths built on cheminCourant elsewhere.
        LocalPath = cheminCourant & FilePathName
        If IO.File.Exists(LocalPath) Then
            doc = New Xml.XmlDocument
            doc.Load(LocalPath)
            Return True
        Else
            ' On a missing file doc keeps its previous content, but LocalPath has already changed,
            ' so a later SaveTo writes to the new path.
            Return False
        End If
    End Function

    Public Function SaveTo(ByVal XmlDoc As XmlDocument) As Boolean
        ''[Entrées]    
        '' XmlDoc      : Le document xml à sauvegarder
        ''[Sorties]    True si la sauvegarde a réussi
        ''[Action]     Sauve le document dans le fichier spécifié dans 'Load'

        Try
            ' Formate le fichier ; the new file replaces the old one only once it is written, so
            ' a failure leaves the old file at LocalPath.
            Using writ As New Xml.XmlTextWriter(LocalPath & ".new", Nothing)
                writ.Formatting = Xml.Formatting.Indented
                XmlDoc.Save(writ)
            End Using
            If IO.File.Exists(LocalPath) Then
                IO.File.Delete(LocalPath)
            End If
            IO.File.Move(LocalPath & ".new", LocalPath)
            Return True
        Catch ex As Exception
            MsgBox("Impossible d'enregistrer le fichier " & LocalPath & ".", MsgBoxStyle.Critical, "Erreur de sauvegarde")
            Return False
        End Try

    End Function

End Class
