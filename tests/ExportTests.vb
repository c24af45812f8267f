Imports System.Linq

<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ExportTests
    ' Exports the open report in the three formats, each to the file chosen in the dialog.
    Private Shared Function Export(ByVal main As FrmMain) As String()
        Dim texts As New List(Of String)
        For Each item As String In New String() {"ItmXMLexport_Click", "ItmCSVexport_Click", "ItmHTMexport_Click"}
            ' A new GUID name for each format keeps the three files apart; the name is queued in
            ' Answers before the handler runs, and the file is read back once it returns.
            Dim file As String = Path.Combine(Connection.MyPath, Guid.NewGuid().ToString("N") & ".out")
            Answers.Enqueue(file)
            Run(main, item)
            texts.Add(IO.File.ReadAllText(file))
        Next
        Return texts.ToArray()
    End Function

    <Test>
    Public Sub EachReportExportsToXmlCsvAndHtml()
        Dim main As FrmMain = ReportTests.Setup()
        ' The reports are expected to run from the first of the current month to today, so on the
        ' 1st both dates in the title are the same.
        Dim title As String = " From " & New Date(Today.Year, Today.Month, 1).ToShortDateString() & " To " & Today.ToShortDateString()

        Run(main, "Acc1Btn_Click")
        Dim review() As String = Export(main)
        Dim xml As New Xml.XmlDocument()
        xml.LoadXml(review(0))
        Assert.That(xml.DocumentElement.GetAttribute("Description"), [Is].EqualTo("Account review" & title))
        Assert.That(xml.SelectSingleNode("/Report/Account/Category[@Name='Food']/Transaction").Attributes("Balance").Value, [Is].EqualTo("-30.0000"))
        ' Splitting on either line ending and dropping blank lines lets the check hold whether the
        ' CSV ends its lines with CRLF or LF.
        Dim lines() As String = review(1).Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' Empty cells give the indentation: the account sits in the second column, categories in
        ' the third and transaction types in the fourth, with sums at four decimals and a running
        ' total in brackets.
        Assert.That(lines.Take(4), [Is].EqualTo(New String() {"Account review" & title & ",,,,", ", Bank ,,,-30.0000 (1020.0000 total)", ",,Opening balance: ,,100.0000", ",,Food,,-30.0000 (-80.0000 total)"}))
        Assert.That(lines, Has.Member(",,,Market,-30.0000"))
        Assert.That(review(2), Does.Contain("<TD></TD><TD></TD><TD>Market</TD><TD>-30.0000</TD>"))

        Run(main, "CatRevAcc_Click")
        Dim budgets() As String = Export(main)
        xml.LoadXml(budgets(0))
        Assert.That(xml.DocumentElement.GetAttribute("Name"), [Is].EqualTo("Budgets report" & title))
        Assert.That(xml.SelectSingleNode("/root/Categories/Item[@Name='Food']/SubItem[@Name='Cash']").Attributes("Balance").Value, [Is].EqualTo("-10.0000"))
        Assert.That(budgets(1), Does.Contain(",All budgets: ,,,-40.0000 (1030.0000 total)"))
        Assert.That(budgets(2), Does.Contain("<TD></TD><TD></TD><TD>Cash</TD><TD>-10.0000</TD>"))

        Run(main, "ABRepBtn_Click")
        Dim balances() As String = Export(main)
        xml.LoadXml(balances(0))
        Assert.That(xml.SelectSingleNode("/root/Accounts/Account[@Name='Cash']/Balances").Attributes("Balance").Value, [Is].EqualTo("20.0000"))
        Assert.That(balances(1), Does.Contain(",,Cash,,-10.0000 (10.0000 total)"))
        Assert.That(balances(2), Does.Contain("<TD></TD><TD>Cash</TD><TD>-10.0000 (10.0000 total)</TD><TD></TD>"))
        ' Export runs HTML last, so the last message is the one from the HTML export.
        Assert.That(Messages.Last(), Does.StartWith("The report was exported to HTML: "))
        main.Close()
    End Sub
End Class
