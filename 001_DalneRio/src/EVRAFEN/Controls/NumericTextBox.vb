Namespace EVRAFEN.Controls
    Public Class NumericTextBox
        Inherits TextBox

        Private DecPart As Boolean
        Private NewText As String
        Private fDec As Boolean
        Private sDec As Boolean
        Private DelKey As Boolean
        Private AcceptedText As String

        Sub New()
            ' Keystroke handling expects Text to end in a point and two digits.
            Text = "0.00"
            DelKey = False
            AcceptedText = Text
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            ' Default insertion is suppressed; every change is written through Text below. A key
            ' that changes nothing, such as a point or comma, writes the current text back.
            e.Handled = True
            NewText = Me.Text

            If IsNumeric(e.KeyChar) Then
                If DecPart = False Then
                    ' Dropping the last three characters leaves the whole part, e.g. "12.00" and 5
                    ' give "125.00"; a lone "0" is replaced.
                    If Microsoft.VisualBasic.Left(Text, Len(Text) - 3) = "0" Then
                        NewText = e.KeyChar & ".00"
                    Else
                        NewText = Microsoft.VisualBasic.Left(Text, Len(Text) - 3) & e.KeyChar & ".00"
                    End If
                Else
                    If fDec = False Then
                        ' The first decimal digit fills the tenths: "12.00" and 3 give "12.30".
                        NewText = Microsoft.VisualBasic.Left(Text, Len(Text) - 3) & "." & e.KeyChar & "0"
                        fDec = True

                    Else
                        ' Later digits overwrite the hundredths: "12.30" and 4 give "12.34".
                        NewText = Microsoft.VisualBasic.Left(Text, Len(Text) - 1) & e.KeyChar
                    End If
                End If
            Else
                If e.KeyChar = "." Then
                    If DecPart = False Then
                        DecPart = True
                    End If
                ElseIf e.KeyChar = "," Then
                    If DecPart = False Then
                        DecPart = True
                    End If
                ElseIf e.KeyChar = "c" Then
                    DecPart = False
                    fDec = False
                    sDec = False
                    NewText = "0.00"
                Else
                    NewText = Me.Text
                End If
            End If

            Text = NewText
            ' The snapshot is taken only after Text is set, so a restore in TextChanged during that
            ' assignment still sees the previous value.
            AcceptedText = Text
        End Sub

        Property DecimalPart() As Boolean
            Set(ByVal Value As Boolean)
                DecPart = Value
                ' True also counts the tenths as filled, so digits go straight to the hundredths.
                fDec = Value
            End Set
            Get
                Return DecPart
            End Get
        End Property

        Private Sub NumericTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            ' Delete edits without raising KeyPress; for these keys TextChanged restores the last
            ' accepted text.
            If e.KeyValue = Keys.Delete Or e.KeyValue = Keys.ShiftKey Or e.KeyValue = Keys.Oemcomma Or e.KeyValue = Keys.OemPeriod Then
                DelKey = True
            Else
                DelKey = False
            End If
        End Sub

        Private Sub NumericTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
            If DelKey = True Then
                Text = AcceptedText
            Else
                ' Text set in code is what these keys then restore, not an older snapshot.
                AcceptedText = Text
            End If
        End Sub

    End Class
End Namespace
