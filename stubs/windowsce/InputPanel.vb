' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the soft keyboard of Windows Mobile. A desktop
' has a real keyboard, so the panel only keeps whether it is shown.
Imports System.ComponentModel

Namespace Microsoft.WindowsCE.Forms
    Public Class InputPanel
        Inherits Component

        Private _Enabled As Boolean

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>
        ''' True while the soft keyboard is shown.
        ''' </summary>
        Public Property Enabled() As Boolean
            Get
                Return _Enabled
            End Get
            Set(ByVal value As Boolean)
                _Enabled = value
            End Set
        End Property
    End Class
End Namespace
