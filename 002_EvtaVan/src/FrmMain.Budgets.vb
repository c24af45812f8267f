Imports System.Data.Common
Imports System.Data.SqlServerCe

Imports OpenNETCF.Win32

Imports System.Globalization.CultureInfo
Imports System.Threading.Thread
Imports Microsoft.WindowsCE.Forms

Imports System.Resources

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region " Budget & Category "

    Private Sub Budgets_Load()

        Dim cmdBud As SqlCeCommand
        Dim rdrBud As SqlCeDataReader

        Dim SQLstr As String

        Dim I As Integer

        ' It stays -1 when SelBudLine matches no row, and the grid then shows no selected line.
        Dim BudIndex As Integer = -1

        Try
            CnSQL.Open()

            SQLstr = "SELECT * FROM TblBudgets ORDER BY BudDescr"

            cmdBud = New SqlCeCommand(SQLstr, CnSQL)
            rdrBud = cmdBud.ExecuteReader()

            BudGrid.Clear() 'Ocisti grid po naredbi iz baze, pa ga onda ponovo puni

            ' Columns are added again after every Clear. Column 0 holds IconID and column 1
            ' BudDescr, and OpenEditBudget reads them by those indexes.
            BudGrid.AddColumn(GetControlText("FrmMain", "BudGridIcon", CurrentLang), 23)
            BudGrid.AddColumn(GetControlText("FrmMain", "BudGridDescr", CurrentLang), 200)

            I = 0

            Do While rdrBud.Read()

                ' The second argument must stay the BudID, because DeleteBudget and EditBudget use
                ' LineDataIndex as the key in their SQL.
                BudGrid.AddLine(I, CInt(rdrBud.Item("BudID")))

                BudGrid.AddItem(CStr(rdrBud.Item("IconID")), 0, I, True)
                BudGrid.AddItem(CStr(rdrBud.Item("BudDescr")), 1, I, False)

                If rdrBud.Item("BudID") = SelBudLine Then 'Vrati oznaku na zadnji selektirani bud
                    BudIndex = I
                End If

                I = I + 1
            Loop

            rdrBud.Close()
            cmdBud.Dispose()

            BudGrid.SLine = BudIndex


        Catch SQLexc As SqlCeException
            MsgBox(SQLexc.Message)
            ' Exit Try still runs Finally, so the connection is closed on every path.
            Exit Try
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CnSQL.Close()
        End Try
    End Sub

