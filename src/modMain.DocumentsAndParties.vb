' Moves records read over ODBC from text source tables into the destination SQL database:
' documents with their fees and receipts, mailback return addresses, document parties, brand
' parties and legal records. Each Convert routine selects every row of one source table, fills a
' DataTable only to size the Status progress display, then reruns the query with a data reader and
' passes each row to a Process routine until the form's cancel box is ticked. The Process routines
' load fields into a validator, persist the result through DataController and flush the shared
' logs list after each row. Mailback and party rows find their document through GetKeyId on the
' source image link, and the ConversionKey that pairs an image link with a doc ID is stored in
' this file only when a document is inserted.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports DocuPro_Sec_Util

Partial Module modMain

    ''' <summary>
    ''' Turns one source row into a document. Fields are pushed into a DocumentsValidator one by
    ''' one, then the form's mode decides between inserting a new document (with receipt, conversion
    ''' key, instrument, event log and fees) and merging into the existing document found by doc
    ''' number and department.
    ''' </summary>
    Public Sub ProcessDocumentRecords(ByVal odbcDataReader As Odbc.OdbcDataReader, ByVal conDest As SqlConnection, ByVal cmdDest As SqlCommand, ByVal logs As List(Of ConversionLog), ByVal instMap As Dictionary(Of String, String))
        Dim docValidator As New DocumentsValidator

        ' conLog labels every log entry raised while this row is processed; it starts as "Unknown"
        ' so an exception before the doc number is read still has a label.
        Dim conLog As New ConversionLog
        conLog.DocNumber = "Unknown"
        conLog.ConversionSection = ConversionSections.Documents.ToString

        Dim docID As Integer
        Dim book, page, Volume, sPageLetter As String

        Dim sActionType As String = String.Empty

        Dim fFee1, fFee2, fFee3, fFee4, fFee5, fTotalFee As Decimal

        ' The mode is read from the form on every call; anything other than the add option being
        ' checked means update.
        If frmMain.radAddDocs.Checked = True Then
            sActionType = "Add Records"
        Else
            sActionType = "Update Records"
        End If

        Try

            Dim sDepartment As String = frmMain.cboDepartments.Text
            ' The department ID stays fixed at 1 for documents, and that same value is what the
            ' update path uses to find the existing record.
            Dim nDepartmentID As Integer = 1
            docValidator.setDepartmentID(nDepartmentID)

            'Get the Doc Number
            Dim sDocNumber As String = "Unknown"
            ' The doc number is read only when a doc number field is configured; otherwise it
            ' stays "Unknown" and the validator is never given one.
            If String.IsNullOrEmpty(sDocNumberField) = False Then
                sDocNumber = GetDataField(odbcDataReader, sDocNumberField)

                ' The number is normalised first and put on conLog before cleaning, so entries
                ' logged by cleanText carry the fixed-up number.
                sDocNumber = FixDocumentNumbers(sDocNumber)

                conLog.DocNumber = sDocNumber
                sDocNumber = Cleaner.cleanText(sDocNumber, logs, conLog)

                docValidator.setDocNumber(sDocNumber)
            End If

            'Get the recording date/time and set
            Dim RecordDate As String = GetDataField(odbcDataReader, recordDateField)
            Dim RecordTime As String = GetDataField(odbcDataReader, recordTimeField)
            ' Date and time come from separate columns and are joined with one space, so both must
            ' together match DATE_TIME_FORMAT.
            Dim dTempRecordTime As Date = ParseDateTime(RecordDate & " " & RecordTime, DATE_TIME_FORMAT, "RecordingDateTime", True, Nothing, logs, conLog)
            docValidator.setRecordingDateTime(dTempRecordTime, DATE_TIME_FORMAT, DEFAULT_DATE, True, logs, conLog)

            Dim dTempDocDate As Date
            Dim sInstrumentDate As String = GetDataField(odbcDataReader, documentDateField)
            ' A date starting with eight zeros counts as no date, and the document date is then
            ' left unset on the validator.
            If Not IsNothing(sInstrumentDate) And Not sInstrumentDate.StartsWith("00000000") Then
                dTempDocDate = ParseDateTime(sInstrumentDate, DATE_FORMAT, "DocumentDate", True, Nothing, logs, conLog)
                docValidator.setDocumentDate(dTempDocDate, True, logs, conLog)
            End If

            ' Each of the five fee columns defaults to 0 when it can't be parsed, and they are
            ' summed, e.g. 10.00 + 2.50 + 0 + 0 + 0 gives a filing fee of 12.50.
            fFee1 = ParseDecimal(GetDataField(odbcDataReader, feeField1), feeField1, True, CDec(0), logs, conLog)
            fFee2 = ParseDecimal(GetDataField(odbcDataReader, feeField2), feeField2, True, CDec(0), logs, conLog)
            fFee3 = ParseDecimal(GetDataField(odbcDataReader, feeField3), feeField3, True, CDec(0), logs, conLog)
            fFee4 = ParseDecimal(GetDataField(odbcDataReader, feeField4), feeField4, True, CDec(0), logs, conLog)
            fFee5 = ParseDecimal(GetDataField(odbcDataReader, feeField5), feeField5, True, CDec(0), logs, conLog)
            fTotalFee = fFee1 + fFee2 + fFee3 + fFee4 + fFee5
            docValidator.setFilingFee(fTotalFee, logs, conLog)

            docValidator.setConsideration(ParseDecimal(GetDataField(odbcDataReader, considerationField), considerationField, True, CDec(0), logs, conLog), True, logs, conLog)

            docValidator.setInstrumentName(conDest, GetDataField(odbcDataReader, DocTypeCodeField), True, logs, conLog)

            book = GetDataField(odbcDataReader, docBookField)

            Volume = GetDataField(odbcDataReader, docVolField)
            ' "00000" in volume or page means empty; setting it to Nothing lets the IsNullOrEmpty
            ' test below treat it as missing.
            If Volume.Equals("00000") Then Volume = Nothing

            page = GetDataField(odbcDataReader, docPageField)
            If page.Equals("00000") Then page = Nothing

            ' Book, volume and page are stored only when volume or page has a value, so a row with
            ' book "12" and both others "00000" gets none of the three.
            If (String.IsNullOrEmpty(Volume) = False) Or (String.IsNullOrEmpty(page) = False) Then

                docValidator.setBook(book, logs, conLog)

                docValidator.setVolume(Volume, logs, conLog)

                ' A page letter is appended to the page, e.g. page "00123" with letter "A" becomes
                ' "00123A".
                sPageLetter = GetDataField(odbcDataReader, docPageLetterField)
                If String.IsNullOrEmpty(sPageLetter) = True Then
                    docValidator.setPage(page, logs, conLog)
                Else
                    docValidator.setPage(page & sPageLetter, logs, conLog)
                End If
            End If


            docValidator.setPages(ParseInteger(GetDataField(odbcDataReader, pagesField), "NumPages", True, 0, logs, conLog), True, logs, conLog)
            docValidator.setNotes(GetDataField(odbcDataReader, docNotesField), logs, conLog)

            'processing validation
            Dim doc As Domain.Document = docValidator.Validate(logs, conLog)
            Dim docInstrument As DocumentInstrument

            ' The fee used for receipts and fees comes from the validated document's Paid value,
            ' not from fTotalFee, so whatever the validator did to the fee decides what follows.
            Dim nTotalFee As Decimal = doc.Paid

            If sActionType = "Update Records" Then
                ' In update mode a doc ID of 0 means no match; nothing is changed, and any logs
                ' are still flushed below with DocID 0.
                docID = GetDocID(conDest, sDocNumber, nDepartmentID)
                If docID > 0 Then
                    Dim docInstrumentID As Integer
                    docInstrumentID = GetDocInstrumentID(conDest, docID)

                    ' The existing document and its instrument are each fetched, merged with the
                    ' newly validated values and written back whole.
                    Dim existingDoc As Document = DataController.Documents.GetDocument(sDocNumber, nDepartmentID)
                    existingDoc = UpdateExistingDocFields(existingDoc, doc)
                    DataController.Documents.UpdateDocument(existingDoc)

                    Dim docInstrument1 As DocumentInstrument = docValidator.ValidateDocInstrument(docID)
                    Dim existingDocInstrument As ConversionStorage.Domain.DocumentInstrument = DataController.DocumentInstruments.GetDocInstrument(docInstrumentID)
                    existingDocInstrument = UpdateExistingDocInstrumentFields(existingDocInstrument, docInstrument1)

                    DataController.DocumentInstruments.UpdateDocumentInstrument(existingDocInstrument)

                    ' Receipt items and transactions are adjusted only for a positive fee, and
                    ' they are tied to the receipt already on the existing document.
                    If nTotalFee > 0 Then
                        ' update the receipt items and transactions for the converted fees
                        UpdateConvertedReceiptItems(conDest, docID, existingDoc.ReceiptID, docInstrument1.InstrumentId, nTotalFee)
                        UpdateConvertedTransactions(conDest, docID, existingDoc.ReceiptID, nTotalFee)
                    End If

                End If
            Else
                Dim nReceiptID As Integer = 0
                Dim sReceiptNumber As String = String.Empty
                ' A receipt is created only for a positive fee; otherwise the document is inserted
                ' with no receipt ID set here.
                If nTotalFee > 0 Then
                    Dim nReceiptCount As Integer = GetReceiptCount(conDest)
                    nReceiptCount += 1
                    ' The receipt number is the current receipt count plus one, zero-padded to six
                    ' digits after "CO"; with 41 receipts this gives "CO000042".
                    sReceiptNumber = "CO" & nReceiptCount.ToString.PadLeft(6, "0"c)

                    'data controller insert here(receipt)
                    Dim re As New Receipt
                    re.ReceiptNumber = sReceiptNumber
                    re.ReceiptDateTime = doc.RecordDateTime
                    re.CreateDateTime = Now
                    re.Amount = nTotalFee

                    DataController.receipt.StoreReceipt(re)

                    ' The new receipt's ID is read back after storing and attached to the document
                    ' before the document is inserted, so the document points to its receipt.
                    nReceiptID = GetNewRecordID(conDest, "Receipts")
                    doc.ReceiptID = nReceiptID

                End If

                ' InsertDocRecord returns 0 when the store fails, which skips everything that
                ' needs a doc ID; on success the ID is read again here for later use.
                If InsertDocRecord(conDest, doc) > 0 Then
                    docID = GetNewRecordID(conDest, "Documents")

                    ' The conversion key pairs the source image link with the new doc ID under
                    ' department "OPR"; later mailback and party passes look documents up by this
                    ' image link.
                    Dim imageLink As String = GetDataField(odbcDataReader, docImageLinkField)
                    'DataController
                    Dim key As New ConversionKey
                    key.DocID = docID
                    key.DocumentID = imageLink
                    key.Department = "OPR"
                    key.AttachmentID = String.Empty

                    DataController.ConversionKeyProvider.StoreConversionKey(key)

                    ' The instrument can only be built once the doc ID exists, because the
                    ' validator is given that ID.
                    docInstrument = docValidator.ValidateDocInstrument(docID)

                    'data controller insert here(docInstrument)
                    DataController.DocumentInstruments.StoreDocumentInstrument(docInstrument)

                    InsertEventLogs(conDest, docID, conLog.DocNumber, EventSource.Document, EventType.Insert)

                    ' nReceiptID was set above under the same positive-fee condition, so fees
                    ' always point to the receipt made for this document.
                    If nTotalFee > 0 Then
                        ' insert data into fees table, if amount > 0
                        InsertFees(conDest, nReceiptID, docID, docInstrument.InstrumentId, nDepartmentID, nTotalFee)
                    End If

                End If
            End If

            ' Every pending log entry is stamped with this row's doc ID (0 if no document was
            ' found or inserted), stored, and the list is cleared so the next row starts empty.
            If logs.Any Then
                For Each log As ConversionLog In logs
                    log.DocID = docID
                Next
                DataController.ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If

        Catch ex As Exception
            ' Exceptions are written straight to the conversion log with doc ID 0; entries already
            ' in logs are not stored here and stay in the shared list.
            WriteConversionLog(0, conLog.DocNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), "Exception occurred creating document record", ConversionSections.Documents.ToString, EventType.Exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads mailback rows ordered by image link and updates the return address of documents that
    ''' were already converted.
    ''' </summary>
    Public Sub ConvertMailback(ByVal conSrc As OleDb.OleDbConnection, ByVal conText As Odbc.OdbcConnection, ByVal conDest As SqlConnection)
        Dim cmdSrc As New Odbc.OdbcCommand
        Dim cmdDest As SqlCommand
        Dim logs As New List(Of ConversionLog)

        'OdbcReader
        Dim drSrc As Odbc.OdbcDataReader

        cmdSrc.Connection = conText

        Dim daSrc As New Odbc.OdbcDataAdapter
        Dim dsSrc As New DataTable
        cmdDest = New SqlCommand
        cmdDest.Connection = conDest

        cmdSrc.CommandText = "SELECT * " & _
            "FROM [Real Property_MBKS.TXT] " & _
            "ORDER BY DocImageLink"

        daSrc.SelectCommand = cmdSrc

        ' Fill runs the whole query once only to count rows for Status; ExecuteReader then runs it
        ' a second time to stream the rows.
        daSrc.Fill(dsSrc)

        Dim st As New Status(dsSrc.Rows.Count)

        'Read records from the Title Point table
        drSrc = cmdSrc.ExecuteReader

        ' The cancel box is checked before each row; when ticked, the loop jumps to cleanup and
        ' the remaining rows are left unprocessed.
        Do While drSrc.Read
            If frmMain.CheckBoxCencel.Checked = True Then
                st.UpdateMessage("Cancelled", True)
                GoTo Done
            Else
                st.incrementCount()
                ' The progress text shows the source doc number after the same FixDocumentNumbers
                ' step the document pass uses.
                st.UpdateStatus("Updating Mailback doc " _
                    & FixDocumentNumbers(GetDataField(drSrc, sDocNumberField)), False)

                ProcessMailback(drSrc, conDest, cmdDest, logs)
            End If
        Loop

        'clean up the src sql resources
Done:
        drSrc.Close()
        cmdSrc.Dispose()

        'Clean up the destination sql resources
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Updates only the six return address fields of an existing document, found through the image
    ''' link's conversion key and then by doc number and department.
    ''' </summary>
    Public Sub ProcessMailback(ByVal odbcDataReader As Odbc.OdbcDataReader, ByVal conDest As SqlConnection, ByVal cmdDest As SqlCommand, ByVal logs As List(Of ConversionLog))
        Dim docValidator As New DocumentsValidator

        Dim conLog As New ConversionLog
        conLog.DocNumber = "Unknown"
        conLog.ConversionSection = ConversionSections.Documents.ToString

        Dim docID As Integer
        Dim sDocImageLink As String
        Dim sDocNumber As String
        Dim dRecordDate As Date

        Try
            Dim sDepartment As String = frmMain.cboDepartments.Text
            Dim nDepartmentID As Integer = 1
            ' Unlike the document pass, the department here comes from the combo box text and
            ' falls back to 1 only when that text is empty.
            If Not String.IsNullOrEmpty(sDepartment) Then
                nDepartmentID = GetDepartmentID(conDest, sDepartment)
            End If

            ' fetch the docID using DocImageLink from ConversionKey
            sDocImageLink = GetDataField(odbcDataReader, docImageLinkField)
            ' GetKeyId and GetDocNumber both run before docID is checked, so the doc number lookup
            ' also runs for rows with no match.
            docID = GetKeyId(conDest, sDocImageLink)
            ' Fetch the Doc Number using Doc ID
            sDocNumber = GetDocNumber(conDest, docID, nDepartmentID)
            conLog.DocNumber = sDocNumber
            docValidator.setDocNumber(sDocNumber)

            ' Mailback rows carry no recording date, so DEFAULT_DATE is supplied as a placeholder;
            ' only the return fields are copied onto the stored document, so this date is never
            ' written.
            dRecordDate = ParseDateTime(DEFAULT_DATE, DATE_FORMAT, "FakeDate")
            docValidator.setRecordingDateTime(dRecordDate, DATE_TIME_FORMAT, DEFAULT_DATE, True, logs, conLog)

            'Get the other fields
            If docID > 0 Then
                docValidator.setReturnTo(GetDataField(odbcDataReader, returnToField), True, logs, conLog)
                docValidator.setReturnAdd1(GetDataField(odbcDataReader, returnAdd1Field), True, logs, conLog)
                docValidator.setReturnAdd2(GetDataField(odbcDataReader, returnAdd2Field), True, logs, conLog)
                docValidator.setReturnCity(GetDataField(odbcDataReader, returnCityField), True, logs, conLog)
                docValidator.setReturnState(GetDataField(odbcDataReader, returnStateField), True, logs, conLog)
                docValidator.setReturnZip(GetDataField(odbcDataReader, returnZipField), True, logs, conLog)

                ' The validated document is used only as a source for the return fields; every
                ' other field of the fetched document is written back unchanged.
                Dim doc As Document = docValidator.Validate(logs, conLog)

                'Data Controller
                Dim existingDoc As Document = DataController.Documents.GetDocument(sDocNumber, nDepartmentID)
                existingDoc.ReturnTo = doc.ReturnTo
                existingDoc.ReturnAdd1 = doc.ReturnAdd1
                existingDoc.ReturnAdd2 = doc.ReturnAdd2
                existingDoc.ReturnCity = doc.ReturnCity
                existingDoc.ReturnState = doc.ReturnState
                existingDoc.ReturnZip = doc.ReturnZip

                DataController.Documents.UpdateDocument(existingDoc)
            Else
                ' A row with no matching document gets an invalid-entry log that records the image
                ' link and department instead of an update.
                ConversionLogWriter.logErrorMessages("DocumentID", EventType.Invalid_Entry.ToString.Replace("_", " "), "Couldn't Find Existing Doc", "An Existing Record could not be found to be updated ", sDocImageLink, CStr(nDepartmentID), logs, conLog)
            End If

            If logs.Any Then
                For Each log As ConversionLog In logs
                    log.DocID = docID
                Next
                DataController.ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If

        Catch ex As Exception
            WriteConversionLog(0, conLog.DocNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), "Exception occurred updating document record", ConversionSections.Documents.ToString, EventType.Exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the document and returns the newest Documents ID, or logs the exception and returns 0
    ''' so the caller can skip its dependent inserts.
    ''' </summary>
    Public Function InsertDocRecord(ByVal con As SqlConnection, ByVal d As Domain.Document) As Integer
        'insert the default record into the document table
        Try

            'Store Documents
            DataController.Documents.StoreDocument(d)

            Return GetNewRecordID(con, "Documents")
        Catch ex As Exception
            WriteConversionLog(0, d.DocNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), "Exception occurred writing document record", ConversionSections.Documents.ToString, EventType.Exception.ToString)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Converts each row of the NAMS table into one party attached to an already converted
    ''' document.
    ''' </summary>
    Public Sub ConvertDocumentParties(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlClient.SqlConnection)
        Dim cmdSrc As New Odbc.OdbcCommand
        Dim cmdDest As SqlClient.SqlCommand
        Dim logs As New List(Of ConversionLog)

        'OdbcReader
        Dim drSrc As Odbc.OdbcDataReader

        'Set the command objects Connection
        cmdSrc.Connection = conSrc

        Dim daSrc As New Odbc.OdbcDataAdapter
        Dim dsSrc As New DataTable
        cmdDest = New SqlClient.SqlCommand
        cmdDest.Connection = conDest

        'Read Title Point
        cmdSrc.CommandText = "SELECT * " &
            "FROM [Real Property_NAMS.TXT]"

        daSrc.SelectCommand = cmdSrc

        daSrc.Fill(dsSrc)

        Dim st As New Status(dsSrc.Rows.Count)

        'Read records from the Title Point table
        drSrc = cmdSrc.ExecuteReader

        Do While drSrc.Read
            If frmMain.CheckBoxCencel.Checked = True Then
                st.UpdateMessage("Cancelled", True)
                GoTo Done
            Else
                st.incrementCount()
                ' Unlike the document pass, the shared Status object is passed down so each row
                ' can post its own progress text.
                ProcessDocumentParties(drSrc, conDest, st, logs)
            End If
        Loop

        'clean up the src sql resources
