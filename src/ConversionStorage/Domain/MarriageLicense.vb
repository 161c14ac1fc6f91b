Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' A marriage license record; LicenseNumber is text, and DocID and RecordedDocID are integer
    ''' document ids that read 0 when unset.
    ''' </summary>
    Public Class MarriageLicense
        Public Property LicenseNumber As String
        Public Property DocID As Integer
        Public Property RecordedDocID As Integer
        ''' <summary>
        ''' The nullable dates here and below (ApplicationDate, MarriageDate, ReturnedDate,
        ''' IssueDate, RecordedDate) are Nothing when not known.
        ''' </summary>
        Public Property ApplicationDate As Nullable(Of Date)
        Public Property MarriageDate As Nullable(Of Date)
        ''' <summary>
        ''' IssuedBy, ReturnedBy and RecordedBy are integer ids, each paired with a title text
        ''' (IssuedByTitle, ReturnedByTitle, RecordeByTitle).
        ''' </summary>
        Public Property IssuedBy As Integer
        Public Property IssuedByTitle As String
        Public Property IssuedByCounty As String
        Public Property CeremonyType As String
        Public Property AreApplicantsRelated As Boolean
        Public Property MaritalStatus As String
        Public Property HowRelated As String
        Public Property CeremonyCity As String
        Public Property CeremonyCounty As String
        ''' <summary>
        ''' CeremonyState, ResidenceState and MailToState are integer ids, the kind GetStateID
        ''' returns, 0 when no state matches; the city, county and zip beside them are text.
        ''' </summary>
        Public Property CeremonyState As Integer
        Public Property ReturnedDate As Nullable(Of Date)
        Public Property ReturnedBy As Integer
        Public Property ReturnedByTitle As String
        Public Property ResidenceStreet As String
        Public Property ResidenceCity As String
        Public Property ResidenceState As Integer
        Public Property ResidenceZip As String
        Public Property HadCounciling As Boolean
        Public Property IssueDate As Nullable(Of Date)
        Public Property MarriageLocation As String
        Public Property RecordedDate As Nullable(Of Date)
        Public Property RecordedBy As Integer
        Public Property RecordeByTitle As String
        ''' <summary>
        ''' FiveDayWaiver, ThreeDayWaiver and the other Booleans default to False when never set.
        ''' </summary>
        Public Property FiveDayWaiver As Boolean
        Public Property ThreeDayWaiver As Boolean
        Public Property CeremonyPerformedBy As String
        Public Property MailToStreet As String
        Public Property MailToCity As String
        Public Property MailToState As Integer
        Public Property MailToZip As String
        Public Property IsResident As Boolean
        Public Property MOMSApplicationID As String
        Public Property MasterControlNumber As String
        Public Property ContactEmailAddress As String
    End Class

End Namespace
