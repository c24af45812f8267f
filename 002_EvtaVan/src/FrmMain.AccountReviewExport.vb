' Exports the account balance tree held in xmlDoc and builds the controls of the account balances
' view on pWork. Create_Account_Balances lays out two date pickers seeded from StartDate and
' EndDate, a refresh button, a report-options button and the RpAcc11 tree view. It must run before
' BtnABRefresh_Click, which reads those pickers, copies their dates back into StartDate and
' EndDate, and calls Account_Balances_Load. Account_1_1_Export walks the root element of xmlDoc
' and at most three levels below it to write an XML, CSV or HTML file.
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Vars/Instances"

#End Region

#Region "Events"

    ''' <summary>
    ''' Only the three listed formats are handled; any other value falls through the Select and does
    ''' nothing. Each branch builds its default file name from the root's Description attribute plus
    ''' the extension, with "/" replaced by "_", so "Balances 01/02" becomes "Balances 01_02.xml".
    ''' </summary>
    Private Sub Account_1_1_Export(ByVal export As ExportType)

        '  Exports the account balance tree held in xmlDoc to an XML, CSV or HTML file.

        Select Case export

            Case ExportType.XML 'xml

                Dim dlg1 As New SaveFileDialog

                Dim xmlFile As String
                xmlFile = xmlDoc.ChildNodes(0).Attributes("Description").Value & ".xml"
                dlg1.InitialDirectory = "\My documents"
                dlg1.FileName = xmlFile.Replace("/", "_")
                dlg1.Filter = "XML files (*.xml)|*.xml"

                If dlg1.ShowDialog = DialogResult.OK Then
                    ' The file is written as UTF-16 with indentation, and WriteContentTo writes
                    ' the document's children, so the whole tree ends up in the file.
                    Dim writer As New Xml.XmlTextWriter(dlg1.FileName, System.Text.Encoding.Unicode)
                    writer.Formatting = Xml.Formatting.Indented
                    'write each node to XmlTextWriter object
                    xmlDoc.WriteContentTo(writer)
                    writer.Close()

                    ' The confirmation is the localized message text followed directly by the
                    ' saved path.
                    MessageBox.Show(GetControlText("FrmMain", "Account_1_1_ToXML", CurrentLang) + dlg1.FileName, "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            ' The tree is flattened into a table where depth shows as the column holding the name,
            ' with each balance in the last column.
            Case ExportType.CSV 'csv
                Dim csvTitle As String
                csvTitle = xmlDoc.ChildNodes(0).Attributes("Description").Value & ".csv"

                Dim csvDs As New DataSet
                Dim csvDt As New DataTable("dt")
                Dim csvDc As DataColumn
                Dim csvDr As DataRow
                Dim dlg1 As New SaveFileDialog
                dlg1.InitialDirectory = "\My documents"
                dlg1.FileName = csvTitle.Replace("/", "_")
                dlg1.Filter = "CSV files (*.csv)|*.csv"

                If dlg1.ShowDialog = DialogResult.OK Then
                    csvDc = New DataColumn("Description1", System.Type.GetType("System.String"))
                    csvDt.Columns.Add(csvDc)
                    csvDc = New DataColumn("Description2", System.Type.GetType("System.String"))
                    csvDt.Columns.Add(csvDc)
                    csvDc = New DataColumn("Description3", System.Type.GetType("System.String"))
                    csvDt.Columns.Add(csvDc)
                    csvDc = New DataColumn("Description4", System.Type.GetType("System.String"))
                    csvDt.Columns.Add(csvDc)
                    csvDc = New DataColumn("Balance", System.Type.GetType("System.String"))
                    csvDt.Columns.Add(csvDc)

                    ' The first row carries only the root description, as a title line.
                    csvDr = csvDt.NewRow
                    csvDr("Description1") = xmlDoc.ChildNodes(0).Attributes("Description").Value
                    csvDt.Rows.Add(csvDr)

                    For Each xmlNode1 As Xml.XmlNode In xmlDoc.ChildNodes(0).ChildNodes
                        ' A top-level node with no attributes gets no row of its own, but its
                        ' children are still walked below.
                        If xmlNode1.Attributes.Count <> 0 Then
                            csvDr = csvDt.NewRow
                            csvDr("Description2") = xmlNode1.Attributes("Name").Value
                            csvDr("Balance") = xmlNode1.Attributes("Balance").Value
                            csvDt.Rows.Add(csvDr)
                        End If

                        ' Second and third level nodes must carry Name and Balance attributes,
                        ' because a missing attribute comes back as Nothing and reading its Value
                        ' throws. For root "Bank", child Cash=100 and grandchild Wallet=40, the
                        ' rows are [Bank,,,,], [,Cash,,,100] and [,,Wallet,,40].
                        For Each xmlNode2 As Xml.XmlNode In xmlNode1.ChildNodes
                            csvDr = csvDt.NewRow
                            csvDr("Description3") = xmlNode2.Attributes("Name").Value
                            csvDr("Balance") = xmlNode2.Attributes("Balance").Value
                            csvDt.Rows.Add(csvDr)

                            For Each xmlNode3 As Xml.XmlNode In xmlNode2.ChildNodes
                                csvDr = csvDt.NewRow
                                csvDr("Description4") = xmlNode3.Attributes("Name").Value
                                csvDr("Balance") = xmlNode3.Attributes("Balance").Value
                                csvDt.Rows.Add(csvDr)
                            Next xmlNode3
                        Next xmlNode2
                    Next xmlNode1

                    ' The table is named "dt" when created, and that is the name passed to Update,
                    ' so the adapter finds it in the DataSet.
                    csvDs.Tables.Add(csvDt)
                    Dim csvDa As New OpenNETCF.Data.CSV.CSVDataAdapter(dlg1.FileName)
                    csvDa.Update(csvDs, "dt")

                    MessageBox.Show(GetControlText("FrmMain", "Account_1_1_ToCSV", CurrentLang) + dlg1.FileName, "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            ' The HTML output mirrors the CSV layout in a four-column table. The name moves one
            ' cell right per level, and the balance sits in the cell after the name.
            Case ExportType.HTML 'HTML

                Dim dlg1 As New SaveFileDialog
                Dim HtmlFile As String
                HtmlFile = xmlDoc.ChildNodes(0).Attributes("Description").Value & ".htm"
                dlg1.InitialDirectory = "\My documents"
                dlg1.FileName = HtmlFile.Replace("/", "_")
                dlg1.Filter = "XML files (*.htm)|*.htm"

                If dlg1.ShowDialog = DialogResult.OK Then
                    ' The False argument overwrites any existing file instead of appending to it.
                    Dim writer As New System.IO.StreamWriter(dlg1.FileName, False, System.Text.Encoding.Unicode)
                    writer.WriteLine("<HTML>")
                    writer.WriteLine("<BODY>")
                    ' Names and the root description go through HtmlEncode so characters such as &
                    ' and < show as text; balances are written as they are.
                    writer.WriteLine("<TABLE><TR bgcolor='red'><TD><strong><font color='white'>" & Net.WebUtility.HtmlEncode(xmlDoc.ChildNodes(0).Attributes("Description").Value) & "</font></strong></TD><TD></TD><TD></TD><TD></TD></TR>")

                    For Each xmlNode1 As Xml.XmlNode In xmlDoc.ChildNodes(0).ChildNodes
                        If xmlNode1.Attributes.Count <> 0 Then
                            writer.WriteLine("<TR bgcolor='green'>")
                            writer.WriteLine("<TD><font color='white'>" & Net.WebUtility.HtmlEncode(xmlNode1.Attributes("Name").Value) & "</font></TD><TD><font color='white'>" & xmlNode1.Attributes("Balance").Value & "</font></TD><TD></TD><TD></TD>")
                            writer.WriteLine("</TR>")
                        End If

                        For Each xmlNode2 As Xml.XmlNode In xmlNode1.ChildNodes
                            writer.WriteLine("<TR>")
                            writer.WriteLine("<TD></TD><TD>" & Net.WebUtility.HtmlEncode(xmlNode2.Attributes("Name").Value) & "</TD><TD>" & xmlNode2.Attributes("Balance").Value & "</TD><TD></TD>")
                            writer.WriteLine("</TR>")

                            For Each xmlNode3 As Xml.XmlNode In xmlNode2.ChildNodes
                                writer.WriteLine("<TR>")
                                writer.WriteLine("<TD></TD><TD></TD><TD>" & Net.WebUtility.HtmlEncode(xmlNode3.Attributes("Name").Value) & "</TD><TD>" & xmlNode3.Attributes("Balance").Value & "</TD>")
                                writer.WriteLine("</TR>")
                            Next xmlNode3
                        Next xmlNode2
                    Next xmlNode1
                    ' These tags close the table, body and page opened before the loop.
                    writer.WriteLine("</TABLE></BODY></HTML>")
                    writer.Close()

                    MessageBox.Show(GetControlText("FrmMain", "Account_1_1_ToHTM", CurrentLang) + dlg1.FileName, "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
        End Select

    End Sub


    ''' <summary>
    ''' The layout fills a 240-pixel-wide panel: one 20-pixel row holds the date labels, pickers and
    ''' buttons, and the tree view fills the space below it.
    ''' </summary>
    Private Sub Create_Account_Balances()

        pWork.BackColor = Color.Silver
        pWork.BackColor = Color.Silver

        StDteLab = New Label
        StDteLab.Bounds = New Rectangle(0, 5, 30, 15)
        StDteLab.Text = GetControlText("FrmMain", "StDteLab", CurrentLang)
        StDteLab.Font = New Font("Microsoft Sans Serif", 7.25!, FontStyle.Bold)
        StDteLab.Parent = pWork

        ' lblStDate is only a placeholder. Its bounds give the picker its position and size, and
        ' then it is taken off the panel.
        lblStDate = New Label()
        lblStDate.Text = "lblStDate"
        lblStDate.Bounds = New Rectangle(30, 0, 80, 20)
        lblStDate.Parent = pWork

        pickStAR = New DalneRio.DateTimePickerControl.DateTimePicker
        pickStAR.Location = lblStDate.Location
        pickStAR.Size = lblStDate.Size
        pickStAR.Value = StartDate
        pickStAR.ForeColor = System.Drawing.Color.DarkGreen
        pickStAR.Format = DalneRio.DateTimePickerControl.DateTimePickerFormat.ddMMyyyy

        ' The picker must be added before the label is removed, since removing the label clears
        ' its Parent, and lblStDate.Parent would then be Nothing.
        lblStDate.Parent.Controls.Add(pickStAR)
        lblStDate.Parent.Controls.Remove(lblStDate)

        EndDteLab = New Label
        EndDteLab.Bounds = New Rectangle(110, 5, 20, 15)
        EndDteLab.Font = New Font("Microsoft Sans Serif", 7.25!, FontStyle.Bold)
        EndDteLab.Text = GetControlText("FrmMain", "EndDteLab", CurrentLang)
        EndDteLab.Parent = pWork

        lblEndDate = New Label()
        lblEndDate.Text = "lblEndDate"
        lblEndDate.Bounds = New Rectangle(130, 0, 78, 20)
        lblEndDate.Parent = pWork

        ' The end-date picker is built the same way from lblEndDate's bounds and starts at the
        ' current EndDate.
        pickEnAR = New DalneRio.DateTimePickerControl.DateTimePicker
        pickEnAR.Location = lblEndDate.Location
        pickEnAR.Size = lblEndDate.Size
        pickEnAR.Value = EndDate
        pickEnAR.ForeColor = System.Drawing.Color.DarkGreen
        pickEnAR.Format = DalneRio.DateTimePickerControl.DateTimePickerFormat.ddMMyyyy

        lblEndDate.Parent.Controls.Add(pickEnAR)
        lblEndDate.Parent.Controls.Remove(lblEndDate)

        ' The two 16-pixel buttons sit at x 208 and 224, ending the row at 240. Their normal and
        ' pressed images come from resources embedded in asm.
        BtnABRefresh = New AdvancedButton()
        BtnABRefresh.Bounds = New Rectangle(208, 0, 16, 20)
        BtnABRefresh.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.Refresh.gif"))
        BtnABRefresh.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.RefreshOn.gif"))
        BtnABRefresh.Parent = pWork

        BtnRepOpt = New AdvancedButton()
        BtnRepOpt.Bounds = New Rectangle(224, 0, 16, 20)
        BtnRepOpt.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.Repopt.gif"))
        BtnRepOpt.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.RepoptOn.gif"))
        BtnRepOpt.Parent = pWork
        ' The tree view starts at y 20, directly below the control row, and spans the full panel
        ' width.
        RpAcc11 = New TreeView
        RpAcc11.Bounds = New Rectangle(0, 20, 240, 193)
        RpAcc11.BackColor = Color.SlateBlue
        RpAcc11.Parent = pWork
    End Sub


    ''' <summary>
    ''' The pickers are read here, so Create_Account_Balances must already have run. Copying their
    ''' values into StartDate and EndDate before calling Account_Balances_Load lets the reload use
    ''' the newly chosen period. The wait cursor is shown only for the length of the reload.
    ''' </summary>
    Private Sub BtnABRefresh_Click() Handles BtnABRefresh.Click
        Cursor.Current = Cursors.WaitCursor
        StartDate = pickStAR.Value
        EndDate = pickEnAR.Value
        Call Account_Balances_Load()
        Cursor.Current = Cursors.Default
    End Sub

#End Region


End Class
