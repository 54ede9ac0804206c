Imports System.Runtime.InteropServices

''' <summary>
''' Windows CE drawing calls made through coredll.dll.
''' </summary>
Public NotInheritable Class PlatformAPIs
    ''' <summary>
    ''' Copies the source rectangle of hdcSrc onto hdcDest, blended as blendFunction says.
    ''' </summary>
    <DllImport("coredll.dll")> _
    Public Shared Function AlphaBlend(ByVal hdcDest As IntPtr, ByVal xDest As Integer, ByVal yDest As Integer, ByVal cxDest As Integer, ByVal cyDest As Integer, ByVal hdcSrc As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal cxSrc As Integer, ByVal cySrc As Integer, ByVal blendFunction As BlendFunction) As Boolean
    End Function
End Class
