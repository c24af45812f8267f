' Builds and runs the register entry screen of the main form. It lays out the entry controls and
' fills the budget and transaction-type combos. It also deletes a recurring template and saves
' either a single register row or a linked two-row transfer. Every database step opens the shared
' CnSQL connection and closes it again in its own Finally block, so these calls must not overlap.
' Choosing index 0 ("AddNew") in either combo opens a sub-form after the current field values are
' stored in InCallFormData. After each change the recurrings and the register are reloaded before
' the view is shown again.
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.Sqlclient
Imports System.Data.Common
Imports System.Data.sqlServerCe

Imports OpenNETCF.Win32


Imports DalneRio

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form
    '--------------------------------------------------------------------------------------------------------
    '-----------
    '-----------

#Region "Delete_Recurring_Template"

    ''' <summary>
    ''' Works in two phases. First it reads the RecurringID of the register row at
    ''' JFGrid.LineDataIndex, and if several rows match, the last one read wins. If no row matches,
    ''' RecurringID keeps its default of 0. Then it deletes the template and unlinks the rows that
    ''' used it.
    ''' </summary>
    Private Sub Delete_Recurring_Template(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Button2 makes "No" the preselected answer, so the user must actively confirm the delete.
        If (System.Windows.Forms.MessageBox.Show(GetControlText("FrmMain", "MsgRecurDel", CurrentLang), "Money Expert", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
        If Not (RecurringsFilled) Then Fill_Recurrings()
        Dim RecurringID As Integer
        Try
            ' Both Catch blocks leave the Sub, so when the lookup fails no delete or update is
            ' attempted.
            CnSQL.Open()
            Dim str As String
            str = "SELECT RecurringID FROM TblRegister WHERE RegID=" & JFGrid.LineDataIndex
            Dim CM As New SqlCeCommand(str, CnSQL)
            Dim DR As SqlCeDataReader
            DR = CM.ExecuteReader
            While DR.Read()
                RecurringID = DR.Item("RecurringID")
            End While
            DR.Close()
            CM.Dispose()
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
            CnSQL.Close()
            Exit Sub
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            CnSQL.Close()
            Exit Sub
        Finally
            CnSQL.Close()
        End Try
        ' The delete and the unlink share one transaction, so a failure in either rolls back both.
        ' Only SqlCeException is caught here; any other exception still passes through Finally,
        ' which closes the connection.
        CnSQL.Open()
        Dim transaction As SqlCeTransaction = CnSQL.BeginTransaction()
        Dim CM1 As New SqlCeCommand()
        CM1.Connection = CnSQL
        CM1.Transaction = transaction
        Try
            Dim str As String
            str = "DELETE FROM TblRecurrings WHERE RecID=" & RecurringID
            CM1.CommandText = str
            CM1.ExecuteNonQuery()
            ' RecurringID 0 is the same value JF_AddRecord writes for rows that have no recurring
            ' template.
            str = "UPDATE TblRegister SET RecurringID = 0 WHERE RecurringID=" & RecurringID
            CM1.CommandText = str : CM1.ExecuteNonQuery()
            transaction.Commit()
        Catch ex As SqlCeException
            transaction.Rollback()
            Call MessageBox.Show(ex.Message)
        Finally
            CM1.Dispose()
            transaction.Dispose()
            CnSQL.Close()
        End Try

        ' This refresh runs even when the transaction was rolled back. Recurrings are reloaded
        ' before Execute_Recurring so it works on the current set, and the register is rebuilt
        ' before the journal for AccountSelected is loaded with SortJFstr.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        'ReFill Recurrings after its Delete
        Call Fill_Recurrings()
        Call Execute_Recurring()
        Call Register_Clear()
        Call Fill_Register()
        Call Journal_Fact_Load(AccountSelected, SortJFstr)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

#End Region

#Region "Create_JF_AddEntry"

    ''' <summary>
    ''' Places the entry controls on pWork at fixed pixel positions, using CurX as a moving cursor.
    ''' The first step moves it from (0,13) to (17,15), so the four labels sit at Y = 15, 40, 65 and
    ''' 90.
    ''' </summary>
    Private Sub Create_JF_AddEntry()
        Dim CurX As New Point(0, 13)

        CurX.X = CurX.X + 17 : CurX.Y = CurX.Y + 2
        DateLab = New System.Windows.Forms.Label
        DateLab.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 77, 20)
        DateLab.Text = GetControlText("FrmMain", "DateLab", CurrentLang)
        DateLab.BackColor = Color.LightGreen : DateLab.ForeColor = Color.Black : DateLab.TextAlign = ContentAlignment.TopRight : DateLab.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold) : DateLab.Parent = pWork
        CurX.Y = CurX.Y + 25

        BudLab = New System.Windows.Forms.Label
        BudLab.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 77, 20)
        BudLab.Text = GetControlText("FrmMain", "BudLab", CurrentLang)
        BudLab.BackColor = Color.LightGreen : BudLab.ForeColor = Color.Black : BudLab.TextAlign = ContentAlignment.TopRight : BudLab.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold) : BudLab.Parent = pWork
        CurX.Y = CurX.Y + 25

        TransLab = New System.Windows.Forms.Label
        TransLab.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 77, 20)
        TransLab.Text = GetControlText("FrmMain", "TransLab", CurrentLang)
        TransLab.BackColor = Color.LightGreen : TransLab.ForeColor = Color.Black : TransLab.TextAlign = ContentAlignment.TopRight : TransLab.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold) : TransLab.Parent = pWork
        CurX.Y = CurX.Y + 25

        SumLab = New System.Windows.Forms.Label
        SumLab.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 77, 20)
        SumLab.Text = GetControlText("FrmMain", "SumLab", CurrentLang)
        SumLab.BackColor = Color.LightGreen : SumLab.ForeColor = Color.Black : SumLab.TextAlign = ContentAlignment.TopRight : SumLab.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold) : SumLab.Parent = pWork

        ' Jumps to the input column: X = 17 + 77 = 94 and Y = 90 - 75 = 15, which puts each input
        ' on the same row as its label.
        CurX.X = CurX.X + 77 : CurX.Y = CurX.Y - 75
        lblStDate = New System.Windows.Forms.Label
        lblStDate.Text = "lblStDate"
        lblStDate.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 130, 20)
        lblStDate.Parent = pWork
        ' lblStDate only supplies a position and size. The date picker takes its place in the same
        ' parent, and the label is then removed.
        pickStAR = New DateTimePickerControl.DateTimePicker
        pickStAR.Location = lblStDate.Location
        pickStAR.Size = lblStDate.Size
        pickStAR.Value = Now.Date
        pickStAR.Format = DateTimePickerControl.DateTimePickerFormat.[Short]
        lblStDate.Parent.Controls.Add(pickStAR)
        lblStDate.Parent.Controls.Remove(lblStDate)
        CurX.Y = CurX.Y + 25

        BudCmb = New System.Windows.Forms.ComboBox
        BudCmb.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 130, 20) : BudCmb.Parent = pWork
        CurX.Y = CurX.Y + 25

        TransCmb = New System.Windows.Forms.ComboBox
        TransCmb.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 130, 20) : TransCmb.Parent = pWork
        CurX.Y = CurX.Y + 25

        ' The sum box sits at (94,90) and is 70 wide, so the red C_Panel starts at X = 164 and
        ' NegPos at X = 186.
        SumTxt = New DalneRio.EVRAFEN.Controls.NumericTextBox
        SumTxt.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 70, 20) : SumTxt.Parent = pWork
        CurX.X = CurX.X + 70

        C_Panel = New System.Windows.Forms.Panel : C_Panel.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 20, 20) : C_Panel.BackColor = Color.Red : C_Panel.Parent = pWork

        ' C_Button is placed at (0,0) inside C_Panel, so the 20x20 panel acts as its frame.
        C_Button = New AdvancedButton : C_Button.Bounds = New System.Drawing.Rectangle(0, 0, 20, 20)

        ' The resource names must match the embedded resource names exactly, because the bitmaps
        ' are read from the assembly manifest.
        C_Button.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.c.gif"))
        C_Button.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.cAlt.gif"))

        C_Button.Parent = C_Panel
        CurX.X = CurX.X + 22

        ' NegPos starts checked. JF_AddRecord decides from the transaction's TransType whether
        ' "Pos" yields a positive or a negative amount.
        NegPos = New System.Windows.Forms.CheckBox
        NegPos.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 40, 20)
        NegPos.Text = "Pos" : NegPos.Checked = True : NegPos.Font = New Font("Microsoft Sans Serif", 7, FontStyle.Bold) : NegPos.Parent = pWork
        ' Moves back to X = 186 - 62 - 92 = 32 and down to Y = 90 + 50 = 140. Save goes at
        ' (32,140) and Cancel at (130,140).
        CurX.X = CurX.X - 62 - 92
        CurX.Y = CurX.Y + 50
        '############################################
        BtnJFSave = New AdvancedButton
        BtnJFSave.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 78, 23)

        BtnJFSave.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.SveJf.gif"))
        BtnJFSave.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.SveAccOn.gif"))

        BtnJFSave.Parent = pWork
        CurX.X = CurX.X + 98
        '--------------------------------------------
        BtnJFCancel = New AdvancedButton
        BtnJFCancel.Bounds = New System.Drawing.Rectangle(CurX.X, CurX.Y, 78, 23)

        BtnJFCancel.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CncJf.gif"))
        BtnJFCancel.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CncAccOn.gif"))

        BtnJFCancel.Parent = pWork
    End Sub

#End Region

#Region "PopulateLocalBudCmb"

    ''' <summary>
    ''' Index 0 is always the localized "AddNew" text, followed by one ListItem per TblBudgets row
    ''' in table order. BudCmb_SelectedIndexChanged depends on that index 0. If an error occurs, it
    ''' is shown and the combo may be left partly filled.
    ''' </summary>
    Private Sub PopulateLocalBudCmb()
        If Not (BudgetsFilled) Then Fill_Budgets()
        Try
            BudCmb.Items.Clear()
            BudCmb.Items.Add(GetControlText("FrmMain", "AddNew", CurrentLang))
            For Each RowItem As DataRow In Ds.Tables("TblBudgets").Rows
                Dim ValBudDescr As String = RowItem("BudDescr")
                Dim ValBudID As Integer = RowItem("BudID")
                Dim BudCmbx_Item As New EVRAFEN.Utilities.ListItem(ValBudDescr, ValBudID)
                BudCmb.Items.Add(BudCmbx_Item)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The branch is chosen by the FormActive string. In entry or edit mode, index 0 opens a new
    ''' budget and any other index reloads the transaction types. In transaction mode, every change
    ''' goes to TrType_AddNew.
    ''' </summary>
    Private Sub BudCmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BudCmb.SelectedIndexChanged
        If FormActive = "pJF_AddEntry" Or FormActive = "pJF_EditEntry" Then
            If BudCmb.SelectedIndex = 0 Then                                       'Budget "AddNew" choosen
                Call jf_Bud_AddNew()
            Else
                Call Populate_TransCmb()
            End If
        ElseIf FormActive = "Add_Transaction" Or FormActive = "Edit_Transaction" Then
            Call TrType_AddNew()
        End If
    End Sub

    ''' <summary>
    ''' Setting SelectedIndex to -1 from here or from ShowTransferForm raises this handler again,
    ''' and that call takes the first branch and sets TransferON to False.
    ''' </summary>
    Private Sub TransCmb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TransCmb.SelectedIndexChanged
        If TransCmb.SelectedIndex = -1 Then
            TransferON = False
        ElseIf TransCmb.SelectedIndex = 0 Then                                                          'transaction type "AddNew" choosen
            jf_Tr_AddNew()
        Else
            ' Transfers are allowed only for new entries. While editing, the choice is rejected
            ' and the selection is cleared.
            If EnableTransfer(TransCmb.SelectedItem) Then
                If FormActive <> "pJF_EditEntry" Then
                    TransferON = True : Call ShowTransferForm()
                Else
                    Dim msg As String = GetControlText("FrmMain", "MsgCantChangeToTransfer", CurrentLang)
                    MessageBox.Show(msg, "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    TransferON = False : TransCmb.SelectedIndex = -1
                End If
            Else : TransferON = False
            End If
        End If
    End Sub

#Region "jf_Bud_AddNew"

    ''' <summary>
    ''' The search loop stops at UBound(Manage) - 1, so the last element of Manage is never
    ''' compared.
    ''' </summary>
    Private Sub jf_Bud_AddNew()                                                           'from BudCmb_SelectedIndexChanged
        '--------------------------------------------------------------------------------
        inCall = True
        '--------------------------------------------------------------------------------
        InCallFormData = New InCallFormDataTemplate
        ' Save Data from opening Form. to be able to get them on return
        For i As Integer = 0 To UBound(Manage) - 1
            ' If no entry matches FormActive, CallingFormID keeps its default value.
            If Manage(i).FormName = FormActive Then
                InCallFormData.CallingFormID = Manage(i).Index
                Exit For
            End If
        Next
        InCallFormData.FieldDte = pickStAR.Value : InCallFormData.FieldTwo = SumTxt.Text
        ' ComboOne holds the sign: 1 when Pos is checked, 0 when it is not.
        If NegPos.Checked Then InCallFormData.ComboOne = 1 Else InCallFormData.ComboOne = 0
        ' Sets SelBudLine to 0 before the budget form opens.
        SelBudLine = 0
        '--------------------------------------------------------------------------------
        Call OpenForm(FormID.Add_Budget, False)
        '--------------------------------------------------------------------------------
        BudTxt.Text = ""
        ' Runs after OpenForm returns: it clears the budget text and preselects image index 1.
        DalneRio.EVRAFEN.Controls.ImageSelect.Items.SelectedIndex = 1
    End Sub

#End Region

#Region "jf_Tr_AddNew"

    ''' <summary>
    ''' Works like jf_Bud_AddNew but also stores the BudCmb index in ComboTwo, so the budget can be
    ''' selected again after OpenForm.
    ''' </summary>
    Private Sub jf_Tr_AddNew()                                                           'from TransCmb_SelectedIndexChanged
        '--------------------------------------------------------------------------------
        inCall = True
        '--------------------------------------------------------------------------------
        InCallFormData = New InCallFormDataTemplate
        ' Save Data from opening Form. to be able to get them on return
        For i As Integer = 0 To UBound(Manage) - 1
            If Manage(i).FormName = FormActive Then
                InCallFormData.CallingFormID = Manage(i).Index
                Exit For
            End If
        Next
        InCallFormData.FieldDte = pickStAR.Value : InCallFormData.FieldTwo = SumTxt.Text
        InCallFormData.ComboTwo = BudCmb.SelectedIndex
        If NegPos.Checked Then InCallFormData.ComboOne = 1 Else InCallFormData.ComboOne = 0
        SelTrLine = 0
        '--------------------------------------------------------------------------------
        Call OpenForm(FormID.Add_Transaction, False)
        '--------------------------------------------------------------------------------
        MyTxt1.Text = ""
        ' Setting SelectedIndex raises BudCmb_SelectedIndexChanged, and its branch depends on
        ' FormActive at that moment.
        BudCmb.SelectedIndex = InCallFormData.ComboTwo
        TypeCmb.SelectedIndex = -1
    End Sub

#End Region


#Region "EnableTransfer()"
    ''' <summary>
    ''' Returns True only when the transaction type's TransType is 3. If no row exists or a database
    ''' error occurs, it returns False, and if several rows are read, the last one decides.
    ''' </summary>
    Private Function EnableTransfer(ByVal TransCmb_Item As EVRAFEN.Utilities.ListItem) As Boolean
        Dim RetVal As Boolean
        Try
            CnSQL.Open()
            Dim str As String
            str = "SELECT TransType FROM TblTransactionTypes WHERE TransID=" & TransCmb_Item.ID
            Dim CM As New SqlCeCommand(str, CnSQL)
            Dim DR As SqlCeDataReader
            DR = CM.ExecuteReader
            While DR.Read()
                If DR.Item("TransType") = 3 Then RetVal = True Else RetVal = False
            End While
            DR.Close()
            CM.Dispose()
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            CnSQL.Close()
        End Try
        If RetVal Then Return True Else Return False
    End Function
#End Region


    ''' <summary>
    ''' A transfer needs at least two accounts with AccID &lt;&gt; 0. With fewer, the selection is
    ''' cleared, and the resulting handler call resets TransferON to False.
    ''' </summary>
    Private Sub ShowTransferForm()
        If Ds.Tables("TblAccounts").Compute("Count(AccID)", "AccID <> 0") < 2 Then
            Dim msg As String = GetControlText("FrmMain", "MsgCantTransferOneAcc", CurrentLang)
            MessageBox.Show(msg, "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            TransCmb.SelectedIndex = -1
            Exit Sub
        End If
        Dim dbc_form As New DebCredForm(False)                                                                     'without checking for available other Accounts
        ' Preselects the current AccountSelected as the debit account when it is in the list;
        ' otherwise DebetCmb keeps its own default.
        For i As Integer = 0 To dbc_form.DebetCmb.Items.Count - 1
            If CType(dbc_form.DebetCmb.Items(i), EVRAFEN.Utilities.ListItem).ID = AccountSelected Then
                dbc_form.DebetCmb.SelectedIndex = i
                Exit For
            End If
        Next
        ' The dialog is modal and is disposed as soon as it closes.
        dbc_form.ShowDialog()
        dbc_form.Dispose()
    End Sub

    ''' <summary>
    ''' Lists the transaction types of the selected budget. For example, a budget with ID 4 produces
    ''' the filter "BudgetID = 4". As in BudCmb, index 0 holds "AddNew".
    ''' </summary>
    Private Sub Populate_TransCmb()
        If Not TransactionTypesFilled Then
            Call Fill_TransTypes()
        End If
        Try
            Dim BudCmbx_Item As EVRAFEN.Utilities.ListItem = BudCmb.SelectedItem
            TransCmb.Items.Clear()
            Dim TransRow() As DataRow
            TransRow = Ds.Tables("TblTransactionTypes").Select("BudgetID = " & BudCmbx_Item.ID)
            TransCmb.Items.Add(GetControlText("FrmMain", "AddNew", CurrentLang))
            For Each RowItem As DataRow In TransRow
                Dim ValTransDescr As String = RowItem("TransDescr")
                Dim ValTransID As Integer = RowItem("TransID")
                Dim TransCmbx_Item As New EVRAFEN.Utilities.ListItem(ValTransDescr, ValTransID)
                TransCmb.Items.Add(TransCmbx_Item)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the entry to TblRegister. A normal entry becomes one signed row for AccountSelected;
    ''' a transfer becomes two linked rows written in one transaction. The view then returns to the
    ''' register.
    ''' </summary>
    Private Sub JF_AddRecord()
        MJF = New EVRAFEN.Utilities.Transaction()
        Try
            Dim str As String
            Dim ValSum As String
            Dim RegInd As Integer
            CnSQL.Open()
            ' The format puts the month first with a two-digit year and uses the invariant
            ' culture, so the SQL date text does not depend on the device locale.
            Dim ValDte As String = pickStAR.Value.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture)
            ' If nothing is selected, or the selected item is the "AddNew" string rather than a
            ' ListItem, reading ID throws and Trans is set to -1.
            Try
                Dim TransCmbx_Item As EVRAFEN.Utilities.ListItem = TransCmb.SelectedItem
                MJF.Trans = TransCmbx_Item.ID
            Catch ex As Exception
                MJF.Trans = -1
            End Try
            ' Leaving here skips the refresh and OpenForm(FormID.Register) at the end. The Finally block still
            ' closes the connection.
            If MJF.isError Then Exit Sub
            ' TransType 1 keeps the sign of NegPos ("Pos" gives a positive amount), and every
            ' other type reverses it. For example, SumTxt "50" with Pos checked gives "50" for
            ' type 1 and "-50" for type 2.
            If Not TransferON Then
                str = "SELECT TransType FROM TblTransactionTypes WHERE TransID=" & MJF.Trans
                Dim CM As New SqlCeCommand(str, CnSQL)
                Dim DR As SqlCeDataReader
                DR = CM.ExecuteReader
                While DR.Read()
                    If DR.Item("TransType") = 1 Then                                                                     'Credit
                        If NegPos.Checked Then ValSum = SumTxt.Text Else ValSum = "-" & SumTxt.Text
                    Else                                                                                                         'Debet
                        If NegPos.Checked Then ValSum = "-" & SumTxt.Text Else ValSum = SumTxt.Text
                    End If
                End While
                DR.Close()
                CM.Dispose()
                str = "INSERT TblRegister(Dte,TransactionType,FldSum,AccountID, TransferID, RecurringID) VALUES(CONVERT(DATETIME, '" & ValDte & "'), " & MJF.Trans & ", CONVERT(MONEY, @FldSum), " & AccountSelected & ", 0, 0)"
                Dim CM1 As New SqlCeCommand(str, CnSQL)
                ' If no TransType row was read, ValSum is still Nothing and an empty string is
                ' sent instead.
                CM1.Parameters.Add("@FldSum", SqlDbType.NVarChar).Value = If(ValSum, "")
                CM1.ExecuteNonQuery()                                                                              'Insert New Record
                CM1.Dispose()
            Else
                ' The first row goes to DebetValue with the negated amount. Its RegID becomes the
                ' TransferID of both rows: if MAX(RegID) returns 120, both rows store TransferID
                ' 120, which links the pair.
                Dim transaction As SqlCeTransaction = CnSQL.BeginTransaction()
                Dim CM1 As New SqlCeCommand()
                CM1.Connection = CnSQL
                CM1.Transaction = transaction
                Try
                    str = "INSERT TblRegister(Dte,TransactionType,FldSum,AccountID, TransferID, RecurringID) VALUES(CONVERT(DATETIME, '" & ValDte & "'), " & MJF.Trans & ", CONVERT(MONEY, @FldSum), " & DebetValue & ", 0,0)"
                    CM1.CommandText = str
                    CM1.Parameters.Add("@FldSum", SqlDbType.NVarChar).Value = "-" & SumTxt.Text
                    CM1.ExecuteNonQuery()                                                                          'INSERT New Record
                    ' The parameter is cleared before reuse so @FldSum is not added a second time
                    ' when the credit row is inserted.
                    CM1.Parameters.Clear()
                    ' MAX(RegID) is read on the same transaction right after the insert, and its
                    ' result is taken as the new row's ID.
                    str = "SELECT MAX(RegID) AS LstInd FROM TblRegister"
                    CM1.CommandText = str
                    Dim DR As SqlCeDataReader
                    DR = CM1.ExecuteReader
                    While DR.Read()
                        RegInd = DR.Item("LstInd")
                    End While
                    DR.Close()
                    str = "UPDATE TblRegister SET TransferID = " & RegInd & " WHERE RegID = " & RegInd
                    CM1.CommandText = str : CM1.ExecuteNonQuery()
                    str = "INSERT TblRegister(Dte,TransactionType,FldSum,AccountID, TransferID, RecurringID) VALUES(CONVERT(DATETIME, '" & ValDte & "'), " & MJF.Trans & ", CONVERT(MONEY, @FldSum), " & CreditValue & ", " & RegInd & ", 0)"
                    CM1.CommandText = str
                    CM1.Parameters.Add("@FldSum", SqlDbType.NVarChar).Value = SumTxt.Text
                    CM1.ExecuteNonQuery()
                    transaction.Commit()
                    CM1.Dispose()
                    ' Makes the refreshed register show the source account of the transfer.
                    AccountSelected = DebetValue                                  'Set AccountSelected to Debet account after transfer
                Catch ex As SqlCeException
                    transaction.Rollback()
                    MsgBox("SQL: " & ex.Message)
                Finally
                    transaction.Dispose() : CM1.Dispose()
                End Try
            End If
        Catch ex As SqlCeException
            MsgBox("SQL: " & ex.Message)
        Catch ex As Exception
            MsgBox("GENERAL: " & ex.Message)
        Finally
            CnSQL.Close()
        End Try

        ' The refresh also runs after a caught exception. Only the isError exit above skips it.
        Call Register_Clear()
        Call Fill_Register()
        Call OpenForm(FormID.Register, True)
    End Sub


End Class
