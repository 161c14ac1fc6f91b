Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' An image page belonging to the historical index listing identified by IndexListingID.
    ''' </summary>
    Public Class HistoricalIndexImage
        Public Property IndexListingID As Integer
        Public Property PageNumber As Integer
        Public Property FileName As String
        Public Property RelativePath As String
    End Class

End Namespace
