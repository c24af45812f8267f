' Part of the main form that edits payment-journal entries, lists accounts, adds and edits
' accounts, and builds the budget grid, all against a SQL Server CE database through the shared
' CnSQL connection. Each database routine opens CnSQL, runs its commands and closes it in Finally,
' so none of them can be called while another holds the connection open. Clicking an account line
' stores its AccID in SelAccLine and shows a context menu whose items open the register, report,
' edit or add screens or delete the account. Save buttons choose their action from the FormActive
' string, and after a write the register or account data is refilled and a screen reopened. The
' NegPos check box is shared by both the journal and account screens, and checked always means a
' positive amount.
Imports System.Reflection
Imports System.Data.SqlServerCe
Imports System.IO.Path
Imports OpenNETCF
Imports DalneRio

Partial Public Class FrmMain
    Inherits Form

#Region "Class Variables"

#End Region

#Region " Payment Journal "
    ''' <summary>
    ''' Rewrites the selected register row (RegID from JFGrid.LineDataIndex) with the picked date,
    ''' transaction type, signed sum and AccountSelected, then refreshes the register and returns to
    ''' it.
    ''' </summary>
    Private Sub JF_EditRecord()
        ' MJF is handled WithEvents (see MJF_Data_Error), so assigning a new Transaction here
        ' moves the Data_Error handler to the new instance.
        MJF = New EVRAFEN.Utilities.Transaction
        Dim sum As String
        Dim JFDate As String
        Dim sql As String
        Try
            CnSQL.Open()

            ' Invariant culture keeps the date as e.g. "03/07/24" whatever the device locale,
            ' matching the literal that CONVERT(DATETIME, ...) parses below.
            JFDate = pickStAR.Value.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture)
            Try
                MJF.Trans = CType(TransCmb.SelectedItem, EVRAFEN.Utilities.ListItem).ID

            Catch ex As Exception
                ' With no item selected, the cast fails and the type becomes -1.
                MJF.Trans = -1
            End Try

            If MJF.isError Then
                ' Exit Sub inside Try still runs Finally, so the connection is closed, but the
                ' register refresh and screen change after End Try are skipped and the user stays
                ' on the entry screen.
                Exit Sub
            End If

            Dim PMCmd As SqlCeCommand
            Dim PMRead As SqlCeDataReader
            sql = "SELECT TransType FROM TblTransactionTypes WHERE TransID=" & MJF.Trans
            PMCmd = New SqlCeCommand(sql, CnSQL)
            PMRead = PMCmd.ExecuteReader()

            ' The sign depends on the type's TransType. For type 1 with NegPos checked, "12.50"
            ' stays "12.50" and unchecked gives "-12.50". For other types the meaning is inverted
            ' and any typed minus is stripped first: checked gives "-12.50", unchecked "12.50". If
            ' no row matches, sum is never assigned.
            While PMRead.Read
                If PMRead("TransType") = 1 Then
                    If NegPos.Checked Then
                        sum = SumTxt.Text
                    Else
                        sum = "-" & SumTxt.Text
                    End If
                Else
                    If NegPos.Checked Then
                        sum = "-" & Replace(SumTxt.Text, "-", "")
                    Else
                        sum = Replace(SumTxt.Text, "-", "")
                    End If
                End If
            End While

            PMRead.Close()
            PMCmd.Dispose()

            ' The value is built into the SQL text with single quotes doubled. JFDate and the two
            ' integer values need no quoting, since they come from the picker and integer IDs.
            sql = "UPDATE TblRegister SET Dte=CONVERT(DATETIME, '" & JFDate & _
                    "'), TransactionType=" & MJF.Trans & _
                    ", FldSum=CONVERT(MONEY, '" & Replace(sum, "'", "''") & "')" & _
                    ", AccountID=" & AccountSelected & _
                    " WHERE RegID = " & JFGrid.LineDataIndex

            PMCmd = New SqlCeCommand(sql, CnSQL)
            PMCmd.ExecuteNonQuery()
            PMCmd.Dispose()

        Catch ex As SqlCeException
            MsgBox("SQL: " & ex.Message)
        Catch ex As Exception
            MsgBox("GENERAL: " & ex.Message)
        Finally
            CnSQL.Close()
        End Try
        ' This runs even after a caught SQL or general error, so the user returns to the register
        ' either way.
        Register_Clear()
        Fill_Register()
        OpenForm(FormID.Register, True)
    End Sub 'JF_EditRecord

#Region "Events"
    ''' <summary>
    ''' Only the two journal screen names are handled, and any other FormActive value leaves just
    ''' the "Saving..." status. The date is copied to SelectedDate before JF_AddRecord runs.
    ''' </summary>
    Private Sub BtnJFSave_Click() Handles BtnJFSave.Click
        StB.Text = "Saving..."
        Select Case FormActive
            Case "pJF_AddEntry"
                SelectedDate = pickStAR.Value
                JF_AddRecord()
            Case "pJF_EditEntry"
                JF_EditRecord()
        End Select
    End Sub

    Private Sub BtnJFCancel_Click() Handles BtnJFCancel.Click
        OpenForm(FormID.Register, True)
    End Sub

    Private Sub C_Button_Click() Handles C_Button.Click
        ' DecimalPart is cleared before the text is reset so the numeric box starts entry from the
        ' whole-number part.
        SumTxt.DecimalPart = False
        SumTxt.Text = "0.00"
        SumTxt.Focus()
    End Sub

    ''' <summary>
    ''' Raised by the Transaction object in MJF, and shown as a warning box.
    ''' </summary>
    Private Sub MJF_Data_Error(ByVal MsgStr As String) Handles MJF.Data_Error
        MessageBox.Show(MsgStr, "Money Expert", _
        MessageBoxButtons.OK, MessageBoxIcon.Warning, _
        MessageBoxDefaultButton.Button1)
    End Sub
