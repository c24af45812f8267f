Imports OpenNETCF.Data.SqlServerCe
Partial Public Class FrmMain
    Inherits Form

#Region "Form Management"
#Region "Static objects"
    ''' <summary>
    ''' Builds the bottom button bar, the two pop-up menus, the balance text boxes and the work
    ''' panel, then fills Manage with one entry per view. OpenForm reads those entries to restyle
    ''' the header and to pick the view to build. The bar spans y 226 to 248 and the work panel y 13
    ''' to 226, so the two meet without overlapping.
    ''' </summary>
    Private Sub Create_FormManaging()
        'Create navigation bar
        NavPan = New Panel
        NavPan.BackColor = Color.Silver
        ' The bar is 240 wide and 22 high. The seven 22-pixel buttons below fill x 0 to 154, and
        ' NavPan_Paint tiles its bitmap from x = 154 onward.
        NavPan.Bounds = New Rectangle(0, 226, 240, 22)
        NavPan.Parent = Me
        'Navigation Panel
        TrBtn = New AdvancedButton
        ' Each button gets a normal and a highlighted icon from embedded resources. Left to right
        ' the order is accounts (0), budgets (22), transaction types (44), register (66), single
        ' account (88), budgets report (110) and account balances (132).
        TrBtn.Bounds = New Rectangle(44, 0, 22, 22)
        TrBtn.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.TrTypes.gif"))
        TrBtn.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.TrTypesOn.gif"))
        TrBtn.Parent = NavPan
        JfBtn = New AdvancedButton
        JfBtn.Bounds = New Rectangle(66, 0, 22, 22)
        JfBtn.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.Register.gif"))
        JfBtn.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.RegisterOn.gif"))
        JfBtn.Parent = NavPan
        AccBtn = New AdvancedButton
        AccBtn.Bounds = New Rectangle(0, 0, 22, 22)
        AccBtn.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.Accounts.gif"))
        AccBtn.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.AccountsOn.gif"))
        AccBtn.Parent = NavPan
        BudBtn = New AdvancedButton
        BudBtn.Bounds = New Rectangle(22, 0, 22, 22)
        BudBtn.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.Categories.gif"))
        BudBtn.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CategoriesOn.gif"))
        BudBtn.Parent = NavPan
        Acc1Btn = New AdvancedButton
        Acc1Btn.Bounds = New Rectangle(88, 0, 22, 22)
        Acc1Btn.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.AccRev.gif"))
        Acc1Btn.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.AccRevOn.gif"))
        Acc1Btn.Parent = NavPan
        BudRepBtn = New AdvancedButton
        BudRepBtn.Bounds = New Rectangle(110, 0, 22, 22)
        BudRepBtn.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CatRev.gif"))
        BudRepBtn.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CatRevOn.gif"))
        BudRepBtn.Parent = NavPan

        'Catrep menu
        CatRevMenu = New ContextMenu
        CatRevAcc = New MenuItem
        ' The pop-up texts reuse the lookup keys of MenuItem6 and MenuItem9. Those handlers set
        ' ShowTransactions the same way as CatRevAcc (False) and CatRevTr (True), so each label
        ' matches its behaviour.
        CatRevAcc.Text = GetControlText("FrmMain", "MenuItem6", CurrentLang)
        CatRevTr = New MenuItem
        CatRevTr.Text = GetControlText("FrmMain", "MenuItem9", CurrentLang)
        CatRevMenu.MenuItems.Add(CatRevAcc)
        CatRevMenu.MenuItems.Add(CatRevTr)

        'Reportmenu
        RepOptMenu = New ContextMenu
        ItmHideTotalSdo = New MenuItem
        ItmHideTotalSdo.Text = GetControlText("FrmMain", "HideTotals", CurrentLang)
        ItmHideTotalSdo.Checked = False
        ItmCSVexport = New MenuItem
        ItmCSVexport.Text = GetControlText("FrmMain", "MenuExportCSV", CurrentLang)
        ItmHTMexport = New MenuItem
        ItmHTMexport.Text = GetControlText("FrmMain", "MenuExportHTM", CurrentLang)
        ItmXMLexport = New MenuItem
        ItmXMLexport.Text = GetControlText("FrmMain", "MenuExportXML", CurrentLang)
        ' The order of the Add calls sets the menu order: hide totals first, then CSV, HTML and
        ' XML export.
        RepOptMenu.MenuItems.Add(ItmHideTotalSdo)
        RepOptMenu.MenuItems.Add(ItmCSVexport)
        RepOptMenu.MenuItems.Add(ItmHTMexport)
        RepOptMenu.MenuItems.Add(ItmXMLexport)

        ABRepBtn = New AdvancedButton
        ABRepBtn.Bounds = New Rectangle(132, 0, 22, 22)
        ABRepBtn.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.AccBal.gif"))
        ABRepBtn.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.AccBalOn.gif"))
        ABRepBtn.Parent = NavPan

        ' Both boxes sit at x 160 with a width of 65, stacked at tops 0 and 10 inside the 22-pixel
        ' bar. StringPosition right-aligns within that width, so the text always ends at x 225.
        ' BalLab gets no text here.
        BalHeadLab = New BarText(160, 0, 65, 10)
        BalHeadLab.Text = GetControlText("FrmMain", "BalHeadLab", CurrentLang)
        BalLab = New BarText(160, 10, 65, 10)
        'Create main workpanel
        pWork = New Panel
        ' Starts below a 13-pixel header strip and ends at y 226, where NavPan begins.
        pWork.Bounds = New Rectangle(0, 13, 240, 213)
        pWork.Parent = Me

        'Array declaration
        ReDim Preserve Manage(1)
        'Formswitcharray population
        Manage(0).Index = 0
        ' Each ReDim Preserve grows Manage to one past the highest index filled so far. The final
        ' size is 16 slots (0 to 15) with slot 15 left empty, and OpenForm's loop stops at UBound
        ' - 1 = 14. Positions must equal the FormID values passed to OpenForm, because OpenForm
        ' compares its loop counter, not the Index field.
        Manage(0).FormName = "Transaction_Types"
        Manage(0).FormLabelText = GetControlText("FrmMain", "Manage(0).FormLabelText", CurrentLang)
        Manage(0).FormLabelForeColor = Color.Gold
        Manage(0).FormLabelBackColor = Color.DarkBlue
        Manage(0).StatusBarText = GetControlText("FrmMain", "Manage(0).StatusBarText", CurrentLang)
        ' OpenForm copies ShowKeyBoard into MyKeyboard.Enabled. List and report views set it
        ' False, and add or edit views set it True.
        Manage(0).ShowKeyBoard = False


        'Create Transaction form
        'Array declaration:
        ReDim Preserve Manage(3)
        'Formswitcharray population
        Manage(1).Index = 1
        Manage(1).FormName = "Add_Transaction"
        Manage(1).FormLabelText = GetControlText("FrmMain", "Manage(1).FormLabelText", CurrentLang)
        Manage(1).FormLabelForeColor = Color.DarkBlue
        Manage(1).FormLabelBackColor = Color.Gold
        Manage(1).StatusBarText = GetControlText("FrmMain", "Manage(1).StatusBarText", CurrentLang)
        Manage(1).ShowKeyBoard = True
        '
        Manage(2).Index = 2
        Manage(2).FormName = "Edit_Transaction"
        Manage(2).FormLabelText = GetControlText("FrmMain", "Manage(2).FormLabelText", CurrentLang)
        Manage(2).FormLabelForeColor = Color.DarkBlue
        Manage(2).FormLabelBackColor = Color.Orange
        Manage(2).StatusBarText = GetControlText("FrmMain", "Manage(2).StatusBarText", CurrentLang)
        Manage(2).ShowKeyBoard = True
        '
        ReDim Preserve Manage(4)
        'Formswitcharray population
        Manage(3).Index = 3
        Manage(3).FormName = "Journal_Fact"

        Dim DispPeriod As Integer
        ' DetermineDisplayPeriod chooses which of three header texts the register view shows.
        DispPeriod = DetermineDisplayPeriod()

        ' The keys "Manage(31)" to "Manage(33)" are only text lookup keys, and the entry itself
        ' stays at position 3. A return value other than 1, 2 or 3 leaves FormLabelText unset.
        Select Case DispPeriod

            Case 1
                Manage(3).FormLabelText = GetControlText("FrmMain", "Manage(31).FormLabelText", CurrentLang)
            Case 2
                Manage(3).FormLabelText = GetControlText("FrmMain", "Manage(32).FormLabelText", CurrentLang)
            Case 3
                Manage(3).FormLabelText = GetControlText("FrmMain", "Manage(33).FormLabelText", CurrentLang)
        End Select

        Manage(3).FormLabelForeColor = Color.Black
        Manage(3).FormLabelBackColor = Color.LightGreen
        Manage(3).StatusBarText = GetControlText("FrmMain", "Manage(3).StatusBarText", CurrentLang)
        Manage(3).ShowKeyBoard = False
        '
        ReDim Preserve Manage(6)
        Manage(4).Index = 4
        Manage(4).FormName = "pJF_AddEntry"
        Manage(4).FormLabelText = GetControlText("FrmMain", "Manage(4).FormLabelText", CurrentLang)
        Manage(4).FormLabelForeColor = Color.Black
        Manage(4).FormLabelBackColor = Color.LightGreen
        Manage(4).StatusBarText = GetControlText("FrmMain", "Manage(4).StatusBarText", CurrentLang)
        Manage(4).ShowKeyBoard = True
        '
        Manage(5).Index = 5
        Manage(5).FormName = "pJF_EditEntry"
        Manage(5).FormLabelText = GetControlText("FrmMain", "Manage(5).FormLabelText", CurrentLang)
        Manage(5).FormLabelForeColor = Color.GhostWhite
        Manage(5).FormLabelBackColor = Color.Black
        Manage(5).StatusBarText = GetControlText("FrmMain", "Manage(5).StatusBarText", CurrentLang)
        Manage(5).ShowKeyBoard = True

        'Create Account form
        ReDim Preserve Manage(7)
        Manage(6).Index = 6
        Manage(6).FormName = "Accounts"
        Manage(6).FormLabelText = GetControlText("FrmMain", "Manage(6).FormLabelText", CurrentLang)
        Manage(6).FormLabelForeColor = Color.Red
        Manage(6).FormLabelBackColor = Color.Black
        Manage(6).StatusBarText = GetControlText("FrmMain", "Manage(6).StatusBarText", CurrentLang)
        Manage(6).ShowKeyBoard = False
        '
        ReDim Preserve Manage(9)
        Manage(7).Index = 7
        Manage(7).FormName = "Add_Account"
        Manage(7).FormLabelText = GetControlText("FrmMain", "Manage(7).FormLabelText", CurrentLang)
        Manage(7).FormLabelForeColor = Color.Black
        Manage(7).FormLabelBackColor = Color.Red
        Manage(7).StatusBarText = GetControlText("FrmMain", "Manage(7).StatusBarText", CurrentLang)
        Manage(7).ShowKeyBoard = True
        '
        Manage(8).Index = 8
        Manage(8).FormName = "Edit_Account"
        Manage(8).FormLabelText = GetControlText("FrmMain", "Manage(8).FormLabelText", CurrentLang)
        Manage(8).FormLabelForeColor = Color.Red
        Manage(8).FormLabelBackColor = Color.Black
        Manage(8).StatusBarText = GetControlText("FrmMain", "Manage(8).StatusBarText", CurrentLang)
        Manage(8).ShowKeyBoard = True

        'Create Budgets form
        ReDim Preserve Manage(10)
        Manage(9).Index = 9
        Manage(9).FormName = "Budgets"
        Manage(9).FormLabelText = GetControlText("FrmMain", "Manage(9).FormLabelText", CurrentLang)
        Manage(9).FormLabelForeColor = Color.DarkBlue
        Manage(9).FormLabelBackColor = Color.LightSkyBlue
        Manage(9).StatusBarText = GetControlText("FrmMain", "Manage(9).StatusBarText", CurrentLang)
        Manage(9).ShowKeyBoard = False
        '
        ReDim Preserve Manage(12)
        Manage(10).Index = 10
        Manage(10).FormName = "Add_Budget"
        Manage(10).FormLabelText = GetControlText("FrmMain", "Manage(10).FormLabelText", CurrentLang)
        Manage(10).FormLabelForeColor = Color.DarkBlue
        Manage(10).FormLabelBackColor = Color.LightSkyBlue
        Manage(10).StatusBarText = GetControlText("FrmMain", "Manage(10).StatusBarText", CurrentLang)
        Manage(10).ShowKeyBoard = True
        Manage(11).Index = 11
        Manage(11).FormName = "Edit_Budget"
        Manage(11).FormLabelText = GetControlText("FrmMain", "Manage(11).FormLabelText", CurrentLang)
        Manage(11).FormLabelForeColor = Color.LightSkyBlue
        Manage(11).FormLabelBackColor = Color.DarkBlue
        Manage(11).StatusBarText = GetControlText("FrmMain", "Manage(11).StatusBarText", CurrentLang)
        Manage(11).ShowKeyBoard = True

        ReDim Preserve Manage(13)
        Manage(12).Index = 12
        ' Positions 12 to 14 are the three report views. Only these names are acted on by the
        ' export and hide-totals handlers.
        Manage(12).FormName = "Account_1_1"
        Manage(12).FormLabelText = GetControlText("FrmMain", "Manage(12).FormLabelText", CurrentLang)
        Manage(12).FormLabelForeColor = Color.Yellow
        Manage(12).FormLabelBackColor = Color.Black
        Manage(12).StatusBarText = GetControlText("FrmMain", "Manage(12).StatusBarText", CurrentLang)
        Manage(12).ShowKeyBoard = False

        ReDim Preserve Manage(14)
        Manage(13).Index = 13
        Manage(13).FormName = "RP_Budgets"
        Manage(13).FormLabelText = GetControlText("FrmMain", "Manage(13).FormLabelText", CurrentLang)
        Manage(13).FormLabelForeColor = Color.White
        Manage(13).FormLabelBackColor = Color.DarkBlue
        Manage(13).StatusBarText = GetControlText("FrmMain", "Manage(13).StatusBarText", CurrentLang)
        Manage(13).ShowKeyBoard = False

        ReDim Preserve Manage(15)
        Manage(14).Index = 14
        Manage(14).FormName = "Account_Balances"
        Manage(14).FormLabelText = GetControlText("FrmMain", "Manage(14).FormLabelText", CurrentLang)
        Manage(14).FormLabelForeColor = Color.Black
        Manage(14).FormLabelBackColor = Color.Red
        Manage(14).StatusBarText = GetControlText("FrmMain", "Manage(14).StatusBarText", CurrentLang)
        Manage(14).ShowKeyBoard = False

    End Sub

