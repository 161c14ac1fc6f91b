' Collects a party's document ID, name, grantor or grantee type and sort order, then Validate
' builds a Party from them. Type and sort order stay Nothing unless set, and Validate throws only
' when the document ID is 0.
Imports ConversionStorage.Domain
Public Class PartiesValidator

    Public Enum PartyType
        Grantor = 1
        Grantee = 2
    End Enum


    Private iDocID As Integer = 0
    Private sPartyName As String = String.Empty
    Private tPartyType As PartyType? = Nothing
    Private iSortOrder As Integer? = Nothing

    Public Sub setDocID(ByVal DocID As Integer)
        iDocID = DocID
    End Sub

    Public Sub setPartyName(ByVal PartyName As String, ByVal logMessage As Boolean, ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        ' The name is cleaned here and again inside checkStringForLengthError. Over 70 characters
        ' it is cut to 70 with a log entry when logging is possible, or it throws.
        sPartyName = ValidatorUtilities.checkStringForLengthError(Cleaner.cleanText(PartyName, logs, logTemplate), "PartyName", 70, logMessage, logs, logTemplate)
    End Sub

    Public Sub setPartyType(ByVal PartyType As PartyType)
        tPartyType = PartyType
    End Sub

    Public Sub setSortOrder(ByVal SortOrder As Integer)
        ' Zero and negative values throw; iSortOrder stays Nothing until a positive value is set.
        If SortOrder > 0 Then
            iSortOrder = SortOrder
        Else
            Throw New ArgumentException("SortOrder needs to be positive: " & SortOrder)
        End If

    End Sub

    Public Function Validate() As Party
        If iDocID = 0 Then
            Throw New ArgumentException("DocID needs to be set to a value")
        Else
            Return New Party() With {.DocumentID = iDocID, _
                                     .PartyName = sPartyName, _
                                     .PartyType = tPartyType, _
                                     .SortOrder = iSortOrder}
        End If

    End Function
End Class
