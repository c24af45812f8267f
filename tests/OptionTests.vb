''' <summary>
''' Restarts FrmMain with StartMain(True) on the same folder and registry to show that options, the
''' chosen account and the language last into the next start, and reads the stored values back with
''' Setting. Backup and restore go through the save and open file dialogs, each answered by a file
''' name queued in Answers. The About test drives FrmAbout with an Action that runs on the form's
''' own message loop. The help test captures what the help handler writes to standard error.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class OptionTests
    <Test>
    Public Sub OptionsAreKeptAndUsedAtTheNextStart()
        Dim main As FrmMain = StartMain()
        Run(main, "AccountsStp_Click")
        Run(main, "DisplayMonth_Click")
        ' The register keeps the period's caption when it is opened again.
        Run(main, "AccBtn_Click")
        Run(main, "JfBtn_Click")
        ' The register opened after the accounts takes its caption from the display period chosen
        ' above.
        Assert.That(main.FormLabel.Text, [Is].EqualTo("Register - this month"))
        Run(main, "ItmHideTotalSdo_Click")
        Run(main, "MenuItemFra_Click")
        Assert.That(Messages.Last(), [Is].EqualTo("The language will change at the next start."))
        ' All four settings are stored as strings: "6", "3", "True" and "French".
        Assert.That(New Object() {Setting("Startup"), Setting("DisplayPeriod"), Setting("HideTotals"), Setting("Language")}, [Is].EqualTo(New Object() {"6", "3", "True", "French"}))
        Run(main, "MenuItem1_Click")
        ' Sub Main reads the language; the next start opens the accounts in French.
        main = StartMain(True, Linguistics.Languages.French)
        ' The second start opens on the accounts, which was the start choice made in the first.
        Assert.That(GetField(main, "FormActive"), [Is].EqualTo("Accounts"))
        Assert.That(main.FormLabel.Text, [Is].EqualTo("Comptes"))
        Assert.That(main.MenuItem2.Text, [Is].EqualTo("Outils"))
        Assert.That(main.AccountsStp.Checked AndAlso main.DisplayMonth.Checked AndAlso main.MenuItemFra.Checked)
        Assert.That(GetField(main, "HideTotalSdo"), [Is].True)
        Run(main, "JfBtn_Click")
        Assert.That(main.FormLabel.Text, [Is].EqualTo("Registre - ce mois"))
        main.Close()
    End Sub

    <Test>
    Public Sub ExitKeepsTheSelectedAccountForTheNextStart()
        Dim main As FrmMain = StartMain()
        AddAccount(main, "Bank", "0.00", True)
        AddAccount(main, "Cash", "0.00", True)
        SelectAccount(main, "Cash")
        Run(main, "MenuItem1_Click")
        ' Cash was the second account added, and "2" is what is stored.
        Assert.That(Setting("AccountSelected"), [Is].EqualTo("2"))
        main = StartMain(True)
        Assert.That(main.MnAccounts.Text, [Is].EqualTo("< Cash >"))
        main.Close()
    End Sub

    <Test>
    Public Sub BackupAndRestoreCopyTheDataFile()
        Dim main As FrmMain = StartMain()
        AddAccount(main, "Bank", "10.00", True)
        SelectAccount(main, "Bank")
        ' The backup is written beside the data file in the test's own folder.
        Dim backup As String = Path.Combine(Connection.MyPath, "saved.mex")
        Answers.Enqueue(backup)
        Run(main, "MnBackup_Click")
        Assert.That(Messages.Last(), [Is].EqualTo("The data were saved to the backup file."))
        AddAccount(main, "Cash", "5.00", True)
        Assert.That(GridLines(main.AccGrid, 0), [Is].EqualTo(New String() {"Bank", "Cash"}))
        SelectAccount(main, "Bank")
        Answers.Enqueue(backup)
        Run(main, "MnRestore_Click")
        ' Cash was added after the backup was taken, so the restore leaves only Bank.
        Assert.That(Query("SELECT AccDescr FROM TblAccounts"), [Is].EqualTo(New Object() {New Object() {"Bank"}}))
        ' Bank is now current and the only account, and the menu leaves out the current account,
        ' so it has no items.
        Assert.That(main.MnAccounts.MenuItems.Count, [Is].EqualTo(0))
        Run(main, "AccBtn_Click")
        Assert.That(GridLines(main.AccGrid, 0), [Is].EqualTo(New String() {"Bank"}))
        ' A restore with the accounts open reloads their list.
        AddAccount(main, "Cash", "5.00", True)
        Answers.Enqueue(backup)
        Run(main, "MnRestore_Click")
        ' The Cash added after the first restore disappears from the open grid without the
        ' accounts being reopened.
        Assert.That(GridLines(main.AccGrid, 0), [Is].EqualTo(New String() {"Bank"}))
        main.Close()
    End Sub

    <Test>
    Public Sub AboutShowsTheTrialAndRefusesAWrongCode()
        Dim main As FrmMain = StartMain()
        Dim shown As String = Nothing
        ' The Action runs while the About form is shown. It must close the form so that
        ' MnAbout_Click returns before the assertions read shown.
        Answers.Enqueue(New Action(Of Form)(Sub(f)
                                                Dim about As FrmAbout = DirectCast(f, FrmAbout)
                                                shown = about.LblRegInfo.Text
                                                about.FldPass.Text = "not-the-code"
                                                about.BtnSavePass.PerformClick()
                                                about.Close()
                                            End Sub))
        Run(main, "MnAbout_Click")
        Assert.That(shown, [Is].EqualTo("10 days left in the trial"))
        Assert.That(Messages.Last(), [Is].EqualTo("The registration code is not valid."))
        ' A refused code turns PermitWork off and writes no key under SOFTWARE\Azr\Ak.
        Assert.That(Connection.PermitWork, [Is].False)
        Assert.That(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Azr\Ak"), [Is].Null)
        main.Close()
    End Sub

    ''' <summary>
    ''' dup and dup2 are loaded from the C library, so this test runs only where libc can be loaded.
    ''' </summary>
    Private Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (ByVal oldFd As Integer, ByVal newFd As Integer) As Integer

    <Test>
    Public Sub HelpStartsTheDevicesHelpViewer()
        Dim main As FrmMain = StartMain()
        Dim file As String = Path.Combine(Connection.MyPath, "stderr.txt")
        ' Descriptor 2, standard error, is copied first so it can be put back. Between the two
        ' dup2 calls, anything the handler writes to it goes to stderr.txt.
        Dim saved As Integer = dup(2)
        Using out As New FileStream(file, FileMode.Create)
            dup2(CInt(out.SafeFileHandle.DangerousGetHandle()), 2)
            Run(main, "MnHelp_Click")
            dup2(saved, 2)
        End Using
        ' The file must hold exactly this one line, ending in a line feed.
        Assert.That(IO.File.ReadAllText(file), [Is].EqualTo("CreateProcess: peghelp.exe \Windows\mex.htm#Main_Contents" & vbLf))
        main.Close()
    End Sub
End Class
