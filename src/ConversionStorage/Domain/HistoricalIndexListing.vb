Namespace Global.ConversionStorage.Domain

    Public Class HistoricalIndexListing
        Public Property Name As String
        ''' <summary>
        ''' GetHistoricalFolderID treats ParentID 0 or NULL as a root folder.
        ''' </summary>
        Public Property ParentID As Integer
    End Class

End Namespace
