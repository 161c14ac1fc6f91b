Imports ConversionStorage.Domain

''' <summary>
''' Builds one Customer. The caller cleans every value before it is set and passes no log list,
''' so an overlong value cannot be truncated and logged: it throws ArgumentOutOfRangeException,
''' and the caller logs the exception and skips the customer.
''' </summary>
Public Class CustomersValidator

#Region "Properties"

    Private sName As String = String.Empty
    Private sAddress1 As String = String.Empty
    Private sAddress2 As String = String.Empty
    Private sCity As String = String.Empty
    Private sState As String = String.Empty
    Private sZip As String = String.Empty
    Private sPhone As String = String.Empty
    Private sFax As String = String.Empty
    Private sEMail As String = String.Empty
    Private sContact As String = String.Empty
    Private bCredit As Boolean = False
    Private bDebit As Boolean = False
    Private sExternalID As String = String.Empty

#End Region

#Region "Setters"

    ''' <summary>
    ''' The customer name is required and limited to 70 characters, the same as a party name.
    ''' Nothing or an empty string throws.
    ''' </summary>
    Public Sub setName(ByVal Name As String)
        If String.IsNullOrEmpty(Name) Then
            Throw New ArgumentNullException("CustName", "The customer name cannot be empty")
        End If
        sName = ValidatorUtilities.checkStringForLengthError(Name, "CustName", 70, False)
    End Sub

    ''' <summary>
    ''' Address lines and city take up to 50 characters, like a document's return address. Nothing
    ''' or an empty string leaves the field empty.
    ''' </summary>
    Public Sub setAddress1(ByVal Address1 As String)
        If Not String.IsNullOrEmpty(Address1) Then
            sAddress1 = ValidatorUtilities.checkStringForLengthError(Address1, "Address1", 50, False)
        End If
    End Sub

    Public Sub setAddress2(ByVal Address2 As String)
        If Not String.IsNullOrEmpty(Address2) Then
            sAddress2 = ValidatorUtilities.checkStringForLengthError(Address2, "Address2", 50, False)
        End If
    End Sub

    Public Sub setCity(ByVal City As String)
        If Not String.IsNullOrEmpty(City) Then
            sCity = ValidatorUtilities.checkStringForLengthError(City, "City", 50, False)
        End If
    End Sub

    ''' <summary>
    ''' The state is a two-letter code; a longer value throws.
    ''' </summary>
    Public Sub setState(ByVal State As String)
        If Not String.IsNullOrEmpty(State) Then
            sState = ValidatorUtilities.checkStringForLengthError(State, "State", 2, False)
        End If
    End Sub

    ''' <summary>
    ''' Up to 10 characters, enough for "12345-6789".
    ''' </summary>
    Public Sub setZip(ByVal Zip As String)
        If Not String.IsNullOrEmpty(Zip) Then
            sZip = ValidatorUtilities.checkStringForLengthError(Zip, "Zip", 10, False)
        End If
    End Sub

    ''' <summary>
    ''' Phone and fax numbers take up to 20 characters.
    ''' </summary>
    Public Sub setPhone(ByVal Phone As String)
        If Not String.IsNullOrEmpty(Phone) Then
            sPhone = ValidatorUtilities.checkStringForLengthError(Phone, "Phone", 20, False)
        End If
    End Sub

    Public Sub setFax(ByVal Fax As String)
        If Not String.IsNullOrEmpty(Fax) Then
            sFax = ValidatorUtilities.checkStringForLengthError(Fax, "Fax", 20, False)
        End If
    End Sub

    ''' <summary>
    ''' Up to 100 characters. The address is not checked for form.
    ''' </summary>
    Public Sub setEMail(ByVal EMail As String)
        If Not String.IsNullOrEmpty(EMail) Then
            sEMail = ValidatorUtilities.checkStringForLengthError(EMail, "EMail", 100, False)
        End If
    End Sub

    Public Sub setContact(ByVal Contact As String)
        If Not String.IsNullOrEmpty(Contact) Then
            sContact = ValidatorUtilities.checkStringForLengthError(Contact, "Contact", 50, False)
        End If
    End Sub

    Public Sub setCredit(ByVal Credit As Boolean)
        bCredit = Credit
    End Sub

    Public Sub setDebit(ByVal Debit As Boolean)
        bDebit = Debit
    End Sub

    ''' <summary>
    ''' The source customer code, which documents use to find their customer. Up to 20
    ''' characters.
    ''' </summary>
    Public Sub setExternalID(ByVal ExternalID As String)
        If Not String.IsNullOrEmpty(ExternalID) Then
            sExternalID = ValidatorUtilities.checkStringForLengthError(ExternalID, "ExternalID", 20, False)
        End If
    End Sub

#End Region

#Region "Validate"

    ''' <summary>
    ''' Only the name is required; without it an ArgumentException is thrown. Never returns
    ''' Nothing.
    ''' </summary>
    Public Function Validate() As Customer
        If String.IsNullOrEmpty(sName) Then
            Throw New ArgumentException("CustName needs to be set to a value")
        End If

        Return New Customer() With {.CustName = sName, .Address1 = sAddress1, .Address2 = sAddress2, _
                                    .City = sCity, .State = sState, .Zip = sZip, .Phone = sPhone, _
                                    .Fax = sFax, .EMail = sEMail, .Contact = sContact, _
                                    .Credit = bCredit, .Debit = bDebit, .ExternalID = sExternalID}
    End Function

#End Region

End Class
