Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' The properties map one for one to BirthAndDeath columns. The Nullable dates let an unset
    ''' birth or death date be stored as NULL.
    ''' </summary>
    Public Class BirthAndDeath
        Public Property DocID As Integer
        Public Property RecordType As String
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property BirthDate As Nullable(Of Date)
        Public Property DeathDate As Nullable(Of Date)
        Public Property City As String
        Public Property County As String
        Public Property MotherName As String
        Public Property FatherName As String
    End Class

End Namespace
