''' <summary>
''' Checks budgets on FrmMain: each one keeps its name and chosen icon, lists in BudGrid as icon
''' then name, and reopens with that icon selected. Deleting a budget is expected to take the
''' transaction types under it, their register entries and the recurring templates of those types,
''' while the other budget's rows stay.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class BudgetTests
    <Test>
    Public Sub BudgetsAreAddedWithTheirIconEditedAndDeleted()
        Dim main As FrmMain = StartMain()
        AddBudget(main, "Food", 3)
        AddBudget(main, "Home", 5)
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("Journal_Fact"))
        Assert.That(Query("SELECT BudDescr, IconID FROM TblBudgets ORDER BY BudDescr"), [Is].EqualTo(New Object() {New Object() {"Food", 3}, New Object() {"Home", 5}}))
        Run(main, "BudBtn_Click")
        ' GridLines joins columns 0 and 1 with a bar, so each line reads as the icon number, then
        ' the name.
        Assert.That(GridLines(main.BudGrid, 0, 1), [Is].EqualTo(New String() {"3|Food", "5|Home"}))
        main.BudGrid.SLine = 0
        Run(main, "OpenEditBudget")
        Assert.That(main.BudTxt.Text, [Is].EqualTo("Food"))
        ' The selected icon is read from ImageSelect.Items, which is reached through the type
        ' rather than through a control on the form.
        Assert.That(DalneRio.EVRAFEN.Controls.ImageSelect.Items.SelectedIndex, [Is].EqualTo(3))
        main.BudTxt.Text = "Groceries"
        ChooseIcon(main, 7)
        Run(main, "BtnBudSave_Click")
        Assert.That(Query("SELECT BudDescr, IconID FROM TblBudgets ORDER BY BudDescr"), [Is].EqualTo(New Object() {New Object() {"Groceries", 7}, New Object() {"Home", 5}}))
        main.Close()
    End Sub

    <Test>
    Public Sub DeletingABudgetTakesItsTypesEntriesAndTemplates()
        Dim main As FrmMain = StartMain()
        AddAccount(main, "Bank", "0.00", True)
        AddBudget(main, "Food", 3)
        AddBudget(main, "Home", 5)
        AddType(main, "Market", "Food", "Expense")
        AddType(main, "Rent", "Home", "Expense")
        SelectAccount(main, "Bank")
        AddEntry(main, Today, "Food", "Market", "10.00", True)
        AddEntry(main, Today, "Home", "Rent", "500.00", True)
        ' Type 1 is Market, the first type added, so this template belongs to Food and must go
        ' with it.
        Execute("INSERT INTO TblRecurrings (RecTransactionTypeID, Periodicity, DebetID, CreditID, Amount) VALUES (1, 31, 1, 0, 10)")
        Run(main, "BudBtn_Click")
        main.BudGrid.SLine = 0
        Answers.Enqueue(DialogResult.Yes)
        Run(main, "DeleteBudget")
        Assert.That(Query("SELECT BudDescr FROM TblBudgets"), [Is].EqualTo(New Object() {New Object() {"Home"}}))
        Assert.That(Query("SELECT TransDescr FROM TblTransactionTypes"), [Is].EqualTo(New Object() {New Object() {"Rent"}}))
        ' Only the Rent entry is left, and -500 shows the test expects an expense to be stored as
        ' a negative sum.
        Assert.That(Query("SELECT FldSum FROM TblRegister"), [Is].EqualTo(New Object() {New Object() {-500D}}))
        Assert.That(Query("SELECT COUNT(*) FROM TblRecurrings")(0)(0), [Is].EqualTo(0))
        main.Close()
    End Sub
End Class
