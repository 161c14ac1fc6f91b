' Collects a subdivision's name, code, description and city ID, then Validate builds a Subdivision
' from them. Each string setter has two overloads. The short one forwards False and Nothing to the
' long one, so overlong input there always throws. The long one cuts the value to its limit and
' appends a Truncation ConversionLog when logMessage is True and both logs and logTemplate are
' given. These setters build the log entry themselves and do not clean the text, unlike
' ValidatorUtilities.checkStringForLengthError. Validate performs no checks of its own; unset
' strings are empty and CityID is 0.
Imports ConversionStorage.Domain

Public Class SubdivisionsValidator

#Region "Constructor"

    Public Enum Field
        CityID
        SubdivisionName
        SubCode
        Twp
        Rge
        Sec
        Condo
        JurisdictionID
        Description
    End Enum

#End Region

#Region "Properties"

    Private iCityID As Integer = 0
    Private sSubdivisionName As String = String.Empty
    Private sSubCode As String = String.Empty
    Private sTwp As String = ""
    Private sRge As String = ""
    Private sSec As String = ""
    Private bCondo As Boolean = False
    Private iJurisdictionId As Integer = 0
    Private sDescription As String = String.Empty

#End Region

#Region "Setters"

    Public Sub setCityID(ByVal CityID As Integer)
        ' Zero is accepted; only negative city IDs throw.
        If CityID >= 0 Then
            iCityID = CityID
        Else
            Throw New ArgumentOutOfRangeException("CityID", "CityID cannot be a negative number")
        End If

    End Sub

    Public Sub setSubdivisionName(ByVal SubdivisionName As String)
        setSubdivisionName(SubdivisionName, False, Nothing, Nothing)
    End Sub

    Public Sub setSubdivisionName(ByVal SubdivisionName As String, ByVal logMessage As Boolean, ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        ' Length is read directly, so a Nothing name raises NullReferenceException rather than the
        ' ArgumentException below.
        If SubdivisionName.Length > 70 Then
            ' And evaluates all three tests; truncation needs every one to hold, otherwise the
            ' overlong value throws.
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                ' An 85-character name is stored as its first 70 characters, and the log records
                ' both the 85-character original and the 70-character result.
                sSubdivisionName = SubdivisionName.Substring(0, 70)
                ' DocNumber and ConversionSection come from logTemplate, so the entry is tied to
                ' the document being converted.
                logs.Add(New ConversionLog() With {
                               .DocNumber = logTemplate.DocNumber,
                               .ConversionSection = logTemplate.ConversionSection,
                               .Type = GlobalMethods.EventType.Truncation,
                               .Comment = "Truncating Subdivision Name",
                               .Exception = "Subdivision Name value is longer than 70 characters, truncating this value",
                               .OriginalValue = SubdivisionName,
                               .NewValue = sSubdivisionName
                            })
            Else
                ' This is a plain ArgumentException, so code catching only
                ' ArgumentOutOfRangeException, which the description setter throws, will not catch
                ' it.
                Throw New ArgumentException("Subdivision Name value is longer than 70 characters", "SubdivisionName")
            End If
        Else
            sSubdivisionName = SubdivisionName
        End If
    End Sub

    Public Sub setSubdivisionCode(ByVal SubdivisionCode As String)
        setSubdivisionCode(SubdivisionCode, False, Nothing, Nothing)
    End Sub

    Public Sub setSubdivisionCode(ByVal SubdivisionCode As String, ByVal logMessage As Boolean, ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If SubdivisionCode.Length > 10 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                ' A 14-character code keeps its first 10 characters.
                sSubCode = SubdivisionCode.Substring(0, 10)
                logs.Add(New ConversionLog() With {
                               .DocNumber = logTemplate.DocNumber,
                               .ConversionSection = logTemplate.ConversionSection,
                               .Type = GlobalMethods.EventType.Truncation,
                               .Comment = "Truncating Subdivision Code",
                               .Exception = "Subdivision Code value is longer than 10 characters, truncating this value",
                               .OriginalValue = SubdivisionCode,
                               .NewValue = sSubCode
                            })
            Else
                Throw New ArgumentException("Subdivision Code value is longer than 10 characters", "SubdivisionCode")
            End If
        Else
            sSubCode = SubdivisionCode
        End If
    End Sub

    Public Sub setSubdivisionDescription(ByVal SubdivisionDescription As String)
        setSubdivisionDescription(SubdivisionDescription, False, Nothing, Nothing)
    End Sub

    Public Sub setSubdivisionDescription(ByVal SubdivisionDescription As String, ByVal logMessage As Boolean, ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        ' Descriptions allow 50 characters, so a 60-character one keeps its first 50 when logging
        ' is possible.
        If SubdivisionDescription.Length > 50 Then
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                sDescription = SubdivisionDescription.Substring(0, 50)
                logs.Add(New ConversionLog() With {
                               .DocNumber = logTemplate.DocNumber,
                               .ConversionSection = logTemplate.ConversionSection,
                               .Type = GlobalMethods.EventType.Truncation,
                               .Comment = "Truncating Subdivision Description",
                               .Exception = "Subdivision Description value is longer than 50 characters, truncating this value",
                               .OriginalValue = SubdivisionDescription,
                               .NewValue = sDescription
                            })
            Else
                ' Unlike the name and code setters, this throws ArgumentOutOfRangeException.
                Throw New ArgumentOutOfRangeException("SubdivisionDescription", "Subdivision Description value is longer than 50 characters")
            End If
        Else
            sDescription = SubdivisionDescription
        End If
    End Sub
#End Region

#Region "Validate"
    Public Function Validate() As Subdivision
        Dim subdivision As Subdivision
        Try
            subdivision = New Subdivision() With {.Name = sSubdivisionName, .Code = sSubCode, .Description = sDescription, .CityID = iCityID}
            Return subdivision
        Catch ex As ArgumentOutOfRangeException
            ' Throw rethrows the same exception unchanged, so callers see it as if there were no
            ' Try.
            Throw
        End Try
    End Function
#End Region
End Class
