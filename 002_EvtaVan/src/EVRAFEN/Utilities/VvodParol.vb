Imports Microsoft.WindowsCE.Forms
Imports OpenNETCF.Win32
Imports SolbeLix.BL
Imports SolbeLix.BL.Utilities
Imports SolbeLix.Data
Namespace EVRAFEN.Utilities
    Partial Public Class Zapischik
        ''' <summary>
        ''' Accepts a password only when the two entered strings match, and on first acceptance
        ''' writes iPass to the registry.
        ''' </summary>
        Public Class VvodParol
            Private iPass As String
            Private iPassKeyPath As String
            Private iPassKeyName As String
            Private iParol As String
            Private iSubmParol As String
            Public Sub New(ByVal diPass As String, _
        ByVal diPassKeyPath As String, ByVal diPassKeyName As String, _
        ByVal diParol As String, ByVal diSubmParol As String)
                iPass = diPass
                iPassKeyPath = diPassKeyPath
                iPassKeyName = diPassKeyName
                iParol = diParol
                iSubmParol = diSubmParol
            End Sub

            Public ReadOnly Property AcceptPass() As Boolean
                Get
                    ' Nothing and "" compare equal here, so two empty entries are accepted.
                    If iParol = iSubmParol Then
                        Try
                            ' Check if Key Exist
                            Zapischik.MainKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey(iPassKeyPath, False)
                            Zapischik.MainKey.Dispose()
                        Catch ex As Exception
                            Zapischik.MainKey = OpenNETCF.Win32.Registry.LocalMachine.CreateSubKey(iPassKeyPath)
                            ' The key returned by CreateSubKey is replaced at once by a writable
                            ' open held in the shared Zapischik.MainKey.
                            Zapischik.MainKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey(iPassKeyPath, True)
                            Zapischik.MainKey.SetValue(iPassKeyName, CStr(iPass))
                            Zapischik.MainKey.Dispose()
                        End Try
                        ' True means the strings matched, whether or not a value was written.
                        Return True
                    Else
                        Return False
                    End If

                End Get
            End Property
        End Class
    End Class
End Namespace
