' Collects one converted document record through setter calls. Each setter checks or cleans its
' value as it arrives, then the accumulated fields are turned into storage objects. Text setters
' pass values through shared length-check and cleaning helpers, and date setters reject or replace
' dates before 1/1/1753, the earliest value SQL Server's datetime type accepts. Customer and
' instrument setters look up database IDs over the given SqlConnection. Depending on the setter, a
' problem either throws or is appended to the caller's log list built from a template. Once the
' setters have run, Validate builds the Document and ValidateDocInstrument builds the matching
' DocumentInstrument for a document id.
Imports ConversionStorage
Imports System.Data.SqlClient

''' <summary>
''' All fields start at empty strings, Nothing, zero or False, so any setter that is never called
''' leaves its field at that starting value in the built objects; one instance should hold one
''' record, since setNotes appends and other fields keep their last value.
''' </summary>
Public Class DocumentsValidator

    ''' <summary>
    ''' Empty until setDocNumber succeeds; Validate returns Nothing while it is empty, and
    ''' setMortgageAmount copies it into the log entry it builds.
    ''' </summary>
    Private sDocNumber As String = String.Empty
    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, so an unset department, customer, receipt, page
    ''' count or instrument ID reaches the storage objects as 0.
    ''' </summary>
    Private iDeptID As Integer = Nothing
    Private sDocDate As String = String.Empty
    ''' <summary>
    ''' Nullable dates stay Nothing when their setter is skipped or receives Nothing, so the
    ''' Document gets no value rather than a made-up date.
    ''' </summary>
    Private dtDocDate As Date? = Nothing
    Private sRecDate As String = String.Empty
    Private sRecTime As String = String.Empty
    Private sRecTimeSuffix As String = String.Empty
    ''' <summary>
    ''' Not nullable, so it holds Date's default value (1/1/0001) until one of the
    ''' setRecordingDateTime overloads assigns it.
    ''' </summary>
    Private dtRecordDateTime As DateTime
    Private iCustID As Integer = Nothing
    Private iReceiptID As Integer = Nothing
    Private sReceivedFrom As String = String.Empty
    Private sReturnTo As String = String.Empty
    Private sReturnAdd1 As String = String.Empty
    Private sReturnAdd2 As String = String.Empty
    Private sReturnCity As String = String.Empty
    Private sReturnState As String = String.Empty
    Private sReturnZip As String = String.Empty
    Private dtDateReturned As Date? = Nothing
    Private iPages As Integer = Nothing
    Private dPaid As Decimal? = Nothing
    Private sNotes As String = String.Empty
    Private dConsideration As Decimal? = Nothing
    Private sUCCDesc As String = String.Empty
    Private sReleasedBy As String = String.Empty
    Private sFileNumber As String = String.Empty
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so these flags are False unless a setter changes
    ''' them.
    ''' </summary>
    Private bExempt As Boolean = Nothing
    Private bCharged As Boolean = Nothing
    Private bERecorded As Boolean = Nothing
    Private sTitleNumber As String = String.Empty
    ''' <summary>
    ''' The create and last-modified times default to when this instance was constructed, and both
    ''' user IDs default to 1, unless the matching setters overwrite them.
    ''' </summary>
    Private dtCreateDateTime As DateTime = Date.Now
    Private iCreatorID As Integer = 1
    Private dtLastModDateTime As DateTime = Date.Now
    Private iLastModID As Integer = 1
    Private dtValidatedDate As Date? = Nothing
    Private eVendorID As Integer = Nothing
    Private NewDeptID As Integer = Nothing
    Private dtExpirationDate As Date? = Nothing
    Private dMortgageAmount As Decimal? = Nothing
    Private sBook As String = String.Empty
    Private sPage As String = String.Empty
    Private sVolCert As String = String.Empty
    Private sInstName As String = String.Empty
    Private sInstCode As String = String.Empty
    ''' <summary>
    ''' Shared by setInstrumentName and setInstrumentCode, so whichever runs last decides the ID; 0
    ''' means the lookup found no instrument.
    ''' </summary>
    Private iInst As Integer = Nothing

    Public Sub setDocNumber(ByVal DocNum As String)

        ' Lengths 1 to 20 are accepted: an empty string or a 21-character number throws, and a
        ' Nothing argument fails on .Length before the range check.
        Dim maxLength As Integer = 20
        If DocNum.Length < 1 Or DocNum.Length > maxLength Then
            Throw New ArgumentOutOfRangeException("DocNumber", "Docnumber must be between 1 and " & maxLength & " characters")
        End If

        sDocNumber = DocNum

    End Sub

    Public Sub setDepartmentID(ByVal DepartmentID As Integer)
        iDeptID = DepartmentID
    End Sub

    Public Sub setDocumentDate(ByVal DocumentDate As Date?, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' A Nothing argument leaves dtDocDate unchanged rather than clearing it.
        If Not IsNothing(DocumentDate) Then
            ' Dates before 1/1/1753 throw instead of being logged, so for example 12/31/1752 stops
            ' the caller while 1/1/1753 is stored.
            If IsDate(DocumentDate) AndAlso DocumentDate >= DateValue("1/1/1753") Then
                dtDocDate = DocumentDate
            Else
                Throw New ArgumentOutOfRangeException("DocumentDate", "Invalid document date")
            End If
        End If
    End Sub

    ''' <summary>
    ''' A recording date on or after 1/1/1753 is stored as given. An earlier one is replaced by
    ''' defaultDate, parsed with sDateFormat under the invariant culture, and the replacement is
    ''' logged. If defaultDate does not match sDateFormat, the parse failure becomes an
    ''' ArgumentOutOfRangeException and nothing is logged.
    ''' </summary>
    Public Sub setRecordingDateTime(ByVal dtRecDate As Date, ByVal sDateFormat As String, ByVal defaultDate As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        If Not IsNothing(dtRecDate) Then
            If IsDate(dtRecDate) AndAlso dtRecDate >= DateValue("1/1/1753") Then
                dtRecordDateTime = dtRecDate
            Else
                Try
                    dtRecordDateTime = DateTime.ParseExact(defaultDate, sDateFormat, System.Globalization.CultureInfo.InvariantCulture)
                Catch ex As Exception
                    Throw New ArgumentOutOfRangeException("RecordDateTime", "Invalid recording date and time")
                End Try

                ' Runs only after the default parsed, so the log entry records both the rejected
                ' date and the default text that replaced it.
                ConversionLogWriter.logErrorMessages("RecDateTime", GlobalMethods.EventType.Invalid_Entry.ToString.Replace("_", " "), "Invalid Date Format", "RecDateTime < 1/1/1753 using default date ", dtRecDate, defaultDate, logs, logTemplate)
            End If
        Else
            Try
                dtRecDate = DateTime.ParseExact(defaultDate, sDateFormat, System.Globalization.CultureInfo.InvariantCulture)
                dtRecordDateTime = dtRecDate
            Catch ex As Exception
                Throw New ArgumentOutOfRangeException("RecordDateTime", "Invalid recording date and time")
            End Try
            ConversionLogWriter.logErrorMessages("RecDateTime", GlobalMethods.EventType.Invalid_Entry.ToString.Replace("_", " "), "Blank Rec Date", "Rec Date was empty using default date ", dtRecDate, defaultDate, logs, logTemplate)
        End If

    End Sub

    ''' <summary>
    ''' Parses strRecDate with sDateFormat under the invariant culture. It falls back to defaultDate
    ''' when the text is Nothing, does not match the format, or yields a date before 1/1/1753. For
    ''' example, with format "MM/dd/yyyy", "13/45/2001" fails to parse and "01/01/1700" parses but
    ''' is too early; both store the parsed default and log it as an invalid date format.
    ''' </summary>
    Public Sub setRecordingDateTime(ByVal strRecDate As String, ByVal sDateFormat As String, ByVal defaultDate As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Tracks whether strRecDate itself gave a usable parse; parsing the default in the Nothing
        ' branch does not set it back to True.
        Dim validDate As Boolean = True
        Dim dtRecDate As Date
        If Not IsNothing(strRecDate) Then
            Try
                dtRecDate = DateTime.ParseExact(strRecDate, sDateFormat, System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                validDate = False
            End Try
        Else
            ' A Nothing input is marked invalid so the block below logs it; the default is also
            ' parsed here, so a default that does not match the format throws at this point.
            validDate = False
            Try
                dtRecDate = DateTime.ParseExact(defaultDate, sDateFormat, System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Throw New ArgumentOutOfRangeException("RecordDateTime", "Invalid default recording date and time: " & defaultDate)
            End Try
        End If

        ' When parsing failed, dtRecDate still holds 1/1/0001, which is also below 1753, so a
        ' parse failure and a too-early date both take this branch; Or evaluates both sides.
        If Not validDate Or dtRecDate < DateValue("1/1/1753") Then
            Try
                dtRecDate = DateTime.ParseExact(defaultDate, sDateFormat, System.Globalization.CultureInfo.InvariantCulture)
                dtRecordDateTime = dtRecDate
            Catch ex As Exception
                Throw New ArgumentOutOfRangeException("RecordDateTime", "Invalid default recording date and time: " & defaultDate)
            End Try
            ' The original value passed to the log is strRecDate as received, which can be
            ' Nothing.
            ConversionLogWriter.logErrorMessages("RecDateTime", GlobalMethods.EventType.Invalid_Entry.ToString.Replace("_", " "), "Invalid Date Format", "RecDateTime is not a valid date ", strRecDate, defaultDate, logs, logTemplate)
        ElseIf dtRecDate >= DateValue("1/1/1753") Then
            dtRecordDateTime = dtRecDate
        Else
            Try
                dtRecDate = DateTime.ParseExact(defaultDate, sDateFormat, System.Globalization.CultureInfo.InvariantCulture)
                dtRecordDateTime = dtRecDate
            Catch ex As Exception
                Throw New ArgumentOutOfRangeException("RecordDateTime", "Invalid recording date and time: " & defaultDate)
            End Try

            ConversionLogWriter.logErrorMessages("RecDateTime", GlobalMethods.EventType.Invalid_Entry.ToString.Replace("_", " "), "Invalid Date", "RecDateTime < 1/1/1753 using default date", strRecDate, defaultDate, logs, logTemplate)
        End If

    End Sub

    Public Sub setCustomerID(ByVal sCustCode As String, ByVal conDest As SqlConnection, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        ' An empty or Nothing code leaves iCustID at its previous value, 0 at first.
        If Not String.IsNullOrEmpty(sCustCode) Then
            ' The code is cleaned before the lookup, so the query on conDest uses the cleaned
            ' text, not the raw input.
            sCustCode = Cleaner.cleanText(sCustCode, logs, logTemplate)
            iCustID = GlobalMethods.GetCustomerIDByCode(conDest, sCustCode)
        End If
    End Sub

    Public Sub setReceiptID(ByVal ReceiptID As Integer)
        iReceiptID = ReceiptID
    End Sub

    Public Sub setValidationDate(ByVal sValDate As String, ByVal sDateFormat As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        If Not String.IsNullOrEmpty(sValDate) Then
            ' DateValue converts sValDate with the current culture before ParseDateTime sees it,
            ' so text DateValue cannot read throws here; empty text leaves dtValidatedDate
            ' unchanged. setValidatedDate writes the same field, and the later call wins.
            dtValidatedDate = GlobalMethods.ParseDateTime(DateValue(sValDate), sDateFormat, "ValidatedDate", logMessage, Nothing, logs, logTemplate)
        End If

    End Sub

    Public Sub setReceivedFrom(ByVal ReceivedFrom As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Empty or Nothing input keeps the previous value; other text goes to
        ' checkStringForLengthError with the field name and a 50-character limit, and whatever
        ' that returns is stored.
        If Not String.IsNullOrEmpty(ReceivedFrom) Then
            sReceivedFrom = ValidatorUtilities.checkStringForLengthError(ReceivedFrom, "ReceivedFrom", 50, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setReturnTo(ByVal ReturnTo As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Same pattern as setReceivedFrom, with a 50-character limit.
        If Not String.IsNullOrEmpty(ReturnTo) Then
            sReturnTo = ValidatorUtilities.checkStringForLengthError(ReturnTo, "ReturnTo", 50, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setReturnAdd1(ByVal returnAdd1 As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Same pattern as setReceivedFrom, with a 50-character limit.
        If Not String.IsNullOrEmpty(returnAdd1) Then
            sReturnAdd1 = ValidatorUtilities.checkStringForLengthError(returnAdd1, "ReturnAdd1", 50, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setReturnAdd2(ByVal returnAdd2 As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Same pattern as setReceivedFrom, with a 50-character limit.
        If Not String.IsNullOrEmpty(returnAdd2) Then
            sReturnAdd2 = ValidatorUtilities.checkStringForLengthError(returnAdd2, "ReturnAdd2", 50, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setReturnCity(ByVal returnCity As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Same pattern as setReceivedFrom, with a 50-character limit.
        If Not String.IsNullOrEmpty(returnCity) Then
            sReturnCity = ValidatorUtilities.checkStringForLengthError(returnCity, "ReturnCity", 50, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setReturnState(ByVal returnState As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        If Not String.IsNullOrEmpty(returnState) Then
            ' The limit is 2 characters here, so a three-letter value goes through the
            ' length-error handling.
            sReturnState = ValidatorUtilities.checkStringForLengthError(returnState, "ReturnState", 2, logMessage, logs, logTemplate)
        End If

    End Sub

    Public Sub setReturnZip(ByVal ReturnZip As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        If Not String.IsNullOrEmpty(ReturnZip) Then

            ' Lengths 5 and 10, such as "12345" and "12345-6789", skip the length check and are
            ' only cleaned; any other length, such as "123456", goes through
            ' checkStringForLengthError with a limit of 10.
            If ReturnZip.Length <> 5 And ReturnZip.Length <> 10 Then
                sReturnZip = ValidatorUtilities.checkStringForLengthError(ReturnZip, "ReturnZip", 10, logMessage, logs, logTemplate)
            Else
                sReturnZip = Cleaner.cleanText(ReturnZip, logs, logTemplate)
            End If
        End If

    End Sub

    Public Sub setDateReturned(ByVal DateReturned As Date?, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Nothing leaves dtDateReturned unchanged; dates before 1/1/1753 throw rather than being
        ' logged.
        If Not IsNothing(DateReturned) Then
            If IsDate(DateReturned) AndAlso DateReturned >= DateValue("1/1/1753") Then
                dtDateReturned = DateReturned
            Else
                Throw New ArgumentOutOfRangeException("DateReturned", "Invalid return date")
            End If

        End If

    End Sub

    Public Sub setPages(ByVal iPgs As Integer, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        If IsNumeric(iPgs) Then
            ' Zero pages is accepted and stored; only negative counts such as -1 throw.
            If iPgs >= 0 Then
                iPages = iPgs
            Else
                Throw New ArgumentOutOfRangeException("Pages", "Pages must not be negative")
            End If
        Else
            Throw New ArgumentOutOfRangeException("Pages", "Pages must be a numeric value")
        End If

    End Sub

    Public Sub setNotes(ByVal Notes As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Blank text and text starting with eight zeros are ignored, so such values never reach
        ' sNotes.
        If Not String.IsNullOrWhiteSpace(Notes) AndAlso Not Notes.StartsWith("00000000") Then
            ' The first note is stored as is; each later call appends its cleaned text on a new
            ' line, so calling twice with "A" and "B" gives "A", a line break, then "B".
            If String.IsNullOrWhiteSpace(sNotes) Then
                sNotes = Cleaner.cleanText(Notes, logs, logTemplate)
            Else
                sNotes = sNotes & Environment.NewLine & Cleaner.cleanText(Notes, logs, logTemplate)
            End If
        End If

    End Sub

    Public Sub setConsideration(ByVal Consideration As Decimal, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        ' Zero is accepted; any negative amount, such as -1, throws.
        If IsNumeric(Consideration) AndAlso Consideration >= 0 Then
            dConsideration = Consideration
        Else
            Throw New ArgumentOutOfRangeException("Consideration", "Consideration must be a greater than or equal to zero")
        End If

    End Sub

    Public Sub setFilingFee(ByVal Paid As Decimal, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        ' Any negative fee, such as -0.01, throws even though the message speaks of numeric input;
        ' zero is stored.
        If IsNumeric(Paid) AndAlso Paid >= 0 Then
            dPaid = Paid
        Else
            Throw New ArgumentOutOfRangeException("FilingFee", "Filing fee must be numeric")
        End If
    End Sub

    Public Sub setUCCDesc(ByVal UCCDesc As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        If Not String.IsNullOrEmpty(UCCDesc) Then
            ' Same pattern as setReceivedFrom, with a 40-character limit.
            sUCCDesc = ValidatorUtilities.checkStringForLengthError(UCCDesc, "UCCDesc", 40, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setReleasedBy(ByVal ReleasedBy As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        If Not String.IsNullOrEmpty(ReleasedBy) Then
            ' Same pattern as setReceivedFrom, with a 20-character limit.
            sReleasedBy = ValidatorUtilities.checkStringForLengthError(ReleasedBy, "ReleasedBy", 20, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setFileNumber(ByVal FileNumber As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Unlike most string setters, there is no empty check: an empty string is cleaned and
        ' stored, and the argument must not be Nothing, because .Length is read first.
        If FileNumber.Length > 20 Then
            Throw New ArgumentOutOfRangeException("FileNumber", "FileNumber must be 20 characters or fewer")
        Else
            sFileNumber = Cleaner.cleanText(FileNumber, logs, logTemplate)
        End If

    End Sub

    Public Sub setExempt(ByVal Exempt As Boolean, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        bExempt = Exempt
    End Sub

    Public Sub setCharged(ByVal Charged As Boolean, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        bCharged = Charged
    End Sub

    Public Sub setTitleNumber(ByVal titleNumber As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        If Not String.IsNullOrEmpty(titleNumber) Then
            ' Limit of 10 characters; the logging flag passed to the helper is fixed at True here,
            ' whatever logMessage holds.
            sTitleNumber = ValidatorUtilities.checkStringForLengthError(titleNumber, "TitleNumber", 10, True, logs, logTemplate)
        End If

    End Sub

    Public Sub setCreateDateTime(ByVal CreateDateTime As Date, ByVal sDateFormat As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)

        ' Replaces the construction-time default only with a date on or after 1/1/1753; an earlier
        ' date throws.
        If Not IsNothing(CreateDateTime) Then
            If IsDate(CreateDateTime) AndAlso CreateDateTime >= DateValue("1/1/1753") Then
                dtCreateDateTime = CreateDateTime
            Else
                Throw New ArgumentOutOfRangeException("CreateDateTime", "Invalid create date time")
            End If
        End If

    End Sub

    Public Sub setCreatorID(ByVal CreatorID As Integer)
        iCreatorID = CreatorID
    End Sub

    Public Sub setLastModDateTime(ByVal LastModDateTime As Date, ByVal sDateFormat As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        If Not IsNothing(LastModDateTime) Then
            ' Replaces the construction-time default only with a date on or after 1/1/1753; an
            ' earlier date throws.
            If IsDate(LastModDateTime) AndAlso LastModDateTime >= DateValue("1/1/1753") Then
                dtLastModDateTime = LastModDateTime
            Else
                Throw New ArgumentOutOfRangeException("LastModDateTime", "Invalid last mod date time")
            End If
        End If
    End Sub

    Public Sub setValidatedDate(ByVal ValidatedDate As Date?, ByVal sDateFormat As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        If Not IsNothing(ValidatedDate) Then
            ' Writes the same field as setValidationDate, so whichever of the two runs last
            ' decides the value.
            If IsDate(ValidatedDate) AndAlso ValidatedDate >= DateValue("1/1/1753") Then
                dtValidatedDate = ValidatedDate
            Else
                Throw New ArgumentOutOfRangeException("ValidatedDate", "Invalid validated date")
            End If
        End If
    End Sub

    Public Sub seteRecorded(ByVal value As Boolean, ByRef logs As System.Collections.Generic.List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        ' Only True is ever written, so once set the flag stays True even if a later call passes
        ' False.
        If value = True Then
            bERecorded = True
        End If

    End Sub

    Public Sub setExpirationDate(ByVal ExpirationDate As Date?, ByVal value As String, ByVal d As String, ByRef logs As System.Collections.Generic.List(Of ConversionStorage.Domain.ConversionLog))
        If Not IsNothing(ExpirationDate) Then
            ' Nothing leaves dtExpirationDate unchanged; dates before 1/1/1753 throw. The string
            ' overload of setExpirationDate writes the same field.
            If IsDate(ExpirationDate) AndAlso ExpirationDate >= DateValue("1/1/1753") Then
                dtExpirationDate = ExpirationDate
            Else
                Throw New ArgumentOutOfRangeException("ExpirationDate", "Invalid Expiration date")
            End If

        End If
    End Sub

    Public Sub setMortgageAmount(ByVal MortgageAmount As Decimal, ByVal value As String, ByVal d As String, ByRef logs As System.Collections.Generic.List(Of ConversionStorage.Domain.ConversionLog))
        ' No sign check is made here, so negative amounts are stored, unlike Consideration and the
        ' filing fee.
        If IsNumeric(MortgageAmount) Then
            dMortgageAmount = MortgageAmount
        Else
            ' The entry is built directly rather than from a template, and it reads sDocNumber, so
            ' setDocNumber should run before this setter for the log to name the document.
            Dim l As New ConversionStorage.Domain.ConversionLog With {.DocNumber = sDocNumber, .OriginalValue = MortgageAmount, .Comment = "Mortgage amount must be numeric", .ConversionSection = GlobalMethods.ConversionSections.Documents.ToString, .Type = GlobalMethods.EventType.Invalid_Entry.ToString.Replace("_", " ")}
            logs.Add(l)
            Throw New ArgumentOutOfRangeException("MortgageAmount", "Mortgage amount must be numeric")
        End If
    End Sub
    ''' <summary>
    ''' Sets the value of the instrumentName
    ''' </summary>
    ''' <param name="con">SqlConnection</param>
    ''' <param name="InstrumentName">Given InstrumentName</param>
    ''' <param name="logMessage">Value to determine logging of error</param>
    ''' <param name="logs">Current list of conversion logs</param>
    ''' <param name="logTemplate">Log Template for parameters</param>
    Public Sub setInstrumentName(ByVal con As System.Data.SqlClient.SqlConnection, ByVal InstrumentName As String, ByVal logMessage As Boolean, ByRef logs As System.Collections.Generic.List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        ' The name is stored before the lookup, so it is kept even when no instrument matches.
        sInstName = InstrumentName
        iInst = GlobalMethods.GetInstID(con, InstrumentName)
        ' A lookup result of 0 is treated as not found.
        If iInst = 0 Then
            ' Logging needs logMessage True and both logs and logTemplate present; then iInst
            ' stays 0 and processing continues, otherwise the unknown name throws.
            If logMessage And Not logs Is Nothing And Not logTemplate Is Nothing Then
                Dim fieldName As String = "InstName"
                ConversionLogWriter.logErrorMessages(fieldName, GlobalMethods.EventType.Invalid_Entry.ToString.Replace("_", " "), "Unknown Instrument", "The given instrument name could not be found in the instrument table", InstrumentName, "Unknown (ID: 0)", logs, logTemplate)
            Else
                Throw New ArgumentException("Unknown Instrument: The given instrument name could not be found in the instrument table.", "Instrument")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the value for InstrumentCode
    ''' </summary>
    ''' <param name="con">SqlConnection</param>
    ''' <param name="InstrumentCode">Given Instrument Code</param>
    ''' <param name="logMessage">Value to determine logging of error</param>
    ''' <param name="logs">Current list of conversion logs</param>
    ''' <param name="logTemplate">Log Template for parameters</param>
    Public Sub setInstrumentCode(ByVal con As System.Data.SqlClient.SqlConnection, ByVal InstrumentCode As String, ByVal logMessage As Boolean, ByRef logs As System.Collections.Generic.List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        ' Same flow as setInstrumentName, but the lookup is by code, and it overwrites any ID set
        ' by a name lookup.
        sInstCode = InstrumentCode
        iInst = GlobalMethods.GetInstIDByCode(con, InstrumentCode)
        If iInst = 0 Then
            If logMessage And Not logs Is Nothing And Not logTemplate Is Nothing Then
                Dim fieldName As String = "InstCode"
                ConversionLogWriter.logErrorMessages(fieldName, GlobalMethods.EventType.Invalid_Entry.ToString.Replace("_", " "), "Unknown Instrument", "The given instrument code could not be found in the instrument table", InstrumentCode, "Unknown (ID: 0)", logs, logTemplate)
            Else
                Throw New ArgumentException("Unknown Instrument: The given instrument code could not be found in the instrument table.", "Instrument")
            End If
        End If
    End Sub

    Public Sub setBook(ByVal Book As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        If Not String.IsNullOrEmpty(Book) Then
            ' Book text over 30 characters throws rather than being logged; empty text leaves
            ' sBook unchanged.
            If Book.Length > 30 Then
                Throw New ArgumentOutOfRangeException("Book", "Book must be 30 characters or fewer")
            Else
                sBook = Cleaner.cleanText(Book, logs, logTemplate)
            End If
        End If
    End Sub

    Public Sub setPage(ByVal Page As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        If Not String.IsNullOrEmpty(Page) Then
            ' Page text over 10 characters throws; empty text leaves sPage unchanged.
            If Page.Length > 10 Then
                Throw New ArgumentOutOfRangeException("Page", "Page must be 10 charaters or fewer")
            Else
                sPage = Cleaner.cleanText(Page, logs, logTemplate)
            End If
        End If
    End Sub

    Public Sub setVolume(ByVal Vol As String, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        If Not String.IsNullOrEmpty(Vol) Then
            ' Volume text over 10 characters throws and is stored in sVolCert when accepted; empty
            ' text leaves it unchanged.
            If Vol.Length > 10 Then
                Throw New ArgumentOutOfRangeException("Volume", "Volume must be 10 characters or fewer")
            Else
                sVolCert = Cleaner.cleanText(Vol, logs, logTemplate)
            End If
        End If
    End Sub

    Public Sub setExpirationDate(ByVal expDate As String, ByVal sDateFormat As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
        If Not String.IsNullOrEmpty(expDate) Then
            ' Same conversion as setValidationDate: DateValue reads the text with the current
            ' culture first, then ParseDateTime produces the stored value.
            dtExpirationDate = GlobalMethods.ParseDateTime(DateValue(expDate), sDateFormat, "ExpirationDate", logMessage, Nothing, logs, logTemplate)
        End If
    End Sub

    Public Function Validate(ByRef logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal errorMessageTemplate As ConversionStorage.Domain.ConversionLog) As ConversionStorage.Domain.Document

        ' A record without a document number yields Nothing, so setDocNumber must succeed before
        ' this is called.
        If Not String.IsNullOrEmpty(sDocNumber) AndAlso Not IsNothing(dtRecordDateTime) Then

            Try
                ' The instrument ID and the book, page and volume fields are not part of this
                ' object; they go into ValidateDocInstrument.
                Dim docListEntry As New ConversionStorage.Domain.Document With {.DocNumber = sDocNumber, .DocumentDate = dtDocDate, .RecordDateTime = dtRecordDateTime, _
                     .DepartmentID = iDeptID, .CustomerID = iCustID, _
                     .ReceivedFrom = sReceivedFrom, .ReturnTo = sReturnTo, .ReturnAdd1 = sReturnAdd1, _
                      .ReturnAdd2 = sReturnAdd2, .ReturnCity = sReturnCity, .ReturnState = sReturnState, _
                      .ReturnZip = sReturnZip, .DateReturned = dtDateReturned, .Pages = iPages, .Notes = sNotes, _
                      .Consideration = dConsideration, .UCCDesc = sUCCDesc, .ReleasedBy = sReleasedBy, .FileNumber = sFileNumber, _
                      .TitleNumber = sTitleNumber, .CreateDateTime = dtCreateDateTime, .CreatorID = iCreatorID, .LastModDateTime = dtLastModDateTime, _
                      .LastModID = iLastModID, .ValidatedDate = dtValidatedDate, .Paid = dPaid, .ExpirationDate = dtExpirationDate, _
                      .MortgageAmount = dMortgageAmount, .eRecorded = bERecorded}

                Return docListEntry
            Catch ex As Exception
                ' Any exception while building the object is logged from errorMessageTemplate as
                ' an Exception event, and the caller receives Nothing instead of a thrown error.
                logs.Add(ConversionLogWriter.CreateLogEntry(errorMessageTemplate, "Error Validating Doc", Nothing, Nothing, Nothing, GlobalMethods.EventType.Exception))
                Return Nothing
            End Try
        End If
        ' Reached when sDocNumber is empty; no log entry is written on this path.
        Return Nothing
    End Function

    Public Function ValidateDocInstrument(ByVal d As Integer) As ConversionStorage.Domain.DocumentInstrument

        ' d is the document ID to link to; iInst can be 0 here when an unknown instrument was
        ' logged rather than thrown.
        Dim docInstEntry As New ConversionStorage.Domain.DocumentInstrument With {.DocumentId = d, .InstrumentId = iInst, .Book = sBook, .Page = sPage, .VolCert = sVolCert}
        Return docInstEntry

    End Function

End Class
