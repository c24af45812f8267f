''' <summary>
''' Drives the accounts screen of FrmMain through its private handlers, called by name with Run, and
''' checks each step on the form and in TblAccounts through Query. Adding, renaming and deleting
''' must each reach the table, and an empty name must leave the table empty and produce the message
''' that the second test looks for.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class AccountTests
    <Test>
    Public Sub AccountsAreAddedEditedAndDeleted()
        Dim main As FrmMain = StartMain()
        AddAccount(main, "Bank", "100.00", True)
        AddAccount(main, "Cash", "25.50", False)
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("Accounts"))
        ' A False last argument to AddAccount is expected to store the opening balance negated, so
        ' 25.50 becomes -25.5 while Bank's 100.00 stays positive.
        Assert.That(Query("SELECT AccDescr, OpBal FROM TblAccounts ORDER BY AccDescr"), [Is].EqualTo(New Object() {New Object() {"Bank", 100D}, New Object() {"Cash", -25.5D}}))
        ' The grid lists them by name; edit the second line.
        main.AccGrid.SLine = 1
        Run(main, "OpenEditAccount")
        Assert.That(main.AccTxt.Text, [Is].EqualTo("Cash"))
        Assert.That(main.NegPos.Checked, [Is].False)
        main.AccTxt.Text = "Wallet"
        Run(main, "BtnAccSave_Click")
        Assert.That(Query("SELECT AccDescr, OpBal FROM TblAccounts ORDER BY AccDescr"), [Is].EqualTo(New Object() {New Object() {"Bank", 100D}, New Object() {"Wallet", -25.5D}}))
        main.AccGrid.SLine = 0
        Answers.Enqueue(DialogResult.Yes)
        Run(main, "DeleteAccount")
        Assert.That(Query("SELECT AccDescr FROM TblAccounts"), [Is].EqualTo(New Object() {New Object() {"Wallet"}}))
        main.Close()
    End Sub

    <Test>
    Public Sub AnEmptyNameIsRefused()
        Dim main As FrmMain = StartMain()
        AddAccount(main, "", "10.00", True)
        Assert.That(Messages, Has.Member("Enter a name for the account."))
        Assert.That(Query("SELECT COUNT(*) FROM TblAccounts")(0)(0), [Is].EqualTo(0))
        main.Close()
    End Sub
End Class
