' Collects the start date, end date and repeat period for a recurring entry. In edit mode it also
' adds an amount box with a reset button and a sign toggle. The constructor builds the base
' layout, and only when editing does it add the extra controls, which are placed relative to Pos.
' Closing checks the input and stores the result in RecurringOK. Recurring_Cancel reads that flag
' to cancel or allow a close, so it depends on Closing having set it first. MyKeyboard is enabled
' only while the amount box has focus.
Imports System.Globalization
Imports System.Threading.Thread
Imports System.Reflection
Imports System.ComponentModel

Public Class FrmRecurringAdd
    Inherits System.Windows.Forms.Form
#Region " General Variables "
    Private asm As Assembly = Assembly.GetExecutingAssembly()
    ''' <summary>
    ''' Layout cursor for the controls added in edit mode. For example, if it starts at (200,50),
    ''' the label panel goes at (123,75), SumTxt at (200,75), C_Panel at (270,75) and NegPos at
    ''' (292,75).
    ''' </summary>
    Private Pos As Drawing.Point
    ''' <summary>
    ''' Set only when the form is built with edit True. It makes Closing skip the past-start-date
    ''' check.
    ''' </summary>
    Private RecEdit As Boolean
    ''' <summary>
    ''' Holds the outcome of the last Closing validation. It stays False until a close passes every
    ''' check.
    ''' </summary>
    Private RecurringOK As Boolean
#End Region
#Region " Конструктоp "
    Private Declare Function FindWindow Lib "Coredll" Alias "FindWindowW" (ByVal lpClassName() As Char, ByVal lpWindowName() As Char) As IntPtr
#End Region
#Region " Constructor "
    Public Sub New(ByVal edit As Boolean)
        MyBase.New()
        ' Any error during construction is shown and then swallowed, so the caller may get a
        ' partly built form.
        Try
            Me.InitializeComponent()
            If edit Then
                Me.InitializeComponent2()
                Me.RecEdit = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
#End Region
#Region " Additional controls "
    Private Sub InitializeComponent2()
        '
        ' Lbl Пнл
        '
        Me.Pos.X -= 77
        Me.Pos.Y += 25

        Me.Pnl4 = New System.Windows.Forms.Panel
        With Me.Pnl4
            .BackColor = System.Drawing.Color.LightGreen
            .Bounds = New System.Drawing.Rectangle(Me.Pos.X, Me.Pos.Y, 77, 20)
            .Parent = Me
        End With
        Me.Lbl4 = New System.Windows.Forms.Label
        With Me.Lbl4
            .Bounds = New System.Drawing.Rectangle(0, 0, 77, 20)
            .Text = GetControlText("FrmMain", "JFSumLab", CurrentLang)
            .ForeColor = System.Drawing.Color.Black
            .TextAlign = ContentAlignment.TopRight
            .Font = New Drawing.Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
            .Parent = Me.Pnl4
        End With
        Me.Pos.X += 77
        '
        'SumTxt
        '
        Me.SumTxt = New DalneRio.EVRAFEN.Controls.NumericTextBox()
        With Me.SumTxt
            .Bounds = New System.Drawing.Rectangle(Me.Pos.X, Me.Pos.Y, 70, 20)
            .Parent = Me
        End With
        Me.Pos.X += 70
        '
        'C_Panel
        '
        Me.C_Panel = New System.Windows.Forms.Panel
        With Me.C_Panel
            .Bounds = New System.Drawing.Rectangle(Me.Pos.X, Me.Pos.Y, 20, 20)
            .BackColor = System.Drawing.Color.Red
            .Parent = Me
        End With
        Me.C_Button = New EvtaVan.AdvancedButton()
        With Me.C_Button
            .Bounds = New System.Drawing.Rectangle(0, 0, 20, 20)
            .Icon = New Bitmap(Me.asm.GetManifestResourceStream("EvtaVan.c.gif"))
            .IconOn = New Bitmap(Me.asm.GetManifestResourceStream("EvtaVan.cAlt.gif"))
            .Parent = Me.C_Panel
        End With
        Me.Pos.X += 22
        '
        'NegPos
        '
        Me.NegPos = New System.Windows.Forms.CheckBox
        With Me.NegPos
            .Bounds = New System.Drawing.Rectangle(Me.Pos.X, Me.Pos.Y, 40, 20)
            .Text = "Pos"
            .Checked = True
            .Font = New Drawing.Font("Microsoft Sans Serif", 7, FontStyle.Bold)
            .Parent = Me
        End With
        ' Pnl End ************************************

    End Sub
    ''' <summary>
    ''' Each item's code encodes the period. The tens digit is the unit (1 day, 2 week, 3 month, 4
    ''' year) and the ones digit is the count, so 23 means 3 weeks. The list is cleared first so
    ''' repeated calls do not add duplicates.
    ''' </summary>
    Private Sub Populate_CmbPeriods()
        Me.CmbPeriods.Items.Clear()
        Dim l As EVRAFEN.Utilities.ListItem
        l = New EVRAFEN.Utilities.ListItem(GetControlText("FrmRecurringAdd", "Day", CurrentLang), 11)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("2 " & GetControlText("FrmRecurringAdd", "Days", CurrentLang), 12)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("3 " & GetControlText("FrmRecurringAdd", "Days", CurrentLang), 13)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("4 " & GetControlText("FrmRecurringAdd", "Days", CurrentLang), 14)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("5 " & GetControlText("FrmRecurringAdd", "Days", CurrentLang), 15)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("6 " & GetControlText("FrmRecurringAdd", "Days", CurrentLang), 16)
        Me.CmbPeriods.Items.Add(l)

        l = New EVRAFEN.Utilities.ListItem(GetControlText("FrmRecurringAdd", "Week", CurrentLang), 21)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("2 " & GetControlText("FrmRecurringAdd", "Weeks", CurrentLang), 22)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("3 " & GetControlText("FrmRecurringAdd", "Weeks", CurrentLang), 23)
        Me.CmbPeriods.Items.Add(l)

        l = New EVRAFEN.Utilities.ListItem(GetControlText("FrmRecurringAdd", "Month", CurrentLang), 31)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("2 " & GetControlText("FrmRecurringAdd", "Months", CurrentLang), 32)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("3 " & GetControlText("FrmRecurringAdd", "Months", CurrentLang), 33)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("4 " & GetControlText("FrmRecurringAdd", "Months", CurrentLang), 34)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("5 " & GetControlText("FrmRecurringAdd", "Months", CurrentLang), 35)
        Me.CmbPeriods.Items.Add(l)
        l = New EVRAFEN.Utilities.ListItem("6 " & GetControlText("FrmRecurringAdd", "Months", CurrentLang), 36)
        Me.CmbPeriods.Items.Add(l)

        l = New EVRAFEN.Utilities.ListItem(GetControlText("FrmRecurringAdd", "Year", CurrentLang), 41)
        Me.CmbPeriods.Items.Add(l)
    End Sub
