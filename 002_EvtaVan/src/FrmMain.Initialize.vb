Imports System.ComponentModel
Imports Microsoft.WindowsCE.Forms
Imports OpenNETCF.Data

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region " Controls and declarations "
#End Region

#Region " Component Designer generated code "

    Private Sub InitializeComponent()

        Me.MyMenu = New System.Windows.Forms.MainMenu
        Me.MenuItemNew = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MnBackup = New System.Windows.Forms.MenuItem
        Me.MnRestore = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.RegisterStp = New System.Windows.Forms.MenuItem
        Me.TransTpesStp = New System.Windows.Forms.MenuItem
        Me.AccountsStp = New System.Windows.Forms.MenuItem
        Me.CategoriesStp = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.DisplayAll = New System.Windows.Forms.MenuItem
        Me.DisplayYear = New System.Windows.Forms.MenuItem
        Me.DisplayMonth = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MnHelp = New System.Windows.Forms.MenuItem
        Me.MnAbout = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MenuItem20 = New System.Windows.Forms.MenuItem
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.MenuItem22 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItemLng = New System.Windows.Forms.MenuItem
        Me.MenuItemEng = New System.Windows.Forms.MenuItem
        Me.MenuItemFra = New System.Windows.Forms.MenuItem
        Me.StB = New System.Windows.Forms.StatusBar
        Me.IML = New System.Windows.Forms.ImageList
        '
        'MyMenu
        '
        Me.MyMenu.MenuItems.Add(Me.MenuItemNew)
        Me.MyMenu.MenuItems.Add(Me.MenuItem2)
        Me.MyMenu.MenuItems.Add(Me.MenuItem3)
        '
        'MenuItemNew
        '
        Me.MenuItemNew.Text = GetControlText("FrmMain", "MenuItemNew", CurrentLang)
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.Add(Me.MnBackup)
        Me.MenuItem2.MenuItems.Add(Me.MnRestore)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem10)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem4)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem8)
        Me.MenuItem2.MenuItems.Add(Me.MenuItemLng)
        Me.MenuItem2.MenuItems.Add(Me.MnHelp)
        Me.MenuItem2.MenuItems.Add(Me.MnAbout)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem7)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem1)
        Me.MenuItem2.Text = GetControlText("FrmMain", "MenuItem2", CurrentLang)
        '
        'MnBackup
        '
        Me.MnBackup.Text = GetControlText("FrmMain", "MnBackup", CurrentLang)
        '
        'MnRestore
        '
        Me.MnRestore.Text = GetControlText("FrmMain", "MnRestore", CurrentLang)
        '
        'MenuItem10
        '
        Me.MenuItem10.MenuItems.Add(Me.RegisterStp)
        Me.MenuItem10.MenuItems.Add(Me.TransTpesStp)
        Me.MenuItem10.MenuItems.Add(Me.AccountsStp)
        Me.MenuItem10.MenuItems.Add(Me.CategoriesStp)
        Me.MenuItem10.Text = GetControlText("FrmMain", "MenuItem10", CurrentLang)
        '
        'RegisterStp
        '
        Me.RegisterStp.Text = GetControlText("FrmMain", "RegisterStp", CurrentLang)
        '
        'TransTpesStp
        '
        Me.TransTpesStp.Text = GetControlText("FrmMain", "TransTpesStp", CurrentLang)
        '
        'AccountsStp
        '
        Me.AccountsStp.Text = GetControlText("FrmMain", "AccountsStp", CurrentLang)
        '
        'CategoriesStp
        '
        Me.CategoriesStp.Text = GetControlText("FrmMain", "CategoriesStp", CurrentLang)
        '
        'MenuItem4
        '
        Me.MenuItem4.MenuItems.Add(Me.DisplayAll)
        Me.MenuItem4.MenuItems.Add(Me.DisplayYear)
        Me.MenuItem4.MenuItems.Add(Me.DisplayMonth)
        Me.MenuItem4.Text = GetControlText("FrmMain", "MenuItem4", CurrentLang)
        '
        'DisplayAll
        '
        Me.DisplayAll.Text = GetControlText("FrmMain", "DisplayAll", CurrentLang)
        '
        'DisplayYear
        '
        Me.DisplayYear.Text = GetControlText("FrmMain", "DisplayYear", CurrentLang)
        '
        'DisplayMonth
        '
        Me.DisplayMonth.Text = GetControlText("FrmMain", "DisplayMonth", CurrentLang)
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "-"
        '
        'MenuItemLng
        '
        Me.MenuItemLng.MenuItems.Add(Me.MenuItemEng)
        Me.MenuItemLng.MenuItems.Add(Me.MenuItemFra)
        Me.MenuItemLng.Text = GetControlText("FrmMain", "MenuItemLng", CurrentLang)
        '
        'MenuItemEng
        '
        Me.MenuItemEng.Text = GetControlText("FrmMain", "MenuItemEng", CurrentLang)
        '
        'MenuItemFra
        '
        Me.MenuItemFra.Text = GetControlText("FrmMain", "MenuItemFra", CurrentLang)
        '
        'MnHelp
        '
        Me.MnHelp.Text = GetControlText("FrmMain", "MnHelp", CurrentLang)
        '
        'MnAbout
        '
        Me.MnAbout.Text = GetControlText("FrmMain", "MnAbout", CurrentLang)
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "-"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = GetControlText("FrmMain", "MenuItem1", CurrentLang)
        '
        'MenuItem3
        '
        Me.MenuItem3.MenuItems.Add(Me.MenuItem18)
        Me.MenuItem3.MenuItems.Add(Me.MenuItem19)
        Me.MenuItem3.MenuItems.Add(Me.MenuItem17)
        Me.MenuItem3.MenuItems.Add(Me.MenuItem16)
        Me.MenuItem3.MenuItems.Add(Me.MenuItem15)
        Me.MenuItem3.MenuItems.Add(Me.MenuItem5)
        Me.MenuItem3.Text = GetControlText("FrmMain", "MenuItem3", CurrentLang)
        '
        'MenuItem18
        '
        Me.MenuItem18.MenuItems.Add(Me.MenuItem20)
        Me.MenuItem18.MenuItems.Add(Me.MenuItem21)
        Me.MenuItem18.MenuItems.Add(Me.MenuItem22)
        Me.MenuItem18.Text = GetControlText("FrmMain", "MenuItem18", CurrentLang)
        '
        'MenuItem20
        '
        Me.MenuItem20.Text = GetControlText("FrmMain", "MenuItem20", CurrentLang)
        '
        'MenuItem21
        '
        Me.MenuItem21.Text = GetControlText("FrmMain", "MenuItem21", CurrentLang)
        '
        'MenuItem22
        '
        Me.MenuItem22.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem22.MenuItems.Add(Me.MenuItem9)
        Me.MenuItem22.Text = GetControlText("FrmMain", "MenuItem22", CurrentLang)
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = GetControlText("FrmMain", "MenuItem6", CurrentLang)
        '
        'MenuItem9
        '
        Me.MenuItem9.Text = GetControlText("FrmMain", "MenuItem9", CurrentLang)
        '
        'MenuItem19
        '
        Me.MenuItem19.Text = "-"
        '
        'MenuItem17
        '
        Me.MenuItem17.Text = GetControlText("FrmMain", "MenuItem17", CurrentLang)
        '
        'MenuItem16
        '
        Me.MenuItem16.Text = GetControlText("FrmMain", "MenuItem16", CurrentLang)
        '
        'MenuItem15
        '
        Me.MenuItem15.Text = GetControlText("FrmMain", "MenuItem15", CurrentLang)
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = GetControlText("FrmMain", "MenuItem5", CurrentLang)
        '
        'StB
        '
        Me.StB.Location = New System.Drawing.Point(0, 248)
        Me.StB.Size = New System.Drawing.Size(240, 22)
        '
        'IML
        '
        Me.IML.ImageSize = New System.Drawing.Size(16, 16)
        '
        'FrmMain
        '
        Me.Controls.Add(Me.StB)
        Me.Text = "Money Expert"
        Me.Menu = Me.MyMenu
    End Sub

    Private Sub InitializeComponent3()
        'SQL
        Try
            F_Connect()
        Catch ex As Exception
            MessageBox.Show(ex.Message & " - Connect to SQL")
        End Try

        Try
            Preload()
        Catch ex As Exception
            MessageBox.Show(ex.Message & " - Loading DS from XML")
        End Try
    End Sub

    Private Sub InitializeComponent2()
        FormPanel = New System.Windows.Forms.Panel
        FormPanel.Bounds = New System.Drawing.Rectangle(0, 0, 240, 13)
        FormPanel.Parent = Me
        FormLabel = New System.Windows.Forms.Label
        FormLabel.Bounds = New System.Drawing.Rectangle(0, 0, 240, 13)
        FormLabel.TextAlign = ContentAlignment.TopCenter
        FormLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7, System.Drawing.FontStyle.Bold)
        FormLabel.Parent = FormPanel
        MyKeyboard = New Microsoft.WindowsCE.Forms.InputPanel
        AccountSelected = DetermineSelectedAccount()
    End Sub

    ''' <summary>
    ''' FillIcons reads resources through asm, so asm must be set before this runs; if it is
    ''' Nothing, the first Catch shows the error and the next step still runs.
    ''' </summary>
    Private Sub init2()
        Try
            ' Each step has its own Try so a failed icon load still lets Create_FormManaging run.
            ' The error is only shown to the user, not rethrown.
            FillIcons()
        Catch ex As Exception
            ' The step name is appended to the message so the user can tell which of the two steps
            ' failed.
            MessageBox.Show(ex.Message & " - FillIcons")
        End Try

        Try
            ' Runs whether or not every icon loaded, so it can find DG_Icons only partly filled.
            Create_FormManaging()

        Catch ex As Exception
            MessageBox.Show(ex.Message & " - Create_FormManaging")
        End Try
    End Sub