#End Region
#Region "Design"
#End Region

#End Region

#Region " Accounts "


    ''' <summary>
    ''' The caption follows the state so the user sees which sign applies: "Pos" when checked, "Neg"
    ''' when not.
    ''' </summary>
    Private Sub NegPos_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NegPos.CheckedChanged
        If NegPos.Checked Then
            NegPos.Text = "Pos"
        Else
            NegPos.Text = "Neg"
        End If
    End Sub


#Region " First screen "

#Region "Design"
#End Region


    ''' <summary>
    ''' Builds the account grid once, filling the working panel pWork (240 x 213). Rows are loaded
    ''' later by Accounts_Load.
    ''' </summary>
    Private Sub Create_Accounts()
        AccGrid = New DalneRio.EVRAFEN.Controls.CustomizedGrid.MySuperGrid(15)
        AccGrid.Bounds = New Rectangle(0, 0, 240, 213)
        AccGrid.LineColor = Color.MistyRose
        AccGrid.AlternateLineColor = Color.LightCoral
        AccGrid.TextColor = Color.Black
        AccGrid.SelTextColor = Color.White
        AccGrid.SelColor = Color.DarkRed

        AccGrid.Parent = pWork

    End Sub


    ''' <summary>
    ''' Reloads every account sorted by description into AccGrid and reselects the row whose AccID
    ''' equals SelAccLine. If none matches, SLine is set to -1 and nothing is selected.
    ''' </summary>
    Private Sub Accounts_Load()
        Dim tmpCmd As SqlCeCommand
        Dim tmpDataRead As SqlCeDataReader
        Dim tmpCount As Integer
        Dim tmpSelectedLine As Integer = -1
        Try
            CnSQL.Open()

            Dim sQuery = "SELECT * FROM TblAccounts ORDER BY AccDescr"

            tmpCmd = New SqlCeCommand(sQuery, CnSQL)

            tmpDataRead = tmpCmd.ExecuteReader
            AccGrid.Clear()
            ' The two column widths, 170 + 53 = 223, fit inside the 240-pixel grid.
            AccGrid.AddColumn(GetControlText("FrmMain", "AccGridDescr", CurrentLang), 170)
            AccGrid.AddColumn(GetControlText("FrmMain", "AccGridOpBal", CurrentLang), 53)

            tmpCount = 0
            Do While tmpDataRead.Read
                ' The AccID is stored as the line's data index, which is what LineDataIndex
                ' returns to the click, edit, delete and open handlers.
                AccGrid.AddLine(tmpCount, CInt(tmpDataRead("AccID")))
                AccGrid.AddItem(CStr(tmpDataRead("AccDescr")), 0, tmpCount, False)

                ' Format "N" shows the balance with group separators and two decimals, e.g. 1234.5
                ' as "1,234.50", which OpenEditAccount later parses back through
                ' NumberToNumbTxtBox.
                AccGrid.AddItem(Format(tmpDataRead("OpBal"), "N"), 1, tmpCount, False)
                If tmpDataRead("AccID") = SelAccLine Then
                    tmpSelectedLine = tmpCount
                End If
                tmpCount += 1
            Loop
            tmpDataRead.Close()
            tmpCmd.Dispose()
            AccGrid.SLine = tmpSelectedLine
        Catch ex As SqlCeException
            MsgBox(ex.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CnSQL.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Asks for confirmation, with No as the default button, then removes the selected account, its
    ''' register rows and recurring entries, and refreshes every dependent view.
    ''' </summary>
    Private Sub DeleteAccount(ByVal sender As Object, ByVal e As EventArgs)
        If MessageBox.Show(GetControlText("FrmMain", "MsgDelAcc", CurrentLang), "Money Expert", _
            MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Dim tmpCmd As SqlCeCommand
            Dim tmpTrans As SqlCeTransaction
            Dim AccNumber As Integer

            Dim TransferRows() As DataRow
            Dim SingleRow As DataRow
            Dim OtherSQLCmd As String

            AccNumber = AccGrid.LineDataIndex
            Try
                CnSQL.Open()
                'First Delete All Transfers to this account
                TransferRows = Ds.Tables("TblRegister").Select("AccountID = " & AccNumber & " AND TransferID <> 0")
                For Each SingleRow In TransferRows
                    ' These transfer deletes run before the transaction starts, so a later
                    ' rollback does not restore them.
                    OtherSQLCmd = "DELETE FROM TblRegister WHERE TransferID = " & SingleRow("TransferID")
                    tmpCmd = New SqlCeCommand(OtherSQLCmd, CnSQL)
                    tmpCmd.ExecuteNonQuery()
                    tmpCmd.Dispose()
                Next
                'Then delete all payments and Account
                tmpTrans = CnSQL.BeginTransaction()
                tmpCmd = New SqlCeCommand
                tmpCmd.Connection = CnSQL
                tmpCmd.Transaction = tmpTrans
                OtherSQLCmd = "DELETE FROM TblRegister WHERE AccountID=" & AccNumber
                tmpCmd.CommandText = OtherSQLCmd
                tmpCmd.ExecuteNonQuery()

                OtherSQLCmd = "DELETE FROM TblAccounts WHERE AccID=" & AccNumber

                tmpCmd.CommandText = OtherSQLCmd
                tmpCmd.ExecuteNonQuery()

                OtherSQLCmd = "DELETE FROM TblRecurrings WHERE DebetID=" & AccNumber & " OR CreditID=" & AccNumber
                tmpCmd.CommandText = OtherSQLCmd
                tmpCmd.ExecuteNonQuery()

                tmpTrans.Commit()
                tmpCmd.Dispose()
            Catch ex As SqlCeException
                MsgBox(ex.Message)
                Try
                    tmpTrans.Rollback()
                Catch exinner As Exception
                    MsgBox(exinner.Message)
                End Try
            Finally
                If tmpTrans IsNot Nothing Then tmpTrans.Dispose()
                If tmpCmd IsNot Nothing Then tmpCmd.Dispose()
                CnSQL.Close()
            End Try

            ' Resetting SelAccLine to 0 means Accounts_Load selects no row unless an account has
            ' AccID 0.
            SelAccLine = 0
            Register_Clear()
            Fill_Register()
            Accounts_Clear()
            Fill_Accounts()
            Accounts_Load()
        End If
    End Sub

    ''' <summary>
    ''' Switches to the edit screen, then copies the selected row's description and opening balance
    ''' into the text boxes. A True BoolValue from NumberToNumbTxtBox unchecks NegPos so the balance
    ''' shows as negative.
    ''' </summary>
    Private Sub OpenEditAccount(ByVal sender As Object, ByVal e As EventArgs)
        OpenForm(FormID.Edit_Account, False)
        SelAccLine = AccGrid.LineDataIndex
        OpBalTxt.Text = NumberToNumbTxtBox(AccGrid.SelectedItemValue(1)).Value
        If NumberToNumbTxtBox(AccGrid.SelectedItemValue(1)).BoolValue Then
            NegPos.Checked = False
        End If

        Try
            OpBalTxt.DecimalPart = False
            AccTxt.Text = AccGrid.SelectedItemValue(0)

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' SelAccLine is zeroed so no account row is preselected when the list is shown again.
    ''' </summary>
    Private Sub OpenNewAccount(ByVal sender As Object, ByVal e As EventArgs)
        SelAccLine = 0
        OpenForm(FormID.Add_Account, False)
        AccTxt.Text = ""
    End Sub
    Private Sub OpenRegister(ByVal sender As Object, ByVal e As EventArgs)
        ' AccountSelected is the shared account ID that JF_EditRecord writes as the register row's
        ' AccountID.
        AccountSelected = AccGrid.LineDataIndex
        OpenForm(FormID.Register, True)
    End Sub
    Private Sub OpenReport(ByVal sender As Object, ByVal e As EventArgs)
        AccountSelected = AccGrid.LineDataIndex
        OpenForm(FormID.Account_1_1, True)
    End Sub

    ''' <summary>
    ''' e.Y is relative to the grid, which sits at the top of pWork, so pWork.Top is added to place
    ''' the menu in form coordinates.
    ''' </summary>
    Private Sub AccGrid_LineClick(ByVal e As System.Windows.Forms.MouseEventArgs) Handles AccGrid.LineClick
        SelAccLine = AccGrid.LineDataIndex
        MPS.X = e.X
        MPS.Y = e.Y + pWork.Top
        AccGridContextMenu_Show()
    End Sub


    ''' <summary>
    ''' Builds a new context menu on every click: New, Edit, a View submenu with register and
    ''' review, and Delete. Handlers are attached to these new items only, so they do not pile up
    ''' across clicks.
    ''' </summary>
    Private Sub AccGridContextMenu_Show()

        Dim tmpContextMenu As New ContextMenu
        Dim tmpMenuItem As New System.Windows.Forms.MenuItem

        tmpMenuItem.Text = GetControlText("FrmMain", "CNitemNew", CurrentLang)
        AddHandler tmpMenuItem.Click, AddressOf OpenNewAccount
        tmpContextMenu.MenuItems.Add(tmpMenuItem)

        tmpMenuItem = New System.Windows.Forms.MenuItem
        tmpMenuItem.Text = GetControlText("FrmMain", "CNitemEdit", CurrentLang)
        AddHandler tmpMenuItem.Click, AddressOf OpenEditAccount
        tmpContextMenu.MenuItems.Add(tmpMenuItem)

        tmpMenuItem = New System.Windows.Forms.MenuItem
        tmpMenuItem.Text = GetControlText("FrmMain", "CNitemViewIn", CurrentLang)
        Dim vMenuItem As New System.Windows.Forms.MenuItem
        vMenuItem.Text = GetControlText("FrmMain", "CNitemTrReg", CurrentLang)
        AddHandler vMenuItem.Click, AddressOf OpenRegister
        tmpMenuItem.MenuItems.Add(vMenuItem)
        vMenuItem = New System.Windows.Forms.MenuItem
        vMenuItem.Text = GetControlText("FrmMain", "CNitemAccRev", CurrentLang)
        AddHandler vMenuItem.Click, AddressOf OpenReport
        tmpMenuItem.MenuItems.Add(vMenuItem)
        tmpContextMenu.MenuItems.Add(tmpMenuItem)

        tmpMenuItem = New System.Windows.Forms.MenuItem
        tmpMenuItem.Text = GetControlText("FrmMain", "CNitemDel", CurrentLang)
        AddHandler tmpMenuItem.Click, AddressOf DeleteAccount
        tmpContextMenu.MenuItems.Add(tmpMenuItem)
        ' Menus for lower lines are moved up 40 pixels. For example, e.Y 190 with pWork.Top 26
        ' gives Y 216, so the menu opens at 176.
        If MPS.Y > 200 Then
            MPS.Y = MPS.Y - 40
        End If
        tmpContextMenu.Show(New Control, New Point(MPS.X, MPS.Y))
    End Sub

#End Region

#Region " Add Account "

#Region "Design"
#End Region

    ''' <summary>
    ''' Lays out the add/edit account screen on pWork by moving one point. From (0,13) it goes to
    ''' (17,31) for the labels, and the text boxes start at X 94. The account box spans 94 to 224,
    ''' the balance box 94 to 164, the clear button 164 to 184 and NegPos from 186. The buttons then
    ''' sit at X 32 and 130 on Y 106.
    ''' </summary>
    Private Sub Create_Add_Account()

        Dim tmpAccLoc As New System.Drawing.Point(0, 13)
        tmpAccLoc.X += 17

        tmpAccLoc.Y += 18
        PnlS1 = New Panel()
        ' The red panels sit behind the labels and the clear button, framing them in red.
        PnlS1.BackColor = Color.Red
        PnlS1.Bounds = New Rectangle(tmpAccLoc.X, tmpAccLoc.Y, 77, 20)

        PnlS1.Parent = pWork
        AccLab = New Label()
        AccLab.Bounds = New Rectangle(0, 0, 77, 20)
        AccLab.Text = GetControlText("FrmMain", "AccLab", CurrentLang)
        AccLab.ForeColor = System.Drawing.Color.Black
        AccLab.TextAlign = ContentAlignment.TopRight
        AccLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        AccLab.Parent = PnlS1

        tmpAccLoc.Y += 25

        PnlS2 = New Panel()
        PnlS2.BackColor = Color.Red
        PnlS2.Bounds = New Rectangle(tmpAccLoc.X, tmpAccLoc.Y, 77, 20)
        PnlS2.Parent = pWork

        OpBalLab = New Label()
        OpBalLab.Bounds = New Rectangle(0, 0, 77, 20)
        OpBalLab.Text = GetControlText("FrmMain", "OpBalLab", CurrentLang)
        OpBalLab.ForeColor = System.Drawing.Color.Black
        OpBalLab.TextAlign = ContentAlignment.TopRight
        OpBalLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        OpBalLab.Parent = PnlS2

        tmpAccLoc.X += 77
        tmpAccLoc.Y -= 25

        AccTxt = New TextBox()
        AccTxt.Bounds = New Rectangle(tmpAccLoc.X, tmpAccLoc.Y, 130, 20)
        AccTxt.Parent = pWork

        tmpAccLoc.Y += 25
        OpBalTxt = New DalneRio.EVRAFEN.Controls.NumericTextBox()
        OpBalTxt.Bounds = New Rectangle(tmpAccLoc.X, tmpAccLoc.Y, 70, 20)
        OpBalTxt.Parent = pWork

        tmpAccLoc.X += 70

        C_Panel = New Panel()
        C_Panel.Bounds = New Rectangle(tmpAccLoc.X, tmpAccLoc.Y, 20, 20)
        C_Panel.BackColor = Color.Red
        C_Panel.Parent = pWork

        AccC_Button = New AdvancedButton()
        AccC_Button.Bounds = New Rectangle(0, 0, 20, 20)
        AccC_Button.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.c.gif"))
        AccC_Button.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.cAlt.gif"))
        AccC_Button.Parent = C_Panel

        tmpAccLoc.X += 22

        NegPos = New CheckBox()
        NegPos.Bounds = New Rectangle(tmpAccLoc.X, tmpAccLoc.Y, 40, 20)
        NegPos.Text = "Pos"
        ' Starts checked, meaning a positive amount. This same control is also read by
        ' JF_EditRecord.
        NegPos.Checked = True
        NegPos.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold)

        NegPos.Parent = pWork
        ' Moves X back from 186 to 32 for the Save button, and Y from 56 down to 106.
        tmpAccLoc.X -= 62 + 92
        tmpAccLoc.Y += 50


        BtnAccSave = New AdvancedButton()
        BtnAccSave.Bounds = New Rectangle(tmpAccLoc.X, tmpAccLoc.Y, 78, 23)
        BtnAccSave.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.SveAcc.gif"))
        BtnAccSave.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.SveAccOn.gif"))
        BtnAccSave.Parent = pWork

        tmpAccLoc.X += 98
        BtnAccCancel = New AdvancedButton()
        BtnAccCancel.Bounds = New Rectangle(tmpAccLoc.X, tmpAccLoc.Y, 78, 23)
        BtnAccCancel.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CncAcc.gif"))
        BtnAccCancel.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CncAccOn.gif"))
        BtnAccCancel.Parent = pWork


    End Sub

#Region "Events"
    ''' <summary>
    ''' Picks the add or edit routine from the screen name stored in FormActive. Any other value
    ''' only sets the status text.
    ''' </summary>
    Private Sub BtnAccSave_Click() Handles BtnAccSave.Click
        StB.Text = "Saving..."
        Select Case FormActive
            Case "Edit_Account"
                EditAccount()
            Case "Add_Account"
                AddAccount()
        End Select
    End Sub

    Private Sub BtnAccCancel_Click() Handles BtnAccCancel.Click
        OpenForm(FormID.Accounts, True)
    End Sub

    ''' <summary>
    ''' Validates the description, then inserts a new account with the signed opening balance.
    ''' Because validation leaves via Exit Try, the account list is refreshed and the accounts
    ''' screen reopened even when nothing was inserted.
    ''' </summary>
    Private Sub AddAccount()
        Try
            CnSQL.Open()


            Dim tmpCmd As SqlCeCommand
            Dim NewOpBal As String

            If AccTxt.Text = "" Then
                MessageBox.Show(GetControlText("FrmMain", "MsgAcDescrEmpty", CurrentLang), "Money Expert")
                Exit Try
            End If
            ' Descriptions longer than 50 characters are rejected before the insert.
            If Len(AccTxt.Text) > 50 Then
                MessageBox.Show(GetControlText("FrmMain", "MsgAcDescrMoreThan50", CurrentLang), "Money Expert")
                Exit Try
            End If

            ' Unchecked NegPos prefixes a minus, so "100.00" is stored as -100.00.
            If NegPos.Checked Then
                NewOpBal = OpBalTxt.Text
            Else
                NewOpBal = "-" & OpBalTxt.Text
            End If
            'Vnesi go
            Dim sQuery = "INSERT INTO TblAccounts (AccDescr, OpBal) VALUES('" & Replace(AccTxt.Text, "'", "''") _
                & "', CONVERT(MONEY, '" & Replace(NewOpBal, "'", "''") & "'))"
            tmpCmd = New SqlCeCommand(sQuery, CnSQL)

            tmpCmd.ExecuteNonQuery()
            tmpCmd.Dispose()

        Catch ex As SqlCeException
            MsgBox(ex.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CnSQL.Close()
        End Try
        Accounts_Clear()
        Fill_Accounts()
        OpenForm(FormID.Accounts, True)

    End Sub

    ''' <summary>
    ''' Applies the same validation and sign rules as AddAccount, but updates the row whose AccID is
    ''' the grid's current LineDataIndex rather than inserting a new one.
    ''' </summary>
    Private Sub EditAccount()
        Try
            CnSQL.Open()
            Dim tmpCmd As SqlCeCommand
            Dim NewOpBal As String

            If AccTxt.Text = "" Then
                MessageBox.Show(GetControlText("FrmMain", "MsgAcDescrEmpty", CurrentLang), "Money Expert")
                Connection.CnSQL.Close()
                Exit Try
            End If
            If Len(AccTxt.Text) > 50 Then
                MessageBox.Show(GetControlText("FrmMain", "MsgAcDescrMoreThan50", CurrentLang), "Money Expert")
                Connection.CnSQL.Close()
                Exit Try
            End If

            If NegPos.Checked Then
                NewOpBal = OpBalTxt.Text
            Else
                NewOpBal = "-" & OpBalTxt.Text
            End If
            'Vnesi go
            Dim sQuery = "UPDATE TblAccounts SET AccDescr = '" + Replace(AccTxt.Text, "'", "''") _
            + "', OpBal = CONVERT(MONEY, '" & Replace(NewOpBal, "'", "''") & "') WHERE AccID = " & AccGrid.LineDataIndex
            tmpCmd = New SqlCeCommand(sQuery, CnSQL)
            tmpCmd.ExecuteNonQuery()

            tmpCmd.Dispose()

        Catch ex As SqlCeException
            MsgBox(ex.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CnSQL.Close()
        End Try
        Accounts_Clear()
        Fill_Accounts()
        OpenForm(FormID.Accounts, True)
    End Sub

    ''' <summary>
    ''' Resets the opening balance the same way C_Button_Click resets the journal sum.
    ''' </summary>
    Private Sub AccC_Button_Click() Handles AccC_Button.Click
        OpBalTxt.DecimalPart = False
        OpBalTxt.Text = "0.00"
        OpBalTxt.Focus()
    End Sub
#End Region
#End Region

#End Region

#Region "BUDGET SECTION_Functions_&_Sub"


    ''' <summary>
    ''' Builds the budget grid at the same size as the account grid and registers its icons.
    ''' </summary>
    Private Sub Create_Budgets()
        BudGrid = New DalneRio.EVRAFEN.Controls.CustomizedGrid.MySuperGrid(15)
        BudGrid.Bounds = New Rectangle(0, 0, 240, 213)
        BudGrid.LineColor = Color.LightSkyBlue
        BudGrid.AlternateLineColor = Color.LightBlue
        BudGrid.TextColor = Color.DarkBlue
        BudGrid.Parent = pWork
        Dim nStamp1 As Integer
        ' Icons are added from index 1 to UBound - 1, so the first and last entries of DG_Icons
        ' are not registered. For example, five icons (UBound 4) add indexes 1 to 3, and with
        ' UBound below 2 none are added.
        For nStamp1 = 1 To UBound(DG_Icons) - 1
            BudGrid.AddIcon(DG_Icons(nStamp1))
        Next
    End Sub


#End Region

End Class
