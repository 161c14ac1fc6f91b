Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' Credit and Debit are Boolean, so they are always written, as False when they were never set.
    ''' String properties left at Nothing become NULL in Customers.
    ''' </summary>
    Public Class Customer
        Public Property CustName As String
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property Phone As String
        Public Property Fax As String
        Public Property EMail As String
        Public Property Contact As String
        Public Property Credit As Boolean
        Public Property Debit As Boolean
        Public Property ExternalID As String
    End Class

End Namespace
