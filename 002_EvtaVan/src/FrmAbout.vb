' Shows registration status in an About form and, while the program is unregistered, lets the user
' enter a password. A successful check sets the shared PermitWork and regInfoStr values so other
' code sees the program as registered.
Imports ctls.ctlPicEx

Imports System.Data.SqlServerCe
Public Class FrmAbout
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Lang"
    Private Sub FrmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.LblRegInfo.Text = regInfoStr
        ' Registered state is detected by matching regInfoStr against the localized registered
        ' text. When they match, the password entry controls are hidden.
        If regInfoStr = GetControlText("FrmMain", "regInfoStrReg", CurrentLang) Then

            Me.BtnSavePass.Visible = False
            Me.FldPass.Visible = False
            Me.LblReg.Visible = False
            Me.MyBar.Visible = False
        Else
            Me.MyBar.Text = GetControlText("FrmAbout", "MyBar", CurrentLang) + " www.pocketgear.com"

        End If
    End Sub

#End Region


    Private Sub BtnSavePass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSavePass.Click
        ' VvodParol receives the typed password with fixed values and a registry-style path. Its
        ' AcceptPass result picks the branch.
        Dim V As New EVRAFEN.Utilities.Zapischik.VvodParol("GuAvgaR4_5J", "SOFTWARE\Azr\Ak", "az", "k2j674hd93", Me.FldPass.Text)
        If V.AcceptPass Then
            MessageBox.Show(GetControlText("FrmAbout", "MsgRegOK", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            PermitWork = True
            ' Storing the registered text here makes later Load calls hide the entry controls.
            regInfoStr = GetControlText("FrmMain", "regInfoStrReg", CurrentLang)
            Me.Close()
        Else
            MessageBox.Show(GetControlText("FrmAbout", "MsgRegNotOK", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            ' A failed attempt clears PermitWork even if it was already set.
            PermitWork = False
        End If
    End Sub


End Class
