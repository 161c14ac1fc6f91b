' STAND-IN for System.Data.SqlClient (the Microsoft SQL Server client in System.Data.dll).
' SQL Server can't be had off Windows, so these classes keep SqlClient's names and the members
' the program calls, and hand the SQL on to an SQLite file through Mono.Data.Sqlite.
' Compiled into the build only off Windows (see the Condition in src/RenlaNia.vbproj); a type
' declared in source wins over System.Data.dll's type of the same name.
' Connection string: "Data Source=/path/dest.db" (";Version=3;FailIfMissing=True;Journal Mode=WAL"
' are added; each open sets PRAGMA busy_timeout=10000, since several connections write the file).
' The one T-SQL form the program uses that SQLite lacks, IDENT_CURRENT, is translated.

Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlClient

    ''' <summary>Stand-in for SqlConnection: one SQLite connection.</summary>
    Public Class SqlConnection
        Implements IDisposable

        Friend ReadOnly Inner As SqliteConnection
        ''' <summary>The reader last opened here: as on SQL Server without MARS, no other command runs while it is open.</summary>
        Friend ActiveReader As SqlDataReader

        Public Sub New(ByVal connectionString As String)
            ' Mono.Data.Sqlite sets journal_mode on each open (default Delete): keep the file in WAL.
            Inner = New SqliteConnection(If(connectionString, "").TrimEnd(";"c) & ";Version=3;FailIfMissing=True;Journal Mode=WAL")
        End Sub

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

    ''' <summary>Stand-in for SqlParameterCollection: names and values, bound when the command runs.</summary>
    Public Class SqlParameterCollection
        Friend ReadOnly Items As New List(Of KeyValuePair(Of String, Object))

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Items.Add(New KeyValuePair(Of String, Object)(parameterName, value))
        End Sub

        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class

    ''' <summary>Stand-in for SqlCommand: translates CommandText and runs it on the SQLite connection.</summary>
    Public Class SqlCommand
        Implements IDisposable

        Private Shared ReadOnly IdentCurrent As New Regex("IDENT_CURRENT\s*\(\s*('[^']*'|@\w+)\s*\)", RegexOptions.IgnoreCase)

        Public Property CommandText As String
        Public Property Connection As SqlConnection
        Public ReadOnly Property Parameters As New SqlParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As SqlConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        ''' <summary>An SQLite command with the translated text and the parameters bound.</summary>
        Friend Function CreateInner() As SqliteCommand
            If Connection Is Nothing OrElse Connection.Inner.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("The command needs an open connection.")
            End If
            If Connection.ActiveReader IsNot Nothing AndAlso Not Connection.ActiveReader.IsClosed Then
                Throw New InvalidOperationException("There is already an open DataReader associated with this Command which must be closed first.")
            End If
            Dim c As SqliteCommand = Connection.Inner.CreateCommand()
            ' IDENT_CURRENT('T'): the last identity given out in table T, which SQLite keeps in sqlite_sequence.
            c.CommandText = IdentCurrent.Replace(CommandText, "(SELECT seq FROM sqlite_sequence WHERE name = $1)")
            For Each p In Parameters.Items
                ' Like SQL Server: Nothing is "not supplied"; DBNull.Value is NULL.
                If p.Value Is Nothing Then
                    c.Dispose()
                    Throw New SqlException("The query expects the parameter '" & p.Key & "', which was not supplied.", Nothing)
                End If
                c.Parameters.AddWithValue(p.Key, ToSqlite(p.Value))
            Next
            Return c
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using c As SqliteCommand = CreateInner()
                Try
                    Return c.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New SqlException(ex.Message, ex)
                End Try
            End Using
        End Function

        ''' <summary>First column of the first row; Nothing when there is no row, DBNull.Value for NULL.</summary>
        Public Function ExecuteScalar() As Object
            Using c As SqliteCommand = CreateInner()
                Try
                    Return FromSqlite(c.ExecuteScalar())
                Catch ex As SqliteException
                    Throw New SqlException(ex.Message, ex)
                End Try
            End Using
        End Function

        Public Function ExecuteReader() As SqlDataReader
            Dim c As SqliteCommand = CreateInner()
            Try
                Dim reader As New SqlDataReader(c, c.ExecuteReader())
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

        ''' <summary>Dates as sortable text (read back as Date from DATETIME columns), decimals as invariant text, enums and Booleans as numbers.</summary>
        Private Shared Function ToSqlite(ByVal value As Object) As Object
            If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf value Is Decimal Then Return CDec(value).ToString(CultureInfo.InvariantCulture)
            If TypeOf value Is [Enum] Then Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
            If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
            Return value
        End Function

        ''' <summary>SQLite gives Int64 for every integer; SQL Server's INT columns and COUNT(*) give Int32.</summary>
        Friend Shared Function FromSqlite(ByVal value As Object) As Object
            If TypeOf value Is Long AndAlso CLng(value) >= Integer.MinValue AndAlso CLng(value) <= Integer.MaxValue Then Return CInt(value)
            Return value
        End Function
    End Class

    ''' <summary>Stand-in for SqlDataReader: the rows of the SQLite reader, by column name or position.</summary>
    Public Class SqlDataReader
        Implements IDisposable

        Private ReadOnly mCommand As SqliteCommand
        Friend ReadOnly Inner As SqliteDataReader

        Friend Sub New(ByVal command As SqliteCommand, ByVal reader As SqliteDataReader)
            mCommand = command
            Inner = reader
        End Sub

        Public Function Read() As Boolean
            Return Inner.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return SqlCommand.FromSqlite(Inner.GetValue(Inner.GetOrdinal(name)))
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean
            Get
                Return Inner.IsClosed
            End Get
        End Property

        Public Sub Close()
            If Inner.IsClosed Then Return
            Inner.Close()
            mCommand.Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    ''' <summary>Stand-in for SqlException: what SQLite reported, with its exception inside.</summary>
    Public NotInheritable Class SqlException
        Inherits Common.DbException

        Friend Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace
