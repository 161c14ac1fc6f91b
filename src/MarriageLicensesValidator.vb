' Collects the values of one marriage license record through a series of setter calls, checks each
' against range or length limits, and then copies them into a MarriageLicense in Validate. The
' private fields are the shared state: each setter writes one field and Validate reads all of
' them, so every setter meant to take effect must run before Validate. Problems surface in two
' ways: several setters throw ArgumentOutOfRangeException, while the marriage and issue date
' setters add an entry to the caller's logs list and leave the field unset. String setters pass
' their input to checkStringForLengthError with a field label and a length limit, and the ceremony
' state is resolved to an ID through a SQL connection.
Imports ConversionStorage.Domain
Imports RenlaNia.ConversionLogWriter
Imports RenlaNia.GlobalMethods
Imports System.Data.SqlClient

''' <summary>
''' An instance holds one record's values and nothing resets its fields, so reusing an instance for
''' a second record carries over any value whose setter that record skips or rejects.
''' </summary>
Public Class MarriageLicensesValidator
    Private sLicenseNumber As String = String.Empty
    Private dtApplicationDate As Nullable(Of Date) = Nothing
    Private dtMarriageDate As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' No setter assigns this field, so every license built by Validate has IssuedBy equal to 1.
    ''' </summary>
    Private iIssuedBy As Integer = 1

    Private sIssuedByTitle As String = String.Empty
    Private iPrintStats As Integer = 0
    Private iDocID As Integer = 0
    Private iReceiptID As Integer = 0

    Private bAreApplicantsRelated As Boolean = False
    Private sMaritalStatus As String = String.Empty
    Private sHowRelated As String = String.Empty

    Private sCeremonyCity As String = String.Empty
    Private sCeremonyCounty As String = String.Empty

    Private sIssuedByCounty As String = String.Empty
    ''' <summary>
    ''' No setter assigns this field, so Validate always emits RecordedDocID as 0.
    ''' </summary>
    Private iRecordedDocID As Integer = 0

    ''' <summary>
    ''' Field initializers run in declaration order, so this default must stay above iCeremonyState,
    ''' which copies it when the instance is created; the residence, recorded-by and mail-to
    ''' defaults below follow the same pairing.
    ''' </summary>
    Private defaultCeremonyState As Integer = 0
    Private sCeremonyState As String = String.Empty
    Private iCeremonyState As Integer = defaultCeremonyState

    Private dtReturnedDate As Nullable(Of Date) = Nothing
    Private iReturnedBy As Integer = 0
    Private sReturnedByTitle As String = String.Empty
    Private sResidenceStreet As String = String.Empty
    Private sResidenceCity As String = String.Empty

    Private defaultResidenceState As Integer = 0
    Private sResidenceState As String = String.Empty
    Private iResidenceState As Integer = defaultResidenceState

    Private sResidenceZip As String = String.Empty

    Private bHadCounseling As Boolean = False
    Private dtIssueDate As Nullable(Of Date) = Nothing
    Private sMarriageLocation As String = String.Empty
    Private dtRecordedDate As Nullable(Of Date) = Nothing

    Private defaultRecordedBy As Integer = 0
    Private sRecordedBy As String = String.Empty
    Private iRecordedBy As Integer = defaultRecordedBy

    Private sRecordedByTitle As String = String.Empty
    Private sMailToStreet As String = String.Empty
    Private sMailToCity As String = String.Empty

    Private defaultMailToState As Integer = 0
    Private sMailToState As String = String.Empty
    Private iMailToState As Integer = defaultMailToState

    Private sMailToZip As String = String.Empty
    Private sCeremonyPerformedBy As String = String.Empty

    Private iMarrigeType As Integer = 0
    Private sMarrigeType As String = String.Empty

    Private bFiveDayWaiver As Boolean = False
    Private bThreeDayWaiver As Boolean = False
    Private bIsResident As Boolean = False

    Private sMOMSApplicationID As String = String.Empty
    Private sMasterControlNumber As String = String.Empty
    Private sContactEmailAddress As String = String.Empty

    Public Sub New()

    End Sub

    Public Sub setLicenseNumber(ByVal LicenseNumber As String)
        ' Nothing is not accepted, because reading Length on it throws NullReferenceException. A
        ' 20-character number is stored; a 21-character one throws and the previous value stays.
        If LicenseNumber.Length > 20 Then
            Throw New ArgumentOutOfRangeException("LicenseNumber", "LicenseNumber must be 20 characters or fewer")
        Else
            sLicenseNumber = LicenseNumber
        End If

    End Sub

    Public Sub setApplicationDate(ByVal inputAppDate As Date, ByVal sDateFormat As String, ByVal defaultDate As String, ByVal logMessage As Boolean, ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        ' inputAppDate is a Date structure, so this test passes on every call and the inner check
        ' does the deciding.
        If Not IsNothing(inputAppDate) Then
            ' The string literal is converted to a Date for the comparison; 1/1/1753 is also the
            ' earliest value SQL Server's datetime type holds. An application date of 12/31/1752
            ' throws here, whereas setMarrigeDate logs the same value instead.
            If Not (IsDate(inputAppDate) AndAlso inputAppDate >= "1/1/1753") Then
                Throw New ArgumentOutOfRangeException("ApplicationDate", "Invalid Application date")
            End If
            dtApplicationDate = inputAppDate
        End If
    End Sub

    Public Sub setMarrigeDate(ByVal inputMarriageDate As Date, ByVal sDateFormat As String, ByVal defaultDate As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not IsNothing(inputMarriageDate) Then
            If Not (IsDate(inputMarriageDate) AndAlso inputMarriageDate >= "1/1/1753") Then
                ' A rejected marriage date is not thrown: the exception is only wrapped in an
                ' Invalid_Entry log entry whose before and after values are both defaultDate.
                Dim e As New ArgumentOutOfRangeException("sourceText", "Pre 1/1/1753 Date Value: Marriage Date is invalid or before 1/1/1753")
                ' logs must be non-Nothing whenever this branch can run, since Add is called on it
                ' directly.
                logs.Add(CreateLogEntry(logTemplate, "Pre 1/1/1753 Date Value", e, defaultDate, defaultDate, EventType.Invalid_Entry))
            Else
                ' Only a passing date is stored; after a rejection dtMarriageDate keeps its
                ' earlier value, Nothing on a fresh instance, and Validate emits that.
                dtMarriageDate = inputMarriageDate
            End If

        End If
    End Sub

    Public Sub setIssuedByTitle(ByVal Title As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' Unlike most string setters, this one does not skip Nothing or empty input, so whatever
        ' checkStringForLengthError returns for it replaces the current title; 100 is the limit
        ' passed with the label.
        sIssuedByTitle = checkStringForLengthError(Title, "IssuedByTitle", 100, logMessage, logs, logTemplate)
    End Sub

    Public Sub setIssuedByCounty(ByVal County As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        sIssuedByCounty = checkStringForLengthError(County, "IssuedByCounty", 100, logMessage, logs, logTemplate)
    End Sub

    Public Sub setDocID(ByVal DocID As Integer)
        ' Zero is accepted; -1 throws and leaves iDocID unchanged.
        If DocID < 0 Then
            Throw New ArgumentOutOfRangeException("DocID", "DocID must be greater than or equal to zero")
        Else
            iDocID = DocID
        End If
    End Sub

    Public Sub setAreApplicantsRelated(ByVal value As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' The flag is sticky: a True call sets it and a later False call does not clear it, so
        ' True followed by False still yields True in Validate.
        If value = True Then
            bAreApplicantsRelated = True
        End If

    End Sub

    Public Sub setMaritalStatus(ByVal Status As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' Nothing or empty input is skipped, leaving the previous value (String.Empty by default);
        ' otherwise the field takes checkStringForLengthError's result for a limit of 50.
        If Not String.IsNullOrEmpty(Status) Then
            sMaritalStatus = checkStringForLengthError(Status, "Marital Status", 50, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setHowRelated(ByVal HowRel As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(HowRel) Then
            sHowRelated = checkStringForLengthError(HowRel, "HowRelated", 50, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setCeremonyCity(ByVal City As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(City) Then
            sCeremonyCity = checkStringForLengthError(City, "CeremonyCity", 100, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setCeremonyCounty(ByVal County As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(County) Then
            sCeremonyCounty = checkStringForLengthError(County, "CeremonyCounty", 100, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setCeremonyState(ByVal State As String, ByVal conDest As SqlClient.SqlConnection, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        ' Whitespace-only input counts as blank here, unlike the IsNullOrEmpty checks in the other
        ' string setters, so "  " resets the state to defaultCeremonyState (0) instead of being
        ' looked up.
        If String.IsNullOrWhiteSpace(State) Then
            iCeremonyState = defaultCeremonyState
        Else
            ' Without a destination connection no lookup can run, so the state falls back to the
            ' default rather than raising an error.
            If conDest Is Nothing Then
                iCeremonyState = defaultCeremonyState
            Else
                ' The text goes through cleanText, which receives logs and logTemplate, and the
                ' cleaned name is resolved to a numeric ID by GetStateID on conDest; the stored
                ' value is that ID, not the text.
                iCeremonyState = GetStateID(conDest, cleanText(State, logs, logTemplate))
            End If
        End If
    End Sub

    Public Sub setReturnedDate(ByVal inputReturnedDate As Date, ByVal sDateFormat As String, ByVal defaultDate As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not IsNothing(inputReturnedDate) Then
            If Not (IsDate(inputReturnedDate) AndAlso inputReturnedDate >= "1/1/1753") Then
                ' As with the application date, a failing returned date throws, so nothing below
                ' runs and dtReturnedDate keeps its prior value.
                Throw New ArgumentOutOfRangeException("ReturnDate", "Invalid Return date")
            End If
            ' DateValue drops the time of day before the date goes to ParseDateTime with
            ' sDateFormat and the label "DateReturned"; so 3/4/2000 14:30 is handed on as 3/4/2000
            ' 00:00, and ParseDateTime's result becomes dtReturnedDate.
            dtReturnedDate = ParseDateTime(DateValue(inputReturnedDate), sDateFormat, "DateReturned", logMessage, Nothing, logs, logTemplate)
        End If
    End Sub

    Public Sub setReturnedBy(ByVal ReturnedBy As Integer, ByVal conDest As SqlClient.SqlConnection, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        ' ReturnedBy is an Integer, so it is always stored, zero and negative values included.
        If Not IsNothing(ReturnedBy) Then
            iReturnedBy = ReturnedBy
        End If
    End Sub

    Public Sub setReturnedByTitle(ByVal Title As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(Title) Then
            ' The limit here is 150, wider than the 100 used for the issued-by title.
            sReturnedByTitle = checkStringForLengthError(Title, "ReturnedByTiele", 150, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' Street and city fields allow 250 characters, the widest limit in this class; the zip fields
    ''' allow 20.
    ''' </summary>
    Public Sub setResidenceStreet(ByVal Street As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(Street) Then
            sResidenceStreet = checkStringForLengthError(Street, "ResStreet", 250, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setResidenceCity(ByVal City As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(City) Then
            sResidenceCity = checkStringForLengthError(City, "ResCity", 250, logMessage, logs, logTemplate)
        End If

    End Sub
    Public Sub setResidenceState(ByVal iState As Integer, ByVal conDest As SqlClient.SqlConnection, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        ' Unlike setCeremonyState, this takes a numeric ID directly, so no text cleaning or lookup
        ' happens and any Integer passed, including 0, is stored as is.
        If Not IsNothing(iState) Then
            iResidenceState = iState
        Else
            iResidenceState = defaultResidenceState
        End If
    End Sub
    Public Sub setResidenceZip(ByVal Zip As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(Zip) Then
            sResidenceZip = checkStringForLengthError(Zip, "ResZip", 20, logMessage, logs, logTemplate)
        End If

    End Sub
    ''' <summary>
    ''' Sticky in the same way as the other Boolean setters: once True, a False call leaves it True.
    ''' </summary>
    Public Sub setHadCounceling(ByVal value As Boolean)
        If value = True Then
            bHadCounseling = True
        End If
    End Sub

    Public Sub setIssueDate(ByVal IssueDate As Date, ByVal sDateFormat As String, ByVal defaultDate As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not IsNothing(IssueDate) Then
            ' As with the marriage date, a failing issue date is logged rather than thrown, logs
            ' must then be non-Nothing, and dtIssueDate keeps its prior value.
            If Not (IsDate(IssueDate) AndAlso IssueDate >= "1/1/1753") Then
                Dim e As New ArgumentOutOfRangeException("sourceText", "Pre 1/1/1753 Date Value: Issue Date is invalid or before 1/1/1753")
                logs.Add(CreateLogEntry(logTemplate, "Pre 1/1/1753 Date Value", e, defaultDate, defaultDate, EventType.Invalid_Entry))
            Else
                dtIssueDate = IssueDate
            End If
        End If
    End Sub

    Public Sub setMarriageLocation(ByVal Location As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(Location) Then
            sMarriageLocation = checkStringForLengthError(Location, "MarrLocation", 100, logMessage, logs, logTemplate)
        End If

    End Sub
    Public Sub setRecordedDate(ByVal inputRecordedDate As Date, ByVal sDateFormat As String, ByVal defaultDate As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not IsNothing(inputRecordedDate) Then
            If Not (IsDate(inputRecordedDate) AndAlso inputRecordedDate >= "1/1/1753") Then
                ' Recorded dates follow the throwing pattern, so a date of 12/31/1752 stops the
                ' caller here instead of producing a log entry.
                Throw New ArgumentOutOfRangeException("RecordedDate", "Invalid Recorded date")
            End If
            dtRecordedDate = inputRecordedDate
        End If
    End Sub

    Public Sub setRecordedBy(ByVal RecordedBy As Integer, ByVal conDest As SqlClient.SqlConnection, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        ' RecordedBy is an Integer, so the value passed is always stored and the default is only
        ' the starting value.
        If Not IsNothing(RecordedBy) Then
            iRecordedBy = RecordedBy
        Else
            iRecordedBy = defaultRecordedBy
        End If
    End Sub

    Public Sub setRecordedByTitle(ByVal Title As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(Title) Then
            ' The label passed here is "Title", the only thing distinguishing this field in any
            ' message checkStringForLengthError produces.
            sRecordedByTitle = checkStringForLengthError(Title, "Title", 150, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setMailToStreet(ByVal Street As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(Street) Then
            sMailToStreet = checkStringForLengthError(Street, "MailToStreet", 250, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setMailToCity(ByVal City As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(City) Then
            sMailToCity = checkStringForLengthError(City, "MailToCity", 250, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setMailToState(ByVal iState As Integer, ByVal conDest As SqlClient.SqlConnection, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        ' Like setResidenceState, the ID is taken as given with no lookup through conDest.
        If Not IsNothing(iState) Then
            iMailToState = iState
        Else
            iMailToState = defaultMailToState
        End If
    End Sub

    Public Sub setMailToZip(ByVal Zip As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(Zip) Then
            sMailToZip = checkStringForLengthError(Zip, "MailToZip", 20, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setCeremonyPerformedBy(ByVal PerformedBy As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(PerformedBy) Then
            sCeremonyPerformedBy = checkStringForLengthError(PerformedBy, "PerformedBy", 150, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' Stored in sMarrigeType, which Validate maps to the license's CeremonyType property.
    ''' </summary>
    Public Sub setMarriageType(ByVal Type As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(Type) Then
            sMarrigeType = checkStringForLengthError(Type, "MarrType", 50, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setFiveDayWaiver(ByVal Value As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Value = True Then
            bFiveDayWaiver = True
        End If

    End Sub

    ''' <summary>
    ''' Both waiver flags can end up True together; nothing in this class makes them exclusive.
    ''' </summary>
    Public Sub setThreeDayWaiver(ByVal Value As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Value = True Then
            bThreeDayWaiver = True
        End If

    End Sub

    Public Sub setIsResident(ByVal Value As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Value = True Then
            bIsResident = True
        End If
    End Sub

    Public Sub setMOMSApplicationID(ByVal value As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' Like the other setters at the end of the class, this passes Nothing and empty values
        ' straight to checkStringForLengthError, so its result replaces the stored ID; the limit
        ' is 25.
        sMOMSApplicationID = checkStringForLengthError(value, "MOMSApplicantID", 25, logMessage, logs, logTemplate)
    End Sub
    Public Sub setMasterControlNumber(ByVal value As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        sMasterControlNumber = checkStringForLengthError(value, "MasterControlNumber", 50, logMessage, logs, logTemplate)
    End Sub
    Public Sub setContactEmailAddress(ByVal value As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' The address is checked for length only (100), not for format.
        sContactEmailAddress = checkStringForLengthError(value, "ContactEmailAddress", 100, logMessage, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Performs no checks of its own, since limits are enforced by the setters. Each call copies
    ''' every field into a new MarriageLicense, so two calls give two separate objects and setters
    ''' run afterwards do not alter a license already returned. Dates never set or rejected come out
    ''' as Nothing, and a ceremony state never resolved comes out as 0.
    ''' </summary>
    Public Function Validate() As MarriageLicense
        Return New MarriageLicense With {.LicenseNumber = sLicenseNumber, .DocID = iDocID, .RecordedDocID = iRecordedDocID, .ApplicationDate = dtApplicationDate, .MarriageDate = dtMarriageDate,
                                     .IssuedBy = iIssuedBy, .IssuedByTitle = sIssuedByTitle, .IssuedByCounty = sIssuedByCounty, .CeremonyType = sMarrigeType, .AreApplicantsRelated = bAreApplicantsRelated,
                                     .MaritalStatus = sMaritalStatus, .HowRelated = sHowRelated, .CeremonyCity = sCeremonyCity, .CeremonyCounty = sCeremonyCounty, .CeremonyState = iCeremonyState, .ReturnedDate = dtReturnedDate, .ReturnedBy = iReturnedBy,
                                     .ReturnedByTitle = sReturnedByTitle, .ResidenceStreet = sResidenceStreet, .ResidenceCity = sResidenceCity, .ResidenceState = iResidenceState,
                                     .ResidenceZip = sResidenceZip, .HadCounciling = bHadCounseling, .IssueDate = dtIssueDate, .MarriageLocation = sMarriageLocation, .RecordedDate = dtRecordedDate,
                                     .RecordedBy = iRecordedBy, .RecordeByTitle = sRecordedByTitle, .FiveDayWaiver = bFiveDayWaiver, .ThreeDayWaiver = bThreeDayWaiver, .CeremonyPerformedBy = sCeremonyPerformedBy,
                                     .MailToStreet = sMailToStreet, .MailToCity = sMailToCity, .MailToState = iMailToState, .MailToZip = sMailToZip, .IsResident = bIsResident, .MOMSApplicationID = sMOMSApplicationID,
                                     .MasterControlNumber = sMasterControlNumber, .ContactEmailAddress = sContactEmailAddress}


    End Function

End Class
