' Stands in for Microsoft SQL Server (System.Data.SqlClient) under LINQ to SQL: a DbProviderFactory
' named in web.config (DbProviderFactories) whose connection runs the T-SQL that LINQ to SQL emits on a
' SQLite file through Mono.Data.Sqlite, rewriting only what SQLite lacks, and reports a unique-index
' violation in SQL Server's words.
Imports System.Data
Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace SqlServerStandIn

    Public NotInheritable Class SqlStandInFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New SqlStandInFactory()

        Public Overrides Function CreateConnection() As DbConnection
            Return New SqlStandInConnection()
        End Function

        Public Overrides Function CreateCommand() As DbCommand
            Return New SqlStandInCommand(New SqliteCommand())
        End Function

        Public Overrides Function CreateParameter() As DbParameter
            Return New SqliteParameter()
        End Function
    End Class

    Public Class SqlStandInConnection
        Inherits DbConnection

        Friend ReadOnly Inner As New SqliteConnection()
        Private _connectionString As String = ""

        ' LINQ to SQL reads MultipleActiveResultSets from here; SQLite gets the string without it.
        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString & ";MultipleActiveResultSets=True"
            End Get
            Set(value As String)
                _connectionString = Regex.Replace(If(value, ""), ";?\s*MultipleActiveResultSets=True", "", RegexOptions.IgnoreCase)
                Dim dir As String = TryCast(AppDomain.CurrentDomain.GetData("DataDirectory"), String)
                If String.IsNullOrEmpty(dir) Then dir = AppDomain.CurrentDomain.BaseDirectory
                Inner.ConnectionString = _connectionString.Replace("|DataDirectory|", dir.TrimEnd("/"c, "\"c) & "/")
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                ' Always "main", where SqlConnection reports the database currently in use.
                Return "main"
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' A fixed version string, where SqlConnection reports the connected server's own.
                Return "10.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        ''' <summary>
        ''' Does nothing, where SqlConnection switches to the named database.
        ''' </summary>
        Public Overrides Sub ChangeDatabase(databaseName As String)
        End Sub

        Public Overrides Sub Open()
            Inner.Open()
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            ' The isolation level asked for is ignored, where SqlConnection begins the transaction
            ' at that level.
            Return New SqlStandInTransaction(Me, Inner.BeginTransaction())
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New SqlStandInCommand(Inner.CreateCommand()) With {.Owner = Me}
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ' LINQ to SQL checks that its transaction's Connection is the connection it was given.
    Public Class SqlStandInTransaction
        Inherits DbTransaction

        Private ReadOnly _owner As SqlStandInConnection
        Friend ReadOnly Inner As SqliteTransaction

        Public Sub New(owner As SqlStandInConnection, inner As SqliteTransaction)
            _owner = owner
            Me.Inner = inner
        End Sub

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return _owner
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            Inner.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Inner.Rollback()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class SqlStandInException
        Inherits DbException

        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class SqlStandInCommand
        Inherits DbCommand

        Private ReadOnly _inner As SqliteCommand
        Friend Owner As SqlStandInConnection
        Private _transaction As SqlStandInTransaction

        Public Sub New(inner As SqliteCommand)
            _inner = inner
        End Sub

        Public Overrides Property CommandText As String
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return Owner
            End Get
            Set(value As DbConnection)
                Owner = DirectCast(value, SqlStandInConnection)
                _inner.Connection = If(Owner Is Nothing, Nothing, Owner.Inner)
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _transaction
            End Get
            Set(value As DbTransaction)
                _transaction = DirectCast(value, SqlStandInTransaction)
                _inner.Transaction = If(_transaction Is Nothing, Nothing, _transaction.Inner)
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _inner.Parameters
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return _inner.CreateParameter()
        End Function

        Public Overrides Sub Cancel()
            _inner.Cancel()
        End Sub

        ''' <summary>
        ''' Does nothing, where SqlCommand prepares the statement on the server.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return Run(Function() New SqlStandInReader(_inner.ExecuteReader(behavior)))
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Run(Function() _inner.ExecuteNonQuery())
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Return Run(Function() _inner.ExecuteScalar())
        End Function

        Private Function Run(Of T)(action As Func(Of T)) As T
            _inner.CommandText = Rewrite(CommandText)
            _inner.CommandTimeout = CommandTimeout
            For Each p As SqliteParameter In _inner.Parameters
                ' DateTime parameters are sent as invariant text with milliseconds, in the pattern
                ' given, so SQLite stores and compares them as strings; SqlCommand sends them as
                ' typed date values.
                If TypeOf p.Value Is DateTime Then
                    p.Value = CDate(p.Value).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
                    p.DbType = DbType.String
                End If
            Next
            Try
                Return action()
            Catch ex As SqliteException When ex.Message.Contains("UNIQUE constraint failed: ")
                Dim message As String = DuplicateKeyMessage(ex.Message)
                If message Is Nothing Then Throw
                ' The error is a DbException carrying SQL Server's duplicate-key message but no
                ' error number, so code that catches SqlException or tests its Number does not see
                ' it. A unique failure with no matching CREATE UNIQUE INDEX rethrows SQLite's own
                ' exception.
                Throw New SqlStandInException(message, ex)
            End Try
        End Function

        ' "UNIQUE constraint failed: Usuarios.Login" -> the CREATE UNIQUE INDEX on those columns.
        Private Function DuplicateKeyMessage(sqliteMessage As String) As String
            Dim failed As String = sqliteMessage.Substring(sqliteMessage.IndexOf("UNIQUE constraint failed: ") + 26).Split(ControlChars.Cr, ControlChars.Lf)(0)
            Dim columns = failed.Split(","c).Select(Function(c) c.Trim().Split("."c)).ToList()
            Dim table As String = columns(0)(0)
            Dim wanted As String = String.Join(",", columns.Select(Function(c) c(1).ToLowerInvariant()).OrderBy(Function(c) c))
            Using cmd As SqliteCommand = _inner.Connection.CreateCommand()
                cmd.CommandText = "SELECT il.name, group_concat(lower(ii.name)) FROM pragma_index_list(@t) il, pragma_index_info(il.name) ii " &
                                  "WHERE il.[unique] = 1 AND il.origin = 'c' GROUP BY il.name"
                cmd.Parameters.AddWithValue("@t", table)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        If String.Join(",", r.GetString(1).Split(","c).OrderBy(Function(c) c)) = wanted Then
                            Return "Cannot insert duplicate key row in object 'dbo." & table & "' with unique index '" & r.GetString(0) & "'." &
                                   ControlChars.NewLine & "The statement has been terminated."
                        End If
                    End While
                End Using
            End Using
            Return Nothing
        End Function

        ' Only the rewrites SQLite needs for the T-SQL LINQ to SQL emits.
        Public Shared Function Rewrite(sql As String) As String
            sql = sql.Replace("[dbo].", "")
            ' A blank line between statements becomes ';' so that SQLite runs them as separate
            ' statements.
            sql = Regex.Replace(sql, "\r?\n[ \t]*\r?\n", ";" & ControlChars.Lf)
            sql = sql.Replace("SCOPE_IDENTITY()", "last_insert_rowid()")
            Dim i As Integer = sql.IndexOf("CONVERT(Int,", StringComparison.OrdinalIgnoreCase)
            While i >= 0
                Dim close As Integer = ScopeEnd(sql, i + 12)
                sql = sql.Substring(0, i) & "CAST(" & sql.Substring(i + 12, close - i - 12) & " AS INTEGER)" & sql.Substring(close + 1)
                i = sql.IndexOf("CONVERT(Int,", StringComparison.OrdinalIgnoreCase)
            End While
            ' SELECT TOP (n) ... -> SELECT ... LIMIT n, innermost (last) first; the SELECT ends at the
            ' parenthesis that encloses it, a ';' or the end of the text.
            Dim top As Match = Regex.Matches(sql, "SELECT TOP \(([^)]*)\) ").Cast(Of Match)().LastOrDefault()
            While top IsNot Nothing
                Dim body As Integer = top.Index + top.Length
                Dim stopAt As Integer = ScopeEnd(sql, body)
                sql = sql.Substring(0, top.Index) & "SELECT " & sql.Substring(body, stopAt - body).TrimEnd() &
                      " LIMIT " & top.Groups(1).Value & sql.Substring(stopAt)
                top = Regex.Matches(sql, "SELECT TOP \(([^)]*)\) ").Cast(Of Match)().LastOrDefault()
            End While
            Return sql
        End Function

        ' Position of the first ')' (or ';') at depth 0 from start, or the text's length.
        Private Shared Function ScopeEnd(sql As String, start As Integer) As Integer
            Dim depth As Integer = 0
            For k As Integer = start To sql.Length - 1
                Select Case sql(k)
                    Case "("c : depth += 1
                    Case ")"c
                        If depth = 0 Then Return k
                        depth -= 1
                    Case ";"c
                        If depth = 0 Then Return k
                    Case "'"c
                        k = sql.IndexOf("'"c, k + 1)
                        If k < 0 Then Exit For
                End Select
            Next
            Return sql.Length
        End Function
    End Class

    ' Reports INTEGER columns as Int32, as SQL Server's int; everything else passes through.
    Public Class SqlStandInReader
        Inherits DbDataReader

        Private ReadOnly _inner As SqliteDataReader

        Public Sub New(inner As SqliteDataReader)
            _inner = inner
        End Sub

        Private Function IsInt(i As Integer) As Boolean
            Return _inner.GetFieldType(i) Is GetType(Long) AndAlso _inner.GetDataTypeName(i).ToUpperInvariant().StartsWith("INT")
        End Function

        Public Overrides Function GetFieldType(i As Integer) As Type
            Return If(IsInt(i), GetType(Integer), _inner.GetFieldType(i))
        End Function

        Public Overrides Function GetValue(i As Integer) As Object
            Dim v As Object = _inner.GetValue(i)
            Return If(IsInt(i) AndAlso TypeOf v Is Long, CObj(CInt(v)), v)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        ''' <summary>
        ''' Converts whatever numeric value is stored, so SQLite's 64-bit integers read as Int32,
        ''' and a value out of range throws OverflowException; SqlDataReader.GetInt32 requires an
        ''' int column.
        ''' </summary>
        Public Overrides Function GetInt32(i As Integer) As Integer
            Return Convert.ToInt32(_inner.GetValue(i))
        End Function

        Default Public Overrides ReadOnly Property Item(i As Integer) As Object
            Get
                Return GetValue(i)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return _inner.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _inner.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _inner.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _inner.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _inner.RecordsAffected
            End Get
        End Property

        Public Overrides Sub Close()
            _inner.Close()
        End Sub

        Public Overrides Function GetSchemaTable() As DataTable
            Return _inner.GetSchemaTable()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return _inner.NextResult()
        End Function

        Public Overrides Function Read() As Boolean
            Return _inner.Read()
        End Function

        Public Overrides Function GetBoolean(i As Integer) As Boolean
            Return _inner.GetBoolean(i)
        End Function

        Public Overrides Function GetByte(i As Integer) As Byte
            Return _inner.GetByte(i)
        End Function

        Public Overrides Function GetBytes(i As Integer, fieldOffset As Long, buffer() As Byte, bufferoffset As Integer, length As Integer) As Long
            Return _inner.GetBytes(i, fieldOffset, buffer, bufferoffset, length)
        End Function

        Public Overrides Function GetChar(i As Integer) As Char
            Return _inner.GetChar(i)
        End Function

        Public Overrides Function GetChars(i As Integer, fieldoffset As Long, buffer() As Char, bufferoffset As Integer, length As Integer) As Long
            Return _inner.GetChars(i, fieldoffset, buffer, bufferoffset, length)
        End Function

        Public Overrides Function GetDataTypeName(i As Integer) As String
            Return _inner.GetDataTypeName(i)
        End Function

        Public Overrides Function GetDateTime(i As Integer) As DateTime
            Return _inner.GetDateTime(i)
        End Function

        Public Overrides Function GetDecimal(i As Integer) As Decimal
            Return _inner.GetDecimal(i)
        End Function

        Public Overrides Function GetDouble(i As Integer) As Double
            Return _inner.GetDouble(i)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _inner.GetEnumerator()
        End Function

        Public Overrides Function GetFloat(i As Integer) As Single
            Return _inner.GetFloat(i)
        End Function

        Public Overrides Function GetGuid(i As Integer) As Guid
            Return _inner.GetGuid(i)
        End Function

        Public Overrides Function GetInt16(i As Integer) As Short
            Return _inner.GetInt16(i)
        End Function

        Public Overrides Function GetInt64(i As Integer) As Long
            Return _inner.GetInt64(i)
        End Function

        Public Overrides Function GetName(i As Integer) As String
            Return _inner.GetName(i)
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            Return _inner.GetOrdinal(name)
        End Function

        Public Overrides Function GetString(i As Integer) As String
            Return _inner.GetString(i)
        End Function

        Public Overrides Function IsDBNull(i As Integer) As Boolean
            Return _inner.IsDBNull(i)
        End Function
    End Class

End Namespace
