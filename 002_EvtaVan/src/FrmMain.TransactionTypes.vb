' Manages the transaction-type list and its entry form, and also holds helpers for the journal
' grid, the selected account and the display period. TransactionsTypes_load joins types with their
' budgets into MyGrid. A line click opens a context menu whose items lead to new, edit and delete.
' The entry form's name text and two combos are checked through MTR and saved with INSERT or
' UPDATE, chosen by FormActive. One connection, CnSQL, is opened and closed around each database
' step, and SelTrLine carries the chosen line's TransID between these methods. When the form was
' opened from another form, inCall and InCallFormData hold that form's values so they can be
' restored on return.
Option Strict Off
Option Explicit On

Imports OpenNETCF.Data
Imports DalneRio.EVRAFEN.Controls


Imports OpenNETCF.Win32
Imports System.Windows.Forms
Imports System.Data.SqlServerCe
Imports System.Drawing
Imports EvtaVan.EVRAFEN.Utilities
Imports EvtaVan.EVRAFEN.Controls

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Declares"


#End Region


#Region "Combo Box Methodes"

    ''' <summary>
    ''' Rebuilds the budget combo with the plain string "Add new" at index 0, followed by one
    ''' ListItem per budget sorted by description. Real budgets therefore start at index 1, which
    ''' TrType_AddNew and the edit search depend on. Errors are shown in a message box, and the
    ''' connection is closed in every case.
    ''' </summary>
    Private Sub Populate_BudCmb()

        Dim li As ListItem
        Dim cmd As SqlCeCommand
        Dim reader As SqlCeDataReader
        Dim Query As String = "SELECT * FROM TblBudgets ORDER BY BudDescr"

        Try
            CnSQL.Open()
            BudCmb.Items.Clear()
            cmd = New SqlCeCommand(Query, CnSQL)
            reader = cmd.ExecuteReader
            BudCmb.Items.Add("Add new")
            While reader.Read
                li = New ListItem(CStr(reader("BudDescr")), CInt(reader("BudID")))
                BudCmb.Items.Add(li)
            End While
            reader.Close()
            cmd.Dispose()
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            CnSQL.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Fills the type combo with three ListItems whose IDs are 1, 2 and 3. These IDs are what
    ''' TransType stores, and TransactionsTypes_load maps them back to the same localized texts.
    ''' </summary>
    Private Sub Populate_TypeCmb()

        Try
            TypeCmb.Items.Clear()
            Dim li As ListItem = New ListItem(GetControlText("FrmMain", "TypeInc", CurrentLang), 1)
            TypeCmb.Items.Add(li)
            li = New ListItem(GetControlText("FrmMain", "TypeExp", CurrentLang), 2)
            TypeCmb.Items.Add(li)
            li = New ListItem(GetControlText("FrmMain", "TypeTrans", CurrentLang), 3)
            TypeCmb.Items.Add(li)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

#End Region


#Region "Input Processing Methodes"

    ''' <summary>
    ''' FormActive picks the save path; any other value changes only the status text.
    ''' </summary>
    Private Sub BtnTrSave_Click() Handles BtnTrSave.Click

        StB.Text = "Saving..."

        Select Case FormActive
            Case Is = "Edit_Transaction"
                EditTransactionType()
            Case Is = "Add_Transaction"
                AddTransactionType()
        End Select

    End Sub

    ''' <summary>
    ''' When the entry form was opened from another form, control returns there and that form's
    ''' fields are refilled from InCallFormData. A ComboOne of 1 restores the checked "Pos" state,
    ''' and any other value restores "Neg". Otherwise the type list is shown again.
    ''' </summary>
    Private Sub BtnTrCancel_Click() Handles BtnTrCancel.Click

        If inCall = True Then
            inCall = False
            OpenForm(Me.InCallFormData.CallingFormID, False)
            'Return data to the string input
            BudCmb.SelectedIndex = -1
            ' The budget list is rebuilt so that a budget added during the detour appears.
            Populate_BudCmb()
            SumTxt.Text = InCallFormData.FieldTwo
            Dim pickedDte As DateTime = InCallFormData.FieldDte
            pickStAR.Value = pickedDte
            If InCallFormData.ComboOne = 1 Then
                NegPos.Checked = True
                NegPos.Text = "Pos"
            Else
                NegPos.Checked = False
                NegPos.Text = "Neg"
            End If
        Else
            OpenForm(FormID.Transaction_Types, True)
        End If

    End Sub


