' Gathers the details of one person recorded on a marriage license, such as a witness or
' officiant, through setter calls, then Validate turns them into a MarriageWitness. Text setters
' skip null or empty input and otherwise pass the value through
' ValidatorUtilities.checkStringForLengthError, which cleans it and truncates with a log entry or
' throws when it is over the limit. setLicenseID must run with a nonzero value first, or Validate
' throws. Validate returns Nothing, not an object, when no name, first name, last name or title
' was set, so callers must check the result before using it.
Imports ConversionStorage.Domain
Public Class MarriageWitnessesValidator

#Region "Constructors/ Destructors"
    Public Sub New()

    End Sub
#End Region

#Region "Properties"
    Private WitnessID As Integer? = Nothing
    Private LicenseID As Integer = 0
    Private Name As String = ""
    Private FirstName As String = ""
    Private LastName As String = ""
    ''' <summary>
    ''' Stays None (0) unless setWitnessType is called with another member.
    ''' </summary>
    Private WitnessType As Type = Type.None
    Private Title As String = ""
    Private County As String = ""
    Private Street As String = ""
    Private City As String = ""
    Private defaultState As Integer = Nothing
    Private State As Integer = 0
    Private Zip As String = ""
    Private Credentials As String = ""
    Private TelephoneNumber As String = ""


    ''' <summary>
    ''' None is 0, the same as Nothing, so it is the default for WitnessType and the one member
    ''' setWitnessType refuses.
    ''' </summary>
    Enum Type
        None = 0
        Witness = 1
        Bride = 2
        [Default] = 3
        Officient = 4
    End Enum
#End Region

#Region "Setter Methods"
    Public Sub setLicenseID(ByVal iLicenseID As Integer)
        ' Nothing compared with an Integer means 0, so a zero license ID throws
        ' ArgumentNullException; negative IDs are stored.
        If iLicenseID = Nothing Then
            Throw New ArgumentNullException
        End If
        LicenseID = iLicenseID
    End Sub


    Public Sub setWitnessType(ByVal type As Type)
        ' Passing Type.None throws, because None has the value 0 that this comparison tests for.
        If type = Nothing Then
            Throw New ArgumentNullException
        End If
        WitnessType = type
    End Sub

    Public Sub setFirstName(ByVal sFirstName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sFirstName) Then
            ' Names, title, street and city allow 100 characters, county 50 and zip 20. A
            ' 120-character first name becomes 100 characters with a log entry, or throws if
            ' logging is off or logs or logTemplate is missing.
            FirstName = ValidatorUtilities.checkStringForLengthError(sFirstName, "WitnessFirstName", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setLastName(ByVal sLastName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sLastName) Then
            LastName = ValidatorUtilities.checkStringForLengthError(sLastName, "WitnessLastName", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    ''' <summary>
    ''' The full name goes into Name and is logged under the field name WitnessName.
    ''' </summary>
    Public Sub setFullName(ByVal sName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sName) Then
            Name = ValidatorUtilities.checkStringForLengthError(sName, "WitnessName", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setCounty(ByVal sCounty As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sCounty) Then
            County = ValidatorUtilities.checkStringForLengthError(sCounty, "WitnessCounty", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setTitle(ByVal sTitle As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sTitle) Then
            Title = ValidatorUtilities.checkStringForLengthError(sTitle, "WitnessTitle", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setStreet(ByVal sStreet As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sStreet) Then
            Street = ValidatorUtilities.checkStringForLengthError(sStreet, "WitnessStreet", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setCity(ByVal sCity As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sCity) Then
            City = ValidatorUtilities.checkStringForLengthError(sCity, "WitnessCity", 100, logMessage, logs, logTemplate)
        End If
    End Sub


    Public Sub setState(ByVal iState As Integer, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' Any integer passed, including 0, is stored in State.
        If Not IsNothing(iState) Then
            State = iState
        Else
            State = 0
        End If
    End Sub

    Public Sub setZip(ByVal sZip As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sZip) Then
            Zip = ValidatorUtilities.checkStringForLengthError(sZip, "WitnessZip", 20, logMessage, logs, logTemplate)
        End If
    End Sub


#End Region

#Region "Verify"
    Public Function Validate() As MarriageWitness
        ' Fails when setLicenseID was never called, as LicenseID then still holds 0.
        If LicenseID = Nothing Then
            Throw New NullReferenceException("The LicenseID cannot be null")
        End If

        ' Any one of the four name-like fields is enough: a record with only a title is returned,
        ' while one with only a county and street gives Nothing. Or evaluates every operand, which
        ' is harmless here.
        If Not String.IsNullOrEmpty(Name) Or Not String.IsNullOrEmpty(FirstName) Or Not String.IsNullOrEmpty(LastName) Or Not String.IsNullOrEmpty(Title) Then
            Dim witness As New MarriageWitness()
            witness.LicenseID = LicenseID
            witness.Type = WitnessType
            witness.FirstName = FirstName
            witness.LastName = LastName
            witness.Name = Name
            witness.CredentialsRecorded = Credentials
            witness.Street = Street
            witness.City = City
            witness.State = State
            witness.Zip = Zip
            witness.Title = Title
            witness.County = County
            witness.TelephoneNumber = TelephoneNumber
            Return witness
        End If

        Return Nothing
    End Function
#End Region

End Class
