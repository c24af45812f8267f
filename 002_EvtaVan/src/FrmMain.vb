' Declares the Windows CE native functions the main form can call (starting a process, waiting on
' a handle, closing a handle, finding a window), together with the controls and state fields of
' the main form. A shared three-argument CreateProcess wrapper fills in defaults and forwards to
' the ten-argument native import of the same name. The overload is chosen by argument count. The
' remaining members are the menus, buttons, grid, panels and state flags that the other parts of
' this partial class work with.
#Region "Imports"
Imports Microsoft.WindowsCE.Forms
Imports DalneRio.EVRAFEN.Controls
Imports DalneRio.EVRAFEN.Controls.CustomizedGrid
Imports System.Reflection

#End Region

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Declarations"

#Region "Win32 declarations"

    ''' <summary>
    ''' Native import from CoreDll, the Windows CE system library. Its ten-parameter signature
    ''' separates it from the shared wrapper below, so calls with all ten arguments bind here. si is
    ''' passed as a raw byte block, and pi is the ProcessInfo object handed to the native call.
    ''' </summary>
    Public Declare Function CreateProcess Lib "CoreDll.dll" Alias "CreateProcess" (ByVal imageName As String, ByVal cmdLine As String, ByVal lpProcessAttributes As IntPtr, ByVal lpThreadAttributes As IntPtr, ByVal boolInheritHandles As Int32, ByVal dwCreationFlags As Int32, ByVal lpEnvironment As IntPtr, ByVal lpszCurrentDir As IntPtr, ByVal si() As Byte, ByVal pi As ProcessInfo) As Integer


    ''' <summary>
    ''' Blocks on the given handle for up to Wait milliseconds and returns an integer code telling
    ''' whether the object was signalled or the wait timed out.
    ''' </summary>
    Public Declare Function WaitForSingleObject Lib "CoreDll.dll" Alias "WaitForSingleObject" (ByVal Handle As IntPtr, ByVal Wait As Integer) As Integer
    Public Declare Function GetLastError Lib "CoreDll.dll" Alias "GetLastError" () As Integer
    ''' <summary>
    ''' Releases a kernel handle, such as the process and thread handles a successful CreateProcess
    ''' returns. A nonzero result means success.
    ''' </summary>
    Public Declare Function CloseHandle Lib "CoreDll.dll" Alias "CloseHandle" (ByVal Handle As IntPtr) As Integer

    ''' <summary>
    ''' Binds to the wide-character FindWindowW. It takes class and window names as character arrays
    ''' and returns IntPtr.Zero when no top-level window matches.
    ''' </summary>
    Private Declare Function FindWindow Lib _
"Coredll" Alias "FindWindowW" (ByVal lpClassName As Char(), ByVal lpWindowName As Char()) As IntPtr

    ''' <summary>
    ''' Starts ExeName with CmdLine using default security, inheritance, environment and directory
    ''' settings. It returns True only when the native call reports success, so callers must check
    ''' the result before relying on pi.
    ''' </summary>
    Public Shared Function CreateProcess(ByVal ExeName As String, ByVal CmdLine As String, ByVal pi As ProcessInfo) As Boolean

        Dim si() As Byte
        Dim ReturnValue As Integer

        If pi Is Nothing Then pi = New ProcessInfo()
        ' ReDim with an upper bound of 128 yields 129 zero-filled bytes (indices 0 to 128), which
        ' serve as the startup-information block.
        ReDim si(128)

        ' Passes null attributes, 0 for handle inheritance, creation flags 0, and null environment
        ' and current directory, so the child uses the defaults.
        ReturnValue = CreateProcess(ExeName, CmdLine, IntPtr.Zero, IntPtr.Zero, 0, &H0, IntPtr.Zero, IntPtr.Zero, si, pi)


        ' The native call returns nonzero on success and 0 on failure; after a failure,
        ' GetLastError gives the reason.
        Return ReturnValue <> 0

    End Function


#End Region


