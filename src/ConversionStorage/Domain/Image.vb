Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' One row per document page; GetDocPages counts these rows, and ImageExists checks DocID
    ''' together with PageNumber.
    ''' </summary>
    Public Class Image
        Public Property DocID As Integer
        Public Property PageNumber As Integer
        Public Property FileName As String
        Public Property RelativePath As String
    End Class

End Namespace
