Public NotInheritable Class GradientFill
    Public Enum FillDirection As Integer
        LeftToRight = 0
        TopToBottom = 1
    End Enum

    ''' <summary>
    ''' Fills rc with a gradient from startColor to endColor, left to right or top to bottom. An
    ''' empty rectangle draws nothing.
    ''' </summary>
    Public Shared Sub Fill(ByVal gr As Graphics, ByVal rc As Rectangle, ByVal startColor As Color, ByVal endColor As Color, ByVal fillDir As FillDirection)
        If rc.Width <= 0 Or rc.Height <= 0 Then Exit Sub
        ' The brush spans one pixel more than the rectangle so its first row does not wrap.
        Dim zone As New Rectangle(rc.X, rc.Y, rc.Width + 1, rc.Height + 1)
        Dim mode As Drawing2D.LinearGradientMode = CType(IIf(fillDir = FillDirection.LeftToRight, Drawing2D.LinearGradientMode.Horizontal, Drawing2D.LinearGradientMode.Vertical), Drawing2D.LinearGradientMode)
        Using pinceau As New Drawing2D.LinearGradientBrush(zone, startColor, endColor, mode)
            gr.FillRectangle(pinceau, rc)
        End Using
    End Sub
End Class
