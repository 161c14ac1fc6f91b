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
        Friend ReadOnly Inner As SqlConnection

        Public Sub New(ByVal connectionString As String)
            Inner = New SqlConnection(Regex.Replace(If(connectionString, String.Empty), "Provider\s*=[^;]*;?", "", RegexOptions.IgnoreCase))
        End Sub

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    ''' <summary>Stand-in for OleDbCommand.</summary>
    Public Class OleDbCommand
        Friend ReadOnly Inner As New SqlCommand

        Public WriteOnly Property Connection As OleDbConnection
            Set(ByVal value As OleDbConnection)
                Inner.Connection = value.Inner
            End Set
        End Property

        Public WriteOnly Property CommandText As String
            Set(ByVal value As String)
                Inner.CommandText = value
            End Set
        End Property

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Inner.ExecuteReader())
        End Function

        Public Sub Dispose()
        End Sub
    End Class

    ''' <summary>Stand-in for OleDbDataReader: the SqlClient stand-in's reader under the OleDb name.</summary>
    Public Class OleDbDataReader
        Private ReadOnly Inner As SqlDataReader

        Friend Sub New(ByVal reader As SqlDataReader)
            Inner = reader
        End Sub

        Public Function Read() As Boolean
            Return Inner.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Inner(name)
            End Get
        End Property

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    ''' <summary>Stand-in for OleDbDataAdapter: fills a DataTable through Mono.Data.Sqlite's adapter.</summary>
    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Using c As SqliteCommand = SelectCommand.Inner.CreateInner(), a As New SqliteDataAdapter(c)
                Return a.Fill(dataTable)
            End Using
        End Function
    End Class

End Namespace
