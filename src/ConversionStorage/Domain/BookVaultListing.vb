Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' ParentID 0 marks a root folder. Rows go to the BookVault table.
    ''' </summary>
    Public Class BookVaultListing
        Public Property Name As String
        Public Property ParentID As Integer
    End Class

End Namespace
