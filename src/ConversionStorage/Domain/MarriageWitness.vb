Namespace Global.ConversionStorage.Domain

    Public Class MarriageWitness
        ''' <summary>
        ''' LicenseID is a plain Integer here, so it reads 0 when unset, while
        ''' MarriageParty.LicenseID is nullable.
        ''' </summary>
        Public Property LicenseID As Integer
        Public Property Type As Integer
        Public Property Name As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property Title As String
        Public Property CredentialsRecorded As String
        Public Property Street As String
        Public Property City As String
        ''' <summary>
        ''' State is an integer id, the kind GetStateID returns, while County stays free text.
        ''' </summary>
        Public Property State As Integer
        Public Property Zip As String
        Public Property County As String
        Public Property TelephoneNumber As String
    End Class

End Namespace
