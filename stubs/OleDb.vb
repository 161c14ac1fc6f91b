' STAND-IN for System.Data.OleDb (System.Data.dll's OLE DB client, used for the Access table
' tblNewIndex of the historical index). Mono does not implement OleDb, so these classes keep the
' OleDb names and the members the program calls and hand the SQL on to an SQLite file, through
' the SqlClient stand-in in stubs/SqlClient.vb. Compiled only off Windows (src/RenlaNia.vbproj).
' Connection string: "Data Source=/path/historical.db" (a "Provider=…" part is ignored).

Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>Stand-in for OleDbConnection.</summary>
    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Inner As SqlConnection

        Public Sub New(ByVal connectionString As String)
            Inner = New SqlConnection(Regex.Replace(If(connectionString, String.Empty), "Provider\s*=[^;]*;?", "", RegexOptions.IgnoreCase))
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    ''' <summary>Stand-in for OleDbCommand.</summary>
    Public Class OleDbCommand
        Implements IDisposable

        Private mConnection As OleDbConnection
        Friend ReadOnly Inner As New SqlCommand

        Public Property Connection As OleDbConnection
            Get
                Return mConnection
            End Get
            Set(ByVal value As OleDbConnection)
                mConnection = value
                Inner.Connection = If(value Is Nothing, Nothing, value.Inner)
            End Set
        End Property

        Public Property CommandText As String
            Get
                Return Inner.CommandText
            End Get
            Set(ByVal value As String)
                Inner.CommandText = value
            End Set
        End Property

        Public Function ExecuteReader() As OleDbDataReader
            Return Inner.OpenReader(Function(c, r) New OleDbDataReader(c, r))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    ''' <summary>Stand-in for OleDbDataReader: the SqlClient stand-in's reader under the OleDb name.</summary>
    Public Class OleDbDataReader
        Inherits SqlDataReader

        Friend Sub New(ByVal command As SqliteCommand, ByVal reader As SqliteDataReader)
            MyBase.New(command, reader)
        End Sub
    End Class

    ''' <summary>Stand-in for OleDbDataAdapter.</summary>
    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return New SqlDataAdapter(SelectCommand.Inner).Fill(dataTable)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
