' Stand-in for OpenNETCF.Win32.Registry and RegistryKey: hands each call on to the
' Microsoft.Win32 registry that Mono provides (MONO_REGISTRY_PATH chooses its folder).
Namespace OpenNETCF.Win32
    Public Class Registry
        Public Shared ReadOnly LocalMachine As New RegistryKey(Microsoft.Win32.Registry.LocalMachine)
    End Class

    Public Class RegistryKey
        Implements IDisposable
        Private ReadOnly Inner As Microsoft.Win32.RegistryKey

        Friend Sub New(ByVal key As Microsoft.Win32.RegistryKey)
            Inner = key
        End Sub

        ' An unknown key opens as Nothing, as on the device.
        Public Function OpenSubKey(ByVal name As String, ByVal writable As Boolean) As RegistryKey
            Dim key As Microsoft.Win32.RegistryKey = Inner.OpenSubKey(name, writable)
            If key Is Nothing Then Return Nothing
            Return New RegistryKey(key)
        End Function

        Public Function CreateSubKey(ByVal name As String) As RegistryKey
            Return New RegistryKey(Inner.CreateSubKey(name))
        End Function

        Public Function GetValue(ByVal name As String) As Object
            Return Inner.GetValue(name)
        End Function

        Public Sub SetValue(ByVal name As String, ByVal value As Object)
            Inner.SetValue(name, value)
            Inner.Flush()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Close()
        End Sub
    End Class
End Namespace
