Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' Links a document to its instrument; on merge, InstrumentId replaces only when above 0, and
    ''' Book, Page and VolCert only when non-empty.
    ''' </summary>
    Public Class DocumentInstrument
        Public Property ID As Integer
        Public Property DocumentId As Integer
        Public Property InstrumentId As Integer
        Public Property Book As String
        Public Property Page As String
        Public Property VolCert As String
    End Class

End Namespace
