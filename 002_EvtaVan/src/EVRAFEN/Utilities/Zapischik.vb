Imports Microsoft.WindowsCE.Forms
Imports OpenNETCF.Win32
Imports SolbeLix.BL
Imports SolbeLix.BL.Utilities
Imports SolbeLix.Data
Namespace EVRAFEN.Utilities
    Partial Public Class Zapischik
        Public Shared MyRegistry As OpenNETCF.Win32.Registry
        ''' <summary>
        ''' Shared holder used for every registry open, create and write by the nested VvodParol and
        ''' iDateInserter.
        ''' </summary>
        Public Shared MainKey As RegistryKey
    End Class
End Namespace
