Imports ConversionStorage.Domain

''' <summary>
''' Tidies source text before it is validated and stored.
''' </summary>
Public Module Cleaner

    ''' <summary>
    ''' Returns the text with every control character (tab, line break, NUL ...) turned into a space
    ''' and the blanks around it removed; Nothing gives "". When control characters were replaced
    ''' and both logs and logTemplate are given, an Invalid Entry log records the old and new text.
    ''' </summary>
    Public Function cleanText(ByVal value As String, ByVal logs As List(Of ConversionLog), ByVal logTemplate As ConversionLog) As String
        If value Is Nothing Then Return String.Empty

        Dim chars As Char() = value.ToCharArray()
        Dim changed As Boolean = False
        For i As Integer = 0 To chars.Length - 1
            If Char.IsControl(chars(i)) Then
                chars(i) = " "c
                changed = True
            End If
        Next

        Dim cleaned As String = New String(chars).Trim()

        If changed And logs IsNot Nothing And logTemplate IsNot Nothing Then
            logs.Add(ConversionLogWriter.CreateLogEntry(logTemplate, "Control characters removed", Nothing, value, cleaned, GlobalMethods.EventType.Invalid_Entry))
        End If

        Return cleaned
    End Function

End Module
