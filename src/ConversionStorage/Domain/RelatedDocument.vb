Namespace Global.ConversionStorage.Domain

    Public Class RelatedDocument
        Public Property DocID As Integer
        ''' <summary>
        ''' RelatedDocID is an Integer, so it reads 0 when unset; the related document is also
        ''' described by number and by book and page.
        ''' </summary>
        Public Property RelatedDocID As Integer
        Public Property RelatedDocNumber As String
        Public Property RelatedBook As String
        Public Property RelatedPage As String
    End Class

End Namespace