#Region "Transaction Type Methodes"

    ''' <summary>
    ''' Fills a new MTR from the form and checks isError after each property, stopping before any
    ''' database work once it is set. A selection that is missing or is the "Add new" string makes
    ''' the ListItem access throw, so the value falls back to -1. For example, selecting index 0
    ''' gives Budget -1.
    ''' </summary>
    Private Sub AddTransactionType()

        'This methode adds a transaction type to the database

        MTR = New TransactionType
        Try
            MTR.Name = MyTxt1.Text
            If MTR.isError = True Then
                Exit Sub
            End If
            Dim li As ListItem
            Try
                li = CType(BudCmb.SelectedItem, ListItem)
                MTR.Budget = (li).ID
            Catch ex As Exception
                MTR.Budget = -1
            End Try

            If MTR.isError = True Then
                Exit Sub
            End If
            Try
                Dim lit As ListItem
                lit = CType(TypeCmb.SelectedItem, ListItem)
                MTR.Type = lit.ID
            Catch ex As Exception
                MTR.Type = -1
            End Try
            If MTR.isError = True Then
                Exit Sub
            End If

            CnSQL.Open()
            ' The description goes in as a parameter, while budget and type are integers written
            ' into the SQL text.
            Dim Query As String = "INSERT INTO TblTransactionTypes (TransDescr, BudgetID, TransType) VALUES(?, " & CStr(MTR.Budget) & ", " & CStr(MTR.Type) & ")"
            Dim cmd As New SqlCeCommand(Query, CnSQL)
            cmd.Parameters.Add(New SqlCeParameter("TransDescr", MTR.Name))
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            CnSQL.Close()
            ' The type lists are refilled so the new name can be picked right away.
            TransTypes_Clear()
            Fill_TransTypes()
            If inCall = True Then
                inCall = False
                'Return data to the string input
                Me.InCallFormData.ComboTwo = BudCmb.SelectedIndex

                OpenForm(Me.InCallFormData.CallingFormID, False)

                PopulateLocalBudCmb()

                BudCmb.SelectedIndex = InCallFormData.ComboTwo

                ' Selects the newly saved type in the caller's TransCmb by its name.
                PointToTrDescr(MTR.Name)
                SumTxt.Text = InCallFormData.FieldTwo
                Dim pickedDte As DateTime = InCallFormData.FieldDte
                pickStAR.Value = pickedDte
                NegPos.Checked = (InCallFormData.ComboOne = 1)
            Else
                OpenForm(FormID.Transaction_Types, True)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CnSQL.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Searches TransCmb from index 1, matching each item's Value to the given text, and selects
    ''' the first match. When nothing matches, the current selection is left unchanged. With
    ''' duplicate names, the earliest one is chosen.
    ''' </summary>
    Private Sub PointToTrDescr(ByVal Descr As String)

        For i As Integer = 1 To TransCmb.Items.Count - 1
            Dim li As ListItem = CType(TransCmb.Items(i), ListItem)
            If li.Value = Descr Then
                TransCmb.SelectedIndex = i
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Uses the same checks as AddTransactionType, but updates the row whose TransID is the grid's
    ''' current line. Label 100 is reached after a failed check, after a successful save and after a
    ''' caught error, so the type list reopens in each of these cases. This path does no inCall
    ''' handling.
    ''' </summary>
    Private Sub EditTransactionType()
        MTR = New TransactionType
        Try
            MTR.Name = MyTxt1.Text
            If MTR.isError = True Then
                GoTo 100
            End If

            Dim li As ListItem
            Try
                li = CType(BudCmb.SelectedItem, ListItem)
                MTR.Budget = (li).ID
            Catch ex As Exception
                MTR.Budget = -1
            End Try

            If MTR.isError = True Then
                GoTo 100
            End If

            Dim lit As ListItem
            Try
                lit = CType(TypeCmb.SelectedItem, ListItem)
                MTR.Type = lit.ID
            Catch ex As Exception
                MTR.Type = -1
            End Try

            If MTR.isError = True Then
                GoTo 100
            End If

            CnSQL.Open()
            Dim Query As String = "UPDATE TblTransactionTypes SET TransDescr = ?, " & _
                                    "BudgetID =" & CStr(MTR.Budget) & _
                                    ",  TransType = " & CStr(MTR.Type) & _
                                    " WHERE TransID = " & CStr(MyGrid.LineDataIndex)
            Dim cmd As New SqlCeCommand(Query, CnSQL)
            cmd.Parameters.Add(New SqlCeParameter("TransDescr", MTR.Name))
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            TransTypes_Clear()
            Fill_TransTypes()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CnSQL.Close()
        End Try

100:

        OpenForm(FormID.Transaction_Types, True)

    End Sub


    ''' <summary>
    ''' Acts only when "Add new" (index 0) is picked in the budget combo. If this form was itself
    ''' opened from another form, the second slot (inCall2, InCallFormData2) is used so the first
    ''' caller's saved data survives. The calling form's ID is found by matching FormActive against
    ''' the names in Manage. The type is stored as a combo index, not an ID. The budget form is then
    ''' opened blank with image 1 selected.
    ''' </summary>
    Private Sub TrType_AddNew()

        If BudCmb.SelectedIndex = 0 Then

            If inCall = True Then
                inCall2 = True
                InCallFormData2 = New InCallFormDataTemplate

                For i As Integer = 0 To UBound(Manage) - 1
                    If Manage(i).FormName = FormActive Then
                        InCallFormData2.CallingFormID = Manage(i).Index
                        Exit For
                    End If
                Next

                InCallFormData2.FieldOne = MyTxt1.Text
                InCallFormData2.ComboOne = TypeCmb.SelectedIndex
            Else
                inCall = True
                InCallFormData = New InCallFormDataTemplate
                For i As Integer = 0 To UBound(Manage) - 1
                    If Manage(i).FormName = FormActive Then
                        InCallFormData.CallingFormID = Manage(i).Index
                        Exit For
                    End If
                Next

                InCallFormData.FieldOne = MyTxt1.Text
                InCallFormData.ComboOne = TypeCmb.SelectedIndex
            End If


            'temporarily store the data
            SelBudLine = 0
            OpenForm(FormID.Add_Budget, False)
            Me.BudTxt.Text = ""
            ImageSelect.Items.SelectedIndex = 1

        End If
    End Sub

    ''' <summary>
    ''' Shows each message from MTR's Data_Error event as an exclamation box with a single OK
    ''' button.
    ''' </summary>
    Private Sub MTR_Data_Error(ByVal MsgStr As String) Handles MTR.Data_Error
        MessageBox.Show(MsgStr, "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
    End Sub

    ''' <summary>
    ''' Builds MyGrid at 240 by 213 inside pWork, then adds DG_Icons entries from index 1 up to one
    ''' below the upper bound, in order.
    ''' </summary>
    Private Sub Create_Transaction_Types()
        'This methode creates the datagrid and applies the proper dimensions
        MyGrid = New CustomizedGrid.MySuperGrid(15)
        MyGrid.Bounds = New Rectangle(0, 0, 240, 213)
        MyGrid.LineColor = Color.LightYellow
        MyGrid.AlternateLineColor = Color.Gold
        MyGrid.TextColor = Color.DarkBlue
        MyGrid.Parent = pWork
        Dim i As Integer
        For i = 1 To UBound(DG_Icons) - 1
            MyGrid.AddIcon(DG_Icons(i))
        Next
    End Sub

#End Region

#End Region


#Region "Transaction Type"

    ''' <summary>
    ''' Because of the inner join, a type whose BudgetID has no row in TblBudgets is not listed.
    ''' Each grid row keeps its TransID as line data, which LineDataIndex later returns.
    ''' </summary>
    Private Sub TransactionsTypes_load()

        Dim LineSel As Integer = -1

        Try
            CnSQL.Open()

            Dim Query As String = "SELECT a.TransID, a.TransDescr, a.TransType, b.IconID FROM TblTransactionTypes a INNER JOIN TblBudgets b ON a.BudgetID = b.BudID ORDER BY a.TransDescr"
            Dim Cmd As New SqlCeCommand(Query, CnSQL)
            Dim Reader As SqlCeDataReader
            Reader = Cmd.ExecuteReader
            MyGrid.Clear()

            'add columns
            MyGrid.AddColumn(GetControlText("FrmMain", "TrGrCat", CurrentLang), 36)
            MyGrid.AddColumn(GetControlText("FrmMain", "TrGrDscr", CurrentLang), 141)
            MyGrid.AddColumn(GetControlText("FrmMain", "TrGrType", CurrentLang), 46)
            Dim i As Integer = 0
            While Reader.Read
                MyGrid.AddLine(i, CType(Reader("TransID"), Integer))
                ' Column 0 gets the budget's IconID, passed with True, unlike the two text
                ' columns.
                MyGrid.AddItem(CStr(Reader("IconID")), 0, i, True)
                MyGrid.AddItem(CType(Reader("TransDescr"), String), 1, i, False)
                ' A TransType outside 1 to 3 leaves the type column of that row empty.
                If Reader("TransType") = 1 Then
                    MyGrid.AddItem(GetControlText("FrmMain", "TypeInc", CurrentLang), 2, i, False)
                ElseIf Reader("TransType") = 2 Then
                    MyGrid.AddItem(GetControlText("FrmMain", "TypeExp", CurrentLang), 2, i, False)
                ElseIf Reader("TransType") = 3 Then
                    MyGrid.AddItem(GetControlText("FrmMain", "TypeTrans", CurrentLang), 2, i, False)
                End If
                If Reader("TransID") = SelTrLine Then
                    LineSel = i
                End If
                i = i + 1
            End While
            Reader.Close()
            Cmd.Dispose()

            ' Reselects the row whose TransID equals SelTrLine. When no row matches, for example
            ' with SelTrLine 0, LineSel stays -1.
            MyGrid.SLine = LineSel

        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            CnSQL.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Runs only after Yes in a confirmation whose default button is No. Register rows, the type
    ''' itself and recurring entries for that TransID are deleted in one transaction, so an
    ''' SqlCeException on any of the three rolls back all of them. The lists are refreshed
    ''' afterwards either way.
    ''' </summary>
    Private Sub DeleteTransactionType(ByVal sender As Object, ByVal e As System.EventArgs)

        If MessageBox.Show(GetControlText("FrmMain", "MsgDelTrType", CurrentLang), "Money Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

            Dim MyTrCommand As SqlCeCommand
            Dim MyTrTransaction As SqlCeTransaction
            Dim delID As Integer = MyGrid.LineDataIndex

            Try
                CnSQL.Open()

                MyTrTransaction = CnSQL.BeginTransaction
                MyTrCommand = New SqlCeCommand
                MyTrCommand.Connection = CnSQL
                MyTrCommand.Transaction = MyTrTransaction

                Dim Query As String = "DELETE FROM TblRegister WHERE TransactionType=" & CStr(delID)
                MyTrCommand.CommandText = Query
                MyTrCommand.ExecuteNonQuery()

                Query = "DELETE FROM TblTransactionTypes WHERE TransID=" & CStr(delID)
                MyTrCommand.CommandText = Query
                MyTrCommand.ExecuteNonQuery()

                Query = "DELETE FROM TblRecurrings WHERE RecTransactionTypeID=" & CStr(delID)
                MyTrCommand.CommandText = Query
                MyTrCommand.ExecuteNonQuery()

                MyTrTransaction.Commit()
                MyTrCommand.Dispose()

            Catch ex As SqlCeException
                MsgBox(ex.Message)
                Try
                    MyTrTransaction.Rollback()
                Catch ex2 As Exception
                    MsgBox(ex2.Message)
                End Try
            Finally
                If MyTrTransaction IsNot Nothing Then MyTrTransaction.Dispose()
                If MyTrCommand IsNot Nothing Then MyTrCommand.Dispose()
                CnSQL.Close()
            End Try

            ' Cleared so the reloaded grid selects no line.
            SelTrLine = 0
            Register_Clear()
            Fill_Register()
            TransTypes_Clear()
            Fill_TransTypes()
            TransactionsTypes_load()

        End If

    End Sub

    ''' <summary>
    ''' Copies the selected line into the edit form: the name comes from grid column 1, and the
    ''' budget is read from the database. If no budget row is found, SelBudId stays 0.
    ''' </summary>
    Private Sub OpenEditTransactionType(ByVal sender As Object, ByVal e As System.EventArgs)
        SelTrLine = MyGrid.LineDataIndex
        OpenForm(FormID.Edit_Transaction, False)

        CnSQL.Open()


        'fill in the text box and selected the correct combos
        MyTxt1.Text = CStr(MyGrid.SelectedItemValue(1))

        'first fetch the budget belonging to this line
        Dim Query As String = "SELECT a.BudID FROM TblBudgets a INNER JOIN TblTransactionTypes b ON a.BudID = b.BudgetID WHERE b.TransID=" & Str(MyGrid.LineDataIndex)
        Dim cmd As New SqlCeCommand(Query, CnSQL)
        Dim reader As SqlCeDataReader
        reader = cmd.ExecuteReader
        Dim SelBudId As Integer
        While reader.Read
            SelBudId = CType(reader("BudID"), Integer)
        End While
        reader.Close()
        cmd.Dispose()
        CnSQL.Close()

        'select the proper budget to display and store in combo box
        Dim SelBud As Integer
        Dim li As ListItem
        ' The search starts at 1 to skip the "Add new" string at index 0. A budget that is not
        ' listed leaves the list unchosen.
        For SelBud = 1 To BudCmb.Items.Count - 1
            li = CType(BudCmb.Items(SelBud), ListItem)
            If li.ID = SelBudId Then
                Exit For
            End If
        Next
        ' Example: with "Add new" and three budgets, Count is 4. No match ends the loop with
        ' SelBud at 4, so the guard skips it, while a match at index 2 exits with SelBud at 2.
        If SelBud < BudCmb.Items.Count Then BudCmb.SelectedIndex = SelBud

        ' The grid holds the type's display text, not its ID, so the type is found by comparing
        ' text. A text that no kind has leaves the list unchosen.
        Dim v As Integer
        For v = 0 To TypeCmb.Items.Count - 1
            li = CType(TypeCmb.Items(v), ListItem)
            If li.Value = MyGrid.SelectedItemValue(2) Then
                Exit For
            End If
        Next
        If v < TypeCmb.Items.Count Then TypeCmb.SelectedIndex = v

        ' The type cannot be changed while editing, and EditTransactionType saves the one that was
        ' preselected.
        TypeCmb.Enabled = False

    End Sub

    ''' <summary>
    ''' Resets SelTrLine and the inputs so the add form starts empty with no combo chosen.
    ''' </summary>
    Private Sub OpenNewTransactionType(ByVal sender As Object, ByVal e As System.EventArgs)
        SelTrLine = 0
        OpenForm(FormID.Add_Transaction, False)
        MyTxt1.Text = ""
        BudCmb.SelectedIndex = -1
        TypeCmb.SelectedIndex = -1
    End Sub


    ''' <summary>
    ''' Stores the click position in MPS, shifting Y by pWork.Top so the menu lines up with the
    ''' clicked line.
    ''' </summary>
    Private Sub MyGrid_LineClick(ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyGrid.LineClick
        SelTrLine = MyGrid.LineDataIndex
        MPS.X = e.X
        MPS.Y = e.Y + pWork.Top
        MyGridContextMenu_Show()

    End Sub

    ''' <summary>
    ''' Builds a new three-item menu (new, edit, delete) on every click, each item wired to its
    ''' handler.
    ''' </summary>
    Private Sub MyGridContextMenu_Show()
        Dim ContextX As New ContextMenu
        Dim NewItem As MenuItem
        NewItem = New MenuItem
        NewItem.Text = GetControlText("FrmMain", "CNitemNew", CurrentLang)
        AddHandler NewItem.Click, AddressOf OpenNewTransactionType
        ContextX.MenuItems.Add(NewItem)
        NewItem = New MenuItem
        NewItem.Text = GetControlText("FrmMain", "CNitemEdit", CurrentLang)
        AddHandler NewItem.Click, AddressOf OpenEditTransactionType
        ContextX.MenuItems.Add(NewItem)
        NewItem = New MenuItem
        NewItem.Text = GetControlText("FrmMain", "CNitemDel", CurrentLang)
        AddHandler NewItem.Click, AddressOf DeleteTransactionType
        ContextX.MenuItems.Add(NewItem)
        ' Example: a click at Y 220 shows the menu at 180, which keeps it higher on the screen.
        If MPS.Y > 200 Then
            MPS.Y = MPS.Y - 40
        End If
        ContextX.Show(New Control, New Point(MPS.X, MPS.Y))
    End Sub

#End Region


#Region "Journal"


    ''' <summary>
    ''' Builds the journal grid the same way as MyGrid, with its own colours. An error while loading
    ''' icons is shown in a message box instead of being passed on.
    ''' </summary>
    Private Sub Create_Journal_Fact()
        JFGrid = New CustomizedGrid.MySuperGrid(15)
        JFGrid.Bounds = New Rectangle(0, 0, 240, 213)
        JFGrid.LineColor = Color.LightGreen
        JFGrid.AlternateLineColor = Color.GhostWhite
        JFGrid.TextColor = Color.Black
        JFGrid.SelTextColor = Color.GhostWhite
        JFGrid.SelColor = Color.DarkGreen

        JFGrid.Parent = pWork
        Dim i As Integer
        Try
            For i = 1 To UBound(DG_Icons) - 1
                JFGrid.AddIcon(DG_Icons(i))
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try


    End Sub

#End Region

#Region "Account Methods"

    ''' <summary>
    ''' Reads AccountSelected from the registry. A missing key or a non-numeric value lands in the
    ''' Catch and gives 0. A missing value converts from Nothing, which also gives 0.
    ''' </summary>
    Private Function DetermineSelectedAccount() As Integer

        Try
            Dim oRK As RegistryKey = Registry.LocalMachine.OpenSubKey( _
            "SOFTWARE\EVRAFEN\EvtaVan", True)
            DetermineSelectedAccount = CInt(oRK.GetValue("AccountSelected"))
            oRK.Dispose()
        Catch ex As Exception
            DetermineSelectedAccount = 0
        End Try

    End Function

    ''' <summary>
    ''' CreateSubKey makes sure the key exists, then the key is reopened writable and the account is
    ''' stored as a string. DetermineSelectedAccount turns it back into a number with CInt.
    ''' </summary>
    Private Sub WriteSelectedAccount(ByVal Account As Integer)
        Try
            Dim oRk As RegistryKey = Registry.LocalMachine.CreateSubKey( _
                "SOFTWARE\EVRAFEN\EvtaVan")
            oRk.Dispose()

            oRk = Registry.LocalMachine.OpenSubKey( _
            "SOFTWARE\EVRAFEN\EvtaVan", True)
            oRk.SetValue("AccountSelected", CStr(Account))
            oRk.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

#Region "Period Management"

    ''' <summary>
    ''' Returns the stored period, using 1 when the value is missing, unreadable or 0, and checks
    ''' the matching menu item. A stored value above 3 is returned as it is and leaves the three
    ''' checks untouched.
    ''' </summary>
    Private Function DetermineDisplayPeriod() As Integer

        'Period = 1 for all
        'Period = 2 for this year
        'Period = 3 for this month

        DetermineDisplayPeriod = 1
        Try
            Dim oRK As RegistryKey = Registry.LocalMachine.OpenSubKey( _
            "SOFTWARE\EVRAFEN\EvtaVan", True)
            DetermineDisplayPeriod = CInt(oRK.GetValue("DisplayPeriod"))
            oRK.Dispose()
        Catch ex As Exception
            DetermineDisplayPeriod = 1
        End Try

        If DetermineDisplayPeriod = 0 Then
            DetermineDisplayPeriod = 1
        End If

        Select Case DetermineDisplayPeriod
            Case Is = 1
                DisplayAll.Checked = True
                DisplayYear.Checked = False
                DisplayMonth.Checked = False
            Case Is = 2
                DisplayYear.Checked = True
                DisplayAll.Checked = False
                DisplayMonth.Checked = False

            Case Is = 3
                DisplayMonth.Checked = True
                DisplayAll.Checked = False
                DisplayYear.Checked = False

        End Select

    End Function

    ''' <summary>
    ''' Writes the period the same way as WriteSelectedAccount. DetermineDisplayPeriod reads it
    ''' back, treating a 0 as 1.
    ''' </summary>
    Private Sub WriteDisplayPeriod(ByVal Period As Integer)
        Try
            Dim oRk As RegistryKey = Registry.LocalMachine.CreateSubKey( _
                "SOFTWARE\EVRAFEN\EvtaVan")
            oRk.Dispose()

            oRk = Registry.LocalMachine.OpenSubKey( _
            "SOFTWARE\EVRAFEN\EvtaVan", True)
            oRk.SetValue("DisplayPeriod", CStr(Period))
            oRk.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region


End Class
