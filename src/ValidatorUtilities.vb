Imports ConversionStorage.Domain
Public Class ValidatorUtilities
    ''' <summary>
    ''' Returns the text to store: the value as Cleaner.cleanText leaves it. If that fits, it is the
    ''' cleaned text itself. If it is too long and logging is possible, it is its first fieldLimit
    ''' characters plus a Truncation log entry; otherwise an ArgumentOutOfRangeException is thrown.
    ''' For example, a limit of 50 and a 62-character value give the first 50 characters.
    ''' </summary>
    Public Shared Function checkStringForLengthError(ByVal value As String, ByVal fieldName As String, ByVal fieldLimit As Integer, ByVal logMessage As Boolean, Optional ByRef logs As List(Of ConversionLog) = Nothing, Optional ByVal logTemplate As ConversionLog = Nothing) As String
        'default case: we're not even allowed to log messages any potential errors
        value = Cleaner.cleanText(value, logs, logTemplate)
        ' The limit is measured on the cleaned text, which is also what is cut and returned.
        If value.Length > fieldLimit Then
            'slightly less default: we're allowed to log but we haven't been given anything wherein to log
            If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                checkStringForLengthError = value.Substring(0, fieldLimit)
                ' Underscores in the event type name are replaced with spaces for the log entry.
                ConversionLogWriter.logErrorMessages(fieldName,
                                                 GlobalMethods.EventType.Truncation.ToString().Replace("_", " "),
                                                 "Value Too Long",
                                                 fieldName & " is longer than " & fieldLimit & " characters, truncating it to " & fieldLimit & " characters",
                                                 value,
                                                 checkStringForLengthError,
                                                 logs,
                                                 logTemplate)
            Else
                Throw New ArgumentOutOfRangeException(fieldName, fieldName & " must be " & fieldLimit & " characters or fewer")
            End If
        Else
            checkStringForLengthError = value
        End If
    End Function
End Class
