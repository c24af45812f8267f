' Handles the main form's menu and window events. Report, export and new-record commands branch on
' the FormActive string and go to the handler for the view on screen. Language and hide-totals
' choices are stored as string values under one HKLM registry key. On each activation the form
' checks whether the calendar date has changed, and if so it runs the day-start checks and
' recurring transactions before refreshing the journal register. Closing saves the selected
' account and disposes the shared connection CnSQL, which DeleteDB also closes before it removes
' the database file and calls F_Connect.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Data
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Math
Imports System.Reflection
Imports System.Resources
Imports System.Xml
Imports System.Windows.Forms
Imports OpenNETCF.Win32
Imports ctls

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region " Déclaration des variables "

    ''' <summary>
    ''' Carries a calling form ID, two strings, a date and two combo values. Clear resets the same
    ''' fields to the same values as New, and neither touches FieldDte, so it keeps its default or
    ''' last value.
    ''' </summary>
    Private Class InCallFormDataTemplate
        Public CallingFormID As Integer
        Public FieldOne As String
        Public FieldDte As Date
        Public FieldTwo As String
        Public ComboOne As Integer
        Public ComboTwo As Integer
        Sub New()
            CallingFormID = 0
            FieldOne = ""
            FieldTwo = ""
            ComboOne = 0
            ComboTwo = 0
        End Sub
        Sub Clear()
            Me.CallingFormID = 0
            Me.FieldOne = ""
            Me.FieldTwo = ""
            Me.ComboOne = 0
            Me.ComboTwo = 0

        End Sub
    End Class

    Private Structure Balances
        Dim Balance As Decimal
        Dim totalBalance As Decimal
    End Structure

    ''' <summary>
    ''' Chosen by the three export menu handlers and passed unchanged to the ..._Export method of
    ''' the active view.
    ''' </summary>
    Private Enum ExportType
        XML = 0
        CSV = 1
        HTML = 2
    End Enum

    Private Structure NumberTxt
        Dim Value As String
        Dim BoolValue As Boolean
    End Structure

    Private Structure Periodicity
        Dim Units As String
        Dim NumberOf As Integer
    End Structure

    Private Structure RecurringTransaction
        Dim RecID As Integer
        Dim RecTransactionTypeID As Integer
        Dim Periodicity As Integer
        Dim DebetID As Integer
        Dim CreditID As Integer
        Dim Starts As Date
        Dim Ends As Date
        Dim Amount As String
        Dim ExecutedUpTo As Date
    End Structure

#End Region

#Region " MENU: Rapports "

    ''' <summary>
    ''' ShowTransactions is set before the branch, so opening the budget report and refreshing one
    ''' that is already open both see it as True. An active RP_Budgets view is refreshed in place
    ''' rather than opened again.
    ''' </summary>
    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        ShowTransactions = True
        If Me.FormActive <> "RP_Budgets" Then
            Me.OpenForm(FormID.RP_Budgets, True)
        Else
            Me.BtnBudRefresh_Click()
        End If
    End Sub

    ''' <summary>
    ''' The flag is stored as the strings "True" or "False", the only stored forms FrmMain_Load
    ''' recognises. The menu check mark is kept in step with the flag. Only the three report views
    ''' are refreshed at once, so totals appear or vanish immediately there, and other views keep
    ''' their current display.
    ''' </summary>
    Private Sub ItmHideTotalSdo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItmHideTotalSdo.Click
        If HideTotalSdo = False Then
            HideTotalSdo = True
            writeHideTotals("True")
            ItmHideTotalSdo.Checked = True
        Else
            HideTotalSdo = False
            writeHideTotals("False")
            ItmHideTotalSdo.Checked = False
        End If
        Select Case Me.FormActive
            Case "RP_Budgets"
                Me.BtnBudRefresh_Click()
            Case "Account_1_1"
                Me.BtnAccRefresh_Click()
            Case "Account_Balances"
                Me.BtnABRefresh_Click()
        End Select
    End Sub

    ''' <summary>
    ''' All three export handlers pass the format to the same ..._Export method. Views outside these
    ''' three do nothing.
    ''' </summary>
    Private Sub ItmCSVexport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItmCSVexport.Click
        Select Case Me.FormActive
            Case "Account_1_1"
                Me.Account_1_1_Export(ExportType.CSV)
            Case "Account_Balances"
                Me.Account_Balances_Export(ExportType.CSV)
            Case "RP_Budgets"
                Me.RP_Budgets_Export(ExportType.CSV)
        End Select
    End Sub

    Private Sub ItmHTMexport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItmHTMexport.Click
        Select Case Me.FormActive
            Case "Account_1_1"
                Me.Account_1_1_Export(ExportType.HTML)
            Case "Account_Balances"
                Me.Account_Balances_Export(ExportType.HTML)
            Case "RP_Budgets"
                Me.RP_Budgets_Export(ExportType.HTML)
        End Select
    End Sub

    Private Sub ItmXMLexport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItmXMLexport.Click
        Select Case Me.FormActive
            Case "Account_1_1"
                Me.Account_1_1_Export(ExportType.XML)
            Case "Account_Balances"
                Me.Account_Balances_Export(ExportType.XML)
            Case "RP_Budgets"
                Me.RP_Budgets_Export(ExportType.XML)
        End Select
    End Sub

