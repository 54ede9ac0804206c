Imports System.Drawing
Imports System.Xml

Partial Public Class menus


    ''' <summary>
    ''' Number of menu pages.
    ''' </summary>
    Private NBmenus As Integer = 5

    Private Structure TitreImages
        Dim BMP As Bitmap
        Dim titre As String
    End Structure


    ''' <summary>
    ''' The array holds indices 0 to NBmenus and is sized when the field is set up. Changing NBmenus
    ''' later does not resize it.
    ''' </summary>
    Private BMP(NBmenus) As TitreImages
    Private ZonesClick As New ArrayList()
    Private Zdn As ZoneClickable
    Private Structure ZoneClickable
        Dim Menu As Integer
        Dim zone As Rectangle
        Dim ecran As String
        Dim Param As String
        Dim SlideSens As String
        Dim Mode As String
    End Structure


    Public ReadOnly Property NBmenu As Integer
        Get
            Return NBmenus
        End Get
    End Property

    Public ReadOnly Property Bitmap(ByVal N As Integer) As Bitmap
        Get
            Return BMP(N).BMP
        End Get
    End Property

    Default Public ReadOnly Property SousTitre(ByVal N As Integer) As String
        Get
            Return BMP(N).titre
        End Get
    End Property

    Public Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Returns "" when the node is missing or the query fails. MENU and LIG are inserted without
    ''' quotes, so they must be numbers. Commas are turned into dots.
    ''' </summary>
    Private Function GetXMLvalue(ByVal xmldoc As XmlDocument, ByVal MENU As String, ByVal LIG As String, ByVal COL As String, ByVal champ As String)
        Dim Valeur As String
        Try
            Valeur = xmldoc.SelectSingleNode("/root/menu[@numero=" & MENU & "]/ligne[@numero=" & LIG & "]/" & champ).InnerText
            Valeur = Replace(Valeur, ",", ".")

        Catch ex As Exception
            Valeur = ""
        End Try

        Return Valeur
    End Function

    ''' <summary>
    ''' Z is emptied first, so any zones it held before, including list rows, are replaced by those
    ''' of this menu page only.
    ''' </summary>
    Public Sub DefineZones(ByVal NumMenu As Integer)

        Z.Clear()
        Dim Zone As ZoneClickable
        For Each Zone In ZonesClick
            If Zone.Menu = NumMenu Then
                Z.AddZone(Zone.zone, Zone.ecran, Zone.Param, "", 3, Zone.Mode, "")
            End If
        Next

    End Sub
End Class
