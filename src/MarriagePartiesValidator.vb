Imports ConversionStorage.Domain
Imports System.Data.SqlClient

''' <summary>
''' Collects one applicant (bride or groom) of a marriage license and builds a MarriageParty in
''' Validate. Text fields that are never set reach the record as empty strings, ID fields and dates
''' as Nothing, flags as False.
''' </summary>
Public Class MarriagePartiesValidator

#Region "Constructors/ Destructors"
    ''' <summary>
    ''' The constructor sets nothing, so every field starts at its initializer. Text setters skip
    ''' empty input, so an instance that is used again keeps earlier values for any field whose new
    ''' input is empty.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The earliest value SQL Server's datetime type can hold.
    ''' </summary>
    Private Shared ReadOnly MIN_SQL_DATE As Date = New Date(1753, 1, 1)

    ''' <summary>
    ''' Layouts accepted by the date setters, tried in this order: the source's year-first date,
    ''' then the month-first forms with and without slashes, then ISO.
    ''' </summary>
    Private Shared ReadOnly DATE_FORMATS As String() = {"yyyyMMdd", "MM/dd/yyyy", "M/d/yyyy", "MMddyyyy", "yyyy-MM-dd"}

    ''' <summary>
    ''' Nullable so Validate can tell "never set" (Nothing) from a real license; setLicenseID only
    ''' ever stores a positive value here.
    ''' </summary>
    Private LicenseID As Integer? = Nothing
    ''' <summary>
    ''' Kept as a plain Integer copied from the Type enum; 0 means not set, and Validate refuses a
    ''' party still at 0.
    ''' </summary>
    Private partyType As Integer = 0
    ''' <summary>
    ''' FirstName and LastName are also what Validate checks: at least one of them must be non-empty
    ''' or no record is built.
    ''' </summary>
    Private FirstName As String = ""
    Private MiddleName As String = ""
    Private LastName As String = ""
    Private Suffix As String = ""
    Private AltFirstName As String = ""
    Private AltMiddleName As String = ""
    Private AltLastName As String = ""
    Private SSN As String = ""
    Private BirthName As String = ""
    Private MaidenName As String = ""
    Private POB As String = ""
    Private Birthplace As String = ""
    Private Street As String = ""
    Private City As String = ""
    ''' <summary>
    ''' Field initializers run top to bottom, so State starts as defaultState, which is 0. setState
    ''' falls back to this same field on blank input, a missing connection or an unknown state, so 0
    ''' always means "no state resolved".
    ''' </summary>
    Private defaultState As Integer = 0
    Private State As Integer = defaultState
    Private Zip As String = ""
    Private ResidenceCounty As String = ""
    Private PrevMarriageLocation As String = ""
    Private ApproximateEndDate As String = ""
    Private FelonyLocation As String = ""
    Private CourtType As String = ""
    Private ProofDescription As String = ""
    Private BirthCounty As String = ""
    Private BirthCity As String = ""
    Private TelephoneNumber As String = ""
    Private EmailAddress As String = ""
    Private PreviousPartner As String = ""
    ''' <summary>
    ''' Unlike the text fields, these nullable values are replaced on every set call: empty text
    ''' sets them back to Nothing instead of keeping the earlier number.
    ''' </summary>
    Private ProofTypeID As Integer? = Nothing
    Private RaceID As Integer? = Nothing
    Private EndReasonID As Integer? = Nothing
    Private MarriageCount As Integer? = Nothing
    Private College As Integer? = Nothing
    Private Education As Integer? = Nothing
    Private Gender As String = ""
    Private ProofAge As String = ""
    Private Classification As String = ""
    ''' <summary>
    ''' Date setters also overwrite on every call, so setDOB("") clears a DOB that was set earlier.
    ''' </summary>
    Private DOB As Date? = Nothing
    Private DateEnded As Date? = Nothing
    ''' <summary>
    ''' Flags default to False, so a party whose source row never mentions a flag is stored with it
    ''' False.
    ''' </summary>
    Private HasFelonyConviction As Boolean = False
    Private IsFirstMarriage As Boolean = False
    Private OtherNotMarried As Boolean = False
    Private VoluntaryContribution As Boolean = False
    Private EitherMarried As Boolean = False
    Private RelatedToApplicant As Boolean = False
    Private DelinquentSupport As Boolean = False
    Private DivorcedLast30 As Boolean = False

    ''' <summary>
    ''' These numbers are what Validate copies into the record's Type. They match the party types
    ''' stored for the same people (groom 1, bride 2) and MarriageWitnessesValidator.Type.Bride.
    ''' </summary>
    Enum Type
        ''' <summary>
        ''' Explicit values matter because setType stores the number itself and Validate copies it
        ''' to MarriageParty.Type.
        ''' </summary>
        Groom = 1
        Bride = 2
    End Enum
