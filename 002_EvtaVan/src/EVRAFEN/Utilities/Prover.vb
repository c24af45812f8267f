Imports SolbeLix.BL
Imports SolbeLix.BL.Utilities
Imports SolbeLix.Data
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Globalization

Namespace EVRAFEN.Utilities
'''<summary>
'''Clase que verifica si la aplicación se encuentra registrada
'''en el registro local de Windows CE.
'''Devuelve un número entero que representa el estado: registrado, en prueba o vencido.
'''</summary>
Public Class Prover
    ''' <summary>
    ''' Public, so callers can read the install date and the registration string left by the last
    ''' TsiCupleno call that reached them.
    ''' </summary>
    Public iDte As DateTime
    Public CuplStr As String
    Private TrialPeriod As Integer
    Private RegisteredKeyName As String
    Private RegisteredKeyPath As String

    Private iDateKeyPath As String
    Private iDateKeyName As String

    Private iStrah As Integer
    Private iStrahKeyPath As String
    Private iStrahKeyName As String

    Private Shared MyRegistry As OpenNETCF.Win32.Registry
    ''' <summary>
    ''' Shared, so every Prover instance reuses this one key field for each open and Dispose.
    ''' </summary>
    Private Shared MainKey As OpenNETCF.Win32.RegistryKey

    ''' <summary>
    ''' The en-US format parses the stored date month-first whatever the device culture, matching
    ''' the "MM/dd/yy" text that iDateInserter writes.
    ''' </summary>
    Dim myDTFI As DateTimeFormatInfo = New CultureInfo("en-US", False).DateTimeFormat
    Private Value As Integer

    Public Function DaysBetween(dtmEarlier As DateTime, _
        dtmLater As DateTime) As Integer
        ' Only the day-of-year numbers are subtracted and the year is ignored; March 1 to March 11
        ' of one year gives 10.
        DaysBetween = dtmLater.DayOfYear - dtmEarlier.DayOfYear
    End Function

    Public Sub New(ByVal dRegisteredKeyPath As String, ByVal dRegisteredKeyName As String, _
     ByVal diDateKeyPath As String, ByVal diDateKeyName As String, _
     ByVal dTrialPeriod As Integer, ByVal diStrahKeyPath As String, _
     ByVal diStrahKeyName As String)
        RegisteredKeyPath = dRegisteredKeyPath
        RegisteredKeyName = dRegisteredKeyName
        iDateKeyPath = diDateKeyPath
        iDateKeyName = diDateKeyName
        TrialPeriod = dTrialPeriod
        iStrahKeyPath = diStrahKeyPath
        iStrahKeyName = diStrahKeyName
    End Sub
    Public ReadOnly Property TsiCupleno() As Integer
        ' Devuelve un número entero que representa el estado: registrado, en prueba o vencido.
        Get
            Try
                ' The checks run in order: registration value, then install date, then check
                ' value, and the first decisive result is returned.
                MainKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey(RegisteredKeyPath, False)
                CuplStr = MainKey.GetValue(RegisteredKeyName)
                ' Any non-empty registration string counts as registered (1); any exception while
                ' reading it, such as a missing key, counts as not registered.
                If CuplStr <> "" Then
                    Value = 1
                Else
                    Value = 2
                End If
                MainKey.Dispose()
            Catch ex As Exception
                Value = 2
            End Try
            If Value = 1 Then Return 1
            Try
                ' Check if Key Exist
                MainKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey(iDateKeyPath, False)
                iDte = Convert.ToDateTime(MainKey.GetValue(iDateKeyName), myDTFI)
                MainKey.Dispose()
                ' With an install date of Jan 1 and TrialPeriod 30, AddDays(29) is Jan 30, so 3 is
                ' returned from Jan 31 on; the install day counts as day one.
                If iDte.AddDays(TrialPeriod - 1) < Today Then
                    Return 3
                Else
                    Try
                        MainKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey(iStrahKeyPath, False)
                        iStrah = CInt(MainKey.GetValue(iStrahKeyName))
                        ' The stored value must equal the same formula that iDateInserter applied
                        ' to the install date; Round and CInt both round halves to even, so both
                        ' agree for one date, and a mismatch gives 3.
                        If iStrah = Round(iDte.Day * 111119 / ((iDte.Month + 11) * 93) * 891 / 11 + iDte.Year * iDte.Year) Then Return 2
                        Return 3
                    Catch ex As Exception
                        Value = 2
                    End Try
                End If
            Catch ex As Exception
                ' A missing or unparseable date key counts as expired.
                Return 3
            End Try

        End Get
    End Property
End Class
End Namespace
