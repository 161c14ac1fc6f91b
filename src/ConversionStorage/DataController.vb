Imports System.Data.SqlClient
Imports System.Reflection

' The providers the conversion calls. Each stores or reads rows of one destination table over its own
' connection. A table's columns carry the names of its Domain class's properties (src/Schema/Tables.sql).
Namespace Global.ConversionStorage.DataController

    ''' <summary>The destination database; set once, from the same setting as the program's own connection.</summary>
    Public Class DataConnection
        ''' <summary>
        ''' Every provider opens a new connection with this string on each call, so it must be set
        ''' before the first store or read.
        ''' </summary>
        Public Shared Property ConnectionString As String
    End Class

    ''' <summary>
    ''' Writes and reads a Domain object as one row: every property but ID is a column of the same name.
    ''' Nothing (also an empty Nullable) and Date.MinValue are stored as NULL; NULL read back leaves the
    ''' property at its default.
    ''' </summary>
    Friend Class DbTable

        Friend Shared Sub Insert(ByVal table As String, ByVal item As Object)
            ' Without this check, Columns would fail on item.GetType() with a less helpful
            ' NullReferenceException.
            If item Is Nothing Then Throw New ArgumentNullException("item", "Nothing to store in " & table)
            Dim cols = Columns(item)
            Dim sql = "INSERT INTO " & table & " (" & String.Join(", ", cols.Select(Function(p) "[" & p.Name & "]")) &
                      ") VALUES (" & String.Join(", ", cols.Select(Function(p) "@" & p.Name)) & ")"
            Execute(sql, item, cols)
        End Sub

        Friend Shared Sub Update(ByVal table As String, ByVal item As Object, ByVal id As Integer)
            Dim cols = Columns(item)
            Dim sql = "UPDATE " & table & " SET " & String.Join(", ", cols.Select(Function(p) "[" & p.Name & "] = @" & p.Name)) & " WHERE ID = @ID"
            Execute(sql, item, cols, id)
        End Sub

        ''' <summary>The first row the query finds, or Nothing when there is none.</summary>
        Friend Shared Function ReadOne(Of T As New)(ByVal sql As String, ByVal ParamArray nameValuePairs() As Object) As T
            Using con As New SqlConnection(DataConnection.ConnectionString), cmd As New SqlCommand(sql, con)
                ' The arguments come in name, value pairs: ("@ID", 7) adds @ID = 7. The count must
                ' be even, or nameValuePairs(i + 1) runs past the end.
                For i As Integer = 0 To nameValuePairs.Length - 1 Step 2
                    cmd.Parameters.AddWithValue(nameValuePairs(i), nameValuePairs(i + 1))
                Next
                con.Open()
                Using r As SqlDataReader = cmd.ExecuteReader()
                    ' Leaving through Return inside the Using blocks still closes the reader and
                    ' the connection.
                    If Not r.Read() Then Return Nothing
                    Dim item As New T
                    ' Every property of T, ID included, needs a column of the same name in the
                    ' result, because r(p.Name) throws when the column is missing. SELECT *
                    ' supplies ID, which is how rows read here carry the ID that Update later
                    ' needs.
                    For Each p As PropertyInfo In GetType(T).GetProperties()
                        Dim v As Object = r(p.Name)
                        If Not IsDBNull(v) Then
                            ' Convert.ChangeType cannot target a Nullable type, so it gets the
                            ' underlying type. A datetime value for a Date? property becomes a
                            ' Date and is then stored in the Nullable.
                            p.SetValue(item, Convert.ChangeType(v, If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)))
                        End If
                    Next
                    Return item
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Only a property named exactly "ID" is left out, because the comparison is
        ''' case-sensitive. Every other public property must have a column in the table.
        ''' </summary>
        Private Shared Function Columns(ByVal item As Object) As List(Of PropertyInfo)
            Return item.GetType().GetProperties().Where(Function(p) p.Name <> "ID").ToList()
        End Function

        ''' <summary>
        ''' Each call opens and closes its own connection and runs without a transaction. When a
        ''' list is stored in a loop, each row is committed on its own, and rows stored before a
        ''' failure stay.
        ''' </summary>
        Private Shared Sub Execute(ByVal sql As String, ByVal item As Object, ByVal cols As List(Of PropertyInfo), Optional ByVal id As Integer? = Nothing)
            Using con As New SqlConnection(DataConnection.ConnectionString), cmd As New SqlCommand(sql, con)
                For Each p As PropertyInfo In cols
                    Dim v As Object = p.GetValue(item)
                    ' A Date? with a value arrives here boxed as a plain Date, so this test also
                    ' covers it. An empty Date? arrives as Nothing. An unset Date (Date.MinValue)
                    ' is sent as NULL rather than as a year-1 date.
                    If v Is Nothing OrElse (TypeOf v Is Date AndAlso CDate(v) = Date.MinValue) Then v = DBNull.Value
                    cmd.Parameters.AddWithValue("@" & p.Name, v)
                Next
                ' Only Update passes an id, so only its statement gets the @ID parameter that its
                ' WHERE clause uses.
                If id.HasValue Then cmd.Parameters.AddWithValue("@ID", id.Value)
                con.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

    Public Class Instruments
        Public Shared Sub StoreInstrument(ByVal i As Domain.Instrument)
            DbTable.Insert("Instruments", i)
        End Sub
    End Class

    Public Class Subdivisions
        Public Shared Sub StoreSubdivision(ByVal s As Domain.Subdivision)
            DbTable.Insert("Subdivisions", s)
        End Sub
    End Class

    Public Class Customers
        Public Shared Sub StoreCustomer(ByVal c As Domain.Customer)
            DbTable.Insert("Customers", c)
        End Sub
    End Class

    ''' <summary>
    ''' This writes to the BookVault table, whose name differs from the class name.
    ''' </summary>
    Public Class BookVaultListing
        Public Shared Sub StoreBookVaultListing(ByVal listing As Domain.BookVaultListing)
            DbTable.Insert("BookVault", listing)
        End Sub
    End Class

    Public Class BookVaultImages
        Public Shared Sub StoreBookVaultImage(ByVal image As Domain.BookVaultImage)
            DbTable.Insert("BookVaultImages", image)
        End Sub
    End Class

    Public Class HistoricalIndexListings
        Public Shared Sub StoreHistoricalIndexListing(ByVal listing As Domain.HistoricalIndexListing)
            DbTable.Insert("HistoricalIndexListings", listing)
        End Sub
    End Class

    Public Class HistoricalIndexImages
        Public Shared Sub StoreHistoricalIndexImage(ByVal image As Domain.HistoricalIndexImage)
            DbTable.Insert("HistoricalIndexImages", image)
        End Sub
    End Class

    Public Class ConversionLogProvider
        ''' <summary>
        ''' Each log is inserted separately, so an empty list stores nothing. Passing Nothing fails
        ''' in For Each before any row is written.
        ''' </summary>
        Public Shared Sub StoreConversionLogs(ByVal logs As List(Of Domain.ConversionLog))
            For Each l As Domain.ConversionLog In logs
                DbTable.Insert("ConversionLogs", l)
            Next
        End Sub
    End Class

    Public Class ConversionKeyProvider
        Public Shared Sub StoreConversionKey(ByVal key As Domain.ConversionKey)
            DbTable.Insert("ConversionKeys", key)
        End Sub
    End Class

    Public Class Documents
        Public Shared Sub StoreDocument(ByVal d As Domain.Document)
            DbTable.Insert("Documents", d)
        End Sub

        ''' <summary>The document with this number in this department, or Nothing.</summary>
        Public Shared Function GetDocument(ByVal docNumber As String, ByVal deptID As Integer) As Domain.Document
            ' The document must match on both number and department. If several rows match, the
            ' first one the server returns is used, because the query has no ORDER BY.
            Return DbTable.ReadOne(Of Domain.Document)("SELECT * FROM Documents WHERE DocNumber = @DocNumber AND DepartmentID = @DepartmentID",
                                                       "@DocNumber", docNumber, "@DepartmentID", deptID)
        End Function

        Public Shared Sub UpdateDocument(ByVal d As Domain.Document)
            ' d.ID has a value only when d was read back, for example by GetDocument, because
            ' Insert does not read the new row's ID.
            DbTable.Update("Documents", d, d.ID)
        End Sub
    End Class

    Public Class DocumentInstruments
        Public Shared Sub StoreDocumentInstrument(ByVal di As Domain.DocumentInstrument)
            DbTable.Insert("DocumentInstruments", di)
        End Sub

        ''' <summary>The DocumentInstruments row with this ID, or Nothing.</summary>
        Public Shared Function GetDocInstrument(ByVal id As Integer) As Domain.DocumentInstrument
            Return DbTable.ReadOne(Of Domain.DocumentInstrument)("SELECT * FROM DocumentInstruments WHERE ID = @ID", "@ID", id)
        End Function

        Public Shared Sub UpdateDocumentInstrument(ByVal di As Domain.DocumentInstrument)
            ' As with documents, di.ID must come from a read such as GetDocInstrument.
            DbTable.Update("DocumentInstruments", di, di.ID)
        End Sub
    End Class

    Public Class Parties
        Public Shared Sub StoreParty(ByVal p As Domain.Party)
            DbTable.Insert("Parties", p)
        End Sub

        ''' <summary>
        ''' Each party is inserted on its own connection, one row per call to Insert.
        ''' </summary>
        Public Shared Sub StoreParties(ByVal list As List(Of Domain.Party))
            For Each p As Domain.Party In list
                DbTable.Insert("Parties", p)
            Next
        End Sub
    End Class

    Public Class BirthAndDeath
        Public Shared Sub StoreBirthAndDeath(ByVal record As Domain.BirthAndDeath)
            DbTable.Insert("BirthAndDeath", record)
        End Sub
    End Class

    Public Class CustomFieldValue
        Public Shared Sub StoreCustomFieldValue(ByVal value As Domain.CustomFieldValue)
            ' This writes to the CustomFieldValues table, whose name is the plural of the class
            ' name.
            DbTable.Insert("CustomFieldValues", value)
        End Sub
    End Class

