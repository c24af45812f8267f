Partial Class FrmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LblRegInfo As System.Windows.Forms.Label
    Friend WithEvents LblReg As System.Windows.Forms.Label
    Friend WithEvents BtnSavePass As System.Windows.Forms.Button
    Friend WithEvents FldPass As System.Windows.Forms.TextBox
    Friend WithEvents MyBar As System.Windows.Forms.StatusBar
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PB2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LblEmail As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmAbout))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblRegInfo = New System.Windows.Forms.Label()
        Me.LblReg = New System.Windows.Forms.Label()
        Me.FldPass = New System.Windows.Forms.TextBox()
        Me.BtnSavePass = New System.Windows.Forms.Button()
        Me.MyBar = New System.Windows.Forms.StatusBar()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PB2 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LblEmail = New System.Windows.Forms.Label()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(24, 16)
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(80, 8)
        Me.Label1.Size = New System.Drawing.Size(104, 24)
        Me.Label1.Text = "Money Expert"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label3.ForeColor = System.Drawing.Color.BlueViolet
        Me.Label3.Location = New System.Drawing.Point(80, 32)
        Me.Label3.Size = New System.Drawing.Size(104, 24)
        Me.Label3.Text = "Version 1.2.2"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblRegInfo
        '
        Me.LblRegInfo.ForeColor = System.Drawing.Color.Green
        Me.LblRegInfo.Location = New System.Drawing.Point(24, 112)
        Me.LblRegInfo.Size = New System.Drawing.Size(192, 32)
        Me.LblRegInfo.Text = "Registration data"
        Me.LblRegInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblReg
        '
        Me.LblReg.Location = New System.Drawing.Point(24, 147)
        Me.LblReg.Size = New System.Drawing.Size(112, 16)
        Me.LblReg.Text = "Registration code"
        Me.LblReg.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'FldPass
        '
        Me.FldPass.Location = New System.Drawing.Point(24, 168)
        Me.FldPass.PasswordChar = CType("x", Char)
        Me.FldPass.Size = New System.Drawing.Size(112, 20)
        Me.FldPass.Text = ""
        '
        'BtnSavePass
        '
        Me.BtnSavePass.Location = New System.Drawing.Point(152, 168)
        Me.BtnSavePass.Size = New System.Drawing.Size(64, 20)
        Me.BtnSavePass.Text = "Submit"
        '
        'MyBar
        '
        Me.MyBar.Location = New System.Drawing.Point(0, 248)
        Me.MyBar.Size = New System.Drawing.Size(240, 22)
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.Label6.ForeColor = System.Drawing.Color.Blue
        Me.Label6.Location = New System.Drawing.Point(88, 96)
        Me.Label6.Size = New System.Drawing.Size(144, 16)
        Me.Label6.Text = "http://northwind.example"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label7.ForeColor = System.Drawing.Color.DarkRed
        Me.Label7.Location = New System.Drawing.Point(16, 96)
        Me.Label7.Size = New System.Drawing.Size(72, 16)
        Me.Label7.Text = "Home page:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.Label5.ForeColor = System.Drawing.Color.Blue
        Me.Label5.Location = New System.Drawing.Point(112, 72)
        Me.Label5.Size = New System.Drawing.Size(104, 16)
        Me.Label5.Text = "support@northwind.example"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PB2
        '
        Me.PB2.Image = CType(resources.GetObject("PB2.Image"), System.Drawing.Image)
        Me.PB2.Location = New System.Drawing.Point(184, 48)
        Me.PB2.Size = New System.Drawing.Size(16, 16)
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(72, 56)
        Me.Label2.Size = New System.Drawing.Size(24, 16)
        Me.Label2.Text = "by"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label4.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label4.Location = New System.Drawing.Point(96, 56)
        Me.Label4.Size = New System.Drawing.Size(82, 16)
        Me.Label4.Text = "Northwind Studio"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblEmail
        '
        Me.LblEmail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.LblEmail.ForeColor = System.Drawing.Color.DarkRed
        Me.LblEmail.Location = New System.Drawing.Point(24, 72)
        Me.LblEmail.Size = New System.Drawing.Size(88, 16)
        Me.LblEmail.Text = "Support E-mail:"
        Me.LblEmail.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'FrmAbout
        '
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PB2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.LblEmail)
        Me.Controls.Add(Me.MyBar)
        Me.Controls.Add(Me.BtnSavePass)
        Me.Controls.Add(Me.FldPass)
        Me.Controls.Add(Me.LblReg)
        Me.Controls.Add(Me.LblRegInfo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Menu = Me.MainMenu1
        Me.Text = "About"

    End Sub

End Class
