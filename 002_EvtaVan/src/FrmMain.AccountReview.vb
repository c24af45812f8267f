' Builds and fills an account review page: two date pickers, a refresh button and a tree view in
' pWork, plus a loader that summarizes one account's register between StartDate and EndDate.
' Create_Account_1_1 must run before the other two methods, since they read pickStAR, pickEnAR and
' RpAcc11, which only it creates. A refresh copies the picked dates into StartDate and EndDate and
' reloads AccountSelected. The loader copies register rows into two scratch tables and lets
' computed columns on TblTransactionTypes total them through data relations. It walks budgets and
' their transaction types into tree nodes, mirrors the same figures into a new xmlDoc report, and
' ends by storing the closing balance in AccountBalance and showing it in BalLab.
Imports System.Xml

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Lays the page out left to right: start label, start picker, end label, end picker, then two
    ''' 16-pixel icon buttons ending at x=240. The tree fills the area below them from y=20.
    ''' </summary>
    Private Sub Create_Account_1_1()
        pWork.BackColor = Color.Silver

        StDteLab = New Label
        StDteLab.Bounds = New Rectangle(0, 5, 30, 15)
        StDteLab.Text = Connection.GetControlText("FrmMain", "StDteLab", Connection.CurrentLang)
        StDteLab.Font = New Font("Microsoft Sans Serif", 7.25, FontStyle.Bold)
        StDteLab.Parent = pWork

        lblStDate = New Label

        lblStDate.Text = "lblStDate"
        lblStDate.Bounds = New Rectangle(30, 0, 80, 20)
        lblStDate.Parent = pWork

        ' The placeholder label only supplies a position and size. The picker copies them and is
        ' added to the same parent, then the label is removed, so the picker takes its place.
        pickStAR = New DalneRio.DateTimePickerControl.DateTimePicker
        pickStAR.Location = lblStDate.Location
        pickStAR.Size = lblStDate.Size

        pickStAR.Value = StartDate
        pickStAR.ForeColor = Color.DarkGreen
        pickStAR.Format = DalneRio.DateTimePickerControl.DateTimePickerFormat.Short

        lblStDate.Parent.Controls.Add(Me.pickStAR)
        lblStDate.Parent.Controls.Remove(lblStDate)

        EndDteLab = New Label
        EndDteLab.Bounds = New Rectangle(110, 5, 20, 15)
        EndDteLab.Font = New Font("Microsoft Sans Serif", 7.25, FontStyle.Bold)
        EndDteLab.Text = Connection.GetControlText("FrmMain", "EndDteLab", Connection.CurrentLang)
        EndDteLab.Parent = pWork

        lblEndDate = New Label
        lblEndDate.Text = "lblEndDate"
        lblEndDate.Bounds = New Rectangle(130, 0, 78, 20)
        lblEndDate.Parent = pWork

        pickEnAR = New DalneRio.DateTimePickerControl.DateTimePicker
        pickEnAR.Location = lblEndDate.Location
        pickEnAR.Size = lblEndDate.Size

        pickEnAR.Value = EndDate
        pickEnAR.ForeColor = Color.DarkGreen
        pickEnAR.Format = DalneRio.DateTimePickerControl.DateTimePickerFormat.Short

        lblEndDate.Parent.Controls.Add(Me.pickEnAR)
        lblEndDate.Parent.Controls.Remove(lblEndDate)

        BtnAccRefresh = New AdvancedButton
        BtnAccRefresh.Bounds = New Rectangle(208, 0, 16, 20)
        ' Both icons are read from resources embedded in the assembly held in asm. A wrong
        ' resource name gives a Nothing stream, which the Bitmap constructor rejects with an
        ' exception.
        BtnAccRefresh.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.Refresh.gif"))
        BtnAccRefresh.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.RefreshOn.gif"))

        BtnAccRefresh.Parent = pWork

        BtnRepOpt = New AdvancedButton
        BtnRepOpt.Bounds = New Rectangle(224, 0, 16, 20)
        BtnRepOpt.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.Repopt.gif"))
        BtnRepOpt.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.RepoptOn.gif"))

        BtnRepOpt.Parent = pWork

        RpAcc11 = New System.Windows.Forms.TreeView
        RpAcc11.Bounds = New Rectangle(0, 20, 240, 193)
        RpAcc11.BackColor = Color.SlateBlue
        ' Shares IML, which Account_1_1_Load clears and refills on every load so that image
        ' positions follow budget order.
        RpAcc11.ImageList = IML
        RpAcc11.Parent = Me.pWork


    End Sub
    Private Sub BtnAccRefresh_Click() Handles BtnAccRefresh.Click
        Cursor.Current = Cursors.WaitCursor

        ' Account_1_1_Load reads these shared fields rather than the pickers, so the dates must be
        ' copied before the reload.
        StartDate = Me.pickStAR.Value
        EndDate = Me.pickEnAR.Value

        Me.Account_1_1_Load(Me.AccountSelected)

        Cursor.Current = Cursors.Default

    End Sub
    ''' <summary>
    ''' Rebuilds the tree and the xmlDoc report for one account. A budget's period total is the sum
    ''' of its transaction types' TrSum, and its opening is the sum of their TrOpSum. Tot, TotOp,
    ''' Income, Expense, TotalIncome and Index are locals, so they start at zero on each call.
    ''' </summary>
    Private Sub Account_1_1_Load(ByVal Account As Integer)

        Dim Tot As Decimal
        Dim Opening As Decimal

        Dim Income As Decimal
        Dim Expense As Decimal
        Dim TotalIncome As Decimal
        Dim TotalExpense As Decimal
        Dim TotOp As Decimal
        Dim BudOpening As Decimal
        Dim Category As TreeNode
        Dim XCat As Xml.XmlNode
        Dim XReport As Xml.XmlNode
        Dim XAccount As Xml.XmlNode
        Dim Index As Integer

        ' Stored first so that a later refresh reloads the same account. A value of 0 means no
        ' account is chosen, and the load stops after the warning.
        AccountSelected = Account

        If AccountSelected = 0 Then
            MessageBox.Show(Connection.GetControlText("FrmMain", "MsgSelAcc", Connection.CurrentLang), "Money Expert", MessageBoxButtons.OK, _
            MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        Dim mn As System.Windows.Forms.MenuItem
        ' JF_Accounts_Load runs only when MnAccounts is currently one of MyMenu's top-level items.
        For Each mn In MyMenu.MenuItems
            If mn Is MnAccounts Then
                JF_Accounts_Load()
                Exit For
            End If
        Next
        ' A fresh document on each load, so the report never keeps nodes from an earlier account
        ' or date range.
        xmlDoc = New XmlDocument 'initialize it

        RpAcc11.ShowPlusMinus = True
        RpAcc11.Nodes.Clear()

        Dim CatNode As TreeNode

        Dim XLoopTrans As Xml.XmlNode
        Dim XLoopCat As Xml.XmlNode
        Dim XLoopAcc As Xml.XmlNode
        Dim XLoopRep As Xml.XmlNode
        Dim XLoopAccDet As Xml.XmlNode
        Dim XEleDet As Xml.XmlNode

        Dim BudCol As DataColumn
        Dim ArrayRow() As DataRow

        Try

            Dim TextToShow As Object


            TextToShow = Connection.GetControlText("FrmMain", "AccRevAccNme", Connection.CurrentLang)
            ' Angle brackets are stripped from the menu caption here and in the Account element's
            ' Name. The totals are appended to this text after the budget loop.
            Category = New TreeNode(TextToShow & Replace(Replace(Trim(MnAccounts.Text), "<", ""), ">", "") & ": ")
            ' XCat is never added to the document. It is a template whose clones give each budget
            ' element empty Name and Balance attributes.
            XCat = xmlDoc.CreateNode(Xml.XmlNodeType.Element, "Category", "")
            XCat.Attributes.Append(xmlDoc.CreateAttribute("Name"))
            XCat.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

            XReport = xmlDoc.CreateNode(Xml.XmlNodeType.Element, "Report", "")
            XReport.Attributes.Append(xmlDoc.CreateAttribute("Description"))
            XReport.Attributes("Description").Value = Connection.GetControlText("FrmMain", "Manage(12).FormLabelText", Connection.CurrentLang) + " " + Connection.GetControlText("FrmMain", "StDteLab", Connection.CurrentLang) + " " _
            + StartDate.ToShortDateString + " " + Connection.GetControlText("FrmMain", "EndDteLab", Connection.CurrentLang) + " " + EndDate.ToShortDateString

            XAccount = xmlDoc.CreateNode(Xml.XmlNodeType.Element, "Account", "")
            XAccount.Attributes.Append(xmlDoc.CreateAttribute("Name"))
            XAccount.Attributes.Append(xmlDoc.CreateAttribute("Balance"))
            XAccount.Attributes("Name").Value = Replace(Replace(Trim(MnAccounts.Text), "<", ""), ">", "")
            XReport.AppendChild(XAccount)
            xmlDoc.AppendChild(XReport)

            ' If several rows share the AccID, the loop keeps the last OpBal. With no matching
            ' row, Opening stays 0.
            ArrayRow = Ds.Tables("TblAccounts").Select("AccID = " + CStr(Account))
            Dim oRowA As System.Data.DataRow
            For Each oRowA In ArrayRow
                Opening = CDec(oRowA("OpBal"))
            Next

            ' When HideTotalSdo is True, every opening-balance line and every bracketed cumulative
            ' figure is left out, and only period totals remain.
            If HideTotalSdo = False Then
                Category.Nodes.Add(New TreeNode(Connection.GetControlText("FrmMain", "AccRevOpBal", Connection.CurrentLang) & Opening))

                XLoopCat = xmlDoc.CreateNode(Xml.XmlNodeType.Element, "Opening", "")
                XLoopCat.Attributes.Append(xmlDoc.CreateAttribute("Name"))
                XLoopCat.Attributes.Append(xmlDoc.CreateAttribute("Balance"))
                XLoopCat.Attributes("Name").Value = (Connection.GetControlText("FrmMain", "AccRevOpBal", Connection.CurrentLang))
                XLoopCat.Attributes("Balance").Value = Opening
                XAccount.AppendChild(XLoopCat)

            End If

            ' Format drops the time of day, so both bounds are whole dates and the range includes
            ' both ends. DataTable.Select reads a #...# literal month first whatever the device
            ' culture, hence the fixed MM/dd/yy pattern, written with the invariant culture so that
            ' the device's date separator and calendar don't change it.
            ArrayRow = Ds.Tables("TblRegister").Select("AccountID = " + CStr(Account) + " AND Dte >= #" + StartDate.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) + "# AND Dte <= #" + EndDate.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) + "#")

            Dim oRow As System.Data.DataRow
            For Each oRow In ArrayRow
                ' ImportRow appends copies, so these scratch tables must start empty; they are
                ' cleared at the end of every load, including after an error.
                Ds.Tables("TmpRegister").ImportRow(oRow)
            Next

            ' Rows before StartDate form the opening part. Together with the range above, each row
            ' dated up to EndDate lands in exactly one of the two scratch tables.
            ArrayRow = Ds.Tables("TblRegister").Select("AccountID = " + CStr(Account) + " AND Dte < #" + StartDate.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) + "#")

            For Each oRow In ArrayRow
                Ds.Tables("TmpOpRegister").ImportRow(oRow)
            Next

            ReDim ArrayRow(0)
            BudCol = Ds.Tables("TblTransactionTypes").Columns("TrSum")
            ' The computed columns sum FldSum over child rows of the TransReg and TransOpReg
            ' relations. A transaction type with no child rows gets no number, which is why the
            ' budget loop tests for DBNull before adding.
            BudCol.Expression = "Sum(Child(TransReg).FldSum)"
            BudCol = Ds.Tables("TblTransactionTypes").Columns("TrOpSum")
            BudCol.Expression = "Sum(Child(TransOpReg).FldSum)"

            ' Each budget adds one image, in budget order, so the image at position Index belongs
            ' to the budget being built.
            Me.IML.Images.Clear()

            Dim oRoCat As DataRow

            For Each oRoCat In Ds.Tables("TblBudgets").Rows
                Dim iBudTr As Integer = 0
                Dim iBudOp As Integer = 0
                BudOpening = 0
                TotalExpense = 0
                Dim NewBitmap As Image
                NewBitmap = DG_Icons(CInt(oRoCat("IconId")))
                Me.IML.Images.Add(NewBitmap)

                CatNode = New TreeNode(oRoCat("BudDescr") & ": ")

                XLoopCat = XCat.Clone
                XLoopCat.Attributes("Name").Value = oRoCat("BudDescr")
                XLoopTrans = xmlDoc.CreateNode(Xml.XmlNodeType.Element, "Transaction", "")
                XLoopTrans.Attributes.Append(xmlDoc.CreateAttribute("Name"))
                XLoopTrans.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

                CatNode.ImageIndex = Index
                CatNode.SelectedImageIndex = Index

                ' Example: two types with TrSum 100 and -40, where one also has TrOpSum 25, give
                ' TotalExpense 60, BudOpening 25, Income +100 and Expense -40.
                For Each oRowB As DataRow In oRoCat.GetChildRows("BudTrans")

                    If IsDBNull(oRowB("TrOpSum")) = False Then
                        iBudOp += 1

                        BudOpening += oRowB("TrOpSum")
                        TotOp += oRowB("TrOpSum")
                    End If
                    If IsDBNull(oRowB("TrSum")) = False Then
                        iBudTr += 1
                        TotalExpense += oRowB("TrSum")
                        ' A zero sum goes to Expense, which leaves both totals unchanged.
                        If oRowB("TrSum") > 0 Then
                            Income += oRowB("TrSum")
                        Else
                            Expense += oRowB("TrSum")
                        End If
                        Dim CatNd2 As New TreeNode(oRowB("TransDescr") & ": " & oRowB("TrSum"))
                        CatNd2.ImageIndex = Index
                        CatNd2.SelectedImageIndex = Index
                        CatNode.Nodes.Add(CatNd2)

                        XLoopAcc = XLoopTrans.Clone
                        XLoopAcc.Attributes("Name").Value = oRowB("TransDescr")
                        XLoopAcc.Attributes("Balance").Value = oRowB("TrSum")

                        XLoopCat.AppendChild(XLoopAcc)
                    End If
                Next

                ' update totals for the report

                If iBudOp + iBudTr = 0 Then
                    ' A budget with no sums in either table gets no tree node or XML element. The
                    ' jump still reaches the Index increment, because its image was already added
                    ' and later positions must stay aligned.
                    GoTo NextBudget
                End If

                ' TotalExpense is the budget's net period total, and TotalIncome adds these totals
                ' over all budgets. Tot also adds each budget's opening, so Tot plus Opening is
                ' the balance through EndDate.
                TotalIncome += TotalExpense
                Tot += (TotalExpense + BudOpening)
                If HideTotalSdo = False Then
                    Dim CatNd2 As New TreeNode(Connection.GetControlText("FrmMain", "AccRevOpBal", Connection.CurrentLang) & BudOpening)
                    XLoopAcc = xmlDoc.CreateNode(Xml.XmlNodeType.Element, "Opening", "")
                    XLoopAcc.Attributes.Append(xmlDoc.CreateAttribute("Name"))
                    XLoopAcc.Attributes.Append(xmlDoc.CreateAttribute("Balance"))
                    XLoopAcc.Attributes("Name").Value = (Connection.GetControlText("FrmMain", "AccRevOpBal", Connection.CurrentLang))
                    XLoopAcc.Attributes("Balance").Value = BudOpening
                    CatNd2.ImageIndex = Index
                    CatNd2.SelectedImageIndex = Index
                    ' The opening line goes to position 0 in the tree and is prepended in the XML,
                    ' so it comes before the transaction lines added in the loop.
                    CatNode.Nodes.Insert(0, CatNd2)
                    ' With the example numbers, the text becomes the description, ": 60 (85", and
                    ' then the AccRevTotal1 text.
                    CatNode.Text = CatNode.Text & TotalExpense & " (" & (TotalExpense + BudOpening) & Connection.GetControlText("FrmMain", "AccRevTotal1", Connection.CurrentLang)
                    XLoopCat.Attributes("Balance").Value = (TotalExpense) & " (" & (TotalExpense + BudOpening) & Connection.GetControlText("FrmMain", "AccRevTotal1", Connection.CurrentLang)
                    XLoopCat.PrependChild(XLoopAcc)
                Else
                    CatNode.Text = CatNode.Text & TotalExpense
                    XLoopCat.Attributes("Balance").Value = TotalExpense
                End If

                Category.Nodes.Add(CatNode)

                XAccount.AppendChild(XLoopCat)
NextBudget:
                Index = Index + 1

            Next
            ' This image lands right after the budget images, at position Index, and becomes the
            ' tree's default image. Nodes that set no index of their own, such as the root and the
            ' details nodes, use it.
            Me.IML.Images.Add(New Bitmap(asm.GetManifestResourceStream("EvtaVan.AccRep.gif")))
            RpAcc11.ImageIndex = Index
            RpAcc11.SelectedImageIndex = Index

            If HideTotalSdo = False Then
                ' Example: with Opening 1000 and only the budget above, the root shows 60 and then
                ' (1085.
                Category.Text = Category.Text & TotalIncome & " (" & (Tot + Opening) & Connection.GetControlText("FrmMain", "AccRevTotal1", Connection.CurrentLang)
                XAccount.Attributes("Balance").Value = TotalIncome & " (" & (Tot + Opening) & Connection.GetControlText("FrmMain", "AccRevTotal1", Connection.CurrentLang)

            Else
                Category.Text = Category.Text & TotalIncome
                XAccount.Attributes("Balance").Value = TotalIncome
            End If

            ' Emptied so the next load imports into empty tables; otherwise the computed sums
            ' would count rows twice.
            Ds.Tables("TmpRegister").Clear()
            Ds.Tables("TmpOpRegister").Clear()


        Catch ex As Exception
            ' After an error, the root node is still added below, with whatever text and children
            ' it had gained so far.
            MessageBox.Show(ex.Message)
            Ds.Tables("TmpRegister").Clear()
            Ds.Tables("TmpOpRegister").Clear()
        End Try
        RpAcc11.Nodes.Add(Category)
        Category.Expand()

        'details
        CatNode = New TreeNode(Connection.GetControlText("FrmMain", "AccRevDetails", Connection.CurrentLang))
        ' The Details element keeps an empty Balance. Its four children are clones of the
        ' untouched template XLoopAccDet.
        XLoopRep = xmlDoc.CreateNode(Xml.XmlNodeType.Element, "Details", "")
        XLoopRep.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        XLoopRep.Attributes.Append(xmlDoc.CreateAttribute("Balance"))
        XLoopRep.Attributes("Name").Value = (Connection.GetControlText("FrmMain", "AccRevDetails", Connection.CurrentLang))
        XLoopRep.Attributes("Balance").Value = ""
        XReport.AppendChild(XLoopRep)

        XLoopAccDet = xmlDoc.CreateNode(Xml.XmlNodeType.Element, "Details", "")
        XLoopAccDet.Attributes.Append(xmlDoc.CreateAttribute("Name"))
        XLoopAccDet.Attributes.Append(xmlDoc.CreateAttribute("Balance"))

        XEleDet = XLoopAccDet.Clone
        XEleDet.Attributes("Name").Value = Connection.GetControlText("FrmMain", "AccRevOpBal", Connection.CurrentLang)
        ' The balance at StartDate: the account's stored opening plus every budget's pre-range
        ' sum.
        XEleDet.Attributes("Balance").Value = (Opening + TotOp)
        XLoopRep.AppendChild(XEleDet)

        XEleDet = XLoopAccDet.Clone
        XEleDet.Attributes("Name").Value = Connection.GetControlText("FrmMain", "AccRevPerBal", Connection.CurrentLang)

        ' Expense plus Income equals TotalIncome, because each TrSum was added to exactly one of
        ' them.
        XEleDet.Attributes("Balance").Value = (Expense + Income)
        XLoopRep.AppendChild(XEleDet)

        XEleDet = XLoopAccDet.Clone
        XEleDet.Attributes("Name").Value = Connection.GetControlText("FrmMain", "AccRevPerExp", Connection.CurrentLang)

        XEleDet.Attributes("Balance").Value = Expense
        XLoopRep.AppendChild(XEleDet)

        XEleDet = XLoopAccDet.Clone
        XEleDet.Attributes("Name").Value = Connection.GetControlText("FrmMain", "AccRevPerInc", Connection.CurrentLang)

        XEleDet.Attributes("Balance").Value = Income
        XLoopRep.AppendChild(XEleDet)


        CatNode.Nodes.Add(New TreeNode(Connection.GetControlText("FrmMain", "AccRevOpBal", Connection.CurrentLang) & (Opening + TotOp)))
        CatNode.Nodes.Add(New TreeNode(Connection.GetControlText("FrmMain", "AccRevPerBal", Connection.CurrentLang) & (Expense + Income)))
        CatNode.Nodes.Add(New TreeNode(Connection.GetControlText("FrmMain", "AccRevPerExp", Connection.CurrentLang) & (Expense)))
        CatNode.Nodes.Add(New TreeNode(Connection.GetControlText("FrmMain", "AccRevPerInc", Connection.CurrentLang) & (Income)))

        RpAcc11.Nodes.Add(CatNode)

        ' The same figure appears in parentheses on the root node when HideTotalSdo is False, as
        ' 1085 in the example.
        AccountBalance = Tot + Opening


        Me.BalLab.Text = " " + AccountBalance.ToString()

        ' Forces NavPan to repaint after the balance changes.
        Me.NavPan.Invalidate()
    End Sub
End Class
