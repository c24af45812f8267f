Imports OpenNETCF.Win32
Imports Microsoft.VisualBasic
Imports SolbeLix.BL
Imports SolbeLix.BL.Utilities
Imports SolbeLix.Data
Imports System.Math
Imports System.Convert
Namespace EVRAFEN.Utilities
    Partial Public Class Zapischik
        ''' <summary>
        ''' Writes the trial start date and its check value to the registry once, leaving existing
        ''' keys untouched, so that Prover can later judge the trial.
        ''' </summary>
        Public Class iDateInserter
            Private Trial As Integer
            Private iDte As Date
            Private iStrah As Integer
            Private iDateKeyPath As String
            Private iDateKeyName As String

            Private iStrahKeyPath As String
            Private iStrahKeyName As String
            Public Sub New(ByVal diDateKeyPath As String, ByVal diDateKeyName As String, _
            ByVal diDte As Date, ByVal diStrahKeyPath As String, _
            ByVal diStrahKeyName As String, ByVal dTrial As Integer)
                iDateKeyPath = diDateKeyPath
                iDateKeyName = diDateKeyName
                iDte = diDte
                iStrahKeyPath = diStrahKeyPath
                iStrahKeyName = diStrahKeyName
                ' This is the same formula that Prover.TsiCupleno recomputes from the stored date;
                ' CInt rounds halves to even like Round, so the stored and recomputed values match
                ' for the same date.
                iStrah = CInt(iDte.Day * 111119 / ((iDte.Month + 11) * 93) * 891 / 11 + iDte.Year * iDte.Year)
                Trial = dTrial
            End Sub
            ''' <summary>
            ''' The date key and the check key are handled independently, so a missing check key is
            ''' written from this instance's date even when the date key already exists.
            ''' </summary>
            Public Function Insert_iDate()
                Try
                    ' Check if Key Exist
                    Zapischik.MainKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey(iDateKeyPath, False)
                    Zapischik.MainKey.Dispose()
                Catch ex As Exception
                    Zapischik.MainKey = OpenNETCF.Win32.Registry.LocalMachine.CreateSubKey(iDateKeyPath)
                    Zapischik.MainKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey(iDateKeyPath, True)
                    ' Stored as month-first text, which Prover parses with its en-US date format.
                    Zapischik.MainKey.SetValue(iDateKeyName, Format(iDte, "MM/dd/yy"))
                    Zapischik.MainKey.Dispose()
                    ' The trial notice appears only when the date key is newly created, that is on
                    ' first run, with the localized Trial text before the day count and Days after
                    ' it.
                    System.Windows.Forms.MessageBox.Show(GetControlText("Zapischik", "Trial", CurrentLang) & CStr(Trial) & GetControlText("Zapischik", "Days", CurrentLang), "Trial version", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End Try
                Try
                    ' Check if Key Exist
                    Zapischik.MainKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey(iStrahKeyPath, False)
                    Zapischik.MainKey.Dispose()
                Catch ex As Exception
                    Zapischik.MainKey = OpenNETCF.Win32.Registry.LocalMachine.CreateSubKey(iStrahKeyPath)
                    Zapischik.MainKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey(iStrahKeyPath, True)
                    Zapischik.MainKey.SetValue(iStrahKeyName, CStr(iStrah))
                    Zapischik.MainKey.Dispose()
                End Try
            End Function
        End Class
    End Class
End Namespace
