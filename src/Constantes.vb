Public Class Constantes
    ''' <summary>
    ''' The values of LangageCourant, in the order langage.initlangage reads them.
    ''' </summary>
    Public Enum enumlangage As Integer
        langage_francais = 1
        langage_americain = 2
        langage_espagnol = 3
        langage_allemand = 4
    End Enum
End Class
