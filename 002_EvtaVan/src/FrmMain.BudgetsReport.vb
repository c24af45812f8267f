' Builds a budget report for the StartDate to EndDate period and exports it. RP_Budgets_Load
' copies register rows into two temporary tables and sets aggregate expressions that roll amounts
' up from transaction types to budgets. It then fills the RpAcc11 tree and, alongside it, the
' shared xmlDoc field with the same figures. RP_Budgets_Export reads only xmlDoc, so it needs a
' load to have run first, and writes that document as XML, a flat CSV table or an HTML table. The
' document nests root, then the Categories and Details groups, then items, then sub-items, which
' is the depth both flat exporters walk.
Imports System.IO
Imports System.Xml
Imports OpenNETCF.Data.CSV


Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


#Region " Budgets reports "
    ''' <summary>
    ''' Transac selects the breakdown under each budget: False lists one total per account, True
    ''' lists one total per transaction type. Each XML node is built next to its tree node, so both
    ''' carry the same text and numbers.
    ''' </summary>
    Private Sub RP_Budgets_Load(ByVal Transac As Boolean)
        ' CalcD0BAL accumulates opening plus period sums of every budget, CalcDBAL only the period
        ' sums and CalcOpDBAL the account opening balances; as unassigned Decimal locals they all
        ' start at zero.
        Dim Exp, Inc, CalcD0BAL, CalcDBAL, CalcOpDBAL As Decimal
        ' i2 first flags that a budget has a non-null opening sum, and later holds a transaction
        ' type total.
        Dim i2, BudOpSum, BudSum As Decimal

        Dim threeLvlItem As XmlNode
        Dim twoLvlItem As XmlNode
        Dim catItem As XmlNode
        Dim oneLvlItem As XmlNode
        Dim newItem As XmlNode

        Dim newNode As TreeNode

        Dim Row As DataRow
        Dim Row2 As DataRow
        Dim Row3 As DataRow
        ' r counts the budgets processed so far and always equals the index of the icon just added
        ' to IML, so every node of a budget shows that budget's icon.
        Dim r As Integer
        Dim transBal As Decimal

        Dim neutralNode = New TreeNode(Connection.GetControlText("FrmMain", "CatRevAllCats", Connection.CurrentLang))

        RpAcc11.ShowPlusMinus = True
        ' Clearing the tree first makes a repeated load replace the previous report instead of
        ' adding to it.
        RpAcc11.Nodes.Clear()

        'Chargement des d°Œbuts d°Œpenses/rec°Œttes avant StartDate
        Dim TmpRows() As DataRow = Ds.Tables("TblRegister").Select("Dte<#" & StartDate.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "#")
        ' The filter writes the date as MM/dd/yy in the invariant culture because DataTable.Select
        ' reads #...# literals in month/day order whatever the device culture; ImportRow copies
        ' each matching row with its values.
        For Each Row2 In TmpRows
            Ds.Tables("TmpOpRegister").ImportRow(Row2)
        Next

        'Chargement des d°Œpenses/rec°Œttes de la p°Œriode
        TmpRows = Ds.Tables("TblRegister").Select("Dte>=#" & StartDate.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "# AND Dte<=#" & EndDate.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "#")
        ' Both period bounds are inclusive, and rows before StartDate went to TmpOpRegister, so a
        ' register row lands in at most one of the two tables; rows after EndDate land in neither.
        For Each Row2 In TmpRows
            Ds.Tables("TmpRegister").ImportRow(Row2)
        Next

        ' Only rows with TransferID 0 count, so transfers stay out of these totals; for example
        ' -30, 50 and a transfer of -20 give Exp -30 and Inc 50.
        For Each Row In Ds.Tables("TmpRegister").Rows
            If Row("TransferID") = 0 Then
                If Row("FldSum") < 0 Then
                    Exp += Row("FldSum")
                Else
                    Inc += Row("FldSum")
                End If
            End If
        Next

        Dim c2 As DataColumn
        'Calcul des soldes par transaction
        c2 = Ds.Tables("TblTransactionTypes").Columns("TrOpSum")
        ' Expression columns are evaluated from the child rows present when they are read, and a
        ' sum over no child rows gives DBNull, which the budget loop checks for.
        c2.Expression = "Sum(Child(TransOpReg).FldSum)"
        'Calcul des d°Œbuts par transaction
        c2 = Ds.Tables("TblTransactionTypes").Columns("TrSum")
        c2.Expression = "Sum(Child(TransReg).FldSum)"
        'Calcul des soldes par budget
        c2 = Ds.Tables("TblBudgets").Columns("BudOpSum")
        ' The budget columns sum the type-level columns through BudTrans, so a budget total is the
        ' total of its transaction types' totals.
        c2.Expression = "Sum(Child(BudTrans).TrOpSum)"
        'Calcul des d°Œbuts par budget
        c2 = Ds.Tables("TblBudgets").Columns("BudSum")
        c2.Expression = "Sum(Child(BudTrans).TrSum)"

        'Chargement du TreeView
        Dim curImg As Image
        ' The image list is rebuilt so its indexes line up with r: one icon per budget in row
        ' order, then the report icon at the end.
        IML.Images.Clear() 'Effacement de la liste d'images du TreeView

        ' A new document replaces xmlDoc on each load, and the exporters read only this field.
        xmlDoc = New XmlDocument
        Dim Doc = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "root", "")
        Doc.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        ' The root Name is the localized title with the date range; the exporters also use it as
        ' the default file name.
        Doc.Attributes("Name").Value = Connection.GetControlText("FrmMain", "Manage(13).FormLabelText", Connection.CurrentLang) & " " & Connection.GetControlText("FrmMain", "StDteLab", Connection.CurrentLang) & " " & StartDate.ToShortDateString() & " " & Connection.GetControlText("FrmMain", "EndDteLab", Connection.CurrentLang) & " " & EndDate.ToShortDateString()
        xmlDoc.AppendChild(Doc)

        Dim CatGroup = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "Categories", "")
        CatGroup.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        CatGroup.Attributes.Append(xmlDoc.CreateAttribute("Balance"))
        Doc.AppendChild(CatGroup)

        ' Details is created here but appended to the root only after Categories is complete, so
        ' it follows Categories in every export.
        Dim DetailsGroup = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "Details", "")
        DetailsGroup.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        DetailsGroup.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

        ' item3 and CatOpBalances are never attached; they are templates whose clones come with
        ' empty Name and Balance attributes ready to fill.
        Dim item3 = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "SubItem", "")
        item3.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        item3.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

        Dim CatOpBalances = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "Opening", "")
        CatOpBalances.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        CatOpBalances.Attributes.Append(xmlDoc.CreateAttribute("Balance"))


        For Each Row In Ds.Tables("TblBudgets").Rows
            i2 = 0
            ' Fresh templates are made for each budget; Clone copies a node together with its
            ' attributes into a new detached node, so filling one clone never changes another.
            twoLvlItem = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "Item", "")
            twoLvlItem.Attributes.Append(xmlDoc.CreateAttribute("Name"))
            twoLvlItem.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

            threeLvlItem = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "SubItem", "")
            threeLvlItem.Attributes.Append(xmlDoc.CreateAttribute("Name"))
            threeLvlItem.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

            'Chargement de l'icone
            curImg = DG_Icons(Row("IconId"))
            ' Adding the icon here keeps its index equal to r for this budget.
            IML.Images.Add(curImg)

            ' A DBNull sum becomes 0 (Nothing for a Decimal) so the arithmetic below works; i2
            ' becomes 1 only when an opening sum exists.
            If Not IsDBNull(Row("BudOpSum")) Then
                BudOpSum = Row("BudOpSum")
                i2 = 1
            Else
                BudOpSum = Nothing
            End If
            If Not IsDBNull(Row("BudSum")) Then
                BudSum = Row("BudSum")
            Else
                BudSum = Nothing
            End If

            If Not HideTotalSdo = True Then
                catItem = twoLvlItem.Clone
                catItem.Attributes("Name").Value = Row("BudDescr")
                ' Because + binds tighter than &, the figure after the parenthesis is the numeric
                ' closing total: BudSum -40 with BudOpSum 100 gives "-40 (60" followed by the
                ' AccRevTotal1 text.
                catItem.Attributes("Balance").Value = BudSum & " (" & BudSum + BudOpSum & Connection.GetControlText("FrmMain", "AccRevTotal1", Connection.CurrentLang)
                newNode = New TreeNode(Row("BudDescr") & ": " & BudSum & " (" & BudSum + BudOpSum & Connection.GetControlText("FrmMain", "AccRevTotal1", Connection.CurrentLang))
            Else
                catItem = twoLvlItem.Clone
                catItem.Attributes("Name").Value = Row("BudDescr")
                ' With totals hidden, only the period sum is shown and no opening child is added.
                catItem.Attributes("Balance").Value = BudSum
                newNode = New TreeNode(Row("BudDescr") & ": " & BudSum)
            End If
            newNode.ImageIndex = r
            newNode.SelectedImageIndex = r

            ' The opening child appears only when totals are shown and the opening sum was not
            ' DBNull, so an opening sum of exactly zero still gets a line.
            If Not HideTotalSdo = True AndAlso i2 > 0 Then
                Dim newNode2 = New TreeNode(Connection.GetControlText("FrmMain", "AccRevOpBal", Connection.CurrentLang) & BudOpSum)
                newNode2.ImageIndex = r
                newNode2.SelectedImageIndex = r
                oneLvlItem = CatOpBalances.Clone
                oneLvlItem.Attributes("Name").Value = Connection.GetControlText("FrmMain", "AccRevOpBal", Connection.CurrentLang)
                oneLvlItem.Attributes("Balance").Value = BudOpSum
                catItem.AppendChild(oneLvlItem)
                newNode.Nodes.Add(newNode2)
            End If
            ' Both running totals take every budget, including those whose sums were DBNull and so
            ' count as 0.
            CalcD0BAL = CalcD0BAL + (BudOpSum + BudSum)
            CalcDBAL = CalcDBAL + BudSum

            If Transac = False Then
                Dim i As Integer
                For Each Row2 In Ds.Tables("TblAccounts").Rows
                    ' transBal and i restart for each account; i counts matching register rows, so
                    ' an account is listed once it has any row under this budget, even if its
                    ' amounts cancel to zero.
                    transBal = Nothing : i = 0

                    ' The walk goes from the budget to its transaction types, then to their
                    ' register rows, and keeps only those booked to the current account.
                    For Each Row3 In Row.GetChildRows("BudTrans")
                        For Each Row4 As DataRow In Row3.GetChildRows("TransReg")
                            If Row4("AccountID") = Row2("AccID") Then
                                transBal += Row4("FldSum")
                                i += 1
                            End If
                        Next
                    Next

                    If i > 0 Then
                        oneLvlItem = threeLvlItem.Clone
                        oneLvlItem.Attributes("Name").Value = Row2("AccDescr")
                        oneLvlItem.Attributes("Balance").Value = transBal
                        catItem.AppendChild(oneLvlItem)
                        Dim newNode2 = New TreeNode(Row2("AccDescr") & ": " & transBal)
                        newNode2.ImageIndex = r
                        newNode2.SelectedImageIndex = r
                        newNode.Nodes.Add(newNode2)
                    End If
                Next
            Else
                For Each Row5 As DataRow In Ds.Tables("TblTransactionTypes").Rows
                    ' Every transaction type is scanned and only those whose BudgetID matches this
                    ' budget are listed, including types with no rows, which show 0.
                    If Row("BudID") = Row5("BudgetID") Then
                        If Not IsDBNull(Row5("TrSum")) Then
                            ' Reusing i2 here is harmless because the opening-balance check that
                            ' read its flag has already run for this budget.
                            i2 = Row5("TrSum")
                        Else
                            i2 = Nothing
                        End If
                        oneLvlItem = threeLvlItem.Clone
                        oneLvlItem.Attributes("Name").Value = Row5("TransDescr")
                        oneLvlItem.Attributes("Balance").Value = i2
                        catItem.AppendChild(oneLvlItem)
                        Dim newNode2 = New TreeNode(Row5("TransDescr") & ": " & i2)
                        newNode2.ImageIndex = r
                        newNode2.SelectedImageIndex = r
                        newNode.Nodes.Add(newNode2)
                    End If
                Next
            End If

            CatGroup.AppendChild(catItem)
            neutralNode.Nodes.Add(newNode)
            ' r advances once per budget, in step with the icons added to IML.
            r += 1
        Next

        'Chargement de l'icone generale du TreeView
        IML.Images.Add(New Bitmap(asm.GetManifestResourceStream("EvtaVan.CatRep.gif")))
        ' The report icon was added after all budget icons, so its index equals r, the number of
        ' budgets.
        RpAcc11.ImageIndex = r
        RpAcc11.SelectedImageIndex = r


        For Each Row In Ds.Tables("TblAccounts").Rows
            ' Account opening balances are summed over all accounts, independent of the dates and
            ' of the budget sums.
            CalcOpDBAL += Row("OpBal")
        Next

        ' All values needed from the temporary rows have been read above; emptying the tables lets
        ' the next load start from no rows.
        Ds.Tables("TmpOpRegister").Clear()
        Ds.Tables("TmpRegister").Clear()

        If Not HideTotalSdo = True Then
            ' When totals are shown, a NotInCats item with an empty Balance holds one sub-item
            ' with the summed account opening balances.
            twoLvlItem = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "Item", "")
            twoLvlItem.Attributes.Append(xmlDoc.CreateAttribute("Name"))
            twoLvlItem.Attributes.Append(xmlDoc.CreateAttribute("Balance"))
            catItem = twoLvlItem.Clone
            catItem.Attributes("Name").Value = Connection.GetControlText("FrmMain", "NotInCats", Connection.CurrentLang)
            catItem.Attributes("Balance").Value = ""
            CatGroup.AppendChild(catItem)

            threeLvlItem = xmlDoc.CreateNode(System.Xml.XmlNodeType.Element, "SubItem", "")
            threeLvlItem.Attributes.Append(xmlDoc.CreateAttribute("Name"))
            threeLvlItem.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

            threeLvlItem.Attributes("Name").Value = Connection.GetControlText("FrmMain", "CatRevAccOpBals", Connection.CurrentLang)
            threeLvlItem.Attributes("Balance").Value = CalcOpDBAL
            catItem.AppendChild(threeLvlItem)

            newNode = Nothing
            newNode = New TreeNode(Connection.GetControlText("FrmMain", "NotInCats", Connection.CurrentLang))
            newNode.Nodes.Add(New TreeNode(Connection.GetControlText("FrmMain", "CatRevAccOpBals", Connection.CurrentLang) & CalcOpDBAL))
            neutralNode.Nodes.Add(newNode)
        End If

        'Ajoute le Neutral Node dans le TreeView
        CatGroup.Attributes("Name").Value = Connection.GetControlText("FrmMain", "CatRevAllCats", Connection.CurrentLang)
        If Not HideTotalSdo = True Then
            ' The overall line shows the period total, then in parentheses the closing total:
            ' budget opening and period sums plus account opening balances.
            CatGroup.Attributes("Balance").Value = CalcDBAL & " (" & CalcD0BAL + CalcOpDBAL & Connection.GetControlText("FrmMain", "AccRevTotal1", Connection.CurrentLang)
            neutralNode.Text = neutralNode.Text & CalcDBAL & " (" & CalcD0BAL + CalcOpDBAL & Connection.GetControlText("FrmMain", "AccRevTotal1", Connection.CurrentLang)
        Else
            CatGroup.Attributes("Balance").Value = CalcDBAL
            neutralNode.Text = neutralNode.Text & CalcDBAL
        End If

        RpAcc11.Nodes.Add(neutralNode)
        neutralNode.Expand()

        'Remplie l'arbre DetailsGroup  du TreeView
        neutralNode = New TreeNode(Connection.GetControlText("FrmMain", "AccRevDetails", Connection.CurrentLang))
        ' Details carries no balance of its own; its figures are all in its sub-items.
        DetailsGroup.Attributes("Name").Value = Connection.GetControlText("FrmMain", "AccRevDetails", Connection.CurrentLang)
        DetailsGroup.Attributes("Balance").Value = ""
        Doc.AppendChild(DetailsGroup)

        ' The overall opening balance takes the period part back out of CalcD0BAL and adds the
        ' account openings: budget openings 100, period -40 and account openings 500 give 60 -
        ' (-40) + 500 = 600.
        neutralNode.Nodes.Add(New TreeNode(Connection.GetControlText("FrmMain", "AccRevOpBal", Connection.CurrentLang) & CalcD0BAL - CalcDBAL + CalcOpDBAL))
        newItem = item3.Clone
        newItem.Attributes("Name").Value = Connection.GetControlText("FrmMain", "AccRevOpBal", Connection.CurrentLang)
        newItem.Attributes("Balance").Value = CalcD0BAL - CalcDBAL + CalcOpDBAL
        DetailsGroup.AppendChild(newItem)

        neutralNode.Nodes.Add(New TreeNode(Connection.GetControlText("FrmMain", "AccRevPerBal", Connection.CurrentLang) & CalcDBAL))
        newItem = item3.Clone
        newItem.Attributes("Name").Value = Connection.GetControlText("FrmMain", "AccRevPerBal", Connection.CurrentLang)
        newItem.Attributes("Balance").Value = CalcDBAL
        DetailsGroup.AppendChild(newItem)

        ' Exp and Inc come from the non-transfer period rows summed at the start, so they can
        ' differ from CalcDBAL, which is built from the budget sums instead.
        neutralNode.Nodes.Add(New TreeNode(Connection.GetControlText("FrmMain", "AccRevPerExp", Connection.CurrentLang) & Exp))
        newItem = item3.Clone
        newItem.Attributes("Name").Value = Connection.GetControlText("FrmMain", "AccRevPerExp", Connection.CurrentLang)
        newItem.Attributes("Balance").Value = Exp
        DetailsGroup.AppendChild(newItem)

        neutralNode.Nodes.Add(New TreeNode(Connection.GetControlText("FrmMain", "AccRevPerInc", Connection.CurrentLang) & Inc))
        newItem = item3.Clone
        newItem.Attributes("Name").Value = Connection.GetControlText("FrmMain", "AccRevPerInc", Connection.CurrentLang)
        newItem.Attributes("Balance").Value = Inc
        DetailsGroup.AppendChild(newItem)

        ' The Details node is added after the all-categories node and, unlike it, is left
        ' collapsed.
        RpAcc11.Nodes.Add(neutralNode)

    End Sub

    ''' <summary>
    ''' Each branch suggests a file name built from the root Name attribute and writes nothing if
    ''' the dialog is cancelled.
    ''' </summary>
    Private Sub RP_Budgets_Export(ByVal export As ExportType)
        Select Case export
            Case ExportType.XML
                Dim SaveXML As New SaveFileDialog
                ' ChildNodes(0) is the root element, because the load adds no declaration node
                ' before it.
                Dim FileName As String = xmlDoc.ChildNodes(0).Attributes("Name").Value & ".xml"

                SaveXML.InitialDirectory = "\My documents"
                ' Slashes from the short dates in the title are replaced so they do not act as
                ' folder separators in the suggested name.
                SaveXML.FileName = FileName.Replace("/", "_")
                SaveXML.Filter = "XML files (*.xml)|*.xml"

                If SaveXML.ShowDialog = DialogResult.OK Then
                    ' The file is written as UTF-16 with indentation; WriteContentTo emits the
                    ' root element and its whole subtree.
                    Dim writer As New XmlTextWriter(SaveXML.FileName, System.Text.Encoding.Unicode)
                    writer.Formatting = System.Xml.Formatting.Indented
                    xmlDoc.WriteContentTo(writer)
                    writer.Close()

                    MessageBox.Show(Connection.GetControlText("FrmMain", "Account_1_1_ToXML", Connection.CurrentLang) & SaveXML.FileName,
                                    "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If

            Case ExportType.CSV
                Dim FileName As String = xmlDoc.ChildNodes(0).Attributes("Name").Value & ".csv"
                Dim ds2 As New DataSet
                Dim dt2 As New DataTable("dt")

                Dim Save As New SaveFileDialog

                Save.InitialDirectory = "\My documents"
                Save.FileName = FileName.Replace("/", "_")
                Save.Filter = "CSV files (*.csv)|*.csv"

                If Save.ShowDialog = DialogResult.OK Then
                    Dim dc As DataColumn
                    Dim newRow As DataRow

                    ' Four description columns hold the name at each depth, and one Balance column
                    ' is shared by all rows.
                    dc = New DataColumn("Description1", System.Type.GetType("System.String"))
                    dt2.Columns.Add(dc)
                    dc = New DataColumn("Description2", System.Type.GetType("System.String"))
                    dt2.Columns.Add(dc)
                    dc = New DataColumn("Description3", System.Type.GetType("System.String"))
                    dt2.Columns.Add(dc)
                    dc = New DataColumn("Description4", System.Type.GetType("System.String"))
                    dt2.Columns.Add(dc)
                    dc = New DataColumn("Balance", System.Type.GetType("System.String"))
                    dt2.Columns.Add(dc)

                    ' The first row carries only the report title.
                    newRow = dt2.NewRow
                    newRow("Description1") = xmlDoc.ChildNodes(0).Attributes("Name").Value
                    dt2.Rows.Add(newRow)

                    For Each xnode As XmlNode In xmlDoc.ChildNodes(0).ChildNodes
                        ' A group node without attributes would get no row of its own, yet its
                        ' children are still listed below.
                        If xnode.Attributes.Count <> 0 Then
                            newRow = dt2.NewRow
                            newRow("Description2") = xnode.Attributes("Name").Value
                            newRow("Balance") = xnode.Attributes("Balance").Value
                            dt2.Rows.Add(newRow)
                        End If

                        ' Items go to Description3 and sub-items to Description4, so the filled
                        ' column shows a row's depth in the report.
                        For Each xnode2 As XmlNode In xnode.ChildNodes
                            newRow = dt2.NewRow
                            newRow("Description3") = xnode2.Attributes("Name").Value
                            newRow("Balance") = xnode2.Attributes("Balance").Value
                            dt2.Rows.Add(newRow)
                            For Each xnode3 As XmlNode In xnode2.ChildNodes
                                newRow = dt2.NewRow
                                newRow("Description4") = xnode3.Attributes("Name").Value
                                newRow("Balance") = xnode3.Attributes("Balance").Value
                                dt2.Rows.Add(newRow)
                            Next
                        Next

                    Next

                    ds2.Tables.Add(dt2)
                    ' The adapter bound to the chosen file writes table dt of ds2 as CSV.
                    Dim _da = New CSVDataAdapter(Save.FileName)
                    _da.Update(ds2, "dt")

                    MessageBox.Show(Connection.GetControlText("FrmMain", "Account_1_1_ToCSV", Connection.CurrentLang) & Save.FileName,
                                    "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If

            Case ExportType.HTML
                Dim Save As New SaveFileDialog

                Dim FileName As String = xmlDoc.ChildNodes(0).Attributes("Name").Value & ".htm"

                Save.InitialDirectory = "\My documents"
                Save.FileName = FileName.Replace("/", "_")
                Save.Filter = "HTML files (*.htm)|*.htm"

                If Save.ShowDialog = DialogResult.OK Then
                    ' Passing False overwrites any existing file with the same name.
                    Dim fout As New System.IO.StreamWriter(Save.FileName, False, System.Text.Encoding.Unicode)
                    fout.WriteLine("<HTML>")
                    fout.WriteLine("<BODY>")
                    ' Every row has four cells, and each level starts one cell further right:
                    ' groups in the first, items in the second, sub-items in the third, each
                    ' followed by its balance.
                    fout.WriteLine("<TABLE><TR bgcolor='red'><TD><strong><font color='white'>" & Net.WebUtility.HtmlEncode(xmlDoc.ChildNodes(0).Attributes("Name").Value) & "</font></strong></TD><TD></TD><TD></TD><TD></TD></TR>")

                    For Each xnode As XmlNode In xmlDoc.ChildNodes(0).ChildNodes
                        If xnode.Attributes.Count <> 0 Then
                            ' Group rows get a green background, set apart from the red title row
                            ' and the plain item rows.
                            fout.WriteLine("<TR bgcolor='green'>")
                            fout.WriteLine("<TD><font color='white'>" & Net.WebUtility.HtmlEncode(xnode.Attributes("Name").Value) & "</font></TD><TD><font color='white'>" & xnode.Attributes("Balance").Value & "</font></TD><TD></TD><TD></TD>")
                            fout.WriteLine("</TR>")
                        End If

                        For Each xnode2 As XmlNode In xnode.ChildNodes
                            fout.WriteLine("<TR>")
                            fout.WriteLine("<TD></TD><TD>" & Net.WebUtility.HtmlEncode(xnode2.Attributes("Name").Value) & "</TD><TD>" & xnode2.Attributes("Balance").Value & "</TD><TD></TD>")
                            fout.WriteLine("</TR>")

                            For Each xnode3 As XmlNode In xnode2.ChildNodes
                                fout.WriteLine("<TR>")
                                fout.WriteLine("<TD></TD><TD></TD><TD>" & Net.WebUtility.HtmlEncode(xnode3.Attributes("Name").Value) & "</TD><TD>" & xnode3.Attributes("Balance").Value & "</TD>")
                                fout.WriteLine("</TR>")
                            Next

                        Next

                    Next

                    fout.WriteLine("</TABLE></BODY></HTML>")
                    fout.Close()

                    MessageBox.Show(Connection.GetControlText("FrmMain", "Account_1_1_ToHTM", Connection.CurrentLang) & Save.FileName,
                                    "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If
        End Select
    End Sub

#End Region

End Class