#End Region
#Region " FrmRecurringAdd_Closing "
    Private Sub FrmRecurringAdd_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim StDate, EndDate As Date
        StDate = Me.pickStAR.Value
        EndDate = Me.pickEnAR.Value
        ' Only new entries must not start in the past. Comparing with Now.Date ignores the time of
        ' day, so today's date passes.
        If Not Me.RecEdit Then
            If StDate < Now.Date Then
                MessageBox.Show(GetControlText("FrmRecurringAdd", "MsgStartsNotOK", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Me.RecurringOK = False
                Exit Sub
            End If
        End If
        ' An end date equal to the start date is accepted.
        If EndDate < StDate Then
            MessageBox.Show(GetControlText("FrmRecurringAdd", "MsgEndsNotOK", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Me.RecurringOK = False
            Exit Sub
        End If
        If Me.CmbPeriods.SelectedIndex = -1 Then
            MessageBox.Show(GetControlText("FrmRecurringAdd", "MsgSelValPer", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Me.RecurringOK = False
            Exit Sub
        End If
        ' Only a close that passes every check reaches here and turns the keyboard off.
        Me.RecurringOK = True
        Me.MyKeyboard.Enabled = False
    End Sub
#End Region
#Region " C_Button_Click "
    Private Sub C_Button_Click() Handles C_Button.Click
        ' Resets the amount to zero and puts focus back in the box, which also turns the keyboard
        ' on.
        Me.SumTxt.DecimalPart() = False
        Me.SumTxt.Text = "0.00"
        Me.SumTxt.Focus()
    End Sub
#End Region
#Region " NegPos_CheckStateChanged "
    Private Sub NegPos_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NegPos.CheckedChanged
        ' The caption follows the sign: checked shows Pos, and Pos is the default set in
        ' InitializeComponent2.
        If Me.NegPos.Checked Then
            Me.NegPos.Text = "Pos"
        Else
            Me.NegPos.Text = "Neg"
        End If
    End Sub
#End Region
#Region " Recurring_Cancel "
    Protected Sub Recurring_Cancel(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Closing never cancels by itself. This handler turns a failed validation into a cancelled
        ' close.
        If Me.RecurringOK = False Then
            e.Cancel() = True
        Else
            e.Cancel() = False
        End If
    End Sub
#End Region
#Region " SumTxt "
    Private Sub SumTxt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SumTxt.GotFocus
        ' Paired with LostFocus so the keyboard is on only while the amount is being typed.
        Me.MyKeyboard.Enabled = True
    End Sub
    Private Sub SumTxt_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SumTxt.LostFocus
        Me.MyKeyboard.Enabled = False
    End Sub
#End Region

End Class
