Public NotInheritable Class GradientFill
    Public Enum FillDirection As Integer
        LeftToRight = 0
        TopToBottom = 1
    End Enum
End Class
