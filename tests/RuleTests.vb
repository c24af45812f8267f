''' <summary>
''' Checks rules the program keeps in its tables. These cover the sign a sum is stored with, what
''' the edit forms show, and which rows go with a deleted account, type or recurring series. They
''' also cover how database errors are reported, how periodicity codes are read, and how far due
''' recurring entries are posted. Several tests write TblRecurrings rows directly with Execute, with
''' dates given as MM/dd/yy in the invariant culture inside CONVERT, and then call Execute_Recurring
''' or the register handlers by name.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class RuleTests
    ' Bank, a budget All with an income Salary and an expense Market, and the register of Bank.
    Private Shared Function Start() As FrmMain
        Dim main As FrmMain = StartMain()
        ' Opening balances of 0 keep the account openings out of the stored sums checked below.
        AddAccount(main, "Bank", "0.00", True)
        AddBudget(main, "All", 1)
        AddType(main, "Salary", "All", "Income")
        AddType(main, "Market", "All", "Expense")
        SelectAccount(main, "Bank")
        Return main
    End Function

    <Test>
    Public Sub TheStoredSignFollowsTheTypeAndPosNeg()
        Dim main As FrmMain = Start()
        Run(main, "ReloadJFsumAsc")
        AddEntry(main, Today, "All", "Salary", "1.00", True)
        AddEntry(main, Today, "All", "Salary", "2.00", False)
        AddEntry(main, Today, "All", "Market", "3.00", True)
        AddEntry(main, Today, "All", "Market", "4.00", False)
        ' An income keeps the sign NegPos gives it, and an expense takes the opposite sign. Salary
        ' 1 ticked is 1, Salary 2 unticked is -2, Market 3 ticked is -3, and Market 4 unticked is
        ' 4.
        Assert.That(Query("SELECT FldSum FROM TblRegister ORDER BY RegID"), [Is].EqualTo(New Object() {New Object() {1D}, New Object() {-2D}, New Object() {-3D}, New Object() {4D}}))
        ' Editing applies the same rule; for an expense a typed minus is dropped first.
        For Each edit As Object() In New Object() {New Object() {"Salary", "5.00", False, -5D}, New Object() {"Market", "-6.00", True, -6D}, New Object() {"Market", "-7.00", False, 7D}}
            main.JFGrid.SLine = 1
            ' The RegID is read before the save, so the stored row can be found even if its line
            ' moves.
            Dim regId As Integer = main.JFGrid.LineDataIndex
            Run(main, "OpenEditTransaction")
            Choose(main.TransCmb, CStr(edit(0)))
            main.SumTxt.Text = CStr(edit(1))
            main.NegPos.Checked = CBool(edit(2))
            Run(main, "BtnJFSave_Click")
            Assert.That(Query("SELECT FldSum FROM TblRegister WHERE RegID = " & regId)(0)(0), [Is].EqualTo(edit(3)))
        Next
        main.Close()
    End Sub

    <Test>
    Public Sub EditFormsShowTheStoredSumAndSign()
        Dim main As FrmMain = Start()
        Run(main, "ReloadJFsumAsc")
        AddEntry(main, Today, "All", "Salary", "2.00", False)
        AddEntry(main, Today, "All", "Market", "12.50", False)
        AddEntry(main, Today, "All", "Market", "30.00", True)
        ' Each entry opened with Edit and saved unchanged keeps its sum and sign.
        Dim shown As New List(Of String)
        For line As Integer = 1 To 3
            main.JFGrid.SLine = line
            Run(main, "OpenEditTransaction")
            shown.Add(main.SumTxt.Text & " " & main.NegPos.Text)
            Run(main, "BtnJFSave_Click")
        Next
        ' Sorted by sum, the three are -30, -2 and 12.5. The form shows each sum without its minus
        ' and NegPos as it was typed.
        Assert.That(shown, [Is].EqualTo(New String() {"30.00 Pos", "2.00 Neg", "12.50 Neg"}))
        ' Saving without changes leaves the stored sums as they were first written.
        Assert.That(Query("SELECT FldSum FROM TblRegister ORDER BY RegID"), [Is].EqualTo(New Object() {New Object() {-2D}, New Object() {12.5D}, New Object() {-30D}}))
        ' The template's form shows SQL CE's -500.0000 as 500.00 beside an unticked Neg.
        Execute("INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, Starts, Ends, Amount, ExecutedUpTo) VALUES (2, 31, 1, 0, CONVERT(DATETIME, '12/01/49'), CONVERT(DATETIME, '12/31/49'), CONVERT(MONEY, '-500.00'), CONVERT(DATETIME, '12/01/49'))")
        Execute("UPDATE TblRegister SET RecurringID = 1 WHERE RegID = 3")
        main.JFGrid.SLine = 1
        Answers.Enqueue(New Action(Of Form)(Sub(f)
                                                Dim r As FrmRecurringAdd = DirectCast(f, FrmRecurringAdd)
                                                shown.Add(r.SumTxt.Text & " " & r.NegPos.Text & " " & r.NegPos.Checked)
                                                r.Close()
                                            End Sub))
        Run(main, "Edit_Recurring_Template")
        Assert.That(shown.Last(), [Is].EqualTo("500.00 Neg False"))
        main.Close()
    End Sub

    <Test>
    Public Sub DeletingAnAccountTakesItsEntriesTransfersAndTemplates()
        ' The Fee is stored as -1 on Cash and as -2 on Bank. The first template is between
        ' accounts 1 and 2; the second is on account 2 alone.
        Dim main As FrmMain = TransferTests.Setup()
        AddType(main, "Fee", "Moves", "Expense")
        SelectAccount(main, "Cash")
        AddEntry(main, Today, "Moves", "Fee", "1.00", True)
        SelectAccount(main, "Bank")
        AddEntry(main, Today, "Moves", "Fee", "2.00", True)
        TransferTests.AddTransfer(main, Today, "30.00", "Cash")
        Execute("INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, Amount) VALUES (1, 31, 1, 2, 30)")
        Execute("INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, Amount) VALUES (2, 31, 2, 0, -1)")
        Run(main, "AccBtn_Click")
        main.AccGrid.SLine = 0
        Answers.Enqueue(DialogResult.Yes)
        Run(main, "DeleteAccount")
        Assert.That(Query("SELECT AccDescr FROM TblAccounts"), [Is].EqualTo(New Object() {New Object() {"Cash"}}))
        ' Only Cash's own Fee remains. Bank's Fee, both halves of the transfer and the template
        ' naming account 1 are removed.
        Assert.That(Query("SELECT FldSum, AccountID FROM TblRegister"), [Is].EqualTo(New Object() {New Object() {-1D, 2}}))
        Assert.That(Query("SELECT DebetID FROM TblRecurrings"), [Is].EqualTo(New Object() {New Object() {2}}))
        main.Close()
    End Sub

    <Test>
    Public Sub DeletingATypeTakesItsEntriesAndTemplates()
        Dim main As FrmMain = Start()
        AddEntry(main, Today, "All", "Salary", "1.00", True)
        AddEntry(main, Today, "All", "Market", "2.00", True)
        Execute("INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, Amount) VALUES (2, 31, 1, 0, -2)")
        Run(main, "TrBtn_Click")
        main.MyGrid.SLine = 0
        Answers.Enqueue(DialogResult.Yes)
        Run(main, "DeleteTransactionType")
        Assert.That(Query("SELECT TransDescr FROM TblTransactionTypes"), [Is].EqualTo(New Object() {New Object() {"Salary"}}))
        Assert.That(Query("SELECT FldSum FROM TblRegister"), [Is].EqualTo(New Object() {New Object() {1D}}))
        ' The template of type 2 goes with Market.
        Assert.That(Query("SELECT COUNT(*) FROM TblRecurrings")(0)(0), [Is].EqualTo(0))
        main.Close()
    End Sub

    <Test>
    Public Sub ATypeOfAnUnknownKindOpensForEditing()
        Dim main As FrmMain = Start()
        ' With kind 5, the form opens with the name and budget filled in and no kind selected.
        Execute("UPDATE TblTransactionTypes SET TransType = 5 WHERE TransDescr = 'Market'")
        Run(main, "TrBtn_Click")
        main.MyGrid.SLine = 0
        Run(main, "OpenEditTransactionType")
        Assert.That(main.MyTxt1.Text, [Is].EqualTo("Market"))
        Assert.That(main.BudCmb.Text, [Is].EqualTo("All"))
        Assert.That(main.TypeCmb.SelectedIndex, [Is].EqualTo(-1))
        main.Close()
    End Sub

    <Test>
    Public Sub DatabaseErrorsAreShownAndLeaveTheDataWhole()
        Dim main As FrmMain = TransferTests.Setup()
        ' The second half of a transfer can't be written: neither half is kept.
        Execute("CREATE TRIGGER Refuse BEFORE INSERT ON TblRegister WHEN NEW.TransferID <> 0 BEGIN SELECT RAISE(ABORT, 'refused'); END")
        TransferTests.AddTransfer(main, Today, "30.00", "Cash")
        Assert.That(Messages.Any(Function(m) m.Contains("refused")))
        Assert.That(Query("SELECT COUNT(*) FROM TblRegister")(0)(0), [Is].EqualTo(0))
        ' A transfer of the account being deleted can't be removed.
        Execute("DROP TRIGGER Refuse")
        TransferTests.AddTransfer(main, Today, "30.00", "Cash")
        Execute("CREATE TRIGGER Keep BEFORE DELETE ON TblRegister BEGIN SELECT RAISE(ABORT, 'kept'); END")
        ' Messages is cleared before each step so that its check sees only that step's messages.
        Messages.Clear()
        Run(main, "AccBtn_Click")
        main.AccGrid.SLine = 0
        Answers.Enqueue(DialogResult.Yes)
        Run(main, "DeleteAccount")
        Assert.That(Messages.Any(Function(m) m.Contains("kept")))
        ' Both accounts remain after the refused delete.
        Assert.That(Query("SELECT COUNT(*) FROM TblAccounts")(0)(0), [Is].EqualTo(2))
        ' The templates can't be read.
        Execute("DROP TABLE TblRecurrings")
        Messages.Clear()
        Run(main, "Execute_Recurring")
        ' The error text names the dropped table.
        Assert.That(Messages.Any(Function(m) m.Contains("TblRecurrings")))
        main.Close()
    End Sub

    <Test>
    Public Sub DeletingARecurringEntryWithItsSeriesTakesTheTemplate()
        Dim main As FrmMain = StartMain()
        AddAccount(main, "Bank", "0.00", True)
        AddBudget(main, "All", 1)
        AddType(main, "Rent", "All", "Expense")
        SelectAccount(main, "Bank")
        AddEntry(main, Today, "All", "Rent", "9.00", True)
        ' Code 11 means days and 1. Starting two days ago, with ExecutedUpTo on the start, three
        ' days are posted: the start, the next day and today.
        Dim start As String = Today.AddDays(-2).ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture)
        Execute("INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, Starts, Ends, Amount, ExecutedUpTo) VALUES (1, 11, 1, 0, CONVERT(DATETIME, '" & start & "'), CONVERT(DATETIME, '12/31/49'), CONVERT(MONEY, '-5.00'), CONVERT(DATETIME, '" & start & "'))")
        Run(main, "Execute_Recurring")
        Run(main, "Register_Clear")
        Run(main, "Fill_Register")
        Run(main, "ReloadJFsumDesc")
        Assert.That(Query("SELECT COUNT(*) FROM TblRegister WHERE RecurringID = 1")(0)(0), [Is].EqualTo(3))
        main.JFGrid.SLine = 1
        ' The first Yes answers the delete confirmation, and the second agrees to delete the whole
        ' series.
        Answers.Enqueue(DialogResult.Yes)
        Answers.Enqueue(DialogResult.Yes)
        Run(main, "DeleteTransaction")
        ' Only the hand-made -9 entry is left, and the template is gone.
        Assert.That(Query("SELECT FldSum FROM TblRegister"), [Is].EqualTo(New Object() {New Object() {-9D}}))
        Assert.That(Query("SELECT COUNT(*) FROM TblRecurrings")(0)(0), [Is].EqualTo(0))
        main.Close()
    End Sub

    <Test>
    Public Sub PeriodicityCodesSplitIntoUnitAndCount()
        Dim main As FrmMain = StartMain()
        Dim result As New List(Of String)
        ' The first digit picks the unit and the second the count, so "23" is Weeks 3. A single
        ' digit reads as months, so "3" gives Months 3. An unknown first character leaves Units
        ' converting to an empty string, while the count 2 is still read.
        For Each code As String In New String() {"11", "23", "32", "41", "3", "x2"}
            Dim p As Object = Run(main, "SqlPeriodicitySplit", code)
            result.Add(CStr(GetField(p, "Units")) & CStr(GetField(p, "NumberOf")))
        Next
        Assert.That(result, [Is].EqualTo(New String() {"Days1", "Weeks3", "Months2", "Years1", "Months3", "2"}))
        main.Close()
    End Sub

    <Test>
    Public Sub DueEntriesArePostedAtEachPeriodUntilTheEnd()
        Dim main As FrmMain = StartMain()
        AddAccount(main, "Bank", "0.00", True)
        AddAccount(main, "Cash", "0.00", True)
        AddBudget(main, "All", 1)
        AddType(main, "Fee", "All", "Expense")
        AddType(main, "Move", "All", "Transfer")
        Dim f As String = "MM/dd/yy"
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim weekStart As Date = Today.AddDays(-15)
        ' Every 2 days, ended 3 days ago; every week from 15 days ago; a yearly transfer.
        Execute("INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, Starts, Ends, Amount, ExecutedUpTo) VALUES (1, 12, 1, 0, CONVERT(DATETIME, '" & Today.AddDays(-8).ToString(f, inv) & "'), CONVERT(DATETIME, '" & Today.AddDays(-3).ToString(f, inv) & "'), CONVERT(MONEY, '-1.00'), CONVERT(DATETIME, '" & Today.AddDays(-8).ToString(f, inv) & "'))")
        ' Weekly from 15 days ago gives -15, -8 and -1, that is, weekStart plus 0, 7 and 14.
        Execute("INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, Starts, Ends, Amount, ExecutedUpTo) VALUES (1, 21, 1, 0, CONVERT(DATETIME, '" & weekStart.ToString(f, inv) & "'), CONVERT(DATETIME, '12/31/49'), CONVERT(MONEY, '-2.00'), CONVERT(DATETIME, '" & weekStart.ToString(f, inv) & "'))")
        ' Yearly from a year ago gives two steps, a year ago and today. Each step writes two rows:
        ' -50 on account 1 and +50 on account 2.
        Execute("INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, Starts, Ends, Amount, ExecutedUpTo) VALUES (2, 41, 1, 2, CONVERT(DATETIME, '" & Today.AddYears(-1).ToString(f, inv) & "'), CONVERT(DATETIME, '12/31/49'), CONVERT(MONEY, '50.00'), CONVERT(DATETIME, '" & Today.AddYears(-1).ToString(f, inv) & "'))")
        Run(main, "Execute_Recurring")
        Dim expected As New List(Of Object())
        For Each d As Integer In New Integer() {-8, -6, -4}
            expected.Add(New Object() {1, Today.AddDays(d), -1D, 1, 0})
        Next
        For Each w As Integer In New Integer() {0, 7, 14}
            expected.Add(New Object() {2, weekStart.AddDays(w), -2D, 1, 0})
        Next
        expected.Add(New Object() {3, Today.AddYears(-1), -50D, 1, 7})
        expected.Add(New Object() {3, Today.AddYears(-1), 50D, 2, 7})
        ' Both halves of a step share one TransferID, and the two steps carry different ones.
        expected.Add(New Object() {3, Today, -50D, 1, 9})
        expected.Add(New Object() {3, Today, 50D, 2, 9})
        Assert.That(Query("SELECT RecurringID, Dte, FldSum, AccountID, TransferID FROM TblRegister ORDER BY RecurringID, RegID"), [Is].EqualTo(expected))
        Assert.That(Messages, Has.Member("The recurring entry 'Fee' has reached its end date."))
        ' Each ExecutedUpTo ends on that template's last posted step: -4, weekStart + 14 and
        ' today.
        Assert.That(Query("SELECT ExecutedUpTo FROM TblRecurrings ORDER BY RecID"), [Is].EqualTo(New Object() {New Object() {Today.AddDays(-4)}, New Object() {weekStart.AddDays(14)}, New Object() {Today}}))
        main.Close()
    End Sub

    <Test>
    Public Sub NoStepAfterTodayOrAfterTheEndIsPosted()
        Dim main As FrmMain = Start()
        Dim f As String = "MM/dd/yy"
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim tomorrow As Date = Today.AddDays(1)
        Dim ends As Date = Today.AddDays(-1)
        ' Started a few periods back on a day after today's: monthly, weekly, and yearly ended yesterday.
        For Each t As Object() In New Object() {New Object() {31, tomorrow.AddMonths(-3), Today.AddYears(1)}, New Object() {21, tomorrow.AddDays(-21), Today.AddYears(1)}, New Object() {41, tomorrow.AddYears(-2), ends}}
            Execute("INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, Starts, Ends, Amount, ExecutedUpTo) VALUES (2, " & t(0) & ", 1, 0, CONVERT(DATETIME, '" & CDate(t(1)).ToString(f, inv) & "'), CONVERT(DATETIME, '" & CDate(t(2)).ToString(f, inv) & "'), CONVERT(MONEY, '-1.00'), CONVERT(DATETIME, '" & CDate(t(1)).ToString(f, inv) & "'))")
        Next
        Run(main, "Execute_Recurring")
        Dim rows As List(Of Object()) = Query("SELECT RecurringID, Dte FROM TblRegister")
        ' The latest posted date is taken for each RecurringID from 1 to 3, to compare with
        ' ExecutedUpTo in RecID order.
        Dim last() As Date = Enumerable.Range(1, 3).Select(Function(id) rows.Where(Function(r) CInt(r(0)) = id).Max(Function(r) CDate(r(1)))).ToArray()
        Assert.That(Query("SELECT ExecutedUpTo FROM TblRecurrings ORDER BY RecID").Select(Function(r) CDate(r(0))), [Is].EqualTo(last))
        ' Each last step is the final one on or before today, or on or before the end.
        Assert.That(last(0) <= Today AndAlso last(0).AddMonths(1) > Today, "monthly: " & last(0))
        Assert.That(last(1) <= Today AndAlso last(1).AddDays(7) > Today, "weekly: " & last(1))
        Assert.That(last(2) <= ends AndAlso last(2).AddYears(1) > ends, "yearly: " & last(2))
        main.Close()
    End Sub
End Class
