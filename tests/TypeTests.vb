''' <summary>
''' Exercises transaction types on the main form: adding them, editing the one on the selected grid
''' line, and deleting with a confirmation. It also adds a budget from inside the type form without
''' losing what was already typed. Each dialog answer is queued before the call that prompts for it.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class TypeTests
    <Test>
    Public Sub TypesAreAddedEditedAndDeleted()
        Dim main As FrmMain = StartMain()
        AddBudget(main, "Work", 13)
        AddType(main, "Salary", "Work", "Income")
        AddType(main, "Tools", "Work", "Expense")
        ' Work is the only budget, so both types get BudgetID 1; Income is stored as TransType 1
        ' and Expense as 2.
        Assert.That(Query("SELECT TransDescr, BudgetID, TransType FROM TblTransactionTypes ORDER BY TransDescr"), [Is].EqualTo(New Object() {New Object() {"Salary", 1, 1}, New Object() {"Tools", 1, 2}}))
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("Transaction_Types"))
        Assert.That(GridLines(main.MyGrid, 1, 2), [Is].EqualTo(New String() {"Salary|Income", "Tools|Expense"}))
        main.MyGrid.SLine = 1
        Run(main, "OpenEditTransactionType")
        Assert.That(main.MyTxt1.Text, [Is].EqualTo("Tools"))
        Assert.That(main.TypeCmb.Text, [Is].EqualTo("Expense"))
        main.MyTxt1.Text = "Equipment"
        Run(main, "BtnTrSave_Click")
        Assert.That(Query("SELECT TransDescr FROM TblTransactionTypes ORDER BY TransDescr"), [Is].EqualTo(New Object() {New Object() {"Equipment"}, New Object() {"Salary"}}))
        main.MyGrid.SLine = 0
        Answers.Enqueue(DialogResult.Yes)
        Run(main, "DeleteTransactionType")
        Assert.That(Query("SELECT TransDescr FROM TblTransactionTypes"), [Is].EqualTo(New Object() {New Object() {"Salary"}}))
        main.Close()
    End Sub

    <Test>
    Public Sub ABudgetAddedFromTheTypeFormComesBackChosen()
        Dim main As FrmMain = StartMain()
        Run(main, "TrBtn_Click")
        Run(main, "OpenNewTransactionType")
        main.MyTxt1.Text = "Train"
        Choose(main.TypeCmb, "Expense")
        ' Selecting index 0 of the budget list switches the form to Add_Budget instead of choosing
        ' a budget.
        main.BudCmb.SelectedIndex = 0
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("Add_Budget"))
        main.BudTxt.Text = "Travel"
        Run(main, "BtnBudSave_Click")
        ' Saving the budget returns to the type form with the typed name and kind kept and the new
        ' budget selected.
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("Add_Transaction"))
        Assert.That(main.MyTxt1.Text, [Is].EqualTo("Train"))
        Assert.That(main.BudCmb.Text, [Is].EqualTo("Travel"))
        Assert.That(main.TypeCmb.Text, [Is].EqualTo("Expense"))
        Run(main, "BtnTrSave_Click")
        ' TransType 2 matches the Expense chosen before the detour, as in the first test.
        Assert.That(Query("SELECT TransDescr, TransType FROM TblTransactionTypes"), [Is].EqualTo(New Object() {New Object() {"Train", 2}}))
        main.Close()
    End Sub
End Class
