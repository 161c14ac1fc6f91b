Namespace Global.ConversionStorage.Domain

    Public Class Legal
        Public Property DocID As Integer
        Public Property Notes As String
        ''' <summary>
        ''' getLegalSort returns the document's highest LegalSort, or 0 when it has none.
        ''' </summary>
        Public Property LegalSort As Integer
    End Class

End Namespace
