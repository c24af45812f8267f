Partial Public Class DebCredForm
    Inherits System.Windows.Forms.Form

#Region "Controls Declaration"

#Region "Panels"
    Friend WithEvents FormPanel As System.Windows.Forms.Panel
    Friend WithEvents C_Panel As System.Windows.Forms.Panel
    Friend WithEvents Pnl1 As System.Windows.Forms.Panel
    Friend WithEvents Pnl2 As System.Windows.Forms.Panel
    Friend WithEvents Pnl3 As System.Windows.Forms.Panel
    Friend WithEvents Pnl4 As System.Windows.Forms.Panel
#End Region

#Region "Labels"
    Friend WithEvents FormLabel As System.Windows.Forms.Label
    Friend WithEvents Lbl1 As System.Windows.Forms.Label
    Friend WithEvents Lbl2 As System.Windows.Forms.Label
    Friend WithEvents Lbl3 As System.Windows.Forms.Label
    Friend WithEvents Lbl4 As System.Windows.Forms.Label
#End Region

#Region "Others"
    Friend WithEvents MyMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MyKeyboard As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents CreditCmb As System.Windows.Forms.ComboBox
    Friend WithEvents DebetCmb As System.Windows.Forms.ComboBox
    Friend WithEvents SumTxt As DalneRio.EVRAFEN.Controls.NumericTextBox
    Friend WithEvents C_Button As AdvancedButton

    Friend WithEvents lblStDate As System.Windows.Forms.Label
    Friend pickStAR As DalneRio.DateTimePickerControl.DateTimePicker
#End Region

#End Region

#Region "Initialize Control Subs"
    Private Sub InitializeComponent()
        ' 
        'DebCredForm
        ' 
        Me.Text = GetControlText("DebCredForm", "Text", CurrentLang)

        '**
        '*Form Panel & Form Label * _
        '* ***
        Me.FormPanel = New Panel
        With Me.FormPanel
            .Bounds = New Rectangle(0, 0, 240, 13)
            .BackColor = Color.LightGreen
            .Parent = Me
        End With

        Me.FormLabel = New Label
        With Me.FormLabel
            .Bounds = New Rectangle(0, 0, 240, 13)
            .TextAlign = ContentAlignment.TopCenter
            .Font = New Font("Microsoft Sans Serif", 7.0!, FontStyle.Bold)
            .Text = GetControlText("DebCredForm", "Text", CurrentLang)
            .ForeColor = Color.Black
            .Parent = Me.FormPanel
        End With


        '***
        'Begin Initializing
        '***


        Pos = New Point(0, 0)
        AddHandler Me.Closing, AddressOf Me.DebCred_Cancel
        Me.DebCredSaved = False
        DebCredSaved = True

        '-- Getting Pointer Pos --
        Pos.X += 17
        Pos.Y += 30

        'First Panel (1) -> Lbl1
        Me.Pnl1 = New Panel()
        With Me.Pnl1
            .BackColor = Color.LightGreen
            .Bounds = New Rectangle(Pos.X, Pos.Y, 77, 20)
            .Parent = Me
        End With

        Me.Lbl1 = New Label()
        With Me.Lbl1
            .Bounds = New Rectangle(0, 0, 77, 20)
            .Text = GetControlText("FrmMain", "StDteLab", CurrentLang)
            .ForeColor = Color.Black
            .TextAlign = ContentAlignment.TopRight
            .Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
            .Parent = Pnl1
        End With
        Pos.X += 77

        Me.DebetCmb = New ComboBox()
        With Me.DebetCmb
            .Bounds = New Rectangle(Pos.X, Pos.Y, 130, 20)
            .Parent = Me
        End With

#Region "Debetor, Creditor ComboBoxes"

        'Second Panel (2) -> Lbl2
        Pos.X -= 77
        Pos.Y += 25
        Me.Pnl2 = New Panel()
        With Me.Pnl2
            .BackColor = Color.LightGreen
            .Bounds = New Rectangle(Pos.X, Pos.Y, 77, 20)
            .Parent = Me
        End With

        Me.Lbl2 = New Label()
        With Me.Lbl2
            .Bounds = New Rectangle(0, 0, 77, 20)
            .Text = GetControlText("FrmMain", "EndDteLab", CurrentLang)
            .ForeColor = Color.Black
            .TextAlign = ContentAlignment.TopRight
            .Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
            .Parent = Pnl2
        End With
        Pos.X += 77


        Me.CreditCmb = New ComboBox()
        With Me.CreditCmb
            .Bounds = New Rectangle(Pos.X, Pos.Y, 130, 20)
            .Parent = Me
        End With

        'Two Combo Boxes containing accounts to and from where the transfer will be made
#End Region

        'Creating the Menu
        Me.MyMenu = New MainMenu()
        Me.Menu = Me.MyMenu

        'Creating the KeyBoard
        Me.MyKeyboard = New Microsoft.WindowsCE.Forms.InputPanel()

        '***
        'END Of Initializing
        '***

    End Sub
#End Region

End Class
