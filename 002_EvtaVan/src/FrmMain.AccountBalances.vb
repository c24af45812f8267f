' Builds an account-balance report for the period from StartDate to EndDate, shows it as a
' checkable tree in RpAcc11 and keeps a matching XmlDocument in the shared xmlDoc field, then
' writes that document out as XML, CSV or HTML. Account_Balances_Load must run before
' Account_Balances_Export, because every export reads the root's Name attribute and walks xmlDoc's
' nodes. Load copies register rows into TmpOpRegister and TmpRegister, reads per-account sums from
' expression columns on TblAccounts, and then empties both temporary tables whether it succeeds or
' fails. It also leaves the grand totals in the shared Total and Period fields and the per-account
' figures in arrB.
Imports System.IO
Imports System.Data.SqlServerCe
Imports OpenNETCF.Data.CSV
Imports System.Text
Imports System.Xml

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
#End Region

    ''' <summary>
    ''' Fills the tree and xmlDoc at once. Each account gets an opening balance (its OpBal column
    ''' plus the register sum before StartDate) and a period balance (the register sum within the
    ''' period). Its total is their sum. Grand totals and a details block follow.
    ''' </summary>
    Private Sub Account_Balances_Load()

        Dim Mtn As TreeNode
        Dim Mtn2 As TreeNode
        Dim opBal As Decimal
        Dim accBal As Decimal
        Dim Rcd As DataRow
        Dim OpnDbt As Decimal
        Dim OpnCrd As Decimal

        Dim arrselect As DataRow()
        Dim dc As DataColumn

        ' The caption begins as the bare localized label. Period, and optionally Total, are
        ' appended once every account has been summed.
        Dim TotNde As New TreeNode(GetControlText("FrmMain", "AccBalAllAccs", CurrentLang))

        'xml document creation 
        xmlDoc = New XmlDocument

        Dim xmlRoot As XmlNode
        'root
        xmlRoot = xmlDoc.CreateNode(XmlNodeType.Element, "root", "")
        xmlRoot.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        Dim xmlRootAttr As XmlAttribute = xmlRoot.Attributes("Name")
        ' This Name value is the report title. Each export also builds its suggested file name
        ' from it.
        xmlRootAttr.Value = GetControlText("FrmMain", "Manage(14).FormLabelText", CurrentLang) & " " & GetControlText("FrmMain", "StDteLab", CurrentLang) & " " & StartDate.ToShortDateString & " " & GetControlText("FrmMain", "EndDteLab", CurrentLang) & " " & EndDate.ToShortDateString

        Dim Hnde, Hnde2 As XmlNode
        Dim HndeAcc, HndeBal, HndeDet As XmlNode
        'accounts
        Dim Hnde0 As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Accounts", "")
        Hnde0.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        Hnde0.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

        ' Hnde and Hnde2 are never attached to the document themselves. They serve as templates
        ' that are cloned for every element, so each copy gets its own Name and Balance
        ' attributes.
        Hnde = xmlDoc.CreateNode(XmlNodeType.Element, "Account", "")
        Hnde.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        Hnde.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

        Hnde2 = xmlDoc.CreateNode(XmlNodeType.Element, "Balances", "")
        Hnde2.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        Hnde2.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

        xmlDoc.AppendChild(xmlRoot)
        xmlRoot.AppendChild(Hnde0)


        RpAcc11.ShowPlusMinus = True
        RpAcc11.CheckBoxes = True
        RpAcc11.Nodes.Clear()
        Total = 0
        Period = 0

        ' Empties arrB so that it can be regrown below, one slot for each account node.
        ReDim arrB(-1)
        Try
            ' Rows dated before StartDate go to TmpOpRegister. The dates are written with the
            ' invariant culture inside # delimiters, so the filter expression does not depend on
            ' the device's regional settings.
            arrselect = Ds.Tables.Item("TblRegister").Select("Dte<#" & StartDate.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "#")

            For Each Rcd In arrselect
                ' ImportRow appends, so both temporary tables must be empty at this point. That is
                ' why they are cleared after the loop and in the Catch; otherwise a second call
                ' would count rows twice.
                Ds.Tables.Item("TmpOpRegister").ImportRow(Rcd)
            Next Rcd

            ' Both ends of the period are inclusive.
            arrselect = Ds.Tables.Item("TblRegister").Select("Dte>=#" & StartDate.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "# AND Dte<=#" & EndDate.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "#")

            For Each Rcd In arrselect
                Ds.Tables.Item("TmpRegister").ImportRow(Rcd)
            Next Rcd

            ' elaborazione spese e entrate
            For Each Rcd In Ds.Tables("TmpRegister").Rows
                'controllo se è una TRANSAZIONE                            
                If (Rcd.Item("TransferID") = 0) Then
                    'controllo se è un addebito o un accredito
                    If (Rcd.Item("FldSum") < 0) Then
                        'expense
                        'cumulo le spese
                        OpnDbt = OpnDbt + Rcd.Item("FldSum")
                    Else
                        'cumulo gli incassi
                        OpnCrd = OpnCrd + Rcd.Item("FldSum")
                    End If
                End If
            Next

            ' These expressions make each account row report the sum of FldSum over its child rows
            ' in the AccOpReg and AccReg relations. The account loop reads them before the
            ' temporary tables are cleared.
            dc = Ds.Tables.Item("TblAccounts").Columns.Item("AccOpSum")
            dc.Expression = "Sum(Child(AccOpReg).FldSum)"
            dc = Ds.Tables.Item("TblAccounts").Columns.Item("AccSum")
            dc.Expression = "Sum(Child(AccReg).FldSum)"

            For Each Rcd In Ds.Tables.Item("TblAccounts").Rows
                Mtn = New TreeNode

                ' An account with nothing to sum yields DBNull, which is taken as zero here and in
                ' the period sum below.
                If Not IsDBNull(Rcd.Item("AccOpSum")) Then
                    opBal = Rcd.Item("AccOpSum")
                Else
                    opBal = 0
                End If

                If Not IsDBNull(Rcd.Item("AccSum")) Then
                    accBal = Rcd.Item("AccSum")
                Else
                    accBal = 0
                End If

                If Not HideTotalSdo Then
                    ' In VB, + binds tighter than &, so OpBal + opBal + accBal is added up as a
                    ' number before being joined to the text. For example, OpBal 100, earlier sum
                    ' -20 and period sum 50 give "…: 50 (130…".
                    Mtn.Text = Rcd.Item("AccDescr") & ": " & accBal & " (" & Rcd.Item("OpBal") + opBal + accBal & GetControlText("FrmMain", "AccRevTotal1", CurrentLang)

                    Mtn.Nodes.Add(New TreeNode(GetControlText("FrmMain", "AccRevOpBal", CurrentLang) & Rcd.Item("OpBal") + opBal))
                    Mtn.Nodes.Add(New TreeNode(GetControlText("FrmMain", "AccRevPerBal", CurrentLang) & accBal))

                    ' Each account element gets two Balances children, holding the opening figure
                    ' and the period figure, which mirror the two child tree nodes.
                    HndeAcc = Hnde.Clone
                    HndeAcc.Attributes("Name").Value = Rcd.Item("AccDescr")
                    HndeAcc.Attributes("Balance").Value = accBal & " (" & Rcd.Item("OpBal") + opBal + accBal & GetControlText("FrmMain", "AccRevTotal1", CurrentLang)

                    HndeBal = Hnde2.Clone
                    HndeBal.Attributes("Name").Value = GetControlText("FrmMain", "AccRevOpBal", CurrentLang)
                    HndeBal.Attributes("Balance").Value = Rcd.Item("OpBal") + opBal
                    HndeAcc.AppendChild(HndeBal)

                    HndeBal = Hnde2.Clone
                    HndeBal.Attributes("Name").Value = GetControlText("FrmMain", "AccRevPerBal", CurrentLang)
                    HndeBal.Attributes("Balance").Value = accBal
                    HndeAcc.AppendChild(HndeBal)

                    Hnde0.AppendChild(HndeAcc)
                Else
                    ' With HideTotalSdo set, only the period balance is shown, and the account
                    ' element gets no Balances children.
                    Mtn.Text = Rcd.Item("AccDescr") & ": " & accBal

                    HndeAcc = Hnde.Clone
                    HndeAcc.Attributes("Name").Value = Rcd.Item("AccDescr")
                    HndeAcc.Attributes("Balance").Value = accBal

                    Hnde0.AppendChild(HndeAcc)
                End If
                TotNde.Nodes.Add(Mtn)
                ' Mtn was just added as the last child of TotNde, so its Index is the account
                ' count minus one. Each pass therefore grows arrB by one slot and keeps the
                ' earlier entries.
                ReDim Preserve arrB(Mtn.Index)
                ' The total matches the one in the text. With the numbers above, arrB stores
                ' totalBalance 130 and Balance 50.
                arrB(Mtn.Index).totalBalance = Rcd.Item("OpBal") + opBal + accBal
                arrB(Mtn.Index).Balance = accBal
                ' Total sums opening plus period balances over all accounts, while Period sums
                ' only the period balances. Both feed the captions and the details block.
                Total = Total + (Rcd.Item("OpBal") + opBal + accBal)
                Period = Period + accBal
            Next Rcd

            ' Both tables are emptied once the per-account sums have been read, so the next Load
            ' starts from empty tables.
            Ds.Tables.Item("TmpOpRegister").Clear()

            Ds.Tables.Item("TmpRegister").Clear()

            If Not HideTotalSdo Then
                ' The all-accounts caption and the Accounts element take the same figures as each
                ' account, either with or without the total in brackets.
                TotNde.Text = TotNde.Text & Period & " (" & Total & GetControlText("FrmMain", "AccRevTotal1", CurrentLang)

                Hnde0.Attributes("Name").Value = GetControlText("FrmMain", "AccBalAllAccs", CurrentLang)
                Hnde0.Attributes("Balance").Value = Period & " (" & Total & GetControlText("FrmMain", "AccRevTotal1", CurrentLang)
            Else
                TotNde.Text = TotNde.Text & Period

                Hnde0.Attributes("Name").Value = GetControlText("FrmMain", "AccBalAllAccs", CurrentLang)
                Hnde0.Attributes("Balance").Value = Period
            End If
            RpAcc11.Nodes.Add(TotNde)
            ' Every node at all three levels starts checked.
            TotNde.Checked = True
            For Each Mtn In TotNde.Nodes
                Mtn.Checked = True
                For Each Mtn2 In Mtn.Nodes
                    Mtn2.Checked = True
                Next
            Next
            TotNde.Expand()

            ' add details sum for opening balance, gain and expenses on total balance
            HndeDet = Hnde.Clone
            ' The details element is a sibling of Accounts under the root, so the exports write it
            ' as a second top-level block. Its children are Account clones.
            xmlRoot.AppendChild(HndeDet)

            HndeDet.Attributes("Name").Value = GetControlText("FrmMain", "AccRevDetails", CurrentLang)

            HndeAcc = Hnde.Clone
            HndeAcc.Attributes("Name").Value = GetControlText("FrmMain", "AccRevOpBal", CurrentLang)
            ' Total minus Period leaves the summed opening balances. For example, accounts
            ' totalling 130 and 70 with period sums of 50 and 30 give 200 - 80 = 120.
            HndeAcc.Attributes("Balance").Value = Total - Period
            HndeDet.AppendChild(HndeAcc)

            HndeAcc = Hnde.Clone
            HndeAcc.Attributes("Name").Value = GetControlText("FrmMain", "AccRevPerBal", CurrentLang)
            HndeAcc.Attributes("Balance").Value = Period
            HndeDet.AppendChild(HndeAcc)

            HndeAcc = Hnde.Clone
            HndeAcc.Attributes("Name").Value = GetControlText("FrmMain", "AccRevPerExp", CurrentLang)
            ' OpnDbt and OpnCrd cover only period rows whose TransferID is 0. Negative sums are
            ' added to OpnDbt, so it is zero or negative, and the rest go to OpnCrd.
            HndeAcc.Attributes("Balance").Value = OpnDbt
            HndeDet.AppendChild(HndeAcc)

            HndeAcc = Hnde.Clone
            HndeAcc.Attributes("Name").Value = GetControlText("FrmMain", "AccRevPerInc", CurrentLang)
            HndeAcc.Attributes("Balance").Value = OpnCrd
            HndeDet.AppendChild(HndeAcc)

            ' TotNde is reused for a second top-level node holding the same four figures. The
            ' all-accounts node added earlier stays in the tree.
            TotNde = New TreeNode(GetControlText("FrmMain", "AccRevDetails", CurrentLang))

            TotNde.Nodes.Add(New TreeNode(GetControlText("FrmMain", "AccRevOpBal", CurrentLang) & Total - Period))
            TotNde.Nodes.Add(New TreeNode(GetControlText("FrmMain", "AccRevPerBal", CurrentLang) & Period))
            TotNde.Nodes.Add(New TreeNode(GetControlText("FrmMain", "AccRevPerExp", CurrentLang) & OpnDbt))
            TotNde.Nodes.Add(New TreeNode(GetControlText("FrmMain", "AccRevPerInc", CurrentLang) & OpnCrd))

            RpAcc11.Nodes.Add(TotNde)
        Catch ex As Exception
            ' After showing the error, the temporary tables are still emptied so that the next
            ' Load does not meet leftover rows. Any tree nodes added before the failure remain.
            MessageBox.Show(ex.Message)
            Ds.Tables.Item("TmpOpRegister").Clear()
            Ds.Tables.Item("TmpRegister").Clear()
        End Try


    End Sub
    ''' <summary>
    ''' Writes the document built by Account_Balances_Load in the chosen format. Each branch asks
    ''' for a file name first and writes nothing if the dialog is cancelled.
    ''' </summary>
    Private Sub Account_Balances_Export(ByVal export As ExportType)

        Dim Hnde0, Hnde1, Hnde2 As Xml.XmlNode
        Dim saveFileDialog1 As System.Windows.Forms.SaveFileDialog

        Dim dc As DataColumn
        Dim myDS As DataSet
        Dim NewRow As DataRow
        Dim myDT As DataTable
        Dim strFileName As String

        Dim obj As System.Windows.Forms.SaveFileDialog
        Dim adapter As CSVDataAdapter

        Select Case export
            'XML export
            Case ExportType.XML
                Dim file As String

                saveFileDialog1 = New SaveFileDialog

                ' scorporo il filename dal root Name
                file = xmlDoc.ChildNodes.Item(0).Attributes("Name").Value & ".xml"

                saveFileDialog1.InitialDirectory = "\My documents"
                ' ToShortDateString can put slashes into the title, and a slash would read as a
                ' path separator, so each one becomes an underscore.
                saveFileDialog1.FileName = file.Replace("/", "_")
                saveFileDialog1.Filter = "XML files (*.xml)|*.xml"


                If (saveFileDialog1.ShowDialog() = DialogResult.OK) Then
                    ' The file is written as indented Unicode text. WriteContentTo writes the
                    ' document's child nodes, which here is only the root element, because no
                    ' declaration node was created.
                    Dim wtr As New XmlTextWriter(saveFileDialog1.FileName, System.Text.Encoding.Unicode)
                    wtr.Formatting = Formatting.Indented
                    xmlDoc.WriteContentTo(wtr)
                    wtr.Close()
                    MessageBox.Show(GetControlText("FrmMain", "Account_1_1_ToXML", CurrentLang) & saveFileDialog1.FileName, "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If

                'CSV export
            Case ExportType.CSV

                'create file.csv
                strFileName = xmlDoc.ChildNodes.Item(0).Attributes("Name").Value & ".csv"
                myDS = New DataSet()
                myDT = New DataTable("dt")


                obj = New SaveFileDialog
                obj.InitialDirectory = "\My documents"
                obj.FileName = strFileName.Replace("/", "_")
                obj.Filter = "CSV files (*.csv)|*.csv"

                If (obj.ShowDialog() = DialogResult.OK) Then

                    ' The five text columns lay the tree out flat. The column a name lands in
                    ' shows its depth: Description1 for the title, then 2, 3 and 4 for each level
                    ' below, with every figure in Balance.
                    dc = New DataColumn("Description1", System.Type.GetType("System.String"))
                    myDT.Columns.Add(dc)
                    dc = New DataColumn("Description2", System.Type.GetType("System.String"))
                    myDT.Columns.Add(dc)
                    dc = New DataColumn("Description3", System.Type.GetType("System.String"))
                    myDT.Columns.Add(dc)
                    dc = New DataColumn("Description4", System.Type.GetType("System.String"))
                    myDT.Columns.Add(dc)
                    dc = New DataColumn("Balance", System.Type.GetType("System.String"))
                    myDT.Columns.Add(dc)

                    'root
                    NewRow = myDT.NewRow
                    ' The first row carries only the report title.
                    NewRow.Item("Description1") = xmlDoc.ChildNodes.Item(0).Attributes("Name").Value
                    myDT.Rows.Add(NewRow)

                    ' The root's children are the Accounts element and the details element. Their
                    ' children are the accounts or detail items, and the Balances elements sit one
                    ' level further down.
                    For Each Hnde0 In xmlDoc.ChildNodes.Item(0).ChildNodes
                        'account
                        If Hnde0.Attributes.Count Then
                            NewRow = myDT.NewRow
                            NewRow.Item("Description2") = Hnde0.Attributes("Name").Value
                            NewRow.Item("Balance") = Hnde0.Attributes("Balance").Value
                            myDT.Rows.Add(NewRow)
                        End If
                        For Each Hnde1 In Hnde0.ChildNodes
                            'balances
                            NewRow = myDT.NewRow
                            NewRow.Item("Description3") = Hnde1.Attributes("Name").Value
                            NewRow.Item("Balance") = Hnde1.Attributes("Balance").Value
                            myDT.Rows.Add(NewRow)
                            For Each Hnde2 In Hnde1.ChildNodes
                                'balance detail
                                NewRow = myDT.NewRow
                                NewRow.Item("Description4") = Hnde2.Attributes("Name").Value
                                NewRow.Item("Balance") = Hnde2.Attributes("Balance").Value
                                myDT.Rows.Add(NewRow)
                            Next
                        Next
                    Next

                    myDS.Tables.Add(myDT)
                    ' The adapter writes the rows of table "dt" to the chosen file.
                    adapter = New CSVDataAdapter(obj.FileName)
                    adapter.Update(myDS, "dt")

                    MessageBox.Show(GetControlText("FrmMain", "Account_1_1_ToCSV", CurrentLang) & obj.FileName, "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If
                'HTML export
            Case ExportType.HTML
                Dim w As StreamWriter
                Dim strHtm As String

                saveFileDialog1 = New SaveFileDialog

                'create html file
                strHtm = xmlDoc.ChildNodes.Item(0).Attributes("Name").Value & ".htm"

                saveFileDialog1.InitialDirectory = "\My documents"
                saveFileDialog1.FileName = strHtm.Replace("/", "_")
                saveFileDialog1.Filter = "HTML files (*.htm)|*.htm"

                'write file     
                If (saveFileDialog1.ShowDialog() = DialogResult.OK) Then
                    ' False overwrites any existing file instead of appending to it.
                    w = New StreamWriter(saveFileDialog1.FileName, False, System.Text.Encoding.Unicode)
                    w.WriteLine("<HTML>")
                    w.WriteLine("<BODY>")
                    'start table and add root
                    w.WriteLine("<TABLE><TR bgcolor='red'><TD><strong><font color='white'>" & Net.WebUtility.HtmlEncode(xmlDoc.ChildNodes.Item(0).Attributes("Name").Value) & "</font></strong></TD><TD></TD><TD></TD><TD></TD></TR>")
                    For Each Hnde0 In xmlDoc.ChildNodes.Item(0).ChildNodes
                        'accounts
                        If Hnde0.Attributes.Count Then
                            w.WriteLine("<TR bgcolor='green'>")
                            ' Rows for the elements under the root are drawn in white on green,
                            ' with the figure in the second column.
                            w.WriteLine("<TD><font color='white'>" & Net.WebUtility.HtmlEncode(Hnde0.Attributes("Name").Value) & "</font></TD><TD><font color='white'>" & Hnde0.Attributes("Balance").Value & "</font></TD><TD></TD><TD></TD>")
                            w.WriteLine("</TR>")
                        End If
                        For Each Hnde1 In Hnde0.ChildNodes
                            'balances
                            w.WriteLine("<TR>")
                            w.WriteLine("<TD></TD><TD>" & Net.WebUtility.HtmlEncode(Hnde1.Attributes("Name").Value) & "</TD><TD>" & Hnde1.Attributes("Balance").Value & "</TD><TD></TD>")
                            w.WriteLine("</TR>")
                            For Each Hnde2 In Hnde1.ChildNodes
                                'balance detail
                                w.WriteLine("<TR>")
                                ' The deepest level puts its name in the third cell and its figure
                                ' in the fourth.
                                w.WriteLine("<TD></TD><TD></TD><TD>" & Net.WebUtility.HtmlEncode(Hnde2.Attributes("Name").Value) & "</TD><TD>" & Hnde2.Attributes("Balance").Value & "</TD>")
                                w.WriteLine("</TR>")
                            Next
                        Next
                    Next
                    w.WriteLine("</TABLE></BODY></HTML>")
                    ' Closing the writer flushes the text to the file before the confirmation
                    ' message appears.
                    w.Close()
                    MessageBox.Show(GetControlText("FrmMain", "Account_1_1_ToHTM", CurrentLang) & saveFileDialog1.FileName, "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If
        End Select
    End Sub

End Class
