Namespace Global.ConversionStorage.Domain

    Public Class PartyAddress
        Public Property PartyID As Integer
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property City As String
        ''' <summary>
        ''' State is text here, unlike the integer State of the marriage classes; GetStateID accepts
        ''' either a code or a name.
        ''' </summary>
        Public Property State As String
        Public Property Zip As String
    End Class

End Namespace
