''' <summary>
''' Follows one register entry through its life as a recurring template: it is made recurring, its
''' start is moved three months back, the window is activated again, and the template is deleted.
''' The tables are checked after each step. FrmRecurringAdd is answered by the Action that Periods
''' builds.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class RecurringTests
    ''' <summary>
    ''' The returned Action is queued in Answers and run on the template form. It sets the end a
    ''' year ahead, sets the start only when one is given, and closes the form, which ends the modal
    ''' call.
    ''' </summary>
    Private Shared Function Periods(ByVal period As String, ByVal start As Date?) As Action(Of Form)
        Return Sub(f)
                   Dim r As FrmRecurringAdd = DirectCast(f, FrmRecurringAdd)
                   If start.HasValue Then r.pickStAR.Value = start.Value
                   r.pickEnAR.Value = Today.AddYears(1)
                   Choose(r.CmbPeriods, period)
                   r.Close()
               End Sub
    End Function

    <Test>
    Public Sub DueEntriesArePostedOncePerPeriodUpToToday()
        Dim main As FrmMain = StartMain()
        AddAccount(main, "Bank", "0.00", True)
        AddBudget(main, "Home", 5)
        AddType(main, "Rent", "Home", "Expense")
        SelectAccount(main, "Bank")
        AddEntry(main, Today, "Home", "Rent", "500.00", True)
        main.JFGrid.SLine = 1
        Answers.Enqueue(Periods("Every month", Nothing))
        Run(main, "MakeRecurring")
        ' Periodicity 31 splits into months and 1, as the split test in RuleTests reads codes. The
        ' positive expense is stored as -500.
        Assert.That(Query("SELECT Periodicity, DebetID, CreditID, Amount, Starts FROM TblRecurrings"), [Is].EqualTo(New Object() {New Object() {31, 1, 0, -500D, Today}}))
        Assert.That(Query("SELECT RecurringID FROM TblRegister"), [Is].EqualTo(New Object() {New Object() {1}}))
        ' The template moved three months back posts the three missed months, once.
        main.JFGrid.SLine = 1
        Answers.Enqueue(Periods("Every month", Today.AddMonths(-3)))
        Run(main, "Edit_Recurring_Template")
        Dim posted As New List(Of Object())
        For m As Integer = -3 To 0
            posted.Add(New Object() {Today.AddMonths(m), -500D, 1})
        Next
        ' Months -3 to 0 give four rows: today's entry plus the three missed months.
        Assert.That(Query("SELECT Dte, FldSum, RecurringID FROM TblRegister ORDER BY Dte"), [Is].EqualTo(posted))
        Assert.That(Messages, Has.Member("Recurring entries were added to the register."))
        Assert.That(GridLines(main.JFGrid, 4).Skip(1).All(Function(x) x <> ""), [Is].True)
        ' A later activation of the window adds none twice.
        SetField(main, "ActiveDate", Date.MinValue)
        Run(main, "FrmMain_Activated", main, EventArgs.Empty)
        Assert.That(Query("SELECT COUNT(*) FROM TblRegister")(0)(0), [Is].EqualTo(4))
        ' Deleting the template keeps its entries and unlinks them.
        main.JFGrid.SLine = 1
        Answers.Enqueue(DialogResult.Yes)
        Run(main, "Delete_Recurring_Template")
        Assert.That(Query("SELECT COUNT(*) FROM TblRecurrings")(0)(0), [Is].EqualTo(0))
        Assert.That(Query("SELECT DISTINCT RecurringID FROM TblRegister"), [Is].EqualTo(New Object() {New Object() {0}}))
        main.Close()
    End Sub
End Class