#Region "Local declarations"


    ''' <summary>
    ''' The menu items and buttons are declared WithEvents so that Handles clauses elsewhere in the
    ''' partial class can bind to their events.
    ''' </summary>
    Friend WithEvents MnRestore As System.Windows.Forms.MenuItem
    Friend WithEvents CategoriesStp As System.Windows.Forms.MenuItem
    Friend WithEvents AccountsStp As System.Windows.Forms.MenuItem
    Friend WithEvents TransTpesStp As System.Windows.Forms.MenuItem
    Friend WithEvents MnAbout As System.Windows.Forms.MenuItem
    Friend WithEvents RegisterStp As System.Windows.Forms.MenuItem
    Friend WithEvents DisplayMonth As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents DisplayYear As System.Windows.Forms.MenuItem
    Friend WithEvents DisplayAll As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents NavPan As System.Windows.Forms.Panel
    Friend WithEvents TrBtn As AdvancedButton
    Friend WithEvents JfBtn As AdvancedButton
    Friend WithEvents AccBtn As AdvancedButton
    Friend WithEvents BudBtn As AdvancedButton
    Friend WithEvents Acc1Btn As AdvancedButton
    Friend WithEvents FormPanel As System.Windows.Forms.Panel
    Friend WithEvents BudRepBtn As AdvancedButton
    Friend WithEvents FormLabel As System.Windows.Forms.Label
    Friend WithEvents ABRepBtn As AdvancedButton
    Friend WithEvents BtnRepOpt As AdvancedButton
    Friend WithEvents RepOptMenu As System.Windows.Forms.ContextMenu

    Friend WithEvents ItmHideTotalSdo As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' This is the Windows CE soft input panel component, through which the form can show or hide
    ''' the on-screen keyboard.
    ''' </summary>
    Friend WithEvents MyKeyboard As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents ItmCSVexport As System.Windows.Forms.MenuItem
    Friend WithEvents ItmHTMexport As System.Windows.Forms.MenuItem
    Friend WithEvents ItmXMLexport As System.Windows.Forms.MenuItem
    Friend WithEvents pWork As System.Windows.Forms.Panel
    Friend WithEvents MyGrid As CustomizedGrid.MySuperGrid
    Friend WithEvents MyLab1 As System.Windows.Forms.Label
    Friend WithEvents MenuItemFra As System.Windows.Forms.MenuItem
    Friend WithEvents MnHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemEng As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem

    Friend Manage As FormSwitch()
    Dim FormActive As String

    ''' <summary>
    ''' These bars are declared without WithEvents, so their events can only be attached with
    ''' AddHandler, not with Handles clauses.
    ''' </summary>
    Friend BalLab As BarText
    Friend BalHeadLab As BarText
    Friend WithEvents MenuItemLng As System.Windows.Forms.MenuItem
    Dim HideTotalSdo As Boolean
    Dim SelTrLine As Integer
    Dim AccountSelected As Integer
    Dim AccountBalance As Decimal
    Dim SelLine As Integer
    Dim Added As Boolean
    Dim SortJFstr As String
    Dim inCall As Boolean
    Dim inCall2 As Boolean
    Dim TransferON As Boolean
    Dim SelectedDate As Date
    Dim SelAccLine As Integer
    Dim SelBudLine As Integer

    Dim pickStAR As DalneRio.DateTimePickerControl.DateTimePicker
    Dim pickEnAR As DalneRio.DateTimePickerControl.DateTimePicker
    Dim StartDate As Date
    Dim EndDate As Date
    Dim ShowTransactions As Boolean

    Dim DG_Icons() As Bitmap
    Dim ActiveDate As Date

    Dim Connected As Boolean


    Dim asm As [Assembly]
    Dim xmlDoc As System.Xml.XmlDocument

    'Global dataset as base for all cross-form data retrieval from DB
    Dim Ds As DataSet
    Dim RegisterFilled As Boolean
    Dim TransactionTypesFilled As Boolean
    Dim BudgetsFilled As Boolean
    Dim AccountsFilled As Boolean
    Dim RecurringsFilled As Boolean

    Dim InCallFormData As InCallFormDataTemplate
    Dim InCallFormData2 As InCallFormDataTemplate

    Dim arrB() As Balances

    Dim Total As Decimal
    Dim Period As Decimal
    Dim PanActive As Boolean
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' The image list holds the bitmaps that controls such as the navigation buttons can reference
    ''' by index.
    ''' </summary>
    Friend WithEvents IML As System.Windows.Forms.ImageList
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents MnBackup As System.Windows.Forms.MenuItem
#End Region



#End Region

End Class
