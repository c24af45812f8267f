''' <summary>
''' Builds data split across two months on top of RegisterTests.Setup and checks the reports that
''' fill the tree RpAcc11, read back as indented lines by Tree. Each report is opened through its
''' handler. Later steps switch the account, set the period through the private date pickers and
''' refresh, hide the totals, tick nodes as the mouse would, and reload after a failed budget load.
''' Each expected line gives a period sum and, unless totals are hidden, a total in brackets.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ReportTests
    ''' <summary>
    ''' Entries are dated from the first day of the current month, so last month and this month
    ''' split the same way on any day the tests run.
    ''' </summary>
    Private Shared StartOfMonth As Date = New Date(Today.Year, Today.Month, 1)

    ' Bank 100 and Cash 20; last month Salary +1000 and Market -50 on Bank; this month Market -30
    ' on Bank and -10 on Cash.
    Friend Shared Function Setup() As FrmMain
        Dim main As FrmMain = RegisterTests.Setup()
        ' Ten days and five days before the first both fall in the previous month, whatever its
        ' length.
        AddEntry(main, StartOfMonth.AddDays(-10), "Work", "Salary", "1000.00", True)
        AddEntry(main, StartOfMonth.AddDays(-5), "Food", "Market", "50.00", True)
        AddEntry(main, StartOfMonth, "Food", "Market", "30.00", True)
        SelectAccount(main, "Cash")
        AddEntry(main, StartOfMonth, "Food", "Market", "10.00", True)
        SelectAccount(main, "Bank")
        Return main
    End Function

    ''' <summary>
    ''' Nodes are listed depth first, each parent before its children, and each level adds two
    ''' spaces of indent.
    ''' </summary>
    Friend Shared Function Tree(ByVal main As FrmMain) As List(Of String)
        Dim lines As New List(Of String)
        Dim walk As Action(Of TreeNodeCollection, String) = Nothing
        walk = Sub(nodes, indent)
                   For Each n As TreeNode In nodes
                       lines.Add(indent & n.Text)
                       walk(n.Nodes, indent & "  ")
                   Next
               End Sub
        walk(main.RpAcc11.Nodes, "")
        Return lines
    End Function

    Private Shared Sub SetDates(ByVal main As FrmMain, ByVal first As Date, ByVal last As Date)
        DirectCast(GetField(main, "pickStAR"), DalneRio.DateTimePickerControl.DateTimePicker).Value = first
        DirectCast(GetField(main, "pickEnAR"), DalneRio.DateTimePickerControl.DateTimePicker).Value = last
    End Sub

    <Test>
    Public Sub TheAccountReviewTotalsThePeriodAndRefreshesForNewDates()
        Dim main As FrmMain = Setup()
        Run(main, "Acc1Btn_Click")
        ' This month Bank has -30. Its total is 100 + 1000 - 50 - 30 = 1020, and the opening
        ' balance of 1050 is that total without this month's -30.
        Assert.That(Tree(main), [Is].EqualTo(New String() {
            "Account Bank : -30.0000 (1020.0000 total)", "  Opening balance: 100.0000",
            "  Food: -30.0000 (-80.0000 total)", "    Opening balance: -50.0000", "    Market: -30.0000",
            "  Work: 0 (1000.0000 total)", "    Opening balance: 1000.0000",
            "Details", "  Opening balance: 1050.0000", "  Period balance: -30.0000", "  Period expenses: -30.0000", "  Period income: 0"}))
        Assert.That(main.BalLab.Text, [Is].EqualTo(" 1020.0000"))
        ' The accounts menu switches the reviewed account.
        PickAccount(main, "Cash")
        ' Cash: -10 this month and 20 - 10 = 10 in all.
        Assert.That(Tree(main)(0), [Is].EqualTo("Account Cash : -10.0000 (10.0000 total)"))
        PickAccount(main, "Bank")
        SetDates(main, StartOfMonth.AddMonths(-1), Today)
        Run(main, "BtnAccRefresh_Click")
        ' Starting from the first of last month, the period takes Salary and both Market entries:
        ' 1000 - 50 - 30 = 920.
        Assert.That(Tree(main)(0), [Is].EqualTo("Account Bank : 920.0000 (1020.0000 total)"))
        ' Hiding the totals changes the open report at once and is kept.
        Run(main, "ItmHideTotalSdo_Click")
        Assert.That(Setting("HideTotals"), [Is].EqualTo("True"))
        ' With totals hidden, the bracketed totals and the opening-balance lines go. Food over the
        ' two months is -50 - 30 = -80.
        Assert.That(Tree(main).Take(4), [Is].EqualTo(New String() {"Account Bank : 920.0000", "  Food: -80.0000", "    Market: -80.0000", "  Work: 1000.0000"}))
        main.Close()
    End Sub

    <Test>
    Public Sub TheBudgetsReportGroupsByAccountsOrByTransactions()
        Dim main As FrmMain = Setup()
        Run(main, "CatRevAcc_Click")
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("RP_Budgets"))
        ' Across both accounts: -30 - 10 = -40 this month and 1020 + 10 = 1030 in all. Food totals
        ' -50 - 30 - 10 = -90, and the account openings of 100 + 20 = 120 belong to no budget.
        Assert.That(Tree(main), [Is].EqualTo(New String() {
            "All budgets: -40.0000 (1030.0000 total)",
            "  Food: -40.0000 (-90.0000 total)", "    Opening balance: -50.0000", "    Bank: -30.0000", "    Cash: -10.0000",
            "  Work: 0 (1000.0000 total)", "    Opening balance: 1000.0000",
            "  Not in budgets", "    Opening balances of the accounts: 120.0000",
            "Details", "  Opening balance: 1070.0000", "  Period balance: -40.0000", "  Period expenses: -40.0000", "  Period income: 0"}))
        Run(main, "CatRevTr_Click")
        ' Grouped by type, Food's lines merge Bank's -30 and Cash's -10 under Market.
        Assert.That(Tree(main).Skip(1).Take(6), [Is].EqualTo(New String() {
            "  Food: -40.0000 (-90.0000 total)", "    Opening balance: -50.0000", "    Market: -40.0000",
            "  Work: 0 (1000.0000 total)", "    Opening balance: 1000.0000", "    Salary: 0"}))
        main.Close()
    End Sub

    <Test>
    Public Sub AccountBalancesFollowTheUsersTicks()
        Dim main As FrmMain = Setup()
        Run(main, "ABRepBtn_Click")
        ' Opening balances here are per account: Bank 100 + 1000 - 50 = 1050, and Cash 20.
        Assert.That(Tree(main), [Is].EqualTo(New String() {
            "All accounts: -40.0000 (1030.0000 total)",
            "  Bank: -30.0000 (1020.0000 total)", "    Opening balance: 1050.0000", "    Period balance: -30.0000",
            "  Cash: -10.0000 (10.0000 total)", "    Opening balance: 20.0000", "    Period balance: -10.0000",
            "Details", "  Opening balance: 1070.0000", "  Period balance: -40.0000", "  Period expenses: -40.0000", "  Period income: 0"}))
        Dim all As TreeNode = main.RpAcc11.Nodes(0)
        Assert.That(all.Checked, "all")
        Assert.That(all.Nodes(1).Checked, "cash")
        Assert.That(all.Nodes(1).Nodes(0).Checked, "cash line")
        ' The user unticks Cash, then ticks everything again.
        Tick(all.Nodes(1), False)
        Assert.That(all.Text, [Is].EqualTo("All accounts: -30.0000 (1020.0000 total)"))
        Assert.That(all.Checked, [Is].False)
        Assert.That(all.Nodes(1).Nodes(0).Checked, [Is].False)
        Tick(all, True)
        Assert.That(all.Text, [Is].EqualTo("All accounts: -40.0000 (1030.0000 total)"))
        Assert.That(all.Nodes(1).Checked)
        ' A tick on a line of the second account is undone.
        Tick(all.Nodes(1).Nodes(0), True)
        Assert.That(all.Nodes(1).Nodes(0).Checked, [Is].False)
        main.Close()
    End Sub

    <Test>
    Public Sub TheAccountReviewReadsItsDatesOnAnyCalendarAndAfterAnError()
        Dim main As FrmMain = Setup()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' th-TH uses the Thai Buddhist calendar by default, so its years differ from Gregorian
        ' ones. The old culture is restored in Finally so later tests do not run under this one.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("th-TH")
        Try
            Run(main, "Acc1Btn_Click")
            Assert.That(Tree(main)(0), [Is].EqualTo("Account Bank : -30.0000 (1020.0000 total)"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' A budget whose icon can't be shown stops the load; the next load counts each entry once.
        Dim reload() As String = {"TransTypes_Clear", "Budgets_Clear", "Fill_Budgets", "Fill_TransTypes"}
        Execute("UPDATE TblBudgets SET IconID = 99 WHERE BudDescr = 'Work'")
        For Each fill As String In reload
            Run(main, fill)
        Next
        Run(main, "BtnAccRefresh_Click")
        ' The bad icon has to be reported in a message. An exception thrown out of the handler
        ' would fail the test through Run.
        Assert.That(Messages, [Is].Not.Empty)
        Execute("UPDATE TblBudgets SET IconID = 13 WHERE BudDescr = 'Work'")
        For Each fill As String In reload
            Run(main, fill)
        Next
        Run(main, "BtnAccRefresh_Click")
        ' The same line as before the failed load shows that no entry was counted twice.
        Assert.That(Tree(main)(0), [Is].EqualTo("Account Bank : -30.0000 (1020.0000 total)"))
        main.Close()
    End Sub

    <Test>
    Public Sub TheBudgetsReportOpensWithoutBudgets()
        Dim main As FrmMain = StartMain()
        Run(main, "CatRevAcc_Click")
        ' With no budgets, accounts or entries, every sum is 0.
        Assert.That(Tree(main).Take(3), [Is].EqualTo(New String() {"All budgets: 0 (0 total)", "  Not in budgets", "    Opening balances of the accounts: 0"}))
        main.Close()
    End Sub

    ' A tick as the user's mouse gives it.
    Private Shared Sub Tick(ByVal node As TreeNode, ByVal value As Boolean)
        ' The node's private check_reason field is set before Checked changes.
        GetType(TreeNode).GetField("check_reason", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(node, TreeViewAction.ByMouse)
        node.Checked = value
    End Sub
End Class
