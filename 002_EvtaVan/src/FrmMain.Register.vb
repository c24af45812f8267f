' Builds and refreshes the main form's account register view from the SQL Server Compact database
' and the in-memory DataSet Ds. JF_Accounts_Load fills the accounts menu. Journal_Fact_Load
' computes the opening balance for the display period and passes the account's register rows
' through the scratch table TmpRegister into a joined table, then into JFGrid, updating
' AccountBalance and BalLab. DeleteTransaction removes a row, a transfer or a recurring series,
' then reloads the data and the grid. AccountSelected and SelLine are shared across these methods,
' and CnSQL is opened and closed around every query here.
Imports System.Data.Common
Imports System.Drawing
Imports System.Data.SqlServerCe


Imports System.Text
Imports System.Drawing.Imaging


Imports DalneRio
Imports DalneRio.EVRAFEN.Controls
Imports DalneRio.EVRAFEN.Controls.CustomizedGrid

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the MnAccounts submenu from TblAccounts, sorted by AccDescr. The account whose
    ''' AccID equals AccountSelected is not added as an item; its description becomes the menu
    ''' caption between angle brackets. Every other account becomes an ExtMenuItem that carries its
    ''' AccID and is wired to Account_Click. If no row matches, the caption falls back to the
    ''' localized no-account text and AccountSelected is reset to 0.
    ''' </summary>
    Private Sub JF_Accounts_Load()

        Dim topmenu As MenuItem
        Dim Command As New SqlCeCommand
        Dim readComm As SqlCeDataReader
        Dim strSql As String
        Dim itemAccount As ExtMenuItem
        Dim ActiveAccountFound As Boolean
        Try
            CnSQL.Open()
            strSql = "SELECT * FROM TblAccounts ORDER BY AccDescr"
            Command = New SqlCeCommand(strSql, CnSQL)
            readComm = Command.ExecuteReader

            'change account select
            Me.MnAccounts.MenuItems.Clear()

            ' topmenu is only another reference to MnAccounts, so setting its Text changes the
            ' visible menu caption.
            topmenu = MnAccounts
            Do Until Not readComm.Read
                ' Example: with Cash (AccID 1), Bank (AccID 2) and AccountSelected = 2, the
                ' caption reads "< Bank >" and the submenu holds only Cash.
                If readComm("AccID") = AccountSelected Then
                    topmenu.Text = "< " & readComm("AccDescr") & " >"
                    ActiveAccountFound = True
                Else
                    itemAccount = New ExtMenuItem(CInt(readComm("AccID")))
                    itemAccount.Text = readComm("AccDescr")
                    AddHandler itemAccount.ItemClick, AddressOf Account_Click
                    topmenu.MenuItems.Add(itemAccount)
                End If
            Loop

            Command.Dispose()
            readComm.Close()

            If Not ActiveAccountFound Then
                topmenu.Text = GetControlText("FrmMain", "NoAccountSelected", CurrentLang) 'clear account active on form
                Me.AccountSelected = 0
            End If

        Catch SQLexc As SqlServerCe.SqlCeException
            MsgBox(SQLexc.Message)
        Catch ex As Exception
            MsgBox("AccLoad " & ex.Message)
        Finally
            CnSQL.Close()
        End Try

    End Sub

    Private Sub Journal_Fact_Load(ByVal Account As Integer, ByVal Sorting As String)
        Dim Rowlist() As DataRow
        Dim Row As DataRow
        Dim rec As Integer
        Dim sumOpPeriodAct, OpBalAct As Decimal
        Dim Del As Integer = -1
        Dim periodStart As Date
        Dim myTp As Integer
        myTp = DetermineDisplayPeriod()
        AccountBalance = Decimal.Zero
        Try
            AccountSelected = Account

            ' The accounts menu is rebuilt only while MnAccounts is in MyMenu, so its caption
            ' follows the new AccountSelected.
            For Each liTst As MenuItem In Me.MyMenu.MenuItems
                If liTst Is MnAccounts Then
                    JF_Accounts_Load()
                    Exit For
                End If
            Next

            Try 'operation balance account

                ' OpBalAct stays zero if the account is missing from Ds; with several matches the
                ' last one wins.
                Rowlist = Ds.Tables("TblAccounts").Select("AccID = " & Account)
                For Each Row In Rowlist
                    OpBalAct = Row.Item("OpBal")
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

            Select Case myTp
                'TOATE
                Case 1
                    Rowlist = Ds.Tables("TblRegister").Select("AccountID=" & Account)
                    For Each Row In Rowlist
                        Ds.Tables("TmpRegister").ImportRow(Row)
                    Next

                Case Else
                    ' A period code other than 1, 2 or 3 leaves periodStart at the default Date
                    ' value.
                    If myTp = 2 Then
                        'ANUL CURENT
                        periodStart = New Date(Now.Year, 1, 1)
                    ElseIf myTp = 3 Then
                        'LUNA CURENTA
                        periodStart = (New Date(Now.Year, Now.Month, 1))
                    End If

                    ' The date is formatted with the invariant culture, so the filter string does
                    ' not depend on the device culture.
                    Rowlist = Ds.Tables("TblRegister").Select("AccountID = " & Account & " AND Dte < #" & periodStart.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "#")
                    For Each Row In Rowlist
                        Ds.Tables("TmpRegister").ImportRow(Row)
                    Next

                    Dim AccJF As DataColumn
                    AccJF = Ds.Tables("TblAccounts").Columns("AccOpSum")
                    ' The expression sums FldSum over the child rows of the AccReg relation. It is
                    ' read while TmpRegister holds only rows dated before periodStart. A DBNull
                    ' result, as when there are no child rows, counts as zero.
                    AccJF.Expression = "Sum(Child(AccReg).FldSum)" 'iau sumele inregistrarilor
                    'de dinainte de perioada(pentru suma intiala)

                    For Each Row In Ds.Tables("TblAccounts").Rows
                        If Row("AccID") = Account Then
                            If Not IsDBNull(Row("AccOpSum")) Then
                                sumOpPeriodAct = CDec(Row("AccOpSum"))
                            Else
                                sumOpPeriodAct = Decimal.Zero
                            End If
                        End If
                    Next

                    ' TmpRegister is emptied before the period rows are imported, so the earlier
                    ' rows behind the opening sum do not appear in the grid.
                    Ds.Tables("TmpRegister").Clear()

                    Rowlist = Ds.Tables("TblRegister").Select("AccountID=" & Account & " AND Dte >=#" & periodStart.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "#")
                    For Each Row In Rowlist
                        Ds.Tables("TmpRegister").ImportRow(Row)
                    Next
                    ReDim Rowlist(0)

            End Select

            JFGrid.Clear()

            JFGrid.AddColumn(GetControlText("FrmMain", "JFCatLab", CurrentLang), 20)
            JFGrid.AddColumn(GetControlText("FrmMain", "JFDteLab", CurrentLang), 45)
            JFGrid.AddColumn(GetControlText("FrmMain", "JFDscLab", CurrentLang), 96)
            JFGrid.AddColumn(GetControlText("FrmMain", "JFSumLab", CurrentLang), 42)
            JFGrid.AddColumn(GetControlText("FrmMain", "JFRecLab", CurrentLang), 20)

            rec = 0 'solutie problema insert cu linie noua.
            JFGrid.AddLine(rec, 0)

            JFGrid.AddItem("", 0, rec, False)
            JFGrid.AddItem("", 1, rec, False)
            JFGrid.AddItem(GetControlText("FrmMain", "JFOpBalLab", CurrentLang), 2, rec, False)
            JFGrid.AddItem(Format(sumOpPeriodAct + OpBalAct, "N"), 3, rec, False)
            JFGrid.AddItem("", 4, rec, False)

            rec = 1

            ' dtRez flattens each TmpRegister row with data from its parents: TransDescr from the
            ' TransReg parent, and IconId from that parent's BudTrans parent. A row without those
            ' parents makes GetParentRow return Nothing, and the load ends in the Catch below.
            Dim dtRez As New DataTable 'table wthich we will fill with sqlquery

            Dim col As New DataColumn("RegID", System.Type.GetType("System.Int32"))
            dtRez.Columns.Add(col)
            col = New DataColumn("IconId", System.Type.GetType("System.Int32"))
            dtRez.Columns.Add(col)
            col = New DataColumn("Dte", System.Type.GetType("System.DateTime"))
            dtRez.Columns.Add(col)
            col = New DataColumn("TransDescr", System.Type.GetType("System.String"))
            dtRez.Columns.Add(col)
            col = New DataColumn("FldSum", System.Type.GetType("System.Decimal"))
            dtRez.Columns.Add(col)
            col = New DataColumn("RecurringID", System.Type.GetType("System.Int32"))
            dtRez.Columns.Add(col)

            Dim dr As DataRow
            For Each Row In Ds.Tables("TmpRegister").Rows
                dr = dtRez.NewRow()
                dr.Item("RegID") = Row("RegID")
                dr.Item("IconId") = Row.GetParentRow("TransReg").GetParentRow("BudTrans").Item("IconId")
                dr.Item("Dte") = Row("Dte")
                dr.Item("TransDescr") = Row.GetParentRow("TransReg").Item("TransDescr")
                dr.Item("FldSum") = Row.Item("FldSum")
                dr.Item("RecurringID") = Row.Item("RecurringID")
                dtRez.Rows.Add(dr)
            Next

            ' Sorting is the sort argument of Select, so the grid lines follow that order.
            Rowlist = dtRez.Select("TransDescr like '*'", Sorting)
            For Each Row In Rowlist
                JFGrid.AddLine(rec, Row("RegID"))
                JFGrid.AddItem(Row("IconId"), 0, rec, True) 'bugetcategory icon
                JFGrid.AddItem(Format(Row("Dte"), "d"), 1, rec, False)
                JFGrid.AddItem(Row("TransDescr"), 2, rec, False)
                JFGrid.AddItem(Format(Row("FldSum"), "N"), 3, rec, False)

                ' Icon 26 in column 4 marks a row that belongs to a recurring series.
                If Row("RecurringId") > 0 Then 'if recurrencing then show icon
                    JFGrid.AddItem(26, 4, rec, True)
                Else
                    JFGrid.AddItem("", 4, rec, False)
                End If

                ' Del records the grid line holding the RegID in SelLine, so that line is selected
                ' again after the reload. It stays -1 when no displayed row matches.
                If Row("RegID") = SelLine Then 'memorizeaza regidul care trebuie selectat dupa reincarcarea gridului
                    Del = rec
                End If

                ' Only the displayed period rows are summed here; the opening parts are added
                ' after the Try.
                AccountBalance += Row("FldSum")
                rec += 1

            Next
            Ds.Tables("TmpRegister").Clear()

            JFGrid.SLine = Del

        Catch ex As Exception
            MsgBox(ex.ToString)
            ' TmpRegister is cleared on both the normal and the error path, so the next load
            ' starts from an empty scratch table.
            Ds.Tables("TmpRegister").Clear()
        End Try

        ' Example: OpBal 100, an earlier sum of -20 and displayed rows of 50 and -10 give a
        ' balance of 120. This line also runs after an error, with whatever had been summed by
        ' then.
        AccountBalance = AccountBalance + OpBalAct + sumOpPeriodAct
        BalLab.Text = " " & AccountBalance.ToString
        NavPan.Invalidate()
    End Sub

    ''' <summary>
    ''' Asks for confirmation with No as the default, then reads TransferID and RecurringID for the
    ''' RegID behind the selected grid line. Both paths below reset SelLine and reload the register
    ''' data and the grid.
    ''' </summary>
    Private Sub DeleteTransaction(ByVal sender As Object, ByVal e As System.EventArgs)

        If MessageBox.Show(GetControlText("FrmMain", "JFMsgDelRec", CurrentLang), "Money Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub

        Dim TransferID As Integer
        Dim RecurringID As Integer
        Dim istransf As Boolean = False
        Dim isrecurr As Boolean = False
        Dim selectedRegID As Integer = JFGrid.LineDataIndex
        Dim Command As SqlCeCommand
        Dim readComm As SqlCeDataReader
        Dim strSql As String

        Try
            CnSQL.Open()
            strSql = "SELECT TransferID, RecurringID FROM TblRegister WHERE RegID=@RegID"
            Command = New SqlCeCommand(strSql, CnSQL)
            Command.Parameters.Add(New SqlCeParameter("@RegID", selectedRegID))
            readComm = Command.ExecuteReader
            ' A positive TransferID or RecurringID marks the row as a transfer or recurring entry;
            ' zero leaves the flag False.
            Do Until Not readComm.Read
                If readComm("TransferID") > 0 Then
                    TransferID = readComm("TransferID")
                    istransf = True
                End If
                If readComm("RecurringID") > 0 Then
                    RecurringID = readComm("RecurringID")
                    isrecurr = True
                End If
            Loop
            readComm.Close()
            Command.Dispose()
        Catch SQLexc As SqlServerCe.SqlCeException
            MessageBox.Show(SQLexc.Message)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            CnSQL.Close()
        End Try

        'check if selected transaction is recurring

        If isrecurr AndAlso MessageBox.Show(GetControlText("FrmMain", "JFMsgDelRecRecur", CurrentLang), "Money Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            Dim theTrans As SqlCeTransaction

            ' Both deletes share one transaction, so a SqlCeException in either one rolls back
            ' both and leaves the series unchanged.
            CnSQL.Open()
            theTrans = CnSQL.BeginTransaction
            Command = New SqlCeCommand
            Command.Connection = CnSQL
            Command.Transaction = theTrans
            Try
                ' @RecID is added once and stays on the command, so both DELETE statements bind
                ' the same RecurringID.
                Command.Parameters.Add(New SqlCeParameter("@RecID", RecurringID))
                strSql = "DELETE FROM TblRegister WHERE RecurringID=@RecID"
                Command.CommandText = strSql
                Command.ExecuteNonQuery()

                'delete transaction from recurring table
                strSql = "DELETE FROM TblRecurrings WHERE RecID=@RecID"
                Command.CommandText = strSql
                Command.ExecuteNonQuery()

                theTrans.Commit()
            Catch SQLexc As SqlServerCe.SqlCeException
                theTrans.Rollback()
                MsgBox(SQLexc.Message)
            Finally
                theTrans.Dispose()
                Command.Dispose()
                CnSQL.Close()
            End Try

            ' SelLine is reset because the deleted RegID no longer exists, so Journal_Fact_Load
            ' leaves no line selected.
            SelLine = 0
            Register_Clear()
            Fill_Register()
            Journal_Fact_Load(AccountSelected, SortJFstr)

        Else 'DIRECT DELETE
            ' Reached for non-recurring rows, and also when the user declines deleting the whole
            ' series. A transfer is deleted through its TransferID, so every register row that
            ' shares it goes at once.
            Try
                Dim deleteID As Integer

                If Not istransf Then
                    strSql = "DELETE FROM TblRegister WHERE RegID=@ID"
                    deleteID = selectedRegID
                Else
                    strSql = "DELETE FROM TblRegister WHERE TransferID=@ID"
                    deleteID = TransferID
                End If

                CnSQL.Open()
                Command = New SqlCeCommand(strSql, CnSQL)
                Command.Parameters.Add(New SqlCeParameter("@ID", deleteID))
                Command.ExecuteNonQuery()

            Catch SQLexc As SqlServerCe.SqlCeException
                MessageBox.Show(SQLexc.Message)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                CnSQL.Close()
            End Try

            SelLine = 0
            Register_Clear()
            Fill_Register()
            Journal_Fact_Load(AccountSelected, SortJFstr)
        End If

    End Sub

    ''' <summary>
    ''' Opens the add-entry form and resets its inputs to an empty entry: sum "0.00", no category or
    ''' transaction chosen, NegPos checked and the date taken from SelectedDate.
    ''' </summary>
    Private Sub OpenNewTransaction(ByVal sender As Object, ByVal e As System.EventArgs)
        SelLine = 0
        OpenForm(FormID.pJF_AddEntry, False)

        SumTxt.DecimalPart = False
        SumTxt.Text = "0.00"
        Me.BudCmb.SelectedIndex = -1
        TransCmb.SelectedIndex = -1
        NegPos.Checked = True
        pickStAR.Value = SelectedDate
    End Sub
    ''' <summary>
    ''' Math.Round on Decimal uses banker's rounding, so 1.005 becomes 1.00 and 1.015 becomes 1.02
    ''' before the value is split into integer and fraction text.
    ''' </summary>
    Private Function NumberToNumbTxtBox(ByVal value As Decimal) As NumberTxt

        Dim valueAft As String
        Dim resStruct As NumberTxt
        ' The sum is rounded to the two decimals that NumericTextBox shows, whatever its scale
        ' (money comes back from mf.sdf with four).
        Dim myNr As Decimal = Math.Round(Math.Abs(value), 2)
        ' The integer part must fit in Int32. A larger value throws here.
        Dim myNrInt As String = CStr(System.Convert.ToInt32(Decimal.Truncate(myNr)))
        ' The fraction is always two digits, and the sign goes to BoolValue alone. Example:
        ' -12.5 gives Value "12.50" and BoolValue True; -30 gives "30.00"; -0.5 gives "0.50", True.
        valueAft = Format((myNr - Decimal.Truncate(myNr)) * 100, "00")
        resStruct.BoolValue = value < Decimal.Zero
        resStruct.Value = myNrInt & "." & valueAft

        Return resStruct
    End Function

End Class