#End Region

#Region "activate/deactivate/showing/control"
    ''' <summary>
    ''' Reloads the open view for the account id passed in, not for AccountSelected. Only the
    ''' journal and single account views react. With any other view active, it only switches the
    ''' wait cursor on and off.
    ''' </summary>
    Private Sub Account_Click(ByVal accId As Integer)

        Cursor.Current = Cursors.WaitCursor
        Select Case FormActive
            Case "Journal_Fact"
                Journal_Fact_Load(accId, SortJFstr)
            Case "Account_1_1"
                Account_1_1_Load(accId)
        End Select
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Only records whether the bar is meant to be shown and never touches NavPan itself.
    ''' ShowNavPanel compares against this value to skip changes that are not needed.
    ''' </summary>
    Public Property ShowNav() As Boolean
        Get
            Return PanActive
        End Get
        Set(ByVal value As Boolean)
            PanActive = value
        End Set
    End Property

    ''' <summary>
    ''' Switches pWork to the view at position index of Manage. The old controls are disposed, the
    ''' header, status bar and keyboard are restyled from the entry, the accounts menu is added or
    ''' removed, and Activate_Deactivate builds the new view. Asking for the view already active
    ''' skips all of that and only applies ShowNavigation. An index outside 0 to 14 matches no
    ''' entry.
    ''' </summary>
    Private Sub OpenForm(ByVal index As Integer, ByVal ShowNavigation As Boolean)


        Cursor.Current = Cursors.WaitCursor
        Dim x As Integer = 0
        ' The loop walks every entry but acts only on the one whose position equals index.
        For x = 0 To UBound(Manage) - 1
            If x = index Then
                ' Reopening the active view keeps its controls and data as they are. Callers that
                ' need a reload, such as the budgets report handlers, call a refresh method
                ' instead.
                If FormActive <> Manage(x).FormName Then

                    ' The old view's controls are disposed and then removed before the new view is
                    ' built into pWork.
                    Dim con As Control
                    For Each con In pWork.Controls
                        con.Dispose()
                    Next

                    pWork.Controls.Clear()

                    FormPanel.BackColor = Manage(x).FormLabelBackColor
                    FormLabel.ForeColor = Manage(x).FormLabelForeColor
                    FormLabel.Text = Manage(x).FormLabelText
                    StB.Text = Manage(x).StatusBarText
                    ' FormActive is set before Activate_Deactivate runs, because that method
                    ' dispatches on the name. The menu handlers also test it to choose what to
                    ' refresh or export.
                    FormActive = Manage(x).FormName
                    MyKeyboard.Enabled = Manage(x).ShowKeyBoard


                    'Account menu
                    If x = FormID.Register Or x = FormID.Account_1_1 Then
                        ' Only the register and single account views carry the accounts menu.
                        ' MnAccExits starts False on each call, so a new MnAccounts is created,
                        ' added and passed to JF_Accounts_Load only when the top-level items do
                        ' not already hold it.
                        Dim MnAccExits As Boolean
                        Dim menu As MenuItem
                        For Each menu In MyMenu.MenuItems
                            If menu Is MnAccounts Then
                                MnAccExits = True
                                Exit For
                            End If
                        Next
                        If Not MnAccExits Then
                            MnAccounts = New MenuItem

                            MyMenu.MenuItems.Add(MnAccounts)

                            Call JF_Accounts_Load()
                        End If

                        ' The balance header is restored here because leaving for another view
                        ' blanks it. NavPan.Invalidate makes NavPan_Paint redraw the bar with the
                        ' new text.
                        BalHeadLab.Text = GetControlText("FrmMain", "BalHeadLab", CurrentLang)
                        NavPan.Invalidate()
                    Else

                        ' Mono's Remove throws for an item that the menu does not hold.
                        If MyMenu.MenuItems.Contains(MnAccounts) Then MyMenu.MenuItems.Remove(MnAccounts)
                        ' Other views clear both balance texts and repaint the bar, so no balance
                        ' from the last account stays on screen.
                        BalLab.Text = ""
                        BalHeadLab.Text = ""
                        NavPan.Invalidate()

                    End If
                    pWork.BackColor = Color.White
                    Call Activate_Deactivate(FormActive)
                End If
            End If
        Next
        ' ShowNavPanel runs before ShowNav is updated because it compares the new value with the
        ' stored one. Setting ShowNav first would make it see no change and leave the bar as it
        ' was.
        Call ShowNavPanel(ShowNavigation)
        ShowNav = ShowNavigation

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Builds and fills the view named by FormName. Each case calls its Create_ builder first, then
    ''' the data calls. The shared Fill_ calls run only while their Filled flag is False, and they
    ''' come before the view's own load call. An unknown name does nothing.
    ''' </summary>
    Private Sub Activate_Deactivate(ByVal FormName As String)
        Select Case FormName

            ' The transaction types view needs only budgets and types filled, not the register or
            ' accounts.
            Case "Transaction_Types"
                Call Create_Transaction_Types()
                If Not BudgetsFilled Then
                    Call Fill_Budgets()
                End If
                If Not TransactionTypesFilled Then
                    Call Fill_TransTypes()
                End If
                Call TransactionsTypes_load()
            ' Add and edit views share one builder and the same combo population, and they differ
            ' only by the FormActive name set in OpenForm. The same holds for the entry, account
            ' and budget add/edit pairs below.
            Case "Add_Transaction"
                Call Create_Add_Transaction()
                Call Populate_BudCmb()
                Call Populate_TypeCmb()
            Case "Edit_Transaction"
                Call Create_Add_Transaction()
                Call Populate_BudCmb()
                Call Populate_TypeCmb()
            ' The register and the three report views each need all four data sets: register,
            ' accounts, budgets and transaction types.
            Case "Journal_Fact"
                Call Create_Journal_Fact()
                If Not RegisterFilled Then
                    Call Fill_Register()
                End If
                If Not AccountsFilled Then
                    Call Fill_Accounts()
                End If
                If Not BudgetsFilled Then
                    Call Fill_Budgets()
                End If
                If Not TransactionTypesFilled Then
                    Call Fill_TransTypes()
                End If
                ' Loads the register for AccountSelected with the current sort string SortJFstr.
                Call Journal_Fact_Load(AccountSelected, SortJFstr)
            Case "pJF_AddEntry"
                Call Create_JF_AddEntry()
                Call PopulateLocalBudCmb()
            Case "pJF_EditEntry"
                Call Create_JF_AddEntry()
                Call PopulateLocalBudCmb()
            Case "Accounts"
                Call Create_Accounts()
                Call Accounts_Load()
            Case "Add_Account"
                Call Create_Add_Account()
            Case "Edit_Account"
                Call Create_Add_Account()
            Case "Budgets"
                Call Create_Budgets()
                Call Budgets_Load()
            Case "Add_Budget"
                Call Create_Add_Budget()
                Call Populate_ImSel()
            Case "Edit_Budget"
                Call Create_Add_Budget()
                Call Populate_ImSel()
            Case "Account_1_1"
                Call Create_Account_1_1()
                If Not RegisterFilled Then
                    Call Fill_Register()
                End If
                If Not AccountsFilled Then
                    Call Fill_Accounts()
                End If
                If Not BudgetsFilled Then
                    Call Fill_Budgets()
                End If
                If Not TransactionTypesFilled Then
                    Call Fill_TransTypes()
                End If
                Call Account_1_1_Load(AccountSelected)
            Case "RP_Budgets"
                Call Create_RP_Budgets()
                If Not RegisterFilled Then
                    Call Fill_Register()
                End If
                If Not AccountsFilled Then
                    Call Fill_Accounts()
                End If
                If Not BudgetsFilled Then
                    Call Fill_Budgets()
                End If
                If Not TransactionTypesFilled Then
                    Call Fill_TransTypes()
                End If
                ' ShowTransactions is read here, so the menu handlers must set it before calling
                ' OpenForm.
                Call RP_Budgets_Load(ShowTransactions)
            Case "Account_Balances"
                Call Create_Account_Balances()
                If Not RegisterFilled Then
                    Call Fill_Register()
                End If
                If Not AccountsFilled Then
                    Call Fill_Accounts()
                End If
                If Not BudgetsFilled Then
                    Call Fill_Budgets()
                End If
                If Not TransactionTypesFilled Then
                    Call Fill_TransTypes()
                End If
                Call Account_Balances_Load()
        End Select
    End Sub
#End Region
#End Region

#Region "Buttonbar"
#Region "Show/hide"
    ''' <summary>
    ''' Changes the bar only when value differs from ShowNav, so it must run before ShowNav is
    ''' updated. A shown bar is brought to the front, and a hidden one is sent to the back.
    ''' </summary>
    Private Sub ShowNavPanel(ByVal value As Boolean)

        If Not ShowNav = value Then
            If value = True Then
                NavPan.Visible = True
                NavPan.BringToFront()
            Else
                NavPan.Visible = False
                NavPan.SendToBack()
            End If
        End If

    End Sub

#End Region

#Region "ButtonManagement"

    Private Sub TrBtn_Click() Handles TrBtn.Click
        Call OpenForm(FormID.Transaction_Types, True)

    End Sub
    Private Sub JfBtn_Click() Handles JfBtn.Click
        Call OpenForm(FormID.Register, True)
    End Sub
    Private Sub AccBtn_Click() Handles AccBtn.Click
        Call OpenForm(FormID.Accounts, True)
    End Sub
    Private Sub BudBtn_Click() Handles BudBtn.Click
        Call OpenForm(FormID.Budgets, True)
    End Sub

    Private Sub Acc1Btn_Click() Handles Acc1Btn.Click
        Call OpenForm(FormID.Account_1_1, True)
    End Sub
    Private Sub BudRepBtn_Click() Handles BudRepBtn.Click
        ' Opens the budgets report choice menu instead of a view. With BudRepBtn at x 110 and
        ' NavPan at y 226, the point is (110, 199), 27 pixels above the bar.
        Me.CatRevMenu.Show(New Control, New Point(BudRepBtn.Left, NavPan.Top - 27))
    End Sub

    Private Sub ABRepBtn_Click() Handles ABRepBtn.Click
        Call OpenForm(FormID.Account_Balances, True)
    End Sub

#End Region

#End Region

#Region "StartupData"
    ''' <summary>
    ''' Reads the start view from the Startup registry value and checks the matching startup menu
    ''' item. A missing value, a missing key, or text that CInt cannot convert all give
    ''' FormID.Register.
    ''' </summary>
    Private Function DetermineStartup() As Integer
        Dim Startup As Integer = FormID.Register
        Try
            Dim RegKey As OpenNETCF.Win32.RegistryKey
            RegKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\EVRAFEN\EvtaVan", True)
            If RegKey.GetValue("Startup") = Nothing Then
                Startup = FormID.Register
                Exit Try
            Else
                ' WriteStartup stores the value as text, so it is converted back with CInt here.
                Startup = CInt(RegKey.GetValue("Startup"))
            End If

            RegKey.Dispose()

        Catch ex As Exception
            Startup = FormID.Register
        End Try

        ' Exactly one of the four startup items ends up checked. A stored value outside these four
        ' cases is still returned, but it leaves the check marks as they were.
        Select Case Startup

            Case FormID.Transaction_Types
                TransTpesStp.Checked = True
                RegisterStp.Checked = False
                AccountsStp.Checked = False
                CategoriesStp.Checked = False
            Case FormID.Register
                RegisterStp.Checked = True
                TransTpesStp.Checked = False
                AccountsStp.Checked = False
                CategoriesStp.Checked = False
            Case FormID.Accounts
                AccountsStp.Checked = True
                RegisterStp.Checked = False
                TransTpesStp.Checked = False
                CategoriesStp.Checked = False
            Case FormID.Budgets
                CategoriesStp.Checked = True
                AccountsStp.Checked = False
                RegisterStp.Checked = False
                TransTpesStp.Checked = False
        End Select


        Return Startup
    End Function

    ''' <summary>
    ''' Saves the start view as a string. CreateSubKey makes sure the key exists before it is
    ''' reopened writable. Registry errors are shown in a message box, not raised.
    ''' </summary>
    Private Sub WriteStartup(ByVal Startup As Integer)
        Try
            Dim RegKey As OpenNETCF.Win32.RegistryKey
            RegKey = OpenNETCF.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\EVRAFEN\EvtaVan")
            RegKey = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\EVRAFEN\EvtaVan", True)
            RegKey.SetValue("Startup", CStr(Startup))
            RegKey.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Each startup handler writes its view, then calls DetermineStartup only to move the check
    ''' mark, and the returned view is ignored. If the write failed, the marks show the value still
    ''' stored.
    ''' </summary>
    Private Sub RegisterStp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RegisterStp.Click
        Call WriteStartup(FormID.Register)
        Call DetermineStartup()
    End Sub

    Private Sub TransTpesStp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TransTpesStp.Click
        Call WriteStartup(FormID.Transaction_Types)
        Call DetermineStartup()
    End Sub

    Private Sub AccountsStp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AccountsStp.Click
        Call WriteStartup(FormID.Accounts)
        Call DetermineStartup()
    End Sub

    Private Sub CategoriesStp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CategoriesStp.Click
        Call WriteStartup(FormID.Budgets)
        Call DetermineStartup()
    End Sub

#End Region

#Region "Menu"
    ''' <summary>
    ''' These menu items open the same views as the bar buttons.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Call OpenForm(FormID.Budgets, True)
    End Sub
    Private Sub MenuItem15_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem15.Click
        Call OpenForm(FormID.Accounts, True)
    End Sub

    Private Sub MenuItem16_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem16.Click
        Call OpenForm(FormID.Transaction_Types, True)
    End Sub

    Private Sub MenuItem17_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem17.Click
        Call OpenForm(FormID.Register, True)
    End Sub

    Private Sub MenuItem20_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem20.Click
        Call OpenForm(FormID.Account_1_1, True)
    End Sub

    Private Sub MenuItem21_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem21.Click
        Call OpenForm(FormID.Account_Balances, True)
    End Sub

    ''' <summary>
    ''' CatRevAcc and MenuItem6 set ShowTransactions False, and CatRevTr sets it True. The flag is
    ''' set before OpenForm because Activate_Deactivate passes it to RP_Budgets_Load. When the
    ''' report is already open, OpenForm would not rebuild it, so the refresh method runs instead.
    ''' </summary>
    Private Sub CatRevAcc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CatRevAcc.Click
        ShowTransactions = False
        If FormActive <> "RP_Budgets" Then
            Call OpenForm(FormID.RP_Budgets, True)
        Else
            Call BtnBudRefresh_Click()
        End If

    End Sub
    Private Sub CatRevTr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CatRevTr.Click
        ShowTransactions = True
        If FormActive <> "RP_Budgets" Then
            Call OpenForm(FormID.RP_Budgets, True)
        Else
            Call BtnBudRefresh_Click()
        End If
    End Sub

    Private Sub MenuItem6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        ShowTransactions = False
        If FormActive <> "RP_Budgets" Then
            Call OpenForm(FormID.RP_Budgets, True)
        Else
            Call BtnBudRefresh_Click()
        End If
    End Sub
#End Region

End Class
