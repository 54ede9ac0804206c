' Keeps an ordered list of rectangular clickable screen areas and finds the one a point falls in.
' Each area carries a target screen, a slide direction, a mode and up to three parameters. Zones
' are numbered from 1 in the order they are added, and both the indexer and GetClicked rely on
' Numero being the list position plus one. Clear empties the list so that numbering restarts at 1.
' AddZone scales its rectangle by ScreenScale, while AddRect stores it unchanged and can outline
' it as it goes; DrawZones divides the stored rectangles by Echelle to draw them.
Imports System.Drawing
Public Class zones
    Public Structure ZoneClickable
        Dim Numero As Integer
        Dim zone As Rectangle

        Dim ecran As String
        Dim SlideSens As Integer
        Dim Param1 As String
        Dim Param2 As String
        Dim Param3 As String
        Dim Mode As String
    End Structure

    Public ZonesClick As New Collections.ArrayList

    Public Sub Clear()
        debugme("CLEARZONE !")
        Me.ZonesClick.RemoveRange(0, Me.ZonesClick.Count)
    End Sub

    ''' <summary>
    ''' N is the 1-based Numero, so infos(1) reads element 0.
    ''' </summary>
    Default Public ReadOnly Property infos(ByVal N As Integer) As ZoneClickable
        Get
            Return CType(ZonesClick(N - 1), ZoneClickable)
        End Get
    End Property

    ''' <summary>
    ''' Position and size are multiplied by ScreenScale before storing; with a scale of 2, (10, 10,
    ''' 20, 20) becomes (20, 20, 40, 40).
    ''' </summary>
    Public Sub AddZone(ByVal R As Rectangle, ByVal EcranCible As String, ByVal Param1 As String, ByVal Param2 As String, Optional ByVal SensSlide As Integer = directions.Haut, Optional ByVal ModeTravail As String = "E", Optional ByVal Param3 As String = "")
        R.Height *= ScreenScale
        R.Width *= ScreenScale
        R.X *= ScreenScale
        R.Y *= ScreenScale

        Dim zonetmp As New ZoneClickable
        With zonetmp
            .Numero = Me.ZonesClick.Count + 1
            .zone = R
            .ecran = EcranCible
            .SlideSens = SensSlide
            .Param1 = Param1
            .Param2 = Param2
            .Param3 = Param3
            .Mode = ModeTravail

        End With
        Me.ZonesClick.Add(zonetmp)
    End Sub

    Public Sub DrawZones(ByVal Cible As Graphics, ByVal Couleur As Color)
        Dim zz As ZoneClickable
        Using crayon As New Pen(Couleur)
            For Each zz In Me.ZonesClick
                Cible.DrawRectangle(crayon, New Rectangle(CInt(zz.zone.X / Echelle), CInt(zz.zone.Y / Echelle), CInt(zz.zone.Width / Echelle), CInt(zz.zone.Height / Echelle)))
            Next
        End Using
    End Sub

    Public Sub AddRect(ByVal Cible As Graphics, ByVal R As Rectangle, ByVal EcranCible As String, ByVal Param As String, ByVal Couleur As Color, ByVal ShowContour As Boolean)
        If ShowContour Then
            Using crayon As New Pen(Couleur)
                Cible.DrawRectangle(crayon, R)
            End Using
        End If

        Dim zonetmp As New ZoneClickable
        With zonetmp
            .Numero = Me.ZonesClick.Count + 1
            .zone = R
            .ecran = EcranCible
            .SlideSens = directions.Haut
            .Param1 = Param
            .Param2 = ""
            .Param3 = ""
            .Mode = ""
        End With

        Me.ZonesClick.Add(zonetmp)
    End Sub

    ''' <summary>
    ''' Returns the Numero of the first zone, in the order added, whose interior holds the point, or
    ''' 0 when none does. Edges are excluded: for a zone at (10, 10, 20, 20), x 10 and x 30 miss,
    ''' while 11 to 29 hit.
    ''' </summary>
    Public Function GetClicked(ByVal X As Integer, ByVal Y As Integer) As Integer
        For Each z As ZoneClickable In Me.ZonesClick
            If Y > z.zone.Y Then
                If Y < z.zone.Y + z.zone.Height Then
                    If X > z.zone.X Then
                        If X < z.zone.X + z.zone.Width Then
                            debugme("getclicked=" & z.Numero.ToString)
                            Return z.Numero
                        End If
                    End If
                End If
            End If
        Next
        Return 0
    End Function
End Class