#End Region

#Region "Setter Methods"
    ''' <summary>
    ''' The license must exist: Nothing, 0 or a negative ID throws.
    ''' </summary>
    Public Sub setLicenseID(ByVal iLicenseID As Integer?)
        ' OrElse short-circuits, so .Value is only read when a value exists. A 0 is treated the
        ' same as Nothing, as a missing license, and raises ArgumentNullException rather than an
        ' out-of-range error.
        If Not iLicenseID.HasValue OrElse iLicenseID.Value = 0 Then
            Throw New ArgumentNullException("LicenseID", "The LicenseID cannot be null")
        End If
        ' Only negative IDs reach this check, for example -5, since Nothing and 0 have already
        ' thrown.
        If iLicenseID.Value < 0 Then
            Throw New ArgumentOutOfRangeException("LicenseID", "LicenseID must be a positive integer")
        End If
        LicenseID = iLicenseID
    End Sub

    ''' <summary>
    ''' Only Bride and Groom are accepted; any other value, such as 0, throws.
    ''' </summary>
    Public Sub setType(ByVal value As Type)
        ' Any Integer can be cast to this enum, so the argument can hold values other than Groom
        ' and Bride. IsDefined accepts only 1 and 2: CType(3, Type) and the default 0 both throw
        ' here, which keeps 0 free to mean "not set" in Validate.
        If Not [Enum].IsDefined(GetType(Type), value) Then
            Throw New ArgumentOutOfRangeException("Type", "The party type must be Bride or Groom")
        End If
        ' The enum is widened to its underlying Integer, so Groom is stored as 1 and Bride as 2.
        partyType = value
    End Sub

    ''' <summary>
    ''' Null or empty input leaves the current value in place. Name parts longer than 50 characters
    ''' are truncated and logged when logMessage is True and both logs and logTemplate are given;
    ''' otherwise they throw.
    ''' </summary>
    Public Sub setFirstName(ByVal sFirstName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' The test is IsNullOrEmpty, not IsNullOrWhiteSpace, so text of only spaces passes this
        ' check and goes to the length check like any other text.
        If Not String.IsNullOrEmpty(sFirstName) Then
            ' The field takes whatever checkStringForLengthError returns. When it does not throw,
            ' that is the text itself, or a shortened form when the text is over the limit and
            ' logging is on.
            FirstName = ValidatorUtilities.checkStringForLengthError(sFirstName, "PartyFirstName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The same rules as the first name, with the same 50-character limit; only the field label in
    ''' log entries and errors differs.
    ''' </summary>
    Public Sub setMiddleName(ByVal sMiddleName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sMiddleName) Then
            MiddleName = ValidatorUtilities.checkStringForLengthError(sMiddleName, "PartyMiddleName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The last name is the other field Validate accepts as the party's name, so a party with only
    ''' a last name is still valid.
    ''' </summary>
    Public Sub setLastName(ByVal sLastName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sLastName) Then
            LastName = ValidatorUtilities.checkStringForLengthError(sLastName, "PartyLastName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' A suffix such as JR, SR or III takes up to 10 characters.
    ''' </summary>
    Public Sub setSuffix(ByVal sSuffix As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' The limit is small; for example "JUNIOR III" is exactly 10 characters and still fits.
        If Not String.IsNullOrEmpty(sSuffix) Then
            Suffix = ValidatorUtilities.checkStringForLengthError(sSuffix, "PartySuffix", 10, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The alternate name parts use the same 50-character limit as the main name, but Validate
    ''' never requires them.
    ''' </summary>
    Public Sub setAltFirstName(ByVal sAltFirstName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sAltFirstName) Then
            AltFirstName = ValidatorUtilities.checkStringForLengthError(sAltFirstName, "PartyAltFirstName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setAltMiddleName(ByVal sAltMiddleName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sAltMiddleName) Then
            AltMiddleName = ValidatorUtilities.checkStringForLengthError(sAltMiddleName, "PartyAltMiddleName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setAltLastName(ByVal sAltLastName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sAltLastName) Then
            AltLastName = ValidatorUtilities.checkStringForLengthError(sAltLastName, "PartyAltLastName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' Up to 11 characters, enough for "123-45-6789".
    ''' </summary>
    Public Sub setSSN(ByVal sSSN As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' Eleven characters hold the dashed form; nine undashed digits fit as well.
        If Not String.IsNullOrEmpty(sSSN) Then
            SSN = ValidatorUtilities.checkStringForLengthError(sSSN, "PartySSN", 11, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' Birth and maiden names are whole names and take up to 100 characters, like a parent's
    ''' maiden name.
    ''' </summary>
    Public Sub setBirthName(ByVal sBirthName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' A birth name is not one of the names Validate checks, so a party with only a birth name
        ' still fails Validate.
        If Not String.IsNullOrEmpty(sBirthName) Then
            BirthName = ValidatorUtilities.checkStringForLengthError(sBirthName, "PartyBirthName", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setMaidenName(ByVal sMaidenName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sMaidenName) Then
            MaidenName = ValidatorUtilities.checkStringForLengthError(sMaidenName, "PartyMaidenName", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' Place of birth as text (a state or country), up to 50 characters.
    ''' </summary>
    Public Sub setPOB(ByVal sPOB As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' POB is limited to 50 characters while Birthplace below takes 100; both are copied to the
        ' record separately.
        If Not String.IsNullOrEmpty(sPOB) Then
            POB = ValidatorUtilities.checkStringForLengthError(sPOB, "PartyPOB", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setBirthplace(ByVal sBirthplace As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sBirthplace) Then
            Birthplace = ValidatorUtilities.checkStringForLengthError(sBirthplace, "PartyBirthplace", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' Street takes up to 100 characters, city 50 and zip 20, as for witnesses and parents.
    ''' </summary>
    Public Sub setStreet(ByVal sStreet As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' Street is the only address part with a 100-character limit; city takes 50 and zip 20.
        If Not String.IsNullOrEmpty(sStreet) Then
            Street = ValidatorUtilities.checkStringForLengthError(sStreet, "PartyStreet", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setCity(ByVal sCity As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sCity) Then
            City = ValidatorUtilities.checkStringForLengthError(sCity, "PartyCity", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The state arrives as text (code or name) and is resolved to a state ID through the
    ''' destination database. Blank text or a missing connection gives the default 0 without a
    ''' lookup. A state that is not found also gives 0 and, when logMessage is True, an Invalid
    ''' Entry log.
    ''' </summary>
    Public Sub setState(ByVal sState As String, ByVal conDest As SqlConnection, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' Unlike the text setters, this test uses IsNullOrWhiteSpace, so spaces alone count as
        ' blank. A missing connection gives the default with no log entry, even when state text
        ' was supplied.
        If String.IsNullOrWhiteSpace(sState) OrElse conDest Is Nothing Then
            State = defaultState
        Else
            ' The text is cleaned before the lookup, and the cleaner gets the same logs and
            ' template, so it can add its own entries. The raw sState is still what the log below
            ' reports as the source value.
            Dim cleanState As String = Cleaner.cleanText(sState, logs, logTemplate)
            ' GetStateID returning 0 is treated as "not found" by the check that follows.
            State = GlobalMethods.GetStateID(conDest, cleanState)
            If State = 0 Then
                ' This sets the field again to defaultState, which is also 0, so the fallback
                ' value lives in that one field.
                State = defaultState
                If logMessage Then
                    ' The event type text is built from the enum name with underscores turned to
                    ' spaces, so Invalid_Entry is logged as "Invalid Entry". The original text and
                    ' "Unknown (ID: 0)" are recorded as the before and after values.
                    ConversionLogWriter.logErrorMessages("PartyState", GlobalMethods.EventType.Invalid_Entry.ToString.Replace("_", " "), "Unknown State", "The given state could not be found in the state table", sState, "Unknown (ID: 0)", logs, logTemplate)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Twenty characters are more than enough for a ZIP+4 such as "12345-6789", which is 10.
    ''' </summary>
    Public Sub setZip(ByVal sZip As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sZip) Then
            Zip = ValidatorUtilities.checkStringForLengthError(sZip, "PartyZip", 20, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setResidenceCounty(ByVal sCounty As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sCounty) Then
            ResidenceCounty = ValidatorUtilities.checkStringForLengthError(sCounty, "PartyResidenceCounty", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' Place names for previous marriages and felonies take 100 characters, twice the limit for
    ''' counties and cities.
    ''' </summary>
    Public Sub setPrevMarriageLocation(ByVal sLocation As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sLocation) Then
            PrevMarriageLocation = ValidatorUtilities.checkStringForLengthError(sLocation, "PartyPrevMarriageLocation", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' An approximate date is kept as the text given (for example "SPRING 1998"), up to 50
    ''' characters.
    ''' </summary>
    Public Sub setApproximateEndDate(ByVal sEndDate As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' This free text is separate from DateEnded, which only takes an exact date, so a vague
        ' end date can be kept here while DateEnded stays Nothing.
        If Not String.IsNullOrEmpty(sEndDate) Then
            ApproximateEndDate = ValidatorUtilities.checkStringForLengthError(sEndDate, "PartyApproximateEndDate", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setFelonyLocation(ByVal sLocation As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sLocation) Then
            FelonyLocation = ValidatorUtilities.checkStringForLengthError(sLocation, "PartyFelonyLocation", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setCourtType(ByVal sCourtType As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sCourtType) Then
            CourtType = ValidatorUtilities.checkStringForLengthError(sCourtType, "PartyCourtType", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setProofDescription(ByVal sDescription As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sDescription) Then
            ProofDescription = ValidatorUtilities.checkStringForLengthError(sDescription, "PartyProofDescription", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setBirthCounty(ByVal sCounty As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sCounty) Then
            BirthCounty = ValidatorUtilities.checkStringForLengthError(sCounty, "PartyBirthCounty", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setBirthCity(ByVal sCity As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sCity) Then
            BirthCity = ValidatorUtilities.checkStringForLengthError(sCity, "PartyBirthCity", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' Twenty characters allow a formatted number with an extension, such as "(555) 555-5555 x12",
    ''' which is 18.
    ''' </summary>
    Public Sub setTelephoneNumber(ByVal sPhone As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sPhone) Then
            TelephoneNumber = ValidatorUtilities.checkStringForLengthError(sPhone, "PartyTelephoneNumber", 20, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setEmailAddress(ByVal sEmail As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sEmail) Then
            EmailAddress = ValidatorUtilities.checkStringForLengthError(sEmail, "PartyEmailAddress", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The previous partner's whole name, up to 150 characters.
    ''' </summary>
    Public Sub setPreviousPartner(ByVal sPartner As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' At 150 characters this is the longest text field on a party.
        If Not String.IsNullOrEmpty(sPartner) Then
            PreviousPartner = ValidatorUtilities.checkStringForLengthError(sPartner, "PartyPreviousPartner", 150, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The lookup IDs and counts arrive as source text. Empty text leaves the value Nothing; text
    ''' that is not a whole number throws ArgumentException, and a negative number throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub setProofTypeID(ByVal sValue As String)
        ' For example " 3 " is stored as 3, "3.0" throws ArgumentException, "-1" throws
        ' ArgumentOutOfRangeException, and "" resets the value to Nothing.
        ProofTypeID = parseOptionalInteger(sValue, "ProofTypeID")
    End Sub

    Public Sub setRaceID(ByVal sValue As String)
        RaceID = parseOptionalInteger(sValue, "RaceID")
    End Sub

    Public Sub setEndReasonID(ByVal sValue As String)
        EndReasonID = parseOptionalInteger(sValue, "EndReasonID")
    End Sub

    Public Sub setMarriageCount(ByVal sValue As String)
        MarriageCount = parseOptionalInteger(sValue, "MarriageCount")
    End Sub

    Public Sub setCollege(ByVal sValue As String)
        College = parseOptionalInteger(sValue, "College")
    End Sub

    Public Sub setEducation(ByVal sValue As String)
        Education = parseOptionalInteger(sValue, "Education")
    End Sub

    ''' <summary>
    ''' Gender as given (for example "F" or "MALE"), up to 10 characters.
    ''' </summary>
    Public Sub setGender(ByVal sGender As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' Gender is stored as text without being checked against a list, so "F", "FEMALE" and "W"
        ' all pass as long as they fit.
        If Not String.IsNullOrEmpty(sGender) Then
            Gender = ValidatorUtilities.checkStringForLengthError(sGender, "PartyGender", 10, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setProofAge(ByVal sProofAge As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sProofAge) Then
            ProofAge = ValidatorUtilities.checkStringForLengthError(sProofAge, "PartyProofAge", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setClassification(ByVal sClassification As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sClassification) Then
            Classification = ValidatorUtilities.checkStringForLengthError(sClassification, "PartyClassification", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' Dates arrive as source text in one of DATE_FORMATS. Empty text, or text starting with
    ''' "00000000" (the source's empty date), leaves the date Nothing. Unreadable text throws
    ''' ArgumentException and a date before 1/1/1753 throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub setDOB(ByVal sDOB As String)
        ' For example "19850314" matches yyyyMMdd and "3/14/1985" matches M/d/yyyy; both give 14
        ' Mar 1985. "17001231" parses but is before 1753 and throws.
        DOB = parseOptionalDate(sDOB, "DOB")
    End Sub

    Public Sub setDateEnded(ByVal sDateEnded As String)
        DateEnded = parseOptionalDate(sDateEnded, "DateEnded")
    End Sub

    ''' <summary>
    ''' The flags are stored as given, so False clears an earlier True.
    ''' </summary>
    Public Sub setHasFelonyConviction(ByVal value As Boolean)
        ' Unlike the other flag setters, this one takes no logging arguments; it only stores the
        ' value.
        HasFelonyConviction = value
    End Sub

    ''' <summary>
    ''' These flag setters do no checking and store value as given; the logging arguments have no
    ''' effect on the stored value.
    ''' </summary>
    Public Sub setIsFirstMarriage(ByVal value As Boolean, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        IsFirstMarriage = value
    End Sub

    Public Sub setOtherNotMarried(ByVal value As Boolean, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        OtherNotMarried = value
    End Sub

    Public Sub setVoluntaryContribution(ByVal value As Boolean, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        VoluntaryContribution = value
    End Sub

    Public Sub setEitherMarried(ByVal value As Boolean, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        EitherMarried = value
    End Sub

    Public Sub setRelatedToApplicant(ByVal value As Boolean, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        RelatedToApplicant = value
    End Sub

    Public Sub setDelinquentSupport(ByVal value As Boolean, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        DelinquentSupport = value
    End Sub

    Public Sub setDivorcedLast30(ByVal value As Boolean, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        DivorcedLast30 = value
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>
    ''' Shared because it uses only its arguments. It returns Nothing for blank input so that
    ''' optional columns stay Nothing in the record.
    ''' </summary>
    Private Shared Function parseOptionalInteger(ByVal sValue As String, ByVal fieldName As String) As Integer?
        If String.IsNullOrWhiteSpace(sValue) Then
            Return Nothing
        End If

        Dim result As Integer
        ' NumberStyles.Integer allows surrounding whitespace and a leading sign, and
        ' InvariantCulture fixes the rules whatever the machine's culture. A value beyond the
        ' Int32 range also fails TryParse, so it throws ArgumentException rather than overflowing.
        If Not Integer.TryParse(sValue.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, result) Then
            Throw New ArgumentException(fieldName & " must be a whole number: " & sValue, fieldName)
        End If
        ' Zero is accepted and stored as 0, which is distinct from Nothing; only values below zero
        ' throw.
        If result < 0 Then
            Throw New ArgumentOutOfRangeException(fieldName, fieldName & " cannot be a negative number")
        End If
        Return result
    End Function

    Private Shared Function parseOptionalDate(ByVal sValue As String, ByVal fieldName As String) As Date?
        ' The zero-date test runs on the trimmed text and only looks at its start, so "00000000"
        ' followed by anything else also counts as no date.
        If String.IsNullOrWhiteSpace(sValue) OrElse sValue.Trim().StartsWith("00000000") Then
            Return Nothing
        End If

        Dim result As Date
        ' DateTimeStyles.None allows no surrounding whitespace, which is why the text is trimmed
        ' first. Formats are tried in order. An 8-digit month-first date with a year of 1753 or
        ' later has 17 or more in its fifth and sixth digits, which is no valid month, so yyyyMMdd
        ' fails and MMddyyyy reads it; for example "03141985" gives 14 Mar 1985.
        If Not DateTime.TryParseExact(sValue.Trim(), DATE_FORMATS, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, result) Then
            Throw New ArgumentException(fieldName & " is not a valid date: " & sValue, fieldName)
        End If
        ' This keeps every stored date inside the range of SQL Server's datetime. Any 8-digit text
        ' that both formats could read has a year-first year of 1299 or less, so it ends here.
        If result < MIN_SQL_DATE Then
            Throw New ArgumentOutOfRangeException(fieldName, fieldName & " is before 1/1/1753")
        End If
        Return result
    End Function
#End Region

#Region "Verify"
    ''' <summary>
    ''' LicenseID and Type are required, and the party needs a first or last name; otherwise an
    ''' exception is thrown. Never returns Nothing, so the result can go straight into the list
    ''' that is stored.
    ''' </summary>
    Public Function Validate() As MarriageParty
        ' This check throws NullReferenceException, while the other checks in Validate throw
        ' ArgumentException.
        If Not LicenseID.HasValue Then
            Throw New NullReferenceException("The LicenseID cannot be null")
        End If
        ' setType never stores 0, so this only fails when setType was never called.
        If partyType = 0 Then
            Throw New ArgumentException("The party type needs to be set to Bride or Groom")
        End If
        ' One name is enough: "SMITH" as the last name with no first name passes.
        If String.IsNullOrEmpty(FirstName) AndAlso String.IsNullOrEmpty(LastName) Then
            Throw New ArgumentException("A marriage party needs a first or last name")
        End If

        ' Each value is copied as held, so unset nullable IDs, counts and dates arrive as Nothing,
        ' and an unresolved state arrives as 0.
        Dim marriageParty As New MarriageParty()
        marriageParty.LicenseID = LicenseID
        marriageParty.Type = partyType
        marriageParty.FirstName = FirstName
        marriageParty.MiddleName = MiddleName
        marriageParty.LastName = LastName
        marriageParty.Suffix = Suffix
        marriageParty.AltFirstName = AltFirstName
        marriageParty.AltMiddleName = AltMiddleName
        marriageParty.AltLastName = AltLastName
        marriageParty.SSN = SSN
        marriageParty.BirthName = BirthName
        marriageParty.MaidenName = MaidenName
        marriageParty.POB = POB
        marriageParty.Birthplace = Birthplace
        marriageParty.Street = Street
        marriageParty.City = City
        marriageParty.State = State
        marriageParty.Zip = Zip
        marriageParty.ResidenceCounty = ResidenceCounty
        marriageParty.PrevMarriageLocation = PrevMarriageLocation
        marriageParty.ApproximateEndDate = ApproximateEndDate
        marriageParty.FelonyLocation = FelonyLocation
        marriageParty.CourtType = CourtType
        marriageParty.ProofDescription = ProofDescription
        marriageParty.BirthCounty = BirthCounty
        marriageParty.BirthCity = BirthCity
        marriageParty.TelephoneNumber = TelephoneNumber
        marriageParty.EmailAddress = EmailAddress
        marriageParty.PreviousPartner = PreviousPartner
        marriageParty.ProofTypeID = ProofTypeID
        marriageParty.RaceID = RaceID
        marriageParty.EndReasonID = EndReasonID
        marriageParty.MarriageCount = MarriageCount
        marriageParty.College = College
        marriageParty.Education = Education
        marriageParty.Gender = Gender
        marriageParty.ProofAge = ProofAge
        marriageParty.Classification = Classification
        marriageParty.DOB = DOB
        marriageParty.DateEnded = DateEnded
        marriageParty.HasFelonyConviction = HasFelonyConviction
        marriageParty.IsFirstMarriage = IsFirstMarriage
        marriageParty.OtherNotMarried = OtherNotMarried
        marriageParty.VoluntaryContribution = VoluntaryContribution
        marriageParty.EitherMarried = EitherMarried
        marriageParty.RelatedToApplicant = RelatedToApplicant
        marriageParty.DelinquentSupport = DelinquentSupport
        marriageParty.DivorcedLast30 = DivorcedLast30
        ' A new MarriageParty is built on every call, so calling Validate twice gives two separate
        ' records with the same values.
        Return marriageParty
    End Function
#End Region

End Class
