Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' GetInstID matches InstrumentName and GetInstIDByCode matches Code, each taking the lowest
    ''' ID.
    ''' </summary>
    Public Class Instrument
        Public Property InstrumentName As String
        Public Property Code As String
    End Class

End Namespace
