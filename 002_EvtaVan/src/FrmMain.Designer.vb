Imports EvrafenUt = EvtaVan.EVRAFEN.Utilities

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        SelTrLine = -1
        SelLine = -1
        SortJFstr = "Dte ASC"
        SelectedDate = Now
        SelAccLine = -1
        SelBudLine = -1
        StartDate = New DateTime(Now.Year, Now.Month, 1)
        EndDate = Now
        asm = System.Reflection.Assembly.GetExecutingAssembly()
        InitializeComponent3()
        Try
            InitializeComponent()
        Catch ex As Exception
            MessageBox.Show(ex.Message & " - InitializeComponent")
        End Try
        Try
            InitializeComponent2()
        Catch ex As Exception
            MessageBox.Show(ex.Message & " - InitializeComponent2")
        End Try
        init2()
        Try
            OpenForm(DetermineStartup(), True)
        Catch ex As Exception
            MessageBox.Show(ex.Message & " - Opening startup form")
        End Try
        Try
            DetermineDisplayPeriod()
        Catch ex As Exception
            MessageBox.Show(ex.Message & " - DetermineDisplayPeriod")
        End Try
        Connected = True
        Connection.EndLoad = True
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MyMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MyLab2 As System.Windows.Forms.Label
    Friend WithEvents MyLab3 As System.Windows.Forms.Label
    Friend WithEvents MyTxt1 As System.Windows.Forms.TextBox
    Friend WithEvents BudCmb As System.Windows.Forms.ComboBox
    Friend WithEvents TypeCmb As System.Windows.Forms.ComboBox
    Friend WithEvents BtnTrSave As AdvancedButton
    Friend WithEvents BtnTrCancel As AdvancedButton
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents StB As System.Windows.Forms.StatusBar
    Friend WithEvents MenuItemNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MTR As EvrafenUt.TransactionType
    Friend WithEvents JFGrid As DalneRio.EVRAFEN.Controls.CustomizedGrid.MySuperGrid
    Friend WithEvents MnAccounts As System.Windows.Forms.MenuItem
    Friend WithEvents DateLab As System.Windows.Forms.Label
    Friend WithEvents TransLab As System.Windows.Forms.Label
    Friend WithEvents SumLab As System.Windows.Forms.Label
    Friend WithEvents TransCmb As System.Windows.Forms.ComboBox
    Friend WithEvents SumTxt As DalneRio.EVRAFEN.Controls.NumericTextBox
    Friend WithEvents BtnJFSave As AdvancedButton
    Friend WithEvents BtnJFCancel As AdvancedButton
    Friend WithEvents MJF As EvrafenUt.Transaction
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents C_Panel As System.Windows.Forms.Panel
    Friend WithEvents C_Button As AdvancedButton
    Friend WithEvents NegPos As System.Windows.Forms.CheckBox
    Friend WithEvents AccGrid As DalneRio.EVRAFEN.Controls.CustomizedGrid.MySuperGrid
    Friend WithEvents AccLab As System.Windows.Forms.Label
    Friend WithEvents AccTxt As System.Windows.Forms.TextBox
    Friend WithEvents OpBalLab As System.Windows.Forms.Label
    Friend WithEvents OpBalTxt As DalneRio.EVRAFEN.Controls.NumericTextBox
    Friend WithEvents BtnAccSave As AdvancedButton
    Friend WithEvents BtnAccCancel As AdvancedButton
    Friend WithEvents AccC_Button As AdvancedButton
    Friend WithEvents BudGrid As DalneRio.EVRAFEN.Controls.CustomizedGrid.MySuperGrid
    Friend WithEvents PicLab As System.Windows.Forms.Label
    Friend WithEvents BudLab As System.Windows.Forms.Label
    Friend WithEvents BudTxt As System.Windows.Forms.TextBox
    Friend WithEvents ImSel As DalneRio.EVRAFEN.Controls.ImageSelect
    Friend WithEvents BtnBudSave As AdvancedButton
    Friend WithEvents BtnBudCancel As AdvancedButton
    Friend WithEvents RpAcc11 As System.Windows.Forms.TreeView
    Friend WithEvents BtnAccRefresh As AdvancedButton
    Friend WithEvents lblStDate As System.Windows.Forms.Label
    Friend WithEvents lblEndDate As System.Windows.Forms.Label
    Friend WithEvents StDteLab As System.Windows.Forms.Label
    Friend WithEvents EndDteLab As System.Windows.Forms.Label
    Friend WithEvents BtnBudRefresh As AdvancedButton
    Friend WithEvents CatRevMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents CatRevAcc As System.Windows.Forms.MenuItem
    Friend WithEvents CatRevTr As System.Windows.Forms.MenuItem
    Friend WithEvents BtnABRefresh As AdvancedButton
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents PnlS1 As System.Windows.Forms.Panel
    Friend WithEvents PnlS2 As System.Windows.Forms.Panel
    Friend WithEvents PnlS3 As System.Windows.Forms.Panel
    Friend WithEvents PnlS4 As System.Windows.Forms.Panel

End Class
