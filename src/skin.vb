Namespace Global.skin
    ''' <summary>
    ''' The art of the screens, stored in the exe as the embedded resources skin\name.png.
    ''' </summary>
    Public Class main
        ''' <summary>
        ''' Returns a new bitmap at each call; the caller disposes it.
        ''' </summary>
        Public Function getskin(ByVal nom As String) As Bitmap
            Using flux As IO.Stream = GetType(main).Assembly.GetManifestResourceStream("pocketwindV4.skin." & nom & ".png")
                Using image As New Bitmap(flux)
                    ' A copy, since a bitmap read from a stream needs that stream for its whole life.
                    Return New Bitmap(image)
                End Using
            End Using
        End Function
    End Class
End Namespace