#End Region

#Region " Accounts_List "
    ''' <summary>
    ''' Fills DG_Icons by fixed index, so each icon number maps to one resource; for example, index
    ''' 12 is always car.gif. Any code that stores or reads an icon index depends on this mapping,
    ''' so inserting a new icon in the middle would shift every later meaning.
    ''' </summary>
    Private Sub FillIcons()
        ' Preserve keeps whatever DG_Icons already holds. Upper bound 27 gives slots 0 to 27, but
        ' only 1 to 26 are filled here, so 0 and 27 keep their earlier value or Nothing.
        ReDim Preserve DG_Icons(27)

        ' Resource names are the root namespace plus the file name. GetManifestResourceStream
        ' returns Nothing for a name it cannot find, and the Bitmap constructor then throws, so
        ' the icons after that one are not loaded.
        DG_Icons(1) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.cross.gif"))
        ' Loading runs in index order. If cc2.gif were missing, slot 1 would hold its new bitmap,
        ' while slots 2 to 26 would keep what they held before.
        DG_Icons(2) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.cc2.gif"))
        DG_Icons(3) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.key.gif"))
        DG_Icons(4) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.clothes.gif"))
        DG_Icons(5) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.home.gif"))
        DG_Icons(6) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.sport.gif"))
        DG_Icons(7) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.electric.gif"))
        DG_Icons(8) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.phone.gif"))
        DG_Icons(9) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.plane.gif"))
        DG_Icons(10) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.instruction.gif"))
        DG_Icons(11) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.portfel.gif"))
        DG_Icons(12) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.car.gif"))
        DG_Icons(13) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.money.gif"))
        DG_Icons(14) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.cell.gif"))
        DG_Icons(15) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.palm.gif"))
        DG_Icons(16) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.gift.gif"))
        DG_Icons(17) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.birthday.gif"))
        DG_Icons(18) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.water.gif"))
        DG_Icons(19) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.family.gif"))
        DG_Icons(20) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.caddie.gif"))
        DG_Icons(21) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.book.gif"))
        DG_Icons(22) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.friends.gif"))
        DG_Icons(23) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.cd.gif"))
        DG_Icons(24) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.comp.gif"))
        DG_Icons(25) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.quest.gif"))
        ' Index 26 is the last one filled. A new icon can go in slot 27 without a ReDim change,
        ' because the array already reaches 27.
        DG_Icons(26) = New Bitmap(asm.GetManifestResourceStream("EvtaVan.recurring.gif"))
    End Sub


#End Region

#Region " Journal_Fact Button, Menu, Subform click events - Prob accounts "

    ''' <summary>
    ''' Differs from DisplayYear_Click and DisplayMonth_Click only in the stored period code and the
    ''' caption key.
    ''' </summary>
    Private Sub DisplayAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisplayAll.Click
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The period is written first and then read back by DetermineDisplayPeriod, so the reload
        ' below uses code 1, the all-dates view.
        WriteDisplayPeriod(1)
        DetermineDisplayPeriod()
        ' Only the Journal_Fact view is reloaded and relabelled here. Other views keep their
        ' current contents; the register's caption is kept for its next opening.
        Manage(FormID.Register).FormLabelText = GetControlText("FrmMain", "FormLabelJFall", CurrentLang)
        ' The view is matched by exact string. If the name given to FormActive elsewhere changes,
        ' this reload and relabel stop happening without any error.
        If FormActive = "Journal_Fact" Then
            ' Passes the current account and sort string, so the journal keeps its account and
            ' order and changes only its date range.
            Journal_Fact_Load(AccountSelected, SortJFstr)
            FormLabel.Text = Manage(FormID.Register).FormLabelText
        End If
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Same sequence as DisplayAll_Click. Only the period code (2) and the caption key differ.
    ''' </summary>
    Private Sub DisplayYear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisplayYear.Click
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Code 2 is stored for the current-year view. It must be written before
        ' DetermineDisplayPeriod reads it back.
        WriteDisplayPeriod(2)
        DetermineDisplayPeriod()
        ' The label is set after the reload, so it changes only once loading returns without an
        ' error.
        Manage(FormID.Register).FormLabelText = GetControlText("FrmMain", "FormLabelJFyear", CurrentLang)
        ' When another view is active, only the stored caption changes. FormLabel keeps its old
        ' text until the register view is opened and applies FormLabelText.
        If FormActive = "Journal_Fact" Then
            Journal_Fact_Load(AccountSelected, SortJFstr)
            FormLabel.Text = Manage(FormID.Register).FormLabelText
        End If
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
#End Region

#Region " Register_Stp "
#End Region

#Region " Register_Tr_Types "
#End Region

#Region " Register_Prob_Amnt_Tot_Sub "
#End Region

#Region " Common code for Register - Calculations, call insert sub, clear boxes "
#End Region

End Class