#End Region

#Region " Sous-Menu d'options (en icone Menu-Down)"

    ''' <summary>
    ''' The check mark is synced from HideTotalSdo before the popup opens, because FrmMain_Load sets
    ''' the flag from the registry without touching the menu item. The popup is placed at the fixed
    ''' point (100, 60).
    ''' </summary>
    Private Sub BtnRepOpt_Click() Handles BtnRepOpt.Click
        If Me.HideTotalSdo = True Then ItmHideTotalSdo.Checked = True Else _
            ItmHideTotalSdo.Checked = False
        Dim p As New Point(100, 60)
        Me.RepOptMenu.Show(New Control(), p)
    End Sub

#End Region

#Region " Language Selection "

    ''' <summary>
    ''' The key is created first so that the writable OpenSubKey finds it on a first run. Any
    ''' registry error is shown in a message box and not passed on. CurrentLang is not changed here.
    ''' </summary>
    Private Sub ChangeLanguage(ByVal Language As String)
        Dim R As RegistryKey
        Try
            R = Registry.LocalMachine.CreateSubKey("SOFTWARE\EVRAFEN\EvtaVan")
            R.Dispose()
            R = Registry.LocalMachine.OpenSubKey("SOFTWARE\EVRAFEN\EvtaVan", True)
            R.SetValue("Language", Language)
            R.Dispose()
        Catch Ex As Exception
            MsgBox(Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The confirmation text is looked up with CurrentLang, so it appears in the language in use
    ''' before the change.
    ''' </summary>
    Private Sub MenuItemEng_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemEng.Click
        Me.ChangeLanguage(Linguistics.Languages.English.ToString)
        MessageBox.Show(GetControlText("FrmMain", "MsgChangeLang", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
    End Sub

    Private Sub MenuItemFra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemFra.Click
        Me.ChangeLanguage(Linguistics.Languages.French.ToString)
        MessageBox.Show(GetControlText("FrmMain", "MsgChangeLang", CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
    End Sub

#End Region

#Region " Menu '2 Supprimer DB & créer DB Vide' "

    ''' <summary>
    ''' Errors from closing are ignored so that a connection that is already closed or Nothing does
    ''' not stop the rest. The connection is released before the file is deleted, and F_Connect runs
    ''' only after the file is gone.
    ''' </summary>
    Private Sub DeleteDB()
        Try
            CnSQL.Close()
            CnSQL = Nothing
        Catch Ex As Exception
        End Try
        If System.IO.File.Exists(MyPath & "\mf.sdf") Then System.IO.File.Delete(MyPath & "\mf.sdf")
        F_Connect()
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DeleteDB()
    End Sub

#End Region

#Region " On quitting the application "

    ''' <summary>
    ''' The selected account is written before the connection is disposed. After this CnSQL is
    ''' Nothing, so no later handler may use it.
    ''' </summary>
    Private Sub FrmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        WriteSelectedAccount(AccountSelected)
        CnSQL.Dispose()
        CnSQL = Nothing
    End Sub

#End Region

