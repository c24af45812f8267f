' Holds the program's shared state and startup path. Main finds the executable's folder, loads
' localized strings from Language.txt, picks the language from the registry, shows a Launch splash
' and runs FrmMain. F_Connect builds the connection string for mf.sdf beside the executable; when
' that file is missing, it creates the database with five tables and their identity indexes.
' Decode and FillLanguages parse the string file into a Translation table that GetControlText
' queries, so FillLanguages must run before any text lookup, and MyPath must be set before either
' file is touched.
Imports System.Drawing
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlServerCe
Imports System.IO

Module Connection
    Public MPS As Point
    Public MyPath As String
    Public CS As String
    Public CnSQL As SqlCeConnection
    Public EndLoad As Boolean
    Public DebetValue As Integer
    Public CreditValue As Integer
    Public regInfoStr As String
    Public Loading As Integer
    ''' <summary>
    ''' This stays Nothing until FillLanguages runs, and GetControlText reads it, so every lookup
    ''' depends on that call having happened first.
    ''' </summary>
    Private Translation As Linguistics.Translation
    Public CurrentLang As Linguistics.Languages
    Public PermitWork As Boolean = True
    Public Sub F_Connect()
        Try
            CS = "Data Source=" + MyPath + "\mf.sdf"
            ' An existing file is only opened and closed to prove it is reachable; its schema is
            ' not checked or altered.
            If File.Exists(MyPath + "\mf.sdf") Then
                CnSQL = New SqlCeConnection(CS)
                CnSQL.Open()
                CnSQL.Close()
            Else
                ' The file and schema are created only when mf.sdf is absent, and every table gets
                ' an IDENTITY(1,1) key backed by a unique index.
                Dim En As SqlCeEngine = New SqlCeEngine("Data Source = " + MyPath + "\mf.sdf")
                En.CreateDatabase()

                CnSQL = New SqlCeConnection(CS)
                CnSQL.Open()
                Dim SqlStr As String = "CREATE TABLE TblRegister (RegID int IDENTITY(1,1), Dte DATETIME, TransactionType int, FldSum Money, AccountID int, TransferID int, RecurringID int)"
                Dim cmd As SqlCeCommand
                cmd = New SqlCeCommand(SqlStr, CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                SqlStr = "CREATE UNIQUE INDEX idxRegID ON TblRegister (RegID)"
                cmd = New SqlCeCommand(SqlStr, CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                SqlStr = "CREATE TABLE TblAccounts (AccID int IDENTITY(1,1), AccDescr NVARCHAR(50), OpBal MONEY)"
                cmd = New SqlCeCommand(SqlStr, CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                SqlStr = "CREATE UNIQUE INDEX idxAccID ON TblAccounts (AccID)"
                cmd = New SqlCeCommand(SqlStr, CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                SqlStr = "CREATE TABLE TblTransactionTypes (TransID int IDENTITY(1,1), TransDescr NVARCHAR(50), BudgetID INT, TransType int)"
                cmd = New SqlCeCommand(SqlStr, CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                SqlStr = "CREATE UNIQUE INDEX idxTransID ON TblTransactionTypes (TransID)"
                cmd = New SqlCeCommand(SqlStr, CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                SqlStr = "CREATE TABLE TblBudgets (BudID int IDENTITY(1,1), BudDescr NVARCHAR(50), IconID INT)"
                cmd = New SqlCeCommand(SqlStr, CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                SqlStr = "CREATE UNIQUE INDEX idxBudID ON TblBudgets (BudID)"
                cmd = New SqlCeCommand(SqlStr, CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                SqlStr = "CREATE TABLE TblRecurrings (RecID int IDENTITY(1,1), RecTransactionTypeID int, Periodicity int, DebetID INT, CreditID INT, Starts DATETIME, Ends DATETIME, Amount MONEY, ExecutedUpTo DATETIME)"
                cmd = New SqlCeCommand(SqlStr, CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()

                SqlStr = "CREATE UNIQUE INDEX idxRecID ON TblRecurrings (RecID)"
                cmd = New SqlCeCommand(SqlStr, CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Application.Exit()
        Finally
            ' CnSQL is left closed on every path, so whoever uses the shared connection next must
            ' open it.
            If CnSQL IsNot Nothing Then CnSQL.Close()
        End Try
    End Sub


    Public Structure LngData
        ' Структура формата полей текстового файла
        ' с локализованными строками 
        Dim Form As String
        Dim Control As String
        Dim Text As String
        Dim Language As String
    End Structure

    Public Function Decode(ByVal Str As String, ByVal Delimiter As String) As LngData
        ' Разбор строки с локализованным текстом 
        ' объекта на его составные части 
        Dim d As LngData
        Dim StartPos As Integer
        ' InStr is 1-based and returns 0 when the delimiter is absent, which gives Left a negative
        ' length and throws, so each line must hold three delimiters.
        StartPos = InStr(Str, Delimiter)
        d.Form = Left(Str, StartPos - 1)
        ' This cuts off the field and its delimiter. For "FrmMain==\\==lblA==\\==Hi==\\==English",
        ' StartPos is 8, so Right keeps Length - 13 characters, dropping the 7-character field
        ' plus the 6-character delimiter.
        Str = Right(Str, Str.Length - StartPos - Delimiter.Length + 1)
        StartPos = InStr(Str, Delimiter)
        d.Control = Left(Str, StartPos - 1)
        Str = Right(Str, Str.Length - StartPos - Delimiter.Length + 1)
        StartPos = InStr(Str, Delimiter)
        d.Text = Left(Str, StartPos - 1)
        Str = Right(Str, Str.Length - StartPos - Delimiter.Length + 1)
        ' Whatever follows the third delimiter becomes the language, and it must match a Languages
        ' member name such as English for lookups to find it.
        d.Language = Str
        Return d
    End Function

    Public Sub FillLanguages()
        ' Загружаем локализованные строки из текстового файла 
        ' в объект Translation 
        Translation = New Linguistics.Translation
        Dim Delimiter As String = "==\\=="
        Dim Line As String
        Dim sfile As StreamReader
        Dim TempStruct As LngData
        sfile = File.OpenText(MyPath + "\Language.txt")
        ' Peek returns -1 at end of file, so every remaining line, blank ones included, is passed
        ' to Decode.
        While (sfile.Peek <> -1)
            Line = sfile.ReadLine()
            TempStruct = Decode(Line, Delimiter)
            Translation.AddControl(TempStruct.Form, TempStruct.Control, TempStruct.Text, TempStruct.Language)
        End While
        sfile.Close()
    End Sub

    Public Function GetControlText(ByVal form As String, ByVal control As String, ByVal language As Linguistics.Languages) As String
        ' Получаем значение локализованной строки 
        ' для указанного объекта из объекта Translation 
        Return Translation(language, form, control)
    End Function

    Sub Main()
        Dim rk As OpenNETCF.Win32.RegistryKey
        ' MyPath must be set here before FillLanguages and F_Connect build file paths from it.
        MyPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        FillLanguages()
        Dim Lch As Launch
        Try
            rk = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\EVRAFEN\EvtaVan", True)
            ' A missing value selects English; an unrecognized value leaves CurrentLang at its
            ' default, the zero member English.
            If rk.GetValue("Language") = Nothing Then
                CurrentLang = Linguistics.Languages.English
            ElseIf rk.GetValue("Language") = Linguistics.Languages.English.ToString Then
                CurrentLang = Linguistics.Languages.English
            ElseIf rk.GetValue("Language") = Linguistics.Languages.French.ToString Then
                CurrentLang = Linguistics.Languages.French
            ElseIf rk.GetValue("Language") = Linguistics.Languages.German.ToString Then
                CurrentLang = Linguistics.Languages.German
            End If
            rk.Dispose()
        Catch
            CurrentLang = Linguistics.Languages.English
        End Try
        Lch = New Launch
        ' The splash stays up while Application.Run blocks on FrmMain, and it is closed only after
        ' the main form exits.
        Lch.Show(GetControlText("Launch", "lblStatus", CurrentLang))
        Dim MyMainForm As New FrmMain
        Application.Run(MyMainForm)
        Lch.Close()
    End Sub

End Module
