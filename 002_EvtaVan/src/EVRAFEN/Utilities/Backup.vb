' Copies a single data file out to a user-chosen .mex file, and back again, through the standard
' save and open dialogs, starting in \My documents. Each copy overwrites its target. Success or
' failure is reported with localized Backup messages looked up through GetControlText in
' CurrentLang.
Imports System.IO
Imports System.Enum
Imports system.Reflection

Namespace EVRAFEN.Utilities
    Public Class Backup

        Public Sub Backup_File(ByVal bFile As String, ByVal bPath As String)
            Dim dlg As New SaveFileDialog
            Try
                With dlg
                    .InitialDirectory = "\My documents"
                    ' The suggested backup name is today's long date text.
                    .FileName = Now.ToLongDateString
                    .Filter = "ME backup files (*.mex)|*.mex"
                    If dlg.ShowDialog = DialogResult.OK Then
                        ' Overwrite is True, so choosing an existing backup file replaces it.
                        System.IO.File.Copy(bPath & "\" & bFile, dlg.FileName, True)
                        MessageBox.Show(GetControlText("Backup", "MsgBackup", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show(GetControlText("Backup", "MsgBackupFailed", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Finally
                dlg.Dispose()
            End Try
        End Sub

        Public Sub Restore_File(ByVal rFile As String, ByVal rPath As String)
            Dim dlg As New OpenFileDialog
            Try
                With dlg
                    .InitialDirectory = "\My documents"
                    .Filter = "ME backup files (*.mex)|*.mex"
                    If dlg.ShowDialog = DialogResult.OK Then
                        ' The live file at rPath\rFile is replaced outright by the chosen backup.
                        System.IO.File.Copy(dlg.FileName, rPath & "\" & rFile, True)
                        MessageBox.Show(GetControlText("Backup", "MsgRestore", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show(GetControlText("Backup", "MsgRestoreFailed", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Finally
                dlg.Dispose()
            End Try
        End Sub
    End Class
End Namespace
