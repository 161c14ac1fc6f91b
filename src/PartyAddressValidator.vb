' Gathers a party's ID and address lines, checks each length as it is set and builds a
' PartyAddress in Validate. Unlike the other validators, these setters neither clean, truncate nor
' log. A value over its limit throws ArgumentOutOfRangeException at once, and Nothing is accepted
' and stored, replacing the empty-string default. Validate needs a nonzero party ID and copies the
' stored values as they are.
Imports ConversionStorage.Domain
Public Class PartyAddressValidator

#Region "Constructor"
    Public Enum Field
        PartyID
        Address1
        Address2
        City
        State
        Zip
    End Enum

#End Region

#Region "Properties"

    Private iPartyID As Integer = 0
    Private sAddress1 As String = ""
    Private sAddress2 As String = ""
    Private sCity As String = ""
    Private sState As String = ""
    Private sZip As String = ""

#End Region

#Region "Setters"

    Public Sub setPartyID(ByVal PartyID As Integer)
        ' Nothing compared with an Integer means 0, so only a zero ID is rejected.
        If PartyID = Nothing Then
            Throw New ArgumentNullException
        End If
        iPartyID = PartyID

    End Sub

    Public Sub setAddress1(ByVal Address1 As String)
        ' A Nothing address is stored as is, so the resulting Address1 may be Nothing rather than
        ' an empty string.
        If Address1 Is Nothing Then
            sAddress1 = Address1
        Else
            ' Up to 50 characters pass, including an empty string; 51 throw.
            If Address1.Length > 50 Then
                Throw New ArgumentOutOfRangeException("Address1", "The Address1 has to be 50 characters or less")
            Else
                sAddress1 = Address1
            End If
        End If

    End Sub

    Public Sub setAddress2(ByVal Address2 As String)
        If Address2 Is Nothing Then
            sAddress2 = Address2
        Else
            If Address2.Length > 50 Then
                Throw New ArgumentOutOfRangeException("Address2", "The Address2 has to be 50 characters or less")
            Else
                sAddress2 = Address2
            End If
        End If

    End Sub

    Public Sub setCity(ByVal City As String)
        If City Is Nothing Then
            sCity = City
        Else
            If City.Length > 50 Then
                Throw New ArgumentOutOfRangeException("City", "The City has to be 50 characters or less")
            Else
                sCity = City
            End If
        End If

    End Sub

    Public Sub setState(ByVal State As String)
        If State Is Nothing Then
            sState = State
        Else
            ' Anything other than exactly two characters throws: "TX" passes, while an empty
            ' string or "Texas" does not.
            If State.Length <> 2 Then
                Throw New ArgumentOutOfRangeException("State", "The State has to be 2 characters")
            Else
                sState = State
            End If
        End If

    End Sub

    Public Sub setZip(ByVal Zip As String)
        If Zip Is Nothing Then
            sZip = Zip
        Else
            ' At most 10 characters, so a 10-character value such as "12345-6789" passes.
            If Zip.Length > 10 Then
                Throw New ArgumentOutOfRangeException("Zip", "The Zip has to be 10 characters or less")
            Else
                sZip = Zip
            End If
        End If

    End Sub

#End Region

    Public Function Validate(ByVal docID As Integer, ByVal docNum As String) As PartyAddress
        ' Fails when setPartyID was never called, because iPartyID still holds its initial 0.
        If iPartyID = 0 Then
            Throw New NullReferenceException("The PartyID cannot be null")
        Else
            Dim address As PartyAddress
            address = New PartyAddress()
            address.PartyID = iPartyID
            address.Address1 = sAddress1
            address.Address2 = sAddress2
            address.City = sCity
            address.State = sState
            address.Zip = sZip
            Return address
        End If
    End Function
End Class
