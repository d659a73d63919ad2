' Stand-in for the device's soft keyboard (Microsoft.WindowsCE.Forms.InputPanel).
' A desktop has no soft keyboard: the panel only remembers whether it was asked to show.
Namespace Microsoft.WindowsCE.Forms

    Public Class InputPanel
        Inherits System.ComponentModel.Component

        Private booEnabled As Boolean = False

        Public Property Enabled() As Boolean
            Get
                Return booEnabled
            End Get
            Set(ByVal Value As Boolean)
                booEnabled = Value
            End Set
        End Property

    End Class

End Namespace
