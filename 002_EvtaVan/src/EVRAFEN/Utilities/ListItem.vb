Namespace EVRAFEN.Utilities
''' <summary>
''' Pairs a display string with an integer ID as a list entry: the parameterless constructor sets an
''' empty string and 0, and ToString returns the string, so a control that displays items through
''' ToString shows Value.
''' </summary>
Public Class ListItem
    Private mValue As String
    Private mID As Integer

    Public Sub New(ByVal strValue As String, ByVal intID As Integer)
        mValue = strValue
        mID = intID
    End Sub

    Public Sub New()
        mValue = ""
        mID = 0
    End Sub

    Public Property ID() As Integer
        Get
            Return mID
        End Get
        Set(ByVal value As Integer)
            mID = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return mValue
        End Get
        Set(ByVal value As String)
            mValue = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return mValue
    End Function
End Class
End Namespace
