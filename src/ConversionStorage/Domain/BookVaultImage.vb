Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' There is no ID property, so every property is written as a column of BookVaultImages.
    ''' </summary>
    Public Class BookVaultImage
        Public Property BookVaultListingID As Integer
        Public Property PageNumber As Integer
        Public Property FileName As String
        Public Property RelativePath As String
    End Class

End Namespace
