Imports System.Reflection

''' <summary>
''' Starts FrmMain on a fresh data folder and registry, calls its handlers as the program's events
''' do, and answers the modal windows that they open (message boxes, file dialogs) in order.
''' </summary>
Public Module Harness
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Answers As New Queue(Of Object)
    Private WithEvents Ticker As Timer
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Function StartMain(ByVal Optional trial As Boolean = True) As FrmMain
        Dim dir As String = Path.Combine(Path.GetTempPath(), "evtavan-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "Language.txt"), Path.Combine(dir, "Language.txt"))
        For Each name As String In New String() {"SOFTWARE\EVRAFEN", "SOFTWARE\ZENNEDEX", "ControlPanel", "SOFTWARE\Azr"}
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(name, False)
        Next
        Messages.Clear()
        Answers.Clear()
        Connection.MyPath = dir
        Connection.CurrentLang = Linguistics.Languages.English
        Connection.PermitWork = True
        Connection.FillLanguages()
        If Ticker Is Nothing Then
            Ticker = New Timer()
            Ticker.Interval = 50
            Ticker.Start()
        End If
        Dim main As New FrmMain()
        main.Show()
        ' The program's first activation: the trial date is written and recurring entries posted.
        If trial Then Run(main, "FrmMain_Activated", main, EventArgs.Empty)
        Return main
    End Function

    Public Function Run(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim m As MethodInfo = target.GetType().GetMethod(name, Flags)
        Try
            Return m.Invoke(target, If(args.Length = 0 AndAlso m.GetParameters().Length = 2, New Object() {Nothing, EventArgs.Empty}, args))
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function

    Public Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, Flags).GetValue(target)
    End Function

    Public Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, Flags).SetValue(target, value)
    End Sub

    Public Function Query(ByVal sql As String) As List(Of Object())
        Dim rows As New List(Of Object())
        Connection.CnSQL.Open()
        Try
            Dim reader As System.Data.SqlServerCe.SqlCeDataReader = New System.Data.SqlServerCe.SqlCeCommand(sql, Connection.CnSQL).ExecuteReader()
            While reader.Read()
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

    ' Answers the modal window on top: a message box gets the next DialogResult queued (OK or Yes
    ' when none is), a file dialog the next file name.
    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            Dim kind As String = f.GetType().Name
            If kind = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", Flags).GetValue(f)))
                Dim wanted As DialogResult = If(Answers.Count > 0 AndAlso TypeOf Answers.Peek() Is DialogResult, DirectCast(Answers.Dequeue(), DialogResult), DialogResult.None)
                Dim buttons As List(Of Button) = f.Controls.OfType(Of Button)().ToList()
                Dim chosen As Button = buttons.Find(Function(b) b.Text.Replace("&", "") = wanted.ToString())
                If chosen Is Nothing Then chosen = buttons.Find(Function(b) b.Text.Replace("&", "") = "OK" OrElse b.Text.Replace("&", "") = "Yes")
                chosen.PerformClick()
            End If
        Next
    End Sub
End Module
