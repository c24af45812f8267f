Imports SolbeLix.BL
Imports SolbeLix.Front
Imports System.Windows.Forms
Imports SolbeLix.BL.Utilities
Public Class Launch

  ''' <summary>
  ''' Shadows Form.Show so the status text is set before showing; DoEvents lets the form paint
  ''' before the caller's work continues.
  ''' </summary>
  Public Shadows Sub Show(ByVal Message As String)
    lblStatus.Text = Message
    MyBase.Show()
    Application.DoEvents()
  End Sub

  Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
    ' Only once EndLoad is true does gaining focus minimize the window and blank its caption, and
    ' only then does the base handler run.
    If EndLoad Then

      ' Find the hWnd of this window by its caption
      Dim pOLHwnd As IntPtr = FindWindow(Nothing, Me.Text)

      ' Minimize it
      ShowWindow(pOLHwnd, SW_MINIMIZE)

      ' Cover our tracks
      Me.Text = ""
      MyBase.OnGotFocus(e)
    End If

  End Sub

#Region "WinAPI"

  Private Const SW_MINIMIZE As Integer = 6

  Public Declare Function FindWindow Lib "CoreDll" _
          (ByVal className As String, _
           ByVal WindowsName As String) As IntPtr

  Public Declare Function ShowWindow Lib "CoreDll" _
          (ByVal hwnd As IntPtr, _
           ByVal nCmdShow As Integer) As Boolean

#End Region

End Class