End Namespace

' The program calls DataController.receipt.StoreReceipt where Domain and DataController are both
' imported and also names Domain's Receipt unqualified: a class receipt here would make that name
' ambiguous, a namespace holding a module does not.
Namespace Global.ConversionStorage.DataController.receipt
    Public Module ReceiptProvider
        Public Sub StoreReceipt(ByVal r As Domain.Receipt)
            DbTable.Insert("Receipts", r)
        End Sub
    End Module
End Namespace

Namespace Global.ConversionStorage.DataController

    Public Class legals
        Public Shared Sub StoreLegal(ByVal l As Domain.Legal)
            DbTable.Insert("Legals", l)
        End Sub
    End Class

    Public Class MarriageLicense
        Public Shared Sub StoreLicenses(ByVal licenses As List(Of Domain.MarriageLicense))
            For Each l As Domain.MarriageLicense In licenses
                DbTable.Insert("MarriageLicenses", l)
            Next
        End Sub
    End Class

    Public Class MarriageParty
        Public Shared Sub StoreMarriageParties(ByVal parties As List(Of Domain.MarriageParty))
            For Each p As Domain.MarriageParty In parties
                DbTable.Insert("MarriageParties", p)
            Next
        End Sub

        ''' <summary>
        ''' This overload stores a single party, so callers with one party need not build a list.
        ''' </summary>
        Public Shared Sub StoreMarriageParties(ByVal party As Domain.MarriageParty)
            DbTable.Insert("MarriageParties", party)
        End Sub
    End Class

    Public Class MarriageWitness
        Public Shared Sub StoreMarriageWitnesses(ByVal witnesses As List(Of Domain.MarriageWitness))
            For Each w As Domain.MarriageWitness In witnesses
                DbTable.Insert("MarriageWitnesses", w)
            Next
        End Sub
    End Class

    Public Class MarriagePartyParent
        Public Shared Sub StoreMarriagePartyParents(ByVal parents As List(Of Domain.MarriagePartyParent))
            For Each p As Domain.MarriagePartyParent In parents
                DbTable.Insert("MarriagePartyParents", p)
            Next
        End Sub
    End Class

    Public Class Images
        Public Shared Sub StoreImage(ByVal img As Domain.Image)
            DbTable.Insert("Images", img)
        End Sub
    End Class

End Namespace
