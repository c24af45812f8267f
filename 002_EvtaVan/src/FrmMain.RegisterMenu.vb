' The partial form drives the journal grid's context menu. A click on a grid line saves the line's
' register ID and pointer position, then builds a fresh menu whose items add or edit an entry,
' change the journal's sort order, create or manage a recurring template, or delete. Editing
' branches on the transaction type read from the database: a transfer (type 3) is edited as two
' TblRegister rows sharing one TransferID, and any other entry is loaded into the form's own edit
' panel. SelLine, TransferON, SortJFstr and the MPS position are form-level state shared by these
' methods. Each method that writes to the database reloads the register and the journal afterwards
' so the grid matches the stored rows.
Imports ctls
Imports OpenNETCF
Imports OpenNETCF.Windows.Forms
Imports OpenNETCF.Window
Imports System.Data.SqlServerCe
Imports System.Drawing
Imports EvtaVan.Connection
Imports DalneRio
Imports System.Globalization
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Opens editing for the selected grid line. It first reads the line's transaction type and
    ''' TransferID. A transfer is edited in a DebCredForm that rewrites both linked rows in one
    ''' transaction. Any other type fills the form's edit panel and its sum, sign, budget, type and
    ''' date controls.
    ''' </summary>
    Private Sub OpenEditTransaction(ByVal sender As Object, ByVal e As EventArgs)
        Dim SQLstr As String
        Dim cmd As SqlCeCommand
        Dim edr As SqlCeDataReader
        Dim LI As EVRAFEN.Utilities.ListItem
        SelLine = JFGrid.LineDataIndex
        Dim DSTo As Date
        Dim TransferID, TransType As Integer
        Try
            Connection.CnSQL.Open()
            ' SQL CE binds the "?" placeholder by position, so the name given to the parameter
            ' below does not have to appear in the text.
            SQLstr = "SELECT a.TransType, b.TransferID FROM TblTransactionTypes a INNER JOIN TblRegister b ON a.TransID = b.TransactionType WHERE b.RegID = ?"
            cmd = Connection.CnSQL.CreateCommand()
            cmd.CommandText = SQLstr
            cmd.Parameters.Add(New SqlCeParameter("@RegID", SelLine))
            cmd.Prepare()
            edr = cmd.ExecuteReader()
            ' TransferON is a form field, not a local, so if no register row matches SelLine it
            ' keeps the value left by the previous call.
            While edr.Read
                TransType = edr("TransType")
                ' For a transfer, TransferID holds the RegID of one row of the pair, and both rows
                ' carry that same TransferID; the queries below tell the two sides apart by this.
                If edr("TransType") = 3 Then
                    TransferID = edr("TransferID")
                    TransferON = True
                Else
                    TransferON = False
                End If
            End While
            edr.Close()
            cmd.Dispose()
        Catch exf As SqlCeException
            MsgBox(exf.Message)
        Catch exp As Exception
            MsgBox(exp.Message)
        Finally
            ' The connection is closed here on every path because the transfer branch opens and
            ' closes it again around each query.
            Connection.CnSQL.Close()
        End Try

        If TransferON Then
            Dim dc As New DebCredForm(True)
            Try
                Connection.CnSQL.Open()
                ' The row whose RegID equals its TransferID is the debit side. For example, rows
                ' 40 and 41 with TransferID 40 give row 40 as debit and row 41 as credit.
                SQLstr = "SELECT b.AccID, b.AccDescr FROM TblRegister a INNER JOIN TblAccounts b ON a.AccountId = b.AccID WHERE a.RegID = " & TransferID & " AND a.TransferID = " & TransferID
                cmd = New SqlCeCommand(SQLstr, Connection.CnSQL)
                edr = cmd.ExecuteReader()
                dc.DebetCmb.Items.Clear()
                While (edr.Read())
                    LI = New EVRAFEN.Utilities.ListItem(CStr(edr("AccDescr")), CInt(edr("AccID")))
                    dc.DebetCmb.Items.Add(LI)
                End While

                edr.Close()
                cmd.Dispose()
                Connection.CnSQL.Close()

                ' On an empty combo this assignment throws; the handler below catches it, the
                ' dialog is never shown, and the DialogResult check after the Try exits.
                dc.DebetCmb.SelectedIndex = 0

                Connection.CnSQL.Open()
                ' Every other row with the same TransferID is taken as the credit side.
                SQLstr = "SELECT b.AccID, b.AccDescr FROM TblRegister a INNER JOIN TblAccounts b ON a.AccountId = b.AccID WHERE a.RegID <> " & TransferID & " AND a.TransferID = " & TransferID
                cmd = New SqlCeCommand(SQLstr, Connection.CnSQL)
                edr = cmd.ExecuteReader()
                dc.CreditCmb.Items.Clear()
                While (edr.Read())
                    LI = New EVRAFEN.Utilities.ListItem(CStr(edr("AccDescr")), CInt(edr("AccID")))
                    dc.CreditCmb.Items.Add(LI)
                End While
                edr.Close()
                cmd.Dispose()
                Connection.CnSQL.Close()
                dc.CreditCmb.SelectedIndex = 0

                ' Grid column 1 supplies the date and column 3 the sum that seed the dialog.
                DSTo = JFGrid.SelectedItemValue(1)
                dc.pickStAR.Value = DSTo
                dc.SumTxt.Text = NumberToNumbTxtBox(CDec(JFGrid.SelectedItemValue(3))).Value
                ' With both account combos disabled, only the date and the sum can be changed in
                ' this dialog.
                dc.DebetCmb.Enabled = False
                dc.CreditCmb.Enabled = False
                dc.ShowDialog()
            Catch exf As SqlCeException
                MessageBox.Show(exf.Message)
            Catch exp As Exception
                MessageBox.Show(exp.Message)
            Finally
                Connection.CnSQL.Close()
            End Try
            ' A form that failed to load was never shown, and its default sum and date are not written.
            If dc.DialogResult = DialogResult.None Then dc.Dispose() : Exit Sub

            Cursor.Current = Cursors.WaitCursor
            Connection.CnSQL.Open()
            Dim cmdTrans As SqlCeTransaction
            ' Both updates share one transaction, so the two halves of the transfer are committed
            ' together or not at all.
            cmdTrans = Connection.CnSQL.BeginTransaction
            cmd = New SqlCeCommand
            cmd.Connection = Connection.CnSQL
            cmd.Transaction = cmdTrans

            Try
                DSTo = dc.pickStAR.Value
                ' The date is embedded as invariant MM/dd/yy text inside CONVERT, so the device
                ' culture's date order does not change the SQL text.
                SQLstr = "UPDATE TblRegister SET FldSum = CONVERT(MONEY, @Sum), Dte = CONVERT(DATETIME, '" & DSTo.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "') WHERE RegID = " & TransferID & " AND TransferID = " & TransferID
                cmd.CommandText = SQLstr
                ' The debit row gets the sum negated by prefixing "-" to its text, so "25.00" is
                ' stored as -25.00; the credit row below gets the same text unsigned.
                cmd.Parameters.Add(New SqlCeParameter("@Sum", "-" & dc.SumTxt.Text))
                cmd.ExecuteNonQuery()
                ' The parameters are cleared so the second command carries only its own @Sum.
                cmd.Parameters.Clear()
                SQLstr = "UPDATE TblRegister SET FldSum = CONVERT(MONEY, @Sum), Dte = CONVERT(DATETIME, '" & DSTo.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "') WHERE RegID <> " & TransferID & " AND TransferID = " & TransferID
                cmd.CommandText = SQLstr
                cmd.Parameters.Add(New SqlCeParameter("@Sum", dc.SumTxt.Text))
                cmd.ExecuteNonQuery()
                cmdTrans.Commit()
            Catch exb As SqlCeException
                MsgBox("ERROR")
                ' Rolling back here also undoes the first update if the second one failed.
                cmdTrans.Rollback()
                cmd.Dispose()
            Finally
                cmdTrans.Dispose()
                cmd.Dispose()
                Connection.CnSQL.Close()
            End Try
            dc.Dispose()

            ' The register table is refilled before the journal is loaded for the current account
            ' and sort order.
            Register_Clear()
            Fill_Register()
            Journal_Fact_Load(AccountSelected, SortJFstr)
            Cursor.Current = Cursors.Default
        Else
            OpenForm(FormID.pJF_EditEntry, False)
            Dim EditSum As NumberTxt = NumberToNumbTxtBox(CDec(JFGrid.SelectedItemValue(3)))
            SumTxt.Text = EditSum.Value
            ' Pos is set as JF_EditRecord reads it back: for TransType 1 it keeps the sum's sign,
            ' for the other types it makes the sum negative.
            NegPos.Checked = (EditSum.BoolValue <> (TransType = 1))
            ' The edit panel's sum field is set with DecimalPart off after the sum text is
            ' assigned.
            SumTxt.DecimalPart = False


            Try
                Dim dr As DataRow()
                Dim row As DataRow
                Dim CmbID, TransID As Integer
                ' The type is looked up in the in-memory DataSet rather than the database. If
                ' several rows match, the last one wins; if none match, TransID stays 0.
                dr = Ds.Tables("TblRegister").Select("RegID = " & JFGrid.LineDataIndex)

                For Each row In dr
                    TransID = row("TransactionType")
                Next

                dr = Ds.Tables("TblTransactionTypes").Select("TransID = " & TransID)

                For Each row In dr
                    CmbID = row("BudgetID")
                Next
                Dim count As Integer
                ' Index 0 of both lists is the "AddNew" text. An item that is not listed leaves
                ' its list unchosen.
                For count = 1 To BudCmb.Items.Count - 1
                    LI = BudCmb.Items.Item(count)
                    If LI.ID = CmbID Then
                        Exit For
                    End If
                Next
                ' When nothing matches, the For loop finishes its last pass and leaves count equal
                ' to Items.Count. With five items count ends at 5, the test fails and
                ' SelectedIndex is left as it was.
                If count < BudCmb.Items.Count Then BudCmb.SelectedIndex = count

                For count = 1 To TransCmb.Items.Count - 1
                    LI = TransCmb.Items.Item(count)
                    If LI.ID = TransID Then
                        Exit For
                    End If
                Next

                If count < TransCmb.Items.Count Then TransCmb.SelectedIndex = count

                ' The date comes from grid column 1, as in the transfer branch.
                DSTo = JFGrid.SelectedItemValue(1)
                pickStAR.Value = DSTo


            Catch exf As Exception
                MsgBox(exf.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Stores the line's register ID and the pointer position in Connection.MPS, with pWork.Top
    ''' added to Y, before the menu is built and shown.
    ''' </summary>
    Private Sub JFGrid_LineClick(ByVal e As System.Windows.Forms.MouseEventArgs) Handles JFGrid.LineClick
        SelLine = JFGrid.LineDataIndex
        Connection.MPS.X = e.X
        Connection.MPS.Y = e.Y + pWork.Top
        JFGridContextMenu_Show()
    End Sub

    ''' <summary>
    ''' A new ContextMenu is built on every click, so the enabled and checked states always reflect
    ''' the current line and the current SortJFstr.
    ''' </summary>
    Private Sub JFGridContextMenu_Show()
        Dim JFGridContextMenu As New ContextMenu
        Dim JFGridMenuItem, RecurringMenuItem, SortMenuItem As MenuItem
        Dim row As DataRow
        Dim rows() As DataRow
        Dim DateASC As Boolean
        Try
            ' DateASC is set when the selected register row has a RecurringID above zero, meaning
            ' the line is already linked to a template. Only the recurring submenu reads it.
            rows = Ds.Tables("TblRegister").Select("RegID=" & JFGrid.LineDataIndex)
            For Each row In rows
                If row("RecurringID") > 0 Then
                    DateASC = True
                End If
            Next
        Catch exp As Exception
            MessageBox.Show(exp.Message)
        End Try

        JFGridMenuItem = New MenuItem
        JFGridMenuItem.Text = GetControlText("FrmMain", "CNitemNew", Connection.CurrentLang)
        AddHandler JFGridMenuItem.Click, AddressOf OpenNewTransaction
        ' A data index of 0 disables New, Edit, the recurring submenu and Delete; the sort submenu
        ' stays enabled.
        If JFGrid.LineDataIndex = 0 Then
            JFGridMenuItem.Enabled = False
        End If
        JFGridContextMenu.MenuItems.Add(JFGridMenuItem)
        ' -----------------------------------------------------------------
        JFGridMenuItem = New MenuItem
        JFGridMenuItem.Text = GetControlText("FrmMain", "CNitemEdit", Connection.CurrentLang)
        AddHandler JFGridMenuItem.Click, AddressOf OpenEditTransaction
        If JFGrid.LineDataIndex = 0 Then
            JFGridMenuItem.Enabled = False
        End If
        JFGridContextMenu.MenuItems.Add(JFGridMenuItem)

        JFGridMenuItem = New MenuItem
        JFGridMenuItem.Text = GetControlText("FrmMain", "CNitemSort", Connection.CurrentLang)
        ' SortMenuItem
        SortMenuItem = New MenuItem
        SortMenuItem.Text = GetControlText("FrmMain", "CNitemDte", Connection.CurrentLang)
        RecurringMenuItem = New MenuItem
        RecurringMenuItem.Text = GetControlText("FrmMain", "CNitemDescending", Connection.CurrentLang)
        ' The check marks compare SortJFstr with the same literal strings that the Reload handlers
        ' assign, so a change to one set of strings must be made to the other.
        If SortJFstr = "Dte DESC" Then
            RecurringMenuItem.Checked = True
        End If
        AddHandler RecurringMenuItem.Click, AddressOf ReloadJFdteDesc
        SortMenuItem.MenuItems.Add(RecurringMenuItem)
        RecurringMenuItem = New MenuItem
        RecurringMenuItem.Text = GetControlText("FrmMain", "CNitemAscending", Connection.CurrentLang)
        If SortJFstr = "Dte ASC" Then
            RecurringMenuItem.Checked = True
        End If
        SortMenuItem.MenuItems.Add(RecurringMenuItem)
        AddHandler RecurringMenuItem.Click, AddressOf ReloadJFdteAsc
        JFGridMenuItem.MenuItems.Add(SortMenuItem)
        'SortMenuItem--
        SortMenuItem = New MenuItem
        SortMenuItem.Text = GetControlText("FrmMain", "CNitemDescr", Connection.CurrentLang)
        RecurringMenuItem = New MenuItem
        RecurringMenuItem.Text = GetControlText("FrmMain", "CNitemDescending", Connection.CurrentLang)
        If SortJFstr = "TransDescr DESC" Then
            RecurringMenuItem.Checked = True
        End If
        AddHandler RecurringMenuItem.Click, AddressOf ReloadJFdescrDesc
        SortMenuItem.MenuItems.Add(RecurringMenuItem)
        RecurringMenuItem = New MenuItem
        RecurringMenuItem.Text = GetControlText("FrmMain", "CNitemAscending", Connection.CurrentLang)
        If SortJFstr = "TransDescr ASC" Then
            RecurringMenuItem.Checked = True
        End If
        AddHandler RecurringMenuItem.Click, AddressOf ReloadJFdescrAsc
        SortMenuItem.MenuItems.Add(RecurringMenuItem)
        JFGridMenuItem.MenuItems.Add(SortMenuItem)
        'SortMenuItem--
        SortMenuItem = New MenuItem
        SortMenuItem.Text = GetControlText("FrmMain", "CNitemSum", Connection.CurrentLang)
        RecurringMenuItem = New MenuItem
        RecurringMenuItem.Text = GetControlText("FrmMain", "CNitemDescending", Connection.CurrentLang)
        If SortJFstr = "FldSum DESC" Then
            RecurringMenuItem.Checked = True
        End If
        AddHandler RecurringMenuItem.Click, AddressOf ReloadJFsumDesc
        SortMenuItem.MenuItems.Add(RecurringMenuItem)
        RecurringMenuItem = New MenuItem
        RecurringMenuItem.Text = GetControlText("FrmMain", "CNitemAscending", Connection.CurrentLang)
        If SortJFstr = "FldSum ASC" Then
            RecurringMenuItem.Checked = True
        End If
        AddHandler RecurringMenuItem.Click, AddressOf ReloadJFsumAsc
        SortMenuItem.MenuItems.Add(RecurringMenuItem)
        JFGridMenuItem.MenuItems.Add(SortMenuItem)


        JFGridContextMenu.MenuItems.Add(JFGridMenuItem)
        ' Меню Создать периодическую транзакцию
        JFGridMenuItem = New MenuItem
        JFGridMenuItem.Text = GetControlText("FrmMain", "CNitemRecur", Connection.CurrentLang)
        RecurringMenuItem = New MenuItem
        RecurringMenuItem.Text = GetControlText("FrmMain", "CNitemMkRecur", Connection.CurrentLang)
        AddHandler RecurringMenuItem.Click, AddressOf MakeRecurring
        ' Make is enabled only for a line that is not yet linked to a template; Edit and Delete
        ' are enabled only for a line that is.
        If DateASC Then
            RecurringMenuItem.Enabled = False
        End If
        JFGridMenuItem.MenuItems.Add(RecurringMenuItem)
        RecurringMenuItem = New MenuItem
        RecurringMenuItem.Text = GetControlText("FrmMain", "CNitemEditRecur", Connection.CurrentLang)
        AddHandler RecurringMenuItem.Click, AddressOf Edit_Recurring_Template
        If Not DateASC Then
            RecurringMenuItem.Enabled = False
        End If
        JFGridMenuItem.MenuItems.Add(RecurringMenuItem)
        RecurringMenuItem = New MenuItem
        RecurringMenuItem.Text = GetControlText("FrmMain", "CNitemDelRecur", Connection.CurrentLang)
        If Not DateASC Then
            RecurringMenuItem.Enabled = False
        End If
        AddHandler RecurringMenuItem.Click, AddressOf Delete_Recurring_Template
        JFGridMenuItem.MenuItems.Add(RecurringMenuItem)
        If JFGrid.LineDataIndex = 0 Then
            JFGridMenuItem.Enabled = False
        End If
        JFGridContextMenu.MenuItems.Add(JFGridMenuItem)
        ' --------------------------------------------------------------------------------
        JFGridMenuItem = New MenuItem
        JFGridMenuItem.Text = GetControlText("FrmMain", "CNitemDel", Connection.CurrentLang)
        AddHandler JFGridMenuItem.Click, AddressOf DeleteTransaction
        If JFGrid.LineDataIndex = 0 Then
            JFGridMenuItem.Enabled = False
        End If
        JFGridContextMenu.MenuItems.Add(JFGridMenuItem)
        ' Positions below Y 200 are raised by 40, so Y 230 becomes 190. This writes back into the
        ' shared MPS value.
        If MPS.Y > 200 Then
            MPS.Y = MPS.Y - 40
        End If
        ' The menu is shown at the stored MPS point, against a newly created Control.
        JFGridContextMenu.Show(New Control(), New System.Drawing.Point(MPS.X, MPS.Y))
    End Sub

    ''' <summary>
    ''' Each of the six Reload handlers stores its sort string in SortJFstr, where later reloads and
    ''' the menu's check marks reuse it. It then reloads the journal for the selected account under
    ''' a wait cursor.
    ''' </summary>
    Private Sub ReloadJFdteAsc(ByVal sender As Object, ByVal e As EventArgs)
        SortJFstr = "Dte ASC"
        Cursor.Current = Cursors.WaitCursor
        Journal_Fact_Load(AccountSelected, SortJFstr)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ReloadJFdteDesc(ByVal sender As Object, ByVal e As EventArgs)
        SortJFstr = "Dte DESC"
        Cursor.Current = Cursors.WaitCursor
        Journal_Fact_Load(AccountSelected, SortJFstr)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ReloadJFdescrAsc(ByVal sender As Object, ByVal e As EventArgs)
        SortJFstr = "TransDescr ASC"
        Cursor.Current = Cursors.WaitCursor
        Journal_Fact_Load(AccountSelected, SortJFstr)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ReloadJFdescrDesc(ByVal sender As Object, ByVal e As EventArgs)
        SortJFstr = "TransDescr DESC"
        Cursor.Current = Cursors.WaitCursor
        Journal_Fact_Load(AccountSelected, SortJFstr)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ReloadJFsumDesc(ByVal sender As Object, ByVal e As EventArgs)
        SortJFstr = "FldSum DESC"
        Cursor.Current = Cursors.WaitCursor
        Journal_Fact_Load(AccountSelected, SortJFstr)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ReloadJFsumAsc(ByVal sender As Object, ByVal e As EventArgs)
        SortJFstr = "FldSum ASC"
        Cursor.Current = Cursors.WaitCursor
        Journal_Fact_Load(AccountSelected, SortJFstr)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Creates a TblRecurrings template from the selected line, links the line's register row or
    ''' rows to it, then runs Execute_Recurring and reloads the views.
    ''' </summary>
    Private Sub MakeRecurring(ByVal sender As Object, ByVal e As EventArgs)
        Dim RecID, row, CredID, DebetID, TransID, TrID As Integer
        Dim TransfID As Boolean
        Dim sqlstr, AmountDigit As String
        Dim cmd As SqlCeCommand
        Dim edr As SqlCeDataReader
        Dim decAmount As Decimal
        Dim bSum As NumberTxt
        Dim dstStart, dstEnd As Date
        Dim RecPeriod As Integer
        ' Recurrings are filled first if they have not been loaded yet.
        If Not RecurringsFilled Then
            Fill_Recurrings()
        End If
        row = JFGrid.LineDataIndex
        Try
            Connection.CnSQL.Open()
            sqlstr = "SELECT * FROM TblRegister WHERE RegID = " & row
            cmd = New SqlCeCommand(sqlstr, Connection.CnSQL)
            edr = cmd.ExecuteReader()
            While edr.Read
                TrID = edr("TransactionType")
                decAmount = edr("FldSum")
                bSum = NumberToNumbTxtBox(decAmount)
                If edr("TransferID") > 0 Then
                    TransfID = True
                    TransID = edr("TransferID")
                Else
                    ' For a non-transfer, the amount text gets a leading "-" when BoolValue is
                    ' set. The debit is the currently selected account and the credit is 0.
                    If bSum.BoolValue Then
                        AmountDigit = "-" & bSum.Value
                    Else
                        AmountDigit = bSum.Value
                    End If
                    DebetID = AccountSelected
                    CredID = 0
                End If
            End While
            edr.Close()
            cmd.Dispose()
            ' For a transfer, both rows of the pair are read. The row whose RegID equals
            ' TransferID gives DebetID and the other gives CredID, matching OpenEditTransaction's
            ' split. The amount is stored without a sign.
            If TransfID Then
                sqlstr = "SELECT * FROM TblRegister WHERE TransferID = " & TransID
                cmd = New SqlCeCommand(sqlstr, Connection.CnSQL)
                edr = cmd.ExecuteReader()
                While edr.Read
                    If edr("RegID") = edr("TransferID") Then
                        DebetID = edr("AccountID")
                    Else
                        CredID = edr("AccountID")
                    End If
                End While
                edr.Close()
                cmd.Dispose()
                AmountDigit = bSum.Value
            End If
            Dim fPeriods As New FrmRecurringAdd(False)
            fPeriods.ShowDialog()
            Dim myDateTime As System.Globalization.DateTimeFormatInfo
            myDateTime = New CultureInfo("en-US", False).DateTimeFormat
            ' Start, end and period are read from the dialog's controls after it closes. If no
            ' period is selected, SelectedItem is Nothing and reading ID throws; the handler
            ' catches this before any insert.
            dstStart = fPeriods.pickStAR.Value
            dstEnd = fPeriods.pickEnAR.Value
            RecPeriod = (CType(fPeriods.CmbPeriods.SelectedItem, EVRAFEN.Utilities.ListItem)).ID
            fPeriods.Dispose()
            ' ExecutedUpTo starts at the same date as Starts. Dates go in as invariant MM/dd/yy
            ' text, and the amount goes in as text converted to MONEY.
            sqlstr = "INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, " & _
                    "Starts, Ends, Amount, ExecutedUpTo) VALUES (" & TrID & ", " & RecPeriod & ", " & _
                    DebetID & ", " & CredID & ", CONVERT(DATETIME, '" & dstStart.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & _
                    "'), CONVERT(DATETIME, '" & dstEnd.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "'), CONVERT(MONEY, '" & AmountDigit & _
                    "'), CONVERT(DATETIME, '" & dstStart.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "'))"
            cmd = New SqlCeCommand(sqlstr, Connection.CnSQL)
            cmd.ExecuteNonQuery()
            cmd.Dispose()

            ' The new template's ID is taken as the largest RecID, so this relies on the insert
            ' above having created the highest RecID.
            sqlstr = "SELECT MAX(RecID) as RID FROM TblRecurrings"
            cmd = New SqlCeCommand(sqlstr, Connection.CnSQL)
            edr = cmd.ExecuteReader()
            While edr.Read
                RecID = edr("RID")
            End While
            edr.Close()
            cmd.Dispose()
            ' A non-transfer links only the selected row; a transfer links both rows through their
            ' shared TransferID.
            If Not TransfID Then
                sqlstr = "UPDATE TblRegister SET RecurringID = " & RecID & " WHERE RegID = " & row
            Else
                sqlstr = "UPDATE TblRegister SET RecurringID = " & RecID & " WHERE TransferID = " & TransID
            End If
            cmd = New SqlCeCommand(sqlstr, Connection.CnSQL)
            cmd.ExecuteNonQuery()
            cmd.Dispose()

        Catch exp As SqlCeException
            MessageBox.Show(exp.Message)
        Catch exf As Exception
            MessageBox.Show(exf.Message)
        Finally
            Connection.CnSQL.Close()
        End Try

        ' These calls run after the connection is closed, even when the Try block failed.
        ' Templates are executed first, then recurrings, the register and the journal are
        ' reloaded, in that order.
        Execute_Recurring()
        Recurrings_Clear()
        Fill_Recurrings()
        Register_Clear()
        Fill_Register()
        Journal_Fact_Load(AccountSelected, SortJFstr)
    End Sub

End Class
