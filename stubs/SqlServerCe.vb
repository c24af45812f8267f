' Stand-in for System.Data.SqlServerCe, SQL Server CE's provider. It hands on to SQLite through
' Mono.Data.Sqlite and keeps the data in the file that the connection string names. The program's
' SQL is taken as SQL Server CE takes it: Translate turns it into SQLite's dialect, and the reader
' gives values back in SQL CE's types.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe
    Public Class SqlCeException
        Inherits Exception

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class SqlCeEngine
        Private ReadOnly ConnectionString As String

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Sub CreateDatabase()
            Dim path As String = SqlCeConnection.FilePath(ConnectionString)
            If File.Exists(path) Then Throw New SqlCeException("The database file already exists: " & path, Nothing)
            SqliteConnection.CreateFile(path)
        End Sub
    End Class

    Public Class SqlCeConnection
        Implements IDisposable
        Friend ReadOnly Inner As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Inner = New SqliteConnection("Data Source=" & FilePath(connectionString) & ";Version=3")
        End Sub

        ' The device's paths use backslashes; SQLite's native code needs slashes.
        Friend Shared Function FilePath(ByVal connectionString As String) As String
            Dim m As Match = Regex.Match(connectionString, "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase)
            Return m.Groups(1).Value.Trim().Replace("\", "/")
        End Function

        Public ReadOnly Property State() As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            If Inner.State = ConnectionState.Open Then Throw New InvalidOperationException("The connection is already open.")
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function BeginTransaction() As SqlCeTransaction
            Return New SqlCeTransaction(Inner.BeginTransaction())
        End Function

        Public Function CreateCommand() As SqlCeCommand
            Return New SqlCeCommand("", Me)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlCeTransaction
        Implements IDisposable
        Friend ReadOnly Inner As SqliteTransaction

        Friend Sub New(ByVal inner As SqliteTransaction)
            Me.Inner = inner
        End Sub

        Public Sub Commit()
            Inner.Commit()
        End Sub

        Public Sub Rollback()
            Inner.Rollback()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlCeParameter
        Public ParameterName As String
        Public Value As Object

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
    End Class

    Public Class SqlCeParameterCollection
        Inherits List(Of SqlCeParameter)

        ''' <summary>
        ''' The type is ignored and the parameter starts with no value; in SQL Server CE this
        ''' overload creates the parameter with that SqlDbType.
        ''' </summary>
        Public Overloads Function Add(ByVal name As String, ByVal type As SqlDbType) As SqlCeParameter
            Dim p As New SqlCeParameter(name, Nothing)
            Add(p)
            Return p
        End Function

        Public Overloads Function Add(ByVal parameter As SqlCeParameter) As SqlCeParameter
            MyBase.Add(parameter)
            Return parameter
        End Function
    End Class

    Public Class SqlCeCommand
        Implements IDisposable
        Public CommandText As String
        Public CommandType As CommandType = CommandType.Text
        Public Connection As SqlCeConnection
        Public Transaction As SqlCeTransaction
        Public ReadOnly Parameters As New SqlCeParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As SqlCeConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        ''' <summary>
        ''' Does nothing here, whereas SQL Server CE's Prepare creates a compiled version of the
        ''' command on the data source.
        ''' </summary>
        Public Sub Prepare()
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Try
                Using cmd As SqliteCommand = Build()
                    Return cmd.ExecuteNonQuery()
                End Using
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Function

        Public Function ExecuteReader() As SqlCeDataReader
            Try
                Return New SqlCeDataReader(Build().ExecuteReader())
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Function

        Private Function Build() As SqliteCommand
            Dim names As New List(Of String)
            Dim text As String = CommandText
            If CommandType = CommandType.TableDirect Then text = "SELECT * FROM [" & text & "]"
            Dim cmd As New SqliteCommand(Translate(text, names), Connection.Inner)
            If Transaction IsNot Nothing Then cmd.Transaction = Transaction.Inner
            Dim nextPositional As Integer = 0
            For i As Integer = 0 To names.Count - 1
                Dim p As SqlCeParameter
                If names(i) Is Nothing Then
                    ' A ? placeholder takes the parameters in order, whatever their names.
                    p = Parameters(nextPositional)
                    nextPositional += 1
                Else
                    p = Parameters.Find(Function(x) String.Equals(x.ParameterName.TrimStart("@"c), names(i), StringComparison.OrdinalIgnoreCase))
                End If
                cmd.Parameters.Add(New SqliteParameter("@p" & i, If(p.Value, DBNull.Value)))
            Next
            Return cmd
        End Function

        ' Turns SQL Server CE's SQL into SQLite's. String literals are set aside first, so that
        ' nothing inside them is changed; each placeholder becomes @pN, and names() records what it
        ' binds: Nothing for ?, else the parameter name.
        Friend Shared Function Translate(ByVal sql As String, ByVal names As List(Of String)) As String
            Dim literals As New List(Of String)
            Dim code As String = Regex.Replace(sql, "'(?:[^']|'')*'", Function(m)
                                                                         literals.Add(m.Value)
                                                                         Return ChrW(1) & (literals.Count - 1) & ChrW(1)
                                                                     End Function)
            code = Regex.Replace(code, "\?|@(\w+)", Function(m)
                                                       names.Add(If(m.Value = "?", Nothing, m.Groups(1).Value))
                                                       Return "@p" & (names.Count - 1)
                                                   End Function)
            Dim opts As RegexOptions = RegexOptions.IgnoreCase
            code = Regex.Replace(code, "CONVERT\s*\(\s*DATETIME\s*,\s*\x01(\d+)\x01\s*\)", Function(m) "'" & SqlDate(literals(CInt(m.Groups(1).Value))) & "'", opts)
            code = Regex.Replace(code, "CONVERT\s*\(\s*MONEY\s*,\s*([^)]*?)\s*\)", "CAST($1 AS REAL)", opts)
            code = Regex.Replace(code, "\bint\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)", "INTEGER PRIMARY KEY AUTOINCREMENT", opts)
            code = Regex.Replace(code, "\bNVARCHAR\s*\(\s*(\d+)\s*\)", "NVARCHAR($1) COLLATE NOCASE", opts)
            code = Regex.Replace(code, "^\s*INSERT\s+(?!INTO\b)", "INSERT INTO ", opts)
            code = Regex.Replace(code, "(\d)(WHERE|AND|OR|ORDER)\b", "$1 $2", opts)
            Return Regex.Replace(code, "\x01(\d+)\x01", Function(m) literals(CInt(m.Groups(1).Value)))
        End Function

        ' Reads a date literal as SQL Server does (month first; a two-digit year below 50 is 20xx)
        ' and gives the text that SQLite stores and compares.
        Private Shared Function SqlDate(ByVal literal As String) As String
            Dim text As String = literal.Substring(1, literal.Length - 2)
            Dim d As Date
            Dim parts() As String = text.Split("/"c)
            If parts.Length = 3 Then
                Dim year As Integer = CInt(parts(2))
                If parts(2).Length <= 2 Then year += If(year < 50, 2000, 1900)
                d = New Date(year, CInt(parts(0)), CInt(parts(1)))
            Else
                d = Date.Parse(text, CultureInfo.InvariantCulture)
            End If
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' An empty body, whereas SQL Server CE's SqlCeCommand.Dispose releases the command's
        ''' resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SqlCeDataReader
        Implements IDisposable
        Private ReadOnly Inner As SqliteDataReader

        Friend Sub New(ByVal inner As SqliteDataReader)
            Me.Inner = inner
        End Sub

        Public Function Read() As Boolean
            Try
                Return Inner.Read()
            Catch ex As SqliteException
                Throw New SqlCeException(ex.Message, ex)
            End Try
        End Function

        Public ReadOnly Property FieldCount() As Integer
            Get
                Return Inner.FieldCount
            End Get
        End Property

        Public Function GetName(ByVal i As Integer) As String
            Return Inner.GetName(i)
        End Function

        ' SQL CE has no 64-bit columns here: SQLite's integers (identity columns, MAX()) come back
        ' as Int32.
        Public Function GetFieldType(ByVal i As Integer) As Type
            Dim t As Type = Inner.GetFieldType(i)
            Return If(t Is GetType(Long), GetType(Integer), t)
        End Function

        ' Money comes back with SQL CE's four decimals.
        Public Function GetValue(ByVal i As Integer) As Object
            Dim v As Object = Inner.GetValue(i)
            If TypeOf v Is Long Then Return CInt(v)
            If TypeOf v Is Decimal Then Return Decimal.Round(CDec(v), 4) + New Decimal(0, 0, 0, False, 4)
            Return v
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(Inner.GetOrdinal(name))
            End Get
        End Property

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlCeDataAdapter
        Implements IDisposable
        Public SelectCommand As SqlCeCommand

        ' Appends the rows to the named table, making the table and its columns where the DataSet
        ' lacks them.
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim table As DataTable = dataSet.Tables(srcTable)
            If table Is Nothing Then table = dataSet.Tables.Add(srcTable)
            Dim count As Integer = 0
            Using reader As SqlCeDataReader = SelectCommand.ExecuteReader()
                For i As Integer = 0 To reader.FieldCount - 1
                    If Not table.Columns.Contains(reader.GetName(i)) Then table.Columns.Add(reader.GetName(i), reader.GetFieldType(i))
                Next
                While reader.Read()
                    Dim row As DataRow = table.NewRow()
                    For i As Integer = 0 To reader.FieldCount - 1
                        row(reader.GetName(i)) = reader.GetValue(i)
                    Next
                    table.Rows.Add(row)
                    count += 1
                End While
            End Using
            Return count
        End Function

        ''' <summary>
        ''' An empty body, whereas SQL Server CE's adapter releases its resources on Dispose.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
