Imports SolbeLix.BL
Imports SolbeLix.Data
Imports SolbeLix.BL.Utilities
Imports System.Math
Namespace EVRAFEN.Utilities
Public Class Transaction
    ''' <summary>
    ''' -1 marks the value as unset, which the setter's non-negative rule would reject.
    ''' </summary>
    Private iTrans As Integer = -1
    Private iSum As String = ""
    Private iConvSum As Decimal = 0
    Private iisError As Boolean = False

    Public Event Data_Error(ByVal MsgStr As String)

    Public Property Trans() As Integer
        Get
            Return iTrans
        End Get
        Set(ByVal value As Integer)
            ' A negative value sets isError and raises a localized Data_Error, yet it is still
            ' stored; isError stays True until a caller resets it.
            If value < 0 Then
                isError = True
                RaiseEvent Data_Error(GetControlText("Transaction", "MsgError", CurrentLang))
            End If
            iTrans = value
        End Set
    End Property


    Public Property isError() As Boolean
        Get
            Return iisError
        End Get
        Set(ByVal value As Boolean)
            iisError = value
        End Set
    End Property
End Class
End Namespace
