' Converts death and brand records, and drives the real-property document loop, from ODBC source
' rows into the destination database. Each ProcessDeath or ProcessBrands call handles the current
' reader row in one order. It fills a DocumentsValidator, validates and inserts the Documents row,
' then reads back the new ID. That ID then keys the conversion key, instrument, event log and any
' extra records. Conversion log entries pile up in the caller's shared logs list and are stamped
' with the document ID, stored and cleared, so the list is empty again when each call returns.
' ConvertBrands and ConvertDocuments read the source table, update a Status counter, stop when the
' cancel box is checked, and hand each row to the per-record routine.
Imports RenlaNia.PartiesValidator
Partial Module modMain

    'Death

#Region "Death"

    ''' <summary>
    ''' Processes Deaths document records
    ''' </summary>
    Public Sub ProcessDeath(ByVal odbcDataReader As Odbc.OdbcDataReader, ByVal conSrc As Odbc.OdbcConnection,
                            ByVal conDest As SqlClient.SqlConnection, ByVal convertingImages As Boolean,
                            ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                            ByVal docAddresses As Dictionary(Of String, String), ByVal docNames As Dictionary(Of String, String),
                            ByVal docLegals As Dictionary(Of String, String))

        ' conLog is a template passed to every parse and setter call below. Its DocNumber stays
        ' "Unknown" until the cleaned document number is known, so failures raised before that
        ' point are logged under that placeholder.
        Dim conLog As New ConversionStorage.Domain.ConversionLog
        conLog.DocNumber = "Unknown"
        conLog.ConversionSection = ConversionSections.Death.ToString

        ' Two validators are filled side by side. documentValidator builds the Documents row and
        ' deathValidator builds the BirthAndDeath row; the death date and county are fed to the
        ' validators they belong to.
        Dim documentValidator As New DocumentsValidator
        Dim deathValidator As New BirthAndDeathValidator

        'get department and document attributes
        Dim command As New SqlClient.SqlCommand
        ' This command is never run here; it is only passed on to ProcessImages.
        command.Connection = conDest

        ' docId holds the new Documents record ID and stays 0 until the insert succeeds.
        Dim docId As Integer = 0

        'Start department metadata records
        Dim deptid As Integer = 0

        Try
            ' The department is looked up by the literal "Death". The ConversionKey below stores
            ' the same literal, so the two must stay in step.
            deptid = GetDepartmentID(conDest, "Death")
            documentValidator.setDepartmentID(deptid)


            Dim docNumber As String
            ' The document number is read, then cleaned (cleaning may add log entries), then
            ' normalised by FixDocumentNumbers. It is copied into conLog so that all later log
            ' entries carry it.
            docNumber = GetDataField(odbcDataReader, sDocNumberField)
            docNumber = cleanText(docNumber, logs, conLog)
            docNumber = FixDocumentNumbers(docNumber)
            conLog.DocNumber = docNumber
            documentValidator.setDocNumber(docNumber)


            'We should handle these better, we shouldn't expect that the originalStr will contain
            'the date and time, this breaks decoupling
            Dim recordDate As String
            Dim recordTime As String
            ' Date and time live in separate source fields. They are joined with one space so that
            ' DATE_TIME_FORMAT can parse them as a single value.
            recordDate = GetDataField(odbcDataReader, recordDateField)
            recordTime = GetDataField(odbcDataReader, recordTimeField)

            Dim recordedDateTime As DateTime
            recordedDateTime = ParseDateTime(recordDate & " " & recordTime, DATE_TIME_FORMAT, "RecordingDateTime", True, Nothing, logs, conLog)
            documentValidator.setRecordingDateTime(recordedDateTime, DATE_TIME_FORMAT, DEFAULT_DATE, True, logs, conLog)

            ' Referenced Document Metadata
            Dim documentDate As String = GetDataField(odbcDataReader, documentDateField)
            ' A document date starting with eight zeros is treated as absent, so neither validator
            ' receives a death date.
            If Not IsNothing(documentDate) And (Not documentDate.StartsWith("00000000")) Then
                Dim dateDeath As DateTime = ParseDateTime(documentDate, DATE_FORMAT, "DeathDate", True, Nothing, logs, conLog)
                documentValidator.setDocumentDate(dateDeath, True, logs, conLog)
                ' The same parsed date serves as both the document date and the death date on the
                ' BirthAndDeath record.
                deathValidator.setDeathDate(dateDeath, DATE_TIME_FORMAT, DEFAULT_DATE, True, logs, conLog)
            End If

            documentValidator.setInstrumentName(conDest, GetDataField(odbcDataReader, DocTypeCodeField), True, logs, conLog)
            documentValidator.setNotes(GetDataField(odbcDataReader, ""), logs, conLog)

            Dim docBook As String = GetDataField(odbcDataReader, docBookField)

            Dim docPageLetter As String
            Dim docVol, docPage As String
            docVol = GetDataField(odbcDataReader, docVolField)
            ' "00000" in volume or page means no value. Turning it into Nothing lets the
            ' IsNullOrEmpty test below treat it as missing.
            If docVol.Equals("00000") Then docVol = Nothing
            docPage = GetDataField(odbcDataReader, docPageField)
            If docPage.Equals("00000") Then docPage = Nothing


            ' Book, volume and page are set only when volume or page has a value; with both
            ' missing the book is skipped as well. A page letter is appended to the page, so page
            ' "00123" with letter "A" becomes "00123A".
            If Not String.IsNullOrEmpty(docVol) Or Not String.IsNullOrEmpty(docPage) Then
                documentValidator.setBook(docBook, logs, conLog)
                documentValidator.setVolume(docVol, logs, conLog)
                docPageLetter = GetDataField(odbcDataReader, docPageLetterField)
                If String.IsNullOrEmpty(docPageLetter) Then
                    documentValidator.setPage(docPage, logs, conLog)
                Else
                    documentValidator.setPage(docPage & docPageLetter, logs, conLog)
                End If
            End If

            ' The page count is parsed with 0 as the fallback.
            documentValidator.setPages(ParseInteger(GetDataField(odbcDataReader, pagesField), "NumPages", True, 0, logs, conLog), True, logs, conLog)

            'legal parties
            If Not IsNothing(docLegals) Then
                Dim strTemp As String
                ' Each docLegals lookup uses the Dictionary indexer, so a missing key throws
                ' KeyNotFoundException. That aborts the record into the outer Catch.
                strTemp = docLegals(deathBirthDate)

                ' The raw birth date text goes into the notes before any parsing, so it is kept
                ' even when it later fails to parse.
                If (strTemp.Equals("") = False) Then
                    documentValidator.setNotes(String.Concat("BIRTH DATE: ", strTemp), logs, conLog)

                    Dim dateOfBirth As String = strTemp
                    If Not IsNothing(dateOfBirth) And (Not dateOfBirth.StartsWith("00000000")) Then

                        ' formatDeathBirthDate signals a value it cannot parse by returning
                        ' DateTime.MinValue. That case adds an Invalid_Entry log carrying the raw
                        ' text instead of setting a birth date.
                        Dim dateBirth As DateTime = formatDeathBirthDate(dateOfBirth, logs, conLog)
                        If (dateBirth <> DateTime.MinValue) Then
                            deathValidator.setBirthDate(dateBirth, DATE_FORMAT, Nothing, True, logs, conLog)
                        Else
                            Dim l As New ConversionStorage.Domain.ConversionLog
                            ' docId is still 0 here because the document is inserted later. The
                            ' DocID is overwritten when the logs are flushed.
                            l.DocID = docId
                            l.DocNumber = docNumber
                            l.OriginalValue = String.Empty
                            l.NewValue = dateOfBirth
                            l.Exception = "Invalid Birth Date format"
                            l.InnerException = String.Empty
                            l.Comment = "Invalid Birth Date"
                            l.ConversionSection = ConversionSections.Death.ToString
                            l.Type = EventType.Invalid_Entry.ToString
                            logs.Add(l)
                        End If
                    End If
                End If

                strTemp = docLegals(deathId)

                If (strTemp.Equals("") = False) Then
                    ' The legal "id" value becomes the document's file number.
                    documentValidator.setFileNumber(strTemp, logs, conLog)
                End If

                strTemp = docLegals(deathCounty)
                If (strTemp.Equals("") = False) Then
                    ' The county is stored both as a structured field on the death record and as a
                    ' labelled note line.
                    deathValidator.setCounty(strTemp, True, logs, conLog)
                    documentValidator.setNotes(String.Concat("DEATH COUNTY: ", strTemp), logs, conLog)
                End If

                strTemp = docLegals(deathCity)
                If (strTemp.Equals("") = False) Then
                    documentValidator.setNotes(String.Concat("DEATH CITY: ", strTemp), logs, conLog)
                    deathValidator.setCity(strTemp, True, logs, conLog)
                End If

                strTemp = docLegals(deathState)
                If (strTemp.Equals("") = False) Then
                    documentValidator.setNotes(String.Concat("DEATH ST: ", strTemp), logs, conLog)
                End If

                strTemp = docLegals(deathAmendmentFiled)
                If (strTemp.Equals("") = False) Then
                    documentValidator.setNotes(String.Concat("AMENDMENT FILED: ", strTemp), logs, conLog)
                End If

                Dim vol As String = docLegals(deathAmendmentVol)
                Dim page As String = docLegals(deathAmendmentPage)

                ' One note line is written when either amendment part is present, and an empty
                ' part still leaves its slash. For example, vol "12" with page "" gives "AMENDMENT
                ' VOL/PAGE: 12/".
                If (vol.Equals("") = False) Or (page.Equals("") = False) Then
                    documentValidator.setNotes(String.Concat("AMENDMENT VOL/PAGE: ", vol, "/", page), logs, conLog)
                End If

            End If

            ' Return To
            If Not IsNothing(docAddresses) Then
                ' Address keys are read with Item, so a dictionary that lacks one of the six
                ' return fields throws and the record goes to the outer Catch.
                documentValidator.setReturnTo(docAddresses.Item(returnToField), True, logs, conLog)
                documentValidator.setReturnAdd1(docAddresses.Item(returnAdd1Field), True, logs, conLog)
                documentValidator.setReturnAdd2(docAddresses.Item(returnAdd2Field), True, logs, conLog)
                documentValidator.setReturnCity(docAddresses.Item(returnCityField), True, logs, conLog)
                documentValidator.setReturnState(docAddresses.Item(returnStateField), True, logs, conLog)
                documentValidator.setReturnZip(docAddresses.Item(returnZipField), True, logs, conLog)
            End If


            'Document Validated and Inserted
            Dim document As ConversionStorage.Domain.Document
            ' Validate may add log entries through conLog while it builds the Document that
            ' InsertDocRecord writes.
            document = documentValidator.Validate(logs, conLog)

            ' If the insert reports no rows, docId stays 0. The conversion key, instrument and
            ' event log are then skipped, but the logs and death record below are still stored
            ' with DocID 0.
            If InsertDocRecord(conDest, document) > 0 Then
                ' docId must be set here, before the conversion key, document instrument, event
                ' log, party and death record use it as the document ID.
                docId = GetNewRecordID(conDest, "Documents")

                ' The source image link is stored as the ConversionKey DocumentID. This pairs the
                ' new DocID with the source record under the "Death" department.
                Dim imageLink As String = GetDataField(odbcDataReader, docImageLinkField)
                Dim key As New ConversionStorage.Domain.ConversionKey
                key.DocID = docId
                key.DocumentID = imageLink
                key.Department = "Death"
                key.AttachmentID = String.Empty
                ConversionStorage.DataController.ConversionKeyProvider.StoreConversionKey(key)

                ' The instrument record can only be built after docId is known, because it is tied
                ' to the new document.
                Dim documentInstruments As ConversionStorage.Domain.DocumentInstrument = documentValidator.ValidateDocInstrument(docId)
                ConversionStorage.DataController.DocumentInstruments.StoreDocumentInstrument(documentInstruments)

                'create data log entries for document audit log
                'add to event log
                InsertEventLogs(conDest, docId, conLog.DocNumber, EventSource.Document, EventType.Insert)
            End If

            'Event Logging
            If logs.Any Then
                ' This first flush stores the entries gathered up to the insert, stamped with
                ' docId. Entries added later (name issues, image errors) are held until the flush
                ' at the end of the method.
                For Each log In logs
                    log.DocID = docId
                Next
                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If

            'create deaths record in DB with Deaths Departmenent Id
            deathValidator.setDocID(docId)
            ' The record type is set from the Death section name, so the shared BirthAndDeath
            ' table can tell death rows apart.
            deathValidator.setRecordType(ConversionSections.Death.ToString, True, logs, conLog)

            'pickup deceased name from docNames
            Dim deceasedName As String
            If Not IsNothing(docNames) Then
                ' The deceased name is read with the indexer, so a docNames dictionary without the
                ' deathDeceasedName key throws into the outer Catch.
                deceasedName = docNames(deathDeceasedName)

                'there should only be one name type for Deaths
                Dim partyValidator As New PartiesValidator
                ' The deceased is always stored as a single Grantor party.
                Dim typeOfParty As PartiesValidator.PartyType = PartyType.Grantor

                partyValidator.setPartyName(deceasedName, True, logs, conLog)
                ' The sort order is one more than the value GetPartySort returns for this document
                ' and party type.
                Dim partySort As Integer = GetPartySort(conDest, docId, typeOfParty)
                partyValidator.setSortOrder(partySort + 1)
                partyValidator.setPartyType(typeOfParty)
                partyValidator.setDocID(docId)

                Dim p As ConversionStorage.Domain.Party
                p = partyValidator.Validate()

                ' Validate may return Nothing, and then no party row is stored.
                If Not p Is Nothing Then
                    ConversionStorage.DataController.Parties.StoreParty(p)
                End If

                'pickup the names for deaths record
                Dim name As String = deceasedName
                Dim firstName As String = ""
                Dim middleName As String = ""

                ' The name is split on spaces: the first word is the last name, the second is the
                ' first name, and the rest is the middle name. "SMITH JOHN ROBERT" gives last
                ' "SMITH", first "JOHN", middle "ROBERT". A name with no space becomes only a last
                ' name, with first and middle empty.
                If (name.Contains(" ")) Then
                    firstName = name.Substring(name.IndexOf(" ") + 1)
                    name = name.Substring(0, name.IndexOf(" "))
                End If

                If (firstName.Contains(" ")) Then
                    middleName = firstName.Substring(firstName.IndexOf(" ") + 1)
                    firstName = firstName.Substring(0, firstName.IndexOf(" "))
                End If

                'log error if the deceased has more than 3 parts to the name
                If (middleName.Contains(" ")) Then
                    Dim l As New ConversionStorage.Domain.ConversionLog
                    l.DocID = docId
                    l.DocNumber = docNumber
                    l.OriginalValue = String.Empty
                    l.NewValue = deceasedName
                    l.Exception = "Deceased Name with more than 4 parts"
                    l.InnerException = String.Empty
                    l.Comment = "Deceased Name Issue"
                    l.ConversionSection = ConversionSections.Death.ToString
                    l.Type = EventType.Too_Many_Names.ToString
                    logs.Add(l)
                End If

                deathValidator.setLastName(name, True, logs, conLog)
                deathValidator.setFirstName(firstName, True, logs, conLog)
                deathValidator.setMiddleName(middleName, True, logs, conLog)

                'handle multiple records
                If docNames.Count > 1 Then
                    Dim errorMessage As String = docNames(errorMessageField)

                    Dim l As New ConversionStorage.Domain.ConversionLog
                    l.DocID = docId
                    l.DocNumber = docNumber
                    l.OriginalValue = String.Empty
                    l.NewValue = deceasedName
                    l.Exception = errorMessage
                    l.InnerException = String.Empty
                    l.Comment = "Deceased Name Issue"
                    l.ConversionSection = ConversionSections.Death.ToString
                    l.Type = EventType.Invalid_Entry.ToString
                    logs.Add(l)
                End If
            End If

            Dim birthAndDeath As ConversionStorage.Domain.BirthAndDeath
            ' The death record is stored even when the document insert failed, in which case its
            ' DocID is 0.
            birthAndDeath = deathValidator.Validate()
            ConversionStorage.DataController.BirthAndDeath.StoreBirthAndDeath(birthAndDeath)

            ' Image handling has its own Try, so an image failure is logged for this document
            ' without undoing the records already stored.
            Try
                'process images
                If convertingImages Then
                    Dim imageExists As String = GetDataField(odbcDataReader, imageExistsField)

                    ' Images are processed only when image conversion is on and the source flag
                    ' starts with "Y".
                    If imageExists.StartsWith("Y") Then
                        ProcessImages(odbcDataReader, conDest, command, logs)
                    End If
                End If
            Catch ex As Exception
                Dim l As New ConversionStorage.Domain.ConversionLog
                l.DocID = docId
                l.DocNumber = docNumber
                l.OriginalValue = String.Empty
                l.NewValue = String.Empty
                l.Exception = ex.Message
                l.InnerException = String.Empty
                l.Comment = "Exception processing document images"
                l.ConversionSection = ConversionSections.Death.ToString
                l.Type = EventType.Exception.ToString
                logs.Add(l)
            End Try
        Catch ex As Exception
            ' This path writes its log directly with DocID 0. Entries already collected in logs
            ' are still flushed below with the current docId value.
            WriteConversionLog(conLog.DocNumber, 0, String.Empty, String.Empty, ex.Message,
                               If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString),
                               "Exception occurred creating death record",
                               ConversionSections.Death.ToString, EventType.Exception.ToString)
        End Try

        'Event Logging
        If logs.Any Then
            ' This final flush catches every entry added after the mid-method flush, including
            ' those from the outer Catch. Each one gets the current docId, which is 0 if the
            ' insert never happened.
            For Each log In logs
                log.DocID = docId
            Next
            ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If


    End Sub

#End Region

#Region "Brands"

    ''' <summary>
    ''' Converts the Brands Document Records
    ''' </summary>
    Public Sub ConvertBrands(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlClient.SqlConnection)
        ' The ODBC command serves twice: once to fill a DataTable, used only for its row count,
        ' and once as the reader the loop walks.
        Dim commSrc As New Odbc.OdbcCommand
        Dim commDest As New SqlClient.SqlCommand
        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)
        commSrc.Connection = conSrc
        commDest.Connection = conDest
        Dim sql As String
        Dim odbcDataReader As Odbc.OdbcDataReader

        Dim convertImages As Boolean

        ' Form settings are read once per run and apply to every brand row.
        convertImages = frmMain.chkConvVitalImages.Checked

        Dim srcImage As String = frmMain.txtSrcImages.Text & String.Empty
        ' A trailing backslash is added unless the path is empty or already ends with one. "X"
        ' becomes "X\" before brandsSourceImageFolder is appended.
        If String.IsNullOrEmpty(srcImage) OrElse srcImage.EndsWith("\") Then
            'do nothing
        Else
            srcImage &= "\"
        End If

        imageSourcePath = srcImage & brandsSourceImageFolder

        ' The radio buttons are checked in order: Move, then CopySkip. Any other choice falls back
        ' to CopyOverwrite.
        If frmMain.radMove.Checked Then
            imageCopyMoveType = GlobalMethods.CopyOrMoveImage.Move
        ElseIf frmMain.radCopySkip.Checked Then
            imageCopyMoveType = GlobalMethods.CopyOrMoveImage.CopySkip
        Else
            imageCopyMoveType = GlobalMethods.CopyOrMoveImage.CopyOverwrite
        End If


        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"

        commDest.CommandText = sql
        ' destinationPath is the destination's resource_path option followed by "\Images\". It is
        ' set as module-level state for later image work.
        destinationPath = commDest.ExecuteScalar & "\Images\"


        Dim brandsMailback As Dictionary(Of String, Dictionary(Of String, String))
        ' Mailback addresses are loaded once and keyed by image link. Each row then finds its
        ' address through its own link.
        brandsMailback = loadAddressData(conSrc, brandsMailbackTable, "Brand Addresses")

        Dim daAdapter As New Odbc.OdbcDataAdapter
        Dim datCurrTrans As New DataTable

        sql = "SELECT * FROM [Brands_DOCS.TXT]"
        commSrc.CommandText = sql
        daAdapter.SelectCommand = commSrc
        daAdapter.Fill(datCurrTrans)

        ' The Status total comes from the filled DataTable, because a data reader cannot report
        ' its row count up front.
        Dim status As New Status(datCurrTrans.Rows.Count)

        ' Next Get Brands Document Data, then loop through it and insert into destination
        odbcDataReader = commSrc.ExecuteReader
        While odbcDataReader.Read

            ' Check if the cancel button was pressed. If so, stop the transfer
            ' This should prevent orphaned records from being created.
            If frmMain.CheckBoxCencel.Checked Then
                status.UpdateMessage("Cancelled", True)
                Exit While
            End If

            status.incrementCount()
            ' The progress text uses FixDocumentNumbers without cleanText, so it can differ
            ' slightly from the stored number.
            status.UpdateStatus("Converting Brand Doc# " & FixDocumentNumbers(GetDataField(odbcDataReader, sDocNumberField)), False)

            Dim docImageLink As String
            docImageLink = GetDataField(odbcDataReader, docImageLinkField)

            Dim docAddress As Dictionary(Of String, String)

            ' A row with no mailback entry throws KeyNotFoundException from Item. It is caught and
            ' turned into Nothing, so ProcessBrands skips the return-to fields.
            Try
                docAddress = brandsMailback.Item(docImageLink)
            Catch ex As Exception
                docAddress = Nothing
            End Try

            ' The one logs list is shared by every row. ProcessBrands clears it before returning,
            ' so entries never carry over to the next document.
            ProcessBrands(odbcDataReader, conSrc, conDest, convertImages, logs, docAddress)
        End While
        ' Only the reader and the commands are closed here; both connections stay open for the
        ' caller.
        odbcDataReader.Close()
        commSrc.Dispose()
        commDest.Dispose()
    End Sub

    ''' <summary>
    ''' Processes Brands document records
    ''' </summary>
    Public Sub ProcessBrands(ByVal odbcDataReader As Odbc.OdbcDataReader, ByVal conSrc As Odbc.OdbcConnection,
                            ByVal conDest As SqlClient.SqlConnection, ByVal convertingImages As Boolean,
                             ByVal logs As List(Of ConversionStorage.Domain.ConversionLog),
                             ByVal docAddresses As Dictionary(Of String, String))
        ' This follows the same stages as ProcessDeath but has no death record or parties. Brands
        ' add an "ANIMAL TYPE" custom field, and image handling sits outside the main Try.
        Dim conLog As New ConversionStorage.Domain.ConversionLog
        conLog.DocNumber = "Unknown"
        conLog.ConversionSection = ConversionSections.Brands.ToString

        Dim documentValidator As New DocumentsValidator

        'get department and document attributes
        Dim sqlCommand As New SqlClient.SqlCommand
        sqlCommand.Connection = conDest

        Dim docId As Integer = 0

        'Start department metadata records
        Dim deptid As Integer = 0

        Try
            ' brandsSourceImageFolder serves as the department name, the ConversionKey department
            ' and the image subfolder, so the three always match.
            deptid = GetDepartmentID(conDest, brandsSourceImageFolder)
            documentValidator.setDepartmentID(deptid)

            Dim docNumber As String
            docNumber = GetDataField(odbcDataReader, sDocNumberField)
            docNumber = cleanText(docNumber, logs, conLog)
            docNumber = FixDocumentNumbers(docNumber)
            conLog.DocNumber = docNumber
            documentValidator.setDocNumber(docNumber)

            'We should handle these better, we shouldn't expect that the originalStr will contain
            'the date and time, this breaks decoupling
            Dim recordDate As String
            Dim recordTime As String
            recordDate = GetDataField(odbcDataReader, recordDateField)
            recordTime = GetDataField(odbcDataReader, recordTimeField)

            Dim recordedDateTime As DateTime
            recordedDateTime = ParseDateTime(recordDate & " " & recordTime, DATE_TIME_FORMAT, "RecordingDateTime", True, Nothing, logs, conLog)
            documentValidator.setRecordingDateTime(recordedDateTime, DATE_TIME_FORMAT, DEFAULT_DATE, True, logs, conLog)

            ' Referenced Document Metadata
            Dim documentDate As String = GetDataField(odbcDataReader, documentDateField)
            ' As in ProcessDeath, a date starting with eight zeros counts as no document date.
            If Not IsNothing(documentDate) And (Not documentDate.StartsWith("00000000")) Then
                Dim dateDocument As DateTime = ParseDateTime(documentDate, DATE_FORMAT, "DocumentDate", True, Nothing, logs, conLog)
                documentValidator.setDocumentDate(dateDocument, True, logs, conLog)
            End If

            ' Brands read their notes from a dedicated notes field, unlike deaths, which build
            ' notes from legal values.
            Dim notes As String = GetDataField(odbcDataReader, docNotesField)
            documentValidator.setNotes(notes, logs, conLog)

            documentValidator.setPages(ParseInteger(GetDataField(odbcDataReader, pagesField), "NumPages", True, 0, logs, conLog), True, logs, conLog)

            Dim docType As String
            ' The document type code is kept in a variable because it is used twice: as the
            ' instrument name and as the animal type value.
            docType = GetDataField(odbcDataReader, DocTypeCodeField)
            documentValidator.setInstrumentName(conDest, docType, True, logs, conLog)

            ' Return To
            If Not IsNothing(docAddresses) Then
                documentValidator.setReturnTo(docAddresses.Item(returnToField), True, logs, conLog)
                documentValidator.setReturnAdd1(docAddresses.Item(returnAdd1Field), True, logs, conLog)
                documentValidator.setReturnAdd2(docAddresses.Item(returnAdd2Field), True, logs, conLog)
                documentValidator.setReturnCity(docAddresses.Item(returnCityField), True, logs, conLog)
                documentValidator.setReturnState(docAddresses.Item(returnStateField), True, logs, conLog)
                documentValidator.setReturnZip(docAddresses.Item(returnZipField), True, logs, conLog)
            End If


            'Document Validated and Inserted
            Dim document As ConversionStorage.Domain.Document
            document = documentValidator.Validate(logs, conLog)

            ' Everything keyed by docId is written only when the insert reports at least one row.
            If InsertDocRecord(conDest, document) > 0 Then
                docId = GetNewRecordID(conDest, "Documents")

                Dim imageLink As String = GetDataField(odbcDataReader, docImageLinkField)
                Dim key As New ConversionStorage.Domain.ConversionKey
                key.DocID = docId
                key.DocumentID = imageLink
                key.Department = brandsSourceImageFolder
                key.AttachmentID = String.Empty
                ConversionStorage.DataController.ConversionKeyProvider.StoreConversionKey(key)

                Dim documentInstruments As ConversionStorage.Domain.DocumentInstrument = documentValidator.ValidateDocInstrument(docId)
                ConversionStorage.DataController.DocumentInstruments.StoreDocumentInstrument(documentInstruments)

                'create data log entries for document audit log
                'add to event log
                InsertEventLogs(conDest, docId, conLog.DocNumber, EventSource.Document, EventType.Insert)

                'save animal type to custom field
                Dim groupID As Integer = GetCustomeFieldGroupID(conDest, "BRANDS")
                Dim fieldId As Integer = GetCustomFieldID(conDest, groupID, "ANIMAL TYPE")
                Dim cfv As New ConversionStorage.Domain.CustomFieldValue
                cfv.FieldID = fieldId
                cfv.DocID = docId
                cfv.FieldValue = docType
                ConversionStorage.DataController.CustomFieldValue.StoreCustomFieldValue(cfv)
            End If

            'Event Logging
            If logs.Any Then
                ' This flush stores the entries from the successful path. The flush after the
                ' Catch then picks up only the entries added by the Catch.
                For Each log In logs
                    log.DocID = docId
                Next
                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If
        Catch ex As Exception
            ' Unlike the death path, this Catch adds to the shared list. The entry is stamped with
            ' docId, which is 0 unless the failure came after the insert.
            Dim l As New ConversionStorage.Domain.ConversionLog
            l.DocID = docId
            l.DocNumber = conLog.DocNumber
            l.OriginalValue = String.Empty
            l.NewValue = String.Empty
            l.Exception = ex.Message
            l.InnerException = String.Empty
            l.Comment = "Exception occurred writing document record"
            l.ConversionSection = ConversionSections.Brands.ToString
            l.Type = EventType.Exception.ToString
            logs.Add(l)
        End Try

        'Event Logging
        If logs.Any Then
            For Each log In logs
                log.DocID = docId
            Next
            ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If

        ' Images are processed after the record logs are flushed and even when the record failed.
        ' A failed record passes docId 0 to any image log entries.
        Try
            'process images
            If convertingImages Then
                Dim imageExists As String = GetDataField(odbcDataReader, imageExistsField)

                If imageExists.StartsWith("Y") Then
                    ProcessImages(odbcDataReader, conDest, sqlCommand, logs)
                End If
            End If
        Catch ex As Exception
            Dim l As New ConversionStorage.Domain.ConversionLog
            l.DocID = docId
            l.DocNumber = conLog.DocNumber
            l.OriginalValue = String.Empty
            l.NewValue = String.Empty
            l.Exception = ex.Message
            l.InnerException = String.Empty
            l.Comment = "Exception occurred processing document images"
            l.ConversionSection = ConversionSections.Brands.ToString
            l.Type = EventType.Exception.ToString
            logs.Add(l)
        End Try
        ' The command is disposed only after ProcessImages has finished with it.
        sqlCommand.Dispose()

        'Event Logging
        If logs.Any Then
            ' This last flush holds only entries from image processing, since everything before it
            ' was already stored and cleared.
            For Each log In logs
                log.DocID = docId
            Next
            ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If
    End Sub

#End Region

#Region "Documents"

    ''' <summary>
    ''' Converts real-property documents. The OleDb connection is accepted but the rows come from
    ''' the ODBC text connection.
    ''' </summary>
    Public Sub ConvertDocuments(ByVal conSrc As OleDb.OleDbConnection, ByVal conText As Odbc.OdbcConnection,
                                ByVal conDest As SqlClient.SqlConnection)

        Dim displayMessage As String = String.Empty
        ' The add/update radio changes only the progress text here. ProcessDocumentRecords
        ' receives no flag for it.
        If (frmMain.radAddDocs.Checked) Then
            displayMessage = "Creating Doc# "
        Else
            displayMessage = "Updating Doc# "
        End If

        Dim CommSrc As New Odbc.OdbcCommand
        CommSrc.Connection = conText
        Dim daAdapter As New Odbc.OdbcDataAdapter
        Dim comm As New SqlClient.SqlCommand
        comm.Connection = conDest
        Dim datCurrTrans As New DataTable
        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)
        ' One empty address dictionary is created once and handed to every row.
        Dim docAddresses As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim sql As String
        Dim odbcDataReader As Odbc.OdbcDataReader

        ' Rows are read in DocNumber order, so documents are processed in that order.
        sql = "SELECT * FROM [Real Property_DOCS.TXT]" & " ORDER BY DocNumber"
        CommSrc.CommandText = sql
        daAdapter.SelectCommand = CommSrc
        daAdapter.Fill(datCurrTrans)

        ' As in ConvertBrands, the DataTable fill exists only to give Status its total row count.
        Dim status As New Status(datCurrTrans.Rows.Count)
        odbcDataReader = CommSrc.ExecuteReader

        While odbcDataReader.Read
            ' Check if the cancel button was pressed. If so, stop the transfer
            ' This should prevent orphaned records from being created.
            If frmMain.CheckBoxCencel.Checked Then
                status.UpdateMessage("Cancelled", True)
                Exit While
            End If

            status.incrementCount()
            status.UpdateStatus(displayMessage & FixDocumentNumbers(GetDataField(odbcDataReader, sDocNumberField)), False)

            'Insert document recorded information
            ProcessDocumentRecords(odbcDataReader, conDest, comm, logs, docAddresses)
        End While
        odbcDataReader.Close()
        CommSrc.Dispose()
        comm.Dispose()
    End Sub

#End Region

End Module
