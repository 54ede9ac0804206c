Imports System.Runtime.InteropServices

''' <summary>
''' Plays the short sounds of sons\ while sound is on in the settings.
''' </summary>
Public NotInheritable Class Sound
    Private Const SND_ASYNC As Integer = &H1
    Private Const SND_FILENAME As Integer = &H20000

    <DllImport("coredll.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function PlaySound(ByVal szSound As String, ByVal hMod As IntPtr, ByVal flags As Integer) As Integer
    End Function

    ''' <summary>
    ''' Plays sons\nom.wav beside the exe without waiting for it to end.
    ''' </summary>
    Public Shared Sub Play(ByVal nom As String)
        If Configuration.son Then
            PlaySound(cheminCourant & "\sons\" & nom & ".wav", IntPtr.Zero, SND_FILENAME Or SND_ASYNC)
        End If
    End Sub
End Class
