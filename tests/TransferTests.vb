''' <summary>
''' Drives transfers through the main form. An entry of a Transfer-kind type asks a DebCredForm for
''' the second account and is stored as two register rows that share a TransferID, so they edit and
''' delete as one. Setup builds two funded accounts and a Transfer type under one budget before each
''' scenario. Each dialog answer must be queued before the call that opens that dialog.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class TransferTests
    Friend Shared Function Setup() As FrmMain
        Dim main As FrmMain = StartMain()
        ' Bank is added first and Cash second, so their AccountIDs are 1 and 2 in the row checks
        ' below.
        AddAccount(main, "Bank", "100.00", True)
        AddAccount(main, "Cash", "20.00", True)
        AddBudget(main, "Moves", 11)
        AddType(main, "Withdrawal", "Moves", "Transfer")
        SelectAccount(main, "Bank")
        Return main
    End Function

    Friend Shared Sub AddTransfer(ByVal main As FrmMain, ByVal day As Date, ByVal sum As String, ByVal toAccount As String)
        ' Queued before AddEntry so the DebCredForm that the entry opens finds its answer waiting;
        ' the answer picks the receiving account and closes the form.
        Answers.Enqueue(New Action(Of Form)(Sub(f)
                                                Dim dc As DebCredForm = DirectCast(f, DebCredForm)
                                                Choose(dc.CreditCmb, toAccount)
                                                dc.Close()
                                            End Sub))
        AddEntry(main, day, "Moves", "Withdrawal", sum, True)
    End Sub

    <Test>
    Public Sub ATransferWritesTwoRowsThatEditAndDeleteTogether()
        Dim main As FrmMain = Setup()
        AddTransfer(main, Today, "30.00", "Cash")
        ' Withdrawing 30.00 from Bank gives -30 on account 1 and +30 on account 2, both with
        ' TransferID 1.
        Assert.That(Query("SELECT RegID, FldSum, AccountID, TransferID FROM TblRegister ORDER BY RegID"), [Is].EqualTo(New Object() {New Object() {1, -30D, 1, 1}, New Object() {2, 30D, 2, 1}}))
        Assert.That(GridLines(main.JFGrid, 2, 3), [Is].EqualTo(New String() {"Opening balance|100.00", "Withdrawal|-30.00"}))
        ' Edit the date and the sum: both halves change.
        main.JFGrid.SLine = 1
        Dim day As Date = Today.AddDays(-3)
        Answers.Enqueue(New Action(Of Form)(Sub(f)
                                                Dim dc As DebCredForm = DirectCast(f, DebCredForm)
                                                Assert.That(dc.DebetCmb.Text, [Is].EqualTo("Bank"))
                                                Assert.That(dc.CreditCmb.Text, [Is].EqualTo("Cash"))
                                                dc.SumTxt.Text = "45.00"
                                                dc.pickStAR.Value = day
                                                dc.Close()
                                            End Sub))
        Run(main, "OpenEditTransaction")
        Assert.That(Query("SELECT FldSum, Dte FROM TblRegister ORDER BY RegID"), [Is].EqualTo(New Object() {New Object() {-45D, day}, New Object() {45D, day}}))
        SelectAccount(main, "Cash")
        ' Cash opened at 20.00 and now receives the edited 45.00, so its balance reads 65.
        Assert.That(main.BalLab.Text, [Is].EqualTo(" 65.0000"))
        main.JFGrid.SLine = 1
        ' Yes confirms the deletion prompt; deleting one half removes both rows, which leaves the
        ' table empty.
        Answers.Enqueue(DialogResult.Yes)
        Run(main, "DeleteTransaction")
        Assert.That(Query("SELECT COUNT(*) FROM TblRegister")(0)(0), [Is].EqualTo(0))
        main.Close()
    End Sub

    <Test>
    Public Sub ATransferNeedsTwoAccounts()
        Dim main As FrmMain = StartMain()
        AddAccount(main, "Bank", "0.00", True)
        AddBudget(main, "Moves", 11)
        AddType(main, "Withdrawal", "Moves", "Transfer")
        SelectAccount(main, "Bank")
        Run(main, "OpenNewTransaction")
        Choose(main.BudCmb, "Moves")
        Choose(main.TransCmb, "Withdrawal")
        ' With Bank as the only account, choosing the Transfer type is refused and the type choice
        ' is cleared.
        Assert.That(Messages.Last(), [Is].EqualTo("A transfer needs at least two accounts."))
        Assert.That(main.TransCmb.SelectedIndex, [Is].EqualTo(-1))
        main.Close()
    End Sub
End Class
