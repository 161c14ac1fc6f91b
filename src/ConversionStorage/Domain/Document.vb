Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' A converted recorded document. UpdateExistingDocFields merges a new one onto a stored one:
    ''' text replaces only when non-empty, nullable values only when set, CustomerID and Pages only
    ''' when above 0, and eRecorded can only turn True.
    ''' </summary>
    Public Class Document
        ''' <summary>
        ''' ID, DocNumber, DepartmentID and ReceiptID are kept from the stored document on merge;
        ''' GetDocID returns the highest ID for a number within a department.
        ''' </summary>
        Public Property ID As Integer
        Public Property DocNumber As String
        Public Property DepartmentID As Integer
        Public Property DocumentDate As Nullable(Of Date)
        ''' <summary>
        ''' RecordDateTime, LastModDateTime and LastModID are always taken from the new document on
        ''' merge, whatever their values.
        ''' </summary>
        Public Property RecordDateTime As Date
        Public Property CustomerID As Integer
        Public Property ReceiptID As Integer
        Public Property ReceivedFrom As String
        Public Property ReturnTo As String
        Public Property ReturnAdd1 As String
        Public Property ReturnAdd2 As String
        Public Property ReturnCity As String
        Public Property ReturnState As String
        Public Property ReturnZip As String
        Public Property DateReturned As Nullable(Of Date)
        Public Property Pages As Integer
        Public Property Paid As Decimal?
        Public Property Notes As String
        Public Property Consideration As Decimal?
        Public Property UCCDesc As String
        Public Property ReleasedBy As String
        Public Property FileNumber As String
        Public Property TitleNumber As String
        Public Property CreateDateTime As Date
        Public Property CreatorID As Integer
        Public Property LastModDateTime As Date
        Public Property LastModID As Integer
        Public Property ValidatedDate As Nullable(Of Date)
        Public Property ExpirationDate As Nullable(Of Date)
        Public Property MortgageAmount As Decimal?
        Public Property eRecorded As Boolean
    End Class

End Namespace
