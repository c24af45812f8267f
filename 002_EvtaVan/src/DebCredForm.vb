Imports EvtaVan.EVRAFEN.Utilities
Imports System.Data.SqlServerCe
Imports System.Runtime.InteropServices
Imports System.Reflection

''' <summary>
''' Lets the user pick a source account and a different target account from two combo boxes, then
''' copies their IDs into DebetValue and CreditValue when the form closes.
''' </summary>
Public Class DebCredForm

    ''' <summary>
    ''' Edit adds a date row and an amount row with a clear button below the two account rows.
    ''' </summary>
    Public Sub New(ByVal Edit As Boolean)
        MyBase.New()

        ' Must be set before InitializeComponent2, which loads the clear button's two icons from
        ' resources embedded in this assembly.
        asm = System.Reflection.Assembly.GetExecutingAssembly()
        ' Kept so Me_Closing knows whether the edit rows, and the keyboard they turn on, exist.
        isEditing = Edit
        Try
            InitializeComponent()
            ' InitializeComponent2 continues from the Pos left by InitializeComponent, so it must
            ' run second. Pos ends at (94, 55), so the date row lands at (17, 80) and the amount
            ' row at (17, 105).
            If Edit Then
                InitializeComponent2()
            End If
            'Add any initialization after the InitializeComponent() call

            PopulateDebet()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

#Region "Declaration"
    Private asm As Assembly
#Region "API"
    Private Declare Function FindWindow Lib "Coredll" Alias "FindWindowW" ( _
                           ByVal lpClassName() As Char, _
                           ByVal lpWindowName() As Char) As IntPtr

#End Region
    ''' <summary>
    ''' Layout cursor for the edit rows: each row moves it down 25 and left 77 for the label panel,
    ''' then right 77 for the input.
    ''' </summary>
    Private Pos As Point
    Private isEditing As Boolean
    ''' <summary>
    ''' Written by Me_Closing from the combo selections and read by DebCred_Cancel to decide whether
    ''' closing goes ahead.
    ''' </summary>
    Private DebCredSaved As Boolean
#End Region

    Private Sub InitializeComponent2()
#Region "StartDate TimePicker"

        Pos.X -= 77
        Pos.Y += 25
        Me.Pnl4 = New Panel()
        With Me.Pnl4
            .BackColor = Color.LightGreen
            .Bounds = New Rectangle(Pos.X, Pos.Y, 77, 20)
            .Parent = Me
        End With

        Me.Lbl4 = New Label()
        With Me.Lbl4
            .Bounds = New Rectangle(0, 0, 77, 20)
            .Text = GetControlText("FrmMain", "JFDteLab", CurrentLang)
            .ForeColor = Color.Black
            .TextAlign = ContentAlignment.TopRight
            .Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
            .Parent = Me.Pnl4
        End With
        Pos.X += 77

        Me.lblStDate = New System.Windows.Forms.Label()
        With Me.lblStDate
            .Text = "lblStDate"
            .Bounds = New Rectangle(Pos.X, Pos.Y, 130, 20)
            .Parent = Me
        End With
        Me.pickStAR = New DalneRio.DateTimePickerControl.DateTimePicker()
        With Me.pickStAR
            .Location = lblStDate.Location
            .Size = lblStDate.Size
            .Value = Now.Date()
            .Format = DalneRio.DateTimePickerControl.DateTimePickerFormat.ShortDate
        End With
        Me.lblStDate.Parent.Controls.Add(pickStAR)
        Me.lblStDate.Parent.Controls.Remove(lblStDate)

#End Region


#Region "Sum"
        Pos.X -= 77
        Pos.Y += 25
        Me.Pnl3 = New Panel()
        With Me.Pnl3
            .BackColor = Color.LightGreen
            .Bounds = New Rectangle(Pos.X, Pos.Y, 77, 20)
            .Parent = Me
        End With

        Me.Lbl3 = New Label()
        With Me.Lbl3
            .Bounds = New Rectangle(0, 0, 77, 20)
            .Text = GetControlText("FrmMain", "JFSumLab", CurrentLang)
            .ForeColor = Color.Black
            .TextAlign = ContentAlignment.TopRight
            .Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
            .Parent = Me.Pnl3
        End With
        Pos.X += 77

        Me.SumTxt = New DalneRio.EVRAFEN.Controls.NumericTextBox()
        With Me.SumTxt
            .Bounds = New Rectangle(Pos.X, Pos.Y, 110, 20)
            .Parent = Me
        End With
        Pos.X += 110

        Me.C_Panel = New Panel
        With Me.C_Panel
            .Bounds = New Rectangle(Pos.X, Pos.Y, 20, 20)
            .BackColor = Color.Red
            .Parent = Me
        End With

        Me.C_Button = New AdvancedButton
        With Me.C_Button
            .Bounds = New Rectangle(0, 0, 20, 20)
            .Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.c.gif"))
            .IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.cAlt.gif"))
            .Parent = C_Panel
        End With

#End Region

        Me.MyKeyboard.Enabled = True
    End Sub

    Private Sub C_Button_Click() Handles C_Button.Click
        ' Resets the amount to "0.00" and focuses the box, so further input goes straight to the
        ' amount.
        SumTxt.DecimalPart = False
        SumTxt.Text = "0.00"
        SumTxt.Focus()
    End Sub
#Region "Populate Combo Boxes"
    Private Sub PopulateDebet()
        Try
            ' The shared connection is closed in Finally, so it is released even when the query or
            ' reading fails.
            Connection.CnSQL.Open()
            Dim SelSql As String = "SELECT AccID, AccDescr FROM TblAccounts ORDER BY AccDescr"
            Dim SelCmd As SqlCeCommand = New SqlCeCommand(SelSql, Connection.CnSQL)
            Dim DR As SqlCeDataReader = SelCmd.ExecuteReader
            Dim ListItem As EVRAFEN.Utilities.ListItem
            ' Each row becomes a ListItem with the description as its text and AccID as its ID, in
            ' alphabetical order of description.
            While DR.Read
                ListItem = New EVRAFEN.Utilities.ListItem(CType(DR.Item("AccDescr"), String), CType(DR.Item("AccID"), Integer))
                DebetCmb.Items.Add(ListItem)
            End While
            DR.Close()
            SelCmd.Dispose()
        Catch SQLEx As SqlCeException
            MessageBox.Show(SQLEx.Message)
        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
        Finally
            Connection.CnSQL.Close()
        End Try
    End Sub

    Private Sub Populate_Credit()
        Try
            ' The shared connection is opened here and closed in Finally, even when the query
            ' fails.
            Connection.CnSQL.Open()

            ' Clear first, or each change of source account would add the accounts again.
            CreditCmb.Items.Clear()

            ' The source account is left out, so source and target can never be the same account.
            Dim SelSql As String = "SELECT AccID, AccDescr FROM TblAccounts WHERE AccID <> @AccID ORDER BY AccDescr"
            Dim SelCmd As SqlCeCommand = New SqlCeCommand(SelSql, Connection.CnSQL)
            ' The excluded ID comes from the selected source item. With no selection, the cast
            ' gives Nothing and reading ID throws, and the general Catch shows that message.
            SelCmd.Parameters.Add(New SqlCeParameter("@AccID", CType(DebetCmb.SelectedItem, EVRAFEN.Utilities.ListItem).ID))
            Dim DR As SqlCeDataReader = SelCmd.ExecuteReader
            Dim ListItem As EVRAFEN.Utilities.ListItem
            While DR.Read
                ListItem = New EVRAFEN.Utilities.ListItem(CType(DR.Item("AccDescr"), String), CType(DR.Item("AccID"), Integer))
                CreditCmb.Items.Add(ListItem)
            End While
            DR.Close()
            SelCmd.Dispose()
        Catch SQLEx As SqlCeException
            MessageBox.Show(SQLEx.Message)
        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
        Finally
            Connection.CnSQL.Close()
        End Try
    End Sub
#End Region

#Region "Form Event Handlers"
    Private Sub Me_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The source is checked before the target. For example, if a source is chosen but no
        ' target, the "MsgSelAccTo" warning is shown and the flag stays False, so the form stays
        ' open. The IDs are copied only when both are chosen.
        If (Me.DebetCmb.SelectedIndex = -1) Then
            MessageBox.Show(GetControlText("DebCredForm", "MsgSelAccFrom", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            DebCredSaved = False
        Else
            If (Me.CreditCmb.SelectedIndex = -1) Then
                MessageBox.Show(GetControlText("DebCredForm", "MsgSelAccTo", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                DebCredSaved = False
            Else
                DebetValue = CType(Me.DebetCmb.SelectedItem, EVRAFEN.Utilities.ListItem).ID
                CreditValue = CType(Me.CreditCmb.SelectedItem, EVRAFEN.Utilities.ListItem).ID
                DebCredSaved = True
                If isEditing Then
                    ' Only the edit layout turns the keyboard on, so only then is it turned off on
                    ' close.
                    Me.MyKeyboard.Enabled = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closing is cancelled while DebCredSaved is False. Me_Closing sets that flag from the two
    ''' combo boxes, so it has to run before this handler.
    ''' </summary>
    Protected Sub DebCred_Cancel(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If DebCredSaved = False Then
            e.Cancel = True
        Else
            e.Cancel = False
        End If
    End Sub
    ''' <summary>
    ''' Every change of source rebuilds the target list, and clearing the list drops any earlier
    ''' target selection, so the target must be chosen again.
    ''' </summary>
    Private Sub DebetCmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DebetCmb.SelectedIndexChanged
        Call Populate_Credit()
    End Sub
#End Region

End Class
