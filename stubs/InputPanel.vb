' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the Pocket PC soft keyboard. There is no such
' device here: the panel only keeps the Enabled state that the program sets.
Namespace Microsoft.WindowsCE.Forms
    Public Class InputPanel
        Private mEnabled As Boolean

        Public Property Enabled() As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal Value As Boolean)
                mEnabled = Value
            End Set
        End Property
    End Class
End Namespace