Done:
        drSrc.Close()
        cmdSrc.Dispose()

        'Clean up the destination sql resources
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Finds the document through the row's image link and stores one grantor or grantee for it;
    ''' rows with no matching document are skipped without any log entry.
    ''' </summary>
    Public Sub ProcessDocumentParties(ByVal odbcDataReader As Odbc.OdbcDataReader, ByVal conDest As SqlClient.SqlConnection, ByVal status As Status, ByVal logs As List(Of ConversionLog))
        Dim partyValidator As New PartiesValidator

        Dim conLog As New ConversionLog
        conLog.ConversionSection = ConversionSections.Parties.ToString

        Dim nDocID As Integer = 0

        Try

            Dim sDocImageLink As String = GetDataField(odbcDataReader, docImageLinkField)
            nDocID = GetKeyId(conDest, sDocImageLink)

            If nDocID > 0 Then
                Dim nDepartmentID As Integer = 1
                ' The department ID is fixed at 1 here, matching the value the document pass
                ' stores documents under.
                Dim sDocNumber As String = GetDocNumber(conDest, nDocID, nDepartmentID)

                If Not String.IsNullOrEmpty(sDocNumber) Then
                    conLog.DocNumber = sDocNumber
                End If

                Dim partyType As String = GetDataField(odbcDataReader, sPartyTypeField)
                Dim ePartyType As PartiesValidator.PartyType

                ' Only "D" maps to Grantor; every other value, blank included, becomes Grantee.
                If partyType = "D" Then
                    ePartyType = PartiesValidator.PartyType.Grantor
                Else
                    ePartyType = PartiesValidator.PartyType.Grantee
                End If

                partyValidator.setPartyName(GetDataField(odbcDataReader, sPartyNameField), True, logs, conLog)

                Dim nSort As Integer
                ' The sort order is one past what GetPartySort returns for this document and party
                ' type, e.g. 2 gives 3, so parties are numbered in the order their rows are read.
                nSort = GetPartySort(conDest, nDocID, ePartyType)
                partyValidator.setSortOrder(nSort + 1)
                partyValidator.setPartyType(ePartyType)
                partyValidator.setDocID(nDocID)

                Dim party As Domain.Party
                party = partyValidator.Validate()
                status.UpdateStatus("Converting doc parties for doc " & sDocNumber, False)

                ' When Validate returns Nothing, the party is dropped and nothing is stored.
                If party Is Nothing Then
                Else
                    'Data Controller
                    DataController.Parties.StoreParty(party)
                End If
            End If

        Catch ex As Exception
            ' Exceptions are added to the logs list instead of being written directly, and they
            ' carry the doc ID resolved so far (0 if the lookup itself failed).
            Dim errLog As New Domain.ConversionLog
            errLog.DocID = nDocID
            errLog.DocNumber = conLog.DocNumber
            errLog.OriginalValue = String.Empty
            errLog.NewValue = String.Empty
            errLog.Exception = ex.Message
            errLog.InnerException = String.Empty
            errLog.Comment = "Exception occurred writing party record"
            errLog.ConversionSection = ConversionSections.Parties.ToString
            errLog.Type = EventType.Exception.ToString

            logs.Add(errLog)
        End Try

        ' This flush sits outside the Try, so it runs after both success and failure; unlike the
        ' document pass, it does not overwrite each entry's DocID.
        If logs.Any Then
            DataController.ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the document party conversion, reading the Brands NAMS table instead.
    ''' </summary>
    Public Sub ConvertBrandParties(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlClient.SqlConnection)
        Dim cmdSrc As New Odbc.OdbcCommand
        Dim cmdDest As SqlClient.SqlCommand
        Dim logs As New List(Of ConversionLog)

        'OdbcReader
        Dim drSrc As Odbc.OdbcDataReader

        'Set the command objects Connection
        cmdSrc.Connection = conSrc

        Dim daSrc As New Odbc.OdbcDataAdapter
        Dim dsSrc As New DataTable
        cmdDest = New SqlClient.SqlCommand
        cmdDest.Connection = conDest

        'Read Title Point
        cmdSrc.CommandText = "SELECT * " &
            "FROM [Brands_NAMS.TXT]"

        daSrc.SelectCommand = cmdSrc

        daSrc.Fill(dsSrc)

        Dim st As New Status(dsSrc.Rows.Count)

        'Read records from the Title Point table
        drSrc = cmdSrc.ExecuteReader

        Do While drSrc.Read
            If frmMain.CheckBoxCencel.Checked = True Then
                st.UpdateMessage("Cancelled", True)
                GoTo Done
            Else
                st.incrementCount()
                ProcessBrandParties(drSrc, conDest, st, logs)
            End If
        Loop

        'clean up the src sql resources
Done:
        drSrc.Close()
        cmdSrc.Dispose()

        'Clean up the destination sql resources
        cmdDest.Dispose()
    End Sub

    Public Sub ProcessBrandParties(ByVal odbcDataReader As Odbc.OdbcDataReader, ByVal conDest As SqlClient.SqlConnection, ByVal status As Status, ByVal logs As List(Of ConversionLog))
        Dim partyValidator As New PartiesValidator

        Dim conLog As New ConversionLog
        conLog.ConversionSection = ConversionSections.Parties.ToString

        Dim nDocID As Integer = 0

        Try

            Dim sDocImageLink As String = GetDataField(odbcDataReader, docImageLinkField)
            nDocID = GetKeyId(conDest, sDocImageLink)

            If nDocID > 0 Then

                ' Brand documents are looked up under department 2, not the 1 used for real
                ' property parties.
                Dim nDepartmentID As Integer = 2
                Dim sDocNumber As String = GetDocNumber(conDest, nDocID, nDepartmentID)

                If Not String.IsNullOrEmpty(sDocNumber) Then
                    conLog.DocNumber = sDocNumber
                End If

                Dim partyType As String = GetDataField(odbcDataReader, sPartyTypeField)
                Dim ePartyType As PartiesValidator.PartyType

                If partyType = "D" Then
                    ePartyType = PartiesValidator.PartyType.Grantor
                Else
                    ePartyType = PartiesValidator.PartyType.Grantee
                End If

                partyValidator.setPartyName(GetDataField(odbcDataReader, sPartyNameField), True, logs, conLog)

                Dim nSort As Integer
                nSort = GetPartySort(conDest, nDocID, ePartyType)
                partyValidator.setSortOrder(nSort + 1)
                partyValidator.setPartyType(ePartyType)
                partyValidator.setDocID(nDocID)

                Dim party As Domain.Party
                party = partyValidator.Validate()

                status.UpdateStatus("Converting brand parties for doc " & sDocNumber, False)

                If party Is Nothing Then
                Else
                    'Data Controller
                    DataController.Parties.StoreParty(party)
                End If
            End If

        Catch ex As Exception
            Dim errLog As New Domain.ConversionLog
            errLog.DocID = nDocID
            errLog.DocNumber = conLog.DocNumber
            errLog.OriginalValue = String.Empty
            errLog.NewValue = String.Empty
            errLog.Exception = ex.Message
            errLog.InnerException = String.Empty
            errLog.Comment = "Exception occurred writing party record"
            errLog.ConversionSection = ConversionSections.Parties.ToString
            errLog.Type = EventType.Exception.ToString

            logs.Add(errLog)
        End Try

        If logs.Any Then
            DataController.ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Runs the same count-then-read loop over the PRPG table and hands each row, with the
    ''' destination connection and progress status, to ProcessDocumentLegalRecords.
    ''' </summary>
    Public Sub ConvertDocumentLegals(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlClient.SqlConnection)
        Dim cmdSrc As New Odbc.OdbcCommand
        Dim cmdDest As SqlClient.SqlCommand
        Dim logs As New List(Of ConversionLog)

        'OdbcReader
        Dim drSrc As Odbc.OdbcDataReader

        'Set the command objects Connection
        cmdSrc.Connection = conSrc

        Dim daSrc As New Odbc.OdbcDataAdapter
        Dim dsSrc As New DataTable
        cmdDest = New SqlClient.SqlCommand
        cmdDest.Connection = conDest

        'Read Title Point
        cmdSrc.CommandText = "SELECT * " & _
            "FROM [Real Property_PRPG.TXT]"

        daSrc.SelectCommand = cmdSrc

        daSrc.Fill(dsSrc)

        Dim st As New Status(dsSrc.Rows.Count)

        'Read records from the Title Point table
        drSrc = cmdSrc.ExecuteReader

        Do While drSrc.Read
            If frmMain.CheckBoxCencel.Checked = True Then
                st.UpdateMessage("Cancelled", True)
                GoTo Done
            Else
                st.incrementCount()
                ProcessDocumentLegalRecords(drSrc, conDest, st)
            End If
        Loop

        'clean up the src sql resources
Done:
        drSrc.Close()
        cmdSrc.Dispose()

        'Clean up the destination sql resources
        cmdDest.Dispose()
    End Sub

End Module
