Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' Every property is written as a column of the ConversionKeys table, and properties left at
    ''' Nothing become NULL.
    ''' </summary>
    Public Class ConversionKey
        Public Property DocID As Integer
        Public Property DocumentID As String
        Public Property Department As String
        Public Property AttachmentID As String
    End Class

End Namespace
