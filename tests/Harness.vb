Imports System.Reflection
Imports System.Linq

''' <summary>
''' Starts FrmMain on a fresh data folder and registry, calls its handlers as the program's events
''' do, and answers the modal windows that they open (message boxes, file dialogs) in order.
''' </summary>
Public Module Harness
    ''' <summary>
    ''' Ticker_Tick appends the text of every message box here, in the order the boxes appear.
    ''' StartMain clears it, so tests read Last() or search it for what the current start showed.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Holds DialogResult values, file names as String, and Action(Of Form) callbacks. Ticker_Tick
    ''' takes the head only when its type fits the window that is open, so answers must be queued in
    ''' the order the windows will appear. A head of the wrong type holds back every answer behind
    ''' it.
    ''' </summary>
    Public ReadOnly Answers As New Queue(Of Object)
    ''' <summary>
    ''' The first StartMain creates it and nothing stops it. Its Tick runs on the thread's message
    ''' loop, which also runs inside a modal window's own loop, so windows opened by a handler
    ''' called through Run are answered while that call waits.
    ''' </summary>
    Private WithEvents Ticker As Timer
    ''' <summary>
    ''' Private and shared members are included so that handlers and fields declared Private in the
    ''' forms can be reached by name.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    ' A new start: on a fresh folder and registry, or again on the folder and registry of the last.
    Public Function StartMain(ByVal Optional again As Boolean = False, ByVal Optional language As Linguistics.Languages = Linguistics.Languages.English) As FrmMain
        ' With again set, the previous start's folder is kept, so its data file and any backup
        ' written there are still present.
        Dim dir As String = Connection.MyPath
        If Not again Then
            ' A GUID in the folder name gives each start its own empty folder, so no test sees
            ' another test's data.
            dir = Path.Combine(Path.GetTempPath(), "evtavan-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "Language.txt"), Path.Combine(dir, "Language.txt"))
            ' Deleting these subtrees gives a fresh start an empty registry for the program's
            ' settings. The False argument means a missing key raises no error.
            For Each name As String In New String() {"SOFTWARE\EVRAFEN", "SOFTWARE\ZENNEDEX", "ControlPanel", "SOFTWARE\Azr"}
                Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(name, False)
            Next
        End If
        ' Both lists are cleared on a restart too, so answers left over from the previous start
        ' are not given to this one.
        Messages.Clear()
        Answers.Clear()
        ' These shared values are set before FrmMain is constructed.
        Connection.MyPath = dir
        Connection.CurrentLang = language
        Connection.PermitWork = True
        Connection.FillLanguages()
        If Ticker Is Nothing Then
            Ticker = New Timer()
            ' A modal window waits about 50 ms at most before it is answered.
            Ticker.Interval = 50
            Ticker.Start()
        End If
        Dim main As New FrmMain()
        main.Show()
        ' The program's first activation: the trial date is written and recurring entries posted.
        Run(main, "FrmMain_Activated", main, EventArgs.Empty)
        Return main
    End Function

    Public Function Run(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' GetMethod throws AmbiguousMatchException for an overloaded name and returns Nothing for
        ' an absent one, which then fails at Invoke.
        Dim m As MethodInfo = target.GetType().GetMethod(name, Flags)
        Try
            ' A call with no arguments to a two-parameter method passes Nothing and
            ' EventArgs.Empty, so a click handler can be named alone. Any other call passes args
            ' as given, as in Run(main, "SqlPeriodicitySplit", code).
            Return m.Invoke(target, If(args.Length = 0 AndAlso m.GetParameters().Length = 2, New Object() {Nothing, EventArgs.Empty}, args))
        Catch ex As TargetInvocationException
            ' The handler's own exception is rethrown with its own stack trace in place of the
            ' reflection wrapper, so a failure points into the program. The Return below is never
            ' reached.
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function

    Public Function Setting(ByVal name As String) As Object
        ' Returns Nothing until the key has been written, as on a fresh registry.
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\EVRAFEN\EvtaVan")
        Return If(key Is Nothing, Nothing, key.GetValue(name))
    End Function

    Public Function GetField(ByVal target As Object, ByVal name As String) As Object
        ' Because GetField returns Nothing for a name it does not find, a wrong name ends in a
        ' NullReferenceException.
        Return target.GetType().GetField(name, Flags).GetValue(target)
    End Function

    Public Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, Flags).SetValue(target, value)
    End Sub

    Public Sub Execute(ByVal sql As String)
        ' The program's shared connection is opened only for this statement and is closed in
        ' Finally even when the SQL fails, so it is left closed afterwards.
        Connection.CnSQL.Open()
        Try
            Call New System.Data.SqlServerCe.SqlCeCommand(sql, Connection.CnSQL).ExecuteNonQuery()
        Finally
            Connection.CnSQL.Close()
        End Try
    End Sub

    Public Function Query(ByVal sql As String) As List(Of Object())
        Dim rows As New List(Of Object())
        Connection.CnSQL.Open()
        Try
            Dim reader As System.Data.SqlServerCe.SqlCeDataReader = New System.Data.SqlServerCe.SqlCeCommand(sql, Connection.CnSQL).ExecuteReader()
            While reader.Read()
                ' Each row is copied into a new array sized by FieldCount, so results compare with
                ' nested Object arrays through [Is].EqualTo. A NULL column comes back as
                ' DBNull.Value.
                Dim row(reader.FieldCount - 1) As Object
                For i As Integer = 0 To reader.FieldCount - 1
                    row(i) = reader.GetValue(i)
                Next
                rows.Add(row)
            End While
            reader.Close()
        Finally
            Connection.CnSQL.Close()
        End Try
        Return rows
    End Function

    Public Sub AddAccount(ByVal main As FrmMain, ByVal name As String, ByVal opening As String, ByVal positive As Boolean)
        ' Calls the same handlers the user's taps do: open the accounts, open a blank account
        ' form, fill it in and save.
        Run(main, "AccBtn_Click")
        Run(main, "OpenNewAccount")
        main.AccTxt.Text = name
        main.OpBalTxt.Text = opening
        main.NegPos.Checked = positive
        Run(main, "BtnAccSave_Click")
    End Sub

    ' Chooses the icon as the user does: a tap opens the selector, a tap on a cell picks it.
    Public Sub ChooseIcon(ByVal main As FrmMain, ByVal iconId As Integer)
        Dim down As MethodInfo = GetType(Control).GetMethod("OnMouseDown", Flags)
        down.Invoke(main.ImSel, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
        ' Icons are numbered from 1. The clicks assume five cells per row, 21 pixels apart,
        ' starting at (5, 5). For icon 13, i is 12, which gives column 2 and row 2 and a click at
        ' (47, 47).
        Dim i As Integer = iconId - 1
        down.Invoke(main.ImSel, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5 + 21 * (i Mod 5), 5 + 21 * (i \ 5), 0)})
    End Sub

    Public Sub AddBudget(ByVal main As FrmMain, ByVal name As String, ByVal iconId As Integer)
        Run(main, "BudBtn_Click")
        Run(main, "OpenNewBudget")
        main.BudTxt.Text = name
        ChooseIcon(main, iconId)
        Run(main, "BtnBudSave_Click")
    End Sub

    Public Sub Choose(ByVal box As ComboBox, ByVal text As String)
        For i As Integer = 0 To box.Items.Count - 1
            ' The first item whose text matches exactly is selected. Setting SelectedIndex raises
            ' the box's change event, as RegisterTests shows when index 0 opens the budget form.
            If box.Items(i).ToString() = text Then
                box.SelectedIndex = i
                Return
            End If
        Next
        ' A missing text fails the test at once instead of leaving the previous selection in
        ' place.
        Throw New ArgumentException(text & " is not in the list")
    End Sub

    ' kind: "Income", "Expense" or "Transfer".
    Public Sub AddType(ByVal main As FrmMain, ByVal name As String, ByVal budget As String, ByVal kind As String)
        Run(main, "TrBtn_Click")
        Run(main, "OpenNewTransactionType")
        main.MyTxt1.Text = name
        Choose(main.BudCmb, budget)
        Choose(main.TypeCmb, kind)
        Run(main, "BtnTrSave_Click")
    End Sub

    ' Picks the account in the register's accounts menu.
    Public Sub SelectAccount(ByVal main As FrmMain, ByVal name As String)
        Run(main, "JfBtn_Click")
        PickAccount(main, name)
    End Sub

    Public Sub PickAccount(ByVal main As FrmMain, ByVal name As String)
        ' When no item matches, the name must already be the current account. The menu's caption
        ' shows that account as "< name >", and the tests find it missing from the items.
        For Each item As MenuItem In main.MnAccounts.MenuItems
            If item.Text = name Then
                item.PerformClick()
                Return
            End If
        Next
        Assert.That(main.MnAccounts.Text, [Is].EqualTo("< " & name & " >"))
    End Sub

    Public Sub AddEntry(ByVal main As FrmMain, ByVal day As Date, ByVal budget As String, ByVal type As String, ByVal sum As String, ByVal positive As Boolean)
        Run(main, "OpenNewTransaction")
        ' The date picker is reached through its private field pickStAR.
        DirectCast(GetField(main, "pickStAR"), DalneRio.DateTimePickerControl.DateTimePicker).Value = day
        Choose(main.BudCmb, budget)
        Choose(main.TransCmb, type)
        main.SumTxt.Text = sum
        main.NegPos.Checked = positive
        Run(main, "BtnJFSave_Click")
    End Sub

    ' The register's lines as the grid holds them: date, description, sum.
    Public Function GridLines(ByVal grid As DalneRio.EVRAFEN.Controls.CustomizedGrid.MySuperGrid, ByVal ParamArray columns() As Integer) As List(Of String)
        Dim lines As New List(Of String)
        ' SLine is moved line by line from 0, and the listed columns of each line are joined with
        ' "|": columns 2 and 3 give "Salary|50.00". The first IndexOutOfRangeException ends the
        ' walk, and SLine is then set back so the selection is left as it was.
        Dim keep As Integer = grid.SLine
        Dim i As Integer = 0
        Do
            grid.SLine = i
            Try
                lines.Add(String.Join("|", columns.Select(Function(c) CStr(grid(c)))))
            Catch ex As IndexOutOfRangeException
                Exit Do
            End Try
            i += 1
        Loop
        grid.SLine = keep
        Return lines
    End Function

    ' Answers the modal window on top: a message box gets the next DialogResult queued (OK or Yes
    ' when none is), a file dialog the next file name.
    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        ' OpenForms is copied first, because a button click closes its form and would change the
        ' collection while it is being walked.
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            Dim kind As String = f.GetType().Name
            If kind = "MessageBoxForm" Then
                ' The text is read by reflection from the box's private field msgbox_text.
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", Flags).GetValue(f)))
                ' Only a DialogResult at the head is used. Any other head stays queued, and the
                ' box then falls to the OK or Yes choice below.
                Dim wanted As DialogResult = If(Answers.Count > 0 AndAlso TypeOf Answers.Peek() Is DialogResult, DirectCast(Answers.Dequeue(), DialogResult), DialogResult.None)
                Dim buttons As List(Of Button) = f.Controls.OfType(Of Button)().ToList()
                ' Button texts are matched with ampersands removed against the result's name, so
                ' "&Yes" matches DialogResult.Yes.
                Dim chosen As Button = buttons.Find(Function(b) b.Text.Replace("&", "") = wanted.ToString())
                If chosen Is Nothing Then chosen = buttons.Find(Function(b) b.Text.Replace("&", "") = "OK" OrElse b.Text.Replace("&", "") = "Yes")
                chosen.PerformClick()
            ElseIf kind = "DialogForm" AndAlso Answers.Count > 0 AndAlso TypeOf Answers.Peek() Is String Then
                ' The file name box is the ComboBox of exactly that type with DropDown style, so
                ' derived combo boxes and drop-down lists are passed over.
                Dim name As ComboBox = f.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                name.Text = CStr(Answers.Dequeue())
                ' The Save or Open click is posted with BeginInvoke, so it runs after this Tick
                ' has returned, with the new name already in place.
                f.BeginInvoke(New Action(AddressOf f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick))
            ElseIf (kind = "DebCredForm" OrElse kind = "FrmRecurringAdd" OrElse kind = "FrmAbout") AndAlso Answers.Count > 0 AndAlso TypeOf Answers.Peek() Is Action(Of Form) Then
                ' Run from the form's message loop, so that the windows it opens are answered too.
                f.BeginInvoke(Answers.Dequeue(), f)
            End If
        Next
    End Sub
End Module
