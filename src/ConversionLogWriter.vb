Imports ConversionStorage.Domain

''' <summary>
''' Builds conversion log entries from a template (document id, number and section) and stores
''' logs that cannot wait for the caller's list.
''' </summary>
Public Class ConversionLogWriter

    Private ReadOnly section As GlobalMethods.ConversionSections

    Public Sub New(ByVal section As GlobalMethods.ConversionSections)
        Me.section = section
    End Sub

    ''' <summary>
    ''' Adds one entry to logs, taking the document and section from logTemplate. The comment is
    ''' prefixed with the field name, e.g. "ReturnTo: Value Too Long". Nothing is added without a
    ''' list.
    ''' </summary>
    Public Shared Sub logErrorMessages(ByVal fieldName As String, ByVal eventType As String, ByVal comment As String, ByVal message As String, _
                                       ByVal originalValue As String, ByVal newValue As String, _
                                       ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog)
        If logs Is Nothing Then Return

        Dim entry As New ConversionLog With {.OriginalValue = originalValue, .NewValue = newValue, .Exception = message, _
                                             .InnerException = String.Empty, .Comment = fieldName & ": " & comment, .Type = eventType}
        If logTemplate IsNot Nothing Then
            entry.DocID = logTemplate.DocID
            entry.DocNumber = logTemplate.DocNumber
            entry.ConversionSection = logTemplate.ConversionSection
        End If
        logs.Add(entry)
    End Sub

    ''' <summary>
    ''' Stores one exception log right away, with the exception's message and its inner exception.
    ''' </summary>
    Public Shared Sub LogException(ByVal docID As Integer, ByVal docNumber As String, ByVal section As GlobalMethods.ConversionSections, _
                                   ByVal comment As String, ByVal ex As Exception, ByVal eventType As GlobalMethods.EventType)
        GlobalMethods.WriteConversionLog(docID, docNumber, String.Empty, String.Empty, ex.Message, _
                                         If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString), _
                                         comment, section.ToString, eventType.ToString)
    End Sub

    ''' <summary>
    ''' Returns a new entry with the document and section of logTemplate. The exception, when
    ''' given, supplies the message and inner exception.
    ''' </summary>
    Public Shared Function CreateLogEntry(ByVal logTemplate As ConversionLog, ByVal comment As String, ByVal ex As Exception, _
                                          ByVal originalValue As String, ByVal newValue As String, ByVal eventType As GlobalMethods.EventType) As ConversionLog
        Dim entry As New ConversionLog With {.Comment = comment, .OriginalValue = originalValue, .NewValue = newValue, _
                                             .Exception = String.Empty, .InnerException = String.Empty, _
                                             .Type = eventType.ToString.Replace("_", " ")}
        If ex IsNot Nothing Then
            entry.Exception = ex.Message
            If ex.InnerException IsNot Nothing Then entry.InnerException = ex.InnerException.ToString
        End If
        If logTemplate IsNot Nothing Then
            entry.DocID = logTemplate.DocID
            entry.DocNumber = logTemplate.DocNumber
            entry.ConversionSection = logTemplate.ConversionSection
        End If
        Return entry
    End Function

End Class
