' Loads the budgeting data from a SQL Server Compact database into the shared DataSet Ds, then
' keeps it in step with menu actions and builds the add-transaction controls. Preload either reads
' a cached schema from Ds.xml or fills the tables, adds two temporary register tables, relations
' and sum columns, and saves that schema. The Fill_ methods share CnSQL and set the
' RegisterFilled, AccountsFilled, BudgetsFilled and TransactionTypesFilled flags, which callers
' test before filling. Restoring clears every table and resets those flags, then reloads only the
' view named by FormActive.
Imports System.Data.SqlServerCe
Imports System.Xml
Imports System.IO
Imports System.Reflection

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Shows a wait cursor, writes and then re-reads the display period, stores the month caption
    ''' for the register, and reloads the journal only if it is the active view.
    ''' </summary>
    Private Sub DisplayMonth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayMonth.Click
        Cursor.Current = Cursors.WaitCursor
        WriteDisplayPeriod(3)

        DetermineDisplayPeriod()

        ' Only the journal view is reloaded here. Other views keep their current contents until
        ' they are loaded again; the register's caption is kept for its next opening.
        Manage(FormID.Register).FormLabelText = GetControlText("FrmMain", "FormLabelJFmonth", CurrentLang)
        ' FormActive is compared as an exact, case-sensitive string, so it must match the name the
        ' loaders set.
        If FormActive = "Journal_Fact" Then
            Journal_Fact_Load(AccountSelected, SortJFstr)
            FormLabel.Text = Manage(FormID.Register).FormLabelText
        End If

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Hands the database file name "mf.sdf" and MyPath to the Backup helper; nothing here touches
    ''' Ds or the filled flags, so the in-memory tables are left as they are.
    ''' </summary>
    Private Sub Backup_Data()
        Dim bkp As EvtaVan.EVRAFEN.Utilities.Backup
        bkp = New EvtaVan.EVRAFEN.Utilities.Backup()
        bkp.Backup_File("mf.sdf", MyPath)
    End Sub

    ''' <summary>
    ''' Takes the same file name and folder as Backup_Data; the tables in Ds are not reloaded here,
    ''' which is why MnRestore_Click clears them after this call.
    ''' </summary>
    Private Sub Restore_Data()
        Dim bkp As EvtaVan.EVRAFEN.Utilities.Backup
        bkp = New EvtaVan.EVRAFEN.Utilities.Backup()
        bkp.Restore_File("mf.sdf", MyPath)
    End Sub

    Private Sub MnBackup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnBackup.Click
        Call Backup_Data()
    End Sub

    ''' <summary>
    ''' Restores the file, then empties all five tables so no rows from the old data remain, because
    ''' an adapter Fill into a table that still holds rows adds to them.
    ''' </summary>
    Private Sub MnRestore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnRestore.Click
        Call Restore_Data()
        Call Register_Clear()
        Call Accounts_Clear()
        Call TransTypes_Clear()
        Call Budgets_Clear()
        Call Recurrings_Clear()

        ' With the flags false, the If Not checks below and any later check will fill each table
        ' again from the restored file.
        RegisterFilled = False
        AccountsFilled = False
        BudgetsFilled = False
        TransactionTypesFilled = False
        RecurringsFilled = False

        ' Only the active view is rebuilt; views not named here get their data when they are next
        ' opened and their flags are checked.
        Select Case FormActive

            Case "Accounts"

                Accounts_Load()

            Case "Budgets"

                Budgets_Load()

            Case "Transaction_Types"

                ' Budgets is filled before transaction types, so the parent side of the BudTrans
                ' relation is present when the child rows arrive.
                If Not BudgetsFilled Then Call Fill_Budgets()
                If Not TransactionTypesFilled Then Call Fill_TransTypes()

                TransactionsTypes_load()

            Case "Journal_Fact"

                ' These four views read from all four flagged tables, so each missing one is
                ' filled first, in the same order in every case.
                If Not RegisterFilled Then Call Fill_Register()
                If Not AccountsFilled Then Call Fill_Accounts()
                If Not BudgetsFilled Then Call Fill_Budgets()
                If Not TransactionTypesFilled Then Call Fill_TransTypes()

                Journal_Fact_Load(AccountSelected, SortJFstr)

            Case "Account_1_1"

                If Not RegisterFilled Then Call Fill_Register()
                If Not AccountsFilled Then Call Fill_Accounts()
                If Not BudgetsFilled Then Call Fill_Budgets()
                If Not TransactionTypesFilled Then Call Fill_TransTypes()

                Account_1_1_Load(AccountSelected)

            Case "RP_Budgets"

                If Not RegisterFilled Then Call Fill_Register()
                If Not AccountsFilled Then Call Fill_Accounts()
                If Not BudgetsFilled Then Call Fill_Budgets()
                If Not TransactionTypesFilled Then Call Fill_TransTypes()

                RP_Budgets_Load(ShowTransactions)

            Case "Account_Balances"

                If Not RegisterFilled Then Call Fill_Register()
                If Not AccountsFilled Then Call Fill_Accounts()
                If Not BudgetsFilled Then Call Fill_Budgets()
                If Not TransactionTypesFilled Then Call Fill_TransTypes()

                Account_Balances_Load()

        End Select

    End Sub

    ''' <summary>
    ''' Builds the iDateInserter from fixed key strings, Today and the number 10, then makes its
    ''' single Insert_iDate call.
    ''' </summary>
    Public Sub Inserting_iDate()

        Dim zap As EvtaVan.EVRAFEN.Utilities.Zapischik.iDateInserter = New EvtaVan.EVRAFEN.Utilities.Zapischik.iDateInserter("SOFTWARE\ZENNEDEX\DN", "iDte", Today, "ControlPanel\CH", "Aka", 10)
        zap.Insert_iDate()

    End Sub

    ''' <summary>
    ''' Sets PermitWork and regInfoStr from the value of prov.TsiCupleno; a value other than 1, 2 or
    ''' 3 leaves both unchanged. Each path that sets PermitWork to False also shows a warning and
    ''' then the About dialog.
    ''' </summary>
    Public Sub ProverkaPrav()

        Dim prov As EvtaVan.EVRAFEN.Utilities.Prover = New EvtaVan.EVRAFEN.Utilities.Prover("SOFTWARE\Azr\Ak", "az", "SOFTWARE\ZENNEDEX\DN", "iDte", 10, "ControlPanel\CH", "Aka")

        Select Case prov.TsiCupleno

            Case 1

                PermitWork = True
                regInfoStr = GetControlText("FrmMain", "regInfoStrReg", CurrentLang)

            Case 2

                If 10 - DateDiff(DateInterval.Day, prov.iDte, Today) > 10 Then

                    PermitWork = False
                    regInfoStr = GetControlText("FrmMain", "regInfoStrExp", CurrentLang)
                    MessageBox.Show(GetControlText("FrmMain", "MSGregInfoStrExp", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)

                    ' ShowDialog blocks until the About form closes, and the form is disposed
                    ' straight after.
                    Dim aboutForm As FrmAbout = New FrmAbout()
                    aboutForm.ShowDialog()
                    aboutForm.Dispose()

                Else

                    PermitWork = True
                    PermitWork = True

                    ' The text starts with the number of days left: if prov.iDte is 3 days before
                    ' Today, 10 - 3 gives "7", followed by the localized regInfoStrLeft text.
                    regInfoStr = 10 - DateDiff(DateInterval.Day, prov.iDte, Today) & GetControlText("FrmMain", "regInfoStrLeft", CurrentLang)

                End If

            Case 3

                ' Same outcome as the expired branch of Case 2: work not permitted, warning shown,
                ' then the About dialog.
                PermitWork = False
                regInfoStr = GetControlText("FrmMain", "regInfoStrExp", CurrentLang)
                MessageBox.Show(GetControlText("FrmMain", "MSGregInfoStrExp", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Dim aboutForm As FrmAbout = New FrmAbout()
                aboutForm.ShowDialog()
                aboutForm.Dispose()

        End Select

    End Sub

#Region "Commons - Preloading, Creating, Filling Tables, etc."

    ''' <summary>
    ''' Builds the shared DataSet Ds; it must run before any Fill_ or Clear method, since they all
    ''' use Ds.
    ''' </summary>
    Private Sub Preload()

        Ds = New DataSet
        Dim cl As DataColumn
        Dim tbl As DataTable
        Dim rel As DataRelation
        Dim col1, col2 As DataColumn

        ' When the cached schema exists, only the table structure is read and no rows are loaded;
        ' the tables stay empty until the Fill_ methods run under their flags.
        If File.Exists(MyPath & "\Ds.xml") Then
            Dim fs As New FileStream(MyPath & "\Ds.xml", FileMode.Open)
            Dim xtr As New XmlTextReader(fs)
            ' With no resolver, the reader does not fetch any external resources that the schema
            ' file refers to.
            xtr.XmlResolver = Nothing
            Ds.ReadXmlSchema(xtr)
            xtr.Close()

        Else

            ' The fills run first because the adapters create the tables and their columns from
            ' the database, and the relations below look those tables up by name.
            Call Fill_Register()
            Call Fill_Accounts()
            Call Fill_TransTypes()
            Call Fill_Budgets()
            Call Fill_Recurrings()

            ' TmpRegister gets the same seven columns as TmpOpRegister below; it is created here
            ' only, and its rows come from other code.
            tbl = New DataTable
            cl = New DataColumn("RegID", Type.GetType("System.Int32"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("Dte", Type.GetType("System.DateTime"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("TransactionType", Type.GetType("System.Int32"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("FldSum", Type.GetType("System.Decimal"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("AccountID", Type.GetType("System.Int32"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("TransferID", Type.GetType("System.Int32"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("RecurringID", Type.GetType("System.Int32"))
            tbl.Columns.Add(cl)
            tbl.TableName = "TmpRegister"
            Ds.Tables.Add(tbl)

            tbl = New DataTable
            cl = New DataColumn("RegID", Type.GetType("System.Int32"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("Dte", Type.GetType("System.DateTime"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("TransactionType", Type.GetType("System.Int32"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("FldSum", Type.GetType("System.Decimal"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("AccountID", Type.GetType("System.Int32"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("TransferID", Type.GetType("System.Int32"))
            tbl.Columns.Add(cl)
            cl = New DataColumn("RecurringID", Type.GetType("System.Int32"))
            tbl.Columns.Add(cl)
            tbl.TableName = "TmpOpRegister"
            Ds.Tables.Add(tbl)

            ' Each DataRelation built with only a name and two columns also creates constraints: a
            ' unique constraint on the parent column and a foreign key on the child, so a child
            ' value must match a parent row or be null.
            col2 = Ds.Tables("TblBudgets").Columns("BudID")
            col1 = Ds.Tables("TblTransactionTypes").Columns("BudgetID")
            rel = New DataRelation("BudTrans", col2, col1)
            Ds.Tables("TblTransactionTypes").ParentRelations.Add(rel)

            col2 = Ds.Tables("TblTransactionTypes").Columns("TransID")
            col1 = Ds.Tables("TmpRegister").Columns("TransactionType")
            rel = New DataRelation("TransReg", col2, col1)
            Ds.Tables("TmpRegister").ParentRelations.Add(rel)

            col2 = Ds.Tables("TblTransactionTypes").Columns("TransID")
            col1 = Ds.Tables("TmpOpRegister").Columns("TransactionType")
            rel = New DataRelation("TransOpReg", col2, col1)
            Ds.Tables("TmpOpRegister").ParentRelations.Add(rel)

            col2 = Ds.Tables("TblAccounts").Columns("AccID")
            col1 = Ds.Tables("TmpRegister").Columns("AccountID")
            rel = New DataRelation("AccReg", col2, col1)
            Ds.Tables("TmpRegister").ParentRelations.Add(rel)

            col2 = Ds.Tables("TblAccounts").Columns("AccID")
            col1 = Ds.Tables("TmpOpRegister").Columns("AccountID")
            rel = New DataRelation("AccOpReg", col2, col1)
            Ds.Tables("TmpOpRegister").ParentRelations.Add(rel)

            ' Plain Decimal columns with no expression, so they hold nothing until other code
            ' assigns them; they are added before the schema is saved, so the cached schema
            ' includes them.
            cl = New DataColumn("TrSum", Type.GetType("System.Decimal"))
            Ds.Tables("TblTransactionTypes").Columns.Add(cl)
            cl = New DataColumn("TrOpSum", Type.GetType("System.Decimal"))
            Ds.Tables("TblTransactionTypes").Columns.Add(cl)
            cl = New DataColumn("AccOpSum", Type.GetType("System.Decimal"))
            Ds.Tables("TblAccounts").Columns.Add(cl)
            cl = New DataColumn("AccSum", Type.GetType("System.Decimal"))
            Ds.Tables("TblAccounts").Columns.Add(cl)
            cl = New DataColumn("BudSum", Type.GetType("System.Decimal"))
            Ds.Tables("TblBudgets").Columns.Add(cl)
            cl = New DataColumn("BudOpSum", Type.GetType("System.Decimal"))
            Ds.Tables("TblBudgets").Columns.Add(cl)

            ' Saved only after every table, relation and column is in place; the next Preload then
            ' takes the cached-schema branch.
            Call Ds.WriteXmlSchema(MyPath & "\Ds.xml")
        End If

    End Sub

    ''' <summary>
    ''' Each Clear method catches any error and shows its message, so a caller continues even if a
    ''' table could not be emptied.
    ''' </summary>
    Private Sub Register_Clear()

        Try
            Ds.Tables("TblRegister").Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens CnSQL if needed, fills TblRegister in Ds and always closes the connection afterwards;
    ''' any error is shown in a message box and not thrown on.
    ''' </summary>
    Private Sub Fill_Register()

        Dim cmd As SqlCeCommand
        Dim DtA As New SqlCeDataAdapter()
        Dim cmdText As String

        Try
            If CnSQL.State = ConnectionState.Closed Then CnSQL.Open()

            ' TableDirect treats the command text as a table name and returns every row with no
            ' ORDER BY, unlike the query-based fills.
            cmdText = "TblRegister"
            cmd = New SqlCeCommand(cmdText, CnSQL)
            cmd.CommandType = CommandType.TableDirect
            cmd.Prepare()
            DtA.SelectCommand = cmd
            DtA.Fill(Ds, "TblRegister")
            DtA.Dispose()
            cmd.Dispose()
            ' The flag is set only after a fill that ran, so a failed one is retried by the If Not
            ' checks.
            RegisterFilled = True

        Catch ex2 As SqlCeException

            MsgBox(ex2.Message)

        Catch ex3 As Exception

            MsgBox(ex3.Message)


        Finally
            ' Runs even after an error, and closes the connection even if it was already open
            ' before the call, so a caller cannot count on CnSQL staying open.
            If CnSQL.State = ConnectionState.Open Then CnSQL.Close()
        End Try

    End Sub

    Private Sub Accounts_Clear()

        Try
            Ds.Tables("TblAccounts").Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub Fill_Accounts()

        Dim cmd As SqlCeCommand
        Dim DtA As New SqlCeDataAdapter()
        Dim cmdText As String

        Try
            If CnSQL.State = ConnectionState.Closed Then CnSQL.Open()
            ' Sorted by description, so rows come into TblAccounts in that order.
            cmdText = "SELECT * FROM TblAccounts ORDER BY AccDescr"
            cmd = New SqlCeCommand(cmdText, CnSQL)
            cmd.Prepare()
            DtA.SelectCommand = cmd
            DtA.Fill(Ds, "TblAccounts")
            DtA.Dispose()
            cmd.Dispose()
            AccountsFilled = True
        Catch ex2 As SqlCeException
            MsgBox(ex2.Message)
        Catch ex3 As Exception
            MsgBox(ex3.Message)
        Finally
            If CnSQL.State = ConnectionState.Open Then CnSQL.Close()
        End Try

    End Sub

    Private Sub TransTypes_Clear()

        Try
            Ds.Tables("TblTransactionTypes").Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub Fill_TransTypes()

        Dim cmd As SqlCeCommand
        Dim DtA As New SqlCeDataAdapter()
        Dim cmdText As String

        Try
            If CnSQL.State = ConnectionState.Closed Then CnSQL.Open()

            ' Rows come in sorted by description; a failure leaves TransactionTypesFilled as it
            ' was.
            cmdText = "SELECT * FROM TblTransactionTypes ORDER BY TransDescr"
            cmd = New SqlCeCommand(cmdText, CnSQL)

            DtA.SelectCommand = cmd
            DtA.Fill(Ds, "TblTransactionTypes")
            DtA.Dispose()
            cmd.Dispose()
            TransactionTypesFilled = True

        Catch ex2 As SqlCeException

            MsgBox(ex2.Message)

        Catch ex3 As Exception

            MsgBox(ex3.Message)


        Finally
            If CnSQL.State = ConnectionState.Open Then CnSQL.Close()
        End Try

    End Sub

    Private Sub Budgets_Clear()

        Try
            Ds.Tables("TblBudgets").Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub Fill_Budgets()

        Dim cmd As SqlCeCommand
        Dim DtA As New SqlCeDataAdapter()
        Dim cmdText As String

        Try
            If CnSQL.State = ConnectionState.Closed Then CnSQL.Open()
            cmdText = "SELECT * FROM TblBudgets  ORDER BY BudDescr"
            cmd = New SqlCeCommand(cmdText, CnSQL)
            DtA.SelectCommand = cmd
            DtA.Fill(Ds, "TblBudgets")
            DtA.Dispose()
            cmd.Dispose()
            ' As in the other fills; Fill_Recurrings sets no flag.
            BudgetsFilled = True
        Catch ex2 As SqlCeException
            MsgBox(ex2.Message)
        Catch ex3 As Exception
            MsgBox(ex3.Message)
        Finally
            If CnSQL.State = ConnectionState.Open Then CnSQL.Close()
        End Try

    End Sub

    Private Sub Recurrings_Clear()

        Try
            Ds.Tables("TblRecurrings").Clear()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Fills TblRecurrings from the whole table with no flag; among these methods only Preload's
    ''' no-schema branch calls it, and MnRestore_Click clears the table without filling it again.
    ''' </summary>
    Private Sub Fill_Recurrings()

        Dim cmd As SqlCeCommand
        Dim DtA As New SqlCeDataAdapter()
        Dim cmdText As String

        Try
            If CnSQL.State = ConnectionState.Closed Then CnSQL.Open()

            cmdText = "TblRecurrings"
            cmd = New SqlCeCommand(cmdText, CnSQL)
            cmd.CommandType = CommandType.TableDirect
            DtA.SelectCommand = cmd
            DtA.Fill(Ds, "TblRecurrings")
            DtA.Dispose()
            cmd.Dispose()

        Catch ex2 As SqlCeException

            MsgBox(ex2.Message)

        Catch ex3 As Exception

            MsgBox(ex3.Message)


        Finally
            If CnSQL.State = ConnectionState.Open Then CnSQL.Close()
        End Try

    End Sub

#End Region

#Region "Creating Transactions: Create_Add_Transaction"

    ''' <summary>
    ''' Lays out three labelled rows on pWork, 25 pixels apart: Pos moves from (0, 13) to (17, 31),
    ''' giving label panels at Y 31, 56 and 81, and an input at X 94 beside each panel. The buttons
    ''' go 50 pixels below the last row.
    ''' </summary>
    Private Sub Create_Add_Transaction()

        Dim Pos As Point = New Point(0, 13)

        Pos.X += 17
        Pos.Y += 18

        ' Each label fills its same-size dark-blue panel at (0, 0), so the panel gives the label
        ' its background; setting Parent puts the control on that container.
        PnlS1 = New Panel
        PnlS1.BackColor = Color.DarkBlue
        PnlS1.Bounds = New Rectangle(Pos.X, Pos.Y, 77, 20)
        PnlS1.Parent = pWork

        MyLab1 = New Label
        MyLab1.Bounds = New Rectangle(0, 0, 77, 20)
        MyLab1.Text = GetControlText("FrmMain", "MyLab1", CurrentLang)
        MyLab1.ForeColor = Color.Gold
        MyLab1.TextAlign = ContentAlignment.TopRight
        MyLab1.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold)
        MyLab1.Parent = PnlS1

        Pos.Y += 25

        PnlS2 = New Panel
        PnlS2.BackColor = Color.DarkBlue
        PnlS2.Bounds = New Rectangle(Pos.X, Pos.Y, 77, 20)
        PnlS2.Parent = pWork

        MyLab2 = New Label
        MyLab2.Bounds = New Rectangle(0, 0, 77, 20)
        MyLab2.Text = GetControlText("FrmMain", "MyLab2", CurrentLang)
        MyLab2.ForeColor = Color.Gold
        MyLab2.TextAlign = ContentAlignment.TopRight
        MyLab2.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold)
        MyLab2.Parent = PnlS2

        Pos.Y += 25

        PnlS3 = New Panel
        PnlS3.BackColor = Color.DarkBlue
        PnlS3.Bounds = New Rectangle(Pos.X, Pos.Y, 77, 20)
        PnlS3.Parent = pWork

        MyLab3 = New Label
        MyLab3.Bounds = New Rectangle(0, 0, 77, 20)
        MyLab3.Text = GetControlText("FrmMain", "MyLab3", CurrentLang)
        MyLab3.ForeColor = Color.Gold
        MyLab3.TextAlign = ContentAlignment.TopRight
        MyLab3.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold)
        MyLab3.Parent = PnlS3

        ' From (17, 81), X becomes 17 + 77 = 94, the right edge of the panels, and Y goes back to
        ' 31, the first row.
        Pos.X += 77
        Pos.Y -= 50

        MyTxt1 = New TextBox
        MyTxt1.Bounds = New Rectangle(Pos.X, Pos.Y, 130, 20)
        MyTxt1.Parent = pWork

        Pos.Y += 25

        BudCmb = New ComboBox
        BudCmb.Bounds = New Rectangle(Pos.X, Pos.Y, 130, 20)
        BudCmb.Parent = pWork

        Pos.Y += 25

        TypeCmb = New ComboBox
        TypeCmb.Bounds = New Rectangle(Pos.X, Pos.Y, 130, 20)
        TypeCmb.Parent = pWork

        ' From (94, 81), X becomes 32 and Y becomes 131, so the Save button sits at (32, 131).
        Pos.X -= 62
        Pos.Y += 50

        BtnTrSave = New AdvancedButton
        BtnTrSave.Bounds = New Rectangle(Pos.X, Pos.Y, 78, 23)
        ' asm must be set before this runs. The resource names include the "EvtaVan." prefix and
        ' must match the embedded names exactly; a name with no match yields no stream, and the
        ' Bitmap cannot be created.
        BtnTrSave.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.SveTr.gif"))
        BtnTrSave.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.SveAccOn.gif"))
        BtnTrSave.Parent = pWork

        ' X becomes 130, so Cancel starts 20 pixels after Save's 78-pixel width ends.
        Pos.X += 98

        BtnTrCancel = New AdvancedButton
        BtnTrCancel.Bounds = New Rectangle(Pos.X, Pos.Y, 78, 23)
        BtnTrCancel.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CncTr.gif"))
        BtnTrCancel.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CncAccOn.gif"))
        BtnTrCancel.Parent = pWork

    End Sub

#End Region

End Class