#Region " Creating a new Record !"

    ''' <summary>
    ''' B and E2 are placeholders that fill the event-handler signatures of the Open... methods.
    ''' Views not listed here ignore the command.
    ''' </summary>
    Private Sub MenuItemNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemNew.Click
        '===== Menu 1 booth to open new transactions (envoke frm_Trsaction form) =========!
        Dim B As New Object
        Dim E2 As New System.EventArgs
        Select Case Me.FormActive
            Case "Transaction_Types"
                OpenNewTransactionType(B, E2)
            Case "Journal_Fact"
                ' An AccountSelected of 0 means no account is chosen. The user is offered the new
                ' account form instead of a new transaction.
                If AccountSelected = 0 Then
                    If MessageBox.Show(GetControlText("FrmMain", "MsgNoSelAcc", CurrentLang), "Money Expert", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                        Me.OpenForm(FormID.Add_Account, True)
                    End If
                Else
                    OpenNewTransaction(B, E2)
                End If
            Case "Accounts"
                OpenNewAccount(B, E2)
            Case "Budgets"
                OpenNewBudget(B, E2)
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Close raises Closing, which writes the selected account again and then disposes the
    ''' connection.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        WriteSelectedAccount(AccountSelected)
        Me.Close()
    End Sub

#Region " Nouveau jour, Paiements récurrents & Active Barre "

    ''' <summary>
    ''' A PermitWork of False on entry returns at once without closing the form. Otherwise the
    ''' day-start work runs only when ActiveDate differs from today. For example, with ActiveDate
    ''' set to yesterday, the first activation today runs it and sets ActiveDate, and later
    ''' activations on the same day skip it. PermitWork is read again after Inserting_iDate and
    ''' ProverkaPrav. If it is then False, ActiveDate stays unchanged and the final check closes the
    ''' form.
    ''' </summary>
    Private Sub FrmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        '****************************************
        '     VERIF POUR NOUVEAU JOUR (iDate)
        '****************************************

        If PermitWork = False Then Exit Sub
        If ActiveDate <> Now.Date Then
            Inserting_iDate()
            ProverkaPrav()
            If PermitWork = True Then
                ActiveDate = Now.Date

                '************************************************
                '   PAIEMENTS RECURRENTS DEVENANTS DUS
                '************************************************
                '*************************************************
                '   ACTUALISATION DES DONNEES DES REGISTRES
                '*************************************************

                If Connected = True Then
                    ' ActiveDate is already set to today, so if the recurring run throws, the
                    ' error is shown and the run is not retried until the date changes.
                    Try
                        Execute_Recurring()

                        ' The register is rebuilt only when the journal is the open view and Added
                        ' is True. Clear comes before Fill, which comes before the journal reload.
                        If FormActive = "Journal_Fact" And Added = True Then
                            Register_Clear()
                            Fill_Register()
                            Journal_Fact_Load(AccountSelected, SortJFstr)
                        End If
                    Catch Ex As Exception
                        MessageBox.Show(Ex.Message)
                    End Try
                End If

            End If

        End If
        ' This is reached with False only when the day-start checks cleared PermitWork, because a
        ' False value on entry has already returned.
        If PermitWork = False Then Me.Close()

    End Sub

#End Region

#Region "  A P R O P O S "

    Private Sub MnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnAbout.Click
        Dim About As New FrmAbout()
        About.ShowDialog()
        ' The dialog is disposed after ShowDialog returns, since a modal form is not disposed by
        ' closing it.
        About.Dispose()
    End Sub

    ' Passed to the native CreateProcess, which needs the fields in declared order.
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)>
    Public Class ProcessInfo
        Public hProcess As IntPtr
        Public hThread As IntPtr
        Public ProcessId As Integer
        Public ThreadId As Integer
    End Class

    ''' <summary>
    ''' Starts the platform help viewer through CreateProcess, with the help page and its anchor as
    ''' the command line. pi receives the process and thread handles and IDs.
    ''' </summary>
    Private Sub MnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnHelp.Click
        ' PEGHELP.EXE 
        Dim byteASM() As Byte
        Dim pi As New ProcessInfo()
        Dim fName As String = _
              "peghelp.exe"
        Dim cmdLine As String = _
              "\Windows\mex.htm#Main_Contents"

        CreateProcess(fName, cmdLine, _
                                0, 0, 0, 0, 0, 0, byteASM, pi)

    End Sub

#End Region

#Region " Active Barre "

    ''' <summary>
    ''' Holds the text, font and box (left, top, width, height) of a label that NavPan_Paint draws
    ''' by hand, so the text can be right-aligned inside the box.
    ''' </summary>
    Public Class BarText
        Private wFtxt As String
        Private wStxt As String
        Private wLeft, wTop, wCx, wCy As Integer
        Private wFont As Font

        Sub New(ByVal Left As Integer, ByVal Top As Integer, ByVal Cx As Integer, ByVal Cy As Integer)
            wLeft = Left
            wTop = Top
            wCx = Cx
            wCy = Cy
            wFont = New Font("Tahoma", 7, FontStyle.Bold)
        End Sub
        ''' <summary>
        ''' Measures the text on a scratch bitmap of the box's size and returns the box width minus
        ''' the text width, which is the x offset that right-aligns the text. For example, a width
        ''' of 80 and text 50.4 wide give 29.6, which is stored as 30 in the Integer. Text wider
        ''' than the box gives a negative offset, so it starts left of Left.
        ''' </summary>
        ReadOnly Property StringPosition() As Integer
            Get
                Dim x As Integer
                Dim b As New Bitmap(wCx, wCy)
                Dim g As Graphics = Graphics.FromImage(b)
                Dim sz As SizeF
                sz = g.MeasureString(Me.Text, Me.Font)
                x = wCx - sz.Width
                b.Dispose()
                g.Dispose()
                Return x
            End Get
        End Property

        Public Property Font() As Font
            Get
                Return Me.wFont
            End Get
            Set(ByVal Value As Font)
                Me.wFont = Value
            End Set
        End Property
        Public Property Text() As String
            Get
                Return Me.wFtxt
            End Get
            Set(ByVal Value As String)
                Me.wFtxt = Value
            End Set
        End Property
        ReadOnly Property Left() As Integer
            Get
                Return wLeft
            End Get
        End Property
        ReadOnly Property Top() As Integer
            Get
                Return wTop
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The strip image is tiled from x = 154 in steps of 22 while x &lt;= 240, so copies are drawn
    ''' at 154, 176, 198 and 220. 242 ends the loop. Each copy is reloaded from the embedded
    ''' resource and disposed by Using.
    ''' </summary>
    Private Sub NavPan_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles NavPan.Paint
        Dim shadowBrush As New SolidBrush(Color.GreenYellow)
        Dim brush As New SolidBrush(Color.Gold)

        Dim g As Graphics = e.Graphics
        Dim x As Integer = 154
        While x <= 240
            Using barre As New Bitmap(asm.GetManifestResourceStream("EvtaVan.Barre.gif"))
                g.DrawImage(barre, x, 0)
            End Using
            x = x + 22
        End While
        ' The labels are drawn after the images so the text sits on top. Each is drawn at Left +
        ' StringPosition, so its right edge lines up with Left plus the box width.
        g.DrawString(BalHeadLab.Text, BalHeadLab.Font, shadowBrush, BalHeadLab.Left + BalHeadLab.StringPosition, BalHeadLab.Top)
        g.DrawString(BalLab.Text, BalLab.Font, brush, BalLab.Left + BalLab.StringPosition, BalLab.Top)
        shadowBrush.Dispose()
        brush.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' A missing key, a missing value or any exception leaves HideTotalSdo False. A stored value
    ''' other than "True" or "False" leaves the field as it was. The menu item for CurrentLang is
    ''' then checked.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim R As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\EVRAFEN\EvtaVan", True)
            If R.GetValue("HideTotals") = Nothing Then
                HideTotalSdo = False
            ElseIf R.GetValue("HideTotals") = "False" Then
                HideTotalSdo = False
            ElseIf R.GetValue("HideTotals") = "True" Then
                HideTotalSdo = True
            End If
            R.Dispose()
        Catch Ex As Exception
            HideTotalSdo = False
        End Try
        If CurrentLang = Linguistics.Languages.English Then
            MenuItemEng.Checked = True
        ElseIf CurrentLang = Linguistics.Languages.French Then
            MenuItemFra.Checked = True
        ElseIf CurrentLang = Linguistics.Languages.German Then
        End If
    End Sub

#Region " writeHideTotals "

    ''' <summary>
    ''' Uses the same create-then-reopen sequence as ChangeLanguage, so the first write works when
    ''' the key is absent. FrmMain_Load reads the value back.
    ''' </summary>
    Private Sub writeHideTotals(ByVal value As String)
        Dim R As RegistryKey
        Try
            R = Registry.LocalMachine.CreateSubKey("SOFTWARE\EVRAFEN\EvtaVan")
            R.Dispose()
            R = Registry.LocalMachine.OpenSubKey("SOFTWARE\EVRAFEN\EvtaVan", True)
            R.SetValue("HideTotals", value)
            R.Dispose()
        Catch Ex As Exception
            MsgBox(Ex.Message)
        End Try
    End Sub

#End Region

End Class
