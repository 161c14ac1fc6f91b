' Gathers the fields of one parent of a marriage party through separate setter calls and then, in
' Validate, copies them into a new MarriagePartyParent. Text setters ignore null or empty input
' and keep the field's earlier value. Anything else goes through
' ValidatorUtilities.checkStringForLengthError, which cleans it and then either truncates it with
' a log entry or throws when it exceeds the field's limit. The birthplace and state setters store
' the integer as given. Setters may run in any order, but setPartyID must receive a nonzero value
' before Validate is called, or Validate throws. Because empty input never clears a field, a
' reused instance keeps values from earlier calls.
Imports ConversionStorage.Domain
Imports System.Data.SqlClient

Public Class MarriagePartyParentsValidator

#Region "Constructors/ Destructors"
    Public Sub New()

    End Sub
#End Region

#Region "Properties"
    Private ParentID As Integer = 0
    Private PartyID As Integer = 0
    Private partyParentType As Integer = 0
    Private FirstName As String = ""
    Private MiddleName As String = ""
    Private LastName As String = ""
    Private FullName As String = ""
    Private MaidenName As String = ""
    ''' <summary>
    ''' Nothing assigned to an Integer is 0, so POB starts at 0 until setPOB runs.
    ''' </summary>
    Private defaultPOB As Integer = Nothing
    Private POB As Integer = defaultPOB
    Private POBText As String = String.Empty
    Private Location As String = ""
    Private Address As String = ""
    Private City As String = ""
    ''' <summary>
    ''' As with defaultPOB, this is 0, so State starts at 0.
    ''' </summary>
    Private defaultState As Integer = Nothing
    Private State As Integer = defaultState
    Private Zip As String = ""


    ''' <summary>
    ''' Validate copies the chosen member into the result's Type as its number (Father 1, Mother 2,
    ''' Guardian 3); no member equals 0, so setType accepts each of them.
    ''' </summary>
    Enum Type
        Mother = 2
        Father = 1
        Guardian = 3
    End Enum
#End Region

#Region "Setter Methods"
    Public Sub setPartyID(ByVal iPartyID As Integer)
        ' Comparing an Integer with Nothing tests for 0, so only a zero ID throws here; negative
        ' IDs are stored.
        If iPartyID = Nothing Then
            Throw New ArgumentNullException
        End If
        PartyID = iPartyID
    End Sub


    Public Sub setType(ByVal type As Type)
        ' Nothing here also means 0, which no declared member holds; partyParentType stays 0 if
        ' setType is never called.
        If type = Nothing Then
            Throw New ArgumentNullException
        End If
        partyParentType = type
    End Sub

    Public Sub setFirstName(ByVal sFirstName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sFirstName) Then
            ' Names are limited to 50 characters. A 62-character first name becomes its first 50
            ' characters plus a Truncation log when logMessage is True and both logs and
            ' logTemplate are given; otherwise it throws ArgumentOutOfRangeException.
            FirstName = ValidatorUtilities.checkStringForLengthError(sFirstName, "ParentFirstName", 50, logMessage, logs, logTemplate)
        End If
    End Sub


    Public Sub setMiddleName(ByVal sMiddleName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sMiddleName) Then
            MiddleName = ValidatorUtilities.checkStringForLengthError(sMiddleName, "ParentMiddeName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setLastName(ByVal sLastName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sLastName) Then
            LastName = ValidatorUtilities.checkStringForLengthError(sLastName, "ParentLastName", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setFullName(ByVal sFullName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sFullName) Then
            ' Full name and address allow 150 characters, maiden name 100 and zip 20; the other
            ' text fields allow 50.
            FullName = ValidatorUtilities.checkStringForLengthError(sFullName, "ParentFullName", 150, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setMaidenName(ByVal sMaidenName As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sMaidenName) Then
            MaidenName = ValidatorUtilities.checkStringForLengthError(sMaidenName, "ParentMaidenName", 100, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setPOB(ByVal iPOB As Integer, ByVal con As SqlConnection, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        ' Any integer passed, including 0, is stored in POB.
        If Not IsNothing(iPOB) Then
            POB = iPOB
        Else
            POB = 0
        End If
    End Sub

    Public Sub setLocation(ByVal sLocation As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sLocation) Then
            Location = ValidatorUtilities.checkStringForLengthError(sLocation, "ParentLocation", 50, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setAddress(ByVal sAddress As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sAddress) Then
            Address = ValidatorUtilities.checkStringForLengthError(sAddress, "ParentAddress", 150, logMessage, logs, logTemplate)
        End If
    End Sub

    Public Sub setCity(ByVal sCity As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sCity) Then
            City = ValidatorUtilities.checkStringForLengthError(sCity, "ParentCity", 50, logMessage, logs, logTemplate)
        End If
    End Sub


    Public Sub setState(ByVal iState As Integer, ByVal con As SqlConnection, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not IsNothing(iState) Then
            State = iState
        Else
            State = 0
        End If
    End Sub

    Public Sub setZip(ByVal sZip As String, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing)
        If Not String.IsNullOrEmpty(sZip) Then
            Zip = ValidatorUtilities.checkStringForLengthError(sZip, "ParentZip", 20, logMessage, logs, logTemplate)
        End If
    End Sub


#End Region

#Region "Verify"
    Public Function Validate() As MarriagePartyParent
        ' Fails when setPartyID was never called, since PartyID then still holds its initial 0.
        If PartyID = Nothing Then
            Throw New NullReferenceException("The PartyID cannot be null")
        End If

        ' A new object is built on each call and the validator's fields are left as they are, so
        ' repeated calls return equal copies.
        Dim marriagePartyParent As New MarriagePartyParent()
        marriagePartyParent.PartyID = PartyID
        marriagePartyParent.Type = partyParentType
        marriagePartyParent.FirstName = FirstName
        marriagePartyParent.MiddleName = MiddleName
        marriagePartyParent.LastName = LastName
        marriagePartyParent.FullName = FullName
        marriagePartyParent.MaidenName = MaidenName
        marriagePartyParent.POB = POB
        marriagePartyParent.Location = Location
        marriagePartyParent.Address = Address
        marriagePartyParent.City = City
        marriagePartyParent.State = State
        marriagePartyParent.Zip = Zip
        Return marriagePartyParent
    End Function
#End Region

End Class
