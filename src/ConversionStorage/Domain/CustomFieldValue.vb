Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' FieldID and DocID are plain Integers, so unset ones are written as 0.
    ''' </summary>
    Public Class CustomFieldValue
        Public Property FieldID As Integer
        Public Property DocID As Integer
        Public Property FieldValue As String
    End Class

End Namespace
