' Converts vital records from an ODBC source into the SQL Server destination: ProcessBirth handles
' birth rows, and ConvertDeath drives the death conversion. ProcessBirth takes one source birth
' row and first builds and inserts a Documents record. It then records the conversion key,
' instrument and audit entry, writes the parties, and stores the birth record, which links back by
' document id. ConvertDeath reads UI options into module-level image settings, loads the address,
' name and legal lookups keyed by image link, and passes each death row with its lookups to
' ProcessDeath. Both share one ConversionLog list that is stamped with the document id, stored and
' cleared at several points.
Imports System.IO
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports RenlaNia.GlobalMethods

Partial Module modMain

#Region "Constants"

    'Document 

#End Region

#Region "Global Variables"

#End Region

#Region "Constant Variables"

#End Region

#Region "Convert Birth Records"

    ''' <summary>
    ''' Converts the birth record at the reader's current row. The three dictionaries hold this
    ''' document's address, name and legal values, already selected by the caller, and any of them
    ''' may be Nothing. The logs list is shared with the caller and is left empty on return.
    ''' </summary>
    Public Sub ProcessBirth(ByVal odbcDataReader As OdbcDataReader,
                            ByVal conSrc As OdbcConnection,
                            ByVal conDest As SqlConnection,
                            ByVal convertingImages As Boolean,
                            ByVal logs As List(Of ConversionLog),
                            ByVal docAddresses As Dictionary(Of String, String),
                            ByVal docNames As Dictionary(Of String, String),
                            ByVal docLegals As Dictionary(Of String, String))

        ' Two builders fill up side by side: validator collects the birth-and-death record, and
        ' docValidator collects the generic Documents row. Each produces its result through its
        ' own Validate call.
        Dim validator As New BirthAndDeathValidator
        Dim docValidator As New DocumentsValidator()
        Dim documentInstrument As DocumentInstrument
        Dim conversionKey As ConversionKey
        Dim partiesValidator As PartiesValidator
        Dim incomingPartyName As String
        Dim partyName As String

        Dim cmdDest As SqlCommand
        ' Until the document number is read, any log raised carries "Unknown" as its number.
        Dim currentDoc As New ConversionLog With {.DocNumber = "Unknown", .ConversionSection = ConversionSections.Birth.ToString}

        cmdDest = New SqlCommand
        cmdDest.Connection = conDest
        ' Starts at 0 and stays 0 when the document insert affects no rows. The birth record and
        ' every later log are then written with DocID 0.
        Dim docId As New Integer

        Try

            Dim depName As String = "Birth"
            Dim depId As Integer

            'set the department id
            depId = GlobalMethods.GetDepartmentID(conDest, depName)
            ' The department id is resolved from the fixed name "Birth" before any other field is
            ' set on the document.
            docValidator.setDepartmentID(depId)

            Dim documentNumber As String
            Dim strRecDate As String
            Dim strRecTime As String
            Dim imageLink As String

            'get the document number
            documentNumber = GlobalMethods.GetDataField(odbcDataReader, sDocNumberField)
            documentNumber = Cleaner.cleanText(documentNumber, logs, currentDoc)
            ' The number is cleaned (problems are logged against currentDoc) and then normalized
            ' before it becomes the log key and the document number.
            documentNumber = FixDocumentNumbers(documentNumber)
            currentDoc.DocNumber = documentNumber
            docValidator.setDocNumber(documentNumber)

            'put together the rec date and time
            Dim recDateTime As Date
            strRecDate = GlobalMethods.GetDataField(odbcDataReader, recordDateField)
            strRecTime = GlobalMethods.GetDataField(odbcDataReader, recordTimeField)
            ' Date and time come from separate fields, are joined with a space and parsed as one
            ' value with DATE_TIME_FORMAT.
            recDateTime = GlobalMethods.ParseDateTime(strRecDate & " " & strRecTime,
                                              DATE_TIME_FORMAT, "RecordingDateTime", True, Nothing, logs, currentDoc)
            docValidator.setRecordingDateTime(recDateTime, DATE_TIME_FORMAT, DEFAULT_DATE, True, logs, currentDoc)

            'insert the document date
            Dim strDocumentDate As String
            Dim documentDate As Date
            strDocumentDate = GlobalMethods.GetDataField(odbcDataReader, documentDateField)

            ' A document date that starts with eight zeros is the source's empty placeholder, so
            ' neither the document date nor the birth date is set.
            If Not IsNothing(strDocumentDate) And Not strDocumentDate.StartsWith("00000000") Then
                documentDate = GlobalMethods.ParseDateTime(strDocumentDate, DATE_FORMAT, "BirthDate", True, Nothing, logs, currentDoc)
                docValidator.setDocumentDate(documentDate, True, logs, currentDoc)
                ' The parsed document date also serves as the child's birth date.
                validator.setBirthDate(documentDate, DATE_TIME_FORMAT, DEFAULT_DATE, True, logs, currentDoc)
            End If

            'insert the notes
            docValidator.setNotes(GlobalMethods.GetDataField(odbcDataReader, docNotesField), logs, currentDoc)

            'set the book,volume and page
            Dim book As String = GlobalMethods.GetDataField(odbcDataReader, docBookField)
            Dim pageLetter As String
            Dim vol As String = GlobalMethods.GetDataField(odbcDataReader, docVolField)

            ' A volume of "00000" means no volume; page below follows the same rule.
            If vol.Equals("00000") Then
                vol = Nothing
            End If

            Dim page As String = GlobalMethods.GetDataField(odbcDataReader, docPageField)

            If page.Equals("00000") Then
                page = Nothing
            End If

            ' Book, volume and page are only set when the volume or the page survived the zero
            ' check, so a book value alone is dropped. For example, vol "00000" and page "00012"
            ' with letter "A" give no volume and page "00012A".
            If Not String.IsNullOrEmpty(vol) Or Not String.IsNullOrEmpty(page) Then
                docValidator.setBook(book, logs, currentDoc)
                docValidator.setVolume(vol, logs, currentDoc)

                pageLetter = GlobalMethods.GetDataField(odbcDataReader, docPageLetterField)

                If String.IsNullOrEmpty(pageLetter) Then
                    docValidator.setPage(page, logs, currentDoc)
                Else
                    docValidator.setPage(page & pageLetter, logs, currentDoc)
                End If
            End If

            'insert num pages
            docValidator.setPages(GlobalMethods.ParseInteger(GlobalMethods.GetDataField(odbcDataReader, pagesField), "NumPages", True, 0, logs, currentDoc), True, logs, currentDoc)

            'set the legal description values
            If Not IsNothing(docLegals) Then

                ' Dictionary.Item throws KeyNotFoundException when a key is absent. That exception
                ' lands in the outer Catch and abandons the whole birth record, so each legal key
                ' must be present even when its value is empty.
                Dim newName As String = docLegals.Item(birthNewName)

                If Not newName.Equals("") Then
                    ' Each legal value that has no document column of its own is also written as a
                    ' labelled note, so its origin stays readable.
                    docValidator.setNotes("BIRTH NEW NAME: " & newName, logs, currentDoc)
                End If

                'set the file number from the BirthId value
                Dim fileNumber As String = docLegals.Item(birthId)

                If Not fileNumber.Equals("") Then
                    ' The file number comes from the legal BirthId value, not from the document
                    ' number.
                    docValidator.setFileNumber(fileNumber, logs, currentDoc)
                End If

                'set the birth county
                Dim county As String = docLegals.Item(birthCounty)

                If Not county.Equals("") Then
                    ' The county goes both onto the birth record and into a note. The state, by
                    ' contrast, only becomes a note.
                    validator.setCounty(county, True, logs, currentDoc)
                    docValidator.setNotes("BIRTH COUNTY: " & county, logs, currentDoc)
                End If

                'set the birth city
                Dim city As String = docLegals.Item(birthCity)

                If Not city.Equals("") Then
                    docValidator.setNotes("BIRTH CITY: " & city, logs, currentDoc)
                    validator.setCity(city, True, logs, currentDoc)
                End If

                'set the birth state
                Dim state As String = docLegals.Item(birthState)

                If Not state.Equals("") Then
                    docValidator.setNotes("BIRTH ST: " & state, logs, currentDoc)
                End If

            End If

            'insert the document type
            Dim docType As String = GlobalMethods.GetDataField(odbcDataReader, DocTypeCodeField)
            ' The instrument name is resolved against the destination database from the raw type
            ' code.
            docValidator.setInstrumentName(conDest, docType, True, logs, currentDoc)

            'set the return-to values
            If Not IsNothing(docAddresses) Then

                ' Every return-to key must exist in docAddresses, for the same reason as the legal
                ' keys.
                docValidator.setReturnTo(docAddresses.Item(returnToField), True, logs, currentDoc)
                docValidator.setReturnAdd1(docAddresses.Item(returnAdd1Field), True, logs, currentDoc)
                docValidator.setReturnAdd2(docAddresses.Item(returnAdd2Field), True, logs, currentDoc)
                docValidator.setReturnCity(docAddresses.Item(returnCityField), True, logs, currentDoc)
                docValidator.setReturnState(docAddresses.Item(returnStateField), True, logs, currentDoc)
                docValidator.setReturnZip(docAddresses.Item(returnZipField), True, logs, currentDoc)

            End If

            ' Assembles the Documents row from everything set above, and may add validation logs.
            Dim document As Document = docValidator.Validate(logs, currentDoc)

            'store the document in the database
            Dim rowsAffected As Integer = InsertDocRecord(conDest, document)

            'test for success
            If (rowsAffected > 0) Then

                'Returns the document ID from the database.
                docId = GlobalMethods.GetNewRecordID(conDest, "Documents")
                ' The source image link is the key that ties this new DocID back to the source
                ' document and its images.
                imageLink = GlobalMethods.GetDataField(odbcDataReader, docImageLinkField)

                conversionKey = New ConversionKey With {.DocID = docId, .DocumentID = imageLink, .Department = depName, .AttachmentID = String.Empty}
                ' AttachmentID is empty because the key refers to the document itself.
                ConversionKeyProvider.StoreConversionKey(conversionKey)

                'validate and write the document instrument
                documentInstrument = docValidator.ValidateDocInstrument(docId)
                DocumentInstruments.StoreDocumentInstrument(documentInstrument)

                'insert audit record
                GlobalMethods.InsertEventLogs(conDest, docId, currentDoc.DocNumber, GlobalMethods.EventSource.Document, GlobalMethods.EventType.Insert)

            End If

            ' Logs gathered so far are stamped with the new docId, stored and cleared, so later
            ' flushes never store them twice.
            If logs.Any Then
                For Each logEntry As ConversionLog In logs
                    logEntry.DocID = docId
                Next
                ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If

            ' Set even when the insert failed, in which case docId is 0.
            validator.setDocID(docId)

            'set the record type
            validator.setRecordType("Birth", True, logs, currentDoc)

            'now do the parties
            If Not IsNothing(docNames) Then
                ' A nested Try keeps a party failure from stopping the birth record: the error is
                ' logged and processing continues below.
                Try
                    Dim child As String = docNames.Item(birthChildName)

                    'split child name into first, middle, last
                    incomingPartyName = child
                    Dim firstName As String = ""
                    Dim middleName As String = ""

                    ' The name is read as "Last First Middle...": text before the first space is
                    ' the last name and the rest moves on. For example, "SMITH JOHN PAUL" gives
                    ' last SMITH, first JOHN, middle PAUL.
                    If incomingPartyName.Contains(" ") Then
                        firstName = incomingPartyName.Substring(incomingPartyName.IndexOf(" ") + 1)
                        incomingPartyName = incomingPartyName.Substring(0, incomingPartyName.IndexOf(" "))
                    End If


                    If firstName.Contains(" ") Then
                        middleName = firstName.Substring(firstName.IndexOf(" ") + 1)
                        firstName = firstName.Substring(0, firstName.IndexOf(" "))
                    End If

                    ' A middle part that still holds a space means four or more tokens, such as
                    ' "SMITH JOHN PAUL JR". The whole remainder "PAUL JR" is still kept as the
                    ' middle name, and the issue is only logged.
                    If middleName.Contains(" ") Then

                        Dim tooManyNamesLog As ConversionLog = New ConversionLog With
                    {
                        .DocID = docId,
                        .DocNumber = documentNumber,
                        .OriginalValue = String.Empty,
                        .NewValue = child,
                        .Exception = "Child Name with more than 4 parts",
                        .InnerException = String.Empty,
                        .Comment = "Child Name Issue",
                        .ConversionSection = ConversionSections.Birth.ToString,
                        .Type = EventType.Too_Many_Names.ToString
                    }

                        logs.Add(tooManyNamesLog)

                    End If

                    'write the data to the database
                    validator.setFirstName(firstName, True, logs, currentDoc)
                    validator.setMiddleName(middleName, True, logs, currentDoc)
                    validator.setLastName(incomingPartyName, True, logs, currentDoc)

                    Dim party As Party
                    partiesValidator = New PartiesValidator()

                    Dim partyType As PartiesValidator.PartyType

                    'grantor
                    partyType = PartiesValidator.PartyType.Grantor


                    ' The child is stored as the Grantor party under the full, unsplit name.
                    partiesValidator.setPartyName(child, True, logs, currentDoc)
                    ' The sort order is one past the value GetPartySort returns for this document
                    ' and party type.
                    Dim sort As Integer = GetPartySort(conDest, docId, partyType)
                    partiesValidator.setSortOrder(sort + 1)
                    partiesValidator.setPartyType(partyType)
                    partiesValidator.setDocID(docId)

                    party = partiesValidator.Validate()

                    If Not party Is Nothing Then

                        'Store Party
                        Parties.StoreParty(party)

                    End If

                    ' The mother and the father are both stored as Grantee parties. The Nothing
                    ' check only catches a null stored value; a missing key still throws into the
                    ' Catch below.
                    partyName = docNames.Item(birthMotherName)

                    If Not partyName Is Nothing Then


                        validator.setMotherName(partyName, True, logs, currentDoc)


                        partiesValidator = New PartiesValidator()

                        'grantee
                        partyType = PartiesValidator.PartyType.Grantee

                        partiesValidator.setPartyName(partyName, True, logs, currentDoc)
                        ' The sort is fetched again for each party rather than reused from the
                        ' child's value.
                        sort = GetPartySort(conDest, docId, partyType)
                        partiesValidator.setSortOrder(sort + 1)
                        partiesValidator.setPartyType(partyType)
                        partiesValidator.setDocID(docId)

                        party = partiesValidator.Validate()

                        If Not party Is Nothing Then

                            'Store Party
                            Parties.StoreParty(party)

                        End If

                    End If

                    partyName = docNames.Item(birthFatherName)

                    If Not partyName Is Nothing Then

                        validator.setFatherName(partyName, True, logs, currentDoc)

                        partiesValidator = New PartiesValidator()

                        'grantee
                        partyType = PartiesValidator.PartyType.Grantee

                        partiesValidator.setPartyName(partyName, True, logs, currentDoc)
                        sort = GetPartySort(conDest, docId, partyType)
                        partiesValidator.setSortOrder(sort + 1)
                        partiesValidator.setPartyType(partyType)
                        partiesValidator.setDocID(docId)

                        party = partiesValidator.Validate()

                        If Not party Is Nothing Then

                            'Store Party
                            Parties.StoreParty(party)

                        End If

                    End If

                    'get the note about splitting the name
                    If docNames.Count > 3 Then

                        Dim nameNote As String = docNames.Item(errorMessageField)

                        Dim nameNoteLog As ConversionLog = New ConversionLog With
                        {
                            .DocID = docId,
                            .DocNumber = documentNumber,
                            .OriginalValue = String.Empty,
                            .NewValue = child,
                            .Exception = nameNote,
                            .InnerException = String.Empty,
                            .Comment = "Birth Name Issue",
                            .ConversionSection = ConversionSections.Birth.ToString,
                            .Type = EventType.Invalid_Entry.ToString
                        }
                        logs.Add(nameNoteLog)

                    End If

                Catch ex As Exception

                    ' Party failures are logged under the Parties section, not under Birth.
                    Dim partyErrorLog As ConversionLog = New ConversionLog With
                    {
                        .DocID = docId,
                        .DocNumber = currentDoc.DocNumber,
                        .OriginalValue = String.Empty,
                        .NewValue = String.Empty,
                        .Exception = ex.Message,
                        .InnerException = String.Empty,
                        .Comment = "Exception occurred writing party record",
                        .ConversionSection = ConversionSections.Parties.ToString,
                        .Type = EventType.Exception.ToString
                    }

                    logs.Add(partyErrorLog)

                End Try

                ' This flush stores the logs without re-stamping DocID; the entries built
                ' explicitly above already carry docId.
                If logs.Any Then
                    'store the logs in the database
                    ConversionLogProvider.StoreConversionLogs(logs)
                    logs.Clear()
                End If


            End If


            'now write the birth record
            Dim record As ConversionStorage.Domain.BirthAndDeath = validator.Validate()

            'store the record in the database
            ConversionStorage.DataController.BirthAndDeath.StoreBirthAndDeath(record)

            'process the images if required
            If convertingImages Then
                ' Images are only processed when image conversion is on and the row's image flag
                ' begins with "Y".
                Dim imageExists As String = GlobalMethods.GetDataField(odbcDataReader, imageExistsField)
                If imageExists.StartsWith("Y") Then
                    ProcessImages(odbcDataReader, conDest, cmdDest, logs)
                End If
            End If
        Catch ex As Exception
            ' Any earlier failure is written directly with DocID 0 instead of being added to the
            ' list. The logs already queued are still flushed below.
            GlobalMethods.WriteConversionLog(currentDoc.DocNumber, 0, String.Empty, String.Empty, ex.Message, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), "Exception occurred creating birth record", ConversionSections.Birth.ToString, EventType.Exception.ToString)
        End Try

        'insert logs created during validation and rule enforcements
        If logs.Any Then

            ' A final flush stamps docId on the logs from the record and image steps, stores them
            ' and clears the shared list.
            For Each logEntry As ConversionLog In logs
                logEntry.DocID = docId
            Next

            'store the logs in the database
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If

    End Sub

#End Region

#Region "Convert Death"

    ''' <summary>
    ''' Converts every row of the death index. Per-document lookups are gathered before the loop,
    ''' and each row is passed to ProcessDeath.
    ''' </summary>
    Public Sub ConvertDeath(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)

        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New SqlCommand

        Dim tblDocs As New DataTable
        Dim dadDocs As New OdbcDataAdapter
        Dim convertImages As Boolean

        Dim logs As New List(Of ConversionLog)

        Dim docAddresses As Dictionary(Of String, Dictionary(Of String, String))
        Dim docNames As Dictionary(Of String, Dictionary(Of String, String))
        Dim docLegals As Dictionary(Of String, Dictionary(Of String, String))

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        ' Image options are read from the main form once, before any row is processed.
        convertImages = frmMain.chkConvVitalImages.Checked

        Dim sourcePath As String

        'set the source path for downloaded scanned physical tif
        sourcePath = frmMain.txtSrcImages.Text & String.Empty

        'make sure there is a slash on the end
        If Not (String.IsNullOrEmpty(sourcePath) OrElse sourcePath.EndsWith("\")) Then
            ' A trailing backslash is ensured so the folder name appends correctly. For example,
            ' "D:\Scans" becomes "D:\Scans\", while an empty path stays empty.
            sourcePath = sourcePath + "\"
        End If

        ' imageSourcePath, imageCopyMoveType and destinationPath are module-level and are read by
        ' the image processing for every row.
        imageSourcePath = sourcePath & deathSourceImageFolder

        'set the kind of copy/overwrite to perform
        If frmMain.radMove.Checked Then
            ' Move wins. Otherwise copy-skip is used when selected, and copy-overwrite is the
            ' remaining default.
            imageCopyMoveType = GlobalMethods.CopyOrMoveImage.Move
        Else
            If frmMain.radCopySkip.Checked Then
                imageCopyMoveType = GlobalMethods.CopyOrMoveImage.CopySkip
            Else
                imageCopyMoveType = GlobalMethods.CopyOrMoveImage.CopyOverwrite
            End If
        End If

        Dim sql As String

        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdDest.CommandText = sql
        ' The destination image folder is the resource_path option from the destination Options
        ' table with "\Images\" appended.
        destinationPath = cmdDest.ExecuteScalar & "\Images\"

        'Address Data
        docAddresses = loadAddressData(conSrc, deathMailBackTable, "Death Addresses")

        'Names Data
        docNames = loadDeathNamesData(conSrc, logs, deathPartiesTable, "Death Party Names")

        'Legal Data
        docLegals = loadDeathLegalData(conSrc, logs, deathLegalTable, "Death Legal Data")

        sql = "SELECT * FROM [Deaths Index_DOCS.TXT]"
        cmdSrc.CommandText = sql
        dadDocs.SelectCommand = cmdSrc
        ' The table is filled only to size the status bar. The same command is then run again as a
        ' reader for the actual conversion.
        dadDocs.Fill(tblDocs)
        Dim stsBar As New Status(tblDocs.Rows.Count)

        Dim odrDeaths As OdbcDataReader = cmdSrc.ExecuteReader()

        Do While odrDeaths.Read()

            ' Cancellation is checked before each row, so the current document always finishes
            ' before the loop stops.
            If frmMain.CheckBoxCencel.Checked Then
                stsBar.UpdateMessage("Cancelled", True)
                Exit Do
            End If

            stsBar.incrementCount()

            ' The status shows the normalized document number, the same form ProcessBirth logs
            ' under.
            stsBar.UpdateStatus("Converting Death Doc# " & GlobalMethods.FixDocumentNumbers(GlobalMethods.GetDataField(odrDeaths, sDocNumberField)), False)

            Dim imageLink As String = GetDataField(odrDeaths, docImageLinkField)

            Dim addressData As Dictionary(Of String, String)

            Try
                ' A document with no entry in a lookup gets Nothing instead of throwing, and this
                ' file's converter handles a Nothing dictionary by skipping that section.
                addressData = docAddresses.Item(imageLink)
            Catch Ex As Exception
                addressData = Nothing
            End Try

            Dim namesData As Dictionary(Of String, String)

            Try
                namesData = docNames.Item(imageLink)
            Catch Ex As Exception
                namesData = Nothing
            End Try

            Dim legalData As Dictionary(Of String, String)

            Try
                legalData = docLegals.Item(imageLink)
            Catch Ex As Exception
                legalData = Nothing
            End Try

            ' The shared logs list is handed to every row; the converter is expected to flush and
            ' clear it.
            ProcessDeath(odrDeaths, conSrc, conDest, convertImages, logs, addressData, namesData, legalData)

        Loop

        ' Only the reader and the commands are released here, while both connections stay open for
        ' the caller.
        odrDeaths.Close()


        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

#End Region

End Module
