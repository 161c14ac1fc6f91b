' Moves county record data from an ODBC source, whose tables are bracketed .TXT file names, into a
' destination store reached through ConversionStorage. The constants map source files and source
' column names to what each converter reads. Each Convert routine takes an open ODBC source
' connection and a SQL Server connection, runs a query on the source and hands each row to a
' matching Process routine. The Process routine reads columns through GlobalMethods.GetDataField,
' fills a validator and passes the validated domain object to an Insert routine. Insert routines
' store through DataController and turn any exception into a conversion log entry, so one failing
' row does not stop the loop.
Option Strict Off
Option Explicit On

Imports ConversionStorage
Imports System.Data
Imports System.Data.SqlClient
Partial Module modMain

    ''' <summary>
    ''' Only one source kind is active at a time. USE_SOURCE_DATABASE is defined as the negation of
    ''' this flag, so flipping this one constant switches both.
    ''' </summary>
    Public Const USE_SOURCE_TEXT_FILE As Boolean = True
    Public Const USE_SOURCE_DATABASE As Boolean = Not USE_SOURCE_TEXT_FILE
    ''' <summary>
    ''' Public mutable flag that starts False. It is the only public field here that is not Const,
    ''' so any code that sets it changes it for every later reader in the program.
    ''' </summary>
    Public bSplitFailed As Boolean = False
    ''' <summary>
    ''' .NET custom format: yyyy is the four-digit year, MM the two-digit month and dd the two-digit
    ''' day, with no separators, so text in this layout is always eight digits. DEFAULT_DATE is
    ''' written in this same layout.
    ''' </summary>
    Public Const DATE_FORMAT As String = "yyyyMMdd"
    ''' <summary>
    ''' The DATE_FORMAT date, then one space, then a 24-hour time: HH runs 00 to 23 and mm is
    ''' minutes, giving thirteen characters in all (8 + 1 + 4).
    ''' </summary>
    Public Const DATE_TIME_FORMAT As String = "yyyyMMdd HHmm"
    ''' <summary>
    ''' Fallback in the DATE_FORMAT layout. defaultRecordDate below holds the same day in
    ''' month/day/year form with slashes.
    ''' </summary>
    Public Const DEFAULT_DATE As String = "18000101"
    ''' <summary>
    ''' Slash-separated month/day/year layout. Exact parsing with this pattern expects the two
    ''' slashes, so it cannot read text in the eight-digit layouts above.
    ''' </summary>
    Public Const STANDARD_DATE_FORMAT As String = "MM/dd/yyyy"
    ''' <summary>
    ''' Same month, day, year order as STANDARD_DATE_FORMAT but with the separators removed, giving
    ''' eight digits. The two patterns are not interchangeable when parsing exact text.
    ''' </summary>
    Public Const STANDARD_DEATH_DATE_FORMAT As String = "MMddyyyy"

    ' instruments
    Private Const subdivisionsTable As String = ""
    Private Const customersTable As String = ""
    ''' <summary>
    ''' Table names are bracketed because the file names contain spaces and dots, which a SQL
    ''' identifier cannot hold unquoted. Each record family shares a name prefix and uses one file
    ''' per suffix.
    ''' </summary>
    Private Const realPropertyDocumentTable As String = "[Real Property_DOCS.TXT]"
    Private Const realPropertyMailBackTable As String = "[Real Property_MBKS.TXT]"
    Private Const realPropertyPartiesTable As String = "[Real Property_NAMS.TXT]"
    Private Const realPropertyLegalTable As String = "[Real Property_PRPG.TXT]"
    Private Const marriageLicensesDocumentTable As String = "[Marriages_DOCS.TXT]"
    Private Const marriageLicensesPartyTable As String = "[Marriages_NAMS.TXT]"
    Private Const marriageLicensesMailbackTable As String = "[Marriages_MBKS.TXT]"
    Private Const marriageBrideTable As String = ""
    Private Const marriageGroomTable As String = ""
    Private Const birthDocumentTable As String = "[Births Index_DOCS.TXT]"
    Private Const birthMailBackTable As String = "[Births Index_MBKS.TXT]"
    Private Const birthPartiesTable As String = "[Births Index_NAMS.TXT]"
    Private Const birthLegalTable As String = "[Births Index_PRPG.TXT]"
    Private Const deathDocumentTable As String = "[Deaths Index_DOCS.TXT]"
    Private Const deathMailBackTable As String = "[Deaths Index_MBKS.TXT]"
    Private Const deathPartiesTable As String = "[Deaths Index_NAMS.TXT]"
    Private Const deathLegalTable As String = "[Deaths Index_PRPG.TXT]"
    Private Const brandsDocumentTable As String = "[Brands_DOCS.TXT]"
    Private Const brandsMailbackTable As String = "[Brands_MBKS.TXT]"
    Private Const brandsPartiesTable As String = "[Brands_NAMS.TXT]"
    Private Const brandsLegalTable As String = "[Brands_PRPG.TXT]"
    Private Const electionsDocumentTable As String = "[Elections_DOCS.TXT]"
    ''' <summary>
    ''' Names the same file as realPropertyDocumentTable, so real property image data is read from
    ''' the document file rather than from a file of its own.
    ''' </summary>
    Private Const realPropertyImagesTable As String = "[Real Property_DOCS.TXT]"

    Private Const militaryDischargeTable As String = ""
    Private Const titlesTable As String = ""
    Private Const bookVaultTable As String = ""

    ''' <summary>
    ''' Holds the same column name as DocTypeCodeField. ProcessInstruments reads the code through
    ''' this constant, so its value has to match the column that ConvertInstruments selects with
    ''' SELECT DISTINCT DocType.
    ''' </summary>
    Private Const instrumentCodeField As String = "DocType"
    Private Const instrumentNameField As String = ""

    'Subdivision Table
    Private Const subdivNameField As String = ""
    Private Const subdivCodeField As String = ""
    Private Const subdivDescField As String = ""

    'Instrument (Document) Table
    'for those that default
    Private Const defaultRecordDate As String = "1/1/1800"

    ''' <summary>
    ''' Same column name as birthKeyField, so the document number and the birth key are read from
    ''' one source column.
    ''' </summary>
    Private Const sDocNumberField As String = "DocNumber"
    Private Const DocTypeCodeField As String = "DocType"
    Private Const DocTypeNameField As String = ""
    Private Const docCustomerIdField As String = ""
    Private Const documentDateField As String = "InstrumentDate"
    Private Const createDateTimeField As String = ""
    Private Const modifiedDateTimeField As String = ""
    Private Const recordDateField As String = "RecordDate"
    Private Const recordTimeField As String = "RecordTime"
    Private Const recordTimeAorP As String = ""
    Private Const receiveFromField As String = ""
    Private Const returnToField As String = "ReturnName"
    Private Const returnAdd1Field As String = "Address1"
    Private Const returnAdd2Field As String = "Address2"
    Private Const returnAdd3Field As String = ""
    Private Const returnCityField As String = "City"
    Private Const returnStateField As String = "State"
    Private Const returnZipField As String = "Zip"
    Private Const returnDateField As String = ""
    Private Const uccDescField As String = ""
    Private Const fileNumberField As String = ""
    Private Const docTitleNumberField As String = ""
    Private Const releasedByField As String = ""
    Private Const expirationDateField As String = ""
    Private Const mortgageAmountField As String = ""
    Private Const validatedDateField As String = ""
    Private Const createByField As String = ""
    Private Const considerationField As String = "Consideration"
    Private Const docNotesField As String = "Remark"
    Private Const docNote1Field As String = ""
    Private Const docNote2Field As String = ""
    Private Const docNote3Field As String = ""
    Private Const pagesField As String = "NumPages"
    Private Const voidField As String = ""
    Private Const feeField As String = ""
    Private Const eRecordedField As String = ""
    Private Const docInstNameField As String = ""
    Private Const docInstCodeField As String = ""
    Private Const docBookField As String = "Book"
    Private Const docPageField As String = "Page"
    Private Const docVolField As String = "Volume"
    Private Const townField As String = "Town"
    Private Const docPageLetterField As String = "PageLetter"
    Private Const feeField1 As String = "Fee1"
    Private Const feeField2 As String = "Fee2"
    Private Const feeField3 As String = "Fee3"
    Private Const feeField4 As String = "Fee4"
    Private Const feeField5 As String = "Fee5"
    Private Const dateField1 As String = "Date1"
    Private Const dateField2 As String = "Date2"
    Private Const dateField3 As String = "Date3"
    Private Const dateField4 As String = "Date4"
    Private Const dateField5 As String = "Date5"
    Private Const secureField As String = "Secure"

    'Party Fields
    Private Const sPartyTypeField As String = "PartyType"
    Private Const sPartyNameField As String = "PartyName"
    Private Const errorMessageField As String = "Error"

    ' death certificate identification
    Private Const deathDeceasedName As String = "Deceased"

    ' birth certificate party names
    Private Const birthChildName As String = "Child"
    Private Const birthFatherName As String = "Father"
    Private Const birthMotherName As String = "Mother"

    ' Marriage party name types
    Private Const groomNameType As String = "Groom"
    Private Const brideNameType As String = "Bride"
    Private Const otherNameType As String = "Other"

    Private Const sGrantorNameField As String = ""
    Private Const sGrantorAddress1Field As String = ""
    Private Const sGrantorAddress2Field As String = ""
    Private Const sGrantorAddress3Field As String = ""
    Private Const sGrantorCityField As String = ""
    Private Const sGrantorStateField As String = ""
    Private Const sGrantorZipField As String = ""
    Private Const sGranteeNameField As String = ""
    Private Const sGranteeAddress1Field As String = ""
    Private Const sGranteeAddress2Field As String = ""
    Private Const sGranteeAddress3Field As String = ""
    Private Const sGranteeCityField As String = ""
    Private Const sGranteeStateField As String = ""
    Private Const sGranteeZipField As String = ""

    ' Birth Table fields
    Private Const birthId As String = "BirthId"
    Private Const birthCounty As String = "BirthCounty"
    Private Const birthState As String = "BirthState"
    Private Const birthCity As String = "BirthCity"
    Private Const birthNewName As String = "BirthNewName"

    ' Death Table fields
    Private Const deathId As String = "DeathId"
    Private Const deathCounty As String = "DeathCounty"
    Private Const deathState As String = "DeathState"
    Private Const deathBirthDate As String = "DeathBirthDate"
    Private Const deathCity As String = "DeathCity"
    Private Const deathAmendmentFiled As String = "DeathAmendFiled"
    Private Const deathAmendmentVol As String = "DeathAmendVol"
    Private Const deathAmendmentPage As String = "DeathAmendPage"

    'Legals table fields
    Private Const legalDocNumField As String = ""
    Private Const legalCityField As String = ""
    Private Const legalSubdivisionField As String = ""
    Private Const legalBlockField As String = ""
    Private Const legalLotField As String = ""
    Private Const legalTwpField As String = ""
    Private Const legalRgeField As String = ""
    Private Const legalSecField As String = ""
    Private Const legalNotesField As String = "PropertyDescription"
    Private Const legal1Field As String = ""
    Private Const legal2Field As String = ""
    Private Const legal3Field As String = ""
    Private Const legalPageField As String = ""
    Private Const legalAbstractNumberField As String = ""
    Private Const legalSurveyNameField As String = ""
    Private Const legalSortOrderField As String = ""
    Private Const relatedDocField As String = ""
    Private Const relatedBook1Field As String = ""
    Private Const relatedBook2Field As String = ""
    Private Const relatedBook3Field As String = ""
    Private Const relatedPage1Field As String = ""
    Private Const relatedPage2Field As String = ""
    Private Const relatedPage3Field As String = ""
    Private Const relatedVolField As String = ""

    'Document Image fields
    Private Const sImageDocumentNumField As String = ""
    Private Const sImageBookField As String = ""
    ''' <summary>
    ''' Same column as pagesField, so the image page value and the document page count come from the
    ''' same source column.
    ''' </summary>
    Private Const sImagePageField As String = "NumPages"
    Private Const sImagelocation1Field As String = ""
    Private Const sImageFileField As String = ""
    Private Const sImagePageNumberField As String = ""
    ' image folder names
    Private Const birthSourceImageFolder As String = "Births Index"
    Private Const brandsSourceImageFolder As String = "Brands"
    Private Const deathSourceImageFolder As String = "Deaths Index"
    Private Const marriagesSourceImageFolder As String = "Marriages"
    ''' <summary>
    ''' Unlike the constants, these two paths are module-level variables that start empty. Whatever
    ''' routine assigns them changes the value for every later call in this module.
    ''' </summary>
    Private imageSourcePath As String = ""
    Private destinationPath As String = ""

    'marriage licenses
    'marriage licenses table fields
    Private Const marriageDocBookField As String = ""
    Private Const marriageDocPageField As String = ""
    Private Const marriageDocVolField As String = ""
    Private Const marriageAppDateField As String = ""
    Private Const marriageDateField As String = "MarriageDate"
    Private Const marriageStatusField As String = ""
    Private Const marriageCeremonyCityField As String = ""
    Private Const marriageCeremonyCountyField As String = ""
    Private Const marriageCeremonyStateField As String = ""
    Private Const marriageReturnedDateField As String = ""
    Private Const marriageRetunedByField As String = ""
    Private Const marriageRetunedByTitleField As String = ""
    Private Const marriageResidenceStreetField As String = ""
    Private Const marriageResidenceCityField As String = ""
    Private Const marriageResidenceStateField As String = ""
    Private Const marriageResidenceZipField As String = ""
    Private Const marriageIssuedDateField As String = ""
    Private Const marriageIssuedByField As String = ""
    Private Const marriageIssuedByCountyField As String = ""
    Private Const marriageIssuedByTitleField As String = ""
    Private Const marriageLocationField As String = ""
    Private Const marriageRecordedDateField As String = ""
    Private Const marriageRecordedTimeField As String = ""
    Private Const marriageRecordedByField As String = ""
    Private Const marriageRecordedByTitleField As String = ""
    Private Const marriageMailtoStreetField As String = ""
    Private Const marriageMailToCityField As String = ""
    Private Const marriageMailToStateField As String = ""
    Private Const marriageMailToZipField As String = ""

    'marriages table fields
    Private Const marriagePerformedByField As String = ""
    Private Const marriageTypeField As String = ""
    Private Const marriageFiveDayWaiverField As String = ""
    Private Const marriageHadCouncelingField As String = ""
    Private Const marriageAreApplicantsRelatedField As String = ""
    Private Const marriageHowRelatedField As String = ""
    Private Const marriagePartyFirstNameField As String = ""
    Private Const marriagePartyMiddleNameField As String = ""
    Private Const marriagePartyLastNameField As String = ""
    Private Const marriagePartySuffixNameField As String = ""
    Private Const marriagePartyAltFirstNameField As String = ""
    Private Const marriagePartyAltMiddleNameField As String = ""
    Private Const marriagePartyAltLastNameField As String = ""
    Private Const marriagePartySSNField As String = ""
    Private Const marriagePartyProofTypeIDField As String = ""
    Private Const marriagePartyProofDescriptionField As String = ""
    Private Const marriagePartyRaceIDField As String = ""
    Private Const marriagePartyDOBField As String = ""
    Private Const marriagePartyBirthNameField As String = ""
    Private Const marriagePartyMaidenNameField As String = ""
    Private Const marriagePartyPOBField As String = ""
    Private Const marriagePartyBirthplaceField As String = ""
    Private Const marriagePartyMarriageCountField As String = ""
    Private Const marriagePartyPrevMarriageLocationField As String = ""
    Private Const marriagePartyDateEndedField As String = ""
    Private Const marriagePartyApproximateEndDateField As String = ""
    Private Const marriagePartyEndReasonIDField As String = ""
    Private Const marriagePartyStreetField As String = ""
    Private Const marriagePartyCityField As String = ""
    Private Const marriagePartyStateField As String = ""
    Private Const marriagePartyZipField As String = ""
    Private Const marriagePartyResidenceCountyField As String = ""
    Private Const marriagePartyCollegeField As String = ""
    Private Const marriagePartyEducationField As String = ""
    Private Const marriagePartyHasFelonyConvictionField As String = ""
    Private Const marriagePartyFelonyLocationField As String = ""
    Private Const marriagePartyCourtTypeField As String = ""
    Private Const marriagePartyPreviousPartnerField As String = ""
    Private Const marriagePartyClassificationField As String = ""
    Private Const marriagePartyGenderField As String = ""
    Private Const marriagePartyProofAgeField As String = ""
    Private Const marriagePartyRelatedToApplicantField As String = ""
    Private Const marriagePartyDelinquentSupportField As String = ""
    Private Const marriagePartyDivorcedLast30Field As String = ""
    Private Const marriagePartyEmailAddressField As String = ""
    Private Const marriagePartyTelephoneField As String = ""
    Private Const marriagePartyBirthCountyField As String = ""
    Private Const marriagePartyBirthCityField As String = ""
    Private Const marriagePartyEitherMarriedField As String = ""
    Private Const marriagePartyVoluntaryContributionField As String = ""
    Private Const marriagePartyOtherMarriedField As String = ""
    Private Const marriagePartyIsFirstMarriageField As String = ""
    Private Const marriagePartyMotherFullNameField As String = ""
    Private Const marriagePartyMotherFirstNameField As String = ""
    Private Const marriagePartyMotherMiddleNameField As String = ""
    Private Const marriagePartyMotherLastNameField As String = ""
    Private Const marriagePartyMotherMaidenNameField As String = ""
    Private Const marriagePartyMotherPOBField As String = ""
    Private Const marriagePartyMotherLocationField As String = ""
    Private Const marriagePartyMotherAddressField As String = ""
    Private Const marriagePartyMotherCityField As String = ""
    Private Const marriagePartyMotherStateField As String = ""
    Private Const marriagePartyMotherZipField As String = ""
    Private Const marriagePartyFatherFullNameField As String = ""
    Private Const marriagePartyFatherFirstNameField As String = ""
    Private Const marriagePartyFatherMiddleNameField As String = ""
    Private Const marriagePartyFatherLastNameField As String = ""
    Private Const marriagePartyFatherMaidenNameField As String = ""
    Private Const marriagePartyFatherPOBField As String = ""
    Private Const marriagePartyFatherLocationField As String = ""
    Private Const marriagePartyFatherAddressField As String = ""
    Private Const marriagePartyFatherCityField As String = ""
    Private Const marriagePartyFatherStateField As String = ""
    Private Const marriagePartyFatherZipField As String = ""

    'marriageGroom table fields
    Private Const marriageParty2FirstNameField As String = "GROOMFIRST"
    Private Const marriageParty2MiddleNameField As String = "GROOMMIDDLE"
    Private Const marriageParty2LastNameField As String = "GROOMLAST"
    Private Const marriageParty2SuffixNameField As String = ""
    Private Const marriageParty2AltFirstNameField As String = ""
    Private Const marriageParty2AltMiddleNameField As String = ""
    Private Const marriageParty2AltLastNameField As String = ""
    Private Const marriageParty2SSNField As String = "GROOMSSN"
    Private Const marriageParty2ProofTypeIDField As String = ""
    Private Const marriageParty2ProofDescriptionField As String = ""
    Private Const marriageParty2RaceIDField As String = "GROOMRACE"
    Private Const marriageParty2DOBField As String = "GROOMDOB"
    Private Const marriageParty2BirthNameField As String = ""
    Private Const marriageParty2MaidenNameField As String = ""
    ''' <summary>
    ''' POB and Birthplace both name GROOMBP, so two destination attributes receive the same source
    ''' value.
    ''' </summary>
    Private Const marriageParty2POBField As String = "GROOMBP"
    Private Const marriageParty2BirthplaceField As String = "GROOMBP"
    Private Const marriageParty2MarriageCountField As String = "GROOMMNUMBER"
    Private Const marriageParty2PrevMarriageLocationField As String = ""
    Private Const marriageParty2DateEndedField As String = "GROOMPMEDATE"
    Private Const marriageParty2ApproximateEndDateField As String = ""
    Private Const marriageParty2EndReasonIDField As String = ""
    Private Const marriageParty2StreetField As String = "GROOMADDRESS"
    Private Const marriageParty2CityField As String = "GROOMCITY"
    Private Const marriageParty2StateField As String = "GROOMSTATE"
    Private Const marriageParty2ZipField As String = ""
    Private Const marriageParty2ResidenceCountyField As String = "GROOMCOUNTY"
    Private Const marriageParty2CollegeField As String = ""
    Private Const marriageParty2EducationField As String = ""
    Private Const MarriageParty2HasFelonyConvictionField As String = ""
    Private Const MarriageParty2FelonyLocationField As String = ""
    Private Const MarriageParty2CourtTypeField As String = ""
    Private Const marriageParty2MotherFullNameField As String = ""
    Private Const marriageParty2MotherFirstNameField As String = ""
    Private Const marriageParty2MotherMiddleNameField As String = ""
    Private Const marriageParty2MotherLastNameField As String = ""
    Private Const marriageParty2MotherMaidenNameField As String = ""
    Private Const marriageParty2MotherPOBField As String = ""
    Private Const marriageParty2MotherLocationField As String = ""
    Private Const marriageParty2MotherAddressField As String = ""
    Private Const marriageParty2MotherCityField As String = ""
    Private Const marriageParty2MotherStateField As String = ""
    Private Const marriageParty2MotherZipField As String = ""
    Private Const marriageParty2FatherFullNameField As String = ""
    Private Const marriageParty2FatherFirstNameField As String = ""
    Private Const marriageParty2FatherMiddleNameField As String = ""
    Private Const marriageParty2FatherLastNameField As String = ""
    Private Const marriageParty2FatherMaidenNameField As String = ""
    Private Const marriageParty2FatherPOBField As String = ""
    Private Const marriageParty2FatherLocationField As String = ""
    Private Const marriageParty2FatherAddressField As String = ""
    Private Const marriageParty2FatherCityField As String = ""
    Private Const marriageParty2FatherStateField As String = ""
    Private Const marriageParty2FatherZipField As String = ""
    'marriage witness table fields
    Private Const marriageWitness1NameField As String = ""
    Private Const marriageWitness1FirstNameField As String = ""
    Private Const marriageWitness1LastNameField As String = ""
    Private Const marriageWitness1AddressField As String = ""
    Private Const marriageWitness1CityField As String = ""
    Private Const marriageWitness1CountyField As String = ""
    Private Const marriageWitness1StateField As String = ""
    Private Const marriageWitness1ZipField As String = ""
    Private Const marriageWitness1PhoneField As String = ""
    Private Const marriageWitness2NameField As String = ""
    Private Const marriageWitness2FirstNameField As String = ""
    Private Const marriageWitness2LastNameField As String = ""
    Private Const marriageWitness2AddressField As String = ""
    Private Const marriageWitness2CityField As String = ""
    Private Const marriageWitness2CountyField As String = ""
    Private Const marriageWitness2StateField As String = ""
    Private Const marriageWitness2ZipField As String = ""
    Private Const marriageWitness2PhoneField As String = ""
    'marriage officient table fields
    Private Const marriageOfficientNameField As String = ""
    Private Const marriageOfficientFirstNameField As String = ""
    Private Const marriageOfficientLastNameField As String = ""
    Private Const marriageOfficientTitleField As String = ""
    Private Const marriageOfficientAddressField As String = ""
    Private Const marriageOfficientCityField As String = ""
    Private Const marriageOfficientCountyField As String = ""
    Private Const marriageOfficientStateField As String = ""
    Private Const marriageOfficientZipField As String = ""
    Private Const marriageOfficientCredentialsField As String = ""
    Private Const marriageOfficientPhoneField As String = ""
    ' SHIImages table fields
    Private Const sHIListingNameFromField As String = ""
    Private Const sHIListingNameToField As String = ""
    Private Const sHIImagePathField As String = ""
    Private Const sHIFileNameField As String = ""
    Private Const sHIPageNumberField As String = ""
    Private Const sHIParentField As String = ""
    'book vault fields
    Private Const bookVaultListingNameFromField As String = "Name"
    Private Const bookVaultListingNameToField As String = ""
    Private Const bookVaultImagePathField As String = "ImagePath"
    Private Const bookVaultFileNameField As String = "ImageFileName"
    Private Const bookVaultPageNumberField As String = ""
    Private Const bookVaultParentField As String = ""

    ' birth certificate
    Private Const birthKeyField As String = "DocNumber"
    Private Const birthLastNameField As String = ""
    Private Const birthFirstNameField As String = ""
    Private Const birthMiddleNameField As String = ""
    Private Const birthDOBField As String = ""
    Private Const birthFatherNameField As String = ""
    Private Const birthMotherNameField As String = ""
    Private Const birthSexField As String = ""
    Private Const birthRaceField As String = ""
    Private Const birthBookField As String = ""
    Private Const birthPageField As String = ""
    Private Const birthVolCertField As String = ""
    Private Const birthAmendmentField As String = ""
    Private Const birthDateEnteredField As String = ""
    Private Const birthImageKeyField As String = ""
    Private Const birthDODField As String = ""
    Private Const birthCommentsField As String = ""
    Private Const birthPrintCountField As String = ""
    Private Const birthStolenField As String = ""
    Private Const birthDocTypeField As String = ""
    Private Const birthImageFlagField As String = ""
    Private Const birthRecNumField As String = ""
    Private Const birthCertNumField As String = ""
    Private Const birthCountyField As String = ""
    Private Const birthCityField As String = ""
    Private Const birthAlertField As String = ""
    Private Const birthAlertMsgField As String = ""
    ' death certificate
    Private Const deathKeyField As String = ""
    Private Const deathLastNameField As String = ""
    Private Const deathFirstNameField As String = ""
    Private Const deathMiddleNameField As String = ""
    Private Const deathDateEnteredField As String = ""
    Private Const deathSexField As String = ""
    Private Const deathRaceField As String = ""
    Private Const deathFatherNameField As String = ""
    Private Const deathMotherNameField As String = ""
    Private Const deathBookField As String = ""
    Private Const deathPageField As String = ""
    Private Const deathVolCertField As String = ""
    Private Const deathImageKeyField As String = ""
    Private Const deathAmendmentField As String = ""
    Private Const deathDODField As String = ""
    Private Const deathSSNField As String = ""
    Private Const deathDOBField As String = ""
    Private Const deathCertNumField As String = ""
    Private Const deathCommentsField As String = ""
    Private Const deathFullNameField As String = ""
    Private Const deathDocTypeField As String = ""
    Private Const deathImageFlgField As String = ""
    Private Const deathDisinterDateField As String = ""
    Private Const deathImageFlg2Field As String = ""
    Private Const deathImageKey2Field As String = ""
    Private Const deathYearsField As String = ""
    Private Const deathMonthsField As String = ""
    Private Const deathHrsField As String = ""
    Private Const deathMinsField As String = ""
    Private Const deathCityField As String = ""
    Private Const deathPlaceField As String = ""
    Private Const deathCountyField As String = ""
    Private Const deathCemetaryField As String = ""
    Private Const deathPlotField As String = ""
    Private Const deathOccupationField As String = ""
    Private Const deathAddressField As String = ""
    Private Const deathInformantField As String = ""
    Private Const deathMaidenNameField As String = ""

    ''' <summary>
    ''' conSrc must already be open. Fill would open and close a closed connection itself, but
    ''' ExecuteReader needs an open one. Six document files are read in a fixed order: real
    ''' property, births, deaths, brands, marriages, elections. Each distinct code in each file
    ''' becomes one instrument. A failing source query propagates to the caller, while a storage
    ''' failure is caught in InsertInstrument.
    ''' </summary>
    Public Sub ConvertInstruments(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlConnection)
        ' *********************************************************************************
        ' Purpose:      Copies a record from the source, casts the needed fields, validates
        '               validates the fields and creates new records if necessary in the
        '               destination database.
        ' *********************************************************************************
        Dim cmdSource As Odbc.OdbcCommand = New Odbc.OdbcCommand
        ' cmdDest is given a connection and disposed at the end but runs nothing. Destination
        ' writes go through DataController instead.
        Dim cmdDest As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim daSource As Odbc.OdbcDataAdapter = New Odbc.OdbcDataAdapter

        Dim drReader As Odbc.OdbcDataReader

        ' One table is shared by all six Fill calls, so it accumulates the distinct codes of each
        ' file in turn. The reader loops, not this table, drive the conversion.
        Dim dtSchema As DataTable = New DataTable

        'Documents
        cmdSource.Connection = conSrc
        ' Both commands are bound to the caller's connections, and only cmdSource executes.
        cmdDest.Connection = conDest

        ' The table names in these queries are written out rather than taken from the table
        ' constants, so renaming a constant does not change which file is read. DISTINCT removes
        ' repeats only within one file. A code present in several files reaches ProcessInstruments
        ' once for each of them.
        Dim SQLString As String = "SELECT DISTINCT DocType FROM [Real Property_DOCS.TXT]"
        cmdSource.CommandText = SQLString
        ' The adapter uses cmdSource itself, so each later change to CommandText also changes what
        ' the next Fill runs.
        daSource.SelectCommand = cmdSource
        ' Fill runs the query and loads its rows into dtSchema. ExecuteReader then runs the same
        ' query a second time to stream the rows one by one.
        daSource.Fill(dtSchema)

        drReader = cmdSource.ExecuteReader()

        ' Each Read moves to the next distinct code. ProcessInstruments reads the DocType column
        ' of the current row, so it has to finish before the next Read.
        Do While drReader.Read()
            ProcessInstruments(drReader, conDest)
        Loop

        ' The reader is closed before the command text is changed and the same command and
        ' connection run the next query.
        drReader.Close()

        ' Same four steps as the real property block, for births. The extra space after FROM does
        ' not change the SQL.
        SQLString = "SELECT DISTINCT DocType FROM  [Births Index_DOCS.TXT]"
        cmdSource.CommandText = SQLString
        daSource.SelectCommand = cmdSource
        daSource.Fill(dtSchema)

        drReader = cmdSource.ExecuteReader()

        Do While drReader.Read()
            ProcessInstruments(drReader, conDest)
        Loop

        drReader.Close()

        SQLString = "SELECT DISTINCT DocType FROM  [Deaths Index_DOCS.TXT]"
        cmdSource.CommandText = SQLString
        daSource.SelectCommand = cmdSource
        daSource.Fill(dtSchema)

        drReader = cmdSource.ExecuteReader()

        Do While drReader.Read()
            ProcessInstruments(drReader, conDest)
        Loop

        drReader.Close()

        SQLString = "SELECT DISTINCT DocType FROM  [Brands_DOCS.TXT]"
        cmdSource.CommandText = SQLString
        daSource.SelectCommand = cmdSource
        daSource.Fill(dtSchema)

        drReader = cmdSource.ExecuteReader()

        Do While drReader.Read()
            ProcessInstruments(drReader, conDest)
        Loop

        drReader.Close()

        SQLString = "SELECT DISTINCT DocType FROM  [Marriages_DOCS.TXT]"
        cmdSource.CommandText = SQLString
        daSource.SelectCommand = cmdSource
        daSource.Fill(dtSchema)

        drReader = cmdSource.ExecuteReader()

        Do While drReader.Read()
            ProcessInstruments(drReader, conDest)
        Loop

        drReader.Close()

        ' The elections file is read last. Among the constants it appears only as
        ' electionsDocumentTable.
        SQLString = "SELECT DISTINCT DocType FROM [Elections_DOCS.TXT]"
        cmdSource.CommandText = SQLString
        daSource.SelectCommand = cmdSource
        daSource.Fill(dtSchema)

        drReader = cmdSource.ExecuteReader()

        Do While drReader.Read()
            ProcessInstruments(drReader, conDest)
        Loop

        drReader.Close()

        ' Only the commands are disposed here. The connections were passed in by the caller and
        ' are left open.
        cmdDest.Dispose()
        cmdSource.Dispose()

    End Sub
    ''' <summary>
    ''' Turns one distinct type code into an instrument. The source query supplies only the code, so
    ''' the same value serves as the instrument name and as both arguments of setCode. clList starts
    ''' empty on every call, so validation messages are stored per code.
    ''' </summary>
    Private Sub ProcessInstruments(ByVal dr As Odbc.OdbcDataReader, ByVal conDest As SqlConnection)

        Dim clList As New List(Of ConversionStorage.Domain.ConversionLog)

        Dim sInstrumentType As String
        ' A new validator is created on each call, so values set for one code never carry over to
        ' the next.
        Dim objInstrumentValidator As InstrumentsValidator

        'initialize
        objInstrumentValidator = New InstrumentsValidator


        sInstrumentType = GlobalMethods.GetDataField(dr, instrumentCodeField)

        ' VB string comparison treats vbNullString and an empty string as equal. A code that comes
        ' back as Nothing or as blank text therefore skips validation, storage and logging
        ' entirely.
        If sInstrumentType <> vbNullString Then
            ' The validator is handed clList, and the list is checked after Validate, so any
            ' messages the validator adds are written in one batch below.
            objInstrumentValidator.setInstrumentName(sInstrumentType, clList)

            objInstrumentValidator.setCode(sInstrumentType, sInstrumentType, clList)

            ' Validate builds the domain object from the values set above, so the setter calls
            ' have to come first.
            Dim Instrument As ConversionStorage.Domain.Instrument = objInstrumentValidator.Validate

            ' InsertInstrument catches its own exceptions. A failed store is logged, and the loop
            ' in ConvertInstruments moves on to the next code.
            InsertInstrument(Instrument)

            ' StoreConversionLogs runs only when the list has entries, so a code that validates
            ' without messages causes no log write.
            If clList.Any Then
                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(clList)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores one instrument through DataController.Instruments. Any exception is absorbed and
    ''' becomes a conversion log entry with record id 0, empty identifying strings, the Instruments
    ''' section and the Exception event type. Callers never see the failure.
    ''' </summary>
    Public Sub InsertInstrument(ByVal i As ConversionStorage.Domain.Instrument)

        Try
            DataController.Instruments.StoreInstrument(i)

        Catch ex As Exception

            ' The outer exception contributes only its Message. The inner one is written with
            ' ToString, which includes its type and stack trace, and becomes String.Empty when
            ' there is no inner exception.
            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, _
            ex.Message, (If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString)), _
                "Exception occurred writing instrument", GlobalMethods.ConversionSections.Instruments.ToString, GlobalMethods.EventType.Exception.ToString)

        End Try

    End Sub


    ''' <summary>
    ''' Follows the same read-and-dispatch pattern as ConvertInstruments, using one query. Every row
    ''' read goes to ProcessSubdivisions, with no cancel check. conSrc must be open for
    ''' ExecuteReader.
    ''' </summary>
    Public Sub ConvertSubdivisions(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlConnection)
        ' *********************************************************************************
        ' Purpose:      Copies a record from the source, casts the needed fields, validates
        '               validates the fields and creates new records if necessary in the
        '               destination database.
        ' *********************************************************************************
        Dim cmdSource As Odbc.OdbcCommand = New Odbc.OdbcCommand
        Dim cmdDest As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim daSource As Odbc.OdbcDataAdapter = New Odbc.OdbcDataAdapter

        Dim drReader As Odbc.OdbcDataReader

        Dim dtSchema As DataTable = New DataTable

        cmdSource.Connection = conSrc
        cmdDest.Connection = conDest

        Dim SQLString As String = "SELECT * FROM "

        cmdSource.CommandText = SQLString
        daSource.SelectCommand = cmdSource
        ' Fill loads the full result into dtSchema before the reader runs the query a second time.
        ' The table is not read again in this routine.
        daSource.Fill(dtSchema)

        drReader = cmdSource.ExecuteReader()

        Do While drReader.Read()
            ProcessSubdivisions(drReader, conDest)
        Loop

        drReader.Close()

        cmdDest.Dispose()
        cmdSource.Dispose()

    End Sub


    ''' <summary>
    ''' Builds one subdivision from the current row. The name and code columns are read through
    ''' GetDataField and set on the validator before Validate, and the result goes to
    ''' InsertSubdivision. It is Public, so other modules can feed it rows directly.
    ''' </summary>
    Public Sub ProcessSubdivisions(ByVal dr As Odbc.OdbcDataReader, ByVal conDest As SqlConnection)

        Dim clList As New List(Of ConversionStorage.Domain.ConversionLog)

        ' A fresh validator for each row keeps one subdivision's name and code from leaking into
        ' the next.
        Dim objSubdivisionValidator As New SubdivisionsValidator
        Dim sName, sCode As String

        sName = GlobalMethods.GetDataField(dr, subdivNameField)
        objSubdivisionValidator.setSubdivisionName(sName)

        sCode = GlobalMethods.GetDataField(dr, subdivCodeField)
        objSubdivisionValidator.setSubdivisionCode(sCode)

        Dim subdivision As ConversionStorage.Domain.Subdivision = objSubdivisionValidator.Validate

        ' As with instruments, a store failure is caught inside InsertSubdivision and does not
        ' stop the caller's read loop.
        InsertSubdivision(subdivision)

        If clList.Any Then
            ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(clList)
        End If

    End Sub
    ''' <summary>
    ''' Store errors are logged under ConversionSections.Customers, so a search of the log by
    ''' section finds subdivision failures under that value.
    ''' </summary>
    Public Sub InsertSubdivision(ByVal s As ConversionStorage.Domain.Subdivision)
        Try
            DataController.Subdivisions.StoreSubdivision(s)
        Catch ex As Exception

            GlobalMethods.WriteConversionLog(0, String.Empty, String.Empty, String.Empty, _
            ex.Message, (If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString)), _
            "Exception occurred writing subdivision", GlobalMethods.ConversionSections.Customers.ToString, GlobalMethods.EventType.Exception.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other converters, this one reports progress and honours cancellation. Fill runs
    ''' first to count the rows so Status knows the total, and the reader then streams the same
    ''' query. The cancel box is checked before each row, and rows already processed stay stored.
    ''' </summary>
    Public Sub ConvertCustomers(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As SqlConnection)
        ' *********************************************************************************
        ' Purpose:      Copies a record from the source, casts the needed fields, validates
        '               validates the fields and creates new records if necessary in the
        '               destination database.
        ' *********************************************************************************
        Dim cmdSource As New Odbc.OdbcCommand
        Dim cmdDest As New SqlClient.SqlCommand
        Dim daSource As New Odbc.OdbcDataAdapter
        Dim drReader As Odbc.OdbcDataReader
        Dim dtSchema As New DataTable
        ' A single log list is shared by every row and passed to ProcessCustomers.
        ' ProcessInstruments, by contrast, starts a new list for each code.
        Dim clList As New List(Of ConversionStorage.Domain.ConversionLog)

        cmdSource.Connection = conSrc
        cmdDest.Connection = conDest

        Dim SQLString As String = "SELECT * FROM "

        cmdSource.CommandText = SQLString
        daSource.SelectCommand = cmdSource
        daSource.Fill(dtSchema)

        Dim row_count As Integer
        ' The count comes from a separate run of the same query. It equals the number of rows the
        ' reader returns only if the source does not change between the two runs.
        row_count = dtSchema.Rows.Count

        ' Status receives the total up front, and incrementCount below advances it once per
        ' converted row.
        Dim Stat As New Status(row_count)

        drReader = cmdSource.ExecuteReader()

        Do While drReader.Read()
            ' The checkbox is read before every row, so cancelling takes effect between rows: the
            ' row in progress finishes and nothing after it is converted. Example: with 250 rows
            ' and the box ticked during row 100, the check after the 101st Read finds it set,
            ' shows Cancelled and leaves the loop with the count at 100.
            If frmMain.CheckBoxCencel.Checked Then
                Stat.UpdateMessage("Cancelled", True)
                Exit Do
            Else
                ' The count is advanced before ProcessCustomers runs, so the number shown includes
                ' the row currently being converted.
                Stat.incrementCount()
                ProcessCustomers(drReader, conDest, Stat, clList)
            End If
        Loop

        ' Exit Do lands here, so the reader is closed whether the loop ran out of rows or was
        ' cancelled.
        drReader.Close()
        cmdSource.Dispose()
        cmdDest.Dispose()

    End Sub


End Module
