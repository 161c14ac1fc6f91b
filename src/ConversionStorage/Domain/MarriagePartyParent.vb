Namespace Global.ConversionStorage.Domain

    Public Class MarriagePartyParent
        Public Property PartyID As Integer
        Public Property Type As Integer
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property FullName As String
        Public Property MaidenName As String
        ''' <summary>
        ''' POB is an Integer here, while MarriageParty.POB is text.
        ''' </summary>
        Public Property POB As Integer
        Public Property Location As String
        Public Property Address As String
        Public Property City As String
        ''' <summary>
        ''' State is an integer id, the kind GetStateID returns from a code or name, and 0 when no
        ''' state matches.
        ''' </summary>
        Public Property State As Integer
        Public Property Zip As String
    End Class

End Namespace
