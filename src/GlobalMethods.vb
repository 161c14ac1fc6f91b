Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports ConversionStorage.Domain

''' <summary>
''' Helpers shared by every conversion: reading source fields, parsing text, writing conversion
''' logs, and looking up or updating rows of the destination database. Every lookup takes an open
''' connection and returns 0 (or an empty string) when no row matches.
''' </summary>
Public Module GlobalMethods

    Public Enum ConversionSections
        Instruments
        Customers
        Birth
        Death
        Brands
        Documents
        Parties
        Legals
        Marriage
        Images
    End Enum

    Public Enum EventType
        Insert = 0
        Exception
        Invalid_Entry
        Too_Many_Names
        Truncation
        File_Not_Found
    End Enum

    Public Enum EventSource
        Document = 1
    End Enum

    Public Enum CopyOrMoveImage
        Move
        CopySkip
        CopyOverwrite
    End Enum

#Region " Source fields and parsing "

    ''' <summary>
    ''' Returns the field's text without surrounding blanks. An empty field name or a NULL value
    ''' gives an empty string. The reader may be any data reader (ODBC, OleDb or SqlClient).
    ''' </summary>
    Public Function GetDataField(ByVal dr As Object, ByVal fieldName As String) As String
        If String.IsNullOrEmpty(fieldName) Then Return String.Empty

        Dim value As Object = dr.Item(fieldName)
        If IsDBNull(value) OrElse value Is Nothing Then Return String.Empty

        Return CStr(value).Trim()
    End Function

    ''' <summary>
    ''' Returns the field as a whole number, or 0 when it is empty, NULL or not a number. For
    ''' example, "000123" gives 123.
    ''' </summary>
    Public Function getDataFieldAsInteger(ByVal dr As Object, ByVal fieldName As String) As Integer
        Dim value As Integer = 0
        Integer.TryParse(GetDataField(dr, fieldName), NumberStyles.Integer, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' Puts a source document number in the form stored in the destination: blanks around and
    ''' inside it are dropped, so "2001 000123 " becomes "2001000123". Nothing gives "".
    ''' </summary>
    Public Function FixDocumentNumbers(ByVal docNumber As String) As String
        Return (docNumber & String.Empty).Replace(" ", String.Empty).Trim()
    End Function

    ''' <summary>
    ''' Reads text written exactly in the given format (invariant culture). Text that does not
    ''' match gives defaultValue (Nothing is Date.MinValue), and an Invalid Entry log is added when
    ''' logMessage is True and both logs and logTemplate are given.
    ''' </summary>
    Public Function ParseDateTime(ByVal value As String, ByVal format As String, ByVal fieldName As String, _
                                  Optional ByVal logMessage As Boolean = False, Optional ByVal defaultValue As Date = Nothing, _
                                  Optional ByVal logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing) As Date
        Dim result As Date
        If Date.TryParseExact(value, format, CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then
            Return result
        End If

        If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
            ConversionLogWriter.logErrorMessages(fieldName, EventType.Invalid_Entry.ToString.Replace("_", " "), "Invalid Date Format", _
                                                 fieldName & " does not match the format " & format, value, defaultValue.ToString(CultureInfo.InvariantCulture), logs, logTemplate)
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Reads a whole number. Empty text gives defaultValue quietly; text that is not a number gives
    ''' defaultValue and, when logMessage is True and logs and logTemplate are given, a log entry.
    ''' </summary>
    Public Function ParseInteger(ByVal value As String, ByVal fieldName As String, ByVal logMessage As Boolean, ByVal defaultValue As Integer, _
                                 ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog) As Integer
        Dim result As Integer
        If String.IsNullOrEmpty(value) Then Return defaultValue
        If Integer.TryParse(value.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, result) Then Return result

        If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
            ConversionLogWriter.logErrorMessages(fieldName, EventType.Invalid_Entry.ToString.Replace("_", " "), "Invalid Number", _
                                                 fieldName & " is not a whole number", value, CStr(defaultValue), logs, logTemplate)
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Reads an amount such as "12.50" (invariant culture). Empty text gives defaultValue quietly;
    ''' unreadable text gives defaultValue and, when asked, a log entry.
    ''' </summary>
    Public Function ParseDecimal(ByVal value As String, ByVal fieldName As String, ByVal logMessage As Boolean, ByVal defaultValue As Decimal, _
                                 ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog) As Decimal
        Dim result As Decimal
        If String.IsNullOrEmpty(value) Then Return defaultValue
        If Decimal.TryParse(value.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, result) Then Return result

        If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
            ConversionLogWriter.logErrorMessages(fieldName, EventType.Invalid_Entry.ToString.Replace("_", " "), "Invalid Amount", _
                                                 fieldName & " is not a number", value, defaultValue.ToString(CultureInfo.InvariantCulture), logs, logTemplate)
        End If
        Return defaultValue
    End Function

#End Region

#Region " Conversion logs "

    ''' <summary>
    ''' Stores one conversion log right away. Callers pass the document id and number in either
    ''' order, (0, docNumber, ...) or (docNumber, 0, ...): a text first argument is taken as the
    ''' number and the second as the id.
    ''' </summary>
    Public Sub WriteConversionLog(ByVal docID As Object, ByVal docNumber As Object, ByVal originalValue As String, ByVal newValue As String, _
                                  ByVal exceptionMessage As String, ByVal innerException As String, ByVal comment As String, _
                                  ByVal conversionSection As String, ByVal eventType As String)
        If TypeOf docID Is String Then
            Dim number As Object = docID
            docID = docNumber
            docNumber = number
        End If

        Dim log As New ConversionLog With {.DocID = CInt(Val(docID & "")), .DocNumber = CStr(docNumber), _
                                           .OriginalValue = originalValue, .NewValue = newValue, _
                                           .Exception = exceptionMessage, .InnerException = innerException, _
                                           .Comment = comment, .ConversionSection = conversionSection, .Type = eventType}
        ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(New List(Of ConversionLog) From {log})
    End Sub

    ''' <summary>
    ''' Adds an audit row for a stored document, e.g. EventSource.Document and EventType.Insert
    ''' for a newly converted one.
    ''' </summary>
    Public Sub InsertEventLogs(ByVal con As SqlConnection, ByVal docID As Integer, ByVal docNumber As String, ByVal source As EventSource, ByVal type As EventType)
        Execute(con, "INSERT INTO EventLogs (DocID, DocNumber, EventSource, EventType, EventDateTime) " & _
                     "VALUES (@DocID, @DocNumber, @EventSource, @EventType, @EventDateTime)", _
                "@DocID", docID, "@DocNumber", docNumber, "@EventSource", CInt(source), "@EventType", CInt(type), "@EventDateTime", Now)
    End Sub

#End Region

#Region " Lookups "

    ''' <summary>
    ''' Returns the id of the row just stored in the table (its current identity value), or 0 when
    ''' the table has none.
    ''' </summary>
    Public Function GetNewRecordID(ByVal con As SqlConnection, ByVal table As String) As Integer
        Return LookupNumber(con, "SELECT IDENT_CURRENT(@Table)", "@Table", table)
    End Function

    ''' <summary>
    ''' Finds a department by its name ("Birth", "Brands" ...) or its code ("OPR"); 0 when none.
    ''' </summary>
    Public Function GetDepartmentID(ByVal con As SqlConnection, ByVal department As String) As Integer
        Return LookupNumber(con, "SELECT MIN(ID) FROM Departments WHERE Name = @Department OR Code = @Department", "@Department", department)
    End Function

    ''' <summary>
    ''' Returns the department's name, which is also its folder under Images; "" when none.
    ''' </summary>
    Public Function GetDeptName(ByVal con As SqlConnection, ByVal departmentID As Integer) As String
        Return LookupText(con, "SELECT Name FROM Departments WHERE ID = @ID", "@ID", departmentID)
    End Function

    Public Function GetInstID(ByVal con As SqlConnection, ByVal instrumentName As String) As Integer
        Return LookupNumber(con, "SELECT MIN(ID) FROM Instruments WHERE InstrumentName = @Name", "@Name", instrumentName & "")
    End Function

    Public Function GetInstIDByCode(ByVal con As SqlConnection, ByVal instrumentCode As String) As Integer
        Return LookupNumber(con, "SELECT MIN(ID) FROM Instruments WHERE Code = @Code", "@Code", instrumentCode & "")
    End Function

    Public Function GetCustomerIDByCode(ByVal con As SqlConnection, ByVal customerCode As String) As Integer
        Return LookupNumber(con, "SELECT MIN(ID) FROM Customers WHERE ExternalID = @Code", "@Code", customerCode)
    End Function

    ''' <summary>
    ''' Finds a state by its two-letter code or its name; 0 when none.
    ''' </summary>
    Public Function GetStateID(ByVal con As SqlConnection, ByVal state As String) As Integer
        Return LookupNumber(con, "SELECT MIN(ID) FROM States WHERE Code = @State OR Name = @State", "@State", state & "")
    End Function

    Public Function GetCustomeFieldGroupID(ByVal con As SqlConnection, ByVal groupName As String) As Integer
        Return LookupNumber(con, "SELECT MIN(ID) FROM CustomFieldGroups WHERE Name = @Name", "@Name", groupName)
    End Function

    Public Function GetCustomFieldID(ByVal con As SqlConnection, ByVal groupID As Integer, ByVal fieldName As String) As Integer
        Return LookupNumber(con, "SELECT MIN(ID) FROM CustomFields WHERE GroupID = @GroupID AND Name = @Name", "@GroupID", groupID, "@Name", fieldName)
    End Function

    ''' <summary>
    ''' Returns the id of the document converted from the source image link, through its
    ''' conversion key; 0 when the link has none.
    ''' </summary>
    Public Function GetKeyId(ByVal con As SqlConnection, ByVal imageLink As String) As Integer
        Return LookupNumber(con, "SELECT MAX(DocID) FROM ConversionKeys WHERE DocumentID = @ImageLink", "@ImageLink", imageLink & "")
    End Function

    ''' <summary>
    ''' Returns the number of the document with this id in the department; "" when none.
    ''' </summary>
    Public Function GetDocNumber(ByVal con As SqlConnection, ByVal docID As Integer, ByVal departmentID As Integer) As String
        Return LookupText(con, "SELECT DocNumber FROM Documents WHERE ID = @ID AND DepartmentID = @DepartmentID", "@ID", docID, "@DepartmentID", departmentID)
    End Function

    ''' <summary>
    ''' Returns the id of the document with this number in the department; 0 when none.
    ''' </summary>
    Public Function GetDocID(ByVal con As SqlConnection, ByVal docNumber As String, ByVal departmentID As Integer) As Integer
        Return LookupNumber(con, "SELECT MAX(ID) FROM Documents WHERE DocNumber = @DocNumber AND DepartmentID = @DepartmentID", "@DocNumber", docNumber, "@DepartmentID", departmentID)
    End Function

    ''' <summary>
    ''' Returns the id of the document's instrument row; 0 when none.
    ''' </summary>
    Public Function GetDocInstrumentID(ByVal con As SqlConnection, ByVal docID As Integer) As Integer
        Return LookupNumber(con, "SELECT MAX(ID) FROM DocumentInstruments WHERE DocumentId = @DocumentId", "@DocumentId", docID)
    End Function

    ''' <summary>
    ''' Returns the document's recording date and time; Date.MinValue when it has none.
    ''' </summary>
    Public Function GetRecordDate(ByVal con As SqlConnection, ByVal docID As Integer) As Date
        Dim value As Object = QueryValue(con, "SELECT RecordDateTime FROM Documents WHERE ID = @ID", "@ID", docID)
        If value Is Nothing OrElse IsDBNull(value) Then Return Date.MinValue
        Return CDate(value)
    End Function

    ''' <summary>
    ''' Returns the highest sort order among the document's parties of this type; 0 when none.
    ''' </summary>
    Public Function GetPartySort(ByVal con As SqlConnection, ByVal docID As Integer, ByVal partyType As PartiesValidator.PartyType) As Integer
        Return LookupNumber(con, "SELECT MAX(SortOrder) FROM Parties WHERE DocumentID = @DocumentID AND PartyType = @PartyType", "@DocumentID", docID, "@PartyType", CInt(partyType))
    End Function

    ''' <summary>
    ''' Returns the highest sort order among the document's legals; 0 when none.
    ''' </summary>
    Public Function getLegalSort(ByVal con As SqlConnection, ByVal docID As Integer) As Integer
        Return LookupNumber(con, "SELECT MAX(LegalSort) FROM Legals WHERE DocID = @DocID", "@DocID", docID)
    End Function

    ''' <summary>
    ''' Finds a book vault folder by name: at the root when parentID is 0, otherwise under that
    ''' parent. 0 when none.
    ''' </summary>
    Public Function GetBookVaultFolderID(ByVal con As SqlConnection, ByVal name As String, Optional ByVal parentID As Integer = 0) As Integer
        Return GetFolderID(con, "BookVault", name, parentID)
    End Function

    ''' <summary>
    ''' Finds a historical index folder by name: at the root when parentID is 0, otherwise under
    ''' that parent. 0 when none.
    ''' </summary>
    Public Function GetHistoricalFolderID(ByVal con As SqlConnection, ByVal name As String, Optional ByVal parentID As Integer = 0) As Integer
        Return GetFolderID(con, "HistoricalIndexListings", name, parentID)
    End Function

    Private Function GetFolderID(ByVal con As SqlConnection, ByVal table As String, ByVal name As String, ByVal parentID As Integer) As Integer
        Return LookupNumber(con, "SELECT MIN(ID) FROM " & table & " WHERE Name = @Name AND " & _
                            If(parentID = 0, "(ParentID IS NULL OR ParentID = 0)", "ParentID = @ParentID"), "@Name", name, "@ParentID", parentID)
    End Function

#End Region

#Region " Images "

    ''' <summary>
    ''' True when an image row is already registered for this document and page.
    ''' </summary>
    Public Function ImageExists(ByVal con As SqlConnection, ByVal docID As Integer, ByVal pageNumber As Integer) As Boolean
        Return LookupNumber(con, "SELECT COUNT(*) FROM Images WHERE DocID = @DocID AND PageNumber = @PageNumber", "@DocID", docID, "@PageNumber", pageNumber) > 0
    End Function

    ''' <summary>
    ''' Returns the number of pages registered for the document, one Images row per page.
    ''' </summary>
    Public Function GetDocPages(ByVal con As SqlConnection, ByVal docID As Integer) As Integer
        Return LookupNumber(con, "SELECT COUNT(*) FROM Images WHERE DocID = @DocID", "@DocID", docID)
    End Function

    Public Sub UpdateDocPages(ByVal con As SqlConnection, ByVal docID As Integer, ByVal pages As Integer)
        Execute(con, "UPDATE Documents SET Pages = @Pages WHERE ID = @ID", "@Pages", pages, "@ID", docID)
    End Sub

    ''' <summary>
    ''' Copies or moves a book vault image to its target file, creating the target folder.
    ''' </summary>
    Public Sub StoreBookVaultImage(ByVal sourceFile As String, ByVal targetFile As String, ByVal mode As CopyOrMoveImage)
        CopyOrMoveFile(sourceFile, targetFile, mode)
    End Sub

    ''' <summary>
    ''' Copies or moves a historical index image to its target file, creating the target folder.
    ''' </summary>
    Public Sub StoreHistoricalIndexImage(ByVal sourceFile As String, ByVal targetFile As String, ByVal mode As CopyOrMoveImage)
        CopyOrMoveFile(sourceFile, targetFile, mode)
    End Sub

    ''' <summary>
    ''' Move replaces an existing target, CopySkip leaves an existing target alone and
    ''' CopyOverwrite replaces it. Paths may use backslashes.
    ''' </summary>
    Private Sub CopyOrMoveFile(ByVal sourceFile As String, ByVal targetFile As String, ByVal mode As CopyOrMoveImage)
        Dim folderEnd As Integer = targetFile.LastIndexOfAny(New Char() {"\"c, "/"c})
        If folderEnd > 0 AndAlso Not Directory.Exists(targetFile.Substring(0, folderEnd)) Then
            Directory.CreateDirectory(targetFile.Substring(0, folderEnd))
        End If

        Select Case mode
            Case CopyOrMoveImage.Move
                If File.Exists(targetFile) Then File.Delete(targetFile)
                File.Move(sourceFile, targetFile)
            Case CopyOrMoveImage.CopySkip
                If Not File.Exists(targetFile) Then File.Copy(sourceFile, targetFile)
            Case Else
                File.Copy(sourceFile, targetFile, True)
        End Select
    End Sub

#End Region

#Region " Existing documents, receipts and fees "

    ''' <summary>
    ''' Puts the values of a newly validated document onto the stored one. Only values the new
    ''' document carries replace stored ones; its id, number, department and receipt stay.
    ''' </summary>
    Public Function UpdateExistingDocFields(ByVal existingDoc As Document, ByVal newDoc As Document) As Document
        If existingDoc Is Nothing Then Return newDoc

        existingDoc.RecordDateTime = newDoc.RecordDateTime
        If Not IsNothing(newDoc.DocumentDate) Then existingDoc.DocumentDate = newDoc.DocumentDate
        If newDoc.CustomerID > 0 Then existingDoc.CustomerID = newDoc.CustomerID
        If Not String.IsNullOrEmpty(newDoc.ReceivedFrom) Then existingDoc.ReceivedFrom = newDoc.ReceivedFrom
        If Not String.IsNullOrEmpty(newDoc.ReturnTo) Then existingDoc.ReturnTo = newDoc.ReturnTo
        If Not String.IsNullOrEmpty(newDoc.ReturnAdd1) Then existingDoc.ReturnAdd1 = newDoc.ReturnAdd1
        If Not String.IsNullOrEmpty(newDoc.ReturnAdd2) Then existingDoc.ReturnAdd2 = newDoc.ReturnAdd2
        If Not String.IsNullOrEmpty(newDoc.ReturnCity) Then existingDoc.ReturnCity = newDoc.ReturnCity
        If Not String.IsNullOrEmpty(newDoc.ReturnState) Then existingDoc.ReturnState = newDoc.ReturnState
        If Not String.IsNullOrEmpty(newDoc.ReturnZip) Then existingDoc.ReturnZip = newDoc.ReturnZip
        If Not IsNothing(newDoc.DateReturned) Then existingDoc.DateReturned = newDoc.DateReturned
        If newDoc.Pages > 0 Then existingDoc.Pages = newDoc.Pages
        If Not String.IsNullOrEmpty(newDoc.Notes) Then existingDoc.Notes = newDoc.Notes
        If Not IsNothing(newDoc.Consideration) Then existingDoc.Consideration = newDoc.Consideration
        If Not String.IsNullOrEmpty(newDoc.UCCDesc) Then existingDoc.UCCDesc = newDoc.UCCDesc
        If Not String.IsNullOrEmpty(newDoc.ReleasedBy) Then existingDoc.ReleasedBy = newDoc.ReleasedBy
        If Not String.IsNullOrEmpty(newDoc.FileNumber) Then existingDoc.FileNumber = newDoc.FileNumber
        If Not String.IsNullOrEmpty(newDoc.TitleNumber) Then existingDoc.TitleNumber = newDoc.TitleNumber
        If Not IsNothing(newDoc.ValidatedDate) Then existingDoc.ValidatedDate = newDoc.ValidatedDate
        If Not IsNothing(newDoc.Paid) Then existingDoc.Paid = newDoc.Paid
        If Not IsNothing(newDoc.ExpirationDate) Then existingDoc.ExpirationDate = newDoc.ExpirationDate
        If Not IsNothing(newDoc.MortgageAmount) Then existingDoc.MortgageAmount = newDoc.MortgageAmount
        If newDoc.eRecorded Then existingDoc.eRecorded = True
        existingDoc.LastModDateTime = newDoc.LastModDateTime
        existingDoc.LastModID = newDoc.LastModID

        Return existingDoc
    End Function

    ''' <summary>
    ''' Puts a newly validated instrument, book, page and volume onto the stored document
    ''' instrument; empty new values keep the stored ones.
    ''' </summary>
    Public Function UpdateExistingDocInstrumentFields(ByVal existing As DocumentInstrument, ByVal newInstrument As DocumentInstrument) As DocumentInstrument
        If existing Is Nothing Then Return newInstrument

        If newInstrument.InstrumentId > 0 Then existing.InstrumentId = newInstrument.InstrumentId
        If Not String.IsNullOrEmpty(newInstrument.Book) Then existing.Book = newInstrument.Book
        If Not String.IsNullOrEmpty(newInstrument.Page) Then existing.Page = newInstrument.Page
        If Not String.IsNullOrEmpty(newInstrument.VolCert) Then existing.VolCert = newInstrument.VolCert

        Return existing
    End Function

    ''' <summary>
    ''' Returns how many receipts are stored; the caller numbers the next one from it.
    ''' </summary>
    Public Function GetReceiptCount(ByVal con As SqlConnection) As Integer
        Return LookupNumber(con, "SELECT COUNT(*) FROM Receipts")
    End Function

    ''' <summary>
    ''' Records a converted document's total fee on its receipt: the fee, the receipt item for the
    ''' document's instrument and the payment transaction.
    ''' </summary>
    Public Sub InsertFees(ByVal con As SqlConnection, ByVal receiptID As Integer, ByVal docID As Integer, ByVal instrumentID As Integer, _
                          ByVal departmentID As Integer, ByVal amount As Decimal)
        For Each table As String In {"Fees", "ReceiptItems"}
            Execute(con, "INSERT INTO " & table & " (ReceiptID, DocID, InstrumentID, DepartmentID, Amount) " & _
                         "VALUES (@ReceiptID, @DocID, @InstrumentID, @DepartmentID, @Amount)", _
                    "@ReceiptID", receiptID, "@DocID", docID, "@InstrumentID", instrumentID, "@DepartmentID", departmentID, "@Amount", amount)
        Next
        Execute(con, "INSERT INTO Transactions (ReceiptID, DocID, Amount, TransactionDateTime) VALUES (@ReceiptID, @DocID, @Amount, @TransactionDateTime)", _
                "@ReceiptID", receiptID, "@DocID", docID, "@Amount", amount, "@TransactionDateTime", Now)
    End Sub

    ''' <summary>
    ''' Sets the converted instrument and total fee on the document's items of its receipt.
    ''' </summary>
    Public Sub UpdateConvertedReceiptItems(ByVal con As SqlConnection, ByVal docID As Integer, ByVal receiptID As Integer, ByVal instrumentID As Integer, ByVal amount As Decimal)
        Execute(con, "UPDATE ReceiptItems SET InstrumentID = @InstrumentID, Amount = @Amount WHERE ReceiptID = @ReceiptID AND DocID = @DocID", _
                "@InstrumentID", instrumentID, "@Amount", amount, "@ReceiptID", receiptID, "@DocID", docID)
    End Sub

    ''' <summary>
    ''' Sets the converted total fee on the document's transactions of its receipt.
    ''' </summary>
    Public Sub UpdateConvertedTransactions(ByVal con As SqlConnection, ByVal docID As Integer, ByVal receiptID As Integer, ByVal amount As Decimal)
        Execute(con, "UPDATE Transactions SET Amount = @Amount WHERE ReceiptID = @ReceiptID AND DocID = @DocID", "@Amount", amount, "@ReceiptID", receiptID, "@DocID", docID)
    End Sub

#End Region

#Region " Queries "

    ''' <summary>
    ''' Runs a query with its parameters (name, value, name, value ...) and returns the first column
    ''' of the first row: Nothing when there is no row, DBNull for NULL.
    ''' </summary>
    Private Function QueryValue(ByVal con As SqlConnection, ByVal sql As String, ByVal ParamArray nameValuePairs() As Object) As Object
        Dim cmd As New SqlCommand(sql, con)
        For i As Integer = 0 To nameValuePairs.Length - 1 Step 2
            cmd.Parameters.AddWithValue(nameValuePairs(i), nameValuePairs(i + 1))
        Next
        QueryValue = cmd.ExecuteScalar
        cmd.Dispose()
    End Function

    ''' <summary>The query's number; 0 when there is no row or it is NULL.</summary>
    Private Function LookupNumber(ByVal con As SqlConnection, ByVal sql As String, ByVal ParamArray nameValuePairs() As Object) As Integer
        Return CInt(Val(QueryValue(con, sql, nameValuePairs) & ""))
    End Function

    ''' <summary>The query's text; "" when there is no row or it is NULL.</summary>
    Private Function LookupText(ByVal con As SqlConnection, ByVal sql As String, ByVal ParamArray nameValuePairs() As Object) As String
        Return QueryValue(con, sql, nameValuePairs) & ""
    End Function

    ''' <summary>Runs an INSERT or UPDATE with its parameters (name, value, name, value ...).</summary>
    Private Sub Execute(ByVal con As SqlConnection, ByVal sql As String, ByVal ParamArray nameValuePairs() As Object)
        Dim cmd As New SqlCommand(sql, con)
        For i As Integer = 0 To nameValuePairs.Length - 1 Step 2
            cmd.Parameters.AddWithValue(nameValuePairs(i), nameValuePairs(i + 1))
        Next
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

#End Region

End Module
