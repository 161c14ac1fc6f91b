' Converts marriage license records from an ODBC text-file source into the destination SQL Server
' database, one license at a time. ConvertMarriageLicenses reads the form's settings, assigns
' module-level image settings, preloads address and name lookups keyed by the document image link,
' then streams the license rows and hands each row with its lookups to ProcessMarriageLicense.
' That routine builds and inserts the base document, records its conversion key, instrument and
' event log, stores the marriage license, then calls the groom and bride routines with the new
' license id and optionally converts images. One shared list of conversion logs is passed
' throughout; the license and party routines store it to the log provider and then clear it.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports ConversionStorage
Imports ConversionStorage.DataController

Partial Module modMain

#Region "Source Tables and Fields"

#Region "Marriage License Tables"


#End Region

#Region "Common Tables"

#End Region

#End Region

#Region "Image Source Folders"

#End Region

#Region "Variables"

#End Region


    ''' <summary>
    ''' Drives the whole marriage license conversion over two open connections that the caller owns;
    ''' only the two commands created here are disposed. Form settings and lookups are read once,
    ''' then each source row is processed in turn until the rows run out or the user ticks the
    ''' cancel box.
    ''' </summary>
    Public Sub ConvertMarriageLicenses(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)

        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New SqlCommand
        Dim convertingImages As Boolean
        Dim da As New OdbcDataAdapter
        Dim tblMarriages As New DataTable
        ' Shared log list: it is handed to the names loader and to every ProcessMarriageLicense
        ' call, which store and clear it, so entries accumulate only between flushes.
        Dim conversionLogs As New List(Of Domain.ConversionLog)

        '----- Settings for the command
        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        '----- whether or not to convert document images
        convertingImages = My.Forms.frmMain.chkConvVitalImages.Checked

        '----- the forward slash is what is expected to be on the end to the path, we will use the forward slash to determine
        '      whether or not to add an additional backward slash to the path.  The backwards slash is significant
        '      to denote a path in windows
        Dim imageSourcePathTemp As String = My.Forms.frmMain.txtSrcImages.Text & String.Empty
        ' 1 when a backslash must be appended, 0 otherwise; an empty path gets no separator, so
        ' the marriage image folder name then stands alone.
        Dim iAppendSeparator As Integer

        ' Example: C:\Scans yields 1 and becomes C:\Scans\, while C:\Scans\ or an empty box yields
        ' 0 and is left as is.
        iAppendSeparator = If(String.IsNullOrEmpty(imageSourcePathTemp) OrElse imageSourcePathTemp.EndsWith("\"), 0, 1)

        ' The Integer is tested as a Boolean, so any nonzero value appends the backslash.
        If iAppendSeparator Then
            imageSourcePathTemp &= "\"
        End If

        ' Module-level setting assigned before any row is processed; the marriage image folder
        ' name is appended to the chosen root.
        imageSourcePath = imageSourcePathTemp & marriagesSourceImageFolder

        '----- Image Copy/Move Type
        If My.Forms.frmMain.radMove.Checked Then
            ' The radio buttons are tested in order, so Move wins if checked; when neither Move
            ' nor CopySkip is checked, overwriting copy is the fallback.
            imageCopyMoveType = CopyOrMoveImage.Move
        ElseIf My.Forms.frmMain.radCopySkip.Checked Then
            imageCopyMoveType = CopyOrMoveImage.CopySkip
        Else
            imageCopyMoveType = CopyOrMoveImage.CopyOverwrite
        End If

        '----- get the destination link to the image director
        Dim sSQLText As String = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdDest.CommandText = sSQLText
        ' The destination root comes from the Options row keyed resource_path, with an Images
        ' subfolder added, and is kept at module level for the whole run.
        destinationPath = cmdDest.ExecuteScalar() & "\Images\"

        '----- Load the address and names data into lookup tables
        Dim marriageAddresses As Dictionary(Of String, Dictionary(Of String, String)) = loadAddressData(conSrc, marriageLicensesMailbackTable, "Marriage Addresses")
        ' Both lookups map a document image link to a dictionary of fields, so each license row
        ' below finds its mailback address and its party names by that same link. The names loader
        ' may add entries to conversionLogs before any license is processed.
        Dim marriageNames As Dictionary(Of String, Dictionary(Of String, String)) = loadMarriageNamesData(conSrc, conversionLogs, marriageLicensesPartyTable, "Marriages Names")

        '----- Marriage License and Documents
        sSQLText = "SELECT * FROM [Marriages_DOCS.TXT]"
        cmdSrc.CommandText = sSQLText
        da.SelectCommand = cmdSrc
        ' The filled table is used only for its row count, which sizes the status form.
        da.Fill(tblMarriages)

        Dim statusFrm As New Status(tblMarriages.Rows.Count)
        Dim odRead As OdbcDataReader
        ' The same SELECT is executed again as a forward-only reader, so rows are streamed for
        ' conversion rather than taken from tblMarriages.
        odRead = cmdSrc.ExecuteReader()

        While odRead.Read()

            ' Cancellation is polled once at the top of each row, so a row already started always
            ' finishes; after leaving the loop the reader is still closed and the commands
            ' disposed.
            If My.Forms.frmMain.CheckBoxCencel.Checked Then
                statusFrm.UpdateMessage("Cancelled", True)
                Exit While
            End If

            statusFrm.incrementCount()

            ' The image link is the join key into both lookups built above.
            Dim docImageLink As String = GetDataField(odRead, docImageLinkField)

            statusFrm.UpdateStatus("Converting ML# " & GetDataField(odRead, marriageLicenseNumberField), False)

            '----- Get the address data associated with this marriage license
            Dim addresses As Dictionary(Of String, String) = New Dictionary(Of String, String)
            ' A license with no address entry makes the dictionary indexer throw; the catch turns
            ' that into Nothing, which ProcessMarriageLicense treats as no address data.
            Try
                addresses = marriageAddresses(docImageLink)
            Catch ex As Exception
                addresses = Nothing
            End Try

            '----- Get the names data associated with this marriage license
            Dim partyNames As Dictionary(Of String, String) = New Dictionary(Of String, String)
            Try
                ' Same rule for names: no entry means Nothing, and party processing is then
                ' skipped for this license.
                partyNames = marriageNames(docImageLink)
            Catch ex As Exception
                partyNames = Nothing
            End Try

            ' Most failures within a row are caught and logged inside ProcessMarriageLicense, so
            ' one bad license normally does not stop the loop.
            ProcessMarriageLicense(odRead, conDest, convertingImages, conversionLogs, addresses, partyNames)
        End While

        odRead.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub


    ''' <summary>
    ''' Converts one source row into a document record, a marriage license record and its groom and
    ''' bride parties, in that order, because each later step needs the id produced by an earlier
    ''' one. Any exception before the image step lands in the outer handler and is logged with
    ''' whatever doc_id was reached; remaining log entries are flushed at the end.
    ''' </summary>
    Public Sub ProcessMarriageLicense(ByVal odbcDataReader As OdbcDataReader, ByVal conDest As SqlConnection, ByVal convertingImages As Boolean, _
                                      ByVal logs As List(Of Domain.ConversionLog), ByVal docAddresses As Dictionary(Of String, String), ByVal docNames As Dictionary(Of String, String))

        Dim licenseValidator As New MarriageLicensesValidator
        ' Stays 0 until InsertDocRecord succeeds; entries logged without a successful insert carry
        ' DocID 0.
        Dim doc_id As Integer = 0

        ' clsLog is the template passed to every validator setter, so their log entries carry the
        ' Marriage section and, once set below, this document number.
        Dim clsLog As New Domain.ConversionLog
        clsLog.ConversionSection = ConversionSections.Marriage.ToString()

        Dim docNumToLog As String = String.Empty
        Dim licenseId As Integer?

        Try
            '----- Marriage Document Validators
            Dim dvValidator As New DocumentsValidator
            Dim documentImageId As String
            Dim docDepartmentId As Integer
            Dim docNumber As String
            Dim dirtyDocNum As String
            Dim rcvdDateField As String
            Dim rcvdTimeField As String
            Dim applicationDateTime As DateTime
            Dim marriageDateTimeField As String
            Dim marriageDateTime As DateTime
            Dim bookNumberField As String
            Dim volumeField As String
            Dim pageNumberField As String
            Dim pageLetterField As String
            Dim fee1 As Decimal
            Dim fee2 As Decimal
            Dim fee3 As Decimal
            Dim fee4 As Decimal
            Dim fee5 As Decimal
            Dim totalFeeField As Decimal

            '----- Marriage License Record

            Dim deptName As String = "Marriage"

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '
            '      Scrubbing and populating data field begins here
            '
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            '----- BEGIN Document Instrument Validation Fields -----
            ' Get document image file id
            documentImageId = GetDataField(odbcDataReader, docImageLinkField)
            '----- Get Department ID
            docDepartmentId = GetDepartmentID(conDest, _
                             deptName)

            '----- Set the department ID
            dvValidator.setDepartmentID(docDepartmentId)

            '----- Get Document Instrument Name
            dvValidator.setInstrumentName(conDest, _
                                      GetDataField(odbcDataReader, _
                                                   DocTypeCodeField), _
                                      True, _
                                      logs, _
                                      clsLog)

            '----- END Document Instrument Validation Fields -----

            '----- Get Document Number 
            dirtyDocNum = GetDataField(odbcDataReader, marriageLicenseNumberField)
            ' The raw number is cleaned (changes may be logged) and then passed through
            ' FixDocumentNumbers; the result becomes the license number, the document number and
            ' the number used in every log entry for this row.
            docNumber = Cleaner.cleanText(dirtyDocNum, logs, clsLog)
            docNumber = FixDocumentNumbers(docNumber)
            licenseValidator.setLicenseNumber(docNumber)
            clsLog.DocNumber = docNumber
            dvValidator.setDocNumber(docNumber)
            docNumToLog = docNumber

            '----- Get Application Date
            rcvdDateField = GetDataField(odbcDataReader, _
                         recordDateField)

            rcvdTimeField = GetDataField(odbcDataReader, _
                                         recordTimeField)

            ' Date and time fields are joined with a space and parsed as one value in
            ' DATE_TIME_FORMAT; that single value then feeds the license's recorded and
            ' application dates and the document's recording date.
            applicationDateTime = ParseDateTime(rcvdDateField & " " & rcvdTimeField, _
                                                DATE_TIME_FORMAT, _
                                                "RecordingDateTime", _
                                                True, _
                                                Nothing, _
                                                logs, _
                                                clsLog)

            licenseValidator.setRecordedDate(applicationDateTime, _
                                       DATE_TIME_FORMAT, _
                                       DEFAULT_DATE, _
                                       True, logs, _
                                       clsLog)

            '----- Inject doc validator
            dvValidator.setRecordingDateTime(applicationDateTime, _
                                       DATE_TIME_FORMAT, _
                                       DEFAULT_DATE, _
                                       True, logs, _
                                       clsLog)

            licenseValidator.setApplicationDate(applicationDateTime, _
                                       DATE_TIME_FORMAT, _
                                       DEFAULT_DATE, _
                                       True, logs, _
                                       clsLog)

            '----- Get Marriage Date
            marriageDateTimeField = GetDataField(odbcDataReader, _
                         marriageDateField)

            ' A marriage date beginning with eight zeros is treated as absent, so neither the
            ' document date nor the license marriage date is set for that row.
            If Not IsNothing(marriageDateTimeField) And Not marriageDateTimeField.StartsWith("00000000") Then
                marriageDateTime = ParseDateTime(marriageDateTimeField, _
                                                 DATE_FORMAT, _
                                                 marriageDateField, _
                                                 True, Nothing, _
                                                 logs, _
                                                 clsLog)
                dvValidator.setDocumentDate(marriageDateTime, True, logs, clsLog)
                licenseValidator.setMarrigeDate(marriageDateTime, _
                                           DATE_TIME_FORMAT, _
                                           DEFAULT_DATE, _
                                           True, logs, _
                                           clsLog)

            End If

            '----- Get Book
            bookNumberField = GetDataField(odbcDataReader, docBookField)

            '----- Get Volume
            volumeField = GetDataField(odbcDataReader, docVolField)
            ' A volume of five zeros counts as blank.
            If volumeField.Equals("00000") Then volumeField = Nothing

            '----- Get Page
            pageNumberField = GetDataField(odbcDataReader, docPageField)
            ' Same rule for the page number.
            If pageNumberField.Equals("00000") Then pageNumberField = Nothing

            ' Book, volume and page are set only when a volume or a page remains; a book number
            ' alone is not carried over. For example, volume 00000 with page 00000 skips all three
            ' setters.
            If Not String.IsNullOrEmpty(volumeField) Or Not String.IsNullOrEmpty(pageNumberField) Then
                dvValidator.setBook(bookNumberField, logs, clsLog)
                dvValidator.setVolume(volumeField, logs, clsLog)

                pageLetterField = GetDataField(odbcDataReader, _
                                               docPageLetterField)

                If String.IsNullOrEmpty(pageLetterField) Then
                    dvValidator.setPage(pageNumberField, logs, clsLog)
                Else
                    ' The page letter is appended directly: page 12 with letter A is stored as
                    ' 12A.
                    dvValidator.setPage(pageNumberField & pageLetterField, logs, clsLog)
                End If
            End If

            '----- Get Number of Pages
            dvValidator.setPages(ParseInteger(GetDataField(odbcDataReader, _
                                                    pagesField), _
                                       "NumPages", _
                                       True, _
                                       0, _
                                       logs, _
                                       clsLog), _
                          True, logs, clsLog)

            ' Address data is optional: when the lookup gave Nothing, all return-to and mail-to
            ' fields stay unset. When present, each field is read by key, and a missing key throws
            ' into the outer handler, ending this license's processing.
            If Not IsNothing(docAddresses) Then
                dvValidator.setReturnTo(docAddresses.Item(returnToField), True, logs, clsLog)

                dvValidator.setReturnAdd1(docAddresses.Item(returnAdd1Field), True, logs, clsLog)
                ' Street, city, state and zip go to both validators: the document keeps
                ' return-address fields, the license keeps mail-to fields.
                licenseValidator.setMailToStreet(docAddresses.Item(returnAdd1Field), True, logs, clsLog)

                dvValidator.setReturnAdd2(docAddresses.Item(returnAdd2Field), True, logs, clsLog)

                dvValidator.setReturnCity(docAddresses.Item(returnCityField), True, logs, clsLog)
                licenseValidator.setMailToCity(docAddresses.Item(returnCityField), True, logs, clsLog)

                Dim sState As String = docAddresses.Item(returnStateField)

                ' An empty state skips both setters, so GetStateID is never called with an empty
                ' value.
                If Not String.IsNullOrEmpty(sState) Then

                    dvValidator.setReturnState(sState, True, logs, clsLog)
                    ' The license stores the state as the id resolved on the destination
                    ' connection, while the document keeps the raw text.
                    licenseValidator.setMailToState(GetStateID(conDest, sState), conDest, logs, clsLog)

                End If

                dvValidator.setReturnZip(docAddresses.Item(returnZipField), True, logs, clsLog)
                licenseValidator.setMailToZip(docAddresses.Item(returnZipField), True, logs, clsLog)

            End If

            dvValidator.setNotes(GetDataField(odbcDataReader, docNotesField), logs, clsLog)

            '----- Get Total Fees
            fee1 = ParseDecimal(GetDataField(odbcDataReader, feeField1), feeField1, True, 0.0, logs, clsLog)
            ' Each fee that fails to parse defaults to 0.0, so the total still sums the others:
            ' 30.00, 5.00 and three unparsable values give 35.00.
            fee2 = ParseDecimal(GetDataField(odbcDataReader, feeField2), feeField2, True, 0.0, logs, clsLog)
            fee3 = ParseDecimal(GetDataField(odbcDataReader, feeField3), feeField3, True, 0.0, logs, clsLog)
            fee4 = ParseDecimal(GetDataField(odbcDataReader, feeField4), feeField4, True, 0.0, logs, clsLog)
            fee5 = ParseDecimal(GetDataField(odbcDataReader, feeField5), feeField5, True, 0.0, logs, clsLog)
            totalFeeField = fee1 + fee2 + fee3 + fee4 + fee5
            dvValidator.setFilingFee(totalFeeField, logs, clsLog)

            Dim dValidDoc As Domain.Document
            ' Validate builds the document from every setter above; its log entries go into the
            ' shared list.
            dValidDoc = dvValidator.Validate(logs, clsLog)

            ' A positive id means the insert worked; only then are the conversion key, instrument,
            ' event log and license doc id recorded.
            doc_id = InsertDocRecord(conDest, dValidDoc)
            If doc_id > 0 Then
                '----- store the conversion key for this document
                Dim conversionKey As New Domain.ConversionKey
                conversionKey.DocID = doc_id
                conversionKey.DocumentID = documentImageId
                conversionKey.Department = deptName
                conversionKey.AttachmentID = String.Empty
                ' The key ties the source image link to the new document id under the Marriage
                ' department, with no attachment.
                ConversionKeyProvider.StoreConversionKey(conversionKey)

                '----- Inject Document Instrument Validator for capturing validated document instrument
                Dim docInstrument As Domain.DocumentInstrument = dvValidator.ValidateDocInstrument(doc_id)
                ' The instrument can only be validated once doc_id exists, so this must follow the
                ' insert.
                DocumentInstruments.StoreDocumentInstrument(docInstrument)

                InsertEventLogs(conDest, doc_id, clsLog.DocNumber, EventSource.Document, EventType.Insert)
                licenseValidator.setDocID(doc_id)

            End If

            '----- log the document logs and inject the doc ids
            If logs.Any() Then
                ' Every entry gathered so far is stamped with this row's doc_id before storage,
                ' then the list is cleared so later entries start fresh.
                For Each logEntry As Domain.ConversionLog In logs
                    logEntry.DocID = doc_id
                Next
                ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If

            '----- marriage specific data
            Dim dMarr As New Domain.MarriageLicense
            ' The license carries the doc id only if the insert succeeded; otherwise it is stored
            ' without one.
            dMarr = licenseValidator.Validate()

            Dim marriages As New List(Of Domain.MarriageLicense)
            marriages.Add(dMarr)
            DataController.MarriageLicense.StoreLicenses(marriages)

            ' Read only after StoreLicenses has run; both party routines receive this id as their
            ' license link.
            licenseId = GetNewRecordID(conDest, "MarriageLicenses")

            ' With no names entry both party routines are skipped; when names exist, the groom and
            ' bride keys must both be present or the indexer throws into the outer handler.
            If Not IsNothing(docNames) Then
                '------ Partie processing logic here
                processGroomPartyOneData(docNames.Item(groomNameType), conDest, doc_id, docNumToLog, clsLog, logs, licenseId)

                processBridePartyTwoData(docNames.Item(brideNameType), conDest, doc_id, docNumToLog, clsLog, logs, licenseId)

                ' Only two names are converted; a third is not stored as a party but recorded in
                ' an Exception log entry with its value as NewValue.
                If docNames.Count > 2 Then
                    Dim logEntry As New Domain.ConversionLog
                    logEntry.DocID = doc_id
                    logEntry.DocNumber = docNumToLog
                    logEntry.OriginalValue = String.Empty
                    logEntry.NewValue = docNames.Item(otherNameType)
                    logEntry.Exception = "More than two names"
                    logEntry.InnerException = String.Empty
                    logEntry.Comment = "Addtional name one marriage license record"
                    logEntry.ConversionSection = ConversionSections.Marriage.ToString()
                    logEntry.Type = EventType.Exception.ToString()
                    logs.Add(logEntry)
                End If

            End If

            '----- Document Images
            Try
                ' Images sit in their own Try so an image failure is logged against this license
                ' without undoing the records already stored.
                If (convertingImages) Then
                    Dim strImagesExist As String = GetDataField(odbcDataReader, imageExistsField)
                    ' Only rows whose image flag starts with Y have images; a fresh command on the
                    ' destination connection is built for each such row.
                    If strImagesExist.StartsWith("Y") Then
                        Dim cmdDest As New SqlCommand
                        cmdDest.Connection = conDest
                        ProcessImages(odbcDataReader, conDest, cmdDest, logs)
                    End If
                End If
            Catch ex As Exception
                Dim logEntry As New Domain.ConversionLog
                logEntry.DocID = doc_id
                logEntry.DocNumber = docNumToLog
                logEntry.OriginalValue = String.Empty
                logEntry.NewValue = String.Empty
                logEntry.Exception = ex.Message
                logEntry.InnerException = String.Empty
                logEntry.Comment = "Exception processing document images"
                logEntry.ConversionSection = ConversionSections.Marriage.ToString()
                logEntry.Type = EventType.Exception.ToString()
                logs.Add(logEntry)
            End Try

        Catch ex As Exception
            ' Catch-all for the record steps: the entry uses the doc_id reached before the
            ' failure, which is 0 if the document insert never succeeded.
            Dim logEntry As New Domain.ConversionLog
            logEntry.DocID = doc_id
            logEntry.DocNumber = docNumToLog
            logEntry.OriginalValue = String.Empty
            logEntry.NewValue = String.Empty
            logEntry.Exception = ex.Message
            logEntry.InnerException = String.Empty
            logEntry.Comment = "Exception occurred writing marriage license record"
            logEntry.ConversionSection = ConversionSections.Marriage.ToString()
            logEntry.Type = EventType.Exception.ToString()
            logs.Add(logEntry)
        End Try

        ' Flushes entries added after the mid-method store, such as the extra-name entry, image
        ' errors or the exception above; these keep the DocID set when they were created.
        If logs.Any() Then
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If

    End Sub


    ''' <summary>
    ''' Stores the bride as a plain party row and as a marriage party split into name parts. The
    ''' first space-separated token is the last name, the second the first name and the rest the
    ''' middle name: SMITH JANE ANN gives last SMITH, first JANE, middle ANN; a name with no space
    ''' has only a last name.
    ''' </summary>
    Public Sub processBridePartyTwoData(ByVal brideFullName As String, ByVal conDest As SqlConnection, _
                                        ByVal iDocID As Integer, ByVal docNumToLog As String, _
                                        ByVal logTemplate As Domain.ConversionLog, _
                                        ByVal logs As List(Of Domain.ConversionLog), _
                                        ByVal licenseId As Integer?)

        Dim marriageParties As List(Of Domain.MarriageParty) = New List(Of Domain.MarriageParty)

        Try
            '--- insert a party record w/out using a validator
            Dim partiesList As New List(Of Domain.Party)
            Dim dp As Domain.Party = New Domain.Party
            dp.DocumentID = iDocID
            dp.PartyName = brideFullName
            ' Bride rows use PartyType 2; the groom routine uses 1, and both use SortOrder 1.
            dp.PartyType = 2
            dp.SortOrder = 1
            partiesList.Add(dp)
            If partiesList.Any() Then Parties.StoreParties(partiesList)

            Dim mpValidator As New MarriagePartiesValidator
            mpValidator.setLicenseID(licenseId)
            mpValidator.setType(MarriagePartiesValidator.Type.Bride)
            Dim fullName As String = brideFullName
            Dim firstName As String = ""
            Dim middleName As String = ""
            ' fullName is cut down to the leading token, which ends up as the last name.
            If fullName.Contains(" ") Then
                'first name
                firstName = fullName.Substring(fullName.IndexOf(" ") + 1)
                fullName = fullName.Substring(0, fullName.IndexOf(" "))
            End If
            If firstName.Contains(" ") Then
                middleName = firstName.Substring(firstName.IndexOf(" ") + 1)
                firstName = firstName.Substring(0, firstName.IndexOf(" "))
            End If
            ' A middle part still holding a space is logged as an Invalid_Entry with the whole
            ' name as NewValue, but it is kept whole: SMITH JANE ANN MARIE gives middle ANN MARIE.
            If middleName.Contains(" ") Then
                '--- log an error
                Dim logEntry As New Domain.ConversionLog
                logEntry.DocID = iDocID
                logEntry.DocNumber = docNumToLog
                logEntry.OriginalValue = String.Empty
                logEntry.NewValue = brideFullName
                logEntry.Exception = "Bride Name with more than 4 parts"
                logEntry.InnerException = String.Empty
                logEntry.Comment = "Bride Name Issue"
                logEntry.ConversionSection = ConversionSections.Marriage.ToString()
                logEntry.Type = EventType.Invalid_Entry.ToString()
                logs.Add(logEntry)
            End If
            ' The setters get logTemplate, so their entries carry the caller's section and
            ' document number.
            mpValidator.setFirstName(firstName, True, logs, logTemplate)
            mpValidator.setMiddleName(middleName, True, logs, logTemplate)
            mpValidator.setLastName(fullName, True, logs, logTemplate)

            Dim dMarrParty As New Domain.MarriageParty()
            dMarrParty = mpValidator.Validate()
            marriageParties.Add(dMarrParty)

            MarriageParty.StoreMarriageParties(marriageParties)
        Catch ex As Exception
            ' Failures here are logged under the Parties section rather than Marriage.
            Dim logEntry As New Domain.ConversionLog
            logEntry.DocID = iDocID
            logEntry.DocNumber = docNumToLog
            logEntry.OriginalValue = String.Empty
            logEntry.NewValue = String.Empty
            logEntry.Exception = ex.Message
            logEntry.InnerException = String.Empty
            logEntry.Comment = "Exception occurred writing marriage bride/party one record"
            logEntry.ConversionSection = ConversionSections.Parties.ToString()
            logEntry.Type = EventType.Exception.ToString()
            logs.Add(logEntry)
        End Try

        ' Stores and clears the shared list, including entries left by the caller, so the caller's
        ' next flush sees only entries added afterwards.
        If logs.Any() Then
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Same as the bride routine but with the Groom type, PartyType 1, and one extra step: when the
    ''' middle part still has a space, its last token is tested as a suffix.
    ''' </summary>
    Public Sub processGroomPartyOneData(ByVal groomFullName As String, ByVal conDest As SqlConnection, _
                                        ByVal iDocID As Integer, ByVal docNumToLog As String, _
                                        ByVal logTemplate As Domain.ConversionLog, _
                                        ByVal logs As List(Of Domain.ConversionLog), _
                                        ByVal licenseId As Integer?)

        Dim marriageParties As List(Of Domain.MarriageParty) = New List(Of Domain.MarriageParty)

        Try

            '--- insert a party record w/out using a validator
            Dim partiesList As New List(Of Domain.Party)
            Dim dp As Domain.Party = New Domain.Party
            dp.DocumentID = iDocID
            dp.PartyName = groomFullName
            dp.PartyType = 1
            dp.SortOrder = 1
            partiesList.Add(dp)
            If partiesList.Any() Then Parties.StoreParties(partiesList)

            Dim mpValidator As New MarriagePartiesValidator
            mpValidator.setLicenseID(licenseId)
            mpValidator.setType(MarriagePartiesValidator.Type.Groom)
            Dim fullName As String = groomFullName
            Dim firstName As String = ""
            Dim middleName As String = ""
            Dim endingName As String = ""
            If fullName.Contains(" ") Then
                'first name
                firstName = fullName.Substring(fullName.IndexOf(" ") + 1)
                fullName = fullName.Substring(0, fullName.IndexOf(" "))
            End If
            If firstName.Contains(" ") Then
                middleName = firstName.Substring(firstName.IndexOf(" ") + 1)
                firstName = firstName.Substring(0, firstName.IndexOf(" "))
            End If
            ' The Invalid_Entry log is written before the suffix check, so the name is logged even
            ' when its extra part turns out to be a valid suffix.
            If middleName.Contains(" ") Then
                '--- log an error
                Dim logEntry As New Domain.ConversionLog
                logEntry.DocID = iDocID
                logEntry.DocNumber = docNumToLog
                logEntry.OriginalValue = String.Empty
                logEntry.NewValue = groomFullName
                logEntry.Exception = "Groom Name with more than 4 parts"
                logEntry.InnerException = String.Empty
                logEntry.Comment = "Groom Name Issue"
                logEntry.ConversionSection = ConversionSections.Marriage.ToString()
                logEntry.Type = EventType.Invalid_Entry.ToString()
                logs.Add(logEntry)
                'try to extract the last name as a suffix
                endingName = middleName.Substring(middleName.LastIndexOf(" ") + 1)
                ' If checkValidSuffix accepts the last token it becomes the suffix and is cut from
                ' the middle name: SMITH JOHN PAUL JR gives middle PAUL and suffix JR; otherwise
                ' the middle keeps all its tokens.
                If checkValidSuffix(endingName) Then
                    mpValidator.setSuffix(endingName, True, logs, logTemplate)
                    '--- pull the extracted suffix from the middle name
                    middleName = middleName.Substring(0, middleName.LastIndexOf(" "))
                End If
            End If
            mpValidator.setFirstName(firstName, True, logs, logTemplate)
            mpValidator.setMiddleName(middleName, True, logs, logTemplate)
            mpValidator.setLastName(fullName, True, logs, logTemplate)

            Dim dMarrParty As New Domain.MarriageParty()
            dMarrParty = mpValidator.Validate()
            marriageParties.Add(dMarrParty)

            MarriageParty.StoreMarriageParties(marriageParties)
        Catch ex As Exception
            Dim logEntry As New Domain.ConversionLog
            logEntry.DocID = iDocID
            logEntry.DocNumber = docNumToLog
            logEntry.OriginalValue = String.Empty
            logEntry.NewValue = String.Empty
            logEntry.Exception = ex.Message
            logEntry.InnerException = String.Empty
            logEntry.Comment = "Exception occurred writing marriage groom/party two record"
            logEntry.ConversionSection = ConversionSections.Parties.ToString()
            logEntry.Type = EventType.Exception.ToString()
            logs.Add(logEntry)
        End Try

        ' Same flush as in the bride routine; the groom runs first, so its entries are stored
        ' before the bride's.
        If logs.Any() Then
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Builds up to three witness rows from one reader row: two plain witnesses with type None and
    ''' one officiant, which alone gets a title. Each validator's result is added only when not
    ''' Nothing, and nothing is stored when all three are Nothing.
    ''' </summary>
    Public Sub processWitnessData(ByVal dr As OdbcDataReader, ByVal conDest As SqlConnection, _
                                  ByVal iDocID As Integer, ByVal docNumToLog As String, _
                                  ByVal logTemplate As Domain.ConversionLog, _
                                  ByVal logs As List(Of Domain.ConversionLog), _
                                  ByVal licenseId As Integer?)

        Try

            Dim marriageWitnesses As List(Of Domain.MarriageWitness) = New List(Of Domain.MarriageWitness)
            Dim witnessOneValidator As MarriageWitnessesValidator

            Dim witnessOne As Domain.MarriageWitness
            Dim witnessTwo As Domain.MarriageWitness
            Dim officient As Domain.MarriageWitness

            witnessOneValidator = New MarriageWitnessesValidator
            witnessOneValidator.setLicenseID(licenseId)
            witnessOneValidator.setWitnessType(MarriageWitnessesValidator.Type.None)
            witnessOneValidator.setFullName(GetDataField(dr, marriageWitness1NameField), True, logs, logTemplate)
            witnessOneValidator.setStreet(GetDataField(dr, marriageWitness1AddressField), True, logs, logTemplate)
            witnessOneValidator.setCity(GetDataField(dr, marriageWitness1CityField), True, logs, logTemplate)
            witnessOneValidator.setState(GetDataField(dr, marriageWitness1StateField), True, logs, logTemplate)
            witnessOneValidator.setZip(GetDataField(dr, marriageWitness1ZipField), True, logs, logTemplate)
            witnessOne = witnessOneValidator.Validate()
            If Not IsNothing(witnessOne) Then marriageWitnesses.Add(witnessOne)

            '----- witnessTwoValidator takes the WitnessTwo variables

            Dim witnessTwoValidator As New MarriageWitnessesValidator
            witnessTwoValidator.setLicenseID(licenseId)
            witnessTwoValidator.setWitnessType(MarriageWitnessesValidator.Type.None)
            witnessTwoValidator.setFullName(GetDataField(dr, marriageWitness2NameField), True, logs, logTemplate)
            witnessTwoValidator.setStreet(GetDataField(dr, marriageWitness2AddressField), True, logs, logTemplate)
            witnessTwoValidator.setCity(GetDataField(dr, marriageWitness2CityField), True, logs, logTemplate)
            witnessTwoValidator.setState(GetDataField(dr, marriageWitness2StateField), True, logs, logTemplate)
            witnessTwoValidator.setZip(GetDataField(dr, marriageWitness2ZipField), True, logs, logTemplate)
            ' The new object is replaced at once by Validate's result, which may be Nothing.
            witnessTwo = New Domain.MarriageWitness
            witnessTwo = witnessTwoValidator.Validate()
            If Not IsNothing(witnessTwo) Then marriageWitnesses.Add(witnessTwo)

            '----- officientValidator takes the OFFICIENT variables

            Dim officientValidator As New MarriageWitnessesValidator
            officientValidator.setLicenseID(licenseId)
            officientValidator.setWitnessType(MarriageWitnessesValidator.Type.Officient)
            officientValidator.setFullName(GetDataField(dr, marriageOfficientNameField), True, logs, logTemplate)
            officientValidator.setStreet(GetDataField(dr, marriageOfficientAddressField), True, logs, logTemplate)
            officientValidator.setCity(GetDataField(dr, marriageOfficientCityField), True, logs, logTemplate)
            officientValidator.setState(GetDataField(dr, marriageOfficientStateField), True, logs, logTemplate)
            officientValidator.setZip(GetDataField(dr, marriageOfficientZipField), True, logs, logTemplate)
            officientValidator.setTitle(GetDataField(dr, marriageOfficientTitleField), True, logs, logTemplate)
            officient = New Domain.MarriageWitness
            officient = officientValidator.Validate()
            If Not IsNothing(officient) Then marriageWitnesses.Add(officient)

            If marriageWitnesses.Any() Then
                MarriageWitness.StoreMarriageWitnesses(marriageWitnesses)
            End If

        Catch ex As Exception
            ' This routine does not flush the log list, so its entries wait for the caller's next
            ' store.
            Dim logEntry As New Domain.ConversionLog
            logEntry.DocID = iDocID
            logEntry.DocNumber = docNumToLog
            logEntry.OriginalValue = String.Empty
            logEntry.NewValue = String.Empty
            logEntry.Exception = ex.Message
            logEntry.InnerException = String.Empty
            logEntry.Comment = "Exception occurred writing marriage witness data"
            logEntry.ConversionSection = ConversionSections.Parties.ToString()
            logEntry.Type = EventType.Exception.ToString()
            logs.Add(logEntry)
        End Try

    End Sub

End Module
