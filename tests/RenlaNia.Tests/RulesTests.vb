Imports ConversionStorage.Domain
Imports RenlaNia

''' <summary>The rules the jobs rest on that need no database.</summary>
Public Class RulesTests
    ''' <summary>
    ''' One template is passed to every call that may log. The asserts on logs(0) show which field
    ''' the call itself fills in.
    ''' </summary>
    Private ReadOnly template As New ConversionLog With {.DocNumber = "2003-000123", .ConversionSection = "Documents"}

    <Fact>
    Public Sub TooLongValueIsCutAndLoggedWithLogsAndThrownWithout()
        Dim logs As New List(Of ConversionLog)
        ' With a log list passed, a value over the 5-character limit is cut to its first five
        ' characters. One log row keeps the full original.
        Assert.Equal("ABCDE", ValidatorUtilities.checkStringForLengthError("ABCDEFG", "Book", 5, True, logs, template))
        Assert.Single(logs)
        Assert.Equal("ABCDEFG", logs(0).OriginalValue)
        ' The same call without a log list throws instead of cutting.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() ValidatorUtilities.checkStringForLengthError("ABCDEFG", "Book", 5, True))
        ' A value within the limit comes back unchanged.
        Assert.Equal("ABC", ValidatorUtilities.checkStringForLengthError("ABC", "Book", 5, False))
        ' What is stored is the cleaned text.
        Assert.Equal("AB C", ValidatorUtilities.checkStringForLengthError("AB" & vbTab & "C", "Book", 5, False))
    End Sub

    <Fact>
    Public Sub UnreadableDateIsLoggedAndGivesTheDefault()
        Dim logs As New List(Of ConversionLog)
        ' DATE_TIME_FORMAT reads date and time joined by a space, so "20010315 1430" gives 14:30
        ' on 15 March 2001 and logs nothing.
        Assert.Equal(New Date(2001, 3, 15, 14, 30, 0), GlobalMethods.ParseDateTime("20010315 1430", modMain.DATE_TIME_FORMAT, "RecordDate", True, Nothing, logs, template))
        Assert.Empty(logs)
        Dim fallback As New Date(1800, 1, 1)
        ' Text that cannot be read returns the given fallback and logs the original text.
        Assert.Equal(fallback, GlobalMethods.ParseDateTime("2001031X 1430", modMain.DATE_TIME_FORMAT, "RecordDate", True, fallback, logs, template))
        ' With Nothing as the default, the result is Date.MinValue. Month 13 makes "20011345"
        ' unreadable, and this is the second log row.
        Assert.Equal(Date.MinValue, GlobalMethods.ParseDateTime("20011345", modMain.DATE_FORMAT, "RecordDate", True, Nothing, logs, template))
        Assert.Equal(2, logs.Count)
        Assert.Equal("2001031X 1430", logs(0).OriginalValue)
    End Sub

    <Fact>
    Public Sub UnreadableNumbersFallBackToTheirDefault()
        Dim logs As New List(Of ConversionLog)
        Assert.Equal(12.5D, GlobalMethods.ParseDecimal("12.50", "Fee1", True, 0D, logs, template))
        Assert.Equal(0D, GlobalMethods.ParseDecimal("N/A", "Fee1", True, 0D, logs, template))
        ' Of the four calls, only "N/A" and "two" are logged. An empty value gives the default
        ' without a log row.
        Assert.Equal(0D, GlobalMethods.ParseDecimal("", "Fee1", True, 0D, logs, template))
        Assert.Equal(0, GlobalMethods.ParseInteger("two", "NumPages", True, 0, logs, template))
        Assert.Equal(2, logs.Count)
    End Sub

    <Fact>
    Public Sub DeathBirthDateReadsSlashesDashesAndDigitsAlike()
        Dim logs As New List(Of ConversionLog)
        Dim expected As New Date(1950, 1, 5)
        ' Slashes, dashes and bare digits are all read month first, with or without leading zeros.
        Assert.Equal(expected, modMain.formatDeathBirthDate("1/5/1950", logs, template))
        Assert.Equal(expected, modMain.formatDeathBirthDate("01-05-1950", logs, template))
        Assert.Equal(expected, modMain.formatDeathBirthDate("01051950", logs, template))
        ' "12/5/1950" giving 5 December confirms the month comes first.
        Assert.Equal(New Date(1950, 12, 5), modMain.formatDeathBirthDate("12/5/1950", logs, template))
        Assert.Empty(logs)
        ' A value with no day part gives Date.MinValue.
        Assert.Equal(Date.MinValue, modMain.formatDeathBirthDate("5/1950", logs, template))
    End Sub
End Class
