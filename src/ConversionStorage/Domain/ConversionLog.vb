Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' Each property is a ConversionLogs column. CreateLogEntry fills Type from an event type with
    ''' underscores turned into spaces, and logErrorMessages fills Comment as "field: comment".
    ''' </summary>
    Public Class ConversionLog
        Public Property DocID As Integer
        Public Property DocNumber As String
        Public Property OriginalValue As String
        Public Property NewValue As String
        Public Property Exception As String
        Public Property InnerException As String
        Public Property Comment As String
        Public Property ConversionSection As String
        Public Property Type As String
    End Class

End Namespace
