Partial Class Launch
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form заменяет метод Dispose для очистки списка компонентов.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Launch))
    Me.lblStatus = New System.Windows.Forms.Label
    Me.PictureBox1 = New System.Windows.Forms.PictureBox
    Me.Label3 = New System.Windows.Forms.Label
    Me.Label1 = New System.Windows.Forms.Label
    Me.MainMenu1 = New System.Windows.Forms.MainMenu
    '
    'lblStatus
    '
    Me.lblStatus.ForeColor = System.Drawing.Color.DarkGreen
    Me.lblStatus.Location = New System.Drawing.Point(8, 104)
    Me.lblStatus.Size = New System.Drawing.Size(224, 24)
    Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'PictureBox1
    '
    Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
    Me.PictureBox1.Location = New System.Drawing.Point(24, 40)
    Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
    '
    'Label3
    '
    Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
    Me.Label3.ForeColor = System.Drawing.Color.BlueViolet
    Me.Label3.Location = New System.Drawing.Point(72, 64)
    Me.Label3.Size = New System.Drawing.Size(104, 24)
    Me.Label3.Text = "Version 1.2.2"
    Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'Label1
    '
    Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
    Me.Label1.ForeColor = System.Drawing.Color.Red
    Me.Label1.Location = New System.Drawing.Point(72, 40)
    Me.Label1.Size = New System.Drawing.Size(104, 24)
    Me.Label1.Text = "Money Expert"
    Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'Launch
    '
    Me.ClientSize = New System.Drawing.Size(240, 293)
    Me.ControlBox = False
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.PictureBox1)
    Me.Controls.Add(Me.lblStatus)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Location = New System.Drawing.Point(30, 75)
    Me.Menu = Me.MainMenu1

    End Sub

End Class
