Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' One person on a marriage license; the Integer? fields (ProofTypeID, RaceID, EndReasonID,
    ''' MarriageCount, College, Education) stay Nothing when unknown rather than 0, and LicenseID is
    ''' nullable too.
    ''' </summary>
    Public Class MarriageParty
        Public Property LicenseID As Integer?
        Public Property Type As Integer
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property Suffix As String
        Public Property AltFirstName As String
        Public Property AltMiddleName As String
        Public Property AltLastName As String
        Public Property SSN As String
        Public Property BirthName As String
        Public Property MaidenName As String
        ''' <summary>
        ''' POB and Birthplace are both text, as are BirthCounty and BirthCity, while
        ''' MarriagePartyParent.POB is an Integer.
        ''' </summary>
        Public Property POB As String
        Public Property Birthplace As String
        Public Property Street As String
        Public Property City As String
        ''' <summary>
        ''' State is an integer id, the kind GetStateID returns, and 0 when no state matches.
        ''' </summary>
        Public Property State As Integer
        Public Property Zip As String
        Public Property ResidenceCounty As String
        Public Property PrevMarriageLocation As String
        ''' <summary>
        ''' ApproximateEndDate is free text, separate from the nullable DateEnded below.
        ''' </summary>
        Public Property ApproximateEndDate As String
        Public Property FelonyLocation As String
        Public Property CourtType As String
        Public Property ProofDescription As String
        Public Property BirthCounty As String
        Public Property BirthCity As String
        Public Property TelephoneNumber As String
        Public Property EmailAddress As String
        Public Property PreviousPartner As String
        Public Property ProofTypeID As Integer?
        Public Property RaceID As Integer?
        Public Property EndReasonID As Integer?
        Public Property MarriageCount As Integer?
        Public Property College As Integer?
        Public Property Education As Integer?
        Public Property Gender As String
        Public Property ProofAge As String
        Public Property Classification As String
        ''' <summary>
        ''' DOB and DateEnded are Nothing when not known.
        ''' </summary>
        Public Property DOB As Nullable(Of Date)
        Public Property DateEnded As Nullable(Of Date)
        ''' <summary>
        ''' The Boolean flags below default to False, so an unset flag cannot be told apart from a
        ''' False answer.
        ''' </summary>
        Public Property HasFelonyConviction As Boolean
        Public Property IsFirstMarriage As Boolean
        Public Property OtherNotMarried As Boolean
        Public Property VoluntaryContribution As Boolean
        Public Property EitherMarried As Boolean
        Public Property RelatedToApplicant As Boolean
        Public Property DelinquentSupport As Boolean
        Public Property DivorcedLast30 As Boolean
    End Class

End Namespace
