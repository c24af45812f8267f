Imports SolbeLix.BL
Imports SolbeLix.Data
Imports SolbeLix.BL.Utilities
Namespace EVRAFEN.Utilities
Public Class TransactionType

    ''' <summary>
    ''' The -1 defaults mark Budget and Type as unset, below the non-negative rule their setters
    ''' check.
    ''' </summary>
    Private iName As String = ""
    Private iBudget As Integer = -1
    Private iType As Integer = -1
    Private iisError As Boolean = False

    Public Event Data_Error(ByVal MsgStr As String)

    Public Property Name() As String
        Get
            Return iName
        End Get
        Set(ByVal Value As String)
            Try
                ' Len of Nothing is 0 and Nothing equals "" in VB, so a null name is reported as
                ' empty; too-long and empty names each raise their own message, yet the value is
                ' still assigned.
                If Len(Value) > 50 Then
                    isError = True
                    RaiseEvent Data_Error(GetControlText("TransactionType", "MsgError1", CurrentLang))
                End If
                If Value = "" Then
                    isError = True
                    RaiseEvent Data_Error(GetControlText("TransactionType", "MsgError2", CurrentLang))
                End If
                iName = Value
            Catch ex As Exception
                isError = True
                RaiseEvent Data_Error(GetControlText("TransactionType", "MsgError3", CurrentLang))
            End Try
        End Set
    End Property


    Public Property Budget() As Integer
        Get
            Return iBudget
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                isError = True
                RaiseEvent Data_Error(GetControlText("TransactionType", "MsgError4", CurrentLang))
            End If
            iBudget = value
        End Set
    End Property

    Public Property Type() As Integer
        Get
            Return iType
        End Get
        Set(ByVal value As Integer)
            ' A negative type is flagged and still stored, the same way as Budget.
            If value < 0 Then
                isError = True
                RaiseEvent Data_Error(GetControlText("Transaction", "MsgError", CurrentLang))
            End If
            iType = value
        End Set
    End Property

    Public Property isError() As Boolean
        Get
            Return iisError
        End Get
        Set(ByVal value As Boolean)
            ' The setters only ever set this to True, so it stays True until a caller assigns
            ' False.
            iisError = value
        End Set
    End Property

End Class
End Namespace
