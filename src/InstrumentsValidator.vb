Imports ConversionStorage.Domain

''' <summary>
''' Builds one Instrument (a document type) from its name and code. The callers pass no log
''' template, so the validator makes its own: entries are filed under the Instruments section with
''' the instrument name in place of a document number.
''' </summary>
Public Class InstrumentsValidator

#Region "Properties"

    Private sInstrumentName As String = String.Empty
    Private sCode As String = String.Empty

    ''' <summary>
    ''' Longer values are truncated to these lengths and logged. Documents later find their
    ''' instrument by the full name, so the name limit is kept generous.
    ''' </summary>
    Private Const NAME_LIMIT As Integer = 100
    Private Const CODE_LIMIT As Integer = 50

#End Region

#Region "Setters"

    ''' <summary>
    ''' The name is required: Nothing or an empty string throws. A name over 100 characters is
    ''' stored as its first 100 and a Truncation entry goes into logs.
    ''' </summary>
    Public Sub setInstrumentName(ByVal InstrumentName As String, ByRef logs As List(Of ConversionLog))
        If String.IsNullOrEmpty(InstrumentName) Then
            Throw New ArgumentNullException("InstrumentName", "The instrument name cannot be empty")
        End If

        sInstrumentName = ValidatorUtilities.checkStringForLengthError(InstrumentName, "InstrumentName", NAME_LIMIT, True, logs, createLogTemplate(InstrumentName))
    End Sub

    ''' <summary>
    ''' Sets the instrument code. InstrumentName labels the log entries, and when the code is
    ''' empty the instrument takes its name as its code, so every instrument can also be found by
    ''' code. A code over 50 characters is truncated and logged.
    ''' </summary>
    Public Sub setCode(ByVal Code As String, ByVal InstrumentName As String, ByRef logs As List(Of ConversionLog))
        If String.IsNullOrEmpty(Code) Then
            Code = InstrumentName
        End If

        If String.IsNullOrEmpty(Code) Then
            sCode = String.Empty
        Else
            sCode = ValidatorUtilities.checkStringForLengthError(Code, "InstrumentCode", CODE_LIMIT, True, logs, createLogTemplate(InstrumentName))
        End If
    End Sub

#End Region

#Region "Validate"

    ''' <summary>
    ''' The name must have been set; otherwise an ArgumentException is thrown. The code may be
    ''' empty.
    ''' </summary>
    Public Function Validate() As Instrument
        If String.IsNullOrEmpty(sInstrumentName) Then
            Throw New ArgumentException("InstrumentName needs to be set to a value")
        End If

        Return New Instrument() With {.InstrumentName = sInstrumentName, .Code = sCode}
    End Function

#End Region

#Region "Helpers"

    Private Function createLogTemplate(ByVal InstrumentName As String) As ConversionLog
        Return New ConversionLog() With {.DocID = 0, _
                                         .DocNumber = If(InstrumentName, String.Empty), _
                                         .ConversionSection = GlobalMethods.ConversionSections.Instruments.ToString}
    End Function

#End Region

End Class
