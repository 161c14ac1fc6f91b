' STAND-IN for System.Data.SqlClient (the Microsoft SQL Server client in System.Data.dll).
' SQL Server can't be had off Windows, so these classes keep SqlClient's names and the members
' the program calls, and hand the SQL on to an SQLite file through Mono.Data.Sqlite.
' Compiled into the build only off Windows (see the Condition in src/RenlaNia.vbproj); a type
' declared in source wins over System.Data.dll's type of the same name.
' Connection string: "Data Source=/path/dest.db" (";Version=3;FailIfMissing=True;Journal Mode=WAL"
' are added where not given; each open sets PRAGMA busy_timeout=10000).
' The T-SQL that differs from SQLite is translated by SqlServerToSqlite.Translate (rules below).

Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlClient

    ''' <summary>Stand-in for SqlConnection: one open SQLite connection.</summary>
    Public Class SqlConnection
        Implements IDisposable

        Friend ReadOnly Inner As SqliteConnection
        Private mConnectionString As String
        ''' <summary>The reader last opened here: as on SQL Server without MARS, no other command runs while it is open.</summary>
        Friend ActiveReader As SqlDataReader

        Public Sub New(ByVal connectionString As String)
            Inner = New SqliteConnection()
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>The string as given; the SQLite driver gets it with Version, FailIfMissing and Journal Mode added.</summary>
        Public Property ConnectionString As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                mConnectionString = value
                Dim s As String = If(value, String.Empty).Trim().TrimEnd(";"c)
                If s.IndexOf("Version=", StringComparison.OrdinalIgnoreCase) < 0 Then s &= ";Version=3"
                If s.IndexOf("FailIfMissing=", StringComparison.OrdinalIgnoreCase) < 0 Then s &= ";FailIfMissing=True"
                ' Mono.Data.Sqlite sets journal_mode on each open (default Delete): keep the file in WAL.
                If s.IndexOf("Journal Mode=", StringComparison.OrdinalIgnoreCase) < 0 Then s &= ";Journal Mode=WAL"
                Inner.ConnectionString = s
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        ''' <summary>Opens the file and sets a busy timeout: several connections write the same file.</summary>
        Public Sub Open()
            Try
                Inner.Open()
                Using c As SqliteCommand = Inner.CreateCommand()
                    c.CommandText = "PRAGMA busy_timeout=10000"
                    c.ExecuteNonQuery()
                End Using
            Catch ex As SqliteException
                Throw New SqlException(ex.Message, ex)
            End Try
        End Sub

        Public Sub Close()
            If ActiveReader IsNot Nothing Then ActiveReader.Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
            Inner.Dispose()
        End Sub
    End Class

    ''' <summary>Stand-in for SqlParameter: a name and a value.</summary>
    Public Class SqlParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    ''' <summary>Stand-in for SqlParameterCollection.</summary>
    Public Class SqlParameterCollection
        Friend ReadOnly Items As New List(Of SqlParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As SqlParameter
            Dim p As New SqlParameter With {.ParameterName = parameterName, .Value = value}
            Items.Add(p)
            Return p
        End Function

        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class

    ''' <summary>Stand-in for SqlCommand: translates CommandText and runs it on the SQLite connection.</summary>
    Public Class SqlCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As SqlConnection
        Public ReadOnly Property Parameters As New SqlParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As SqlConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        ''' <summary>An SQLite command with the translated text and the parameters bound.</summary>
        Friend Function CreateInner(ByVal method As String) As SqliteCommand
            If Connection Is Nothing Then
                Throw New InvalidOperationException(method & ": Connection property has not been initialized.")
            End If
            If Connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException(method & " requires an open and available Connection. The connection's current state is " & Connection.State.ToString().ToLowerInvariant() & ".")
            End If
            If Connection.ActiveReader IsNot Nothing AndAlso Not Connection.ActiveReader.IsClosed Then
                Throw New InvalidOperationException("There is already an open DataReader associated with this Command which must be closed first.")
            End If
            Dim c As SqliteCommand = Connection.Inner.CreateCommand()
            c.CommandText = SqlServerToSqlite.Translate(CommandText)
            For Each p As SqlParameter In Parameters.Items
                ' Like SQL Server: Nothing is "not supplied"; DBNull.Value is NULL.
                If p.Value Is Nothing Then
                    c.Dispose()
                    Throw New SqlException("The parameterized query '" & CommandText & "' expects the parameter '" & p.ParameterName & "', which was not supplied.", Nothing)
                End If
                c.Parameters.AddWithValue(p.ParameterName, SqlServerToSqlite.ToSqliteValue(p.Value))
            Next
            Return c
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using c As SqliteCommand = CreateInner("ExecuteNonQuery")
                Try
                    Return c.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New SqlException(ex.Message, ex)
                End Try
            End Using
        End Function

        ''' <summary>First column of the first row; Nothing when there is no row, DBNull.Value for NULL.</summary>
        Public Function ExecuteScalar() As Object
            Using c As SqliteCommand = CreateInner("ExecuteScalar")
                Try
                    Return SqlServerToSqlite.FromSqliteValue(c.ExecuteScalar())
                Catch ex As SqliteException
                    Throw New SqlException(ex.Message, ex)
                End Try
            End Using
        End Function

        Public Function ExecuteReader() As SqlDataReader
            Return OpenReader(Function(c, r) New SqlDataReader(c, r))
        End Function

        ''' <summary>Runs the query; the reader made by wrap owns the SQLite command (OleDb reuses this).</summary>
        Friend Function OpenReader(Of T As SqlDataReader)(ByVal wrap As Func(Of SqliteCommand, SqliteDataReader, T)) As T
            Dim c As SqliteCommand = CreateInner("ExecuteReader")
            Try
                Dim reader As T = wrap(c, c.ExecuteReader())
                Connection.ActiveReader = reader
                Return reader
            Catch ex As SqliteException
                c.Dispose()
                Throw New SqlException(ex.Message, ex)
            End Try
        End Function

        ''' <summary>Nothing to free: each Execute makes and frees its own SQLite command.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Stand-in for SqlDataReader: every member is handed on to the SQLite reader. Typed getters
    ''' convert, since SQLite stores by value rather than by column type.
    ''' </summary>
    Public Class SqlDataReader
        Inherits DbDataReader

        Private ReadOnly mCommand As SqliteCommand
        Private ReadOnly mReader As SqliteDataReader

        Friend Sub New(ByVal command As SqliteCommand, ByVal reader As SqliteDataReader)
            mCommand = command
            mReader = reader
        End Sub

        Public Overrides Function Read() As Boolean
            Try
                Return mReader.Read()
            Catch ex As SqliteException
                Throw New SqlException(ex.Message, ex)
            End Try
        End Function

        Public Overrides Sub Close()
            If mReader.IsClosed Then Return
            mReader.Close()
            mCommand.Dispose()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return SqlServerToSqlite.FromSqliteValue(mReader.GetValue(ordinal))
        End Function

        Public Overrides Function GetValues(ByVal values As Object()) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return mReader.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return mReader.GetOrdinal(name)
        End Function

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return mReader.GetName(ordinal)
        End Function

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return mReader.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return mReader.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return mReader.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return mReader.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return mReader.RecordsAffected
            End Get
        End Property

        Public Overrides Function NextResult() As Boolean
            Return mReader.NextResult()
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Return mReader.GetSchemaTable()
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return mReader.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return mReader.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return Convert.ToString(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return mReader.GetGuid(ordinal)
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Byte(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return mReader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Char(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return mReader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
    End Class

    ''' <summary>Stand-in for SqlDataAdapter: fills a DataTable through Mono.Data.Sqlite's adapter.</summary>
    Public Class SqlDataAdapter
        Implements IDisposable

        Friend ReadOnly Command As SqlCommand

        Public Sub New(ByVal selectCommand As SqlCommand)
            Command = selectCommand
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As SqlConnection)
            Command = New SqlCommand(selectCommandText, selectConnection)
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Using c As SqliteCommand = Command.CreateInner("Fill")
                Using a As New SqliteDataAdapter(c)
                    Try
                        Return a.Fill(dataTable)
                    Catch ex As SqliteException
                        Throw New SqlException(ex.Message, ex)
                    End Try
                End Using
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Stand-in for SqlException: what SQLite reported, with its exception inside.</summary>
    Public NotInheritable Class SqlException
        Inherits DbException

        Friend Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    ''' <summary>
    ''' The T-SQL forms the program uses that SQLite spells differently, and the value conversions.
    ''' Rules (outside string literals, case-insensitive):
    '''   IDENT_CURRENT('T')        -> (SELECT seq FROM sqlite_sequence WHERE name='T')
    '''   SCOPE_IDENTITY(), @@IDENTITY -> last_insert_rowid()
    '''   GETDATE()                 -> datetime('now','localtime')
    '''   ISNULL(                   -> IFNULL(
    '''   LEN(                      -> LENGTH(
    '''   N'text'                   -> 'text'
    '''   [dbo]. / dbo.             -> (dropped)
    '''   SELECT [DISTINCT] TOP n … -> SELECT [DISTINCT] … LIMIT n (at the end of that SELECT:
    '''                                its closing parenthesis, a ';' or the end of the text)
    ''' Not translated: '+' string concatenation (use ||), CONVERT, DATEADD/DATEDIFF, OUTPUT INSERTED.
    ''' </summary>
    Friend NotInheritable Class SqlServerToSqlite
        Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant

        Private Shared ReadOnly IdentCurrent As New Regex("IDENT_CURRENT\s*\(\s*N?'([^']*)'\s*\)", Opts)
        Private Shared ReadOnly Literal As New Regex("('(?:[^']|'')*')", Opts)
        Private Shared ReadOnly Top As New Regex("\bSELECT\s+(DISTINCT\s+)?TOP\s*(?:\(\s*(\d+)\s*\)|(\d+))\s*", Opts)

        Private Shared ReadOnly Rules As String(,) = {
            {"\bSCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()"},
            {"@@IDENTITY\b", "last_insert_rowid()"},
            {"\bGETDATE\s*\(\s*\)", "datetime('now','localtime')"},
            {"\bISNULL\s*\(", "IFNULL("},
            {"\bLEN\s*\(", "LENGTH("},
            {"(?<![\w\]])\[?dbo\]?\.", ""},
            {"(?<![\w@#$])N$", ""}
        }

        Public Shared Function Translate(ByVal sql As String) As String
            If String.IsNullOrEmpty(sql) Then Return sql

            sql = IdentCurrent.Replace(sql,
                Function(m As Match) "(SELECT seq FROM sqlite_sequence WHERE name='" &
                    m.Groups(1).Value.Replace("[", "").Replace("]", "").Replace("dbo.", "") & "')")

            ' Split keeps the literals at the odd indexes; only the code between them is rewritten.
            Dim parts As String() = Literal.Split(sql)
            For i As Integer = 0 To parts.Length - 1 Step 2
                For r As Integer = 0 To Rules.GetLength(0) - 1
                    ' "N" before a literal (N'text') only where a literal follows.
                    If r = Rules.GetLength(0) - 1 AndAlso i = parts.Length - 1 Then Continue For
                    parts(i) = Regex.Replace(parts(i), Rules(r, 0), Rules(r, 1), Opts)
                Next
            Next
            sql = String.Concat(parts)

            ' SELECT TOP n: the LIMIT goes where that SELECT ends.
            Dim m2 As Match = Top.Match(Mask(sql))
            While m2.Success
                Dim masked As String = Mask(sql)
                Dim finish As Integer = masked.Length
                Dim depth As Integer = 0
                For j As Integer = m2.Index + m2.Length To masked.Length - 1
                    Dim ch As Char = masked(j)
                    If ch = "("c Then
                        depth += 1
                    ElseIf ch = ")"c Then
                        If depth = 0 Then finish = j : Exit For
                        depth -= 1
                    ElseIf ch = ";"c AndAlso depth = 0 Then
                        finish = j : Exit For
                    End If
                Next
                Dim n As String = If(m2.Groups(2).Success, m2.Groups(2).Value, m2.Groups(3).Value)
                sql = sql.Substring(0, m2.Index) & "SELECT " & m2.Groups(1).Value &
                      sql.Substring(m2.Index + m2.Length, finish - m2.Index - m2.Length).TrimEnd() &
                      " LIMIT " & n & sql.Substring(finish)
                m2 = Top.Match(Mask(sql))
            End While
            Return sql
        End Function

        ''' <summary>The text with the inside of each string literal blanked, same length.</summary>
        Private Shared Function Mask(ByVal sql As String) As String
            Return Literal.Replace(sql, Function(m As Match) "'" & New String(" "c, m.Length - 2) & "'")
        End Function

        ''' <summary>Dates as sortable text (read back as Date from DATETIME columns), decimals as invariant text, enums as numbers.</summary>
        Public Shared Function ToSqliteValue(ByVal value As Object) As Object
            If TypeOf value Is Date Then Return DirectCast(value, Date).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf value Is Decimal Then Return DirectCast(value, Decimal).ToString(CultureInfo.InvariantCulture)
            If TypeOf value Is [Enum] Then Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
            If TypeOf value Is Char Then Return value.ToString()
            If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), 1, 0)
            Return value
        End Function

        ''' <summary>SQLite gives Int64 for every integer; SQL Server's INT columns, COUNT(*) … give Int32.</summary>
        Public Shared Function FromSqliteValue(ByVal value As Object) As Object
            If TypeOf value Is Long Then
                Dim v As Long = DirectCast(value, Long)
                If v >= Integer.MinValue AndAlso v <= Integer.MaxValue Then Return CInt(v)
            End If
            Return value
        End Function
    End Class

End Namespace
