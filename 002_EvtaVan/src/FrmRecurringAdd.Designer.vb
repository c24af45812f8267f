Partial Class FrmRecurringAdd
#Region " Выбоpка "
    Friend pickStAR As DalneRio.DateTimePickerControl.DateTimePicker
    Friend pickEnAR As DalneRio.DateTimePickerControl.DateTimePicker
    Friend WithEvents MyMenu As System.Windows.Forms.MainMenu
    Friend WithEvents lblStDate As System.Windows.Forms.Label
    Friend WithEvents lblEndDate As System.Windows.Forms.Label
    Friend WithEvents FormPanel As System.Windows.Forms.Panel
    Friend WithEvents FormLabel As System.Windows.Forms.Label
    Friend WithEvents Pnl1 As System.Windows.Forms.Panel
    Friend WithEvents Pnl2 As System.Windows.Forms.Panel
    Friend WithEvents Lbl1 As System.Windows.Forms.Label
    Friend WithEvents Lbl2 As System.Windows.Forms.Label
    Friend WithEvents Pnl3 As System.Windows.Forms.Panel
    Friend WithEvents Pnl4 As System.Windows.Forms.Panel
    Friend WithEvents Lbl3 As System.Windows.Forms.Label
    Friend WithEvents C_Panel As System.Windows.Forms.Panel
    Friend WithEvents C_Button As AdvancedButton
    Friend WithEvents NegPos As System.Windows.Forms.CheckBox
    Friend WithEvents Lbl4 As System.Windows.Forms.Label
    Friend WithEvents SumTxt As DalneRio.EVRAFEN.Controls.NumericTextBox

    Friend WithEvents CmbPeriods As System.Windows.Forms.ComboBox
    Friend WithEvents MyKeyboard As Microsoft.WindowsCE.Forms.InputPanel
#End Region
#Region " Windows Form Designer generated code "
    Private Sub InitializeComponent()
        Me.Text = GetControlText("FrmMain", "JFRecLab", CurrentLang)
        Me.FormPanel = New System.Windows.Forms.Panel
        With Me.FormPanel
            .Bounds = New System.Drawing.Rectangle(0, 0, 240, 13)
            .BackColor = System.Drawing.Color.LightGreen
            .Parent = Me
        End With
        Me.FormLabel = New System.Windows.Forms.Label
        With Me.FormLabel
            .Bounds = New System.Drawing.Rectangle(0, 0, 240, 13)
        End With
        Me.FormLabel.TextAlign = ContentAlignment.TopCenter
        Me.FormLabel.Font = New Drawing.Font("Microsoft Sans Serif", 7, FontStyle.Bold)
        Me.FormLabel.Text = GetControlText("FrmRecurringAdd", "FormLabel", CurrentLang)
        Me.FormLabel.ForeColor = System.Drawing.Color.Black
        Me.FormLabel.Parent = Me.FormPanel

        Pos = New System.Drawing.Point(0, 0)
        AddHandler Me.Closing, AddressOf Me.Recurring_Cancel
        Me.RecurringOK = False
        Me.RecurringOK = True

        Pos.X += (17)
        Pos.Y += (30)
        ' Lbl Пнл
        Me.Pnl1 = New System.Windows.Forms.Panel()
        With Me.Pnl1
            .BackColor = System.Drawing.Color.LightGreen
            .Bounds = New System.Drawing.Rectangle(Pos.X, Pos.Y, 77, 20)
            .Parent = Me
        End With
        Me.Lbl1 = New System.Windows.Forms.Label
        With Me.Lbl1
            .Bounds = New System.Drawing.Rectangle(0, 0, 77, 20)
            .Text = GetControlText("FrmRecurringAdd", "Lbl1", CurrentLang)
            .ForeColor = Color.Black
            .TextAlign = ContentAlignment.TopRight
            .Font = New Drawing.Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
            .Parent = Me.Pnl1
        End With
        Pos.X += (77)
        Me.lblStDate = New System.Windows.Forms.Label
        With Me.lblStDate
            .Text = "lblStDate"
            .Bounds = New System.Drawing.Rectangle(Pos.X, Pos.Y, 130, 20)
            .Parent = Me
        End With
        Me.pickStAR = New DalneRio.DateTimePickerControl.DateTimePicker
        With Me.pickStAR
            .Location = Me.lblStDate.Location
            .Size = Me.lblStDate.Size
            .Value = Now.Date
            .Format = DalneRio.DateTimePickerControl.DateTimePickerFormat.Long
        End With
        With Me.lblStDate
            .Parent.Controls.Add(Me.pickStAR)
            .Parent.Controls.Remove(Me.lblStDate)
        End With
        ' Pnl End ************************************
        Pos.X -= (77)
        Pos.Y += (25)

        ' Lbl Пнл
        Me.Pnl2 = New System.Windows.Forms.Panel()
        With Me.Pnl2
            .BackColor = System.Drawing.Color.LightGreen
            .Bounds = New System.Drawing.Rectangle(Pos.X, Pos.Y, 77, 20)
            .Parent = Me
        End With
        Me.Lbl2 = New System.Windows.Forms.Label
        With Me.Lbl2
            .Bounds = New System.Drawing.Rectangle(0, 0, 77, 20)
            .Text = GetControlText("FrmRecurringAdd", "Lbl2", CurrentLang)
            .ForeColor = Color.Black
            .TextAlign = ContentAlignment.TopRight
            .Font = New Drawing.Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
            .Parent = Me.Pnl2
        End With
        Pos.X += (77)
        Me.lblEndDate = New System.Windows.Forms.Label
        With Me.lblEndDate
            .Text = "lblEndDate"
            .Bounds = New System.Drawing.Rectangle(Pos.X, Pos.Y, 130, 20)
            .Parent = Me
        End With
        Me.pickEnAR = New DalneRio.DateTimePickerControl.DateTimePicker
        With Me.pickEnAR
            .Location = Me.lblEndDate.Location
            .Size = Me.lblEndDate.Size
            .Value = Now.Date
            .Format = DalneRio.DateTimePickerControl.DateTimePickerFormat.Long
        End With

        With Me.lblEndDate
            .Parent.Controls.Add(Me.pickEnAR)
            .Parent.Controls.Remove(Me.lblEndDate)
        End With
        ' Pnl End ************************************
        Pos.X -= (77)
        Pos.Y += (25)

        ' Lbl Пнл
        Me.Pnl3 = New System.Windows.Forms.Panel()
        With Me.Pnl3
            .BackColor = System.Drawing.Color.LightGreen
            .Bounds = New System.Drawing.Rectangle(Pos.X, Pos.Y, 77, 20)
            .Parent = Me
        End With
        Me.Lbl3 = New System.Windows.Forms.Label
        With Me.Lbl3
            .Bounds = New System.Drawing.Rectangle(0, 0, 77, 20)
            .Text = GetControlText("FrmRecurringAdd", "Lbl3", CurrentLang)
            .ForeColor = Color.Black
            .TextAlign = ContentAlignment.TopRight
            .Font = New Drawing.Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
            .Parent = Me.Pnl3
        End With
        Pos.X += (77)
        Me.CmbPeriods = New System.Windows.Forms.ComboBox
        With Me.CmbPeriods
            .Bounds = New System.Drawing.Rectangle(Pos.X, Pos.Y, 130, 20)
            .Parent = Me
        End With
        ' Pnl End ************************************

        Me.MyMenu = New System.Windows.Forms.MainMenu
        Me.Menu = Me.MyMenu
        Me.MyKeyboard = New Microsoft.WindowsCE.Forms.InputPanel
        Populate_CmbPeriods()
    End Sub
#End Region
End Class
