Namespace Global.ConversionStorage.Domain

    Public Class Party
        Public Property DocumentID As Integer
        Public Property PartyName As String
        Public Property PartyType As Integer?
        ''' <summary>
        ''' GetPartySort returns the highest SortOrder among a document's parties of one PartyType.
        ''' </summary>
        Public Property SortOrder As Integer?
    End Class

End Namespace