#Region " Delete Budget "

    Private Sub DeleteBudget(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If MessageBox.Show(GetControlText("FrmMain", "MsgBudDel", CurrentLang), _
                          "Money Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            'Brise budzet i sve njegove kategorije

            Dim cmdDel As SqlCeCommand
            Dim cmdTT As SqlCeCommand
            Dim rdrTT As SqlCeDataReader
            Dim SQLstr As String
            Dim Trans As SqlCeTransaction

            Dim I As Integer
            Dim TTList() As Integer

            ' LineDataIndex is read here as the BudID, because Budgets_Load stores each row's
            ' BudID as its line data.
            Dim SelBud As Integer = BudGrid.LineDataIndex 'dohvati ID selektiranog budzeta
            ' It stays -1 when the budget has no categories. TTList is then never dimensioned, so
            ' the UBound loop below must be skipped.
            Dim TTListNum As Integer = -1 'u ovaj broj se broji jel bilo ikije zapisano u registar, a ovo sluzi i za provjeriti moze li se ici dalje u bris

            ' The category IDs are read and the reader closed before the transaction begins, so
            ' every delete runs on the open connection with no reader still active.
            CnSQL.Open()

            'ovim napunis listu s id-evima svih trans objekata za ovaj bud...
            SQLstr = "SELECT * FROM TblTransactionTypes WHERE BudgetID=" & SelBud
            cmdTT = New SqlCeCommand(SQLstr, CnSQL)
            rdrTT = cmdTT.ExecuteReader

            Do While rdrTT.Read
                'TTList[i]=ID buta iz baze (znaci punis array)
                TTListNum = TTListNum + 1
                ' The array grows by one slot per row. For three categories, TTListNum ends at 2
                ' and TTList holds indexes 0 to 2.
                ReDim Preserve TTList(TTListNum)
                TTList(TTListNum) = CInt(rdrTT.Item("TransID"))
            Loop

            rdrTT.Close()
            cmdTT.Dispose()

            '------------------------------------       

            'ubaci transakciju da se svo brisanje zavrsi sigurno u potpunosti...
            Trans = CnSQL.BeginTransaction()

            'napravis sql komandu i dodjeljuje joj transakciju
            cmdDel = New SqlCeCommand()
            cmdDel.Connection = CnSQL
            cmdDel.Transaction = Trans

            Try 'brisi
                ' Register and recurring rows are deleted for each category before the categories
                ' themselves, and the categories before the budget. This way no step leaves rows
                ' pointing at a record that is already gone.
                If TTListNum <> -1 Then 'ako je registar = 0 redaka, ovaj se dio preskace...

                    For I = 0 To UBound(TTList) 'ovdje su ID-evi categorija u budgetu

                        'brise u transakcijskom retku (registru) sve zapise transakcijskog objekta (kategorije) vezan za budget
                        SQLstr = "DELETE FROM TblRegister WHERE TransactionType=" & TTList(I)
                        cmdDel.CommandText = SQLstr
                        cmdDel.ExecuteNonQuery()

                        'obrisi vezane ponavljace iz "koji se ponavljaju"
                        SQLstr = "DELETE FROM TblRecurrings WHERE RecTransactionTypeID=" & TTList(I)
                        cmdDel.CommandText = SQLstr
                        cmdDel.ExecuteNonQuery()
                    Next
                    'obrise trans objekte tj. kategorije
                    SQLstr = "DELETE FROM TblTransactionTypes WHERE BudgetID=" & SelBud
                    cmdDel.CommandText = SQLstr
                    cmdDel.ExecuteNonQuery()

                End If

                'obrisi budget
                SQLstr = "DELETE FROM TblBudgets WHERE BudID=" & SelBud
                cmdDel.CommandText = SQLstr
                cmdDel.ExecuteNonQuery()

                'ukoliko je sve proslo ok, sljaka sve u bazu
                Trans.Commit()
                cmdDel.Dispose()

            Catch SQLExc As SqlCeException
                MsgBox(SQLExc.Message)

                Try 'vraca na staro kad ima error...
                    Trans.Rollback()

                Catch exc As Exception
                    MsgBox(exc.Message)
                    Exit Try
                End Try
            Finally
                Trans.Dispose()
                cmdDel.Dispose()
                CnSQL.Close()
            End Try

            '---------------------------------------------------------
            SelBudLine = 0
            ' Every list built from budgets or categories is cleared and refilled, so none of them
            ' keeps an ID that was just deleted.
            Register_Clear()
            Fill_Register()
            TransTypes_Clear()
            Budgets_Clear()
            Fill_Budgets()
            Fill_TransTypes()
            Budgets_Load()

            'prizove sve funkcije za brisat i ponovo punit pa u ovom slucaju ne mora crashat...
        End If
    End Sub

#End Region

#Region " Context Menu "

    Private Sub OpenEditBudget(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenForm(FormID.Edit_Budget, False)
        ' It is taken from the line the user clicked, so the edited budget is re-marked when the
        ' grid reloads.
        SelBudLine = BudGrid.LineDataIndex
        Try
            BudTxt.Text = CStr(BudGrid.SelectedItemValue(1))
            ' Column 0 holds the stored IconID, which is used directly as the selector index.
            ' Populate_ImSel gives each item its icon number as key.
            DalneRio.EVRAFEN.Controls.ImageSelect.Items.SelectedIndex = CInt(BudGrid.SelectedItemValue(0))
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub OpenNewBudget(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Zero matches no BudID, so a new budget starts with no grid line marked.
        SelBudLine = 0
        OpenForm(FormID.Add_Budget, False)
        BudTxt.Text = ""

        DalneRio.EVRAFEN.Controls.ImageSelect.Items.SelectedIndex = 1
    End Sub

    Private Sub BudGrid_LineClick(ByVal e As MouseEventArgs) Handles BudGrid.LineClick
        SelBudLine = BudGrid.LineDataIndex

        '#################################################
        'Iscrtava context menu: prikazati meni uvijek na bas odredjenu lokaciju
        '#################################################

        MPS.X = e.X
        ' The click point is relative to the grid, so pWork.Top is added to place the menu at the
        ' same height on the form.
        MPS.Y = e.Y + pWork.Top

        BudGridContextMenu_Show()

    End Sub

    Private Sub BudGridContextMenu_Show()
        ' A new menu and new handlers are built on every click, so handlers never pile up on one
        ' shared menu.
        Dim BGridCNM As New ContextMenu

        Dim MenuItem As MenuItem


        MenuItem = New MenuItem
        MenuItem.Text = GetControlText("FrmMain", "CNitemNew", CurrentLang)
        AddHandler MenuItem.Click, AddressOf OpenNewBudget

        BGridCNM.MenuItems.Add(MenuItem)


        MenuItem = New MenuItem
        MenuItem.Text = GetControlText("FrmMain", "CNitemEdit", CurrentLang)
        AddHandler MenuItem.Click, AddressOf OpenEditBudget
        BGridCNM.MenuItems.Add(MenuItem)


        MenuItem = New MenuItem
        MenuItem.Text = GetControlText("FrmMain", "CNitemDel", CurrentLang)
        AddHandler MenuItem.Click, AddressOf DeleteBudget

        BGridCNM.MenuItems.Add(MenuItem)

        ' Clicks low on the screen open the menu higher up. For example, a point at Y 230 shows
        ' the menu at 190.
        If MPS.Y > 200 Then
            MPS.Y = MPS.Y - 40
        End If

        BGridCNM.Show(New Control, New Point(MPS.X, MPS.Y))
    End Sub
#End Region

#Region " Add / Edit / Save/ Cancel Budget "

#Region " Create Edit Budgets "

    Private Sub Create_Add_Budget()

        ' Worked layout: labels at (17,31) and (17,56), text box at (94,31), icon selector at
        ' (94,56), Save at (32,106), Cancel at (130,106). Each input starts where its 77-pixel
        ' label panel ends.
        Dim LeftTop As New Point(0, 13)

        LeftTop.X = LeftTop.X + 17
        LeftTop.Y = LeftTop.Y + 18

        PnlS1 = New Panel
        PnlS1.BackColor = Color.LightBlue
        PnlS1.Bounds = New Rectangle(LeftTop.X, LeftTop.Y, 77, 20)
        PnlS1.Parent = pWork

        BudLab = New Label
        BudLab.Bounds = New Rectangle(0, 0, 77, 20)
        BudLab.Text = GetControlText("FrmMain", "BudLab2", CurrentLang)
        BudLab.ForeColor = Color.DarkBlue
        BudLab.TextAlign = ContentAlignment.TopRight
        BudLab.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
        BudLab.Parent = PnlS1

        LeftTop.Y = LeftTop.Y + 25

        PnlS2 = New Panel
        PnlS2.BackColor = Color.LightBlue
        PnlS2.Bounds = New Rectangle(LeftTop.X, LeftTop.Y, 77, 20)
        PnlS2.Parent = pWork
        PicLab = New Label
        PicLab.Bounds = New Rectangle(0, 0, 77, 21)
        PicLab.Text = GetControlText("FrmMain", "PicLab", CurrentLang)
        PicLab.ForeColor = Color.DarkBlue
        PicLab.TextAlign = ContentAlignment.TopRight
        PicLab.Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
        PicLab.Parent = PnlS2

        LeftTop.X = LeftTop.X + 77
        LeftTop.Y = LeftTop.Y - 25

        BudTxt = New TextBox
        BudTxt.Bounds = New Rectangle(LeftTop.X, LeftTop.Y, 130, 20)
        BudTxt.Parent = pWork

        LeftTop.Y = LeftTop.Y + 25

        ImSel = New Global.DalneRio.EVRAFEN.Controls.ImageSelect(1)
        ImSel.Bounds = New Rectangle(LeftTop.X, LeftTop.Y, 40, 20)
        ImSel.Parent = pWork

        LeftTop.X = LeftTop.X - 62
        LeftTop.Y = LeftTop.Y + 50

        BtnBudSave = New AdvancedButton()
        BtnBudSave.Bounds = New Rectangle(LeftTop.X, LeftTop.Y, 78, 23)
        BtnBudSave.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.SveCat.gif"))
        BtnBudSave.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.SveAccOn.gif"))
        BtnBudSave.Parent = pWork

        LeftTop.X = LeftTop.X + 98

        BtnBudCancel = New AdvancedButton()
        BtnBudCancel.Bounds = New Rectangle(LeftTop.X, LeftTop.Y, 78, 23)
        BtnBudCancel.Icon = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CncCat.gif"))
        BtnBudCancel.IconOn = New Bitmap(asm.GetManifestResourceStream("EvtaVan.CncAccOn.gif"))
        BtnBudCancel.Parent = pWork

    End Sub
#End Region

#Region " Save"

    Private Sub BtnBudSave_Click() Handles BtnBudSave.Click

        StB.Text = "Saving..."

        ' Only these two values do anything. With any other FormActive the status bar keeps
        ' showing "Saving..." and nothing is saved.
        Select Case FormActive

            Case "Edit_Budget"
                EditBudget() 'provjeravaj prije nastavka

            Case "Add_Budget"
                AddBudget() 'provjeravaj prije nastavka

        End Select

    End Sub

#End Region

#Region " Cancel Budget "

    Private Sub BtnBudCancel_Click() Handles BtnBudCancel.Click

        'U SLUCAJU DA JE IZ MENIJA POZVANA FUNKCIJA AKO JE inCall 0 TO ZNACI DA ZELI IC DA PODESAVA KATEGORIJE
        'tako da ukoliko je kategorija pozvana iz reg namjesta to... ovo isto za summary i recur

        '---------------UNUTARNJI POZIV ODREDJENE FORME - PRVA RAZINA --------------------

        If inCall Then
            If inCall2 Then 'levait inCall2 = false
                inCall2 = False

                ' The caller's form is opened and its budget list refilled before the saved field
                ' values are put back. Otherwise the reload would overwrite them.
                OpenForm(InCallFormData2.CallingFormID, False) 'postavlja formu koja je zvala sama tu ovu iz koje si stisko cancel
                Populate_BudCmb()

                If InCallFormData2.CallingFormID = FormID.Add_Transaction Or InCallFormData2.CallingFormID = FormID.Edit_Transaction Then 'dohvatit parametre forme iz spremljenog objekta
                    MyTxt1.Text = InCallFormData2.FieldOne
                    TypeCmb.SelectedIndex = InCallFormData2.ComboOne
                    If InCallFormData2.CallingFormID = FormID.Edit_Transaction Then
                        TypeCmb.Enabled = False
                    End If
                ElseIf InCallFormData2.CallingFormID = FormID.pJF_AddEntry Or InCallFormData2.CallingFormID = FormID.pJF_EditEntry Then
                    SumTxt.Text = InCallFormData2.FieldTwo
                    pickStAR.Value = InCallFormData2.FieldDte
                    If InCallFormData2.ComboOne = 1 Then
                        NegPos.Checked = True
                        NegPos.Text = "Pos"
                    Else
                        NegPos.Checked = False
                        NegPos.Text = "Neg"
                    End If
                End If
            Else 'levait inCall = false
                inCall = False
                OpenForm(InCallFormData.CallingFormID, False)
                Populate_BudCmb()


                'podesit ga tako da showa podatke na kojima si radio i rikvestao da se radi kategorija
                If InCallFormData.CallingFormID = FormID.Add_Transaction Or InCallFormData.CallingFormID = FormID.Edit_Transaction Then 'dohvatit parametre forme iz spremljenog objekta
                    MyTxt1.Text = InCallFormData.FieldOne
                    TypeCmb.SelectedIndex = InCallFormData.ComboOne
                    If InCallFormData.CallingFormID = FormID.Edit_Transaction Then
                        TypeCmb.Enabled = False
                    End If

                ElseIf InCallFormData.CallingFormID = FormID.pJF_AddEntry Or InCallFormData.CallingFormID = FormID.pJF_EditEntry Then
                    SumTxt.Text = InCallFormData.FieldTwo
                    pickStAR.Value = InCallFormData.FieldDte
                    If InCallFormData.ComboOne = 1 Then
                        NegPos.Checked = True
                        NegPos.Text = "Pos"
                    Else
                        NegPos.Checked = False
                        NegPos.Text = "Neg"
                    End If
                End If
            End If

        Else
            ' With no caller to return to, the user goes back to the Register form.
            OpenForm(FormID.Register, True)
        End If

    End Sub

#End Region

#Region " Functions "

    Private Sub AddBudget()

        Dim cmdAdd As SqlCeCommand
        Dim SQLstr As String
        ' The text is copied now, because the calls to OpenForm and the refill calls below can
        ' change what the form shows.
        Dim BudJustEntered As String = BudTxt.Text

        Try
            CnSQL.Open()

            ' These checks run after Open, and Exit Try still reaches Finally, which closes the
            ' connection.
            If BudTxt.Text = "" Then
                MessageBox.Show(GetControlText("FrmMain", "MsgCatDescrEmpty", CurrentLang), "Money Expert")
                Exit Try
            End If

            ' The limit applies to the typed text before quotes are doubled. A 50-character name
            ' with one apostrophe passes, and it becomes 51 characters inside the SQL literal.
            If Len(BudTxt.Text) > 50 Then
                MessageBox.Show(GetControlText("FrmMain", "MsgCatDescrMoreThan50", CurrentLang), "Money Expert")
                Exit Try
            End If

            ' Single quotes are doubled so that an apostrophe in the name is stored as typed. The
            ' icon index goes in as a number.
            SQLstr = "INSERT INTO TblBudgets (BudDescr, IconID) VALUES('" & Replace(BudTxt.Text, "'", "''") & "', " & CStr(DalneRio.EVRAFEN.Controls.ImageSelect.Items.SelectedIndex) & ")"

            cmdAdd = New SqlCeCommand(SQLstr, CnSQL)
            cmdAdd.ExecuteNonQuery()
            cmdAdd.Dispose()

            CnSQL.Close()

            ' The refill calls run only after a successful insert. A failed check or insert exits
            ' before reaching them.
            TransTypes_Clear()

            Budgets_Clear()
            Fill_Budgets()
            Fill_TransTypes()

            'ovo osigurava da kad se doda kategorija iz neke druge forme odmah je pokaze
            'jel poziv prije nije bio insert u bazu nego je samo je prikazao!
            If inCall Then 'CODE DUPLICATE

                If inCall2 Then 'second page call

                    inCall2 = False

                    OpenForm(InCallFormData2.CallingFormID, False)
                    Populate_BudCmb()
                    ' This must follow Populate_BudCmb, because refilling the combo resets its
                    ' selection.
                    PointToBudget(BudJustEntered) 'oznaci novostvoreni budzet

                    'dohvatit parametre forme iz spremljenog objekta
                    If InCallFormData2.CallingFormID = FormID.Add_Transaction Or InCallFormData2.CallingFormID = FormID.Edit_Transaction Then
                        MyTxt1.Text = InCallFormData2.FieldOne
                        TypeCmb.SelectedIndex = InCallFormData2.ComboOne
                        If InCallFormData2.CallingFormID = FormID.Edit_Transaction Then
                            TypeCmb.Enabled = False
                        End If

                    Else
                        If InCallFormData2.CallingFormID = FormID.pJF_AddEntry Or InCallFormData2.CallingFormID = FormID.pJF_EditEntry Then
                            SumTxt.Text = InCallFormData2.FieldTwo
                            pickStAR.Value = InCallFormData2.FieldDte
                        End If
                    End If

                Else

                    inCall = False

                    OpenForm(InCallFormData.CallingFormID, False)
                    Populate_BudCmb()
                    PointToBudget(BudJustEntered) 'oznaci novostvoreni budzet

                    'dohvatit parametre forme iz spremljenog objekta
                    If InCallFormData.CallingFormID = FormID.Add_Transaction Or InCallFormData.CallingFormID = FormID.Edit_Transaction Then
                        MyTxt1.Text = InCallFormData.FieldOne
                        TypeCmb.SelectedIndex = InCallFormData.ComboOne
                        If InCallFormData.CallingFormID = FormID.Edit_Transaction Then
                            TypeCmb.Enabled = False
                        End If

                    Else
                        If InCallFormData.CallingFormID = FormID.pJF_AddEntry Or InCallFormData.CallingFormID = FormID.pJF_EditEntry Then
                            SumTxt.Text = InCallFormData.FieldTwo
                            pickStAR.Value = InCallFormData.FieldDte
                            NegPos.Checked = (InCallFormData.ComboOne = 1)
                        End If
                    End If

                End If

            Else 'ako nema forme za vratit se

                ' When no other form is waiting, the user goes back to the Register form.
                OpenForm(FormID.Register, True)

            End If
        Catch SQLexc As SqlCeException
            MsgBox(SQLexc.Message)
            Exit Try
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CnSQL.Close()
        End Try

    End Sub

    Private Sub PointToBudget(ByVal CatDescr As String) 'vraca na zadnji budzet kad se naziva u tijeku insert funkcija (jer brise i popunjava nanovo pa resetira)
        Dim I As Integer
        Dim LI As EvtaVan.EVRAFEN.Utilities.ListItem
        ' Index 0 is never compared. The first item whose Value equals the description is
        ' selected, so with duplicate names the first wins. If nothing matches, the selection does
        ' not change.
        For I = 1 To BudCmb.Items.Count - 1 'nije 1 nego 2, ali sad u bazi stoji 1 i stalo je zauvjek
            LI = CType(BudCmb.Items(I), EvtaVan.EVRAFEN.Utilities.ListItem)
            If LI.Value = CatDescr Then
                BudCmb.SelectedIndex = I
                Exit For
            End If
        Next
    End Sub

    Private Sub EditBudget()
        Dim cmdUpd As SqlCeCommand
        Dim SQLstr As String

        Try
            CnSQL.Open()

            ' A refused name leaves the edit form open; Finally still closes the connection.
            If BudTxt.Text = "" Then
                MessageBox.Show(GetControlText("FrmMain", "MsgCatDescrEmpty", CurrentLang), "Money Expert")
                Exit Sub
            End If

            If Len(BudTxt.Text) > 50 Then
                MessageBox.Show(GetControlText("FrmMain", "MsgCatDescrMoreThan50", CurrentLang), "Money Expert")
                Exit Sub
            End If

            ' The row is taken from the grid's current LineDataIndex at save time, not from
            ' SelBudLine.
            SQLstr = "UPDATE TblBudgets SET BudDescr = '" & Replace(BudTxt.Text, "'", "''") & "', IconID= " & CStr(DalneRio.EVRAFEN.Controls.ImageSelect.Items.SelectedIndex) & " WHERE BudID = " & CStr(BudGrid.LineDataIndex)

            cmdUpd = New SqlCeCommand(SQLstr, CnSQL)
            cmdUpd.ExecuteNonQuery()
            cmdUpd.Dispose()
        Catch SQLexc As SqlCeException
            MsgBox(SQLexc.Message)
            Exit Try
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CnSQL.Close()
        End Try

        ' These steps come after End Try, so the refill and the return to the Register form happen
        ' even when the update failed.
        TransTypes_Clear()

        Budgets_Clear()
        Fill_Budgets()
        Fill_TransTypes()

        OpenForm(FormID.Register, True)
    End Sub

    Private Sub Populate_ImSel()
        Dim ImSelI As DalneRio.EVRAFEN.Controls.ImageSelect.Item
        Dim i As Integer

        DalneRio.EVRAFEN.Controls.ImageSelect.Items.Clear()
        ' Index 0 and the last two icons are left out. For example, with a 10-entry array (UBound
        ' 9) the items are 1 to 7. With UBound below 3 the selector stays empty.
        For i = 1 To UBound(DG_Icons) - 2
            ImSelI = New DalneRio.EVRAFEN.Controls.ImageSelect.Item(i, DG_Icons(i))
            DalneRio.EVRAFEN.Controls.ImageSelect.Items.Add(ImSelI)
        Next
    End Sub

#End Region


#End Region

#End Region

#Region " Shared Objects "

#End Region



End Class
