Imports ConversionStorage.Domain

''' <summary>
''' Builds the BirthAndDeath record that goes with a birth or death document: the person's name,
''' birth and death dates, city and county, the parents' names and the record type. The document
''' ID may be 0 when the document insert failed; the record is still built.
''' </summary>
Public Class BirthAndDeathValidator

#Region "Properties"

    ''' <summary>
    ''' The earliest value SQL Server's datetime type can hold.
    ''' </summary>
    Private Shared ReadOnly MIN_SQL_DATE As Date = New Date(1753, 1, 1)

    Private iDocID As Integer = 0
    Private sRecordType As String = String.Empty
    Private sFirstName As String = String.Empty
    Private sMiddleName As String = String.Empty
    Private sLastName As String = String.Empty
    Private dtBirthDate As Date? = Nothing
    Private dtDeathDate As Date? = Nothing
    Private sCity As String = String.Empty
    Private sCounty As String = String.Empty
    Private sMotherName As String = String.Empty
    Private sFatherName As String = String.Empty

#End Region

#Region "Setters"

    ''' <summary>
    ''' 0 is accepted (the document was not inserted); a negative ID throws.
    ''' </summary>
    Public Sub setDocID(ByVal DocID As Integer)
        If DocID >= 0 Then
            iDocID = DocID
        Else
            Throw New ArgumentOutOfRangeException("DocID", "DocID cannot be a negative number")
        End If
    End Sub

    ''' <summary>
    ''' "Birth" or "Death". The type is required and limited to 20 characters; Nothing or an empty
    ''' string throws.
    ''' </summary>
    Public Sub setRecordType(ByVal RecordType As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If String.IsNullOrEmpty(RecordType) Then
            Throw New ArgumentNullException("RecordType", "The record type cannot be empty")
        End If
        sRecordType = ValidatorUtilities.checkStringForLengthError(RecordType, "RecordType", 20, logMessage, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Name parts take up to 50 characters each; longer ones are truncated and logged when logging
    ''' is possible, otherwise they throw. Nothing or an empty string leaves the part empty, which
    ''' is what a one-word name gives for first and middle name.
    ''' </summary>
    Public Sub setFirstName(ByVal FirstName As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If Not String.IsNullOrEmpty(FirstName) Then
            sFirstName = ValidatorUtilities.checkStringForLengthError(FirstName, "FirstName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setMiddleName(ByVal MiddleName As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If Not String.IsNullOrEmpty(MiddleName) Then
            sMiddleName = ValidatorUtilities.checkStringForLengthError(MiddleName, "MiddleName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setLastName(ByVal LastName As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If Not String.IsNullOrEmpty(LastName) Then
            sLastName = ValidatorUtilities.checkStringForLengthError(LastName, "LastName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' Parents' names are whole names and take up to 150 characters.
    ''' </summary>
    Public Sub setMotherName(ByVal MotherName As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If Not String.IsNullOrEmpty(MotherName) Then
            sMotherName = ValidatorUtilities.checkStringForLengthError(MotherName, "MotherName", 150, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setFatherName(ByVal FatherName As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If Not String.IsNullOrEmpty(FatherName) Then
            sFatherName = ValidatorUtilities.checkStringForLengthError(FatherName, "FatherName", 150, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' City and county take up to 50 characters each.
    ''' </summary>
    Public Sub setCity(ByVal City As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If Not String.IsNullOrEmpty(City) Then
            sCity = ValidatorUtilities.checkStringForLengthError(City, "City", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setCounty(ByVal County As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If Not String.IsNullOrEmpty(County) Then
            sCounty = ValidatorUtilities.checkStringForLengthError(County, "County", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' A date on or after 1/1/1753 is stored as given. An earlier one, including the
    ''' Date.MinValue that ParseDateTime returns for unreadable text, is replaced by defaultDate
    ''' and logged. With no defaultDate the birth date stays empty (and is logged). A defaultDate
    ''' that cannot be read throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub setBirthDate(ByVal BirthDate As Date, ByVal sDateFormat As String, ByVal defaultDate As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        dtBirthDate = resolveDate("BirthDate", BirthDate, sDateFormat, defaultDate, logMessage, logs, logTemplate)
    End Sub

    ''' <summary>
    ''' Same rules as the birth date.
    ''' </summary>
    Public Sub setDeathDate(ByVal DeathDate As Date, ByVal sDateFormat As String, ByVal defaultDate As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        dtDeathDate = resolveDate("DeathDate", DeathDate, sDateFormat, defaultDate, logMessage, logs, logTemplate)
    End Sub

#End Region

#Region "Validate"

    ''' <summary>
    ''' Only the record type is required; without it an ArgumentException is thrown. Never returns
    ''' Nothing. Unset names, city and county go out as empty strings, unset dates as Nothing.
    ''' </summary>
    Public Function Validate() As BirthAndDeath
        If String.IsNullOrEmpty(sRecordType) Then
            Throw New ArgumentException("RecordType needs to be set to a value")
        End If

        Return New BirthAndDeath() With {.DocID = iDocID, .RecordType = sRecordType, _
                                         .FirstName = sFirstName, .MiddleName = sMiddleName, .LastName = sLastName, _
                                         .BirthDate = dtBirthDate, .DeathDate = dtDeathDate, _
                                         .City = sCity, .County = sCounty, _
                                         .MotherName = sMotherName, .FatherName = sFatherName}
    End Function

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Returns inputDate when SQL Server can store it, otherwise the default date. The default is
    ''' read with sDateFormat, or with the date part of it (the text before the first space), so
    ''' "18000101" is read under "yyyyMMdd HHmm" as well as under "yyyyMMdd".
    ''' </summary>
    Private Function resolveDate(ByVal fieldName As String, ByVal inputDate As Date, ByVal sDateFormat As String, ByVal defaultDate As String, ByVal logMessage As Boolean, ByRef logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog) As Date?
        If inputDate >= MIN_SQL_DATE Then
            Return inputDate
        End If

        Dim originalValue As String = If(inputDate = Date.MinValue, String.Empty, inputDate.ToString(System.Globalization.CultureInfo.InvariantCulture))

        If String.IsNullOrEmpty(defaultDate) Then
            If logMessage Then
                ConversionLogWriter.logErrorMessages(fieldName, GlobalMethods.EventType.Invalid_Entry.ToString.Replace("_", " "), "Invalid Date", fieldName & " is missing or before 1/1/1753, leaving it empty", originalValue, String.Empty, logs, logTemplate)
            End If
            Return Nothing
        End If

        Dim formats As New List(Of String)
        If Not String.IsNullOrEmpty(sDateFormat) Then
            formats.Add(sDateFormat)
            If sDateFormat.Contains(" ") Then
                formats.Add(sDateFormat.Substring(0, sDateFormat.IndexOf(" ")))
            End If
        End If

        Dim parsedDefault As Date
        If formats.Count = 0 OrElse Not DateTime.TryParseExact(defaultDate, formats.ToArray(), System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, parsedDefault) Then
            Throw New ArgumentOutOfRangeException(fieldName, "Invalid default date: " & defaultDate)
        End If

        If logMessage Then
            ConversionLogWriter.logErrorMessages(fieldName, GlobalMethods.EventType.Invalid_Entry.ToString.Replace("_", " "), "Invalid Date", fieldName & " is missing or before 1/1/1753, using default date", originalValue, defaultDate, logs, logTemplate)
        End If
        Return parsedDefault
    End Function

#End Region

End Class
