''' <summary>
''' Tests the register of one account: adding, editing and deleting entries with the balance in
''' BalLab, switching accounts from the menu, sorting and filtering by display period, and adding a
''' budget or type from inside the entry form. Setup builds the shared data: accounts Bank (100) and
''' Cash (20), budgets Work and Food, an income Salary and an expense Market. ReportTests reuses it.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class RegisterTests
    Friend Shared Function Setup() As FrmMain
        Dim main As FrmMain = StartMain()
        AddAccount(main, "Bank", "100.00", True)
        AddAccount(main, "Cash", "20.00", True)
        AddBudget(main, "Work", 13)
        AddBudget(main, "Food", 3)
        AddType(main, "Salary", "Work", "Income")
        AddType(main, "Market", "Food", "Expense")
        SelectAccount(main, "Bank")
        Return main
    End Function

    <Test>
    Public Sub EntriesAreAddedEditedAndDeletedWithTheBalance()
        Dim main As FrmMain = Setup()
        AddEntry(main, New Date(Today.Year, Today.Month, 1), "Work", "Salary", "50.00", True)
        AddEntry(main, Today, "Food", "Market", "12.50", True)
        ' Salary keeps its sign, while the positive Market entry is stored as -12.5. Both entries
        ' are on Bank.
        Assert.That(Query("SELECT FldSum, AccountID FROM TblRegister ORDER BY RegID"), [Is].EqualTo(New Object() {New Object() {50D, 1}, New Object() {-12.5D, 1}}))
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("Journal_Fact"))
        Assert.That(GridLines(main.JFGrid, 2, 3), [Is].EqualTo(New String() {"Opening balance|100.00", "Salary|50.00", "Market|-12.50"}))
        ' 100 + 50 - 12.5 = 137.5, shown with four decimals after a leading space.
        Assert.That(main.BalLab.Text, [Is].EqualTo(" 137.5000"))
        main.JFGrid.SLine = 2
        Run(main, "OpenEditTransaction")
        Assert.That(main.SumTxt.Text, [Is].EqualTo("12.50"))
        Assert.That(main.TransCmb.Text, [Is].EqualTo("Market"))
        main.SumTxt.Text = "20.00"
        Run(main, "BtnJFSave_Click")
        ' With Market raised to 20: 100 + 50 - 20 = 130.
        Assert.That(main.BalLab.Text, [Is].EqualTo(" 130.0000"))
        main.JFGrid.SLine = 1
        Answers.Enqueue(DialogResult.Yes)
        Run(main, "DeleteTransaction")
        Assert.That(Query("SELECT FldSum FROM TblRegister"), [Is].EqualTo(New Object() {New Object() {-20D}}))
        Assert.That(main.BalLab.Text, [Is].EqualTo(" 80.0000"))
        main.Close()
    End Sub

    <Test>
    Public Sub TheAccountsMenuSwitchesTheAccount()
        Dim main As FrmMain = Setup()
        AddEntry(main, Today, "Work", "Salary", "50.00", True)
        SelectAccount(main, "Cash")
        Assert.That(main.MnAccounts.Text, [Is].EqualTo("< Cash >"))
        ' Salary was posted on Bank, so Cash shows only its opening balance.
        Assert.That(GridLines(main.JFGrid, 2, 3), [Is].EqualTo(New String() {"Opening balance|20.00"}))
        ' The current account, Cash, is not among the items.
        Assert.That(main.MnAccounts.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text), [Is].EqualTo(New String() {"Bank"}))
        main.Close()
    End Sub

    <Test>
    Public Sub EntriesSortAndTheDisplayPeriodFilters()
        Dim main As FrmMain = Setup()
        Dim lastYear As Date = Today.AddYears(-1)
        AddEntry(main, lastYear, "Food", "Market", "30.00", True)
        AddEntry(main, Today, "Work", "Salary", "50.00", True)
        AddEntry(main, Today, "Food", "Market", "5.00", True)
        Run(main, "ReloadJFsumDesc")
        ' Sorted by sum, the opening balance takes its place among the entries.
        Assert.That(GridLines(main.JFGrid, 3), [Is].EqualTo(New String() {"100.00", "50.00", "-5.00", "-30.00"}))
        Run(main, "ReloadJFdescrAsc")
        ' Skip(1) passes over the opening balance line.
        Assert.That(GridLines(main.JFGrid, 2).Skip(1).First(), [Is].EqualTo("Market"))
        Run(main, "ReloadJFdteDesc")
        Assert.That(GridLines(main.JFGrid, 3).Last(), [Is].EqualTo("-30.00"))
        ' This year: the entry of last year moves into the opening balance.
        Run(main, "ReloadJFsumAsc")
        Run(main, "DisplayYear_Click")
        ' 100 - 30 = 70 opens the year, and the ascending sum order set before puts -5 ahead of
        ' 50. The balance is 70 - 5 + 50 = 115.
        Assert.That(GridLines(main.JFGrid, 2, 3), [Is].EqualTo(New String() {"Opening balance|70.00", "Market|-5.00", "Salary|50.00"}))
        Assert.That(main.FormLabel.Text, [Is].EqualTo("Register - this year"))
        Assert.That(main.BalLab.Text, [Is].EqualTo(" 115.0000"))
        Run(main, "DisplayAll_Click")
        ' The opening balance plus all three entries.
        Assert.That(GridLines(main.JFGrid, 3).Count, [Is].EqualTo(4))
        main.Close()
    End Sub

    <Test>
    Public Sub AddingABudgetFromTheEntryFormKeepsTheSign()
        Dim main As FrmMain = Setup()
        Run(main, "OpenNewTransaction")
        main.SumTxt.Text = "7.00"
        main.NegPos.Checked = False
        ' Index 0 of the budget box opens the new-budget form, as FormActive shows. The sum and
        ' unticked sign typed before must survive it.
        main.BudCmb.SelectedIndex = 0
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("Add_Budget"))
        Run(main, "BtnBudCancel_Click")
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("pJF_AddEntry"))
        Assert.That(main.SumTxt.Text, [Is].EqualTo("7.00"))
        Assert.That(main.NegPos.Checked, [Is].False)
        ' Cancelling the type form restores the sign too.
        Choose(main.BudCmb, "Food")
        ' Index 0 of the type box does the same for a new type.
        main.TransCmb.SelectedIndex = 0
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("Add_Transaction"))
        Run(main, "BtnTrCancel_Click")
        Assert.That(main.NegPos.Checked, [Is].False)
        ' A type saved from the entry form comes back chosen.
        Choose(main.BudCmb, "Food")
        main.TransCmb.SelectedIndex = 0
        main.MyTxt1.Text = "Bakery"
        Choose(main.TypeCmb, "Expense")
        Run(main, "BtnTrSave_Click")
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("pJF_AddEntry"))
        Assert.That(main.TransCmb.Text, [Is].EqualTo("Bakery"))
        Assert.That(main.SumTxt.Text, [Is].EqualTo("7.00"))
        Assert.That(main.NegPos.Checked, [Is].False)
        ' So does a budget saved from it.
        main.BudCmb.SelectedIndex = 0
        main.BudTxt.Text = "Home"
        ChooseIcon(main, 5)
        Run(main, "BtnBudSave_Click")
        Assert.That(main.NegPos.Checked, [Is].False)
        Choose(main.BudCmb, "Food")
        Choose(main.TransCmb, "Bakery")
        Run(main, "BtnJFSave_Click")
        ' An unticked expense is stored as +7. Bakery is the third type made.
        Assert.That(Query("SELECT FldSum, TransactionType FROM TblRegister"), [Is].EqualTo(New Object() {New Object() {7D, 3}}))
        main.Close()
    End Sub
End Class
