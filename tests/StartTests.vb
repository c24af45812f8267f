''' <summary>
''' Checks a first start on empty data: the five Tbl tables exist, Ds.xml is written, the register
''' view opens, and the trial starts with its notice and ten days left.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class StartTests
    <Test>
    Public Sub FirstStartCreatesTheDataAndOpensTheRegister()
        Dim main As FrmMain = StartMain()
        Dim tables As New List(Of String)
        ' Only tables whose names begin with Tbl are read, sorted by name, so the expected array
        ' below must stay in alphabetical order.
        For Each row As Object() In Query("SELECT name FROM sqlite_master WHERE type = 'table' AND name LIKE 'Tbl%' ORDER BY name")
            tables.Add(CStr(row(0)))
        Next
        Assert.That(tables, [Is].EqualTo(New String() {"TblAccounts", "TblBudgets", "TblRecurrings", "TblRegister", "TblTransactionTypes"}))
        Assert.That(File.Exists(Path.Combine(Connection.MyPath, "Ds.xml")))
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("Journal_Fact"))
        Assert.That(main.FormLabel.Text, [Is].EqualTo("Register - all entries"))
        Assert.That(main.MenuItem2.Text, [Is].EqualTo("Tools"))
        ' The first activation begins the trial and says so.
        Assert.That(Messages(0), Does.StartWith("This is a trial version"))
        Assert.That(Connection.regInfoStr, [Is].EqualTo("10 days left in the trial"))
        main.Close()
    End Sub
End Class
