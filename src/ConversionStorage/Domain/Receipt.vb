Namespace Global.ConversionStorage.Domain

    Public Class Receipt
        Public Property ReceiptNumber As String
        Public Property ReceiptDateTime As Date
        Public Property CreateDateTime As Date
        ''' <summary>
        ''' Amount is a plain Decimal, so it is 0 rather than unset, unlike the nullable
        ''' Document.Paid.
        ''' </summary>
        Public Property Amount As Decimal
    End Class

End Namespace
