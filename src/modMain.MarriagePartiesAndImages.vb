' Converts marriage license parties with their parents, and document images, from an ODBC source
' into the SQL Server destination. For one license, ProcessMarriagePartiesFromDBTable reads the
' bride rows and then the groom rows. Each row goes to ProcessMarriageParties, which validates and
' stores the party; when a party ID comes back, the same row goes to ProcessMarriagePartiesParents
' for the mother and father. ConvertImages sets the module-level source path, destination path and
' copy/move mode, then hands each flagged document row to ProcessImages, which walks the numbered
' page files and calls SetAndMoveImages to place and register each one. Every method collects
' ConversionLog entries in the list it is given, then stores and clears that list before
' returning.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Path
Imports Microsoft.VisualBasic.ControlChars
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController

Partial Module modMain
    ''' <summary>
    ''' Source column that holds the document's image link. It is the base of every page file name,
    ''' its first four characters name the source subfolder, and GetKeyId uses it to find the
    ''' destination document.
    ''' </summary>
    Private Const docImageLinkField As String = "DocImageLink"
    ''' <summary>
    ''' Source column whose value must start with "Y" for ConvertImages to process the row's images.
    ''' </summary>
    Private Const imageExistsField As String = "ImageExists"
    ''' <summary>
    ''' Subfolder under the chosen source image root; ConvertImages appends it to build
    ''' imageSourcePath.
    ''' </summary>
    Private Const realPropertySourceImageFolder As String = "Real Property"
    ''' <summary>
    ''' Set by ConvertImages from the form's radio buttons and read by SetAndMoveImages, so
    ''' ConvertImages must run before any image is placed.
    ''' </summary>
    Private imageCopyMoveType As CopyOrMoveImage
    ''' <summary>
    ''' Column on the incoming license row that gives the license number used to select bride and
    ''' groom rows.
    ''' </summary>
    Private Const marriageLicenseNumberField As String = "LicenseNumber"
    ''' <summary>
    ''' Cleared at the start of each ConvertImages run.
    ''' </summary>
    Private mWarning As Boolean

    ''' <summary>
    ''' Loads the bride rows, then the groom rows, for the license on the current source row. Each
    ''' party that was stored is followed by its parents.
    ''' </summary>
    Public Sub ProcessMarriagePartiesFromDBTable(ByVal dr As OdbcDataReader, ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection, ByVal iDocID As Integer, ByVal docNumToLog As String, ByVal logs As List(Of ConversionLog), ByVal licenseId As Integer?)
        ' Any exception stops the remaining rows, including the whole groom section if it comes
        ' during the bride section, and is recorded as a single Parties log entry.
        Try
            Dim cmd As OdbcCommand = New OdbcCommand()
            cmd.Connection = conSrc
            Dim dt As DataTable = New DataTable()
            Dim da As OdbcDataAdapter = New OdbcDataAdapter()
            Dim log = New ConversionLog() With { _
            .ConversionSection = ConversionSections.Marriage.ToString() _
            }
            Dim SQL As String
            Dim brideId As Integer
            Dim groomId As Integer
            Dim i As Integer
            Dim rowCount As Integer
            ' The license number is read from the caller's current row before the dr variable is
            ' reused below for the party rows. Because dr is passed ByVal, the caller's reader
            ' variable is not replaced.
            Dim LicenseNumber As String = cleanText(getDataFieldAsInteger(dr, marriageLicenseNumberField), logs, log)

            SQL = "SELECT * FROM  WHERE LicenseNumber = ?"
            cmd.CommandText = SQL
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@LicenseNumber", LicenseNumber)
            da.SelectCommand = cmd
            ' The query runs twice: Fill loads the rows only so rowCount can be known up front,
            ' and ExecuteReader then streams the same rows one at a time.
            da.Fill(dt)
            rowCount = dt.Rows.Count
            i = 0
            dr = cmd.ExecuteReader
            While dr.Read()
                i = i + 1
                ' i and rowCount give each row's position and the total. Parents are stored only
                ' when a positive party ID comes back; ProcessMarriageParties returns 0 after a
                ' caught exception.
                brideId = ProcessMarriageParties(dr, conDest, i, rowCount, logs, licenseId, MarriagePartiesValidator.Type.Bride)
                If brideId > 0 Then ProcessMarriagePartiesParents(dr, conDest, i, rowCount, logs, brideId)
            End While
            dr.Close()

            SQL = "SELECT * FROM  WHERE LicenseNumber = ?"
            cmd.CommandText = SQL
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@LicenseNumber", LicenseNumber)
            da.SelectCommand = cmd
            ' Fill appends to a table that already has rows, so without this Clear the groom count
            ' would also include the bride rows. For example, 2 brides and 1 groom would report 3.
            dt.Clear()
            da.Fill(dt)
            rowCount = dt.Rows.Count
            i = 0
            dr = cmd.ExecuteReader
            ' Groom rows follow the same pattern as bride rows, and each groom's parents are read
            ' from the same row.
            While dr.Read()
                i = i + 1
                groomId = ProcessMarriageParties(dr, conDest, i, rowCount, logs, licenseId, MarriagePartiesValidator.Type.Groom)
                If groomId > 0 Then ProcessMarriagePartiesParents(dr, conDest, i, rowCount, logs, groomId)
            End While

            dr.Close()
            cmd.Dispose()

        Catch ex As Exception
            Dim log = New ConversionLog() With {
                .DocID = iDocID,
                .DocNumber = docNumToLog,
                .OriginalValue = String.Empty,
                .NewValue = String.Empty,
                .Exception = ex.Message,
                .InnerException = String.Empty,
                .Comment = "Exception occurred writing marraige party record",
                .ConversionSection = ConversionSections.Parties.ToString(),
                .Type = EventType.Exception.ToString()
                }
            logs.Add(log)
        End Try
        ' logs is the caller's list, so clearing it here also empties it for the caller once the
        ' entries are stored.
        If logs.Any() Then
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Validates one source row as a party of the given type (bride or groom) for licenseId, then
    ''' stores it. It returns the destination ID, which the caller then uses as the parents' party
    ''' ID.
    ''' </summary>
    Public Function ProcessMarriageParties(ByVal dr As OdbcDataReader, ByVal conDest As SqlConnection, ByVal count As Integer, ByVal total As Integer, ByVal logs As List(Of ConversionLog), ByVal licenseId As Integer?, ByVal type As MarriagePartiesValidator.Type) As Integer
        Dim validator As New MarriagePartiesValidator
        ' docid and LicenseNumber are not filled from the row, so an error entry from this method
        ' carries 0 and an empty document number.
        Dim docid As Integer = 0
        Dim hasFelonyConviction As Boolean
        Dim divorcedLast30 As Boolean
        Dim isFirstMarriage As Boolean
        Dim relatedToApplicant As Boolean
        Dim eitherMarried As Boolean
        Dim delinquentSupport As Boolean
        Dim otherNotMarried As Boolean
        Dim voluntaryContribution As Boolean
        ' This one log template is passed to every setter that takes logs, so entries they add
        ' share the Marriage section.
        Dim log = New ConversionLog() With { _
        .ConversionSection = ConversionSections.Marriage.ToString() _
        }
        Dim LicenseNumber As String = String.Empty
        Try
            ' Each setter takes the raw field from the current reader row; the validator turns
            ' them into a party object when Validate is called.
            validator.setLicenseID(licenseId)
            validator.setType(type)
            validator.setFirstName(GetDataField(dr, marriagePartyFirstNameField), True, logs, log)
            validator.setMiddleName(GetDataField(dr, marriagePartyMiddleNameField), True, logs, log)
            validator.setLastName(GetDataField(dr, marriagePartyLastNameField), True, logs, log)
            validator.setSuffix(GetDataField(dr, marriagePartySuffixNameField), True, logs, log)
            validator.setAltFirstName(GetDataField(dr, marriagePartyAltFirstNameField), True, logs, log)
            validator.setAltMiddleName(GetDataField(dr, marriagePartyAltMiddleNameField), True, logs, log)
            validator.setAltLastName(GetDataField(dr, marriagePartyAltLastNameField), True, logs, log)
            validator.setSSN(GetDataField(dr, marriagePartySSNField), True, logs, log)
            validator.setBirthName(GetDataField(dr, marriagePartyBirthNameField), True, logs, log)
            validator.setMaidenName(GetDataField(dr, marriagePartyMaidenNameField), True, logs, log)

            validator.setPOB(GetDataField(dr, marriagePartyPOBField), True, logs, log)
            validator.setBirthplace(GetDataField(dr, marriagePartyBirthplaceField), True, logs, log)
            validator.setStreet(GetDataField(dr, marriagePartyStreetField), True, logs, log)
            validator.setCity(GetDataField(dr, marriagePartyCityField), True, logs, log)
            validator.setState(GetDataField(dr, marriagePartyStateField), conDest, True, logs, log)
            validator.setZip(GetDataField(dr, marriagePartyZipField), True, logs, log)
            validator.setResidenceCounty(GetDataField(dr, marriagePartyResidenceCountyField), True, logs, log)
            validator.setPrevMarriageLocation(GetDataField(dr, marriagePartyPrevMarriageLocationField), True, logs, log)
            validator.setApproximateEndDate(GetDataField(dr, marriagePartyApproximateEndDateField), True, logs, log)

            validator.setFelonyLocation(GetDataField(dr, marriagePartyFelonyLocationField), True, logs, log)
            validator.setCourtType(GetDataField(dr, marriagePartyCourtTypeField), True, logs, log)
            validator.setProofDescription(GetDataField(dr, marriagePartyProofDescriptionField), True, logs, log)

            validator.setBirthCounty(GetDataField(dr, marriagePartyBirthCountyField), True, logs, log)
            validator.setBirthCity(GetDataField(dr, marriagePartyBirthCityField), True, logs, log)
            validator.setTelephoneNumber(GetDataField(dr, marriagePartyTelephoneField), True, logs, log)
            validator.setEmailAddress(GetDataField(dr, marriagePartyEmailAddressField), True, logs, log)
            validator.setPreviousPartner(GetDataField(dr, marriagePartyPreviousPartnerField), True, logs, log)

            validator.setProofTypeID(GetDataField(dr, marriagePartyProofTypeIDField))
            validator.setRaceID(GetDataField(dr, marriagePartyRaceIDField))
            validator.setEndReasonID(GetDataField(dr, marriagePartyEndReasonIDField))
            validator.setMarriageCount(GetDataField(dr, marriagePartyMarriageCountField))
            validator.setCollege(GetDataField(dr, marriagePartyCollegeField))
            validator.setEducation(GetDataField(dr, marriagePartyEducationField))

            validator.setGender(GetDataField(dr, marriagePartyGenderField), True, logs, log)
            validator.setProofAge(GetDataField(dr, marriagePartyProofAgeField), True, logs, log)
            validator.setClassification(GetDataField(dr, marriagePartyClassificationField), True, logs, log)

            validator.setDOB(GetDataField(dr, marriagePartyDOBField))
            validator.setDateEnded(GetDataField(dr, marriagePartyDateEndedField))

            ' Each yes/no column is cleaned, then counted as true only for exactly "Y", "Yes", "T"
            ' or "True". For example, "Yes" gives True, while "N", an empty value or any other
            ' text gives False.
            Dim HasFelonyConvictionString As String = cleanText(GetDataField(dr, marriagePartyHasFelonyConvictionField), logs, log)
            hasFelonyConviction = HasFelonyConvictionString = "Y" Or HasFelonyConvictionString = "Yes" Or HasFelonyConvictionString = "T" Or HasFelonyConvictionString = "True"
            validator.setHasFelonyConviction(hasFelonyConviction)

            Dim isFirstMarriageString As String = cleanText(GetDataField(dr, marriagePartyIsFirstMarriageField), logs, log)
            isFirstMarriage = isFirstMarriageString = "Y" Or isFirstMarriageString = "Yes" Or isFirstMarriageString = "T" Or isFirstMarriageString = "True"
            validator.setIsFirstMarriage(isFirstMarriage, True, logs, log)

            Dim OtherNotMarriedString As String = cleanText(GetDataField(dr, marriagePartyOtherMarriedField), logs, log)
            otherNotMarried = OtherNotMarriedString = "Y" Or OtherNotMarriedString = "Yes" Or OtherNotMarriedString = "T" Or OtherNotMarriedString = "True"
            validator.setOtherNotMarried(otherNotMarried, True, logs, log)

            Dim VoluntaryContributionString As String = cleanText(GetDataField(dr, marriagePartyVoluntaryContributionField), logs, log)
            voluntaryContribution = VoluntaryContributionString = "Y" Or VoluntaryContributionString = "Yes" Or VoluntaryContributionString = "T" Or VoluntaryContributionString = "True"
            validator.setVoluntaryContribution(voluntaryContribution, True, logs, log)

            Dim EitherMarriedString As String = cleanText(GetDataField(dr, marriagePartyEitherMarriedField), logs, log)
            eitherMarried = EitherMarriedString = "Y" Or EitherMarriedString = "Yes" Or EitherMarriedString = "T" Or EitherMarriedString = "True"
            validator.setEitherMarried(eitherMarried, True, logs, log)

            Dim RelatedToApplicantString As String = cleanText(GetDataField(dr, marriagePartyRelatedToApplicantField), logs, log)
            relatedToApplicant = RelatedToApplicantString = "Y" Or RelatedToApplicantString = "Yes" Or RelatedToApplicantString = "T" Or RelatedToApplicantString = "True"
            validator.setRelatedToApplicant(relatedToApplicant, True, logs, log)

            Dim DelinquentSupportString As String = cleanText(GetDataField(dr, marriagePartyDelinquentSupportField), logs, log)
            delinquentSupport = DelinquentSupportString = "Y" Or DelinquentSupportString = "Yes" Or DelinquentSupportString = "T" Or DelinquentSupportString = "True"
            validator.setDelinquentSupport(delinquentSupport, True, logs, log)

            Dim DivorcedLast30String As String = cleanText(GetDataField(dr, marriagePartyDivorcedLast30Field), logs, log)
            divorcedLast30 = DivorcedLast30String = "Y" Or DivorcedLast30String = "Yes" Or DivorcedLast30String = "T" Or DivorcedLast30String = "True"
            validator.setDivorcedLast30(divorcedLast30, True, logs, log)

            Dim party = New ConversionStorage.Domain.MarriageParty()
            party = validator.Validate()
            ' The party is stored before its ID is read, because the ID comes from the destination
            ' table.
            ConversionStorage.DataController.MarriageParty.StoreMarriageParties(party)

            ' A thrown exception skips this line, so no ID is returned and the caller stores no
            ' parents.
            Dim partyID As Integer = GetNewRecordID(conDest, "MarriageParties")
            Return partyID

        Catch ex As Exception
            Dim errorLog = New ConversionLog() With { _
                .DocID = docid, _
                .DocNumber = LicenseNumber, _
                .OriginalValue = String.Empty, _
                .NewValue = String.Empty, _
                .Exception = ex.Message, _
                .InnerException = String.Empty, _
                .Comment = "Exception occurred writing party record", _
                .ConversionSection = ConversionSections.Parties.ToString(), _
                .Type = EventType.Exception.ToString() _
                }
            logs.Add(errorLog)
        End Try
        If logs.Any() Then
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If
        ' This is reached only when an exception was caught. The caller then stores no parents
        ' for the party.
        Return 0
    End Function
    ''' <summary>
    ''' Builds the mother and father from the parent columns on the same source row as the party,
    ''' tags both with partyID, and stores them together in one call.
    ''' </summary>
    Public Sub ProcessMarriagePartiesParents(ByVal dr As OdbcDataReader, ByVal conDest As SqlConnection, ByVal count As Integer, ByVal total As Integer, ByVal logs As List(Of ConversionLog), ByVal partyID As Integer)
        Dim docid As Integer = 0
        Dim log = New ConversionLog() With { _
        .ConversionSection = ConversionSections.Marriage.ToString() _
        }
        Dim LicenseNumber As String = String.Empty
        Dim parents As List(Of ConversionStorage.Domain.MarriagePartyParent) = New List(Of ConversionStorage.Domain.MarriagePartyParent)()
        Try
            ' The mother and father each get their own validator, so values set for one never
            ' carry over to the other.
            Dim vMother As New MarriagePartyParentsValidator
            vMother.setPartyID(partyID)
            vMother.setType(MarriagePartyParentsValidator.Type.Mother)
            vMother.setFullName(GetDataField(dr, marriagePartyMotherFullNameField), True, logs, log)
            vMother.setFirstName(GetDataField(dr, marriagePartyMotherFirstNameField), True, logs, log)
            vMother.setMiddleName(GetDataField(dr, marriagePartyMotherMiddleNameField), True, logs, log)
            vMother.setLastName(GetDataField(dr, marriagePartyMotherLastNameField), True, logs, log)
            vMother.setMaidenName(GetDataField(dr, marriagePartyMotherMaidenNameField), True, logs, log)
            ' Place of birth takes the destination connection and the log list, but not the flag
            ' the other text setters take.
            vMother.setPOB(GetDataField(dr, marriagePartyMotherPOBField), conDest, logs, log)
            vMother.setLocation(GetDataField(dr, marriagePartyMotherLocationField), True, logs, log)
            vMother.setAddress(GetDataField(dr, marriagePartyMotherAddressField), True, logs, log)
            vMother.setCity(GetDataField(dr, marriagePartyMotherCityField), True, logs, log)
            vMother.setState(GetDataField(dr, marriagePartyMotherStateField), conDest, True, logs, log)
            vMother.setZip(GetDataField(dr, marriagePartyMotherZipField), True, logs, log)

            Dim mother As New ConversionStorage.Domain.MarriagePartyParent()
            mother = vMother.Validate()
            parents.Add(mother)


            Dim vFather As New MarriagePartyParentsValidator
            vFather.setPartyID(partyID)
            vFather.setType(MarriagePartyParentsValidator.Type.Father)
            vFather.setFullName(GetDataField(dr, marriagePartyFatherFullNameField), True, logs, log)
            vFather.setFirstName(GetDataField(dr, marriagePartyFatherFirstNameField), True, logs, log)
            vFather.setMiddleName(GetDataField(dr, marriagePartyFatherMiddleNameField), True, logs, log)
            vFather.setLastName(GetDataField(dr, marriagePartyFatherLastNameField), True, logs, log)
            vFather.setMaidenName(GetDataField(dr, marriagePartyFatherMaidenNameField), True, logs, log)
            vFather.setPOB(GetDataField(dr, marriagePartyFatherPOBField), conDest, logs, log)
            vFather.setLocation(GetDataField(dr, marriagePartyFatherLocationField), True, logs, log)
            vFather.setAddress(GetDataField(dr, marriagePartyFatherAddressField), True, logs, log)
            vFather.setCity(GetDataField(dr, marriagePartyFatherCityField), True, logs, log)
            vFather.setState(GetDataField(dr, marriagePartyFatherStateField), conDest, True, logs, log)
            vFather.setZip(GetDataField(dr, marriagePartyFatherZipField), True, logs, log)

            Dim father As New ConversionStorage.Domain.MarriagePartyParent()
            father = vFather.Validate()
            parents.Add(father)

            ' Storage happens only after both validations succeed, so an exception while building
            ' either parent means neither parent is stored.
            ConversionStorage.DataController.MarriagePartyParent.StoreMarriagePartyParents(parents)

        Catch ex As Exception
            ' As in ProcessMarriageParties, docid and LicenseNumber keep their initial values, so
            ' this entry carries 0 and an empty document number.
            Dim errorLog = New ConversionLog() With { _
                .DocID = docid, _
                .DocNumber = LicenseNumber, _
                .OriginalValue = String.Empty, _
                .NewValue = String.Empty, _
                .Exception = ex.Message, _
                .InnerException = String.Empty, _
                .Comment = "Exception occurred writing party parent record", _
                .ConversionSection = ConversionSections.Parties.ToString(), _
                .Type = EventType.Exception.ToString() _
                }
            logs.Add(errorLog)
        End Try
        If logs.Any() Then
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Prepares the paths and the copy mode from the main form and the destination options, then
    ''' processes every source document row whose image flag starts with "Y".
    ''' </summary>
    Public Sub ConvertImages(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlClient.SqlConnection)
        Dim cmdSrc As OdbcCommand = New OdbcCommand
        Dim cmdDest As SqlCommand = New SqlCommand()
        Dim iCount As Integer
        Dim dtDocs As DataTable = New DataTable()
        Dim da As OdbcDataAdapter = New OdbcDataAdapter()
        Dim logs As New List(Of ConversionLog)
        Dim drSrc As Odbc.OdbcDataReader
        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest
        mWarning = False

        ' Concatenating with String.Empty turns a Nothing text into an empty string. A trailing
        ' backslash is added only to a non-empty root, so a root such as "X:\Src" becomes
        ' "X:\Src\Real Property".
        Dim sourceRoot As String = frmMain.txtSrcImages.Text & String.Empty
        If Not String.IsNullOrEmpty(sourceRoot) AndAlso Not sourceRoot.EndsWith("\") Then sourceRoot &= "\"
        imageSourcePath = sourceRoot & realPropertySourceImageFolder
        ' Move and copy-skip are chosen only by their own radio buttons; any other selection means
        ' copy with overwrite.
        If frmMain.radMove.Checked Then
            imageCopyMoveType = CopyOrMoveImage.Move
        ElseIf frmMain.radCopySkip.Checked Then
            imageCopyMoveType = CopyOrMoveImage.CopySkip
        Else
            imageCopyMoveType = CopyOrMoveImage.CopyOverwrite
        End If

        Dim strSQL As String = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdDest.CommandText = strSQL
        ' The destination root is the resource_path option followed by "\Images\".
        ' SetAndMoveImages builds target folders below it.
        destinationPath = cmdDest.ExecuteScalar & "\Images\"

        strSQL = "SELECT * FROM [Real Property_DOCS.TXT]"
        cmdSrc.CommandText = strSQL
        da.SelectCommand = cmdSrc
        ' The docs table is filled only to size the status counter; the reader below runs the
        ' query again to walk the rows.
        da.Fill(dtDocs)
        Dim status As Status = New Status(dtDocs.Rows.Count)

        iCount = 0
        drSrc = cmdSrc.ExecuteReader
        While drSrc.Read
            status.incrementCount()

            ' Rows whose flag does not start with "Y" still advance the status count, but no
            ' images are converted for them.
            Dim imageExistsFlag As String = GetDataField(drSrc, imageExistsField)

            ' ignore entry if image exists flag is not Y
            If imageExistsFlag.StartsWith("Y") Then
                status.UpdateStatus("Converting Imgs Doc " & FixDocumentNumbers(GetDataField(drSrc, sDocNumberField)), False)
                ' create pages for each doc. Each page is in its own record
                ProcessImages(drSrc, conDest, cmdDest, logs)
            End If
        End While

        drSrc.Close()
        cmdSrc.Dispose()
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Converts all page files for one source document row. It finds the destination document,
    ''' builds the department and date folder, and then passes page files to SetAndMoveImages until
    ''' the next page number has no file.
    ''' </summary>
    Public Sub ProcessImages(ByVal odbcDataReader As OdbcDataReader, ByVal conDest As SqlClient.SqlConnection, ByVal cmdDest As SqlClient.SqlCommand, ByVal logs As List(Of ConversionLog))
        Dim docID As Integer
        Dim strSQL As String = String.Empty
        Dim log = New ConversionLog()
        Dim validator As New ImagesValidator()
        Dim images As New List(Of ConversionStorage.Domain.Image)
        Dim ConvDocNum As String = ""
        Dim RecordDate As Date
        Dim ImageFilename As String
        Dim pageCount As Integer
        Dim NumberOfPages As String
        Try
            Dim DocImageFilename = GetDataField(odbcDataReader, docImageLinkField)
            ' docID and the department are looked up in the destination, so the document itself
            ' must already have been converted.
            docID = GetKeyId(conDest, DocImageFilename)

            strSQL = "SELECT DepartmentID FROM Documents WHERE DocID = " & docID
            cmdDest.CommandText = strSQL
            ' Val of the scalar plus "" gives 0 when there is no matching document or the
            ' department is empty.
            Dim departmentID As Int32 = Val(cmdDest.ExecuteScalar & "")

            Dim deptName As String = GetDeptName(conDest, departmentID)
            ConvDocNum = GetDocNumber(conDest, docID, departmentID)

            ' The log fields and the document ID are set only when a converted document number was
            ' found. Without one the pages would have no name of their own, and the document's
            ' images are not converted: the exception is logged below.
            If Not String.IsNullOrEmpty(ConvDocNum) Then
                log.DocID = docID
                log.DocNumber = ConvDocNum
                log.ConversionSection = ConversionSections.Images.ToString
                validator.setDocID(docID)
            Else
                Throw New Exception("No converted document for image link " & DocImageFilename)
            End If

            ' For example, a link "ABCD0001" gives source folder "ABCD" and first page file
            ' "ABCD0001_0001.TIF". A link shorter than four characters makes Substring throw, and
            ' the document is logged as an exception.
            Dim DocTypeFolder As String = DocImageFilename.Substring(0, 4)

            ' imageSourcePath has no trailing separator, so one is added before the folder.
            Dim docTypeSourcePath As String = imageSourcePath & "\" & DocTypeFolder & "\"
            pageCount = 0
            NumberOfPages = ""
            ' The page-count column is read only when a field name is configured. A non-numeric
            ' value gives 0 through Val.
            If Not String.IsNullOrEmpty(sImagePageField) Then
                NumberOfPages = GetDataField(odbcDataReader, sImagePageField)
                pageCount = Val(NumberOfPages & "")
            End If

            RecordDate = GetRecordDate(conDest, docID)
            ' The format puts a literal backslash between the parts, giving the department name,
            ' then the year, the abbreviated month name and the two-digit day as nested folders.
            Dim relativeFolder As String = deptName & "\" & Format(RecordDate, "yyyy\\MMM\\dd")

            validator.setRelativePath(relativeFolder)

            Dim intCounter As Integer = 1  ' Used to identify which page is being processed

            ' Source page numbers are padded to four digits, so page 12 is "_0012.TIF".
            ImageFilename = DocImageFilename & "_" & intCounter.ToString.PadLeft(4, "0") & ".TIF"

            ' If the first page is missing, log it
            If intCounter = 1 And Not File.Exists(docTypeSourcePath & ImageFilename) Then
                Dim Log_File_Missing = New ConversionLog With {
                    .DocNumber = ConvDocNum,
                    .DocID = docID,
                    .OriginalValue = ImageFilename,
                    .NewValue = "",
                    .Exception = "",
                    .InnerException = "",
                    .Comment = "Missing Image File",
                    .ConversionSection = ConversionSections.Images.ToString(),
                    .Type = EventType.File_Not_Found.ToString()
                    }

                logs.Add(Log_File_Missing)
            End If

            ' Pages are taken in order from 1 and the loop stops at the first missing number. For
            ' example, if _0001, _0002 and _0004 exist, only pages 1 and 2 are converted.
            While File.Exists(docTypeSourcePath & ImageFilename)

                validator.setDocID(docID)
                validator.setPageNumber(intCounter)
                ' Target names use the converted document number instead of the link. For example,
                ' page 2 of "R100" becomes "R100-0002.tif".
                validator.setFileName(ConvDocNum & "-" & intCounter.ToString.PadLeft(4, "0") & ".tif")
                validator.setRelativePath(relativeFolder)

                Dim image As ConversionStorage.Domain.Image
                image = validator.Validate()

                ' copy/move file from specified source dir to \Department\YYYY\MMM\dd
                If Not IsNothing(image) Then
                    ' The target folder is the destination root plus the department and date
                    ' folder.
                    SetAndMoveImages(image, docTypeSourcePath & ImageFilename, destinationPath & relativeFolder, conDest)
                End If
                intCounter += 1
                ImageFilename = DocImageFilename & "_" & intCounter.ToString.PadLeft(4, "0") & ".TIF"
            End While
            ' After the loop the counter is one past the last page found, so subtracting one gives
            ' the number of files found. For example, pages 1 to 3 leave it at 4, which becomes 3.
            intCounter -= 1
            ' A positive page count from the source row takes precedence over the number of files
            ' found; when both are zero, no page number is set here.
            If pageCount > 0 Then
                validator.setPageNumber(pageCount)
            ElseIf intCounter > 0 Then
                validator.setPageNumber(intCounter)
            End If

        Catch ex As Exception
            Dim errorLog = New ConversionLog With {
                .DocNumber = ConvDocNum,
                .DocID = docID,
                .OriginalValue = "",
                .NewValue = "",
                .Exception = ex.Message,
                .InnerException = "",
                .Comment = "Exception Processing Images",
                .ConversionSection = ConversionSections.Images.ToString(),
                .Type = EventType.Exception.ToString()
                }

            logs.Add(errorLog)
        End Try
        If logs.Any() Then
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If

    End Sub


    ''' <summary>
    ''' Places one page file under dest using the image's file name, according to imageCopyMoveType,
    ''' and then registers the image for its document and page.
    ''' </summary>
    Public Sub SetAndMoveImages(ByVal img As ConversionStorage.Domain.Image, ByVal sourceFile As String, ByVal dest As String, ByVal con As SqlClient.SqlConnection)
        Dim DocumentID As Integer = img.DocID
        Dim PageNumber As Integer = img.PageNumber

        Dim FileName As String = img.FileName

        ' The department and date folder is created on first use, so later pages of the same day
        ' go into it.
        If Not Directory.Exists(dest) Then Directory.CreateDirectory(dest)
        ' Nothing at all happens, not even registration, when the source file is gone.
        If File.Exists(sourceFile) Then
            If imageCopyMoveType = CopyOrMoveImage.Move Then
                ' Moving files
                Try
                    ' A failed move leaves the source in place and is reported with its reason.
                    File.Move(sourceFile, dest & "\" & FileName)
                Catch ex As Exception
                    frmMain.WriteLogEntry(FileName & " image file not moved: " & ex.Message)
                End Try
            ElseIf imageCopyMoveType = CopyOrMoveImage.CopySkip Then
                Try
                    ' Copying with overwrite set to False throws when the target already exists;
                    ' any failure here is reported as an existing file, and the existing target is
                    ' kept.
                    File.Copy(sourceFile, dest & "\" & FileName, False)
                Catch ex As Exception
                    frmMain.WriteLogEntry(FileName & " image file already exists")
                End Try
            Else
                'copying files
                If File.Exists(dest & "\" & FileName) Then
                    Try
                        File.Copy(sourceFile, dest & "\" & FileName, True)
                    Catch ex As Exception
                        frmMain.WriteLogEntry("Overwriting file " & FileName & " failed: " & ex.Message)
                    End Try
                Else
                    File.Copy(sourceFile, dest & "\" & FileName, True)
                End If
            End If
            ' Registration runs only when the target file is there, so a failed move or copy
            ' registers nothing. An image row is added once per document and page, so rerunning
            ' does not duplicate it, and the page count is refreshed after each new row.
            If File.Exists(dest & "\" & FileName) AndAlso Not ImageExists(con, DocumentID, PageNumber) Then
                Images.StoreImage(img)
                ' The document's page count is recomputed from the stored images after each new
                ' row, not incremented.
                UpdateDocPages(con, DocumentID, GetDocPages(con, DocumentID))
            End If

        End If
    End Sub

End Module
