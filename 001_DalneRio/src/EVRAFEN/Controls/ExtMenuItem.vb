Namespace EVRAFEN.Controls
    ''' <summary>
    ''' A menu item that carries an account's id and raises ItemClick with it when clicked.
    ''' </summary>
    Public Class ExtMenuItem
        Inherits MenuItem

        Public Event ItemClick(ByVal accId As Integer)
        Private ReadOnly mAccId As Integer

        Public Sub New(ByVal accId As Integer)
            mAccId = accId
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            RaiseEvent ItemClick(mAccId)
        End Sub
    End Class
End Namespace
